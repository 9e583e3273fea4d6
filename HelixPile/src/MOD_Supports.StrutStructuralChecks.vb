' Runs structural capacity checks on a strut support for one construction stage. Each strut
' segment is checked by steel, hydraulic or timber section routines, and the results are written
' to the support's report for that stage. A safety factor is resolved first. Ultimate capacities
' are then divided by it, unless a separate allowable steel code governs, in which case the
' segment is checked a second time. Across all segments, the one with the highest stress ratio
' supplies the support's stored capacities and ratios, while the stored moment is the largest
' found on any segment.
Partial Module MOD_Supports
    Partial Public Class Support_New


        ''' <summary>
        ''' MyBML and MyLL are paired by position, so MyLL must hold at least as many loads as MyBML
        ''' has segments. A failure inside one segment is reported and does not stop the checks of
        ''' the remaining segments.
        ''' </summary>
        Public Sub PerformStrutSTRchecks(ByRef MySP As Support, ByRef MyN1 As Integer,
                                         ByRef i As Integer,
                                         ByRef DS As DesignSection,
                                         ByRef UseDA_FS_STR As Boolean,
                                         ByRef MyDesignApproachFSTR As Double,
                                         ByRef MyBML As List(Of Beam_Check),
                                         ByRef MyLL As List(Of BeamLoad),
                                         ByRef P3 As Project3D_Deep)
            Dim TXT As String
            ' A value of 1 means English units, and it is passed on to the steel checks.
            Dim Xunit As Integer = DS.ProjectInfo.UnitSystem 'English=1 

            'first establish FS=1 before checking it against an allowable STR=FS value
            Dim FSstr As Double = 1.0
            ' The reduction factor stays at 1 unless a soil code is active. It is applied only to
            ' the ultimate steel checks; the allowable-code rechecks pass 1.0.
            Dim ReductionFactor As Double = 1.0

            Dim StageNow As Integer = MyN1
            ' The stage index is clamped to the number of stages, so later stages reuse the
            ' settings of the last defined stage.
            Dim sc As Integer = Math.Min(StageNow, DS.GetNumberOfStages)
            Dim isSeismic As Boolean = DS.IsSeismic(StageNow)

            ' Order of precedence is the default of 1, then the wall FS, then the design-approach
            ' FS. The last condition that applies wins.
            If DS.Staging(0).S(sc).UseWallFS Then
                'override the soil code FSprem
                FSstr = DS.Staging(0).S(sc).FS_STR_Wall
            End If
            If UseDA_FS_STR Then
                FSstr = MyDesignApproachFSTR
            End If

            ' The overstress fraction stays at 1 when no soil code applies, and it is copied onto
            ' every segment before that segment is checked.
            Dim MyFractionOverstress As Double = 1.0
            If DS.Staging(0).S(sc).SoilCode_Use Or DS.Staging(0).S(sc).UseMultipleCodes Then
                Dim SC1 As New General_SoilCode
                Reset_SoilCode(SC1)
                DS.Return_TempUserCode(StageNow, DS.Staging(0).S(sc).SoilCode_Index, SC1)
                ReductionFactor = SC1.S(0).F_LV
                MyFractionOverstress = DS.ReturnSteelCheckASDOverstress(SC1.S(0))
            End If

            ' The counter starts at -1 so the first segment gets index 0, matching MyLL(0).
            Dim p As Integer
            p = -1
            ' MAXstr holds the governing stress ratio seen so far, and MaxM holds the largest
            ' moment over all segments, whichever segment governs.
            Dim MAXstr As Double = 0.0
            Dim MaxM As Double = 0.0
            For Each B In MyBML

                p = p + 1

                MySP.MyXML(StageNow).Add_SimpleText("Examine strut segment " & p)
                B.Overstress = MyFractionOverstress
                B.IsEQK = isSeismic

                Dim BL1 As BeamLoad = MyLL(p)
                MySP.MyXML(StageNow).Add_SimpleEqual("L", "x", Math.Round(B.Lx, 3), DS.ProjectInfo.UnitL)
                MySP.MyXML(StageNow).Add_SimpleEqual("L", "y", Math.Round(B.Ly, 3), DS.ProjectInfo.UnitL)
                MySP.MyXML(StageNow).Add_SimpleEqual("L", "b", Math.Round(B.Lb, 3), DS.ProjectInfo.UnitL)
                MySP.MyXML(StageNow).Add_SimpleEqual("M", "xx", Math.Round(BL1.Mx, 3), DS.ProjectInfo.UnitM)
                MySP.MyXML(StageNow).Add_SimpleEqual("P", "axial", Math.Round(BL1.P, 3), DS.ProjectInfo.UnitM)
                MySP.MyXML(StageNow).Add_SimpleEqual("M", "yy", Math.Round(BL1.Myy, 3), DS.ProjectInfo.UnitM)

                Try
                    MySP.MyXML(StageNow).Add_SimpleText("Examine ultimate structural capacity for steel strut at Elev. " & Math.Round(MySP.Z, 3) & DS.ProjectInfo.UnitL & " stage" & StageNow)

                    ' Pull and Pusl both record the axial capacity before any FS division, so the
                    ' stored ultimate values stay unfactored.
                    Dim Pull, Pusl, Mxl, Myl As Double
                    Select Case MySP.StrutSectionType
                        Case 0
                            Check_Steel_Strut(StageNow, B, BL1, MySP, P3.Struts(MySP.Index), SteelCodes(DS.MySupportSteelCodeULT), False, False, TXT, Xunit, i, DS.ProjectInfo, False, DS, MySP.MyXML(StageNow), MySP.IncludeSecondaryPY, ReductionFactor)
                        Case 1
                            Check_Steel_Strut(StageNow, B, BL1, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeULT), False, False, TXT, Xunit, i, DS.ProjectInfo, False, DS, MySP.MyXML(StageNow), MySP.IncludeSecondaryPY, ReductionFactor)
                            ' A hydraulic strut is also checked against its rated strengths after
                            ' the section check.
                            P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(B, False, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeULT).IsService, BL1)

                        Case 2   'Timber section Triangular or Circular
                            Dim tpd As New TimberPileSTRdesign
                            tpd.AnalyzePost(P3.TimberStrutSections(MySP.Index), BL1, B, DS.ProjectInfo, P3.Timber(P3.TimberStrutSections(MySP.Index).TimbMatIndex), TimberCodes(DS.TimberCodeIndex), True, True, MySP.MyXML(StageNow))
                    End Select

                    MySP.ResultsExist(StageNow) = True

                    ' These are read before the FS division below, so they are the ultimate
                    ' capacities.
                    Pull = B.Pa
                    Pusl = B.Pa
                    Mxl = B.MaX
                    Myl = B.MaY

                    If MySP.StrutSectionType <> 2 Then
                        ' When ultimate and allowable steel codes differ, no FS is applied. The
                        ' segment is instead rechecked with the allowable code, whose results
                        ' overwrite B.
                        If DS.MySupportSteelCodeULT <> DS.MySupportSteelCodeALL Then
                            'use the code for stresses other than in compresssion
                            MySP.MyXML(StageNow).Add_SimpleText("Allowable structural design code is different from code for defining ultimate strut capacity.")
                            MySP.MyXML(StageNow).Add_SimpleText("Examine service structural capacity for steel strut at Elev. " & Math.Round(MySP.Z, 3) & DS.ProjectInfo.UnitL & " stage" & StageNow)
                            Select Case MySP.StrutSectionType
                                Case 0
                                    Check_Steel_Strut(StageNow, B, BL1, MySP, P3.Struts(MySP.Index), SteelCodes(DS.MySupportSteelCodeALL), False, False, TXT, Xunit, i, DS.ProjectInfo, True, DS, MySP.MyXML(StageNow), MySP.IncludeSecondaryPY, 1.0)
                                Case 1
                                    Check_Steel_Strut(StageNow, B, BL1, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeALL), True, True, TXT, Xunit, i, DS.ProjectInfo, True, DS, MySP.MyXML(StageNow), MySP.IncludeSecondaryPY, 1.0)
                                    P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(B, True, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeALL).IsService, BL1)
                            End Select

                            MySP.ResultsExist(StageNow) = True
                            ' FS is recorded as 1 because the allowable code, not a factor,
                            ' produced the allowable values.
                            MySP.FS_ULT(StageNow) = 1.0

                        Else

                            ' A single FS converts ultimate values to allowable ones. For example,
                            ' with FS = 2, Pa ult = 500 gives Pa all = 250, and a ratio of 0.4
                            ' against ultimate becomes 0.8 against allowable.
                            MySP.MyXML(StageNow).Add_SimpleText("Determine allowable strut loads and stress ratio using a safety factor FS= " & Math.Round(FSstr, 3))
                            MySP.FS_ULT(StageNow) = FSstr
                            Dim dum0 As Double
                            'ultimate moment in x
                            dum0 = B.MaX
                            B.MaX = B.MaX / FSstr
                            MySP.MyXML(StageNow).Add_TwoParameterFractionExtended("Design moment capacity in x M", "x.all", "M", "x.ult", "", "FS", "", "", Math.Round(B.MaX, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, dum0, 1.0, 1.0, FSstr)

                            'ultimate moment in y
                            B.MaY = B.MaY / FSstr

                            'ultimate axial compression
                            dum0 = B.Pa
                            B.Pa = B.Pa / FSstr

                            MySP.MyXML(StageNow).Add_TwoParameterFractionExtended("Design axial load capacity in x P", "all", "P", "ult", "", "FS", "", "", Math.Round(B.Pa, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, dum0, 1.0, 1.0, FSstr)
                            ' The stress ratio scales inversely to the capacity, so demand over
                            ' allowable equals demand over ultimate times FS.
                            B.StressCheck *= FSstr

                            ' A zero ratio on a hydraulic strut with a rated strength is
                            ' recomputed directly from the stage axial force Fx. For example, Fx =
                            ' 120 and Pa = 250 give 0.48.
                            If (B.StressCheck = 0.0) And MySP.StrutSectionType = 1 Then
                                If P3.HydraulicStruts(MySP.Index).HasRatedStrength Then
                                    If B.Pa > 0.0 Then
                                        B.StressCheck = MySP.Fx(StageNow) / B.Pa
                                        If FSstr > 1 Then
                                            ' With FS above 1, the allowable load is capped at the
                                            ' rated allowable Pall, and the ratio is recomputed
                                            ' against the capped value.
                                            B.Pa = Math.Min(B.Pa, P3.HydraulicStruts(MySP.Index).Pall)
                                            P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(B, True, MySP.Lfree, False, BL1)
                                            B.StressCheck = MySP.Fx(StageNow) / B.Pa
                                        End If
                                    Else
                                        ' A non-positive capacity is marked as a failing ratio of
                                        ' 100 instead of dividing by it.
                                        B.StressCheck = 100.0
                                    End If
                                End If
                            End If

                            MySP.MyXML(StageNow).Add_TwoParameterMultiply("Stress check STR", "all", "STR", "ult", "FS", "", Math.Round(B.StressCheck, 3), " ")
                            MySP.ResultsExist(StageNow) = True

                        End If

                    Else
                        ' For a timber service code, no FS is applied, and the ratio from
                        ' AnalyzePost stands as computed.
                        If MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).IsService = False Then

                            MySP.MyXML(StageNow).Add_SimpleText("Determine allowable strut loads and stress ratio using a safety factor FS= " & Math.Round(FSstr, 3))
                            MySP.FS_ULT(StageNow) = FSstr
                            Dim dum0 As Double
                            'ultimate moment in x
                            dum0 = B.MaX
                            B.MaX = B.MaX / FSstr
                            MySP.MyXML(StageNow).Add_TwoParameterFractionExtended("Design moment capacity in x M", "x.all", "M", "x.ult", "", "FS", "", "", Math.Round(B.MaX, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, dum0, 1.0, 1.0, FSstr)

                            'ultimate moment in y
                            B.MaY = B.MaY / FSstr

                            'ultimate axial compression
                            dum0 = B.Pa
                            B.Pa = B.Pa / FSstr

                            MySP.MyXML(StageNow).Add_TwoParameterFractionExtended("Design axial load capacity in x P", "all", "P", "ult", "", "FS", "", "", Math.Round(B.Pa, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM, dum0, 1.0, 1.0, FSstr)
                            B.StressCheck *= FSstr

                            MySP.MyXML(StageNow).Add_TwoParameterMultiply("Stress check STR", "all", "STR", "ult", "FS", "", Math.Round(B.StressCheck, 3), " ")
                            MySP.ResultsExist(StageNow) = True
                        End If
                    End If

                    ' The moment per segment is the larger of the two axes, each taken as absolute
                    ' load moment plus dead-load moment. For example, Mx = -30 with MxDL = 5 gives
                    ' 35, while Myy = 10 with MyDL = 2 gives 12, so 35 is used.
                    MaxM = Math.Max(MaxM, Math.Max(Math.Abs(BL1.Mx) + BL1.MxDL, Math.Abs(BL1.Myy) + BL1.MyDL))

                    ' Because the test is >=, a later segment with an equal ratio replaces an
                    ' earlier one as governing.
                    If B.StressCheck >= MAXstr Then
                        MAXstr = B.StressCheck
                        MySP.StressCheck(StageNow) = MAXstr
                        MySP.M(StageNow) = Math.Max(Math.Abs(BL1.Mx) + BL1.MxDL, Math.Abs(BL1.Myy) + BL1.MyDL)
                        MySP.MxALL(StageNow) = B.MaX
                        MySP.MyALL(StageNow) = B.MaY
                        MySP.Pall(StageNow) = B.Pa
                        MySP.PallSTR(StageNow) = B.Pa
                        ' The stored ratio is rounded to 3 decimals, while MAXstr keeps the
                        ' unrounded value for later comparisons.
                        MySP.StressCheck(StageNow) = Math.Round(B.StressCheck, 3)
                        MySP.StressCheckSTR(StageNow) = MySP.StressCheck(StageNow)
                        ' Geotechnical capacities are zeroed because only structural capacity is
                        ' assessed for a strut.
                        MySP.PallGEO(StageNow) = 0.0
                        MySP.PultGEO(StageNow) = 0.0
                        ' The ultimate values stored here are the ones captured before FS
                        ' division, not the allowable ones held in B.
                        MySP.Pult(StageNow) = Pull
                        MySP.PultSTR(StageNow) = Pusl
                        MySP.MxULT(StageNow) = Mxl
                        MySP.MyULT(StageNow) = Myl
                    End If
                Catch ex As Exception
                    ' The exception text is written to the stage report, and the loop moves on to
                    ' the next segment.
                    MySP.MyXML(StageNow).Add_SimpleText("Check of strut segment " & p & " could not be completed: " & ex.Message)
                End Try
            Next B
            ' This replaces the governing segment's moment with the largest moment across every
            ' segment that completed its check.
            MySP.M(StageNow) = MaxM
        End Sub

    End Class

End Module
