' Draws one pile's analysis results at one stage onto a GDI+ graph: stress-ratio overlays,
' geotechnical notes and a row of diagrams plotted against depth. DrawLateralAnalysisResults
' checks the enabled result flags in a fixed order. Each enabled diagram gets a scale in pixels
' per result unit, taken from its min/max range, and is drawn at a running horizontal offset,
' zeroXshift, which the earlier diagrams have advanced. DrawPileAndLateralResult draws the pile
' itself, one selected diagram and the dimensions. DetermineLoadDrawingScale sizes load drawing
' from footing data, and SetMaxMinWaveAndFlowPressures merges the wave and flow ranges so the two
' diagrams can share one scale.
Imports System.Drawing.Drawing2D
Partial Module MOD_DrawHelicalPileResults
    Partial Public Class DrawHelicalPileResults

#Region "Draw Lateral Analysis Results"
        ''' <summary>
        ''' The draw calls show how MyDrawResults is read: 0 soil reaction, 51 wave, 52 flow, 8
        ''' moment, 9 shear, 10 lateral displacement, 49 vertical displacement, 50 rotation, 42
        ''' axial load, 44 side shear, 48 Su or c, 25 geotech notes. Each block reads the offset
        ''' left by the block before it, so reordering the blocks moves every diagram after the
        ''' change.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResults(ByRef g As System.Drawing.Graphics,
                                                     ByRef MyN As Integer,
                                                     ByRef MyDrawResults() As Boolean,
                                                     ByRef MyG As GraphSetting,
                                                     ByRef MyXo As Integer,
                                                     ByRef MyYo As Integer,
                                                     ByRef Width1 As Double,
                                                     ByRef OffX As Double,
                                                     ByRef SP As Helical_Pile,
                                                     ByRef RES As HelicalPileResults,
                                                     ByRef MyGR As List(Of GraphSetting),
                                                     ByRef AxType As List(Of Integer),
                                                     ByRef OptAxisType As Integer)

            Dim zeroXshift As Double = 0.0
            Dim SpacingX As Double = 0.0
            Dim ShearX As Double
            Dim MomentX As Double
            Dim DxX As Double
            Dim AxialLoadX As Double
            Dim HReacX As Double
            Dim SideShearX As Double
            Dim RHmin2 As Double
            Dim RHmax2 As Double
            ' Stays 0 until some diagram is drawn. The shear, displacement, rotation and axial
            ' blocks multiply their positive-side width by it, so the first diagram drawn is not
            ' pushed right by its own positive side.
            Dim addLateralLoadSpacing As Integer = 0

            If Show_Ratio_Combined Or Show_Ratio_Moment Then
                Call Draw_StressRatioOnPile(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall)
            End If
            If Show_Ratio_Shear Then
                Call Draw_StressRatioOnPileShear(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall)
            End If

            'GEOTECH NOTES
            Dim Xg, Yg As Integer
            If MyDrawResults(25) Then
                ' The last index of the Z array is taken as the pile top. The notes sit at that
                ' point, 5 pixels below it, using the same x mapping and inverted y mapping as the
                ' diagrams.
                Dim PileScreenTopIndex As Integer = RES.StressPoints(MyN).Z.GetUpperBound(0)
                Xg = CInt(MyXo + (RES.StressPoints(MyN).X(PileScreenTopIndex) - MyG.Xmin) * MyG.ScaleX)
                Yg = CInt(MyYo + (MyG.Ymax - (RES.StressPoints(MyN).Z(PileScreenTopIndex))) * MyG.ScaleY + 5.0)
                Call Draw_StressRatioGEONotes(g, RES, MyN, SP, Xg, Yg, MyFontSmall, Brushes.Black)
            End If

            If MyDrawResults(0) Then
                Call ReturnMaxMinHreact(MyN, RHmin2, RHmax2, RES.StressPoints(MyN), OptAxisType)
                Call AdjustXaxisLimsForGraphSetting(RHmin2, RHmax2, MyGR, AxType, graph.LateralSoilPressure)
                If RHmax2 - RHmin2 <> 0 Then
                    ' A negative scale makes the whole range span Width1 pixels. For example,
                    ' Width1 = 100 and a range of -5..15 gives -5 px per unit. A zero range falls
                    ' back to -1 to avoid dividing by zero.
                    HReacX = -Width1 / ((RHmax2 - RHmin2))
                Else
                    HReacX = -1.0
                End If
                Call Draw_Pile_LateralSoilReactions(g, MyN, RES.StressPoints(MyN), MyG, HReacX, MyXo, MyYo, DrawResultsSettings(0).MyFillBrush, zeroXshift, OptAxisType)
                zeroXshift += -(Math.Abs(RHmin2) * HReacX) / MyG.ScaleX + SpacingX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If

            If MyDrawResults(51) Then 'EZ
                Dim RHmin2_EZ, RHmax2_EZ As Double
                If MyDrawResults(0) Then
                    ' SHOWING HREACT AS WELL. DOUBLES ARE KEPT SWITCHED
                    HReacX = HReacX * -1
                Else
                    Call SetMaxMinWaveAndFlowPressures(MyDrawResults(51), MyDrawResults(52), MyN, RHmin2_EZ, RHmax2_EZ, RES, OptAxisType)

                    If RHmax2_EZ - RHmin2_EZ <> 0 Then
                        HReacX = Width1 / ((RHmax2_EZ - RHmin2_EZ))
                    Else
                        HReacX = 1.0
                    End If
                    RHmin2 = RHmin2_EZ
                    Call AdjustXaxisLimsForGraphSetting(RHmin2_EZ, RHmax2_EZ, MyGR, AxType, graph.LateralSoilPressure)
                End If

                Call Draw_Pile_LateralWaveLoads(g, MyN, RES.StressPoints(MyN), MyG, HReacX, MyXo, MyYo,
                                           DrawResultsSettings(51).MyFillBrush, zeroXshift,
                                           OptAxisType)
                ' Uses the same shift formula as the soil-reaction block, but with the current
                ' HReacX, so the sign of the scale decides the direction of the shift.
                zeroXshift += -(Math.Abs(RHmin2) * HReacX) / MyG.ScaleX + SpacingX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(52) Then
                Dim RHmin2_EZ, RHmax2_EZ As Double
                ' The wave block and the flow block each flip HReacX once. When soil reactions,
                ' wave and flow are all shown, the flow block therefore ends up with the
                ' soil-reaction sign again.
                If MyDrawResults(0) Then
                    ' SHOWING HREACT AS WELL. DOUBLES ARE KEPT SWITCHED
                    HReacX = HReacX * -1
                Else
                    ' Uses the same merged wave-and-flow range as the wave block. When both are
                    ' shown without soil reactions, they get identical scales.
                    Call SetMaxMinWaveAndFlowPressures(MyDrawResults(51), MyDrawResults(52), MyN, RHmin2_EZ, RHmax2_EZ, RES, OptAxisType)
                    If RHmax2_EZ - RHmin2_EZ <> 0 Then
                        HReacX = Width1 / ((RHmax2_EZ - RHmin2_EZ))
                    Else
                        HReacX = 1.0
                    End If
                    RHmin2 = RHmin2_EZ
                    Call AdjustXaxisLimsForGraphSetting(RHmin2_EZ, RHmax2_EZ, MyGR, AxType, graph.LateralSoilPressure)
                End If

                Call Draw_Pile_LateralFlowLoads(g, MyN, RES.StressPoints(MyN), MyG, HReacX, MyXo, MyYo,
                                           DrawResultsSettings(52).MyFillBrush, zeroXshift,
                                           OptAxisType)
                zeroXshift += -(Math.Abs(RHmin2) * HReacX) / MyG.ScaleX + SpacingX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(8) Then
                Dim MMIN, MMAX As Double
                Call ReturnMaxMinMoment(MyN, MMIN, MMAX, RES.StressPoints(MyN), Show_CapacityM, OptAxisType)
                Call AdjustXaxisLimsForGraphSetting(MMIN, MMAX, MyGR, AxType, graph.Moment)
                If MMAX - MMIN <> 0 Then
                    ' Same scaling rule as the soil reactions: the moment range fills Width1
                    ' pixels, and a zero range falls back to -1.
                    MomentX = -Width1 / ((MMAX - MMIN))
                Else
                    MomentX = -1.0
                End If

                ' When the soil reaction, wave or flow comes first, shift right by the width of the
                ' positive moment side so the two diagrams do not overlap.
                If MyDrawResults(0) Or MyDrawResults(51) Or MyDrawResults(52) Then
                    zeroXshift += Math.Abs(MMAX * MomentX / MyG.ScaleX)
                End If

                Call Draw_Pile_Moments(g, MyN, RES.StressPoints(MyN), MyG, MomentX, MyXo, MyYo,
                                       DrawResultsSettings(8).MyFillBrush, zeroXshift,
                                       OptAxisType)

                ' The capacity overlay uses the same MomentX and offset, so it lines up with the
                ' moment diagram. It is skipped while global axes are shown.
                If Show_CapacityM And ShowGlobalsAxes = False Then
                    Call Draw_PileCap_Moment(g, MyN, RES.StressPoints(MyN), MyG, MomentX, MyXo, MyYo,
                                           Brushes.Red, zeroXshift,
                                           OptAxisType)
                End If

                ' Advances by the negative-moment side. For example, MMIN = -40 and MomentX = -2
                ' give 80 pixels. No SpacingX is added before the moment diagram itself, unlike
                ' the blocks that follow.
                zeroXshift += (MMIN * MomentX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(9) Then
                Dim VMIN, VMAX As Double
                Call ReturnMaxMinShear(MyN, VMIN, VMAX, RES.StressPoints(MyN), OptAxisType)
                ' VcapTOP from the first p-y result widens the range to at least ±VcapTOP. This
                ' keeps the capacity lines inside the Width1 pixels.
                If Show_CapacityV Then
                    ' TOP
                    VMAX = Math.Max(RES.StressPoints(MyN).PYpileRES(0).VcapTOP, VMAX)
                    VMIN = Math.Min(-RES.StressPoints(MyN).PYpileRES(0).VcapTOP, VMIN)
                End If

                Call AdjustXaxisLimsForGraphSetting(VMIN, VMAX, MyGR, AxType, graph.Shear)
                If VMAX - VMIN <> 0 Then
                    ShearX = -Width1 / ((VMAX - VMIN))
                Else
                    ShearX = -1.0
                End If
                ' Shifts right by the positive side plus the gap once a diagram precedes this one.
                ' For example, Width1 = 100, VMIN = -20, VMAX = 30 and ScaleX = 2 give ShearX =
                ' -2, a shift of 30 graph units, and SpacingX = 10.
                zeroXshift += ((-1 * addLateralLoadSpacing) * Math.Abs(VMAX) * ShearX) / MyG.ScaleX + SpacingX
                Call Draw_Pile_Shears(g, MyN, RES.StressPoints(MyN), MyG, ShearX, MyXo, MyYo,
                                      DrawResultsSettings(9).MyFillBrush, zeroXshift,
                                      OptAxisType)
                ' Then advances by the negative side. With the same numbers, -20 * -2 / 2 = 20
                ' graph units, so the next diagram starts clear of this one.
                zeroXshift += (VMIN * ShearX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(10) Then
                Dim YYmin, YYmax As Double
                ' Picks the displacement range for X, Y or the combined direction. Any other
                ' OptAxisType leaves YYmin and YYmax at their default 0, so the scale falls back
                ' to 1.0.
                Select Case OptAxisType
                    Case DIRECTION.X_Dir
                        ReturnMaxMinDX(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                    Case DIRECTION.Y_Dir
                        ReturnMaxMinDY(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                    Case DIRECTION.ZZ_Dir
                        ReturnMaxMinComb(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                End Select
                Call AdjustXaxisLimsForGraphSetting(YYmin, YYmax, MyGR, AxType, graph.Displacement)
                If YYmax - YYmin <> 0 Then
                    DxX = -Width1 / ((YYmax - YYmin))
                Else
                    ' The zero-range fallback here is +1.0, while the moment and shear blocks use
                    ' -1.0.
                    DxX = 1.0
                End If
                ' Uses the same placement pattern as shear: positive side and gap before drawing,
                ' negative side after.
                zeroXshift += ((-1 * addLateralLoadSpacing) * Math.Abs(YYmax) * DxX) / MyG.ScaleX + SpacingX
                Call Draw_Pile_LateralDisplacements(g, MyN, RES.StressPoints(MyN), MyG, DxX, MyXo, MyYo,
                                                    DrawResultsSettings(10).MyFillBrush, zeroXshift,
                                                    OptAxisType)
                zeroXshift += (YYmin * DxX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(49) Then
                Dim YYmin, YYmax As Double
                ' The vertical displacement range does not depend on OptAxisType, but OptAxisType
                ' is still passed to the draw call.
                Call ReturnMaxMinDZ(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                Call AdjustXaxisLimsForGraphSetting(YYmin, YYmax, MyGR, AxType, graph.Displacement)
                If YYmax - YYmin <> 0 Then
                    DxX = -Width1 / ((YYmax - YYmin))
                Else
                    DxX = 1.0
                End If
                zeroXshift += ((-1 * addLateralLoadSpacing) * Math.Abs(YYmax) * DxX) / MyG.ScaleX + SpacingX
                Call Draw_Pile_VerticalDisplacement(g, MyN, RES.StressPoints(MyN), MyG, DxX, MyXo, MyYo,
                                                    DrawResultsSettings(49).MyFillBrush, zeroXshift,
                                                    OptAxisType)
                zeroXshift += (YYmin * DxX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(50) Then

                Dim YYmin, YYmax As Double
                ' The rotation range follows the same direction choice as lateral displacement,
                ' using the rotation range routines.
                Select Case OptAxisType
                    Case DIRECTION.X_Dir
                        ReturnMaxMinRX(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                    Case DIRECTION.Y_Dir
                        ReturnMaxMinRY(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                    Case DIRECTION.ZZ_Dir
                        ReturnMaxMinCombR(MyN, YYmin, YYmax, RES.StressPoints(MyN))
                End Select
                Call AdjustXaxisLimsForGraphSetting(YYmin, YYmax, MyGR, AxType, graph.Displacement)
                If YYmax - YYmin <> 0 Then
                    DxX = -Width1 / ((YYmax - YYmin))
                Else
                    DxX = 1.0
                End If
                zeroXshift += ((-1 * addLateralLoadSpacing) * Math.Abs(YYmax) * DxX) / MyG.ScaleX + SpacingX
                Call Draw_Pile_RotationDisplacements(g, MyN, RES.StressPoints(MyN), MyG, DxX, MyXo, MyYo,
                                                     DrawResultsSettings(50).MyFillBrush, zeroXshift,
                                                     OptAxisType)
                zeroXshift += (YYmin * DxX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1
            End If
            If MyDrawResults(42) Then
                Dim AxMin, AxMax As Double
                ' MyDrawResults(37) goes to both the range routine and the draw call, so the scale
                ' matches what is drawn.
                Call ReturnMaxMinP(MyN, AxMin, AxMax, RES.StressPoints(MyN), MyDrawResults(37))
                Call AdjustXaxisLimsForGraphSetting(AxMin, AxMax, MyGR, AxType, graph.SkinFriction)
                If AxMax - AxMin <> 0 Then
                    AxialLoadX = -Width1 / ((AxMax - AxMin))
                Else
                    AxialLoadX = 1.0
                End If
                zeroXshift += ((-1 * addLateralLoadSpacing) * Math.Abs(AxMax) * AxialLoadX) / MyG.ScaleX + SpacingX
                Call Draw_Pile_AxialLoadDistribution(g, MyN, RES.StressPoints(MyN), MyG, AxialLoadX, MyXo, MyYo,
                                                     DrawResultsSettings(42).MyFillBrush, zeroXshift,
                                                     MyDrawResults(37))
                zeroXshift += (AxMin * AxialLoadX) / MyG.ScaleX
                SpacingX = 10.0 * 2 / MyG.ScaleX
                addLateralLoadSpacing = 1

            End If
            If MyDrawResults(44) Or MyDrawResults(48) Then
                Dim SideShearXMin, SideShearXMax As Double
                ' Side shear and Su or c share one scale and one slot. The locals start at 0, so
                ' when only 48 is on, merging with PD44 and PD44b forces zero into the range.
                If MyDrawResults(44) Then Call ReturnMaxMinSideShear(MyN, SideShearXMin, SideShearXMax, RES.StressPoints(MyN))
                If MyDrawResults(48) Then
                    Dim PD44 As Double = SideShearXMin
                    Dim PD44b As Double = SideShearXMax
                    Call ReturnMaxMinSuOrC(MyN, SideShearXMin, SideShearXMax, RES.StressPoints(MyN))
                    SideShearXMin = Math.Min(SideShearXMin, PD44)
                    SideShearXMax = Math.Max(SideShearXMax, PD44b)
                End If
                ' Adds 25% headroom above the maximum. For example, 0..40 becomes 0..50; with
                ' Width1 = 100 that gives 2 px per unit, so the peak spans 80 pixels. The scale is
                ' positive, unlike the negative scales above.
                SideShearXMax = SideShearXMax * 1.25
                If SideShearXMax - SideShearXMin <> 0 Then
                    SideShearX = Width1 / ((SideShearXMax - SideShearXMin))
                Else
                    SideShearX = 1.0
                End If
                ' Only a leading gap is added here. This block neither calls
                ' AdjustXaxisLimsForGraphSetting nor sets addLateralLoadSpacing.
                zeroXshift += SpacingX

                If MyDrawResults(48) Then Call Draw_Pile_SuOrC(g, MyN, RES.StressPoints(MyN), MyG, SideShearX, MyXo, MyYo, DrawResultsSettings(48).MyFillBrush, zeroXshift)
                If MyDrawResults(44) Then Call Draw_Pile_SideShear(g, MyN, RES.StressPoints(MyN), MyG, SideShearX, MyXo, MyYo, DrawResultsSettings(44).MyFillBrush, zeroXshift)

                ' Advances by the full range width, which is Width1 pixels whenever the range is
                ' non-zero.
                zeroXshift += (Math.Abs(SideShearXMax - SideShearXMin) * SideShearX) / MyG.ScaleX
                SpacingX = 10 * 2 / MyG.ScaleX
            End If
        End Sub
#End Region

#Region "Draw Pile And lateral result"
        'DRAW RESULTS in FOUNDATION GRAPH 
        '######################################
        ''' <summary>
        ''' Draws the pile and the selected result on the graph
        ''' </summary>
        Public Shared Sub DrawPileAndLateralResult(ByRef g As System.Drawing.Graphics, ByVal MySP As Pile, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                                                        ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer,
                                                        ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer,
                                                        ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font,
                                                        ByRef DS As DesignSection, ByRef OptShowOnlyCriticalFailureB As Boolean,
                                                        ByRef OptShow_AllGEOvalues As Boolean,
                                                        ByRef OptResultIntg As Integer,
                                                        ByRef myGRAPHwidth As Integer,
                                                        ByRef RES As HelicalPileResults,
                                                        ByRef OptAxisType As Integer)

            Dim addLateralLoadSpacing As Integer = 0
            ' Transparency level for the pile drawing: the larger of the global minimum and the
            ' caller's level.
            Dim LL1 As Double = Math.Max(ShowTransparentMinSupports, TranLevel1)

            If OptionDrawPaperStyle Then
                ' Paper style uses a fixed level of 150 and draws nothing for piles inactive at
                ' this stage.
                LL1 = 150.0
                If MySP.IsActive(StageCur) = False Then Exit Sub
            End If

            ' Helical piles draw through their anchor data indexed by the pile, and others through
            ' the shared non-helical sections.
            If MySP.IsHelical() Then
                Call MySP.Draw(g, MOD_3D_Project.HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG,
                               MyI, ShowTransparentB, LL1, ShowStressCheckB, ResultOptionB, MyFont, False, 0.0, 0.0, 0.0)
            Else
                Call MySP.MyPile.drawNH(g, MOD_3D_Project.NonHelicalSections(), StageCur, MyXo, MyYo, MyG,
                                        MyI, ShowTransparentB, LL1, ShowStressCheckB, ResultOptionB, MyFont, False, False, 0.0, 0.0, 0.0)
            End If

            ' Only values 0 to 3 draw a diagram. Any other value leaves just the pile and
            ' dimensions.
            Select Case OptResultIntg

                Case 0  'DISPLACEMENTS
                    Dim YYmin, YYmax As Double
                    Call ReturnMaxMinDX(StageCur, YYmin, YYmax, RES.StressPoints(StageCur))
                    Dim xdisp_ As Double
                    If YYmax - YYmin <> 0 Then
                        ' The range is scaled to myGRAPHwidth pixels with the same sign and
                        ' zero-range rules as the lateral diagrams.
                        xdisp_ = -myGRAPHwidth / ((YYmax - YYmin))
                    Else
                        xdisp_ = 1.0
                    End If
                    ' addLateralLoadSpacing is 0 and is passed as the offset, so the diagram sits
                    ' on the pile axis with no horizontal shift.
                    Call Draw_Pile_LateralDisplacements(g, StageCur, RES.StressPoints(StageCur), MyG, xdisp_, MyXo, MyYo, DrawResultsSettings(10).MyFillBrush, addLateralLoadSpacing, OptAxisType)

                Case 1  'MOMENTS
                    Dim MMIN, MMAX As Double
                    Call ReturnMaxMinMoment(StageCur, MMIN, MMAX, RES.StressPoints(StageCur), Show_CapacityM, OptAxisType)
                    Dim MomentP_ As Double
                    If MMAX - MMIN <> 0 Then
                        MomentP_ = -myGRAPHwidth / ((MMAX - MMIN))
                    Else
                        MomentP_ = -1.0
                    End If
                    Call Draw_Pile_Moments(g, StageCur, RES.StressPoints(StageCur), MyG, MomentP_, MyXo, MyYo, DrawResultsSettings(8).MyFillBrush, addLateralLoadSpacing, OptAxisType)

                Case 2  'SHEAR 
                    Dim VMIN, VMAX As Double
                    Call ReturnMaxMinShear(StageCur, VMIN, VMAX, RES.StressPoints(StageCur), OptAxisType)
                    Dim ShearP_ As Double
                    If VMAX - VMIN <> 0 Then
                        ShearP_ = -myGRAPHwidth / ((VMAX - VMIN))
                    Else
                        ShearP_ = -1.0
                    End If
                    Call Draw_Pile_Shears(g, StageCur, RES.StressPoints(StageCur), MyG, ShearP_, MyXo, MyYo, DrawResultsSettings(9).MyFillBrush, addLateralLoadSpacing, OptAxisType)

                Case 3  'SOIL REACTIONS
                    Dim HMIN, HMAX As Double
                    Call ReturnMaxMinHreact(StageCur, HMIN, HMAX, RES.StressPoints(StageCur), OptAxisType)
                    Dim HreactP_ As Double
                    If HMAX - HMIN <> 0 Then
                        HreactP_ = -myGRAPHwidth / ((HMAX - HMIN))
                    Else
                        HreactP_ = -1.0
                    End If
                    Call Draw_Pile_LateralSoilReactions(g, StageCur, RES.StressPoints(StageCur), MyG, HreactP_, MyXo, MyYo, DrawResultsSettings(0).MyFillBrush, addLateralLoadSpacing, OptAxisType)

            End Select

            ' Dimensions are drawn after the diagram, so they appear on top of it.
            If Show_Dimensions = True Then
                If MySP.IsHelical() Then
                    Call MySP.MyPile.DrawDimensions(g, MOD_3D_Project.HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI,
                                                    ShowTransparentB, LL1, ShowStressCheckB, ResultOptionB, MyFont)
                Else
                    Call MySP.MyPile.drawdimensionsNH(g, MOD_3D_Project.NonHelicalSections(), StageCur, MyXo, MyYo, MyG, MyI,
                                                      ShowTransparentB, LL1, ShowStressCheckB, ResultOptionB, MyFont)
                End If
            End If

        End Sub
#End Region

#Region "Determine Loadloading scale"
        Public Shared Function DetermineLoadDrawingScale(ByRef DS As DesignSection,
                                                         ByRef MyN As Integer,
                                                         ByRef MyG As GraphSetting) As Double

            Dim MAXFH, MaxD, MaxBeff As Double

            ' Only footings active at stage MyN count. A footing without piles still contributes
            ' its T to MAXFH.
            For i As Integer = 0 To DS.Footings.Count - 1
                If DS.Footings(i).IsActive(MyN) = True Then
                    If DS.Footings(i).Piles.Count > 0 Then
                        For j As Integer = 0 To DS.Footings(i).Piles.Count - 1
                            ' MaxBeff is the largest absolute pile Fx at this stage and becomes
                            ' the divisor of the scale.
                            MaxBeff = Math.Max(MaxBeff, Math.Abs(DS.Footings(i).Piles(j).MyPile.MyRes.Fx(MyN)))
                            MaxD = Math.Max(MaxD, DS.Footings(i).Piles(j).MyPile.MyPile.GetLength)
                        Next
                    End If
                    MAXFH = Math.Max(MAXFH, DS.Footings(i).T)
                End If
            Next
            ' A zero maximum length is replaced by 10.
            If MaxD = 0.0 Then MaxD = 10.0
            ' The default of 0.1 is returned when no active pile carries any Fx.
            Dim Vscale As Double = 0.1
            If MaxBeff <> 0.0 Then
                ' Pixels per unit load, so the largest load draws at least 30 pixels long, or
                ' twice the thickest footing in pixels if that is longer. For example, MAXFH = 2
                ' and ScaleY = 10 give 40 pixels; with MaxBeff = 200 that is 0.2.
                Vscale = Math.Max(2.0 * MAXFH * MyG.ScaleY, 30) / MaxBeff  'im or ft
            End If
            Return Vscale
        End Function
#End Region

#Region "Set_MaxMin_waveAndFlowPressures"

        Public Shared Sub SetMaxMinWaveAndFlowPressures(ByRef ShowWaveB As Boolean, ByRef ShowFlowB As Boolean,
                                        ByRef MyN As Integer,
                                        ByRef RHmin2 As Double,
                                        ByRef RHmax2 As Double,
                                        ByRef RES As HelicalPileResults,
                                        ByRef OptAxisType As Integer)

            ' These locals default to 0. A disabled wave or flow source therefore contributes 0 to
            ' both ends of the merged range.
            Dim RHmin2Wave As Double
            Dim RHmax2Wave As Double
            Dim RHmin2Flow As Double
            Dim RHmax2Flow As Double

            If ShowWaveB Then
                Call ReturnMaxMinUwave(MyN, RHmin2Wave, RHmax2Wave, RES.StressPoints(MyN), OptAxisType)
            End If
            If ShowFlowB Then
                Call ReturnMaxMinUflow(MyN, RHmin2Flow, RHmax2Flow, RES.StressPoints(MyN), OptAxisType)
            End If
            ' The merged range covers both sources. For example, wave -3..8 and flow -1..12 give
            ' -3..12; with flow off, wave 2..8 gives 0..8.
            RHmin2 = Math.Min(RHmin2Flow, RHmin2Wave)
            RHmax2 = Math.Max(RHmax2Flow, RHmax2Wave)
        End Sub


#End Region

    End Class
End Module
