' Draws the plan view of a deep-excavation project: the terrain surface, the cost for the current
' stage, basement walls, support elements (tiebacks, piles and struts), soil zones, perimeter
' lines and pile or footing reactions. Most routines map world points to screen pixels the same
' way: x = Xo + (X - Xmin) * ScaleX and y = Yo + (Ymax - Y) * ScaleY, so world Y, which grows
' upward, becomes screen Y, which grows downward. Routines that depend on the stage take a stage
' index MyN and use it to pick activity, fill and color. Several routines replace a detection
' GraphicsPath stored on the drawn object, disposing the old one first, so the stored shape
' follows the latest draw.
Imports System.Numerics
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.MOD_DrawHelicalPileResults

Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw
        ''' <summary>
        ''' Draws nothing when the shared SurfaceContourView setting is 0. Otherwise it draws the
        ''' project's initial surface with the project's topo view options.
        ''' </summary>
        Public Shared Sub DrawElevationDTM(ByRef g As Drawing.Graphics,
                                      ByRef MyG As MODgraphs.GraphSetting,
                                      ByRef MyXo As Integer,
                                      ByRef MyYo As Integer,
                                      ByRef P3 As Project3D_Deep)
            If Project3D_Deep.SurfaceContourView = 0 Then Return
            DrawElevationDTMBase(g, MyG, MyXo, MyYo, P3.InitialSurface, P3.TopoViewOptions)
        End Sub

        ''' <summary>
        ''' Draws the triangles of DTM one by one through SoilStatPlanMap.DrawTriangle. The gradient
        ''' runs from translucent dark green at MinEL to translucent yellow at MaxEL (both alpha
        ''' 100), in steps of DV. Vertex labels are drawn last, so they sit on top of the triangles.
        ''' </summary>
        Public Shared Sub DrawElevationDTMBase(ByRef g As Drawing.Graphics,
                                      ByRef MyG As MODgraphs.GraphSetting,
                                      ByRef MyXo As Integer,
                                      ByRef MyYo As Integer,
                                      ByRef DTM As ValriLix.Dtm.sDtmLite,
                                      ByRef TVIEW As TopoSurfaceShadeOptions)
            ' A missing surface draws nothing, and no error is raised.
            If DTM Is Nothing Then Return

            Dim COLR As New ColorGradient
            With COLR
                .MinColor = Drawing.Color.FromArgb(100, 0, 100, 0)
                .MaxColor = Drawing.Color.FromArgb(100, 255, 255, 0)
                .ContourColor = Drawing.Color.Gray
                .PerimeterColor = Drawing.Color.Brown
                .ValueStep = TVIEW.DV
                .MinValue = TVIEW.MinEL
                .MaxValue = TVIEW.MaxEL
            End With

            Dim SHOWvertexListGraduated As Boolean = False
            Dim SHOWcontourLists As Boolean = False
            ' View mode 1 shows contours only, 2 shows graduated vertex shading only, and 3 shows
            ' both. Any other value, including 0 when this method is called directly, leaves both
            ' off, so only the triangulation flag has an effect.
            Select Case Project3D_Deep.SurfaceContourView
                Case 1 : SHOWcontourLists = True
                Case 2 : SHOWvertexListGraduated = True
                Case 3 : SHOWvertexListGraduated = True : SHOWcontourLists = True
            End Select

            Dim ShowPoints As Boolean = Project3D_Deep.SurfaceViewPoints
            For i As Integer = 0 To DTM.triangleList.Count - 1
                SoilStatPlanMap.DrawTriangle(g, MyG, DTM, i, COLR, Project3D_Deep.ShowTriangulationDTM, SHOWvertexListGraduated, SHOWcontourLists, MyXo, MyYo)
            Next i

            Dim xp As Double = MyXo + 50
            Dim yp As Double = MyYo + 50
            If ShowPoints Then
                ' Vertex labels also need a zoom above 2 pixels per world unit. At ScaleX = 1.5
                ' they are skipped even with SurfaceViewPoints on.
                If MyG.ScaleX > 2 Then SoilStatPlanMap.DrawPointList(g, ModMain.MyFontMedium, MyXo, MyYo, MyG, "", DTM.vertexList)
            End If

        End Sub

        ''' <summary>
        ''' draw current stage cost
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="MyN"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <param name="MyG"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawTotalCost3D(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)

            ' Returns without drawing when no stage costs have been computed.
            If MOD_COST3D.Cost3D.MyCost Is Nothing Then Return
            ' Clamps the requested stage to the last computed cost entry. For example, MyN = 7
            ' with entries 0..4 shows stage 4. A negative MyN, or an empty array with upper bound
            ' -1, gives MyK < 0 and returns.
            Dim MyK As Integer = Math.Min(MyN, MOD_COST3D.Cost3D.MyCost.GetUpperBound(0))
            If MyK < 0 Then Return

            Dim C As MOD_COST.StageCost = MOD_COST3D.Cost3D.MyCost(MyK)
            ' The currency label comes from the first DEEP_COST entry, so at least one entry must
            ' exist.
            Dim TT As String = "Cost@Stage: " & Math.Round(C.C_Total, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbCrLf

            ' The total is split into lines only when the tunnel cost is positive. The SOE line is
            ' the total minus tunnels, e.g. 1000 total and 250 tunnels gives SOE 750.
            If C.CostTunnels > 0.0 Then
                TT += "SOE    : " & Math.Round(C.C_Total - C.CostTunnels, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbCrLf
                TT += "Tunnels: " & Math.Round(C.CostTunnels, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbCrLf
            End If

            ' Xt is the horizontal pixel center of the plot area. With Xo = 20, ScaleX = 2 and an
            ' X range of 0..100, Xt = 20 + 2 * 100 / 2 = 120.
            Dim Xt As Single = Xo + MyG.ScaleX * (MyG.Xmax - MyG.Xmin) / 2.0

            ' A nearly opaque light-gray brush (alpha 235) is passed as the text background, which
            ' keeps the cost readable over the drawing. The brush is disposed right after use.
            Dim B As New SolidBrush(Color.FromArgb(235, Color.LightGray))
            MODgraphs.DrawCenterTextAt(g, TT, ModMain.MyFontLarge, Drawing.Brushes.Black, Xt, Yo, B)
            B.Dispose()

        End Sub


        ''' <summary>
        ''' Draws each wall in L, in list order, through DrawBasementWallPlan using the same stage
        ''' and mapping.
        ''' </summary>
        Public Shared Sub DrawBasementWallsPlan(ByRef L As List(Of BasementWall),
                                                        ByRef g As Drawing.Graphics,
                                                        ByRef MyN As Integer,
                                                        ByRef MyG As MODgraphs.GraphSetting,
                                                        ByRef xo As Integer,
                                                        ByRef yo As Integer,
                                                        ByVal OptLookLimits As Boolean)
            If OptLookLimits Then
                For Each bw As BasementWall In L
                    DrawBasementWallPlan(bw, g, MyN, MyG, xo, yo)
                Next
            Else
                For Each bw As BasementWall In L
                    DrawBasementWallPlan(bw, g, MyN, MyG, xo, yo)
                Next
            End If
        End Sub


        Public Shared Sub DrawBasementWallPlan(ByRef b As BasementWall,
                                               ByRef g As Drawing.Graphics,
                                               ByRef MyN As Integer,
                                               ByRef MyG As MODgraphs.GraphSetting,
                                               ByRef xo As Integer,
                                               ByRef yo As Integer)
            ' A wall needs at least two points to form a path. With zero or one point nothing is
            ' drawn and the detection path is left unchanged.
            If b.PT.Count <= 1 Then Return
            Dim GP As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim CNT As Integer = b.PT.Count - 1
            ' PP holds integer Points, so each mapped coordinate is rounded to a whole pixel when
            ' it is assigned.
            Dim PP(0 To CNT) As Point
            For i As Integer = 0 To CNT
                PP(i).X = xo + (b.PT(i).X - MyG.Xmin) * MyG.ScaleX
                ' Y is flipped against Ymax. With Ymax = 50, Y = 40, ScaleY = 3 and yo = 10, the
                ' screen y is 10 + 10 * 3 = 40.
                PP(i).Y = yo + (MyG.Ymax - b.PT(i).Y) * MyG.ScaleY
            Next i

            GP.AddLines(PP)
            ' Closing the figure joins the last point back to the first, so the wall outline is
            ' drawn and filled as a polygon.
            GP.CloseAllFigures()

            ' The previous detection path is disposed before it is replaced. The new path receives
            ' the outline through AddPath, so disposing GP below leaves it intact.
            If b.MyDetect.GRP IsNot Nothing Then b.MyDetect.GRP.Dispose()
            b.MyDetect.GRP = New Drawing2D.GraphicsPath
            b.MyDetect.GRP.AddPath(GP, True)

            Dim P As New Pen(Drawing.Brushes.DarkGray)
            P.DashStyle = Drawing2D.DashStyle.Dash
            ' The wall is filled only when it is active at stage MyN. The dashed gray outline is
            ' drawn in every case.
            If b.IsActive(MyN) Then g.FillPath(Drawing.Brushes.DarkSlateGray, GP)
            g.DrawPath(P, GP)
            P.Dispose()
            GP.Dispose()

        End Sub

        ''' <summary>
        ''' Draws simple legend for bar limits
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="MyC"></param>
        ''' <param name="MyH"></param>
        ''' <param name="xo"></param>
        ''' <param name="yo"></param>
        ''' <param name="MyWidth"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawBarLimitLegend(ByRef g As Drawing.Graphics, ByRef MyC As List(Of Color), ByRef MyH As List(Of Integer), ByRef xo As Integer, ByRef yo As Integer, ByRef MyWidth As Integer, ByRef TitleString As String, ByRef Describe As List(Of String), ByRef describeStart As String)

            ' Bands start 15 pixels below yo, which leaves room for the title drawn at yo at the
            ' end. The optional describeStart label is placed 5 pixels above the top edge of the
            ' first band.
            Dim y1 As Integer = yo + 15
            Dim y2 As Integer
            If describeStart <> "" Then
                g.DrawString(describeStart, ModMain.MyFontMedium, Drawing.Brushes.Black, xo + MyWidth + 7, y1 - 5)
            End If

            ' MyC, MyH and Describe are read by the same index, so MyH and Describe need at least
            ' as many entries as MyC. Each band is MyH(i) pixels tall, and its label and tick sit
            ' on its lower edge. With yo = 0 and heights 10 and 20, the bands span 15-25 and
            ' 25-45, labeled at 25 and 45.
            For i As Integer = 0 To MyC.Count - 1 Step 1
                y2 = y1 + MyH(i)
                Dim B As New SolidBrush(MyC(i))
                g.FillRectangle(B, xo, y1, MyWidth, MyH(i))
                B.Dispose()
                g.DrawRectangle(Drawing.Pens.Black, xo, y1, MyWidth, MyH(i))

                g.DrawLine(Drawing.Pens.Black, xo + MyWidth, y2, xo + MyWidth + 5, y2)
                g.DrawString(Describe(i), ModMain.MyFontMedium, Drawing.Brushes.Black, xo + MyWidth + 7, y2 - 5)
                y1 = y2
            Next i

            g.DrawString(TitleString, ModMain.MyFontMedium, Drawing.Brushes.Black, xo, yo)

        End Sub

        ''' <summary>
        ''' draw supportElemet
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="MyN"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <param name="MyG"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawSupportElementGroups(ByRef g As Drawing.Graphics, ByRef P As Project3D_Deep, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyDrawResults() As Boolean, Optional ViewItems As List(Of Integer) = Nothing)

            'draw all group
            If ViewItems Is Nothing Then
                ' Without ViewItems, only groups that pass IsWithinViewLimits for the current
                ' graph limits are drawn.
                For Each grp As SupportElementGroup In P.SupportElementGroups
                    If grp.IsWithinViewLimits(MyG) Then
                        DrawSupportElementGroup(g, grp, P, MyN, MyG, Xo, Yo, MyDrawResults)
                    End If
                Next
            Else
                For Each idx As Integer In ViewItems
                    ' With ViewItems, each listed index is drawn with no view-limit check. An
                    ' index outside SupportElementGroups throws, and a repeated index draws the
                    ' group again.
                    DrawSupportElementGroup(g, P.SupportElementGroups(idx), P, MyN, MyG, Xo, Yo, MyDrawResults)
                Next idx
            End If

        End Sub

        ''' <summary>
        ''' draw group
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="s"></param>
        ''' <param name="P"></param>
        ''' <param name="MyN"></param>
        ''' <param name="MyG"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <param name="MyDrawResults"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawSupportElementGroup(ByRef g As Drawing.Graphics, ByRef s As SupportElementGroup, ByRef P As Project3D_Deep, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyDrawResults() As Boolean)

            ' Draws each item of the group in order, sending each one to DrawSupportElementPlan
            ' with its type.
            For Each t As SupportElement In s.Items
                DrawSupportElementPlan(g, t, P, MyN, MyG, Xo, Yo, MyDrawResults)
            Next t

        End Sub

        ''' <summary>
        ''' draw single support elemet (Tieback/Strut)
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="s"></param>
        ''' <param name="P"></param>
        ''' <param name="MyN"></param>
        ''' <param name="MyG"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawSupportElementPlan(ByRef g As Drawing.Graphics, ByRef s As SupportElement, ByRef P As Project3D_Deep, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyDrawResults() As Boolean)
            'draw single support element

            Select Case s.Type
                Case Is = Support_TYPE_NEW.TIEBACK_TYPE
                    DrawSupportElementPlanTiebackType(s, g, Xo, Yo, MyG, P.GeneralInfo, MyN, MyDrawResults, P)
                ' A pile draws itself through its own Draw method, at its stored X and Y.
                Case Is = Support_TYPE_NEW.PILE_TYPE
                    With s.MyPile
                        .Draw(g, MyG, MyN, Xo, Yo, P.GeneralInfo, s.MyPile.MyPile.X, s.MyPile.MyPile.Y(), 0)
                    End With
                Case Is = Support_TYPE_NEW.STRUT_TYPE
                    ' A strut takes its beam section from P.Struts, using the element's support
                    ' index. The section is drawn at the element's start point, rotated by
                    ' RotationFromX and scaled by ScaleX * ConvDX.
                    Dim ST As Strut = P.Struts(s.MySupport.Index)
                    Dim ANG1 As Double = s.RotationFromX
                    Dim SCLR As Double = MyG.ScaleX * P.GeneralInfo.ConvDX
                    Dim NOT_ACTIVE As Boolean = False
                    If Not s.IsActive(MyN) Then NOT_ACTIVE = True
                    Dim X1 As Integer = Xo + (s.x1 - MyG.Xmin) * MyG.ScaleX
                    Dim Y1 As Integer = Yo + (MyG.Ymax - s.y1) * MyG.ScaleY
                    Dim GP As Drawing2D.GraphicsPath = s.MyDetect.GRP
                    ' The element's stored detection path is cleared and then handed to
                    ' Draw_SteelBeamSection. GRP must already exist here, or Reset throws.
                    GP.Reset()
                    Draw_SteelBeamSection(ST.BM, ANG1, g, SCLR, X1, Y1, System.Drawing.Color.Crimson, System.Drawing.Color.Empty, False, 0.0, NOT_ACTIVE, System.Drawing.Color.Black, GP)
            End Select

        End Sub


        ''' <summary>
        ''' Unlike the other routines, this one follows ReverseX and ReverseY. When an axis is not
        ''' reversed it maps x = Xo + (X - Xmin) * ScX and y = Yo + (Y - Ymin) * ScY. When an axis
        ''' is reversed it measures from Xmax or Ymax and negates the direction.
        ''' </summary>
        Public Shared Sub DrawSupportElementPlanTiebackType(ByRef o As SupportElement, ByRef g As Drawing.Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, MyI As ProjectInformation, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef P3 As Project3D_Deep)

            Dim i, x1, y1, x2, y2, x3, y3 As Integer
            Dim PEN As Pen = New Pen(Drawing.Color.DimGray)

            Dim ScX As Double = MyG.ScaleX
            Dim ScY As Double = MyG.ScaleY
            Dim iX, iY As Integer
            Dim xMin, yMin As Double
            If Not MyG.ReverseX Then
                iX = 1 : xMin = MyG.Xmin
            Else
                iX = -1 : xMin = MyG.Xmax
            End If

            If Not MyG.ReverseY Then
                iY = 1 : yMin = MyG.Ymin
            Else
                iY = -1 : yMin = MyG.Ymax
            End If


            ' The through-tie branch uses only the first node. The other branch reads NP(0), NP(1)
            ' and NP(2), so it needs at least three nodes.
            Dim NP As List(Of NODE) = o.GetDrawNodesTieback
            Dim MyConn As Integer = o.ConnectionTypeStart
            If MyConn = CONNECTION_TYPE.THROUGH_TIE_OR_STRUT Then
                ' A through connection is kept only when the angle, rounded to 3 decimals, is
                ' exactly 90. An angle of 89.9996 stays a through connection, while 89.99 is drawn
                ' as a rigid joint with lines.
                If Math.Round(o.Angle, 3) <> 90.0 Then MyConn = CONNECTION_TYPE.RIGID_JOINT
            End If

            If MyConn = CONNECTION_TYPE.THROUGH_TIE_OR_STRUT Then
                i = o.MySupport.Index
                ' The square's side is Dfix scaled to pixels, with a minimum of 2. Subtracting D1
                ' / 2 from x1 and y1 centers the square on the first node.
                Dim D1 As Integer = Math.Max(P3.Tiebacks(i).Dfix * ScX * MyI.ConvDX, 2)
                x1 = Xo + (NP(0).X - xMin) * iX * ScX - D1 / 2
                y1 = Yo + (NP(0).Y - yMin) * iY * ScY - D1 / 2
                Dim GP As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
                Dim R1 As Rectangle = New Rectangle
                R1.X = x1 : R1.Y = y1 : R1.Width = D1 : R1.Height = D1
                GP.AddRectangle(R1)
                PEN.Color = o.MySupport.ReturnGEOcolor(MyN, P3.Tiebacks(i), MyDrawResults, P3.Frame3DisCalculated)
                Dim B As Brush = New SolidBrush(PEN.Color)
                g.FillPath(B, GP)
                B.Dispose()
                g.DrawPath(Drawing.Pens.Black, GP)

                ' Creates the detection holder when it is missing. The old path is then disposed
                ' and replaced with a copy of the square, and the copy survives GP.Dispose.
                If o.MySupport.DetectPath Is Nothing Then
                    o.MySupport.DetectPath = New DetectionPath
                End If
                If o.MySupport.DetectPath.GRP IsNot Nothing Then o.MySupport.DetectPath.GRP.Dispose()
                o.MySupport.DetectPath.GRP = New Drawing2D.GraphicsPath
                o.MySupport.DetectPath.GRP.AddPath(GP, True)
                GP.Dispose()

            Else
                ' The lines join node 2 to node 1 (the shaft) and node 2 to node 0 (the strand).
                x1 = Xo + (NP(0).X - xMin) * iX * ScX
                y1 = Yo + (NP(0).Y - yMin) * iY * ScY
                x2 = Xo + (NP(1).X - xMin) * iX * ScX
                y2 = Yo + (NP(1).Y - yMin) * iY * ScY
                x3 = Xo + (NP(2).X - xMin) * iX * ScX
                y3 = Yo + (NP(2).Y - yMin) * iY * ScY

                PEN.DashStyle = Drawing2D.DashStyle.Solid

                'first draw the tieback shaft (base mask)
                PEN.Color = Drawing.Color.Black
                i = o.MySupport.Index
                If MyI.UnitSystem = UNITagnostic.ENGLISH_UNITS Then
                    ' The shaft width scales with Dfix and the zoom, with a 1-pixel minimum. The
                    ' English-unit case divides by 12 instead of using ConvDX.
                    PEN.Width = Math.Max(P3.Tiebacks(i).Dfix * ScX / 12, 1)
                Else
                    PEN.Width = Math.Max(1, P3.Tiebacks(i).Dfix * ScX * MyI.ConvDX)
                End If

                ' The wide black line is drawn first, so the narrower colored line drawn over it
                ' leaves a dark edge.
                g.DrawLine(PEN, x3, y3, x2, y2)


                'draw the strand
                PEN.Color = o.MySupport.ReturnGEOcolor(MyN, P3.Tiebacks(i), MyDrawResults, P3.Frame3DisCalculated)
                ' The colored line is the black width minus 2, but never less than 6. A 10-pixel
                ' shaft gets an 8-pixel color band with 1-pixel black edges, while a 4-pixel shaft
                ' gets a 6-pixel band that covers the black line completely.
                PEN.Width = Math.Max(PEN.Width - 2, 6)
                g.DrawLine(PEN, x3, y3, x2, y2)


                PEN.Width = 2.0
                ' The strand is a 2-pixel line from node 2 to node 0, colored by ReturnSTRcolor
                ' rather than by the shaft color.
                PEN.Color = o.MySupport.ReturnSTRcolor(MyN, P3.Tiebacks(i), MyDrawResults, P3.Frame3DisCalculated)
                g.DrawLine(PEN, x3, y3, x1, y1)

            End If


            Dim Dh As Double = 3
            If MyI.UnitSystem = UNITagnostic.ENGLISH_UNITS Then
                Dh = 10
            End If
            Dim HH As Double = Dh * MyG.ScaleX
            PEN.Dispose()


        End Sub


        Public Shared Sub DrawSoilZones3D(ByRef MyN As Integer, ByRef g As Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef P3 As Project3D_Deep)

            ' Draws each soil zone of the project, in list order.
            For Each Z As SoilZone3D In P3.SoilZones3D
                DrawSoilZone3Dplan(Z, MyN, g, MyG, Xo, Yo, P3)
            Next

        End Sub

        Public Shared Sub DrawSoilZone3Dplan(ByRef o As SoilZone3D, ByRef MyN As Integer, ByRef g As Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef P3 As Project3D_Deep)

            Dim PEN As New Pen(Drawing.Color.LightGray)
            Dim Gp As Drawing2D.GraphicsPath
            ' The zone supplies its own screen path, built from the graph settings, origin and
            ' ScaleX.
            Gp = o.GenerateGraphicsPath(MyG, Xo, Yo, MyG.ScaleX, 0.0)

            Dim dMin As Double
            ' An active zone gets a violet dashed outline. An inactive zone keeps the light-gray
            ' pen with a dash-dot-dot pattern and no fill.
            If o.GetActiveState(MyN) Then
                PEN.Color = Drawing.Color.Violet
                PEN.DashStyle = Drawing2D.DashStyle.Dash
                Dim MyK As Integer = o.GetSoilIndexAtStage(MyN, dMin)
                ' A negative soil index means no soil is assigned at this stage. In that case the
                ' active zone is outlined but not hatched.
                If MyK >= 0 Then
                    ' The hatch is 25 percent in the soil's color over a transparent background,
                    ' so features drawn earlier still show through.
                    Dim B As Drawing.Brush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent25, P3.Soils(MyK).Color, Drawing.Color.Transparent)
                    g.FillPath(B, Gp)
                    B.Dispose()
                End If
            Else
                PEN.DashStyle = Drawing2D.DashStyle.DashDotDot
            End If

            g.DrawPath(PEN, Gp)
            Gp.Dispose()
            PEN.Dispose()

        End Sub

        Public Shared Sub DrawPerimeterLined3Dplan(ByRef p As PerimeterLine3D, ByRef MyPEN As Pen, ByRef MyB As SolidBrush, ByRef g As Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)

            ' At least two points are needed. The PointF array keeps sub-pixel positions, unlike
            ' the integer points used for basement walls.
            If p.PT.Count <= 1 Then Return
            Dim GP As New Drawing2D.GraphicsPath
            Dim PP(0 To p.PT.Count - 1) As PointF
            For i = 0 To p.PT.Count - 1
                PP(i).X = Xo + (p.PT(i).X - MyG.Xmin) * MyG.ScaleX
                PP(i).Y = Yo + (MyG.Ymax - p.PT(i).Y) * MyG.ScaleY
            Next i
            GP.AddLines(PP)
            GP.CloseAllFigures()
            ' The brush and the pen are each optional. Passing Nothing skips the fill or the
            ' outline.
            If MyB IsNot Nothing Then g.FillPath(MyB, GP)
            If MyPEN IsNot Nothing Then g.DrawPath(MyPEN, GP)

        End Sub


        ''' <summary>
        ''' Draws pile reactions
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="P3"></param>
        ''' <param name="MyG"></param>
        ''' <param name="MyXo"></param>
        ''' <param name="MyYo"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawFootingAndSupportElementPileReactions(ByRef g As Drawing.Graphics, ByRef P3 As Project3D_Deep, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef LAT_RES As Integer, ByRef SCLR As Double, ByRef MyN As Integer)

            'pen colors
            Dim PEN As New Pen(Drawing.Brushes.Black, 2)

            For Each F As Footing In P3.Footings
                ' The stage is clamped to the footing's last activity entry. For example, MyN = 9
                ' with entries 0..5 checks entry 5.
                Dim j As Integer = Math.Min(MyN, F.IsActive.GetUpperBound(0))
                If F.IsActive(j) = False Then Continue For
                ' Each active footing draws its own reactions with the shared 2-pixel black pen.
                ' The footing receives MyN itself, not the clamped index.
                F.DrawAllPlanReactions(g, MyN, MyG, MyXo, MyYo, LAT_RES, PEN, SCLR, P3.GeneralInfo, MOD_DrawHelicalPileResults.DrawHelicalPileResults.ShowLocalReactions)

            Next F

            For Each SG As SupportElementGroup In P3.SupportElementGroups
                For Each S As SupportElement In SG.Items
                    ' Only pile-type elements that are active at MyN are drawn.
                    If S.Type <> SupportElement.Support_TYPE_NEW.PILE_TYPE Then Continue For
                    If S.IsActive(MyN) = False Then Continue For
                    ' The stress points are read at index MyN, so the pile's results must include
                    ' an entry for that stage.
                    MOD_DrawHelicalPileResults.DrawHelicalPileResults.DrawShearsOnPlan(g, MyN, S.MyRes.StressPoints(MyN), MyG, MyXo, MyYo, S.MyPile, LAT_RES, PEN, SCLR, P3.GeneralInfo, MOD_DrawHelicalPileResults.DrawHelicalPileResults.ShowLocalReactions)
                Next
            Next
            ' The single pen shared by footings and piles is disposed only after both loops have
            ' finished.
            PEN.Dispose()

        End Sub


    End Class


End Module
