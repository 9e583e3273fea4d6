' Prepares each stress point along a pile for one design stage and sets its design shear, and also
' tags each stress point with a section type and returns the factored pile weight.
' CalculateStressPointDesignShearNH first adjusts soil values from any SPT, DCP and CPT records
' linked to the design section. It then applies the shear effect, sets shaft widths by pile type,
' and computes the base design shear. Texas cone, DCP and CPT side-friction methods then revise
' the shear, and a non-redundant pile adjustment runs last. Return_DesignPileWeight builds the
' stage's soil code and hands it to Return_DesignPileWeightBase, which picks the compression or
' tension factor.
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPile
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_Structures
Imports HelixPile.MOD_XmlResults
Imports TR = HelixPile.MOD_ReportLogger

Partial Module MOD_PileSettlementAnalysis
    '    Stress point loop to calculate shear stresses/loads along anchor shaft
    Partial Public Class PileAnalysisCalculator
        Public Sub CalculateStressPointDesignShearNH(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal MyN As Integer, ByVal MyB As MOD_BoringClass.Boring, ByVal nF As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, _
                ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef MyXL As MOD_XmlResults.MyXML_Result, ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByVal OptionLimitSVEtoTopOfPile As Boolean, ByRef IsPlugged As Boolean, Optional ByRef IsInnerSkinFriction As Boolean = False)
            ' A value of -1 means no record was used. Otherwise it holds the record index, which
            ' SetStressPointSHeffect receives below.
            Dim IsSPTpile As Integer = -1
            Dim IsDCPpile As Integer = -1
            If Not P3.SPT_Records Is Nothing AndAlso DS.SPTindex >= 0 Then
                If DS.SPTindex <= P3.SPT_Records.Count - 1 Then
                    ' The enclosing check already keeps DS.SPTindex within the record list, so
                    ' IsSPTpile ends up equal to DS.SPTindex.
                    IsSPTpile = Math.Min(DS.SPTindex, P3.SPT_Records.Count - 1)
                    AdjustStressPointsFromSPTrecord(MyN, DS, P3.SPT_Records(DS.SPTindex), tempUserCode, STRP, HA.SoilFrictionFromSPT, HA, HP, HRES)
                End If

                ' Lateral parameters are only estimated from the SPT record when the lateral
                ' settings ask for estimates from SPT or CPT.
                If DS.SPTindex <= P3.SPT_Records.Count - 1 AndAlso HA.LateralAssume.EstimatePropertiesFromSPTOrCPT Then
                    AdjustStressPointsLateralAnalysisParameters(MyN, DS, P3.SPT_Records(DS.SPTindex), STRP, HA)
                End If


            End If

            ' Runs after the SPT adjustments on the same stress points, so a section linked to
            ' both kinds of record gets both sets of changes in this order.
            If DS.DCP_Index >= 0 AndAlso Not P3.DCP_Records Is Nothing AndAlso DS.DCP_Index <= P3.DCP_Records.Count - 1 Then
                AdjustStressPointsFromDCPrecord(MyN, DS, P3.DCP_Records(DS.DCP_Index), tempUserCode, STRP, HA.SoilFrictionFromSPT, HA, HP, HRES)
                IsDCPpile = DS.DCP_Index
                If HA.LateralAssume.EstimatePropertiesFromSPTOrCPT Then
                    AdjustStressPointsLateralAnalysisParametersDCP(MyN, DS, P3.DCP_Records(DS.DCP_Index), STRP, HA)
                End If
            End If

            ' CPT soil strengths are skipped entirely when HA.IgnoreCPTsoilStrengths is set, even
            ' if a valid CPT log is linked.
            If DS.CPTindex >= 0 And HA.IgnoreCPTsoilStrengths = False Then
                If Not P3.CPTlogs Is Nothing Then
                    If DS.CPTindex <= P3.CPTlogs.Count - 1 Then
                        AdjustStressPointsFromCPTlog(MyN, DS, P3.CPTlogs(DS.CPTindex), tempUserCode, STRP, HA.SoilFrictionFromSPT, HP, HA, P3)
                    End If
                End If
            End If

            ' Needs the SPT, DCP and CPT adjustments above to have run first, since it works on
            ' the adjusted stress points.
            SetStressPointSHeffect(MyN, MyB, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, HP.IsHelical, IsSPTpile, HP, HA, IsDCPpile)

            ' Only GeneralType 0 and 2 set shaft diameter and widths here. Any other type keeps
            ' whatever values the stress points already hold.
            Select Case HP.GeneralType
                Case 0
                    'For Helical and soil nail piles, set here, but for stone columns, set in new audits
                    '---------------------
                    Set_Dshaft_AtStressPointsNH(STRP, HP)
                    Set_XYwidthsStressPointsNH(STRP, HP, DS.ProjectInfo)
                '---------------------------
                Case 2
                    'For Helical and soil nail piles, set here, but for stone columns, set in new audits
                    '---------------------
                    Set_Dshaft_AtStressPointsStoneColumns(STRP, HP)
                    Set_XYwidthsStressPointsStoneColumns(STRP, HP, DS.ProjectInfo)
            End Select
            '---------------------------
            HP.Index = Math.Min(HP.Index, P3.HelicalAnchors.GetUpperBound(0))
            SetStressPointDesignShearNH(MyN, STRP, UseSoilBonds, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP)

            If DS.SPTindex >= 0 Then
                ' The empty Catch swallows any exception from the Texas cone routines. The sub
                ' then goes on to the DCP and CPT steps with the shear as set so far.
                Try
                    If HA.UseTexasDOTcone Then
                        If P3.SPT_Records(DS.SPTindex).IsTexasCone Then
                            ' TXdotMethod values 0, 1 and 2 each choose a routine. Any other value
                            ' leaves the base design shear unchanged.
                            Select Case HA.TXdotMethod
                                Case 0
                                    SetStressPointDesignShearTexasCone(MyN, STRP, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))
                                Case 1
                                    SetStressPointDesignShearTexasConeSalman(MyN, STRP, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))
                                Case 2
                                    SetStressPointDesignShearTexasConeSalman2024(MyN, STRP, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))

                            End Select

                        End If
                    End If
                Catch ex As Exception

                End Try
            End If


            If DS.DCP_Index >= 0 Then
                Try
                    ' Only DCP_Method 1 has a routine, so other positive values do nothing.
                    If HA.DCP_Method > 0 Then
                        Select Case HA.DCP_Method
                            Case 1
                                SetStressPointDesignShearTRM_DIP(MyN, STRP, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.DCP_Records(DS.DCP_Index))
                        End Select
                    End If
                Catch ex As Exception

                End Try
            End If

            ' The CPT side-friction method runs only for a positive method code and a valid CPT
            ' log. It also gets the plugged and inner skin friction flags.
            If DS.CPTindex >= 0 AndAlso Not P3.CPTlogs Is Nothing AndAlso DS.CPTindex <= P3.CPTlogs.Count - 1 AndAlso HA.CPT_fsSideMethod > 0 Then
                AdjustStressPointDesignShearFromCPTlog(HA.CPT_fsSideMethod, MyN, DS, P3.CPTlogs(DS.CPTindex), tempUserCode, STRP, HA.CPT_fs_PercentToUpper, HP, HA, IsPlugged, IsInnerSkinFriction, False)
            End If
            ' Always runs last, so it works on the shear left after every earlier method.
            Call AdjustDesignShearForNonRedundantPiles(MyN, STRP, HP, tempUserCode, MyXL)


        End Sub

        ''' <summary>
        ''' Writes a SECTION_TYPE code to every PYpileRES entry: 0 plain, 1 grouted, 2 grout wider
        ''' than Dp, 3 or 4 external pipe (empty or grouted), 5 or 6 external RC. Later passes
        ''' overwrite earlier ones, so their order decides the final code.
        ''' </summary>
        Public Sub PassSectionTypeToStressPoints(ByRef STRP As StressPoint, ByRef MyN As Integer, ByRef HA As Helical_Anchor, ByRef HP As Helical_Pile)
            Dim UB As Integer = STRP.PYpileRES.GetUpperBound(0)
            Dim I As Integer
            Dim gVAL As Integer = 0
            If HA.SectionType = 0 Or HA.SectionType = 2 Then
                If HP.ShaftIsGrouted Then
                    gVAL = 1
                    ' Example: a grouted shaft with grout diameter 0.3 and Dp 0.1 gets code 2.
                    If HP.ShaftGroutDiameter > HA.Dp Then gVAL = 2
                End If
            End If
            For I = 0 To UB
                STRP.PYpileRES(I).SECTION_TYPE = gVAL
            Next

            ' Example: Lfree 2, Lfix 8 and offset 1 give a limit of 9, and every point farther
            ' than 9 drops back to code 0.
            If HP.ShaftGroutLimitLength And HP.ShaftIsGrouted Then
                Dim ValLim As Double = HP.Lfree + HP.Lfix - HP.ShaftGrout_Offset
                For I = 0 To UB
                    Dim kk As Integer = 0
                    ' kk is reset to 0 for each point before the distance is read.
                    Dim dist As Double = StressPointDistanceFromNodes(kk, I, STRP)
                    If dist > ValLim Then
                        'not grouted
                        STRP.PYpileRES(I).SECTION_TYPE = 0
                    End If
                Next
            End If

            ' Runs after the grout-length pass, so points within Lexternal take code 3 or 4 even
            ' if that pass set them to 0.
            If HA.HasExternalPipe Then
                Dim ValLim As Double = HP.Lexternal
                Dim gVAL2 As Integer = 3
                If HP.ShaftIsGrouted Then
                    gVAL2 = 4
                End If
                For I = 0 To UB
                    Dim kk As Integer = 0
                    Dim dist As Double = StressPointDistanceFromNodes(kk, I, STRP)
                    If dist <= ValLim Then
                        'grouted or empty external pipe
                        STRP.PYpileRES(I).SECTION_TYPE = gVAL2
                    End If
                Next
            End If
            If HA.HasExternalRC Then
                Dim ValGROUTRCnodallycontacted As Integer = 5
                Dim ValGROUTRC As Integer = 6
                Dim ValLim As Double = HP.Lexternal
                Dim ValLimRC As Double = HP.LrcONLY
                ' Turns a zero LrcONLY into -1 so that a point at distance zero is not given code
                ' 6.
                If ValLimRC = 0 Then ValLimRC = -1
                For I = 0 To UB
                    Dim kk As Integer = 0
                    Dim dist As Double = StressPointDistanceFromNodes(kk, I, STRP)
                    If dist <= ValLim Then
                        'grouted or empty external pipe
                        STRP.PYpileRES(I).SECTION_TYPE = ValGROUTRCnodallycontacted
                    End If
                    ' Checked after the Lexternal test, so a point within both limits ends with
                    ' code 6.
                    If dist <= ValLimRC Then
                        'grouted or empty external pipe
                        STRP.PYpileRES(I).SECTION_TYPE = ValGROUTRC
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Fills a fresh soil code for stage MyN from the design section's user code index, then
        ''' returns the factored weight from Return_DesignPileWeightBase.
        ''' </summary>
        Public Function Return_DesignPileWeight(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef LOADTYPE As Integer, ByRef MyXL As MyXML_Result, ByRef FS_SHAFT As Double, ByRef HP As Helical_Pile) As Double
            Dim CDindex As Integer
            Dim tempUserCode As New General_SoilCode

            ' Clears the new code's cases before the design section fills them.
            tempUserCode.ResetCases(0)
            CDindex = DS.Return_UserCodeIndex()
            Call DS.Return_TempUserCode(MyN, CDindex, tempUserCode)

            Return Return_DesignPileWeightBase(MyN, DS, LOADTYPE, MyXL, FS_SHAFT, tempUserCode, HP)

        End Function
        ''' <summary>
        ''' By default both factors equal FS_SHAFT. If the stage uses a soil code, the code's F_LP
        ''' and F_LPfavor are used instead, and AASHTO definitions replace them with the dead load
        ''' maximum and minimum.
        ''' </summary>
        Public Function Return_DesignPileWeightBase(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef LOADTYPE As Integer, ByRef MyXL As MyXML_Result, ByRef FS_SHAFT As Double, ByRef tempUserCode As General_SoilCode, ByRef HP As Helical_Pile) As Double
            Dim PileWeight As Double = HP.PileWeight
            Dim FSva As Double = FS_SHAFT
            Dim FSvaF As Double = FS_SHAFT
            If DS.Stages(MyN).SoilCode_Use Or DS.Stages(MyN).UseMultipleCodes Then
                FSva = tempUserCode.S(0).F_LP
                FSvaF = tempUserCode.S(0).F_LPfavor
                If tempUserCode.HasAASHTOdefs Then
                    FSva = tempUserCode.S(0).FS_DeadLoad.ValMax
                    FSvaF = tempUserCode.S(0).FS_DeadLoad.ValMin
                End If

            End If

            ' The unfactored weight is logged before any factor is applied.
            MyXL.Add_SimpleEqual("PILE", "WEIGHT", Math.Round(HP.PileWeight, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

            ' A LOADTYPE of zero or more counts as compression and uses the first factor. A
            ' negative one counts as tension and uses the favourable factor. Example: weight 10
            ' with factors 1.25 and 0.9 gives 12.5 in compression and 9 in tension.
            If LOADTYPE >= 0 Then
                PileWeight *= FSva
                MyXL.Add_TwoParameterMultiply("F", "PILE.WEIGHT.DES.COMP", "PILE", "WEIGHT", "FS", "DL.COMP", Math.Round(PileWeight, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
            Else
                PileWeight *= FSvaF
                MyXL.Add_TwoParameterMultiply("F", "PILE.WEIGHT.DES.TENS", "PILE", "WEIGHT", "FS", "DL.TENSION", Math.Round(PileWeight, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
            End If

            ' Only the logged values are rounded. The returned weight keeps full precision.
            Return PileWeight
        End Function

    End Class
End Module
