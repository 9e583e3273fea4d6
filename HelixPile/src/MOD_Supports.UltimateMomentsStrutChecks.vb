' Computes structural capacities and stress ratios for supports. It handles per-point ratios for a
' concrete section under axial force and moment, a per-stage summary ratio for slab supports, and
' ultimate and allowable checks for steel, hydraulic and timber struts. The concrete-section
' routine reads capacities from the envelope routines it calls and writes them into
' caller-supplied arrays, one entry per load point. DetermineSlabSupportRatios only combines ratio
' and capacity arrays computed elsewhere into the Support's fields for one stage.
' PerformStrutSTRchecks runs a Beam_Check for one stage and stores the ultimate results. It then
' derives allowable values either by rerunning the check under the allowable steel code or by
' dividing by a safety factor.
Imports MathNet.Numerics.Differentiation
Imports TopoMarkMapProjections
Partial Module MOD_Supports

    Partial Public Class Support_New

        ''' <summary>
        ''' For each load point i, writes the moment capacity to MxULT(i), the axial capacity to
        ''' Pult(i) and the governing ratio to STRrat(i). MX, MxULT, Pult and STRrat must be at
        ''' least as long as FX. An exception escaping the loop ends it and leaves later entries as
        ''' they were.
        ''' </summary>
        Public Sub UltimateMoments_STRChecksStageMultiplePoints(ByRef MySLB As ConcreteSection, ByRef UseCombinedMethodB As Boolean, ByRef FX() As Double, ByRef MX() As Double, ByRef MxULT() As Double, ByRef Pult() As Double, ByRef STRrat() As Double)
            'combined stress calculations method
            Dim i As Integer
            Dim PRONG, PRONGTENS, MRONGTENS, MRONG As Double
            Try
                ' Capacities at zero moment and at zero axial load serve as the defaults for every
                ' point. If either call throws, its values stay 0 and the method carries on.
                DetermineAllowableAxialLoadFromEnvelope(MySLB, PRONG, PRONGTENS, 0, False)
            Catch ex As Exception

            End Try
            Try
                DetermineAllowableMomentsFromEnvelope(MySLB, MRONG, MRONGTENS, 0, True)
            Catch ex As Exception

            End Try
            Try
                For i = 0 To FX.GetUpperBound(0)
                    ' Each point starts again from the defaults, so a failed envelope call that
                    ' zeroed values for one point does not carry into the next.
                    Dim MrestTensZERORange As Double = MRONGTENS
                    Dim MrestComprZERORange As Double = MRONG
                    Dim PrestTensTransRange As Double = PRONG
                    Dim PrestCompresTransRange As Double = PRONG
                    ' MresistGlobal carries the axial capacity and PresistGlobal the moment
                    ' capacity, as the writes to Pult and MxULT at the end of the loop show.
                    Dim MresistGlobal As Double = PrestTensTransRange
                    Dim PresistGlobal As Double = MrestComprZERORange
                    Dim STRatio As Double = 0
                    Dim STR2 As Double = 0
                    ' Points with FX(i) and MX(i) both zero skip all checks and keep the default
                    ' capacities with a ratio of 0.
                    If FX(i) <> 0 Or MX(i) <> 0 Then
                        If UseCombinedMethodB = False Then
                            Try
                                ' Method A reads the moment capacity from the envelope at the
                                ' point's axial force, and the axial capacity at the point's
                                ' moment. A throw sets that pair to 0.
                                DetermineAllowableMomentsFromEnvelope(MySLB, MrestComprZERORange, MrestTensZERORange, FX(i), True)
                            Catch ex As Exception
                                MrestTensZERORange = 0
                                MrestComprZERORange = 0
                            End Try
                            Try
                                DetermineAllowableAxialLoadFromEnvelope(MySLB, PrestCompresTransRange, PrestTensTransRange, MX(i), True)
                            Catch ex As Exception
                                PrestCompresTransRange = 0
                                PrestTensTransRange = 0
                            End Try
                            ' A non-negative moment takes the first output of the moment call, and
                            ' a negative one takes the second.
                            If MX(i) >= 0 Then
                                PresistGlobal = MrestComprZERORange
                            Else
                                PresistGlobal = MrestTensZERORange
                            End If
                            ' A non-negative axial force takes the second output of the axial
                            ' call, and a negative one takes the first, both as magnitudes.
                            If FX(i) >= 0 Then
                                MresistGlobal = Math.Abs(PrestTensTransRange)
                            Else
                                MresistGlobal = Math.Abs(PrestCompresTransRange)
                            End If

                            Try
                                ' Double division by zero does not throw in .NET. A zero capacity
                                ' gives Infinity and never reaches the Catch that sets 100; a zero
                                ' load gives 0, not NaN.
                                Dim STR1 As Double = If(FX(i) = 0, 0, Math.Abs(FX(i) / MresistGlobal))
                                STR2 = If(MX(i) = 0, 0, Math.Abs(MX(i) / PresistGlobal))
                                ' The larger single-action ratio governs. FX=100 against an axial
                                ' capacity of 400 gives 0.25, MX=30 against a moment capacity of
                                ' 60 gives 0.5, so STRatio is 0.5.
                                STRatio = Math.Max(STR1, STR2)
                            Catch ex As Exception
                                STRatio = 100
                            End Try
                        Else
                            ' If this call fails, both capacities of this point are set to 0 and
                            ' the loop goes on with the remaining points.
                            Try
                                ' Method B makes one call that returns both capacities for the
                                ' load vector (MX, FX). The other two outputs are filled but take
                                ' no part in the ratio.
                                DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySLB, MresistGlobal, PresistGlobal, PrestCompresTransRange, MrestTensZERORange, MX(i), FX(i), True)
                            Catch ex As Exception
                                MresistGlobal = 0
                                PresistGlobal = 0
                            End Try
                            Try
                                ' The ratio compares vector lengths. MX=30 and FX=40 give a load
                                ' of 50, capacities of 60 and 80 give 100, so STRatio is 0.5. With
                                ' both capacities 0 the Double division yields Infinity rather
                                ' than reaching the Catch.
                                STRatio = Math.Sqrt(Math.Pow(MX(i), 2) + Math.Pow(FX(i), 2)) / Math.Sqrt(Math.Pow(MresistGlobal, 2) + Math.Pow(PresistGlobal, 2))
                            Catch ex As Exception
                                STRatio = 100
                            End Try
                        End If
                    End If
                    ' Every point is written here, including zero-load points.
                    MxULT(i) = PresistGlobal
                    Pult(i) = MresistGlobal
                    STRrat(i) = STRatio
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Determine Ultimate Slab Support STR ratio
        ''' </summary>
        ''' <param name="SP"></param>
        ''' <param name="iST"></param>
        ''' <param name="STRatHOR"></param>
        ''' <param name="STRratECC"></param>
        ''' <param name="STRV"></param>
        ''' <param name="CAPV"></param>
        ''' <param name="MCAPU"></param>
        ''' <param name="PCAPU"></param>
        Public Sub DetermineSlabSupportRatios(ByRef SP As Support, ByRef iST As Integer, ByRef STRatHOR() As Double, ByRef STRratECC() As Double, ByRef STRV(,) As Double, ByRef CAPV(,) As Double, ByRef MCAPU() As Double, ByRef PCAPU() As Double)
            ' STRatio starts at 0, so the running maximum below never falls under 0.
            Dim i As Integer
            Dim STRatio As Double
            ' An inactive stage gets a ratio of 0 and leaves VultL, VultR and MxULTtop untouched.
            If SP.IsActive(iST) Then
                Dim STRHOLDER As Double = 0
                Dim VULT As Double
                ' The stage ratio is the largest of every horizontal and eccentric ratio and of
                ' STRV rows 3 to 8 in column 0. STRratECC must be at least as long as STRatHOR,
                ' and STRV, CAPV and MCAPU need entries up to index 8.
                For i = 0 To STRatHOR.GetUpperBound(0)
                    STRHOLDER = Math.Max(STRatHOR(i), STRratECC(i))
                    STRatio = Math.Max(STRHOLDER, STRatio)
                Next
                For i = 3 To 8
                    STRatio = Math.Max(STRV(i, 0), STRatio)
                Next

                ' Rows 3 to 5 form the left group. VultL takes the CAPV of the row with the
                ' largest STRV, and the first such row wins on ties because the test is strict.
                ' For example, STRV values of 0.4, 0.7 and 0.7 pick row 4.
                i = 3
                Dim STRMAX As Double
                STRMAX = STRV(i, 0)
                VULT = CAPV(i, 0)
                Dim MULTBEARINGPCAPL As Double = Math.Abs(MCAPU(i))
                For i = 3 To 5
                    If STRV(i, 0) > STRMAX Then
                        STRMAX = STRV(i, 0)
                        VULT = CAPV(i, 0)
                    End If
                    MULTBEARINGPCAPL = Math.Min(MULTBEARINGPCAPL, Math.Abs(MCAPU(i)))
                Next
                SP.VultL(iST) = VULT

                ' Rows 6 to 8 are handled the same way for VultR.
                i = 6
                STRMAX = STRV(i, 0)
                VULT = CAPV(i, 0)
                Dim MULTBEARINGPCAPR As Double = Math.Abs(MCAPU(i))
                For i = 6 To 8
                    If STRV(i, 0) > STRMAX Then
                        STRMAX = STRV(i, 0)
                        VULT = CAPV(i, 0)
                    End If
                    MULTBEARINGPCAPR = Math.Min(MULTBEARINGPCAPR, Math.Abs(MCAPU(i)))
                Next
                SP.VultR(iST) = VULT

                ' The top moment capacity is the smallest magnitude of MCAPU over rows 3 to 8.
                SP.MxULTtop(iST) = Math.Min(MULTBEARINGPCAPR, MULTBEARINGPCAPL)
            Else
                STRatio = 0
            End If
            SP.StressCheckSTR(iST) = STRatio
        End Sub

        Public Sub PerformStrutSTRchecks(ByRef MySP As Support, ByRef MyN1 As Integer, ByRef i As Integer, ByRef DS As DesignSection, ByRef UseDA_FS_STR As Boolean, ByRef MyDesignApproachFSTR As Double, ByRef P3 As Project3D_Deep)
            Dim ABM As New Beam_Check
            Dim BL As New BeamLoad
            Dim LoadName As String = ""
            Dim LRFDvsASD As Integer = DS.ProjectInfo.UnitSystem ' LRFD
            Dim FS_Use As Double = 1
            Dim PyScaleFactor As Double = 1
            ' The stage index is capped at the number of stages, and every per-stage result below
            ' is written at n, not at MyN1.
            Dim n As Integer = Math.Min(MyN1, DS.GetNumberOfStages)
            ' FS defaults to 1. It is replaced by the stage's wall factor when that is enabled,
            ' and then by the design-approach factor when UseDA_FS_STR is set, which therefore
            ' takes precedence.
            If DS.Staging(0).S(n).UseWallFS Then
                FS_Use = DS.Staging(0).S(n).FS_STR_Wall
            End If
            If UseDA_FS_STR Then
                FS_Use = MyDesignApproachFSTR
            End If
            ' With a soil code active, its F_LV becomes the PyScaleFactor passed to the ultimate
            ' checks, and its overstress settings are applied to ABM.
            If DS.Staging(0).S(n).SoilCode_Use Or DS.Staging(0).S(n).UseMultipleCodes Then
                Dim TempCode As New General_SoilCode
                Reset_SoilCode(TempCode)
                DS.Return_TempUserCode(n, DS.Return_UserCodeIndex, TempCode)
                PyScaleFactor = TempCode.S(0).F_LV
                DS.SetBeamCheckOverstress(TempCode.S(0), ABM)
            End If
            ABM.IncludeWeight = True
            ABM.IsEQK = DS.IsSeismic(n)
            ' The Catch swallows any failure and marks the stage as having no results. Values
            ' already written, such as Pult, can remain while the allowable values stay as they were.
            Try
                MySP.MyXML(n).Add_SimpleText("Examine ultimate structural capacity for steel strut at Elev. " & Math.Round(MySP.Z, 3) & DS.ProjectInfo.UnitL & " stage" & n)
                ' The section type picks the check: 0 is a steel strut, and 1 is a hydraulic
                ' strut's main section followed by its rated-strength check. For 2 the loads go to
                ' a timber post analysis. Each of these fills ABM and BL.
                Select Case MySP.StrutSectionType
                    Case 0
                        Check_Steel_Strut(n, ABM, BL, MySP, P3.Struts(MySP.Index), SteelCodes(DS.MySupportSteelCodeULT), True, True, LoadName, LRFDvsASD, i, DS.ProjectInfo, False, DS, MySP.MyXML(n), MySP.IncludeSecondaryPY, PyScaleFactor)
                    Case 1
                        Check_Steel_Strut(n, ABM, BL, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeULT), True, True, LoadName, LRFDvsASD, i, DS.ProjectInfo, False, DS, MySP.MyXML(n), MySP.IncludeSecondaryPY, PyScaleFactor)
                        P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(ABM, False, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeULT).IsService, BL)
                    Case 2
                        Dim TD As New TimberPileSTRdesign
                        StrutSupportPassBeamLoads(n, ABM, BL, MySP, P3.TimberStrutSections(MySP.Index), True, True, i, DS.ProjectInfo, True, DS, MySP.MyXML(n), MySP.IncludeSecondaryPY, PyScaleFactor, SteelCodes(DS.MySupportConcCodeULT).LF_DL, 0, P3)
                        TD.AnalyzePost(P3.TimberStrutSections(MySP.Index), BL, ABM, DS.ProjectInfo, P3.Timber(P3.TimberStrutSections(MySP.Index).TimbMatIndex), TimberCodes(DS.TimberCodeIndex), True, True, MySP.MyXML(n))
                End Select
                MySP.ResultsExist(n) = True
                ' Ultimate values are stored before any FS reduction, so Pult and MxULT keep the
                ' unfactored capacities.
                MySP.Pult(n) = ABM.Pa
                MySP.PultSTR(n) = ABM.Pa
                MySP.MxULT(n) = ABM.MaX
                MySP.MyULT(n) = ABM.MaY
                If MySP.StrutSectionType <> 2 Then
                    ' When the allowable steel code differs from the ultimate one, the check is
                    ' rerun under the allowable code with a PyScaleFactor of 1. Its results
                    ' replace those in ABM, and FS_ULT is 1 because no factor is applied.
                    If DS.MySupportSteelCodeULT <> DS.MySupportSteelCodeALL Then
                        MySP.MyXML(n).Add_SimpleText("Allowable structural design code is different from code for defining ultimate strut capacity.")
                        MySP.MyXML(n).Add_SimpleText("Examine service structural capacity for steel strut at Elev. " & Math.Round(MySP.Z, 3) & DS.ProjectInfo.UnitL & " stage" & n)

                        Select Case MySP.StrutSectionType
                            Case 0
                                Check_Steel_Strut(n, ABM, BL, MySP, P3.Struts(MySP.Index), SteelCodes(DS.MySupportSteelCodeALL), True, True, LoadName, LRFDvsASD, i, DS.ProjectInfo, True, DS, MySP.MyXML(n), MySP.IncludeSecondaryPY, 1)
                            Case 1
                                Check_Steel_Strut(n, ABM, BL, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeALL), True, True, LoadName, LRFDvsASD, i, DS.ProjectInfo, True, DS, MySP.MyXML(n), MySP.IncludeSecondaryPY, 1)
                                P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(ABM, True, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeALL).IsService, BL)
                        End Select
                        MySP.ResultsExist(n) = True
                        MySP.FS_ULT(n) = 1

                    Else
                        MySP.MyXML(n).Add_SimpleText("Determine allowable strut loads and stress ratio using a safety factor " & "FS= " & Math.Round(FS_Use, 3))
                        ' adjust the allowable compressive force
                        MySP.FS_ULT(n) = FS_Use
                        ' Otherwise capacities are divided by FS and the stress ratio is
                        ' multiplied by it. With FS=1.5, MaX of 300 becomes 200, Pa of 900 becomes
                        ' 600, and a ratio of 0.4 becomes 0.6.
                        Dim VALASDCALC As Double
                        VALASDCALC = ABM.MaX
                        ABM.MaX /= FS_Use
                        MySP.MyXML(n).Add_TwoParameterFractionExtended("Design moment capacity in x M", "x.all", "M", "x.ult", "", "FS", "", "", Math.Round(ABM.MaX, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, VALASDCALC, 1, 1, FS_Use)
                        ABM.MaY /= FS_Use
                        VALASDCALC = ABM.Pa
                        ABM.Pa /= FS_Use
                        MySP.MyXML(n).Add_TwoParameterFractionExtended("Design axial load capacity in x P", "all", "P", "ult", "", "FS", "", "", Math.Round(ABM.Pa, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, VALASDCALC, 1, 1, FS_Use)
                        ABM.StressCheck *= FS_Use
                        ' A hydraulic strut with a rated strength and a zero ratio gets its ratio
                        ' from the stage force Fx over the reduced Pa. For FS above 1, Pa is first
                        ' limited to the rated Pall and the rated check is rerun. A Pa of zero or
                        ' less gives 100.
                        If ABM.StressCheck = 0 And MySP.StrutSectionType = 1 Then
                            If P3.HydraulicStruts(MySP.Index).HasRatedStrength Then
                                If ABM.Pa > 0 Then
                                    ABM.StressCheck = MySP.Fx(n) / ABM.Pa
                                    If FS_Use > 1 Then
                                        ABM.Pa = Math.Min(ABM.Pa, P3.HydraulicStruts(MySP.Index).Pall)
                                        P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(ABM, True, MySP.Lfree, False, BL)
                                        ABM.StressCheck = MySP.Fx(n) / ABM.Pa
                                    End If
                                Else
                                    ABM.StressCheck = 100
                                End If
                            End If
                        End If
                        MySP.MyXML(n).Add_TwoParameterMultiply("Stress check STR", "all", "STR", "ult", "FS", "", Math.Round(ABM.StressCheck, 3), " ")
                        MySP.ResultsExist(n) = True
                    End If
                Else
                    ' Timber struts are reduced by FS only when the timber code is not a service
                    ' code. Otherwise the analyzed values are kept, FS_ULT is not written here,
                    ' and ResultsExist stays True from above.
                    If Not TimberCodes(DS.TimberCodeIndex).IsService Then
                        MySP.MyXML(n).Add_SimpleText("Determine allowable strut loads and stress ratio using a safety factor " & "FS= " & Math.Round(FS_Use, 3))
                        ' adjust the allowable compressive force
                        MySP.FS_ULT(n) = FS_Use
                        Dim VALASDCALC As Double
                        VALASDCALC = ABM.MaX
                        ABM.MaX /= FS_Use
                        MySP.MyXML(n).Add_TwoParameterFractionExtended("Design moment capacity in x M", "x.all", "M", "x.ult", "", "FS", "", "", Math.Round(ABM.MaX, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, VALASDCALC, 1, 1, FS_Use)
                        ABM.MaY /= FS_Use
                        VALASDCALC = ABM.Pa
                        ABM.Pa /= FS_Use
                        MySP.MyXML(n).Add_TwoParameterFractionExtended("Design axial load capacity in x P", "all", "P", "ult", "", "FS", "", "", Math.Round(ABM.Pa, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, VALASDCALC, 1, 1, FS_Use)
                        ABM.StressCheck *= FS_Use
                        MySP.MyXML(n).Add_TwoParameterMultiply("Stress check STR", "all", "STR", "ult", "FS", "", Math.Round(ABM.StressCheck, 3), " ")
                        MySP.ResultsExist(n) = True
                    End If
                End If


                ' The reported moment is the larger of the x and y totals, each summing its two BL
                ' moment terms.
                MySP.M(n) = Math.Max(BL.Mx + BL.MxDL, BL.Myy + BL.MyDL)
                ' Allowable values come from ABM after any reduction above, and PallGEO and
                ' PultGEO are reset to 0 for this stage.
                MySP.MxALL(n) = ABM.MaX
                MySP.MyALL(n) = ABM.MaY
                MySP.Pall(n) = ABM.Pa
                MySP.PallSTR(n) = ABM.Pa
                MySP.StressCheck(n) = Math.Round(ABM.StressCheck, 3)
                MySP.StressCheckSTR(n) = MySP.StressCheck(n)
                MySP.PallGEO(n) = 0
                MySP.PultGEO(n) = 0
            Catch ex As Exception
                MySP.ResultsExist(n) = False
            End Try
        End Sub

    End Class

End Module
