' Draws plan views of footings, piles, nodes, beams and perimeters on a GDI+ Graphics surface, and
' provides the hit-testing, perimeter geometry and node bookkeeping behind them. Plan_Scales first
' fixes the visible world window in a GraphSetting from a centre point and a pixel scale. Each
' drawing routine then maps a model point to pixels as Xo + (x - Xmin)*Scale and Yo + (Ymax -
' y)*Scale, so model Y grows upward while screen Y grows downward. Perimeters refer to nodes by
' index, and each point's IsVAR flag picks either the fixed-node array or the staged-node array.
' Node and perimeter drawing also stores fresh detection paths, so a plan must be drawn before
' DetectNodes3D can find anything under the mouse.
Imports HelixPile.Mod_Math

Module MOD_Draw2DPlan
    ''' <summary>
    ''' Fixed-coordinate nodes. Perimeter points whose IsVAR flag is False index into this array,
    ''' and PerimeterPoint_XY and Draw_ProjectPlan read it directly instead of taking it as an
    ''' argument.
    ''' </summary>
    Public NODES() As MOD_NodeClass.NODE
    ''' <summary>
    ''' Staged nodes whose Z is an array with one entry per stage. Perimeter points whose IsVAR flag
    ''' is True index into this array.
    ''' </summary>
    Public NODES_VAR() As Mod_Math.NODE_VAR
    Public Perimeters3D() As MOD_Perimeters3D.Perimeter3D
    Public D3_Levels() As Double
    Public D3_CurrentLevel As Integer

    ''' <summary>
    ''' Gates the result routines: while it is False, Frame3D_ResultsAreVisible returns False
    ''' whatever flags are set.
    ''' </summary>
    Public Frame3DisCalculated As Boolean

    ''' <summary>
    ''' Sets the viewport, derives SCL from SCLP for the project's unit system and returns it
    ''' through the ByRef argument, draws the footings in F, then every footing of the design
    ''' section, then the axes. Each group has its own Try block, so a failing footing silently ends
    ''' the rest of its own group but not the later groups.
    ''' </summary>
    Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef F As List(Of MOD_Footings.Footing), ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MySP() As MOD_Supports.Support, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef OptDrawBlackWhite As Boolean, OptDrawMesh As Boolean, ByRef MySlabFEMresults As Integer, ByRef LAT_RES As Integer)
        Dim i As Integer
        Dim DEVICE_Y As Double, DEVICE_X As Double

        Dim MySectionColor As Color = Nothing
        ' Must run before anything else here, because the window bounds it writes into MyG drive
        ' both the visibility test below and every footing's own mapping to pixels.
        Plan_Scales(MyG, Xc:=Xc, Yc:=Yc, SCLP:=SCLP, MyWidth:=MyWidth, MyHeight:=MyHeight)


        '----------------------------------------------------------------------------------
        'set the scale
        Select Case MyI.UnitSystem
            ' SCL is SCLP divided by 12 for unit system 1, by 100 for unit system 2, and by ConvLD
            ' otherwise. For example, SCLP = 40 with unit system 1 gives SCL = 3.333.
            Case 1
                SCL = SCLP / 12.0#
            Case 2
                SCL = SCLP / 100
            Case Else
                SCL = SCLP / MyI.ConvLD
        End Select

        ' An exception from any footing in F leaves this loop, so the footings after it in the
        ' list are not drawn, and nothing reports the failure.
        Try
            If F IsNot Nothing Then
                For i = 0 To F.Count - 1
                    DEVICE_X = F(i).x
                    DEVICE_Y = F(i).y
                    ' Both coordinates of the footing's reference point must lie inside the closed
                    ' window [Xmin, Xmax] x [Ymin, Ymax]. A footing whose reference point is just
                    ' outside is skipped even when part of its outline would still be on screen.
                    If DEVICE_X >= MyG.Xmin And DEVICE_X <= MyG.Xmax Then
                        If DEVICE_Y <= MyG.Ymax And DEVICE_Y >= MyG.Ymin Then
                            F(i).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, OptDrawMesh, MySlabFEMresults, DS, LAT_RES, DrawHelicalPileResults.ShowSlabStrips, Footing.ShowBottomReinforcementBars, Footing.ShowTopReinforcementBars, DrawHelicalPileResults.SlabStripResultVisible, Footing.ShowReinforcementNames, DrawHelicalPileResults.ShowLocalReactions)
                        End If
                    End If


                Next
            End If

        Catch Ex As Exception

        End Try
        ' The design-section footings are drawn without the window test used for F, so each of
        ' them is passed to its own DrawPlan whatever its position.
        Try
            If IsNothing(DS.Footings) = False Then
                For i = 0 To DS.Footings.Count - 1
                    DEVICE_X = DS.Footings(i).x
                    DEVICE_Y = DS.Footings(i).y

                    ' Passes DS itself along with the shared display flags of
                    ' DrawHelicalPileResults and Footing, so each footing draws with the same
                    ' options as those in F.
                    DS.Footings(i).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, OptDrawMesh, MySlabFEMresults, DS, LAT_RES, DrawHelicalPileResults.ShowSlabStrips, Footing.ShowBottomReinforcementBars, Footing.ShowTopReinforcementBars, DrawHelicalPileResults.SlabStripResultVisible, Footing.ShowReinforcementNames, DrawHelicalPileResults.ShowLocalReactions)

                Next
            End If

        Catch Ex As Exception

        End Try

        '-----------------------------------------------------------------------------------------------------------------
        'Draw Graph Axes
        Try
            ' The axes are drawn last so they sit on top of the footings. This call uses the
            ' shared MyFontMedium, because DrawPlan declares no font of its own.
            DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, MyFontMedium, MyFontMedium)
        Catch Ex As Exception
        End Try


    End Sub

#Region "Draw Section Plan"


    ''' <summary>
    ''' Derives the world window from the centre (Xc, Yc) and the pixels-per-unit scale SCLP, which
    ''' must be nonzero. For example, MyWidth 800, MyHeight 600, SCLP 20 and centre (0, 0) give X
    ''' from -20 to 20 and Y from -15 to 15, with major grid steps of 4 and 3 and minor steps of 2
    ''' and 1.5.
    ''' </summary>
    Public Sub Plan_Scales(ByRef MyG As MODgraphs.GraphSetting, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef MyWidth As Integer, ByRef MyHeight As Integer)
        Dim MyWidthM As Double
        Dim MyHeightM As Double

        ' Pixel extents divided by the scale give the window size in model units; both window
        ' edges are then set around the centre.
        MyWidthM = MyWidth / SCLP
        MyHeightM = MyHeight / SCLP
        MyG.Xmax = Xc + MyWidthM / 2.0#
        MyG.Xmin = MyG.Xmax - MyWidthM
        MyG.Ymin = Yc - MyHeightM / 2.0#
        MyG.Ymax = MyG.Ymin + MyHeightM

        ' Major grid lines split each span into ten parts, and the minor grid set below is half of
        ' the major step.
        MyG.MajorGridX = (MyG.Xmax - MyG.Xmin) / 10.0#
        MyG.MajorGridY = (MyG.Ymax - MyG.Ymin) / 10.0#
        MyG.UseMajorTickY = True
        MyG.UseMajorTickX = True
        MyG.Ytitle = "Y"
        MyG.Xtitle = "X"
        ' The same scale goes on both axes, so plan shapes keep their proportions; the mapping
        ' routines below rely on this when they use SCLP for both axes.
        MyG.ScaleX = SCLP
        MyG.ScaleY = SCLP
        MyG.MinorGridX = MyG.MajorGridX / 2.0#
        MyG.MinorGridY = MyG.MajorGridY / 2.0#

    End Sub
    ''' <summary>
    ''' Draws a circular column section's reinforcement around the device point (Xc, Yc): first a
    ''' confinement circle when S.Rv.Ast is positive, then the bars of each longitudinal layer.
    ''' Section lengths are converted by CONVD and then by SCLP to reach pixels.
    ''' </summary>
    Public Sub Draw_CIRCOLreinf(ByRef g As Graphics, ByVal Xc As Integer, ByVal Yc As Integer, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef CONVD As Double, ByRef SCLP As Double, ByRef SCLR As Double)
        Dim i As Integer
        Dim nOfRebar As Integer
        Dim RebarInfo As MOD_Concrete.Rebar
        Dim Off As Double
        Dim X() As Double
        Dim Y() As Double
        Dim j As Integer
        Dim dx As Integer, dy As Integer
        Dim Di As Integer
        Dim PenWidth As Integer
        Dim MyPen As Pen


        'Draw confinement reinforcement

        If S.Rv.Ast > 0.0# Then

            ' The pen width is the bar diameter in pixels, rounded by CInt. A bar thinner than
            ' half a pixel rounds to zero, and the confinement circle is then not drawn at all.
            PenWidth = CInt(S.Rv.D * SCLP * CONVD)
            If PenWidth > 0.0# Then

                ' Radius of the confinement circle, taken as half of (H - 2*cover of layer 0 +
                ' layer-0 bar diameter + tie diameter). For example, H 24, C 2, R.D 1 and Rv.D 0.5
                ' give (24 - 4 + 1 + 0.5) / 2 = 10.75.
                Off = (S.H - 2.0# * S.RStop(0).C + S.RStop(0).R.D + S.Rv.D) / 2.0#
                MyPen = New Pen(Color.DarkGray, PenWidth)

                ' DrawArc takes the top-left corner of the bounding square, so the pixel radius is
                ' subtracted from the centre and the side is twice the radius. The 0 to 360 sweep
                ' closes the circle.
                dx = CInt(Xc - Off * CONVD * SCLP)
                dy = CInt(Yc - Off * CONVD * SCLP)
                Di = CInt(2.0# * Off * CONVD * SCLP)

                g.DrawArc(MyPen, dx, dy, Di, Di, 0, 360)
                MyPen.Dispose()


            End If
        End If

        'Draw Longitudinal reinforcement
        For i = 0 To S.RStop.GetUpperBound(0)
            ' Each layer places N bars on a circle of radius (H - 2C)/2; CONC_COL_DetRebarXY fills
            ' X and Y with the positions of those bars.
            nOfRebar = CInt(S.RStop(i).N)
            Off = (S.H - 2.0# * S.RStop(i).C) / 2.0#

            CONC_COL_DetRebarXY(X, Y, nOfRebar, Off)

            For j = 0 To X.GetUpperBound(0)

                ' Local X is subtracted from Xc and local Y is added to Yc, so a positive local X
                ' lands left of the centre and a positive local Y lands below it on screen.
                dx = CInt(Xc - X(j) * CONVD * SCLP)
                dy = CInt(Yc + Y(j) * CONVD * SCLP)

                ' A failure while drawing one bar is swallowed, so the remaining bars of the layer
                ' are still drawn.
                Try
                    Draw_Rebar(g, S.RStop(i).R, dx, dy, SCLR, Color.Black)

                Catch ex As Exception

                End Try
            Next j

        Next i


    End Sub
    ''' <summary>
    ''' Fills and outlines a Width x Height rectangle centred at (Xc, Yc) and turned by THETArad
    ''' about that centre. Nothing is drawn when the centre lies outside the window.
    ''' </summary>
    Public Sub DrawPlan_Rect(ByRef g As Graphics, ByRef Width As Double, ByRef Height As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MyPen As Pen, ByRef MyB As Brush)
        Dim i As Integer
        Dim P1() As Double
        Dim P2() As Double
        Dim P1d() As Integer
        Dim P2d() As Integer
        Dim SCLX As Double
        Dim SCLY As Double
        Dim GRProof As Drawing2D.GraphicsPath
        ' The centre may sit exactly on Xmax but not exactly on Ymax, because the Y test uses >=
        ' at the top edge.
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Yc >= MyG.Ymax Then Exit Sub
        If Yc < MyG.Ymin Then Exit Sub

        SCLX = MyG.ScaleX

        SCLY = MyG.ScaleY                'They are in fact double only if not equal
        ReDim P1(3)
        ReDim P2(3)

        ReDim P1d(3)
        ReDim P2d(3)


        GRProof = New Drawing2D.GraphicsPath
        ' Corners before rotation run 0 top-right, 1 top-left, 2 bottom-left, 3 bottom-right. For
        ' example, Width 4, Height 2 and centre (10, 5) give (12, 6), (8, 6), (8, 4) and (12, 4).
        P1(0) = Xc + Width * 0.5#
        P1(1) = Xc - Width * 0.5#
        P1(2) = P1(1)
        P1(3) = P1(0)

        P2(0) = Yc + Height * 0.5#
        P2(1) = P2(0)
        P2(2) = P2(0) - Height
        P2(3) = P2(2)

        'rotate perimeter
        Rotate_CoordinatesMult(P1, P2, Xc, Yc, THETArad)

        ' World-to-device mapping with the Y axis flipped. With Xmin 0, Ymax 10, a scale of 20 and
        ' Xo = Yo = 0, the corner (12, 6) maps to pixel (240, 80).
        For i = 0 To 3
            P1d(i) = CInt(Xo + (P1(i) - MyG.Xmin) * SCLX)
            P2d(i) = CInt(Yo + (MyG.Ymax - P2(i)) * SCLY)
        Next i

        ' The closing edge 3 to 0 goes in first and the loop then adds 0-1, 1-2 and 2-3, so four
        ' AddLine calls give a closed ring.
        GRProof.AddLine(P1d(3), P2d(3), P1d(0), P2d(0))
        For i = 1 To 3
            GRProof.AddLine(P1d(i - 1), P2d(i - 1), P1d(i), P2d(i))
        Next i
        ' The fill comes before the outline so the brush does not cover the border.
        g.FillPath(MyB, GRProof)
        g.DrawPath(MyPen, GRProof)

    End Sub
    ''' <summary>
    ''' Draws a disk seen edge-on as two rings of Diameter set Thick apart, plotting the vertical
    ''' coordinate Z on screen Y. Zc, rather than Yc, is tested against the vertical window limits.
    ''' </summary>
    Public Sub Draw_WheelSection(ByRef g As Graphics, ByRef Diameter As Double, ByRef Thick As Double, ByRef OpenDiam As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Zc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MyPen As Pen, ByRef MyB As Brush)
        Dim i As Integer, j As Integer
        Dim SCLX As Double
        Dim SCLY As Double

#Region "Internal Variables"

        Dim MyR As Double                       'radius
        Dim nDiv As Integer                     'number of divisions
        Dim DTHETA As Double                    'angle of subdivision
        Dim X1() As Double
        Dim Y1() As Double
        Dim Z1() As Double

        Dim X2() As Double
        Dim Y2() As Double
        Dim X1d() As Integer                    'plotting coordinates 
        Dim Y1d() As Integer

        Dim X2d() As Integer                    'plotting coordinates 
        Dim Y2d() As Integer

        Dim ZcD() As Integer
        Dim GRProofA As Drawing2D.GraphicsPath              'left part of structure
        Dim GRProofB As Drawing2D.GraphicsPath              'right part of structure
#End Region

        ' The window test uses Xc horizontally and Zc vertically, because this view plots X
        ' against Z.
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Zc >= MyG.Ymax Then Exit Sub
        If Zc < MyG.Ymin Then Exit Sub


        SCLX = MyG.ScaleX
        SCLY = MyG.ScaleY                                           'They are in fact double only if not equal

        GRProofA = New Drawing2D.GraphicsPath                       'back
        GRProofB = New Drawing2D.GraphicsPath                       'front

        MyR = Diameter * 0.5#
        ' Twelve divisions give 30 degree steps. Index nDiv repeats the angle of index 0, so each
        ' array holds 13 points.
        nDiv = 12
        DTHETA = 2 * Math.PI / nDiv

        ReDim Preserve X1(nDiv)
        ReDim Preserve Y1(nDiv)
        ReDim Preserve X2(nDiv)
        ReDim Preserve Y2(nDiv)
        ReDim Preserve Z1(nDiv)

        ReDim Preserve X1d(nDiv)
        ReDim Preserve X2d(nDiv)
        ReDim Preserve Y1d(nDiv)
        ReDim Preserve ZcD(nDiv)
        ReDim Preserve Y2d(nDiv)


        'Define Circle Coordinates
        For i = 0 To nDiv
            ' Y follows the cosine and Z = Zc + R + R*sin, so each ring rests on Zc with its top
            ' at Zc + Diameter. For example, Diameter 2 and Zc 0 give Z between 0 and 2, and i = 0
            ' gives Y = Yc + 1 and Z = 1.
            X1(i) = Xc + Thick * 0.5#
            Y1(i) = Yc + MyR * Math.Cos(DTHETA * i)
            X2(i) = Xc - Thick * 0.5#
            Y2(i) = Yc + MyR * Math.Cos(DTHETA * i)
            Z1(i) = Zc + MyR * 1.0# + MyR * Math.Sin(DTHETA * i)
        Next i

        'Rotate perimeter
        Rotate_CoordinatesMult(X1, Y1, Xc, Yc, THETArad)
        ' Both rings go through Rotate_CoordinatesMult about (Xc, Yc) in plan X and Y only, so the
        ' Z values are left as they were.
        Rotate_CoordinatesMult(X2, Y2, Xc, Yc, THETArad)

        'Transform to plotting
        For i = 0 To nDiv
            ' Screen positions use X against Z. The Y values are used afterwards only in the
            ' ordering test.
            X1d(i) = CInt(Xo + (X1(i) - MyG.Xmin) * SCLX)
            X2d(i) = CInt(Xo + (X2(i) - MyG.Xmin) * SCLX)
            ZcD(i) = CInt(Yo + (MyG.Ymax - Z1(i)) * SCLY)
        Next i

        'Draw Lines
        For i = 0 To nDiv - 1
            ' Each ring becomes a closed polyline: 12 segments in the loop plus a closing segment
            ' from the last point back to the first.
            j = i + 1                                           '                       << -4 ->>
            GRProofA.AddLine(X1d(i), ZcD(i), X1d(j), ZcD(j))    '                       ==========
            GRProofB.AddLine(X2d(i), ZcD(i), X2d(j), ZcD(j))    '                       | // // |
        Next i                                                  '                       | \     |
        i = nDiv                                                '                       | // \\ |
        GRProofA.AddLine(X1d(i), ZcD(i), X1d(0), ZcD(0))        '                       =\\=====
        GRProofB.AddLine(X2d(i), ZcD(i), X2d(0), ZcD(0))        '                       << max <<

        ' The ring whose first point has the larger Y after rotation is drawn first, then the
        ' rungs joining matching points, then the other ring on top. This painter's order makes
        ' the nearer ring overlap the farther one.
        If Y2(0) > Y1(0) Then                                   'structure Closer to the outside
            g.FillPath(MyB, GRProofB)
            g.DrawPath(MyPen, GRProofB)
            For i = 0 To nDiv
                g.DrawLine(MyPen, X1d(i), ZcD(i), X2d(i), ZcD(i))
            Next i

            'proceed with left portion
            g.FillPath(MyB, GRProofA)
            g.DrawPath(MyPen, GRProofA)
        Else                                                    'structure inside frame
            g.FillPath(MyB, GRProofA)
            g.DrawPath(MyPen, GRProofA)
            For i = 0 To nDiv
                g.DrawLine(MyPen, X1d(i), ZcD(i), X2d(i), ZcD(i))
            Next i

            'proceed with right portion
            g.FillPath(MyB, GRProofB)
            g.DrawPath(MyPen, GRProofB)
        End If

    End Sub
    ''' <summary>
    ''' Builds the same rotated rectangle as DrawPlan_Rect but appends its four edges to the
    ''' caller's GRP instead of painting them. GRP must already exist, and nothing is added when the
    ''' centre lies outside the window.
    ''' </summary>
    Public Sub PassDrawPlan_RectToGRP(ByRef GRP As Drawing2D.GraphicsPath, ByRef Width As Double, ByRef Height As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double)
        Dim i As Integer
        Dim P1() As Double
        Dim P2() As Double
        Dim P1d() As Integer
        Dim P2d() As Integer
        Dim SCLX As Double
        Dim SCLY As Double

        ' Same window test as DrawPlan_Rect: an equal value is accepted at Xmax but rejected at
        ' Ymax.
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Yc >= MyG.Ymax Then Exit Sub
        If Yc < MyG.Ymin Then Exit Sub

        SCLX = MyG.ScaleX
        SCLY = MyG.ScaleY                                           'They are in fact double only if not equal

        ReDim P1(3)
        ReDim P2(3)

        ReDim P1d(3)
        ReDim P2d(3)



        ' Corner order matches DrawPlan_Rect, so paths built here and shapes drawn there line up.
        P1(0) = Xc + Width * 0.5#
        P1(1) = Xc - Width * 0.5#
        P1(2) = P1(1)
        P1(3) = P1(0)

        P2(0) = Yc + Height * 0.5#
        P2(1) = P2(0)
        P2(2) = P2(0) - Height
        P2(3) = P2(2)

        'rotate perimeter
        Rotate_CoordinatesMult(P1, P2, Xc, Yc, THETArad)

        ' Same device mapping as DrawPlan_Rect, with Y flipped.
        For i = 0 To 3
            P1d(i) = CInt(Xo + (P1(i) - MyG.Xmin) * SCLX)
            P2d(i) = CInt(Yo + (MyG.Ymax - P2(i)) * SCLY)
        Next i

        ' The closing edge is added first, followed by the three remaining edges in corner order.
        GRP.AddLine(P1d(3), P2d(3), P1d(0), P2d(0))
        For i = 1 To 3
            GRP.AddLine(P1d(i - 1), P2d(i - 1), P1d(i), P2d(i))
        Next i


    End Sub
    ''' <summary>
    ''' Builds the same two edge-on rings as Draw_WheelSection and appends them to grp. No rungs are
    ''' added and no painting order is applied, because only geometry is collected here.
    ''' </summary>
    Public Sub PassDraw_WheelSectionToGRP(ByRef grp As Drawing2D.GraphicsPath, ByRef Diameter As Double, ByRef Thick As Double, ByRef OpenDiam As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Zc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double)
        Dim i As Integer, j As Integer
        Dim SCLX As Double
        Dim SCLY As Double

#Region "Internal Variables"

        Dim MyR As Double                       'radius
        Dim nDiv As Integer                     'number of divisions
        Dim DTHETA As Double                    'angle of subdivision
        Dim X1() As Double
        Dim Y1() As Double
        Dim Z1() As Double

        Dim X2() As Double
        Dim Y2() As Double
        Dim X1d() As Integer                    'plotting coordinates 
        Dim Y1d() As Integer

        Dim X2d() As Integer                    'plotting coordinates 
        Dim Y2d() As Integer

        Dim ZcD() As Integer
        Dim GRProofA As Drawing2D.GraphicsPath              'left part of structure
        Dim GRProofB As Drawing2D.GraphicsPath              'right part of structure
#End Region

        ' Vertical culling uses Zc, as in Draw_WheelSection.
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Zc >= MyG.Ymax Then Exit Sub
        If Zc < MyG.Ymin Then Exit Sub


        SCLX = MyG.ScaleX
        SCLY = MyG.ScaleY                                           'They are in fact double only if not equal

        GRProofA = New Drawing2D.GraphicsPath                       'back
        GRProofB = New Drawing2D.GraphicsPath                       'front

        ' Twelve 30 degree steps, with index nDiv repeating the start angle.
        MyR = Diameter * 0.5#
        nDiv = 12
        DTHETA = 2 * Math.PI / nDiv

        ReDim Preserve X1(nDiv)
        ReDim Preserve Y1(nDiv)
        ReDim Preserve X2(nDiv)
        ReDim Preserve Y2(nDiv)
        ReDim Preserve Z1(nDiv)

        ReDim Preserve X1d(nDiv)
        ReDim Preserve X2d(nDiv)
        ReDim Preserve Y1d(nDiv)
        ReDim Preserve ZcD(nDiv)
        ReDim Preserve Y2d(nDiv)


        'Define Circle Coordinates
        For i = 0 To nDiv
            ' Same ring geometry as Draw_WheelSection: Z runs from Zc to Zc + Diameter.
            X1(i) = Xc + Thick * 0.5#
            Y1(i) = Yc + MyR * Math.Cos(DTHETA * i)
            X2(i) = Xc - Thick * 0.5#
            Y2(i) = Yc + MyR * Math.Cos(DTHETA * i)
            Z1(i) = Zc + MyR * 1.0# + MyR * Math.Sin(DTHETA * i)
        Next i

        'Rotate perimeter
        Rotate_CoordinatesMult(X1, Y1, Xc, Yc, THETArad)
        Rotate_CoordinatesMult(X2, Y2, Xc, Yc, THETArad)

        'Transform to plotting
        For i = 0 To nDiv
            ' Only X and Z are mapped to pixels; Y only carries the rotation.
            X1d(i) = CInt(Xo + (X1(i) - MyG.Xmin) * SCLX)
            X2d(i) = CInt(Xo + (X2(i) - MyG.Xmin) * SCLX)
            ZcD(i) = CInt(Yo + (MyG.Ymax - Z1(i)) * SCLY)
        Next i

        'Draw Lines
        For i = 0 To nDiv - 1
            j = i + 1                                           '                       << -4 ->>
            GRProofA.AddLine(X1d(i), ZcD(i), X1d(j), ZcD(j))    '                       ==========
            GRProofB.AddLine(X2d(i), ZcD(i), X2d(j), ZcD(j))    '                       | // // |
        Next i                                                  '                       | \     |
        i = nDiv                                                '                       | // \\ |
        GRProofA.AddLine(X1d(i), ZcD(i), X1d(0), ZcD(0))        '                       =\\=====
        GRProofB.AddLine(X2d(i), ZcD(i), X2d(0), ZcD(0))        '                       << max <<

        ' Passing False keeps each ring as its own figure, so the first ring's end is not joined
        ' to the second ring's start.
        grp.AddPath(GRProofA, False)
        grp.AddPath(GRProofB, False)

    End Sub

    'detecting node-lines-surfaces
    Public Function DetectNodes3D(ByRef STR() As MOD_NodeClass.NODE, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Array
        ' Clears the selection flag of every node, then selects each node whose detection path
        ' contains (MyX, MyY), and returns the indices of all hits in ascending order. It returns
        ' Nothing when nothing is hit or STR is Nothing. ChangeHasOccured is only ever set to
        ' True, so the caller must reset it before calling.
        Dim i As Integer
        Dim newSelection() As Integer
        Dim oldSelection() As Boolean
        Dim No As Integer
        Dim UB As Integer

        If STR IsNot Nothing Then
            UB = STR.GetUpperBound(0)
            ReDim oldSelection(UB)
            No = -1
            If UB >= 0 Then
                ' reset array
                For i = 0 To UB
                    ' The old flags are saved before they are cleared, so the final comparison
                    ' sees the state from before this call.
                    oldSelection(i) = STR(i).DetectPath.IsSelected
                    STR(i).DetectPath.IsSelected = False
                Next i
                For i = 0 To UB
                    ' A node without a usable detection path throws here and is treated as not
                    ' hit.
                    Try
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            No += 1
                            ' The result array grows by one slot for each hit.
                            ReDim Preserve newSelection(No)
                            newSelection(No) = i
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception
                    End Try
                Next i

                ' Stops at the first node whose flag differs; one difference is enough to report a
                ' change.
                For i = 0 To UB
                    If oldSelection(i) <> STR(i).DetectPath.IsSelected Then
                        ChangeHasOccured = True
                        Exit For
                    End If
                Next i

            End If
        End If

        ' Returned as Array. Callers get Nothing rather than an empty array when no node was hit.
        Return newSelection
    End Function
    ''' <summary>
    ''' Hit-tests the device point MouseCur against the piles of every footing first, then against
    ''' the footings. A pile inside a footing outline is therefore selected instead of the footing.
    ''' On a pile hit, SEL_T is 2, SEL_N is the footing index and SEL_i the pile index; on a footing
    ''' hit, SEL_T is 1 and SEL_N is the footing index.
    ''' </summary>
    Public Sub DetectPlan_MouseDown(ByRef MyN As Integer, ByRef X As Double, ByRef Y As Double, ByRef myI As MODprojectInfo.ProjectInformation, ByRef SEL_T As Integer, ByRef SEL_N As Integer, ByRef SEL_i As Integer, ByRef SEL_j As Integer, ByVal LaunchDialogs As Boolean, ByVal nSectionCur1 As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MouseCur As Point)
        Dim i As Integer, j As Integer
        Dim ii As Integer

        ' On a miss SEL_T stays -1, while SEL_N, SEL_i and SEL_j keep whatever values the caller
        ' passed in.
        SEL_T = -1

        'FIRST CHECK IF A PILE IS SELECTED
        Try
            ' An exception, for example from a pile without a detection path, ends the pile search
            ' and falls through to the footing search.
            For i = 0 To DS.Footings.Count - 1
                For j = 0 To DS.Footings(i).Piles.Count - 1
                    ' The first hit in footing order, then pile order, wins.
                    If DS.Footings(i).Piles(j).MyPile.MyPile.DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                        SEL_T = 2
                        SEL_i = j
                        SEL_j = -1
                        SEL_N = i
                        Exit Sub
                    End If

                Next
            Next
        Catch ex As Exception

        End Try
        ' Footing search, reached only when no pile was hit or the pile search failed.
        Try
            For ii = 0 To DS.Footings.Count - 1

                ' The first footing whose plan path contains the point is chosen. Its SEL_i and
                ' SEL_j are set to -1 because no pile is involved.
                If DS.Footings(ii).DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                    SEL_T = 1
                    SEL_i = -1
                    SEL_j = -1
                    SEL_N = ii

                    Exit Sub
                End If

            Next ii


        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Replaces NN with four nodes at elevation Z0 forming a 30 x 30 square in plan, listed around
    ''' the square: N0 at (X0, Y0), N1 at (X0, Y0+30), N2 at (X0+30, Y0+30) and N3 at (X0+30, Y0).
    ''' Each node's Index equals its position in the array.
    ''' </summary>
    Public Sub SetDefault_NODES(ByRef NN() As MOD_NodeClass.NODE, ByRef X0 As Double, ByRef Y0 As Double, ByVal Z0 As Double)
        Dim i As Integer

        ReDim NN(3)
        For i = 0 To 3

            NN(i).IsSurface = False
            NN(i).Name = "N" & CStr(i)
            NN(i).Index = i

            NN(i).X = X0
            ' Stacking in Y is provisional; nodes 2 and 3 are moved onto the square's right side
            ' below.
            NN(i).Y = Y0 + i * 30
            NN(i).Z = Z0
        Next i
        ' Node 2 takes node 1's Y and node 3 takes node 0's Y, both at X0 + 30, which closes the
        ' square.
        NN(2).X = X0 + 30
        NN(2).Y = NN(1).Y
        NN(3).X = NN(2).X
        NN(3).Y = NN(0).Y
    End Sub
    ''' <summary>
    ''' Replaces NN with four staged nodes at the corners (X0, Y0), (X0, Y1), (X1, Y1) and (X1, Y0),
    ''' in the same corner order as SetDefault_NODES. Every node starts at elevation Z0 for every
    ''' stage.
    ''' </summary>
    Public Sub SetDefault_NODES_VAR(ByRef NN() As Mod_Math.NODE_VAR, ByRef X0 As Double, ByRef Y0 As Double, ByRef Z0 As Double, ByRef X1 As Double, ByRef Y1 As Double, ByVal nS As Integer)
        Dim i As Integer
        Dim j As Integer


        ReDim NN(3)

        i = 0
        NN(i).Name = "NV" & CStr(i)
        NN(i).X = X0
        NN(i).Y = Y0
        ' ReDim with upper bound nS gives nS + 1 stage entries, indexed 0 to nS.
        ReDim NN(i).Z(nS)

        i = 1
        NN(i).Name = "NV" & CStr(i)
        NN(i).X = X0
        NN(i).Y = Y1
        ReDim NN(i).Z(nS)

        i = 2
        NN(i).Name = "NV" & CStr(i)
        NN(i).X = X1
        NN(i).Y = Y1
        ReDim NN(i).Z(nS)


        i = 3
        NN(i).Name = "NV" & CStr(i)
        NN(i).X = X1
        NN(i).Y = Y0
        ReDim NN(i).Z(nS)


        'Define Z0
        For j = 0 To nS
            ' All four nodes start at the same elevation in every stage.
            NN(0).Z(j) = Z0
            NN(1).Z(j) = Z0
            NN(2).Z(j) = Z0
            NN(3).Z(j) = Z0
        Next j

    End Sub
    ''' <summary>
    ''' Straight-line distance in 3D. For example, (0, 0, 0) to (3, 4, 12) gives 13.
    ''' </summary>
    Public Function Lnodes3D(ByRef N1 As MOD_NodeClass.NODE, ByRef N2 As MOD_NodeClass.NODE) As Double
        Return (Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2))

    End Function
    ''' <summary>
    ''' Sets the viewport through Plan_Scales, draws every footing in F without a window test, then
    ''' the module's NODES array, then the axes when ModMain.ShowAxes is set. SCL is not derived
    ''' here.
    ''' </summary>
    Public Sub Draw_ProjectPlan(ByRef g As Graphics, ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef F As List(Of MOD_Footings.Footing), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyG As MODgraphs.GraphSetting, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByVal ShowLoads As Boolean, ByVal ShowName As Boolean, ByRef MyCurrentLevel As Integer, ByRef OptShowAll As Boolean, ByRef MyDrawResults() As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptShowStrutNames As Boolean, ByRef OptShowSections As Boolean, ByRef OptDrawMesh As Boolean, ByVal MySlabFEMresults As Integer, ByRef LAT_RES As Integer)
        Dim i As Integer
        Dim MyFontMedium As Font
        Dim MyZcolor As Color
        Dim MyWidthPen As Single
        Dim ZNscl As Double 'scale for Structures (u/m)
        Dim dx As Double
        Dim dy As Double
        Dim Orientation As Integer
        Dim DEVICE_Y As Double, DEVICE_X As Double
        Dim PER As Perimeter3D
        Dim DeltaX As Integer
        Dim DeltaY As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double

        ZNscl = SCLP
        Dim SCL As Double
        ' This local font hides the shared MyFontMedium in this routine only, and it is disposed
        ' at the end. DrawNode3D still labels nodes with the shared font.
        MyFontMedium = New Font("Verdana", 9)

        Plan_Scales(MyG, Xc, Yc, SCLP, MyWidth, MyHeight)


        '----------------------------------------------------------------------------------

        Try
            ' If F is Nothing, the Count call throws and the Try skips all footings. An exception
            ' from one footing skips the footings after it.
            For i = 0 To F.Count - 1
                DEVICE_X = F(i).x
                DEVICE_Y = F(i).y
                F(i).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, OptDrawMesh, MySlabFEMresults, DS, LAT_RES, DrawHelicalPileResults.ShowSlabStrips, Footing.ShowBottomReinforcementBars, Footing.ShowTopReinforcementBars, DrawHelicalPileResults.SlabStripResultVisible, Footing.ShowReinforcementNames, DrawHelicalPileResults.ShowLocalReactions)
            Next
        Catch Ex As Exception

        End Try

        ' Nodes are drawn after the footings so their markers sit on top. Each call also rebuilds
        ' the node's detection path, which DetectNodes3D relies on.
        DrawNodes3D(NODES, g, MyG, MyXo, MyYo)

        'Draw Graph Axes
        Try
            ' Axes are optional here, unlike in DrawPlan where they are always drawn.
            If ModMain.ShowAxes Then
                DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, MyFontMedium, MyFontMedium)
            End If
        Catch
        End Try
        ' The font is disposed only after its last use by the axes.
        MyFontMedium.Dispose()


        '------------------------------------------------------------------------------------
    End Sub

    'drawing 3D subs
    Public Sub DrawNodes3D(ByRef N As List(Of MOD_NodeClass.NODE), ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
        ' List overload. Draws each node in list order, and a Nothing list draws nothing.
        Dim i As Integer


        If N IsNot Nothing Then
            For i = 0 To N.Count - 1
                DrawNode3D(N(i), g, MyG, MyXo, MyYo)
            Next i

        End If
    End Sub
    ''' <summary>
    ''' Array overload. A Nothing array draws nothing, and an empty array has upper bound -1, so the
    ''' loop body never runs.
    ''' </summary>
    Public Sub DrawNodes3D(ByRef N() As MOD_NodeClass.NODE, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim i As Integer


        If N IsNot Nothing Then
            For i = 0 To N.GetUpperBound(0)
                DrawNode3D(N(i), g, MyG, MyXo, MyYo)
            Next i

        End If
    End Sub
    ''' <summary>
    ''' Maps the node to pixels, draws a marker, and labels it 5 px to the right of the marker.
    ''' </summary>
    Public Sub DrawNode3D(ByRef N As MOD_NodeClass.NODE, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim mystring As String
        Dim MyX As Integer, MyY As Integer

        MyX = CInt(MyXo + (N.X - MyG.Xmin) * MyG.ScaleX)
        MyY = CInt(MyYo + (MyG.Ymax - N.Y) * MyG.ScaleY)

        ' A new detection path replaces the old one on every draw, and DrawSimpleMark fills its
        ' GRP. The clickable area therefore always matches the marker at the current zoom and pan.
        N.DetectPath = New DetectionPath(0, 0, 0, 0)
        DrawSimpleMark(g, MyX, MyY, 4, True, 10, Pens.Green, CType(Brushes.Yellow, SolidBrush), N.DetectPath.GRP)

        mystring = N.Name

        ' With Show_XY set, coordinates rounded to three decimals are appended, for example "N1
        ' (12.346, 5)".
        If Show_XY Then
            mystring = mystring & " (" & Math.Round(N.X, 3) & ", " & Math.Round(N.Y, 3) & ")"
        End If

        ' The label starts 5 px right of the node's point, so the text starts right of the node's
        ' point.
        MyX = MyX + 5

        g.DrawString(mystring, MyFontMedium, Brushes.Black, CSng(MyX), CSng(MyY))

    End Sub
    ''' <summary>
    ''' Draws a steel member in plan from NN1 towards NN2. The outer rectangle is 2B wide, the inner
    ''' edge lines sit at plus and minus TW, the ends are skewed by THETA1 and THETA2 in degrees,
    ''' and the member is offset sideways by DELTAC. The outline is filled with MyFillBrush and also
    ''' copied into GRPD for hit-testing.
    ''' </summary>
    Public Sub DrawPlan_Beam(ByRef g As Graphics, ByRef MyBM As MOD_SteelBeams.SteelBeam, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef NN1 As MOD_NodeClass.NODE, ByRef NN2 As MOD_NodeClass.NODE, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef THETA1 As Double, ByRef THETA2 As Double, ByRef GRPD As Drawing2D.GraphicsPath, ByRef MyFillBrush As Brush, Optional ResetPath As Boolean = True)
        Dim i As Integer, j As Integer, k As Integer, jth As Integer, kth As Integer
        Dim MyPen As System.Drawing.Pen, MyBrush As Brush
        Dim BETArad As Double, DELTAY As Double, Angle1 As Double, ALPHA1 As Double, ALPHA2 As Double
        Dim L As Double, X() As Double, Y() As Double, TAN As Double, DELTAC As Double
        Dim X1D() As Integer, Y1D() As Integer
        Dim B As Double, TW As Double
        ' When the caller passes Nothing, a path is created, so the ByRef argument always comes
        ' back usable.
        If GRPD Is Nothing Then GRPD = New Drawing2D.GraphicsPath
        MyBrush = New System.Drawing.SolidBrush(Color.LightGray)

        BETArad = BETA * Math.PI / 180
        ALPHA1 = THETA1 * Math.PI / 180
        ALPHA2 = THETA2 * Math.PI / 180

        'check beta
        MyPen = New Pen(Color.Black)
        If MyBM.Type = SteelBeam.enumType.W Or MyBM.Type = SteelBeam.enumType.I Or MyBM.Type = SteelBeam.enumType.WPL Then
            If BETA = 90.0# Then                        'weak axis
                B = MyBM.D
                TW = MyBM.D - 2.0# * MyBM.tf
                MyPen.DashStyle = Drawing2D.DashStyle.Solid
            ElseIf BETA = 0.0# Then                       'strong axis
                B = MyBM.bf
                TW = MyBM.tw
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            Else                                        'any other beta angle
                ' Other BETA values project both dimensions: B = D|sin| + bf|cos|. For example, D
                ' 12, bf 8 and BETA 30 give 12*0.5 + 8*0.866 = 12.93.
                B = MyBM.D * Math.Abs(Math.Sin(BETArad)) + MyBM.bf * Math.Abs(Math.Cos(BETArad))
                TW = B - 2.0# * MyBM.tw
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If

        ElseIf MyBM.Type = SteelBeam.enumType.PL Then
            ' A plate uses its D as the width, with inner lines set in by tP on each side. Any
            ' type not handled by these branches leaves B and TW at zero, so the outline collapses
            ' onto the member axis.
            B = MyBM.D
            TW = B - 2.0# * MyBM.tP
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
        ElseIf MyBM.Type = SteelBeam.enumType.C Then
            ' Channels follow the same BETA rules as the W branch, but the strong-axis inner lines
            ' sit at bf - 2tw instead of tw.
            If BETA = 90.0# Then                        'weak axis
                B = MyBM.D
                TW = MyBM.D - 2.0# * MyBM.tw
                MyPen.DashStyle = Drawing2D.DashStyle.Solid
            ElseIf BETA = 0.0# Then                       'strong axis
                B = MyBM.bf
                TW = MyBM.bf - 2.0# * MyBM.tw
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            Else                                        'any other beta angle
                B = MyBM.D * Math.Abs(Math.Sin(BETArad)) + MyBM.bf * Math.Abs(Math.Cos(BETArad))
                TW = B - 2.0# * MyBM.tw
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
        Else

        End If
        ' Halves B and TW and multiplies them by SCL/SCLP, turning section sizes into plan
        ' half-widths. When SCL comes from DrawPlan with unit system 1, the factor is 1/12, so B =
        ' 12 becomes 0.5.
        B *= SCL / SCLP / 2.0#
        TW *= SCL / SCLP / 2.0#
        ' Plan length only; the difference in Z between the nodes is ignored.
        L = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)

        ReDim X(7)
        ReDim Y(7)
        ReDim X1D(7)
        ReDim Y1D(7)
        ' In automatic mode the offset becomes plus or minus B, following the sign of C_Off, so
        ' one face of the member lies on the node line; a C_Off of zero leaves DELTAC at 0. In
        ' manual mode, C_Off is used as given, in plan units.
        If AutoC_off Then
            If C_Off > 0.0# Then
                DELTAC = B
            ElseIf C_Off < 0.0# Then
                DELTAC = -B
            End If
        Else
            DELTAC = C_Off
        End If

        '- - - - - - - - - - - - - - - - - - - Web
        X(0) = NN1.X
        ' The shape is built unrotated along +X from NN1: points 0-3 are the outer corners
        ' (start-top, end-top, end-bottom, start-bottom), and points 4-7 are the inner lines
        ' (start-lower, end-lower, end-upper, start-upper).
        X(1) = NN1.X + L
        X(2) = X(1)
        X(3) = X(0)
        X(4) = X(0)
        X(5) = X(1)
        X(6) = X(1)
        X(7) = X(0)


        ' The Y values are measured from NN1.Y and shifted by DELTAC: the outer edges sit at plus
        ' and minus B and the inner lines at plus and minus TW.
        Y(0) = NN1.Y + B + DELTAC
        Y(1) = Y(0)
        Y(2) = NN1.Y - B + DELTAC
        Y(3) = Y(2)
        '- - - - - - - - - - - - - - - - - - - INNER

        Y(4) = NN1.Y - TW + DELTAC
        Y(5) = Y(4)
        Y(6) = NN1.Y + TW + DELTAC
        Y(7) = Y(6)

        '- - - - - - - - - - - - - - - - - - - INTERSECTION with start and end defining planes
        If ALPHA1 <> 0.0# Then
            ' Skewing the start end shifts each point by -(its Y distance from the
            ' node)*tan(ALPHA1), which puts the end on a line through NN1 tilted by THETA1. For
            ' example, B 0.5 and THETA1 45 move X(0) back by 0.5 and X(3) forward by 0.5.
            TAN = Math.Tan(ALPHA1)
            X(0) += -B * TAN
            X(3) += B * TAN
            X(4) += TW * TAN
            X(7) += -TW * TAN
        End If
        If ALPHA2 <> 0.0# Then
            ' Same skew at the far end, using THETA2.
            TAN = Math.Tan(ALPHA2)
            X(1) += -B * TAN
            X(2) += B * TAN

            X(5) += TW * TAN
            X(6) += -TW * TAN

        End If

        '- - - - - - - - - - Rotation

        Angle1 = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
        ' All eight points are turned about NN1 by the angle FindAnglefromX returns for the
        ' NN1-to-NN2 direction; a zero angle skips the call.
        If Angle1 <> 0.0# Then Rotate_CoordinatesMult(X, Y, NN1.X, NN1.Y, Angle1)
        Dim GRProof As New Drawing2D.GraphicsPath
        For j = 0 To X.GetUpperBound(0)
            ' Uses SCLP on both axes instead of MyG.ScaleX and MyG.ScaleY, so it assumes the
            ' window was set with that same scale, as Plan_Scales does.
            X1D(j) = CInt(Xo + SCLP * (X(j) - MyG.Xmin))
            Y1D(j) = CInt(Yo + SCLP * (MyG.Ymax - Y(j)))
        Next j
        ' Only the outer corners 0-3 go into the filled path: three edges here, plus the closing
        ' edge from 3 back to 0 just below.
        For j = 0 To 2
            GRProof.AddLine(X1D(j), Y1D(j), X1D(j + 1), Y1D(j + 1))
        Next j
        kth = X1D(0)
        i = Y1D(0)
        jth = X1D(3)
        k = Y1D(3)
        ' Closing edge from corner 3 back to corner 0, using the device values copied into the
        ' temporaries above.
        GRProof.AddLine(jth, k, kth, i)
        g.FillPath(MyFillBrush, GRProof)
        g.DrawPath(Pens.Black, GRProof)


        If MyBM.Type <> 6 Then
            '- - - - - - - - - - - -  draw dashes external lines
            g.DrawLine(MyPen, X1D(7), Y1D(7), X1D(6), Y1D(6))
            g.DrawLine(MyPen, X1D(4), Y1D(4), X1D(5), Y1D(5))
        End If
        MyPen.Dispose()
        MyBrush.Dispose()

        ' With ResetPath True, the default, GRPD holds only this member. With False, the outline
        ' is added to whatever the caller's path already holds.
        If ResetPath Then
            GRPD = New Drawing2D.GraphicsPath
        End If
        GRPD.AddPath(GRProof, False)
    End Sub
    ''' <summary>
    ''' Concrete counterpart of DrawPlan_Beam, using H, Bf, Tw and Tf. Only the outer rectangle is
    ''' built and filled with MyBR. MyGRP is always cleared and then given this outline alone.
    ''' </summary>
    Public Sub DrawPlan_ConcreteBeam(ByRef g As Graphics, ByRef MyBM As MOD_ConcreteSections.ConcreteSection, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef NN1 As MOD_NodeClass.NODE, ByRef NN2 As MOD_NodeClass.NODE, ByRef BETA As Double, ByRef C_off As Double, ByRef AutoC_Off As Boolean, ByRef THETA1 As Double, ByRef THETA2 As Double, ByRef MyGRP As Drawing2D.GraphicsPath, ByRef MyBR As Brush)
        Dim i As Integer, j As Integer, k As Integer, jth As Integer, kth As Integer
        Dim MyPen As System.Drawing.Pen, MyBrush As Brush
        Dim BETArad As Double, DELTAY As Double, Angle1 As Double, ALPHA1 As Double, ALPHA2 As Double
        Dim L As Double, X() As Double, Y() As Double, TAN As Double, DELTAC As Double
        Dim X1D() As Integer, Y1D() As Integer
        Dim B As Double, TW As Double
        MyBrush = New System.Drawing.SolidBrush(Color.LightGray)

        BETArad = BETA * Math.PI / 180

        'check beta
        MyPen = New Pen(Color.Black)

        ' Same BETA rule as the steel version: exactly 90 uses H, exactly 0 uses Bf, and any other
        ' angle uses H|sin| + Bf|cos|.
        If BETA = 90.0# Then                        'weak axis
            B = MyBM.H
            TW = MyBM.H - 2.0# * MyBM.Tf
            MyPen.DashStyle = Drawing2D.DashStyle.Solid
        ElseIf BETA = 0.0# Then                       'strong axis
            B = MyBM.Bf
            TW = MyBM.Tw
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
        Else                                        'any other beta angle
            B = MyBM.H * Math.Abs(Math.Sin(BETArad)) + MyBM.Bf * Math.Abs(Math.Cos(BETArad))
            TW = B - 2.0# * MyBM.Tw
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
        End If

        ' Scaled by SCL/SCLP and halved, exactly as in DrawPlan_Beam.
        B *= SCL / SCLP / 2.0#
        TW *= SCL / SCLP / 2.0#
        L = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)
        ReDim X(3)
        ReDim Y(3)
        ReDim X1D(3)
        ReDim Y1D(3)
        ' Automatic offset puts one face on the node line, and a C_off of zero gives no offset, as
        ' in DrawPlan_Beam.
        If AutoC_Off Then
            If C_off > 0.0# Then
                DELTAC = B
            ElseIf C_off < 0.0# Then
                DELTAC = -B
            End If
        Else
            DELTAC = C_off
        End If

        ALPHA1 = THETA1 * Math.PI / 180
        ALPHA2 = THETA2 * Math.PI / 180
        '- - - - - - - - - - - - - - - - - - - Web
        X(0) = NN1.X
        ' Four outer corners along +X from NN1, in the same order as the steel version.
        X(1) = NN1.X + L
        X(2) = X(1)
        X(3) = X(0)

        Y(0) = NN1.Y + B + DELTAC
        Y(1) = Y(0)
        Y(2) = NN1.Y - B + DELTAC
        Y(3) = Y(2)

        '- - - - - - - - - - - - - - - - - - - INTERSECTION with start and end defining planes
        If ALPHA1 <> 0.0# Then
            ' End skews use the tangent of each end angle times the half-width, as in
            ' DrawPlan_Beam.
            TAN = Math.Tan(ALPHA1)
            X(0) += -B * TAN
            X(3) += B * TAN
        End If
        If ALPHA2 <> 0.0# Then
            TAN = Math.Tan(ALPHA2)
            X(1) += -B * TAN
            X(2) += B * TAN
        End If

        '- - - - - - - - - - Rotation

        Angle1 = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
        ' Turned about NN1 by the FindAnglefromX angle towards NN2; a zero angle skips the call.
        If Angle1 <> 0.0# Then Rotate_CoordinatesMult(X, Y, NN1.X, NN1.Y, Angle1)
        Dim GRProof As New Drawing2D.GraphicsPath
        For j = 0 To X.GetUpperBound(0)
            ' Uses SCLP on both axes, so it assumes the window was set with that scale.
            X1D(j) = CInt(Xo + SCLP * (X(j) - MyG.Xmin))
            Y1D(j) = CInt(Yo + SCLP * (MyG.Ymax - Y(j)))
        Next j
        For j = 0 To 2
            GRProof.AddLine(X1D(j), Y1D(j), X1D(j + 1), Y1D(j + 1))
        Next j
        kth = X1D(0)
        i = Y1D(0)
        jth = X1D(3)
        k = Y1D(3)
        GRProof.AddLine(jth, k, kth, i)
        g.FillPath(MyBR, GRProof)
        g.DrawPath(Pens.Black, GRProof)

        ' A missing path is created first, so Reset always has an object to clear.
        If MyGRP Is Nothing = True Then
            MyGRP = New Drawing2D.GraphicsPath
        End If
        ' Reset discards anything already in MyGRP, so it ends up holding only this beam's
        ' outline.
        MyGRP.Reset()
        MyGRP.AddPath(GRProof, False)
        MyPen.Dispose()
        MyBrush.Dispose()
    End Sub

    'Perimeters
    Public Sub DrawPlan_PerimeterSurface(ByRef g As Graphics, ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)
        ' Array overload. Builds the perimeter's pixel path, fills it with MyColor and outlines it
        ' in black. Any exception skips the painting silently.
        Dim i As Integer
        Dim Ub As Integer

        Ub = PER.PTS.Count - 1
        Dim PlanGRP As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
        Dim MyBrush As SolidBrush
        MyBrush = New SolidBrush(MyColor)
        Try
            ' The generator assigns a new path to PlanGRP through its ByRef parameter, so the
            ' fill, the outline and the final Dispose all act on that new path.
            Perimeter3D_GenerateGraphicsPath(PER, NN, NV, MyG, MyI, Xo, Yo, SCLP, PlanGRP, MyOffset)
            g.FillPath(MyBrush, PlanGRP)
            g.DrawPath(Pens.Black, PlanGRP)
        Catch ex As Exception
        End Try
        MyBrush.Dispose()
        PlanGRP.Dispose()
    End Sub

    ''' <summary>
    ''' List overload. Identical except that nodes come from lists, through the matching generator
    ''' overload.
    ''' </summary>
    Public Sub DrawPlan_PerimeterSurface(ByRef g As Graphics, ByRef PER As Perimeter3D, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)
        Dim i As Integer
        Dim Ub As Integer

        Ub = PER.PTS.Count - 1
        Dim PlanGRP As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
        Dim MyBrush As SolidBrush
        MyBrush = New SolidBrush(MyColor)
        Try
            Perimeter3D_GenerateGraphicsPath(PER, NN, NV, MyG, MyI, Xo, Yo, SCLP, PlanGRP, MyOffset)
            g.FillPath(MyBrush, PlanGRP)
            g.DrawPath(Pens.Black, PlanGRP)
        Catch ex As Exception
        End Try
        MyBrush.Dispose()
        PlanGRP.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the perimeter as a dashed outline in MyColor with no fill, using the perimeter's own
    ''' GenerateGraphicsPath. It also stores a widened copy of the outline as the perimeter's
    ''' detection path.
    ''' </summary>
    Public Sub DrawPlan_Perimeter3D(ByRef g As Graphics, ByRef PER As Perimeter3D, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)
        Dim i As Integer
        Dim Ub As Integer

        Ub = PER.PTS.Count - 1
        Dim PlanGRP As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
        Dim MyBrush As SolidBrush
        MyBrush = New SolidBrush(MyColor)
        Try
            ' PER.GenerateGraphicsPath builds the path here, not the module-level
            ' Perimeter3D_GenerateGraphicsPath.
            PER.GenerateGraphicsPath(NN, NV, MyG, MyI, Xo, Yo, SCLP, PlanGRP, MyOffset)
            Using DashPen As New Pen(MyColor) With {.DashStyle = Drawing2D.DashStyle.Dash}
                g.DrawPath(DashPen, PlanGRP)
            End Using
            ' A fresh detection path on every draw keeps the clickable band in step with the
            ' current zoom and pan.
            PER.DetectPath.GRP = New Drawing2D.GraphicsPath
            Using WidenPen As New Pen(Color.Blue, 2)
                ' Widen turns the outline into the area a 2-pixel pen would cover. Clicks on or
                ' very near the edge are detected, but clicks in the interior are not. PlanGRP can
                ' be changed here because it has already been drawn.
                PlanGRP.Widen(WidenPen)
            End Using
            PER.DetectPath.GRP.AddPath(PlanGRP, True)

        Catch ex As Exception
        End Try
        MyBrush.Dispose()
        PlanGRP.Dispose()
    End Sub

    ''' <summary>
    ''' Array overload. Looks up each perimeter point's plan coordinates, shifts the whole polyline
    ''' by MyOffset when that is nonzero, maps it to pixels with SCLP on both axes, and closes the
    ''' polygon with a segment from the last point back to the first.
    ''' </summary>
    Public Sub Perimeter3D_GenerateGraphicsPath(ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef GRP As Drawing2D.GraphicsPath, ByRef MyOffset As Double)
        Dim i As Integer
        Dim Ub As Integer

        Ub = PER.PTS.Count - 1
        Dim MX(Ub) As Double
        Dim MY(Ub) As Double
        ' GRP is replaced rather than added to, so the caller receives a path holding only this
        ' perimeter.
        GRP = New Drawing2D.GraphicsPath

        ' An error such as a node index out of range leaves GRP with the segments added so far. An
        ' empty perimeter fails at the first point and returns an empty path.
        Try

            Dim X1(Ub) As Integer
            Dim Y1(Ub) As Integer

            For i = 0 To Ub
                ' IsVAR picks the array, NV or NN, and N1 is the node index within it.
                If PER.IsVAR(i) = False Then
                    MX(i) = NN(PER.N1(i)).X
                    MY(i) = NN(PER.N1(i)).Y
                Else
                    MX(i) = NV(PER.N1(i)).X
                    MY(i) = NV(PER.N1(i)).Y
                End If
            Next i

            'Apply offset
            If MyOffset <> 0.0# Then
                ' Offset_Path reads from and writes to the same arrays and is given PER.IsOpen.
                ' With a zero offset the points stay at their nodes.
                Offset_Path(MX, MY, MX, MY, MyOffset, PER.IsOpen)
            End If

            i = 0
            ' The first point is mapped before the loop so each loop pass has a previous point to
            ' draw from. A single-point perimeter gives only a zero-length closing segment.
            X1(i) = CInt(Xo + (MX(i) - MyG.Xmin) * SCLP)
            Y1(i) = CInt(Yo + (MyG.Ymax - MY(i)) * SCLP)
            For i = 1 To Ub
                X1(i) = CInt(Xo + (MX(i) - MyG.Xmin) * SCLP)
                Y1(i) = CInt(Yo + (MyG.Ymax - MY(i)) * SCLP)
                GRP.AddLine(X1(i - 1), Y1(i - 1), X1(i), Y1(i))
            Next i
            ' Closing segment from the last point back to the first.
            GRP.AddLine(X1(Ub), Y1(Ub), X1(0), Y1(0))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' List overload; same steps as the array overload, reading nodes from lists.
    ''' </summary>
    Public Sub Perimeter3D_GenerateGraphicsPath(ByRef PER As Perimeter3D, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef GRP As Drawing2D.GraphicsPath, ByRef MyOffset As Double)
        Dim i As Integer
        Dim Ub As Integer

        Ub = PER.PTS.Count - 1
        Dim MX(Ub) As Double
        Dim MY(Ub) As Double
        GRP = New Drawing2D.GraphicsPath

        Try

            Dim X1(Ub) As Integer
            Dim Y1(Ub) As Integer

            For i = 0 To Ub
                If PER.IsVAR(i) = False Then
                    MX(i) = NN(PER.N1(i)).X
                    MY(i) = NN(PER.N1(i)).Y
                Else
                    MX(i) = NV(PER.N1(i)).X
                    MY(i) = NV(PER.N1(i)).Y
                End If
            Next i

            'Apply offset
            If MyOffset <> 0.0# Then
                Offset_Path(MX, MY, MX, MY, MyOffset, PER.IsOpen)
            End If

            i = 0
            X1(i) = CInt(Xo + (MX(i) - MyG.Xmin) * SCLP)
            Y1(i) = CInt(Yo + (MyG.Ymax - MY(i)) * SCLP)
            For i = 1 To Ub
                X1(i) = CInt(Xo + (MX(i) - MyG.Xmin) * SCLP)
                Y1(i) = CInt(Yo + (MyG.Ymax - MY(i)) * SCLP)
                GRP.AddLine(X1(i - 1), Y1(i - 1), X1(i), Y1(i))
            Next i
            GRP.AddLine(X1(Ub), Y1(Ub), X1(0), Y1(0))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds up the segment lengths in model units after any offset, and includes the closing
    ''' segment only when the perimeter is not open. For example, a 30-unit square gives 120 when
    ''' closed and 90 when open. An exception returns the sum reached so far.
    ''' </summary>
    Public Function Perimeter3D_ReturnLength(ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR, ByRef MyOffset As Double) As Double
        Dim i As Integer
        Dim Ub As Integer
        Dim PER_len As Double
        Ub = PER.PTS.Count - 1
        Dim MX(Ub) As Double
        Dim MY(Ub) As Double

        Try

            Dim X1(Ub) As Integer
            Dim Y1(Ub) As Integer

            For i = 0 To Ub
                If PER.IsVAR(i) = False Then
                    MX(i) = NN(PER.N1(i)).X
                    MY(i) = NN(PER.N1(i)).Y
                Else
                    MX(i) = NV(PER.N1(i)).X
                    MY(i) = NV(PER.N1(i)).Y
                End If
            Next i

            'Apply offset
            If MyOffset <> 0.0# Then
                ' Offsetting first means the length is measured along the shifted line, not
                ' through the nodes.
                Offset_Path(MX, MY, MX, MY, MyOffset, PER.IsOpen)
            End If

            ' Segments between consecutive points; a single-point perimeter adds nothing.
            For i = 1 To Ub
                PER_len += Math.Sqrt((MX(i) - MX(i - 1)) ^ 2 + (MY(i) - MY(i - 1)) ^ 2)
            Next i

            ' Closed perimeters add the edge from the last point back to the first.
            If PER.IsOpen = False Then
                i = Ub
                PER_len += Math.Sqrt((MX(i) - MX(0)) ^ 2 + (MY(i) - MY(0)) ^ 2)
            End If
        Catch ex As Exception
        End Try
        ' Zero for an empty perimeter, or when the first lookup fails.
        Return PER_len
    End Function

    ''' <summary>
    ''' Adds AreaUnderLineSegment for every edge, including the edge from the last point back to the
    ''' first, and returns True when the total is zero or positive. A degenerate perimeter with zero
    ''' area therefore reports True.
    ''' </summary>
    Public Function Perimeter3D_IsClockWise(ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR) As Boolean

        Dim MyArea As Double
        Dim i As Integer
        Dim UB As Integer
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim x0 As Double, y0 As Double
        Dim IsClockwise As Boolean = True
        Dim ii As Integer
        UB = PER.PTS.Count - 1
        ' A single-point perimeter has no area and is reported as True.
        If UB = 0 Then
            Return True
        End If


        'Sign of area defines sense of rotation
        i = 0
        If PER.IsVAR(i) = False Then
            x1 = NN(PER.N1(i)).X
            y1 = NN(PER.N1(i)).Y
        Else
            x1 = NV(PER.N1(i)).X
            y1 = NV(PER.N1(i)).Y
        End If
        ' The first point is kept so the closing edge back to it can be added after the loop.
        x0 = x1
        y0 = y1
        For i = 1 To UB
            If PER.IsVAR(i) = False Then
                x2 = NN(PER.N1(i)).X
                y2 = NN(PER.N1(i)).Y
            Else
                x2 = NV(PER.N1(i)).X
                y2 = NV(PER.N1(i)).Y
            End If
            ' Each edge adds its signed part; the last point of one edge becomes the first point
            ' of the next.
            MyArea += AreaUnderLineSegment(x1, y1, x2, y2)
            x1 = x2
            y1 = y2
        Next
        MyArea += AreaUnderLineSegment(x1, y1, x0, y0)

        'check area
        If MyArea >= 0.0# Then
            ' A total of exactly zero counts as True.
            IsClockwise = True
        Else
            IsClockwise = False
        End If

        Return IsClockwise

    End Function

    ''' <summary>
    ''' List overload. Fills XP, YP and ZP with the perimeter points, taking Z from staged nodes at
    ''' stage MyN. A closed perimeter gets its first point repeated at the end, so four points give
    ''' five entries.
    ''' </summary>
    Public Sub PassPerimeter3D_ToPoints(ByRef MyN As Integer, ByRef PER As Perimeter3D, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef XP() As Double, ByRef YP() As Double, ByRef ZP() As Double)
        ' Any error jumps to L0 and returns silently, leaving the arrays with whatever was filled
        ' in before the error.
        On Error GoTo L0
        Dim j As Integer 'iterator on structures
        Dim indx As Integer
        Dim Ub As Integer
        Dim nS As Integer
        nS = MyN
        Ub = PER.PTS.Count - 1
        ReDim Preserve XP(Ub)
        ReDim Preserve YP(Ub)
        ReDim Preserve ZP(Ub)
        For j = 0 To Ub
            If PER.IsVAR(j) = False Then
                XP(j) = NN(PER.N1(j)).X
                YP(j) = NN(PER.N1(j)).Y
                ZP(j) = NN(PER.N1(j)).Z
            Else
                ' The stage is limited to the last stored Z. For example, MyN 5 with a Z upper
                ' bound of 3 reads Z(3).
                indx = Math.Min(nS, NV(PER.N1(j)).Z.GetUpperBound(0))
                XP(j) = NV(PER.N1(j)).X
                YP(j) = NV(PER.N1(j)).Y
                ZP(j) = NV(PER.N1(j)).Z(indx)
            End If
        Next j

        'close path
        If PER.IsOpen = False Then

            ' The arrays grow by one slot, which takes a copy of the first point so closed
            ' outlines can be drawn as one polyline.
            Ub = PER.PTS.Count - 1
            ReDim Preserve XP(Ub + 1)
            ReDim Preserve YP(Ub + 1)
            ReDim Preserve ZP(Ub + 1)

            XP(Ub + 1) = XP(0)
            YP(Ub + 1) = YP(0)
            ZP(Ub + 1) = ZP(0)
        End If
' Error exit reached by On Error; execution also ends here normally after the closing step.
L0:
    End Sub

    ''' <summary>
    ''' Array overload; same steps as the list overload, including the limit on the stage index and
    ''' the closing point.
    ''' </summary>
    Public Sub PassPerimeter3D_ToPoints(ByRef MyN As Integer, ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR, ByRef XP() As Double, ByRef YP() As Double, ByRef ZP() As Double)
        On Error GoTo L0
        Dim j As Integer 'iterator on structures
        Dim indx As Integer
        Dim Ub As Integer
        Dim nS As Integer
        nS = MyN
        Ub = PER.PTS.Count - 1
        ReDim Preserve XP(Ub)
        ReDim Preserve YP(Ub)
        ReDim Preserve ZP(Ub)
        For j = 0 To Ub
            If PER.IsVAR(j) = False Then
                XP(j) = NN(PER.N1(j)).X
                YP(j) = NN(PER.N1(j)).Y
                ZP(j) = NN(PER.N1(j)).Z
            Else
                indx = Math.Min(nS, NV(PER.N1(j)).Z.GetUpperBound(0))
                XP(j) = NV(PER.N1(j)).X
                YP(j) = NV(PER.N1(j)).Y
                ZP(j) = NV(PER.N1(j)).Z(indx)
            End If
        Next j

        'close path
        If PER.IsOpen = False Then

            Ub = PER.PTS.Count - 1
            ReDim Preserve XP(Ub + 1)
            ReDim Preserve YP(Ub + 1)
            ReDim Preserve ZP(Ub + 1)

            XP(Ub + 1) = XP(0)
            YP(Ub + 1) = YP(0)
            ZP(Ub + 1) = ZP(0)
        End If
L0:
    End Sub
    ''' <summary>
    ''' Works out a vertical step YPer by adding dy once for each of result flags 8, 3, 28, 9 and 10
    ''' that is set. MyDrawResults must reach index 28.
    ''' </summary>
    Public Sub DrawPlan_Results(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyDrawResults() As Boolean, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer)

        Dim YPer As Double
        Dim dy As Double
        YPer = 0.0#
        ' Each step is -15, or -4 when the unit system is above 1. For example, flags 8 and 3 set
        ' under unit system 1 give YPer = -30.
        dy = -15.0#
        If MyI.UnitSystem > 1 Then dy = -4.0#

        If Frame3DisCalculated Then
            If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then
                Dim B As Boolean = True
            End If

        End If

        ' Each set flag adds one more step.
        If MyDrawResults(8) Then YPer += dy

        If MyDrawResults(3) Then YPer += dy
        If MyDrawResults(28) Then YPer += dy

        If MyDrawResults(9) Then YPer += dy
        If MyDrawResults(10) Then YPer += dy
        If MyDrawResults(13) Then
            'sigma w
        End If


    End Sub
    ''' <summary>
    ''' True only when Frame3DisCalculated is set and either a ratio display is on or any of result
    ''' flags 8, 3, 28, 9 or 13 is set. The array must reach index 28.
    ''' </summary>
    Public Function Frame3D_ResultsAreVisible(ByRef MyDrawResults() As Boolean) As Boolean
        Dim Visible As Boolean
        If Frame3DisCalculated Then
            If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then Visible = True
            If MyDrawResults(8) Then Visible = True
            If MyDrawResults(3) Then Visible = True
            If MyDrawResults(28) Then Visible = True
            If MyDrawResults(9) Then Visible = True
            If MyDrawResults(13) Then Visible = True
        End If
        Return Visible
    End Function
    ''' <summary>
    ''' Fits the window around the perimeter points plus a border, with equal scales on both axes.
    ''' The axis that needs the smaller zoom sets the scale, and the other axis is centred on the
    ''' points' midpoint.
    ''' </summary>
    Public Sub SetPlan_ZoomReasonableScale(ByRef MyG As MODgraphs.GraphSetting, ByRef PER() As Perimeter3D, ByRef MyWidth As Double, ByRef MyHeight As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim XMin As Double
        Dim YMin As Double
        Dim XMax As Double
        Dim YMax As Double
        Dim Y0 As Double, X0 As Double
        Dim WorkRectHeight As Double, WorkRectWidth As Double, WorkRectRatio As Double
        Dim DrawRectHeight As Double
        Dim DrawRectWidth As Double
        Dim DrawRectRatio As Double
        Dim Zoom As Double
        Dim ZoomX As Double
        Dim ZoomY As Double
        Dim BorderSpacing As Double
        ' Bounds start from perimeter 1 when there is more than one; perimeter 0 counts only when
        ' it is the only one. Points are looked up in NODES or NODES_VAR according to IsVAR.
        Dim Px As Double, Py As Double
        ' With a single perimeter, Math.Min gives index 0; otherwise it gives 1. Point 0 of that
        ' perimeter seeds all four bounds.
        i = Math.Min(1, PER.GetUpperBound(0))
        PerimeterPoint_XY(PER(i), 0, XMin, YMin)
        XMax = XMin
        YMax = YMin
        For i = Math.Min(1, PER.GetUpperBound(0)) To PER.GetUpperBound(0)
            For j = 0 To PER(i).PTS.Count - 1
                PerimeterPoint_XY(PER(i), j, Px, Py)
                XMin = Math.Min(XMin, Px)
                XMax = Math.Max(XMax, Px)
                YMin = Math.Min(YMin, Py)
                YMax = Math.Max(YMax, Py)
            Next j
        Next i
        BorderSpacing = 10.0#
        ' Border of 10 model units, or 3 when the unit system of GeneralInfo is above 1.
        ' GeneralInfo is read at module level, not passed in.
        If GeneralInfo.UnitSystem > 1 Then BorderSpacing = 3.0#

        ' The centre is taken before the border is added, so the border widens the box equally on
        ' both sides.
        Y0 = (YMax + YMin) / 2
        X0 = (XMax + XMin) / 2

        XMin += -BorderSpacing
        XMax += BorderSpacing
        YMin += -BorderSpacing
        YMax += BorderSpacing

        'check respective zooms'
        ZoomX = (MyWidth - MyXo) / (XMax - XMin)
        ' Zoom is the available pixel extent divided by the padded span. For example, X 0 to 100
        ' and Y 0 to 40 padded by 10, with MyWidth 800, MyXo 50, MyHeight 500 and MyYo 50, give
        ' ZoomX 750/120 = 6.25 and ZoomY 450/60 = 7.5.
        ZoomY = (MyHeight - MyYo) / (YMax - YMin)
        ' In that example ZoomX is smaller, so X spans -10 to 110 and Y spans 20 plus or minus
        ' 0.5*450/6.25 = 36, from -16 to 56.
        If ZoomX <= ZoomY Then
            MyG.ScaleX = ZoomX
            MyG.ScaleY = ZoomX
            MyG.Xmax = XMax
            MyG.Xmin = XMin
            MyG.Ymax = Y0 + 0.5 * (MyHeight - MyYo) / ZoomX
            MyG.Ymin = Y0 - 0.5 * (MyHeight - MyYo) / ZoomX
        Else
            MyG.ScaleX = ZoomY
            MyG.ScaleY = ZoomY
            MyG.Ymax = YMax
            MyG.Ymin = YMin
            MyG.Xmax = X0 + 0.5 * (MyWidth - MyXo) / ZoomY
            MyG.Xmin = X0 - 0.5 * (MyWidth - MyXo) / ZoomY
        End If
    End Sub

    ''' <summary>
    ''' Reads the module's NODES and NODES_VAR, choosing between them by IsVAR, instead of taking
    ''' node arrays as arguments.
    ''' </summary>
    Private Sub PerimeterPoint_XY(ByRef P As Perimeter3D, ByVal k As Integer, ByRef x As Double, ByRef y As Double)
        If P.IsVAR(k) Then
            x = NODES_VAR(P.N1(k)).X
            y = NODES_VAR(P.N1(k)).Y
        Else
            x = NODES(P.N1(k)).X
            y = NODES(P.N1(k)).Y
        End If
    End Sub
    ''' <summary>
    ''' Returns the largest GetNumberOfStages over all DesignSections, or 0 when there are none. An
    ''' exception returns the largest value reached before the failure.
    ''' </summary>
    Public Function GEN3D_MaxNoOfStages() As Integer
        Dim i As Integer
        Dim MyStage As Integer
        Dim MyMaxNumberOfStages As Integer
        ' Each section can only raise the maximum; a section reporting fewer stages leaves it
        ' unchanged.
        Try

            'loop on design sections
            For i = 0 To DesignSections.GetUpperBound(0)
                'check for the maximum number of stages'
                MyMaxNumberOfStages = Math.Max(MyMaxNumberOfStages, DesignSections(i).GetNumberOfStages)
            Next
        Catch
            MyStage = 9490
        End Try
        Return MyMaxNumberOfStages
    End Function

    ''' <summary>
    ''' Multiplies X, Y and Z by U.L and can then round them to U.rL decimals. For example, 3.333
    ''' times 2.54 is 8.46582, which rounds to 8.47 with rL = 2.
    ''' </summary>
    Public Sub Node_ModifyUnits(ByRef N As MOD_NodeClass.NODE, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        N.X *= U.L
        N.Y *= U.L
        N.Z *= U.L

        ' Rounding happens after the conversion, so converting back and forth can drift by the
        ' rounding each time. Math.Round uses banker's rounding at exact midpoints.
        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)
            N.Z = Math.Round(N.Z, U.rL)
        End If
    End Sub
    ''' <summary>
    ''' Same conversion for a staged node, applied to X, Y and every stage's Z.
    ''' </summary>
    Public Sub NodeVAR_ModifyUnits(ByRef N As Mod_Math.NODE_VAR, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        Dim i As Integer
        N.X *= U.L
        N.Y *= U.L
        ' A Nothing Z array is skipped in both the scaling step and the rounding step.
        If N.Z IsNot Nothing Then
            For i = 0 To N.Z.GetUpperBound(0)
                N.Z(i) *= U.L
            Next
        End If

        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)
            If N.Z IsNot Nothing Then
                For i = 0 To N.Z.GetUpperBound(0)
                    N.Z(i) = Math.Round(N.Z(i), U.rL)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the single-perimeter check on each perimeter; a Nothing array does nothing.
    ''' </summary>
    Public Sub Perimeter3D_CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER() As Perimeter3D)
        Dim i As Integer
        If PER IsNot Nothing Then
            For i = 0 To PER.GetUpperBound(0)
                Perimeter3D_CheckForDeletedNode(NodeDELindx, IsVAR, PER(i))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Removes every point that refers to the deleted node in the same node array, as set by IsVAR.
    ''' It then lowers each higher index in that array by one so they still point at the same nodes
    ''' after the array shifts down. For example, fixed indices 2, 5 and 7 with 5 deleted leave 2
    ''' and 6; indices into the other array are untouched.
    ''' </summary>
    Public Sub Perimeter3D_CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER As Perimeter3D)
        Dim i As Integer
        If PER.PTS IsNot Nothing Then
            ' An empty point list has nothing to remove or renumber.
            If PER.PTS.Count = 0 Then Exit Sub
            'search all and extract those whose n1 is NODEDELindx'
            Dim indices As New ArrayList
            ' Matching needs both the same array (IsVAR) and the same index, because the two
            ' arrays number their nodes separately.
            For i = 0 To PER.PTS.Count - 1
                If PER.IsVAR(i) = IsVAR Then

                    If PER.N1(i) = NodeDELindx Then
                        indices.Add(i)
                    End If
                End If
            Next
            ' The indices are sorted and removed from the highest down, so each RemoveAt leaves
            ' the positions still waiting to be removed unchanged.
            If indices.Count > 0 Then
                'sort
                indices.Sort()
                'remove
                For i = indices.Count - 1 To 0 Step -1
                    ' ArrayList stores Object, so each index is converted back to Integer before
                    ' removal.
                    Dim indx As Integer = CInt(indices(i))
                    PER.PTS.RemoveAt(indx)
                Next
            End If

            'check that no node_number is greater'
            If PER.PTS IsNot Nothing Then
                ' After removal the list may be empty, and then the renumbering loop is skipped.
                If PER.PTS.Count <> 0 Then
                    For i = 0 To PER.PTS.Count - 1
                        If PER.IsVAR(i) = IsVAR Then
                            ' Only indices above the deleted one move; lower indices still point
                            ' at the same nodes.
                            If PER.N1(i) > NodeDELindx Then
                                PER.PTS(i).N1 -= 1
                            End If
                        End If

                    Next
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns False for a Nothing or empty perimeter, and True for any point when it has fewer
    ''' than three points. Otherwise it builds a closed polygon of plan points and uses
    ''' PointInPolygon.
    ''' </summary>
    Public Function PointIsWithinPerimeter(ByRef PER As Perimeter3D, ByRef NN() As MOD_NodeClass.NODE, ByRef NV() As Mod_Math.NODE_VAR, ByRef x As Double, ByRef y As Double) As Boolean
        Dim i As Integer
        Dim Ub As Integer
        If PER.PTS Is Nothing Then
            Return False

        Else
            If PER.PTS.Count = 0 Then
                Return False

            Else
                Ub = PER.PTS.Count - 1

                'check if not enough elements'
                If Ub < 2 Then
                    ' One or two points enclose no area, so every point is treated as inside.
                    Return True
                Else
                    'define polygon
                    Dim polygon As New System.Collections.Generic.List(Of MODgraphs.Dpoint)
                    ' Each point's plan coordinates come from NV or NN according to IsVAR, in
                    ' perimeter order.
                    For i = 0 To Ub
                        Dim P As MODgraphs.Dpoint
                        If PER.IsVAR(i) Then
                            P.X = NV(PER.N1(i)).X
                            P.Y = NV(PER.N1(i)).Y
                        Else
                            P.X = NN(PER.N1(i)).X
                            P.Y = NN(PER.N1(i)).Y
                        End If

                        polygon.Add(P)
                    Next
                    'repeat first indx
                    Dim P2 As MODgraphs.Dpoint
                    ' The first point is added again at the end so PointInPolygon gets a closed
                    ' ring.
                    i = 0
                    If PER.IsVAR(i) Then
                        P2.X = NV(PER.N1(i)).X
                        P2.Y = NV(PER.N1(i)).Y
                    Else
                        P2.X = NN(PER.N1(i)).X
                        P2.Y = NN(PER.N1(i)).Y
                    End If
                    polygon.Add(P2)
                    'check'
                    Return PointInPolygon(polygon, x, y)

                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Draws a closed outline through the nodes of L in order. At least two nodes are needed, and L
    ''' must not be Nothing.
    ''' </summary>
    Public Sub DrawClosedNodePathPlan(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef g As Graphics, ByRef xo As Integer, ByRef yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyPEN As Pen)
        'draw connections
        If L.Count > 1 Then
            Dim GRP As New Drawing2D.GraphicsPath
            Dim x1 As Integer
            Dim y1 As Integer
            Dim x2 As Integer
            Dim y2 As Integer
            ' Uses the scales stored in MyG, with Y flipped, like the other routines here.
            x1 = CInt(xo + (L(0).X - MyG.Xmin) * MyG.ScaleX)
            y1 = CInt(yo + (MyG.Ymax - L(0).Y) * MyG.ScaleY)
            For i = 1 To L.Count - 1

                x2 = CInt(xo + (L(i).X - MyG.Xmin) * MyG.ScaleX)
                y2 = CInt(yo + (MyG.Ymax - L(i).Y) * MyG.ScaleY)
                GRP.AddLine(x1, y1, x2, y2)
                x1 = x2
                y1 = y2
            Next
            ' CloseFigure adds the edge from the last node back to the first without another
            ' AddLine.
            GRP.CloseFigure()
            g.DrawPath(MyPEN, GRP)
        End If

    End Sub

#End Region

End Module
