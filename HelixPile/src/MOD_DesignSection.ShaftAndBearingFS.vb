' Works out the factors of safety that divide pile shaft and bearing capacity for one design
' stage, and fills report tables and drawing inputs for helical piles. Each FS function starts
' from the helical settings or the stage's custom value. A risk method in the helical settings
' returns early. Otherwise a selected soil code, then a temporary user code from multiple codes,
' overwrite the value, so the last source that applies wins. Return_SoilCodePileType repeats the
' pile-type-to-row mapping the FS functions use. The table builders write labels into columns 0
' and 1 and one column per stage from column 2 on.
Option Strict Off
Option Explicit On

Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Returns the shaft FS for stage MyN, or the skin-bond FS when UseBondValue is True.
        ''' Soil-code shaft values always come from resistance row 2 and the tension column GammaST,
        ''' whatever the pile type. Any exception inside the Try is swallowed, and whichever values
        ''' were reached before it are returned.
        ''' </summary>
        Function Return_FS_ShaftHelical(ByRef MyN As Integer, ByRef DS As DesignSection,
                                        ByRef UseBondValue As Boolean, ByRef HA As Helical_Analysis_Settings) As Double


            ' Example: FS_HelicalShaft = 0.8 gives 1.0 here, but a stage custom FS_PILE_SHAFT of
            ' 0.8 replaces it as is, so only the default is floored at 1.
            Dim FS_PH As Double = Math.Max(1.0,
                                           HA.FS_HelicalShaft)
            If DS.Stages(MyN).UseCustomFSpiles Then FS_PH = DS.Stages(MyN).FS_PILE_SHAFT

            ' A risk method in the helical settings overrides every code path. The FS becomes the
            ' reciprocal of the ultimate resistance factor, e.g. phi = 0.5 gives FS = 2.0. The -1
            ' argument requests the method from the settings rather than a code case.
            If HA.RiskSettings.RiskMethod > 0 Then
                Return 1.0 / HA.Return_PHI_g_ULT(HA.RiskSettings, -1)
            End If

            ' Skin bond starts equal to the shaft FS, so it keeps that value when no code applies.
            Dim FS_SkinBond As Double = FS_PH
            Try
                If DS.Stages(MyN).SoilCode_Use Then

                    ' RcombPiles of the stage's code case selects which column of the GammaST row
                    ' is read.
                    FS_PH = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(2).GammaST(MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RcombPiles)

                    FS_SkinBond = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_Qskin

                End If
                ' Checked after the soil-code block, so a temporary user code overrides soil-code
                ' values when both flags are set. It is read at column 0 and case 0 instead of a
                ' combination index.
                If DS.Stages(MyN).UseMultipleCodes Then
                    Dim MyIndex As Integer = DS.Return_UserCodeIndex()
                    Dim MyTempCode As New MOD_SoilCodes.General_SoilCode(0)
                    DS.Return_TempUserCode(MyN, MyIndex, MyTempCode)

                    FS_PH = MyTempCode.PileR(2).GammaST(0)

                    FS_SkinBond = MyTempCode.S(0).F_Qskin
                End If
            Catch ex As Exception

            End Try

            ' Both values have been computed by now; the flag only chooses which one is returned.
            If UseBondValue = False Then
                Return FS_PH
            Else
                Return FS_SkinBond
            End If
        End Function

        ''' <summary>
        ''' Returns the bearing (tip) FS for stage MyN. The pile type picks a resistance row: 0 for
        ''' helical, 1 for drilled, micropile and similar types, 2 for HP310. The row layout differs
        ''' for codes with AASHTO definitions. Any exception is swallowed, and the last FS_PH
        ''' assigned is returned.
        ''' </summary>
        Function Return_FS_Bearing(ByRef MyN As Integer, ByRef DS As DesignSection,
                                   ByRef PILE_TYPE As Integer, ByRef SL As MODsoils.Soil, ByRef HA As Helical_Analysis_Settings) As Double


            Dim FS_PH As Double = Math.Max(1.0,
                                           HA.FS_HelicalBearing)
            If DS.Stages(MyN).UseCustomFSpiles Then FS_PH = DS.Stages(MyN).FS_PILE_BEARING
            ' Row 2 is the fallback for pile types not listed in the Select blocks below.
            Dim MyIndex As Integer = 2
            Try
                ' Unlike the shaft functions, this risk check sits inside the Try. An exception
                ' from Return_PHI_g_ULT here is therefore swallowed and the default FS is
                ' returned.
                If HA.RiskSettings.RiskMethod > 0 Then
                    Return 1.0 / HA.Return_PHI_g_ULT(HA.RiskSettings, -1)
                End If

                If DS.Stages(MyN).SoilCode_Use Then
                    ' A code case can name its own risk method, passed in place of -1, and that
                    ' also ends the function early.
                    If MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RiskBasedMethodForPileCapacity > 0 Then
                        Return 1.0 / HA.Return_PHI_g_ULT(HA.RiskSettings,
                                MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RiskBasedMethodForPileCapacity)
                    End If
                    If MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).HasAASHTOdefs = False Then
                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                                MyIndex = 2
                            Case PileTypes.CIDH_PILE_BEARING,
                                     PileTypes.MICROPILE_PILE_BEARING_2,
                                     PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                                MyIndex = 1

                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select

                        ' Non-AASHTO codes give a partial factor GammaB that is used directly as
                        ' the FS, at the case's load combination column.
                        FS_PH = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(MyIndex).GammaB(MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RcombPiles)
                    Else
                        ' AASHTO rows default to 1 for unlisted types, and TUBFIX moves to row 2.
                        ' The row numbering therefore differs from the non-AASHTO branch.
                        MyIndex = 1

                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                                MyIndex = 1
                            Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2
                                MyIndex = 1
                            Case PileTypes.TUBFIX_PILE_BEARING
                                MyIndex = 2

                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select
                        ' AASHTO gives a resistance factor per soil type, so the FS is its
                        ' reciprocal. Example: a tip resistance factor of 0.4 gives FS = 2.5.
                        FS_PH = 1.0 / MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR_AASHTO(MyIndex).Return_TipResist(SL.SoilType, MyIndex)
                    End If
                End If
                ' A temporary user code built for this stage overrides any soil-code result above.
                If DS.Stages(MyN).UseMultipleCodes Then
                    Dim MyIndex1 As Integer = DS.Return_UserCodeIndex()
                    Dim MyTempCode As New MOD_SoilCodes.General_SoilCode(0)
                    DS.Return_TempUserCode(MyN, MyIndex1, MyTempCode)

                    ' The user code's risk method, when set, returns immediately, as in the
                    ' soil-code branch.
                    If MyTempCode.S(0).RiskBasedMethodForPileCapacity > 0 Then
                        Return 1.0 / HA.Return_PHI_g_ULT(HA.RiskSettings,
                                MyTempCode.S(0).RiskBasedMethodForPileCapacity)
                    End If

                    ' MyIndex still holds the row chosen earlier: 2 by default, or the soil-code
                    ' row. Both branches below overwrite FS_PH, so this value is kept only if a
                    ' later step throws.
                    Dim MyPR As MOD_SoilCodes.PileResistanceFactors = MyTempCode.PileR(MyIndex)
                    FS_PH = MyPR.GammaB(0)

                    If MyTempCode.HasAASHTOdefs = False Then


                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                                MyIndex = 2
                            Case PileTypes.CIDH_PILE_BEARING,
                                     PileTypes.MICROPILE_PILE_BEARING_2,
                                     PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                                MyIndex = 1
                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select

                        ' Same row mapping as the soil-code branch, but the combination column
                        ' comes from the user code's case 0.
                        FS_PH = MyTempCode.PileR(MyIndex).GammaB(MyTempCode.S(0).RcombPiles)
                    Else
                        MyIndex = 1

                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING
                                MyIndex = 1
                            Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2
                                MyIndex = 1
                            Case PileTypes.TUBFIX_PILE_BEARING
                                MyIndex = 2
                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select
                        ' As in the AASHTO soil-code branch, the FS is the reciprocal of the
                        ' soil-type tip factor.
                        FS_PH = 1.0 / MyTempCode.PileR_AASHTO(MyIndex).Return_TipResist(SL.SoilType, MyIndex)
                    End If
                End If
            Catch ex As Exception

            End Try

            Return FS_PH

        End Function

        ''' <summary>
        ''' Returns the shaft FS, or the skin-bond FS when UseBondValue is True, for any pile type.
        ''' OptIsTension picks the tension column GammaST over the compression column GammaS. Codes
        ''' with AASHTO definitions leave both values at their defaults here. Exceptions inside the
        ''' Try are swallowed.
        ''' </summary>
        Function Return_FS_Shaft(ByRef MyN As Integer, ByRef DS As DesignSection,
                                 ByRef UseBondValue As Boolean, ByRef PILE_TYPE As Integer,
                                 OptIsTension As Boolean, ByRef HA As Helical_Analysis_Settings) As Double
            Dim FS_PH As Double = Math.Max(1.0,
                                           HA.FS_HelicalShaft)
            If DS.Stages(MyN).UseCustomFSpiles Then FS_PH = DS.Stages(MyN).FS_PILE_SHAFT

            Dim FS_SkinBond As Double = FS_PH
            Dim MyIndex As Integer = 2
            Try
                If HA.RiskSettings.RiskMethod > 0 Then
                    Return 1.0 / HA.Return_PHI_g_ULT(HA.RiskSettings, -1)
                End If
                If DS.Stages(MyN).SoilCode_Use Then

                    ' Only non-AASHTO soil codes change the shaft FS. With an AASHTO code, FS_PH
                    ' and FS_SkinBond keep the helical or custom defaults.
                    If MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).HasAASHTOdefs = False Then
                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                                MyIndex = 2
                            Case PileTypes.CIDH_PILE_BEARING,
                                     PileTypes.MICROPILE_PILE_BEARING_2,
                                     PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                                MyIndex = 1

                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select

                        ' The same load combination column serves both the compression and tension
                        ' factors.
                        Dim MyRcomb As Integer = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RcombPiles
                        If OptIsTension = False Then
                            FS_PH = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(MyIndex).GammaS(MyRcomb)
                        Else
                            FS_PH = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(MyIndex).GammaST(MyRcomb)
                        End If

                        FS_SkinBond = MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_Qskin
                    End If
                End If
                If DS.Stages(MyN).UseMultipleCodes Then
                    Dim MyIndex1 As Integer = DS.Return_UserCodeIndex()
                    Dim MyTempCode As New MOD_SoilCodes.General_SoilCode(0)
                    DS.Return_TempUserCode(MyN, MyIndex1, MyTempCode)

                    ' A user code with AASHTO definitions leaves FS_PH unchanged. The skin bond
                    ' below is still read from it.
                    If MyTempCode.HasAASHTOdefs = False Then

                        Dim MyPR As MOD_SoilCodes.PileResistanceFactors

                        Select Case PILE_TYPE
                            Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                                MyIndex = 2
                            Case PileTypes.CIDH_PILE_BEARING,
                                     PileTypes.MICROPILE_PILE_BEARING_2,
                                     PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                                MyIndex = 1
                            Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                        End Select

                        If OptIsTension = False Then
                            MyPR = MyTempCode.PileR(MyIndex)
                            FS_PH = MyPR.GammaS(0)
                        Else
                            MyPR = MyTempCode.PileR(MyIndex)
                            FS_PH = MyPR.GammaST(0)
                        End If
                    End If

                    ' Always read from the user code's case 0, so it replaces any skin bond the
                    ' soil code set.
                    FS_SkinBond = MyTempCode.S(0).F_Qskin
                End If
            Catch ex As Exception

            End Try

            If UseBondValue = False Then
                Return FS_PH
            Else
                Return FS_SkinBond
            End If
        End Function

        ''' <summary>
        ''' Returns the resistance-factor row the FS functions would use for this pile type and
        ''' stage. The result is 2 when neither a soil code nor multiple codes apply. This function
        ''' has no Try, so a bad code index or stage raises an exception to the caller.
        ''' </summary>
        Function Return_SoilCodePileType(ByRef MyN As Integer,
                                             ByRef DS As DesignSection,
                                             ByRef PILE_TYPE As Integer) As Integer
            Dim MyIndex As Integer = 2
            If DS.Stages(MyN).SoilCode_Use Then


                If MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index).HasAASHTOdefs = False Then


                    Select Case PILE_TYPE
                        Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                            MyIndex = 2
                        Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2,
                                 PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                            MyIndex = 1

                        Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                    End Select
                Else
                    ' AASHTO tables use row 1 for most types. Only TUBFIX (2) and helical (0)
                    ' differ.
                    MyIndex = 1
                    Select Case PILE_TYPE
                        Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                            MyIndex = 1
                        Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2
                            MyIndex = 1
                        Case PileTypes.TUBFIX_PILE_BEARING
                            MyIndex = 2
                        Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                    End Select
                End If
            End If
            ' When multiple codes are on, the user code's mapping overrides the soil-code row,
            ' matching the precedence in the FS functions.
            If DS.Stages(MyN).UseMultipleCodes Then
                Dim MyIndex1 As Integer = DS.Return_UserCodeIndex()
                Dim MyTempCode As New MOD_SoilCodes.General_SoilCode(0)
                DS.Return_TempUserCode(MyN, MyIndex1, MyTempCode)

                If MyTempCode.HasAASHTOdefs = False Then


                    Select Case PILE_TYPE
                        Case PileTypes.HP310_PILE_BEARING, PileTypes.HP310_PILE_BEARING_INTERLOCKED
                            MyIndex = 2
                        Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2,
                                 PileTypes.DEEP_SOIL_MIX_PILES, PileTypes.TUBFIX_PILE_BEARING, PileTypes.PILE_IN_LIQ3
                            MyIndex = 1

                        Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                    End Select

                Else
                    MyIndex = 1
                    Select Case PILE_TYPE
                        Case PileTypes.HP310_PILE_BEARING
                            MyIndex = 1
                        Case PileTypes.CIDH_PILE_BEARING,
                                 PileTypes.MICROPILE_PILE_BEARING_2
                            MyIndex = 1
                        Case PileTypes.TUBFIX_PILE_BEARING
                            MyIndex = 2
                        Case PileTypes.HELICAL_PILE_BEARING : MyIndex = 0
                    End Select
                End If
            End If

            Return MyIndex
        End Function


        ''' <summary>
        ''' Regenerates plate positions on every pile support against the shared helical anchor
        ''' list. On Error Resume Next lets a failure on one pile skip to the next.
        ''' </summary>
        Public Sub UpdateAllPlatePositions(OptIncludeExternalRC As Boolean)
            On Error Resume Next
            For i = 0 To Me.PileSupports.Count - 1
                Me.PileSupports(i).MyPile.GeneratePlatePositions(OptIncludeExternalRC, Project3D.HelicalAnchors)
            Next

        End Sub


        ''' <summary>
        ''' Fills S with a per-stage summary of helical analysis assumptions. Rows 0 to 9 are the
        ''' items, columns 0 and 1 the labels, and column stage + 2 each stage. Numbers are assigned
        ''' to String cells by implicit conversion, which Option Strict Off allows.
        ''' </summary>
        Public Sub GenerateHelicalAnalysisAssumptionsTable(ByRef S(,) As String)

            Dim MyStep As Integer


            ' The row bound comes from this shared constant, and rows up to 9 are written below.
            ' The constant must therefore be at least 10, or the assignments go out of range.
            ReDim S(SurchargeMethod_Wedge_SoilThrustFirst - 1, Stages.Count + 1)

            S(0, 0) = " " : S(0, 1) = "Stage"

            S(1, 0) = "FS Bearing" : S(1, 1) = "-"
            S(2, 0) = "FS Shaft" : S(2, 1) = "-"
            S(3, 0) = "Degign" : S(3, 1) = "Time (years)"
            S(4, 0) = "Tip" : S(4, 1) = "Resistance"

            S(5, 0) = "Limit" : S(5, 1) = "sigma v'"
            S(6, 0) = "Shaft" : S(6, 1) = "Friction"
            S(7, 0) = "Shaft Friction" : S(7, 1) = "Method"
            S(8, 0) = "Corrosion" : S(8, 1) = "Method"
            S(9, 0) = "Plate" : S(9, 1) = "Method"

            Dim MyN As Integer
            For MyStep = 0 To Me.Stages.Count - 1
                MyN = MyStep + 2
                S(0, MyN) = Me.Stages(MyStep).Name

                ' With a soil code, the FS depends on the load combination and not on one number,
                ' so no value is shown.
                If Me.Stages(MyStep).SoilCode_Use = False Then
                    S(1, MyN) = Math.Round(Stages(MyStep).HelicalSettings.FS_HelicalBearing, 3)
                    S(2, MyN) = Math.Round(Stages(MyStep).HelicalSettings.FS_HelicalShaft, 3)
                Else
                    S(1, MyN) = "Load comb."
                    S(2, MyN) = "Load comb."
                End If
                ' Design time and corrosion method are shown only when design life is examined.
                ' Corrosion approaches other than 0 or 1 print N/A.
                If Me.Stages(MyStep).HelicalSettings.ExamineDesignLife Then
                    S(3, MyN) = Me.Stages(MyStep).HelicalSettings.TimeDesign

                    Dim MyCorrosionText As String = "N/A"
                    Select Case Me.Stages(MyStep).HelicalSettings.CorrosionApproach
                        Case 0 : MyCorrosionText = "ICC AC355"
                        Case 1 : MyCorrosionText = "AASHTO(2004)"
                    End Select
                    S(8, MyN) = MyCorrosionText
                Else
                    S(3, MyN) = "N/A" : S(8, MyN) = "N/A"
                End If

                If Me.Stages(MyStep).HelicalSettings.IncludeTipResistance Then
                    S(4, MyN) = "Included"
                Else
                    S(4, MyN) = "Ignored"
                End If

                If Me.Stages(MyStep).HelicalSettings.UseLimitingEffectiveStress Then
                    S(5, MyN) = Math.Round(Stages(MyStep).HelicalSettings.LimitSVE, 2) & " " & [GeneralInfo]().UnitS
                Else
                    S(5, MyN) = "N/A"
                End If
                If Me.Stages(MyStep).HelicalSettings.IncludeShaftFriction Then
                    S(6, MyN) = "Included"

                    ' The shaft method is read from the first pile support for every stage, so at
                    ' least one support must exist. Soil bonds are reported only when the shaft is
                    ' grouted, bonds are enabled, and the grout is wider than the helical anchor's
                    ' Dp.
                    If Me.PileSupports(0).MyPile.ShaftIsGrouted Then
                        If Me.Stages(MyStep).HelicalSettings.UseSoilBonds = True Then
                            If Me.PileSupports(0).MyPile.ShaftGroutDiameter > MOD_3D_Project.HelicalAnchors(PileSupports(0).MyPile.Index).Dp Then
                                S(7, MyN) = "Soil bonds"
                            Else
                                S(7, MyN) = "Effective stress"
                            End If
                        Else
                            S(7, MyN) = "Effective stress"
                        End If

                    Else
                        S(7, MyN) = "Effective stress"
                    End If
                Else
                    S(6, MyN) = "Ignored"
                    S(7, MyN) = "N/A"
                End If

                Dim MyText As String = " "
                ' Unlisted equation codes leave the single-space placeholder.
                Select Case Me.Stages(MyStep).HelicalSettings.BearingCapEquation
                    Case 1 : MyText = "Meyerhof/Hansen"

                    Case 0 : MyText = "Vesic-1974"
                    Case 2 : MyText = "SPT"
                    Case 3 : MyText = "CPT"
                    Case 4 : MyText = "Eurocode 7"
                    Case 5 : MyText = "Sprangler Handy"
                    Case 6 : MyText = "Brinch Hansen"

                    Case 7 : MyText = "Texas Cone"
                    Case 8 : MyText = "Salman 24 (rock)"
                    Case 9 : MyText = "DCP (TRM)"
                    Case 10 : MyText = "IS 2911 (2010)"
                    Case 11 : MyText = "RIL 230/07, 254/16"
                End Select

                ' Appends +T-z only when settlement analysis runs and also defines the capacity.
                If Me.Stages(MyStep).HelicalSettings.PerformSettlementAnalysis And Me.Stages(MyStep).HelicalSettings.DefineCapFromSettlement Then MyText &= "+T-z"


                S(9, MyN) = MyText


            Next


        End Sub


        ''' <summary>
        ''' Fills an 8-row table of effective-stress shaft friction inputs per stage, with labels in
        ''' columns 0 and 1 and stages from column 2. Values appear only when shaft friction is
        ''' included and soil bonds are off. Every other stage gets N/A in rows 1 to 7.
        ''' </summary>
        Public Sub GenerateHelicalAnalysisAssumptionsTable_EffectiveStressMethod(ByRef S(,) As String)

            Dim MyStep As Integer
            Dim MyN As Integer


            ReDim S(7, Stages.Count + 1)

            S(0, 0) = " " : S(0, 1) = "Stage"

            S(1, 0) = "Friction" : S(1, 1) = "on steel(%)"
            S(2, 0) = "Friction" : S(2, 1) = "on grout (%)"

            S(3, 0) = "Adhesion factor" : S(3, 1) = "alpha c' or Su"

            S(4, 0) = "c1_limit" : S(4, 1) = "(" & [GeneralInfo]().UnitS & ")"
            S(5, 0) = "adhesion" : S(5, 1) = "factor at c1"

            S(6, 0) = "c2_limt" : S(6, 1) = "(" & [GeneralInfo]().UnitS & ")"
            S(7, 0) = "adhesion" : S(7, 1) = "factor at c2"

            For MyStep = 0 To Me.Stages.Count - 1
                MyN = MyStep + 2
                S(0, MyN) = Me.Stages(MyStep).Name

                If Me.Stages(MyStep).HelicalSettings.IncludeShaftFriction = True And Me.Stages(MyStep).HelicalSettings.UseSoilBonds = False Then
                    S(1, MyN) = Math.Round(Stages(MyStep).HelicalSettings.DFRP, 2)
                    S(2, MyN) = Math.Round(Stages(MyStep).HelicalSettings.DFRC, 2)

                    ' Adhesion mode 1 reports a single multiplier. Mode 0 reports two limit and
                    ' factor pairs. Any other mode shows N/A in rows 3 to 7.
                    If Me.Stages(MyStep).HelicalSettings.MyTB.Adhesion_Mode = 1 Then
                        S(3, MyN) = Math.Round(Stages(MyStep).HelicalSettings.MyTB.Cmult, 3)
                    Else
                        S(3, MyN) = "N/A"
                    End If

                    If Me.Stages(MyStep).HelicalSettings.MyTB.Adhesion_Mode <> 0 Then
                        S(4, MyN) = "N/A" : S(5, MyN) = "N/A" : S(6, MyN) = "N/A" : S(7, MyN) = "N/A"
                    Else
                        S(4, MyN) = Math.Round(Stages(MyStep).HelicalSettings.MyTB.Clim1, 3)
                        S(5, MyN) = Math.Round(Stages(MyStep).HelicalSettings.MyTB.aC1, 3)
                        S(6, MyN) = Math.Round(Stages(MyStep).HelicalSettings.MyTB.Clim2, 3)
                        S(7, MyN) = Math.Round(Stages(MyStep).HelicalSettings.MyTB.aC2, 3)
                    End If

                Else
                    S(1, MyN) = "N/A" : S(2, MyN) = "N/A" : S(3, MyN) = "N/A" : S(4, MyN) = "N/A" : S(5, MyN) = "N/A" : S(6, MyN) = "N/A" : S(7, MyN) = "N/A"
                End If

            Next


        End Sub


        ''' <summary>
        ''' Copies the stage's surface line points into parallel X and Y arrays of the same upper
        ''' bound. Both arrays are reallocated, so earlier contents are discarded.
        ''' </summary>
        Public Sub GenerateSurfaceArray(ByRef MyN As Integer, ByRef x() As Double, ByRef y() As Double)

            Dim i As Integer

            ReDim x(Me.Stages(MyN).SurfaceL.GetUpperBound(0))
            ReDim y(Me.Stages(MyN).SurfaceL.GetUpperBound(0))


            For i = 0 To Me.Stages(MyN).SurfaceL.GetUpperBound(0)
                x(i) = Me.Stages(MyN).SurfaceL(i).X
                y(i) = Me.Stages(MyN).SurfaceL(i).Y
            Next

        End Sub


        ''' <summary>
        ''' Counts the selected result diagrams and splits the drawing space left of the pile among
        ''' them. It then calls the overload that draws them. MyDrawResults must reach index 52 and
        ''' the constant's index.
        ''' </summary>
        Public Sub DrawLateralAnalysisResults(ByRef g As System.Drawing.Graphics,
                                              ByRef MyN As Integer, ByRef SP As MOD_PileClass.Pile,
                                              ByRef MyDrawResults() As Boolean, ByRef MyG As MODgraphs.GraphSetting,
                                              ByRef MyXo As Integer, ByRef MyYo As Integer,
                                               ByRef OptShowAxistype As Integer)
            Dim MyDrawLimit As Integer = -1

            ' MyDrawLimit starts at -1, so it ends as the number of selected diagrams minus one.
            ' It stays -1 when nothing is selected, and then nothing is drawn.
            If MyDrawResults(0) = True Then MyDrawLimit += 1 'Safety Diagram
            If MyDrawResults(6) = True Then MyDrawLimit += 1 'Axial Force
            If MyDrawResults(8) = True Then MyDrawLimit += 1 'Deflection
            If MyDrawResults(9) = True Then MyDrawLimit += 1 'Reaction
            If MyDrawResults(DesignSection.SurchargeMethod_Wedge_SoilThrustFirst) = True Then MyDrawLimit += 1 'Reaction
            If MyDrawResults(42) = True Then MyDrawLimit += 1 'stress
            ' Options 44 and 48 share one diagram slot, so selecting both still adds only one.
            If MyDrawResults(44) = True Or MyDrawResults(48) = True Then MyDrawLimit += 1 'stress 
            If MyDrawResults(49) = True Then MyDrawLimit += 1 'stress  
            If MyDrawResults(50) = True Then MyDrawLimit += 1 'stress stage
            If MyDrawResults(51) = True Then MyDrawLimit += 1 'stress Force
            If MyDrawResults(52) = True Then MyDrawLimit += 1 'stress Moment

            If MyDrawLimit >= 0 Then
                ' Example: the pile is 20 units right of the project's left edge and ScaleX is 25,
                ' giving 500 px. Minus a 150 px margin leaves 350, with a 100 px floor. Two
                ' diagrams get 175 px each, and MydL converts that back to 7 model units.
                Dim MydX As Double = (SP.MyPile.X - Me.ProjectInfo.Left) * MyG.ScaleX
                MydX -= 150.0
                MydX = Math.Max(MydX, 100.0)
                MydX /= (MyDrawLimit + 1)
                Dim MydL As Double = MydX / MyG.ScaleX
                DrawLateralAnalysisResults(g, MyN, SP, MyDrawResults, MyG, MyXo, MyYo, MydX, MydL, SP.MyRes, OptShowAxistype)
            End If

        End Sub

      
    End Class

End Module
