' Builds and edits the staged design sections of a deep-excavation project. It adds alternating
' excavation and tieback stages to a wall, and caps water tables at the ground surface on tiered
' walls. It builds project-area perimeters and cross-section paths from drawn surface lines and
' map points, each kept only when its dialog is confirmed. It runs a breakwater wizard that adds
' optional wave runup, rundown and seismic stages, and it routes numeric change commands to
' wall-type, spacing and water-density editors. All stage data is reached as
' DesignSection.Staging(wall).S(stage), and GetNumberOfStages is treated as the index of the last
' stage, so stage loops run inclusively up to it.
Imports HelixPile.MOD_DeepSpeech
Imports HelixPile.MOD_DeepEX_ReasonChoices
Imports HelixPile.MOD_Sheetpile
Partial Module MOD_DeepCommandCenter


    Partial Public Class DeepCommandCenters


        ''' <summary>
        ''' For each excavation elevation, appends one stage that lowers the surface. While unused
        ''' tieback elevations remain, it appends a second stage that installs the next tieback,
        ''' pairing them by order. For example, 3 excavation levels and 2 tieback levels give stages
        ''' excavation, tieback, excavation, tieback, excavation. Extra tiebacks beyond the
        ''' excavation count are never installed.
        ''' </summary>
        Public Sub AddTiebacksAndStagesToWall(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection,
                                              ByRef nDES As Integer, ByRef iW As Integer, ByRef angle As Double,
                                              ByRef MyN1 As Integer, ByRef ELexc As List(Of Double), ByRef ELtb As List(Of Double),
                                              ByRef LtbFix As List(Of Double), ByRef LtbFree As List(Of Double), ByRef TBsecIndex As List(Of Integer),
                                              Optional ByRef MyExcSide As Integer = 1)

            Dim MyNewWaterElevationAbsoluteForEx As Double

            Dim nStage As Integer = DS.GetNumberOfStages()
            ' An empty tieback list exits before any stage is added, even when excavation levels
            ' are given.
            If ELtb.Count = 0 Then Exit Sub

            Dim MyFixTBindex As Integer = -1
            Dim nTB As Integer = ELtb.Count - 1

            ' Read once from wall iW-1 at the current last stage, so iW must be at least 1. The
            ' same excavation-side water level is then written into every new stage while the
            ' surface is lowered.
            MyNewWaterElevationAbsoluteForEx = DS.Staging(iW - 1).S(nStage).Water.Zexc

            For i = 0 To ELexc.Count - 1 'Loop through each step of excavation, inclusive first and last excavation steps.See if a tieback is added at that step.

                DS.AddStage(P3)


                nStage = DS.GetNumberOfStages()

                ' Only when MyExcSide is 1 are the surface and water levels set. For any other
                ' side, the stage keeps whatever AddStage gave it.
                If MyExcSide = 1 Then
                    SetSurfaceLevelRight(DS, ELexc(i), nStage, iW, P3, True)
                    SetWaterLevelMultWalls(DS, -1, nStage, MyNewWaterElevationAbsoluteForEx, False, iW)
                    DS.Staging(iW).S(nStage).Water.Z = MyNewWaterElevationAbsoluteForEx
                    DS.Staging(iW - 1).S(nStage).Water.Zexc = MyNewWaterElevationAbsoluteForEx
                End If

                ' This counter advances once per excavation step, so it always equals i.
                MyFixTBindex = MyFixTBindex + 1
                If MyFixTBindex <= nTB Then


                    DS.AddStage(P3)

                    nStage = DS.GetNumberOfStages()
                    ' The wall head of the tieback is the wall x at the tieback elevation, taken
                    ' from the wall's section geometry.
                    Dim xFix As Double = DS.Staging(iW).MyWall.xAtElev(ELtb(MyFixTBindex), 1, P3.WallSections(DS.Staging(iW).MyWall.MyWallIndex))
                    ' The anchor end lies one full tieback length (fixed plus free) back along the
                    ' inclination. With length 5+10=15, cos 0.866 and sin 0.5, it is 12.99 behind
                    ' and 7.5 below the head, e.g. from (0, -3) to (-12.99, -10.5).
                    Dim MyFix_xWall As Double = xFix - (LtbFix(MyFixTBindex) + LtbFree(MyFixTBindex)) * Math.Cos(RAD(angle))
                    Dim MyFix_zWall As Double = ELtb(MyFixTBindex) - (LtbFix(MyFixTBindex) + LtbFree(MyFixTBindex)) * Math.Sin(RAD(angle))

                    ' The tieback goes into the newest stage, so it is installed one stage after
                    ' the excavation that exposes its elevation. The fixed length is passed
                    ' separately from the end coordinates.
                    Call AddNewTieback(DS.Supports, xFix, ELtb(MyFixTBindex), MyFix_xWall, MyFix_zWall, LtbFix(MyFixTBindex), nDES, iW, -1, nStage, -1, DS, P3)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Sets both water levels of every wall in every stage, stage 0 through the last, to the
        ''' given elevation capped at that side's ground surface. With ELwater 5, left surface 8 and
        ''' right surface 2, Z becomes 5 and Zexc becomes 2. The wall loop starts at 1, so
        ''' Staging(0) is left unchanged.
        ''' </summary>
        Public Sub SetWaterTablesTieredWalls(ByRef DS As DesignSection, ByRef ELwater As Double)
            For i = 0 To DS.GetNumberOfStages()
                For j = 1 To DS.GetNumberOfWalls()
                    Dim bL As Double = DS.Staging(j).S(i).GetSurfaceELleft()
                    Dim bR As Double = DS.Staging(j).S(i).GetSurfaceELright()

                    DS.Staging(j).S(i).Water.Z = Math.Min(bL, ELwater)
                    DS.Staging(j).S(i).Water.Zexc = Math.Min(bR, ELwater)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Builds a local-coordinate area (type 1) from a surface line. The area is returned only
        ''' when the dialog's getVals returns True; otherwise Nothing is returned.
        ''' </summary>
        Public Shared Function AddProjectAreaPerimeter(ByRef s As SurfaceLine) As ProjectArea
            Dim pA As ProjectArea
            Dim MyArea As New ProjectArea
            MyArea.Name = "Project area"

            MyArea.Type = 1

            If s.PT IsNot Nothing Then
                ' The loop stops one short of the upper bound, so the last stored point is never
                ' copied, and a one-point line copies nothing.
                For i = 0 To s.PT.GetUpperBound(0) - 1
                    Dim p As New sNodeCl

                    p.x = s.PT(i).X
                    p.y = s.PT(i).Y

                    MyArea.Perimeter.PT.Add(p)
                Next
            End If

            If New FRM_ProjectArea(MyArea, pLang = PLangs.TUR).getVals() Then
                pA = MyArea


            Else
                pA = Nothing
            End If
            Return pA
        End Function
        ''' <summary>
        ''' Builds a global area (type 0) from map points, with x from longitude and y from
        ''' latitude, plus local points from the surface line. It is returned only when the dialog
        ''' is confirmed.
        ''' </summary>
        Public Shared Function AddProjectAreaPerimeter(ByRef s As List(Of GMap.NET.PointLatLng), ByRef s2 As SurfaceLine) As ProjectArea
            Dim pA As ProjectArea

            Dim MyArea As New ProjectArea
            MyArea.Name = "Project area"

            MyArea.Type = 0

            Dim EXCnodeNeqOneFromEND As Integer = 0

            If s.Count > 0 Then
                Dim iEND As Integer = s.Count - 1
                Dim MyRound As Integer = 10
                ' If the first and last map points agree to 10 decimals in both latitude and
                ' longitude, the ring is closed and the repeated last point is dropped. For
                ' example, 5 points with the last equal to the first copy indexes 0 to 3.
                If Math.Round(s(0).Lat, MyRound) = Math.Round(s(iEND).Lat, MyRound) Then
                    If Math.Round(s(0).Lng, MyRound) = Math.Round(s(iEND).Lng, MyRound) Then EXCnodeNeqOneFromEND = 1
                End If

                For i = 0 To iEND - EXCnodeNeqOneFromEND
                    Dim p As New sNodeCl

                    p.x = s(i).Lng
                    p.y = s(i).Lat

                    MyArea.Perimeter.PT_GLOBAL.Add(p)
                Next
            End If


            If s2.PT IsNot Nothing Then
                ' The closing offset is also applied here, on top of the last point this loop
                ' always skips, so a closed map ring drops two trailing local points.
                For i = 0 To s2.PT.GetUpperBound(0) - 1 - EXCnodeNeqOneFromEND
                    Dim p As New sNodeCl

                    p.x = s2.PT(i).X
                    p.y = s2.PT(i).Y

                    MyArea.Perimeter.PT.Add(p)
                Next
            End If

            If New FRM_ProjectArea(MyArea, pLang = PLangs.TUR).getVals() Then
                pA = MyArea


            Else
                pA = Nothing
            End If
            Return pA
        End Function

        'Add cross section to excavation
        Public Shared Sub AddCrossSection(ByRef s As SurfaceLine, ByRef g As Project3D_Deep, ByRef s2 As List(Of GMap.NET.PointLatLng), Optional ForceType As Integer = -1)

            ' After the increment NGS is at least 1, so the first section is numbered 1 and the
            ' number is always appended to the path name.
            Dim NGS As Integer = g.GeoSections.Count
            NGS += 1

            Dim gS As New CrossSectionPlan(g.GetNextGeoSectionTag())
            gS.Name = NGS
            If NGS > 0 Then gS.Path.Name += " " & NGS

            gS.Path.Type = 0
            ' Only a non-negative ForceType overrides the default path type 0.
            If ForceType >= 0 Then gS.Path.Type = ForceType


            If s.PT IsNot Nothing Then
                ' As with project areas, the last local point is skipped. Every global point is
                ' copied, with no closure check.
                For i = 0 To s.PT.GetUpperBound(0) - 1
                    Dim p As New sNodeCl

                    p.x = s.PT(i).X
                    p.y = s.PT(i).Y

                    gS.Path.PT.Add(p)
                Next

            End If

            If s2.Count > 0 Then
                For i = 0 To s2.Count - 1
                    Dim p As New sNodeCl

                    p.x = s2(i).Lng
                    p.y = s2(i).Lat

                    gS.Path.PT_GLOBAL.Add(p)
                Next
            End If
            gS.Path.IsOpen = True
            ' The section is added to the project only when its dialog returns True. Otherwise the
            ' new path is discarded.
            If gS.GetVals Then
                g.GeoSections.Add(gS)
                gS.Path.IsOpen = True
            End If

        End Sub

        ''' <summary>
        ''' Makes sure DS has a usable stage 0. It then collects optional wave runup, rundown and
        ''' seismic stages in a separate DesignSection and copies them into DS at the end, along
        ''' with the slope search limits derived from the embankment template.
        ''' </summary>
        Public Sub HandleWizardForBreakWaters2D(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef t As EmbankmentTemplate)

            Dim DS_STAGES As New DesignSection

            Dim NeedStage0 As Boolean = False

            ' A stage 0 is needed when the stage list is missing or empty, or when its left
            ' surface is missing or has no points.
            If DS.Staging(0).S Is Nothing Then
                NeedStage0 = True

            ElseIf DS.Staging(0).S.Count = 0 Then
                NeedStage0 = True
            ElseIf DS.Staging(0).S(0).SurfaceL Is Nothing Then
                NeedStage0 = True
            ElseIf DS.Staging(0).S(0).SurfaceL.GetUpperBound(0) < 0 Then
                NeedStage0 = True
            End If

            If NeedStage0 Then

                Dim MyS0 As New Stage
                ' The parent section is looked up from nDesignSection, not from DS itself.
                Dim MyDSP = GetMyDSparent(P3.DesignSections, nDesignSection)

                If DS.Staging(0).S Is Nothing Then DS.Staging(0).S = New List(Of Stage)
                If NeedStage0 Then
                    ' Stage 0 is copied from the parent when the parent has stages. Otherwise a
                    ' default is built: left surface from ProjectInfo.Left to 0, right surface
                    ' from 1 to ProjectInfo.Right, level at the template subgrade, and both water
                    ' levels 0.
                    If P3.DesignSections(MyDSP).Staging(0).S IsNot Nothing AndAlso P3.DesignSections(MyDSP).GetNumberOfStages() >= 0 Then

                        P3.DesignSections(MyDSP).Staging(0).S(0).Copy(MyS0, True, True, True, True)


                    Else
                        MyS0.SetDefaultStageMethods(DS, 0)


                        MyS0.Name = "Stage " & 0
                        MyS0.IsCalculated = False
                        MyS0.SlopeStabIsCalculated = False
                        MyS0.CostIsCalculated = False
                        MyS0.Multi_Fixed = True


                        ReDim MyS0.SurfaceL(1)
                        ReDim MyS0.SurfaceR(1)

                        MyS0.SurfaceL(0).X = P3.DesignSections(MyDSP).ProjectInfo.Left
                        MyS0.SurfaceL(1).X = 0

                        MyS0.SurfaceR(0).X = 1
                        MyS0.SurfaceR(1).X = P3.DesignSections(MyDSP).ProjectInfo.Right

                        MyS0.SetLevel(t.SubgradeElevation)

                        MyS0.Water.Z = 0
                        MyS0.Water.Zexc = 0

                    End If
                    DS.Staging(0).S.Add(MyS0)
                    NeedStage0 = True
                End If
            End If


            Dim Eleft = DS.Staging(0).S(0).GetSurfaceELleft()
            ' In subgrade mode 1 the template's subgrade elevation replaces the existing left
            ' surface level as the base.
            If t.SubGradeElevationMode = 1 Then Eleft = t.SubgradeElevation

            ' Height runs from the base to the higher of crest and wall top, using the wall top
            ' still held in the template before it is reset below.
            Dim ht As Double = Math.Max(t.TOP_EL, t.WallTopEL) - Eleft

            Dim MyCoreToe As Double = 0
            If t.TYPE = 3 Then MyCoreToe = 1

            ' The left extent adds, in order: crest width, the left slope run ht·H/V, the toe
            ' extensions, the berm width (only for type 3), the core height, and a margin of
            ' max(ht, 2·crest width). Crest 5, ht 10 and slope 2:1 with no toe items give -5-20-10
            ' = -35.
            Dim xLeft As Double = -t.TOP_WIDTH - ht * t.SLOPE_LEFT_H / t.SLOPE_LEFT_V - t.TOE_CORE_EXTENSION - MyCoreToe * (t.TOE_BERM_WIDTH) - t.TOE_CORE_HEIGHT - Math.Max(ht, 2 * t.TOP_WIDTH)
            ' The right extent adds crest width, the right slope run and the same margin. Crest 5,
            ' ht 10 and slope 1.5:1 give 5+15+10 = 30.
            Dim xRight As Double = t.TOP_WIDTH + ht * t.SLOPE_RIGHT_H / t.SLOPE_RIGHT_V + Math.Max(ht, 2 * t.TOP_WIDTH)

            xLeft = Math.Round(xLeft, 0)
            xRight = Math.Round(xRight, 0)

            ' In mode 0 the extents only widen to the project limits. A revetment pins the right
            ' extent to the project's right limit.
            If t.SubGradeElevationMode = 0 Then
                xLeft = Math.Min(xLeft, DS.ProjectInfo.Left)
                xRight = Math.Max(xRight, DS.ProjectInfo.Right)
                If t.IsRevetment Then
                    xRight = DS.ProjectInfo.Right
                End If
            End If
            ' The wall top is recomputed only after it has been used for ht, so a changed wall
            ' height takes effect on later use.
            If Not t.UseRTwall Then
                t.WallTopEL = t.TOP_EL
            Else
                t.WallTopEL = t.TOP_EL + t.Wall_Height - t.Wall_BaseThick
            End If


            Dim nS As Integer

            ' The runup stage is pre-filled with fixed method codes and takes the armor type from
            ' the first armor layer, if any, before the wave options form is opened on the same
            ' settings object.
            If MsgBox("Would you like to add wave run pressures?", MsgBoxStyle.YesNo, MyProgName & ": Add wave runup forces?") = MsgBoxResult.Yes Then
                DS_STAGES.AddStage(P3, "Wave runup")
                nS = DS_STAGES.GetNumberOfStages()
                DS_STAGES.Staging(0).S(nS).WaveSettings.DesignMethod = 13
                DS_STAGES.Staging(0).S(nS).WaveSettings.Side = 1
                DS_STAGES.Staging(0).S(nS).WaveSettings.WaveType = 1
                DS_STAGES.Staging(0).S(nS).WaveSettings.Surface_Rough_Describe = 1
                DS_STAGES.Staging(0).S(nS).WaveSettings.Hdesign_Option = 3
                DS_STAGES.Staging(0).S(nS).WaveSettings.WaveLengthMethod = 2
                DS_STAGES.Staging(0).S(nS).WaveSettings.RoughnessCoefficientMethod = 1

                If t.ArmorLayers.Count > 0 Then
                    DS_STAGES.Staging(0).S(nS).WaveSettings.ArmorType = t.ArmorLayers(0).ArmorType
                End If


                Dim MyFormWave As New FRM_WaveOptions(DS_STAGES.Staging(0).S(nS).WaveSettings)

                ' If either design wave height is still zero after the form, the wave method is
                ' switched off, and the rundown prompt below is skipped.
                If DS_STAGES.Staging(0).S(nS).WaveSettings.H1_3 = 0 Or DS_STAGES.Staging(0).S(nS).WaveSettings.H1_10 = 0 Then
                    MsgBox("Wave heights H1_3 etc not defined. Wave analysis deactivated.", MsgBoxStyle.OkOnly, MyProgName & ": Waves not defined")
                    DS_STAGES.Staging(0).S(nS).WaveSettings.DesignMethod = 0

                End If

                If DS_STAGES.Staging(0).S(nS).WaveSettings.DesignMethod = 13 Then
                    If MsgBox("Would you like to add a stage for wave run down?", MsgBoxStyle.YesNo, MyProgName & ": Waves not defined") = MsgBoxResult.Yes Then
                        DS_STAGES.AddStage(P3, "Rundown")
                        nS = DS_STAGES.GetNumberOfStages()
                        DS_STAGES.Staging(0).S(nS).WaveSettings.WaveType = 0
                        DS_STAGES.Staging(0).S(nS).WaveSettings.WaveTypeLeft = 0
                        ' The assumptions list is replaced with a new one, so index 0 below is the
                        ' entry just added for the rundown stage.
                        DS_STAGES.SlopeStageAssumptions = New List(Of SlopeStabilityStageAssumptions)
                        SlopeStabilityStageAssumptions.AddOnlyIfDoesNotExistForStage(DS_STAGES.SlopeStageAssumptions, nS, DS_STAGES.SlopeSR(0))

                        With DS_STAGES.SlopeStageAssumptions(0)

                            .SlopeSR.DrivingSideMode = 1  '1=right, -1 or 0 = left (if water at both sides is zero).
                            Dim LMIN As Double = 10
                            ' Search width is 10 in unit systems up to 1. Otherwise it is 10
                            ' divided by the feet-per-metre factor, about 3.048.
                            If DS_STAGES.ProjectInfo.UnitSystem > 1 Then LMIN = 10 / 3.280839895

                            ' The left entry of the slip search spans xLeft-LMIN to xLeft+LMIN/2,
                            ' e.g. -45 to -30 for xLeft -35. The right exit is bounded by the left
                            ' surface's reference x and its second-to-last point.
                            .SlopeSR.AUTO_XLmin = xLeft - LMIN
                            .SlopeSR.AUTO_XLmax = xLeft + LMIN / 2
                            .SlopeSR.AUTO_XRmax = DS_STAGES.Staging(0).S(nS).GetSurfaceELleftX

                            Dim L As Integer = DS_STAGES.Staging(0).S(nS).SurfaceL.GetUpperBound(0)
                            .SlopeSR.AUTO_XRmin = DS_STAGES.Staging(0).S(nS).SurfaceL(L - 1).X

                        End With


                    End If
                End If
            End If

            If MsgBox("Would you like to add a seismic stage?", MsgBoxStyle.YesNo, MyProgName & ": Seismic stage?") = MsgBoxResult.Yes Then
                DS_STAGES.AddStage(P3, "Seismic")
                nS = DS_STAGES.GetNumberOfStages()
                ' The seismic stage starts at a horizontal coefficient of 0.14, which the seismic
                ' form opened next may change.
                DS_STAGES.Staging(0).S(nS).EQ_ax = 0.14
                DS_STAGES.Staging(0).S(nS).EQ_Use = True

                Dim MyF = New FRM_SeismicNew(nS, False, True, DS_STAGES)

            End If

            ' Coordinates are rounded to 5 decimals before the collected stages and settings are
            ' copied into DS with the given section flags.
            DS_STAGES.RoundCoordinates(5, P3)
            DS_STAGES.Copy_DesignSection(DS, True, True, True, True, True, True, False, True, True, True, False, False, True, P3)

        End Sub
        ''' <summary>
        ''' Starts the breakwater wizard on the parent of section nDES. A single-stage section whose
        ''' left or right surface slope cannot be found forces subgrade mode 0. Cancelling the
        ''' template form exits with no change, and links are re-examined after the wizard.
        ''' </summary>
        Public Sub HandleWizardForBreakWaters2D(ByRef nDES As Integer, ByRef P3 As Project3D_Deep)
            Dim MyDSP = GetMyDSparent(P3.DesignSections, nDES)

            Dim DS As DesignSection = P3.DesignSections(MyDSP)
            Dim t As New EmbankmentTemplate
            t.SetDefaultSingleBreakWater(P3.GeneralInfo)

            If DS.Nstages = 0 AndAlso DS.Staging.Count = 1 Then
                Dim MyStage As Stage = DS.Staging(0).S(0)
                Dim CheckSurfL As Boolean = True
                Dim checkSurfR As Boolean = True
                Dim alphaLeft As Double
                Dim alphaRight As Double
                If Not SingleStageSurfaceAlpha(alphaLeft, MyStage, True) Then CheckSurfL = False
                If Not SingleStageSurfaceAlpha(alphaRight, MyStage, False) Then checkSurfR = False
                If Not CheckSurfL Or Not checkSurfR Then
                    t.SubGradeElevationMode = 0
                End If
            End If
            If False = New FRM_EmbankmentTemplate(t).getVals() Then Exit Sub
            HandleWizardForBreakWaters2D(DS, P3, t)
            ExamineAllLinks(MyDSP, P3.DesignSections)
        End Sub


        ''' <summary>
        ''' A negative wall index applies the flag to walls 0 through GetNumberOfWalls. Either way,
        ''' stages MyN1 to MyN2 inclusive are set.
        ''' </summary>
        Public Sub ApplyCantileverShearLimit(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)
            If Windex < 0 Then
                For iW = 0 To DS.GetNumberOfWalls()
                    For J = MyN1 To MyN2
                        Call ApplyCantileverShearLimit(DS.Staging(iW).S(J), MyChoice)
                    Next
                Next

            Else

                For J = MyN1 To MyN2
                    Call ApplyCantileverShearLimit(DS.Staging(Windex).S(J), MyChoice)
                Next

            End If

        End Sub
        Public Sub ApplyCantileverShearLimit(ByRef ST As Stage, ByRef val As Boolean)
            ST.LimitCantileverShear = val
        End Sub

        ''' <summary>
        ''' Same wall and stage ranges as the flag version, but it sets the shear limit factor.
        ''' </summary>
        Public Sub ApplyCantileverShearLimitValue(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)
            If Windex < 0 Then
                For iW = 0 To DS.GetNumberOfWalls()
                    For J = MyN1 To MyN2
                        Call ApplyCantileverShearLimitValue(DS.Staging(iW).S(J), MyChoice)
                    Next
                Next

            Else

                For J = MyN1 To MyN2
                    Call ApplyCantileverShearLimitValue(DS.Staging(Windex).S(J), MyChoice)
                Next

            End If

        End Sub
        Public Sub ApplyCantileverShearLimitValue(ByRef ST As Stage, ByRef val As Double)
            ST.ShearLimitCantileveFactor = val
        End Sub


        ''' <summary>
        ''' Runs each reason code of a command in order against one design section.
        ''' </summary>
        Public Sub HandleChangeCommands(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            If MyVC.MyReasonActs.Count = 0 Then Exit Sub

            Dim WallNumber As Integer = 0

            ' The right-wall setting gives -1, but the Math.Max below turns it into wall 0, so it
            ' alone never selects all walls.
            If DS(DSindex).UseRightWall Then WallNumber = -1


            Dim MyN1 As Integer = MyN
            Dim MyN2 As Integer = MyN

            ' Code -10 widens the stage range from the single stage MyN to stage 0 through the
            ' last stage.
            If MyVC.MyReasonActs.Contains(-10) Then
                MyN1 = 0
                MyN2 = DS(DSindex).GetNumberOfStages()
            End If

            Dim Windex As Integer = Math.Max(WallNumber, 0)
            If ReasonChoices.HasWallChoice(MyVC.MyReasonActs) Then
                Dim WindexTEMP As Integer = ReasonChoices.ReturnWallNumberIndex(MyVC.MyReasonActs)
                ' A wall choice is taken only if it is -1 or more, where -1 means all walls.
                If WindexTEMP >= -1 Then Windex = WindexTEMP
            End If

            For i = 0 To MyVC.MyReasonActs.Count - 1
                Call Apply_ChangeCommand(MyVC.MyReasonActs(i), DSindex, Windex, MyN1, MyN2, P3, MyVC)
            Next

        End Sub
        ''' <summary>
        ''' Maps a reason code to an edit. Wall-type codes are 200 plus the wall type class, codes
        ''' 98 to 95 select spacing modes -1 to 2, and codes 31 to 33 select water density choice 0
        ''' to 2 (e.g. 32 gives 1). Codes 210 to 213 and unlisted codes do nothing.
        ''' </summary>
        Public Sub Apply_ChangeCommand(ByRef MyChoice As Integer, ByRef DSindex As Integer, ByRef Windex As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult)


            Select Case MyChoice


                Case 23
                    Call ChangeInitialModelElevation(DSindex, P3, MyVC)

                Case 2000
                    Call ChangeWallBeam(DSindex, Windex, P3, MyVC)

                Case 601
                    Call ChangeExcavationWidth(DSindex, Windex, P3, MyVC)

                Case 2001
                    Call ChangeWallReinforcement(DSindex, Windex, P3, MyVC)

                Case 2002
                    Call ChangeWallSpacing(DSindex, Windex, P3, MyVC)

                Case 2007
                    Call ChangeWallLength(DSindex, Windex, P3, MyVC)

                Case 201
                    Call ChangeWallType(DSindex, Windex, P3, 1)

                Case 200

                    Call ChangeWallType(DSindex, Windex, P3, 0)

                Case 207
                    Call ChangeWallType(DSindex, Windex, P3, 7)

                Case 215
                    Call ChangeWallType(DSindex, Windex, P3, 15)


                Case 214
                    Call ChangeWallType(DSindex, Windex, P3, 14)

                Case 209
                    Call ChangeWallType(DSindex, Windex, P3, 9)

                Case 208
                    Call ChangeWallType(DSindex, Windex, P3, 8)


                Case 220
                    Call ChangeWallType(DSindex, Windex, P3, 20)


                Case 221
                    Call ChangeWallType(DSindex, Windex, P3, 21)


                Case 226
                    Call ChangeWallType(DSindex, Windex, P3, 26)


                Case 228
                    Call ChangeWallType(DSindex, Windex, P3, 28)

                Case 98

                    Call ChangeSupportSpacingHorizontal(DSindex, Windex, P3, MyVC, -1)

                Case 97

                    Call ChangeSupportSpacingHorizontal(DSindex, Windex, P3, MyVC, 0)

                Case 96

                    Call ChangeSupportSpacingHorizontal(DSindex, Windex, P3, MyVC, 1)



                Case 95

                    Call ChangeSupportSpacingHorizontal(DSindex, Windex, P3, MyVC, 2)

                Case 31 To 31 + 2
                    Dim Mychoice31 As Integer = Math.Max(MyChoice - 31, 0)
                    Call ChangeWaterDensityAllDS(Mychoice31, P3)

                Case 210 To 213

            End Select
        End Sub

        ''' <summary>
        ''' Resets the wall section used by each chosen wall to the defaults of the new class, sized
        ''' by that wall's largest excavation height. Every design section whose wall list contains
        ''' that wall section then rechecks its surfaces and items.
        ''' </summary>
        Public Sub ChangeWallType(ByRef DSindex As Integer, ByRef Windex As Integer, ByRef P3 As Project3D_Deep, ByRef NewWallTypeClass As Integer)
            Dim iWstart = 0
            Dim iWend As Integer
            Dim nWalls As Integer = P3.DesignSections(DSindex).GetNumberOfWalls()

            If Windex < 0 Then
                iWstart = 0
                iWend = nWalls

            Else
                iWstart = Windex
                iWend = Windex

                ' A specific wall index beyond the last wall leaves everything unchanged.
                If Windex > nWalls Then Exit Sub
            End If


            For iW = iWstart To iWend

                Dim Mywtindex As Integer = P3.DesignSections(DSindex).Staging(Math.Max(iW, 0)).MyWall.MyWallIndex

                Dim NewWT As Integer = WallTypeClasses(NewWallTypeClass).WallType
                Dim MyWT As WallTypeClass = WallTypeClasses(NewWallTypeClass)
                Dim MaxHex As Double = P3.DesignSections(DSindex).Staging(iW).GetMaxExcavationHeight()

                P3.WallSections(Mywtindex).SetDefaultWallByWallTypeClass(P3.GeneralInfo, NewWallTypeClass, NewWT, MyWT, P3.DesignSections(0).SizeStandard, False, MaxHex)

                For Each ds As DesignSection In P3.DesignSections
                    If ds.ListOfWallSections().Contains(Mywtindex) Then
                        ds.RecheckSurfacesAndItems(P3)
                    End If
                Next
            Next
        End Sub
    End Class

End Module
