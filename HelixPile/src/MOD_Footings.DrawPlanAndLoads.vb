' Draws a footing in plan view onto a GDI+ Graphics surface for one load case: its outline, a
' small centre marker, piles, springs, name, loads, mesh results, reactions, strips, reinforcement
' and punching lines. Every world point goes through one mapping, screen X = MyXo + (x −
' Xmin)·SCLP and screen Y = MyYo + (Ymax − y)·SCLP, so model Y grows upward while screen Y grows
' downward. DrawPlan is the entry point and calls the area-load, line-load and mesh helpers.
' CreateClosedGraphicsPathFromXYarray is the shared path builder, and the caller disposes the path
' it returns. The footing's active flag for the case decides the fill, the dash style and whether
' piles and loads appear.
Imports System.Drawing.Drawing2D
Imports DeepExLinkCsharp
Imports DeepEx
Imports TriangleDotNet.Geometry
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports OpenTK.Graphics
Imports System.Drawing.Drawing2D.GraphicsPath

Partial Module MOD_Footings


    Partial Public Class Footing


        ''' <summary>
        ''' Layers are painted in a fixed order, so later ones sit on top: outline fill, marker,
        ''' piles, springs, name, loads, mesh, reactions, strips, rebars, punching lines. The font,
        ''' path, pen and brush created here are disposed at the end.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef MyI As ProjectInformation, OptDrawMesh As Boolean, ByRef MySlabFEMresults As Integer, ByRef DS As DesignSection, ByRef LAT_RES As Integer, OptShowStrips As Boolean, OptShowBotReinf As Boolean, OptShowTopReinf As Boolean, ByRef MyStripResultVisible As Integer, OptShowReinfNames As Boolean, Optional OptShowLoadReactions As Boolean = False)
            Dim i As Integer
            ' MyN is clamped to the last index of IsActive, so a case number past the end reuses
            ' the last flag. Note that P uses this clamped i, while the load-group totals below
            ' index with MyN directly.
            i = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
            Dim X1() As Double
            Dim Y1() As Double
            Dim XP() As Integer
            Dim YP() As Integer
            Dim k As Integer
            Dim brush As New Drawing.SolidBrush(Fcolor)
            Dim dPen As New Pen(Color.Black)
            Dim alfa As Double
            ' Divisor for the centre marker, which is drawn at one tenth of the footing's Bx by By
            ' size.
            Dim myfootW As Double = 10

            ' Inactive footings get a grey dashed outline and, further down, no fill, no piles and
            ' no loads.
            If Me.IsActive(i) = False Then
                dPen.Color = Color.Gray
                dPen.DashStyle = Drawing2D.DashStyle.Dash
            End If

            ' GeneratePathPTS fills X1 and Y1 with the outline vertices in world coordinates.
            GeneratePathPTS(X1, Y1, True, False)

            Dim MyPath As New GraphicsPath

            ReDim XP(X1.GetUpperBound(0))
            ReDim YP(X1.GetUpperBound(0))

            ' Worked example of the mapping: with Xmin 0, Ymax 10, SCLP 20, MyXo 50 and MyYo 30,
            ' the point (2, 3) lands at pixel (90, 170).
            k = 0
            XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP

            ' Each pass adds the edge from the previous vertex to this one. The closing edge is
            ' added after the loop, so n vertices give n edges.
            For k = 1 To XP.GetUpperBound(0)
                XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
                YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP
                MyPath.AddLine(XP(k - 1), YP(k - 1), XP(k), YP(k))
            Next k

            k = XP.GetUpperBound(0)
            XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP
            ' Closing edge from the last vertex back to the first, which makes the path a closed
            ' polygon for FillPath.
            MyPath.AddLine(XP(k), YP(k), XP(0), YP(0))

            If IsActive(i) = True Then g.FillPath(brush, MyPath)
            g.DrawPath(dPen, MyPath)

            ' The arrays and the path are reused for the centre marker. Reset clears the outline
            ' figures, which have already been drawn.
            ReDim X1(3)
            ReDim Y1(3)
            ReDim YP(3)
            ReDim XP(3)
            MyPath.Reset()

            ' Marker half-sizes are Bx/20 and By/20. For Bx 3 and By 2 about (0, 0), the corners
            ' are (0.15, −0.1), (−0.15, −0.1), (−0.15, 0.1) and (0.15, 0.1), traced around the
            ' rectangle.
            X1(0) = x + Bx / (2 * myfootW)
            X1(1) = x - Bx / (2 * myfootW)
            X1(2) = X1(1)
            X1(3) = X1(0)

            Y1(0) = y - By / (2 * myfootW)
            Y1(1) = Y1(0)
            Y1(2) = y + By / (2 * myfootW)
            Y1(3) = Y1(2)

            ' THETA is in degrees. The marker is turned about the footing centre (x, y) so that it
            ' follows the rotated outline.
            If Me.THETA <> 0 Then
                alfa = Me.THETA * Math.PI / 180
                Rotate_CoordinatesMult(X1, Y1, Me.x, Me.y, alfa)
            End If

            k = 0
            XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP
            For k = 1 To 3
                XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
                YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP
                MyPath.AddLine(XP(k - 1), YP(k - 1), XP(k), YP(k))
            Next k
            k = 3
            XP(k) = MyXo + (X1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - Y1(k)) * SCLP
            MyPath.AddLine(XP(k), YP(k), XP(0), YP(0))
            g.DrawPath(dPen, MyPath)


            ' Piles are drawn only for active footings, and each one gets the footing rotation so
            ' its position follows THETA.
            If Me.Piles.Count > 0 And Me.IsActive(i) = True Then
                For k = 0 To Me.Piles.Count - 1


                    Me.Piles(k).Draw(g, MyG, i, MyXo, MyYo, MyI, Me.THETA)
                Next
            End If

            ' Restraining springs are drawn whatever the active flag.
            For k = 0 To Me.RestrainSlabSprings.Count - 1
                Me.RestrainSlabSprings(k).Draw(g, MyG, i, MyXo, MyYo, MyI, Me.THETA)
            Next


            brush.Color = Color.Red
            Dim Fnt As New Font("Verdana", 10)
            Dim Xtxt, Ytxt As Integer
            Dim xs4 As Integer
            Dim s As String
            Dim sSize As SizeF
            ' The name is centred horizontally on the footing centre and placed 25 pixels above
            ' it.
            If ShowName = True Then
                Xtxt = MyXo + (x - MyG.Xmin) * SCLP
                Ytxt = MyYo + (MyG.Ymax - y) * SCLP - 25
                If Me.IsActive(i) = False Then brush.Color = Color.Gray
                s = Me.Name
                sSize = g.MeasureString(s, Fnt)
                xs4 = sSize.Width / 2
                ' The width is measured before an empty name becomes a single space, so an empty
                ' name is centred with zero width.
                If s = "" Then s = " "
                g.DrawString(s, Fnt, brush, Xtxt - xs4, Ytxt)
            End If

            Dim MyLoad As MOD_LoadGroup.LoadGroup
            If ShowLoads = True And Me.IsActive(i) = True Then
                ' LoadingMode 0 shows a single concentrated value P(i), centred on a point 5
                ' pixels right of and 15 pixels below the footing centre. Any other mode draws X
                ' and Y leaders for each load group.
                If LoadingMode = 0 Then


                    Xtxt = MyXo + (x - MyG.Xmin) * SCLP + 5

                    Ytxt = MyYo + (MyG.Ymax - y) * SCLP + 15
                    If Me.IsActive(i) = False Then brush.Color = Color.Gray

                    s = "P= " & Math.Round(Me.P(i), 2) & " " & MyI.UnitF
                    sSize = g.MeasureString(s, Fnt)
                    xs4 = sSize.Width / 2
                    g.DrawString(s, Fnt, brush, Xtxt - xs4, Ytxt)

                Else
                    For Each MyLoad In Me.MyLoads
                        Dim P1 As New Node3D
                        ' Each load group is drawn at its own plan position rather than at the
                        ' footing centre.
                        P1 = GetLoadGroupPlanCoordianate(MyLoad)
                        Xtxt = MyXo + (P1.x - MyG.Xmin) * SCLP
                        Ytxt = MyYo + (MyG.Ymax - P1.y) * SCLP

                        Dim TOTQ, ANGLE As Double

                        ' The larger magnitude of the X max and min totals for case MyN is shown.
                        ' The leader angle is 0 when the max wins and π when the min wins; for max
                        ' 4 and min −6 the label reads 6 at angle π. On a tie, a negative min
                        ' gives π.
                        If MyLoad.TotalLoadXmax IsNot Nothing Then
                            If Math.Abs(MyLoad.TotalLoadXmax(MyN)) > Math.Abs(MyLoad.TotalLoadXmin(MyN)) Then
                                TOTQ = Math.Abs(MyLoad.TotalLoadXmax(MyN))
                                ANGLE = 0
                            ElseIf Math.Abs(MyLoad.TotalLoadXmax(MyN)) < Math.Abs(MyLoad.TotalLoadXmin(MyN)) Then
                                TOTQ = Math.Abs(MyLoad.TotalLoadXmin(MyN))
                                ANGLE = Math.PI
                            Else
                                TOTQ = Math.Abs(MyLoad.TotalLoadXmax(MyN))
                                If MyLoad.TotalLoadXmin(MyN) < 0 Then ANGLE = Math.PI Else ANGLE = 0
                            End If
                            ' The leader is 25 pixels long from the load point, and a zero total
                            ' draws nothing. The value is rounded to the project's RoundF digits
                            ' and suffixed with the force unit.
                            If TOTQ <> 0 Then DrawLeaderFrom(g, Xtxt, Ytxt, 25, ANGLE, 5, 0, Math.Round(TOTQ, Project3D.GeneralInfo.RoundF) & GeneralInfo().UnitF, Pens.Red, MyFontMedium, 0)
                        End If
                        ' Same choice along Y, with angle π/2 for the max and 3π/2 for the min.
                        ' For example, max −2 and min 5 give a label of 5 at 3π/2.
                        If MyLoad.TotalLoadYmax IsNot Nothing Then
                            If Math.Abs(MyLoad.TotalLoadYmax(MyN)) > Math.Abs(MyLoad.TotalLoadYmin(MyN)) Then
                                TOTQ = Math.Abs(MyLoad.TotalLoadYmax(MyN))
                                ANGLE = Math.PI / 2
                            ElseIf Math.Abs(MyLoad.TotalLoadYmax(MyN)) < Math.Abs(MyLoad.TotalLoadYmin(MyN)) Then
                                TOTQ = Math.Abs(MyLoad.TotalLoadYmin(MyN))
                                ANGLE = 3 * Math.PI / 2
                            Else
                                TOTQ = Math.Abs(MyLoad.TotalLoadYmax(MyN))
                                If MyLoad.TotalLoadYmin(MyN) < 0 Then ANGLE = 3 * Math.PI / 2 Else ANGLE = Math.PI / 2
                            End If
                            If TOTQ <> 0 Then DrawLeaderFrom(g, Xtxt, Ytxt, 25, ANGLE, 5, 0, Math.Round(TOTQ, Project3D.GeneralInfo.RoundF) & GeneralInfo().UnitF, Pens.Red, MyFontMedium, 0)
                        End If
                    Next
                End If
                ' Area and line loads are drawn in both loading modes, but only when loads are
                ' shown and the footing is active.
                DrawAreaLoads(g, Color.OrangeRed, MyN, MyG, MyXo, MyYo, SCLP)
                DrawLinearLoads(g, Color.DarkGreen, MyN, MyG, MyXo, MyYo, SCLP)

            End If


            ' Mesh results need a calculated section. A Plane model goes to DrawMeshPY, and any
            ' other model type goes to DrawMeshFEM.
            If OptDrawMesh Or MySlabFEMresults > 0 Then
                If DS.IsCalculated = True Then
                    If DS.ModelType = MOD_Analysis.SectionModelTypeEnum.Plane Then
                        DrawMeshPY(g, Fcolor, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, DS, MySlabFEMresults)
                    Else
                        DrawMeshFEM(g, Fcolor, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, DS, MySlabFEMresults)
                    End If


                End If


            End If

            ' Reactions appear whenever the section is calculated, whatever ShowLoads says.
            ' ReturnPlanReactScale supplies their scale for case MyN.
            If DS.IsCalculated = True Then
                Dim MySCLRF As Double

                MySCLRF = ReturnPlanReactScale(MyN)

                Dim ReactPen As New Pen(Brushes.Black, 2)

                DrawAllPlanReactions(g, MyN, MyG, MyXo, MyYo, LAT_RES, ReactPen, MySCLRF, MyI, DrawHelicalPileResults.ShowLocalReactions)
                ReactPen.Dispose()
            End If

            ' Strip results are drawn only over the basic strips, and only when a result type
            ' above zero is selected.
            If OptShowStrips Then
                DrawSlabStipsBasic(g, MyG, MyXo, MyYo)
                If MyStripResultVisible > 0 Then DrawSlabStripResults(MyN, MyStripResultVisible, g, MyG, MyXo, MyYo, DS)
            End If
            If OptShowBotReinf = True Then
                DrawBotRebars3D(g, MyG, MyXo, MyYo, Color.DarkGreen)
                ' Bottom bar names follow the footing's ShowReinforcementNames property, while top
                ' bar names follow the OptShowReinfNames argument.
                If Me.ShowReinforcementNames = True Then DrawBotRebars3Dname(g, MyG, MyXo, MyYo, Brushes.DarkGreen)
            End If
            If OptShowTopReinf = True Then
                DrawTopRebars3D(g, MyG, MyXo, MyYo, Color.Black)
                If OptShowReinfNames = True Then
                    DrawTopRebars3Dname(g, MyG, MyXo, MyYo, Brushes.Black)
                End If
            End If
            ' Punching lines are controlled by shared Footing flags, so the setting applies to
            ' every footing alike.
            If Footing.ShowPunchingChecks = True Then DrawPunchingShearLines(g, MyG, MyXo, MyYo, Drawing.Color.Red, MyN, Footing.ShowPunchingChecksTensionOnly)

            ' The reaction pen was already disposed after use; these four objects are the
            ' remaining ones created above.
            Fnt.Dispose()
            MyPath.Dispose()
            dPen.Dispose()
            brush.Dispose()

        End Sub

        ''' <summary>
        ''' Maps parallel x1/y1 world arrays to whole-pixel screen points with the plan mapping and
        ''' joins them into one closed polygon. y1 must have at least as many entries as x1. A
        ''' single point gives only a zero-length closing edge. The caller owns the returned path
        ''' and must dispose it.
        ''' </summary>
        Public Shared Function CreateClosedGraphicsPathFromXYarray(ByRef x1() As Double, ByRef y1() As Double, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double) As GraphicsPath
            Dim GP As New GraphicsPath
            Dim k As Integer
            Dim XP() As Integer
            Dim YP() As Integer
            ReDim XP(x1.GetUpperBound(0))
            ReDim YP(x1.GetUpperBound(0))


            k = 0
            XP(k) = MyXo + (x1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - y1(k)) * SCLP
            For k = 1 To XP.GetUpperBound(0)
                XP(k) = MyXo + (x1(k) - MyG.Xmin) * SCLP
                YP(k) = MyYo + (MyG.Ymax - y1(k)) * SCLP
                GP.AddLine(XP(k - 1), YP(k - 1), XP(k), YP(k))
            Next k
            k = XP.GetUpperBound(0)
            XP(k) = MyXo + (x1(k) - MyG.Xmin) * SCLP
            YP(k) = MyYo + (MyG.Ymax - y1(k)) * SCLP
            GP.AddLine(XP(k), YP(k), XP(0), YP(0))
            Return GP
        End Function
        ''' <summary>
        ''' Draws each area load of this footing in OrangeRed through DrawAreaLoadFooting. Inactive
        ''' loads are skipped there, not here.
        ''' </summary>
        Public Sub DrawAreaLoads(ByRef g As Drawing.Graphics, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double)
            For Each Lr As MOD_AreaLoad.AreaLoad In Me.MyAreaLoads
                DrawAreaLoadFooting(g, Lr, Color.OrangeRed, MyN, MyG, MyXo, MyYo, SCLP)
            Next

        End Sub
        ''' <summary>
        ''' Fills the load's perimeter with a 50 percent hatch over transparent so the footing stays
        ''' visible beneath, outlines it in red and writes the pressure q for case MyN with the
        ''' stress unit. An exception ends only this load's drawing, so DrawAreaLoads still draws
        ''' the other loads.
        ''' </summary>
        Public Sub DrawAreaLoadFooting(ByRef g As Drawing.Graphics, ByRef L As MOD_AreaLoad.AreaLoad, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double)
            Try

                If L.IsActive(MyN) = False Then Exit Sub

                Dim x1() As Double
                Dim y1() As Double

                ' The perimeter points are computed relative to this footing, which is passed in.
                L.GetPerimeterPTS(x1, y1, Me)

                Dim MyPath As GraphicsPath = CreateClosedGraphicsPathFromXYarray(x1, y1, MyG, MyXo, MyYo, SCLP)

                Dim hatchB As New HatchBrush(HatchStyle.Percent50, Fcolor, Color.Transparent)

                g.FillPath(hatchB, MyPath)
                g.DrawPath(Pens.Red, MyPath)
                hatchB.Dispose()
                ' The path is disposed before the label is placed, because the label uses the
                ' world arrays rather than the path.
                MyPath.Dispose()

                ' The label anchor is the plain average of the vertices, not the area centroid.
                ' For the square (0,0), (2,0), (2,2), (0,2) it is (1, 1), and the text's top-left
                ' corner sits there.
                Dim Cx As Double = Array_FindAverage(x1)
                Dim Cy As Double = Array_FindAverage(y1)
                Dim s As String = L.q(MyN) & GeneralInfo.UnitS

                Dim p As New PointF
                p.X = MyXo + (Cx - MyG.Xmin) * SCLP
                p.Y = MyYo + (MyG.Ymax - Cy) * SCLP

                g.DrawString(s, MyFontMedium, Brushes.Red, p)

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws each linear load of this footing through DrawLinearLoadFooting in the given
        ''' colour.
        ''' </summary>
        Public Sub DrawLinearLoads(ByRef g As Drawing.Graphics, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double)
            For Each Lr As MOD_LineLoading.LinearLoad In Me.MyLinearLoads
                DrawLinearLoadFooting(g, Lr, Fcolor, MyN, MyG, MyXo, MyYo, SCLP)
            Next
        End Sub
        ''' <summary>
        ''' Draws a linear load as a 2-pixel line in Fcolor and labels its first two points with the
        ''' intensity q1 for case MyN, in force per length. Fewer than two points raise an index
        ''' error that is caught, which ends only this load.
        ''' </summary>
        Public Sub DrawLinearLoadFooting(ByRef g As Drawing.Graphics, ByRef L As MOD_LineLoading.LinearLoad, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double)
            Try

                If L.IsActive(MyN) = False Then Exit Sub

                Dim x1() As Double
                Dim y1() As Double

                L.GetLinePTS(x1, y1, Me)
                Dim MyPen As New Pen(Fcolor, 2)
                ' For a two-point line, the closed path's closing edge runs back along the same
                ' segment, so the result looks like one line.
                Dim MyPath As GraphicsPath = CreateClosedGraphicsPathFromXYarray(x1, y1, MyG, MyXo, MyYo, SCLP)

                g.DrawPath(MyPen, MyPath)

                ' Both end labels show the same q1 value, with the text's top-left corner at each
                ' end point.
                For i As Integer = 0 To 1
                    Dim s As String = L.q1(MyN) & GeneralInfo.UnitF & "/" & GeneralInfo.UnitL

                    Dim p As New PointF
                    p.X = MyXo + (x1(i) - MyG.Xmin) * SCLP
                    p.Y = MyYo + (MyG.Ymax - y1(i)) * SCLP

                    g.DrawString(s, MyFontMedium, Brushes.Red, p)
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Fills x1 and y1 with the four corners of the full Bx by By rectangle centred on (x, y),
        ''' in the same order as the marker in DrawPlan, then turns them by THETA degrees about the
        ''' centre. For Bx 3 and By 2 at (0, 0) with THETA 0, the corners are (1.5, −1), (−1.5, −1),
        ''' (−1.5, 1) and (1.5, 1).
        ''' </summary>
        Public Sub GenerateCoordinatePath(ByRef x1() As Double, ByRef y1() As Double)
            ReDim x1(3)
            ReDim y1(3)
            Dim alfa As Double

            x1(0) = x + Bx / 2
            x1(1) = x - Bx / 2
            x1(2) = x1(1)
            x1(3) = x1(0)

            y1(0) = y - By / 2
            y1(1) = y1(0)
            y1(2) = y + By / 2
            y1(3) = y1(2)

            If Me.THETA <> 0 Then
                alfa = Me.THETA * Math.PI / 180
                Rotate_CoordinatesMult(x1, y1, Me.x, Me.y, alfa)
            End If
        End Sub
        ''' <summary>
        ''' Paints the cap mesh results for case MyN by colouring every slab quad for the chosen
        ''' quantity, adding optional original and deformed mesh overlays, then drawing a colour
        ''' legend. Nothing is drawn when CapMeshResults is Nothing.
        ''' </summary>
        Public Sub DrawMesh(ByRef g As Drawing.Graphics, ByRef Fcolor As Drawing.Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef MyI As ProjectInformation, ByRef MySlabFEMResults As Integer)

            If Me.CapMeshResults IsNot Nothing Then

                Dim i As Integer
                i = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                Dim brush As New Drawing.SolidBrush(Fcolor)
                Dim dPen As New Pen(Color.Black)
                Dim ShowScale As Boolean = False
                Dim MyMin, MyMax As Double
                Dim MySTR As String

                ' Each case passes the quantity's global min and max to every quad, so all quads
                ' share one colour scale. Values 1 to 8 select Dx, Dy, Dz, qx, qy, mxx, myy and
                ' Rec, and any other value plots nothing.
                If IsNothing((Me.CapMeshResults(MyN))) = False Then
                    For K = 0 To Me.CapMeshResults(MyN).SlabQuads.Count - 1
                        Select Case MySlabFEMResults
                            Case 1
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotDx(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).Dxmin, Me.CapMeshResults(MyN).Dxmax)
                                MyMax = Me.CapMeshResults(MyN).Dxmax
                                MyMin = Me.CapMeshResults(MyN).Dxmin
                                MySTR = "Dx" & " (" & MyI.UnitD & ")"
                            Case 2
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotDy(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).Dymin, Me.CapMeshResults(MyN).Dymax)
                                MyMax = Me.CapMeshResults(MyN).Dymax
                                MyMin = Me.CapMeshResults(MyN).Dymin
                                MySTR = "Dy" & " (" & MyI.UnitD & ")"
                            Case 3
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotDz(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).Dzmin, Me.CapMeshResults(MyN).Dzmax)
                                MyMax = Me.CapMeshResults(MyN).Dzmax
                                MyMin = Me.CapMeshResults(MyN).Dzmin
                                MySTR = "Dz" & " (" & MyI.UnitD & ")"
                                ' Only the Dz result turns on the legend's ShowScale flag.
                                ShowScale = True
                            Case 4
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotQ1(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).q1min, Me.CapMeshResults(MyN).q1max)
                                MyMax = Me.CapMeshResults(MyN).q1max
                                MyMin = Me.CapMeshResults(MyN).q1min
                                MySTR = "qx" & " (" & MyI.UnitF & " / " & MyI.UnitL & ")"
                            Case 5
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotQ2(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).q2min, Me.CapMeshResults(MyN).q2max)
                                MyMax = Me.CapMeshResults(MyN).q2max
                                MyMin = Me.CapMeshResults(MyN).q2min
                                MySTR = "qy" & " (" & MyI.UnitF & " / " & MyI.UnitL & ")"
                            Case 6
                                Me.CapMeshResults(MyN).SlabQuads(K).Plotm11(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).m11min, Me.CapMeshResults(MyN).m11max)
                                MyMax = Me.CapMeshResults(MyN).m11max
                                MyMin = Me.CapMeshResults(MyN).m11min
                                MySTR = "mxx" & " (" & MyI.UnitM & " / " & MyI.UnitL & ")"
                            Case 7
                                Me.CapMeshResults(MyN).SlabQuads(K).Plotm22(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).m22min, Me.CapMeshResults(MyN).m22max)
                                MyMax = Me.CapMeshResults(MyN).m22max
                                MyMin = Me.CapMeshResults(MyN).m22min
                                MySTR = "myy" & " (" & MyI.UnitM & " / " & MyI.UnitL & ")"
                            Case 8
                                Me.CapMeshResults(MyN).SlabQuads(K).PlotRec(MyXo, MyYo, MyG, SCLP, g, Me.CapMeshResults(MyN).Recmin, Me.CapMeshResults(MyN).Recmax)
                                MyMax = Me.CapMeshResults(MyN).Recmax
                                ' Case 8 sets no legend title, so MySTR stays Nothing.
                                MyMin = Me.CapMeshResults(MyN).Recmin

                        End Select
                    Next

                    ' The original mesh outline is drawn over the coloured quads when the shared
                    ' ShowOriginalMesh flag is set.
                    If DrawHelicalPileResults.ShowOriginalMesh = True Then
                        For K = 0 To Me.CapMeshResults(MyN).SlabQuads.Count - 1
                            Me.CapMeshResults(MyN).SlabQuads(K).PlotOriginal(MyXo, MyYo, MyG, SCLP, g)
                        Next
                    End If

                    If SlabDeformedMeshIsVisible Then
                        ' The deformed mesh scale is 1 over the largest in-plane displacement
                        ' magnitude, found from the smaller of Dxmin and Dymin and the larger of
                        ' Dxmax and Dymax. For example, Dxmin −0.002, Dymin −0.004, Dxmax 0.001
                        ' and Dymax 0.003 give 1/0.004 = 250.
                        Dim mysclf As Double = 1 / Math.Max(Math.Abs(Math.Min(CapMeshResults(MyN).Dxmin, CapMeshResults(MyN).Dymin)), Math.Max(CapMeshResults(MyN).Dxmax, CapMeshResults(MyN).Dymax))
                        For K = 0 To Me.CapMeshResults(MyN).SlabQuads.Count - 1
                            Me.CapMeshResults(MyN).SlabQuads(K).PlotDeformedMesh(MyXo, MyYo, MyG, SCLP, g, mysclf)
                        Next
                    End If

                End If
                ' The legend sits at a fixed (100, 100) pixel position, not tied to the footing.
                ' It is drawn whenever a result type is chosen, so with no results for case MyN
                ' its range stays at zero.
                Dim xsc As Integer = 100
                Dim YSC As Integer = 100
                If MySlabFEMResults > 0 Then
                    DrawShadeMeasur(g, xsc, YSC, 15, 130, MyMin, MyMax, 10, MySTR, 8, 255, 0, 0, 0, 0, 255, 2, ShowScale)
                End If

            End If


        End Sub

    End Class

End Module
