' Draws a footing's analysis results and loads onto a Graphics surface. DrawMeshPY and DrawMeshFEM
' plot a slab result field, either from this footing's own slab results or from the design
' section's FE model, and then call DrawShadeMeasur for a colour legend. DrawFullAreaLoads finds
' the span ends at the section's mid-height and passes each span to DrawFullAreaLoadSide, which
' draws the pressure arrows. The plan-view reaction methods and the scale helpers share the
' stress-point index MyN, and the slab-strip methods draw strip outlines in plan coordinates.
Partial Module MOD_Footings
    Partial Class Footing
        Public Sub DrawMeshPY(ByRef g As Graphics, ByRef Fcolor As Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MySlabFEMResults As Integer)
            Dim j As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))
            Dim myBrush As New SolidBrush(Fcolor)
            Dim MyPen As New Pen(Color.Black)
            Dim Max, Min As Double
            Dim myTitle As String
            Dim MyScaleDeformedmesh As Double = 0
            Dim MaxD As Double = 0
            Dim MyScale As Double = 0
            ' MaxD takes the largest absolute displacement extreme over the three axes, so the
            ' deformed-mesh scale 2 / MaxD is the same in every direction; for example, MaxD =
            ' 0.01 gives MyScale = 200.
            MaxD = Math.Max(MaxD, Math.Max(Math.Abs(ShellCoords(MyN).Dxmin), Math.Abs(ShellCoords(MyN).Dxmax)))
            MaxD = Math.Max(MaxD, Math.Max(Math.Abs(ShellCoords(MyN).Dymin), Math.Abs(ShellCoords(MyN).Dymax)))
            MaxD = Math.Max(MaxD, Math.Max(Math.Abs(ShellCoords(MyN).Dzmin), Math.Abs(ShellCoords(MyN).Dzmax)))
            ' A zero MaxD, meaning no displacement, passes a zero scale to PlotDeformedMesh, which
            ' avoids a division by zero.
            If MaxD = 0 Then MyScale = 0 Else MyScale = 2 / (MaxD)

            ' MySlabFEMResults chooses the field: 1 to 3 are displacements, 4 and 5 are shears, 6
            ' and 7 are moments and 8 is reactions. Zero turns off both the contour and the
            ' legend.
            If MySlabFEMResults > 0 Then
                SlabResults(MyN).Plot(MyXo, MyYo, MyG, SCLP, g, MySlabFEMResults, ShellCoords(MyN))
            End If

            If DrawHelicalPileResults.ShowOriginalMesh = True Then
                SlabResults(MyN).PlotOriginal(MyXo, MyYo, MyG, SCLP, g)
            End If

            If SlabDeformedMeshIsVisible = True Then
                SlabResults(MyN).PlotDeformedMesh(MyXo, MyYo, MyG, SCLP, g, MyScale)
            End If

            Dim L, H As Integer
            L = 100
            H = 100
            Dim optPlan As Boolean = False

            ' Min and Max feed the legend range, and the title carries the unit strings of the
            ' project information passed in.
            Select Case MySlabFEMResults
                Case 1
                    Max = ShellCoords(MyN).Dxmax
                    Min = ShellCoords(MyN).Dxmin
                    myTitle = "Dx (" & MyI.UnitD & ")"

                Case 2
                    Max = ShellCoords(MyN).Dymax
                    Min = ShellCoords(MyN).Dymin
                    myTitle = "Dy (" & MyI.UnitD & ")"

                Case 3
                    Max = ShellCoords(MyN).Dzmax
                    Min = ShellCoords(MyN).Dzmin
                    myTitle = "Dz (" & MyI.UnitD & ")"

                Case 4
                    Max = ShellCoords(MyN).q1max
                    Min = ShellCoords(MyN).q1min
                    myTitle = "qx (" & MyI.UnitF & " / " & MyI.UnitL & ")"

                Case 5
                    Max = ShellCoords(MyN).q2max
                    Min = ShellCoords(MyN).q2min
                    myTitle = "qy (" & MyI.UnitF & " / " & MyI.UnitL & ")"

                Case 6
                    Max = ShellCoords(MyN).m11max
                    Min = ShellCoords(MyN).m11min
                    myTitle = "mxx (" & MyI.UnitM & " / " & MyI.UnitL & ")"

                Case 7
                    Max = ShellCoords(MyN).m22max
                    Min = ShellCoords(MyN).m22min
                    myTitle = "myy (" & MyI.UnitM & " / " & MyI.UnitL & ")"

                Case 8
                    'Reactions are not saved on this level hence the min and max are
                    'retrieved from the finite element slabs
                    Min = SlabResults(MyN).shellToSpringConnections(0).ReactionMin(2)
                    Max = SlabResults(MyN).shellToSpringConnections(0).ReactionMax(2)
                    myTitle = "Reaction (" & MyI.UnitFy & ")"

            End Select
            ' The legend is drawn at fixed pixel position (100, 100), 15 wide and 130 high, with
            ' 10 bands and labels rounded to 2 decimals.
            If MySlabFEMResults > 0 Then DrawShadeMeasur(g, L, H, 15, 130, Min, Max, 10, myTitle, 8.0!, 255, 0, 0, 0, 0, 255, 2, optPlan)
        End Sub
        ''' <summary>
        ''' Does the same job as DrawMeshPY, but reads the slab and the result extremes from the
        ''' first foundation of DS.systematicFEMmodel. The deformed-mesh scale comes from that
        ''' model's getScale instead of being derived here.
        ''' </summary>
        Public Sub DrawMeshFEM(ByRef g As Graphics, ByRef Fcolor As Color, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLP As Double, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MySlabFEMResults As Integer)
            Dim j As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))
            Dim myBrush As New SolidBrush(Fcolor)
            Dim MyPen As New Pen(Color.Black)
            Dim Max, Min As Double
            Dim myTitle As String
            Dim MyScaleDeformedmesh As Double = DS.systematicFEMmodel.getScale()

            If MySlabFEMResults > 0 Then
                DS.systematicFEMmodel.foundations(0).slab.Plot(MyXo, MyYo, MyG, SCLP, g, MySlabFEMResults, DS.systematicFEMmodel.ShellResultsCoordinator)
            End If

            If DrawHelicalPileResults.ShowOriginalMesh = True Then
                DS.systematicFEMmodel.foundations(0).slab.PlotOriginal(MyXo, MyYo, MyG, SCLP, g)
            End If

            If SlabDeformedMeshIsVisible = True Then
                DS.systematicFEMmodel.foundations(0).slab.PlotDeformedMesh(MyXo, MyYo, MyG, SCLP, g, MyScaleDeformedmesh)
            End If

            Dim L, H As Integer
            L = 100
            H = 100
            Dim optPlan As Boolean = False

            Select Case MySlabFEMResults
                Case 1
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.Dxmax
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.Dxmin
                    myTitle = "Dx (" & MyI.UnitD & ")"

                Case 2
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.Dymax
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.Dymin
                    myTitle = "Dy (" & MyI.UnitD & ")"

                Case 3
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.Dzmax
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.Dzmin
                    myTitle = "Dz (" & MyI.UnitD & ")"

                Case 4
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.q1max
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.q1min
                    myTitle = "qx (" & MyI.UnitF & " / " & MyI.UnitL & ")"

                Case 5
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.q2max
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.q2min
                    myTitle = "qy (" & MyI.UnitF & " / " & MyI.UnitL & ")"

                Case 6
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.m11max
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.m11min
                    myTitle = "mxx (" & MyI.UnitM & " / " & MyI.UnitL & ")"

                Case 7
                    Max = DS.systematicFEMmodel.ShellResultsCoordinator.m22max
                    Min = DS.systematicFEMmodel.ShellResultsCoordinator.m22min
                    myTitle = "myy (" & MyI.UnitM & " / " & MyI.UnitL & ")"

                ' In this path the reaction legend always spans -1 to 1, whatever the reaction
                ' values are.
                Case 8
                    Max = 1
                    Min = -1
                    myTitle = "Reaction (" & MyI.UnitFy & ")"


            End Select
            If MySlabFEMResults > 0 Then DrawShadeMeasur(g, L, H, 15, 130, Min, Max, 10, myTitle, 8.0!, 255, 0, 0, 0, 0, 255, 2, optPlan)
        End Sub


        ''' <summary>
        ''' Draws a vertical colour legend of nINT stacked bands starting at (MyX, MyY). Values go
        ''' from VAL1 at the first band to VAL2 at the bottom edge, and the labels sit to the right
        ''' of the bands. Any exception ends the drawing silently, so a partly drawn legend can
        ''' result.
        ''' </summary>
        Public Sub DrawShadeMeasur(ByRef g As Graphics, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyW As Integer, ByRef MyH As Integer, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef nINT As Integer, ByRef myTitle As String, ByRef Fsize As Single, ByRef R1 As Integer, ByRef R2 As Integer, ByRef G1 As Integer, ByRef G2 As Integer, ByRef B1 As Integer, ByRef B2 As Integer, ByVal rounding As Integer, ByRef Reverse As Boolean)
            Dim myPen As New Pen(Color.Black)
            Dim myBrush As New SolidBrush(Color.Red)
            Dim myFont As New Font("Arial", Fsize)
            Dim TxtBrush As New SolidBrush(Color.Black)
            Dim I As Integer
            Dim txt As String
            'a measure like this consists of two rectangles followed by a text and a by a measureing rectangle
            'VAL1: the bottom parameter value
            'VAL2: the up parameter value
            Dim DeltaVal As Double = (VAL2 - VAL1) / nINT
            Dim DeltaR, DeltaG, DeltaB As Double
            Dim RR As Integer
            Dim GG As Integer
            Dim BB As Integer
            myBrush.Color = Color.FromArgb(R1, G1, B1)
            Dim cntr As Integer
            Dim x As Integer
            Dim W As Integer
            Dim txtX As Integer
            Dim MyY2 As Integer
            Dim dY As Integer
            Dim kode As Integer
            Try
                I = nINT
                x = MyX
                W = MyW
                txtX = x + MyW + 5
                DeltaR = (R2 - R1) / I
                DeltaG = (G2 - G1) / I
                DeltaB = (B2 - B1) / I
                ' dY is integer division rounded back to an Integer, so the bands can total
                ' slightly more or less than MyH; 130 / 10 gives exactly 13.
                dY = MyH / I
                kode = 1

                ' kode sets how often a label is drawn. For tight bands it becomes 2 only when 15
                ' / dY is at least 1.5, i.e. dY is 10 or less. With dY = 13, Math.Min(2, 1.15)
                ' rounds to 1, so every band still gets a label.
                If dY < 15 Then kode = Math.Min(2, 15 / dY)
                ' Starting cntr at kode - 1 makes the very first band labelled.
                cntr = kode - 1
                For j = 0 To I - 1

                    RR = R1 + DeltaR * j
                    GG = G1 + DeltaG * j
                    BB = B1 + DeltaB * j
                    ' The colour comes from getColor with a position that falls from 1 at the
                    ' first band to 0 at the last. Reverse flips the colour order, and the RGB
                    ' interpolation above does not affect the brush.
                    myBrush.Color = getColor(1 - j / (I - 1), 0, 1, Not Reverse)

                    MyY2 = MyY + dY * j
                    g.FillRectangle(myBrush, x, MyY2, W, dY)
                    g.DrawRectangle(myPen, x, MyY2, W, dY)

                    ' Band j is labelled with VAL1 + j * DeltaVal at its top edge; for example,
                    ' VAL1 = -5, VAL2 = 5 and nINT = 10 gives -5, -4, ... 4.
                    txt = CStr(Math.Round((VAL1 + j * DeltaVal), rounding))

                    cntr += 1
                    If cntr = kode Then
                        g.DrawString(txt, myFont, TxtBrush, txtX, MyY2 - 5)
                        g.DrawLine(myPen, x + W, MyY2, x + W + 5, MyY2)
                        cntr = 0
                    End If
                Next

                ' The final value, VAL2, goes at the bottom edge of the legend, because the loop
                ' only labels band tops.
                txt = CStr(Math.Round(VAL2, rounding))
                g.DrawString(txt, myFont, TxtBrush, txtX, MyY + MyH - 5)
                g.DrawString(myTitle, myFont, TxtBrush, MyX - 5, MyY - 20)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Draws the full-area pressures on the section view along each span of the footing that is
        ''' cut at mid-height ym. Factored mode sums the full-area loads into one arrow set.
        ''' Otherwise every load in MyAreaLoads is drawn separately, on top of the others.
        ''' </summary>
        Public Sub DrawFullAreaLoads(ByRef g As Graphics, ByRef MyN As Integer, ByRef Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByVal OptShowFactored As Boolean, ByRef y1Max As Double, ByRef y1Min As Double)
            If MyAreaLoads.Count = 0 Then Exit Sub
            Dim MyXintersects = New List(Of Double)
            Dim ym = 0.5 * (y1Max + y1Min)
            ' The returned x values are read in pairs, and each pair bounds one span drawn at ym.
            MyXintersects = ReturnListOfIntersectsAtY(ym)
            Dim q = 0.0#
            Dim alambda, zw As Double
            Dim aUcode As New General_SoilCode
            Reset_SoilCode(aUcode)
            ' Fills aUcode with the design section's temporary code for this load case, which
            ' ReturnDesignPressure uses to evaluate each load.
            DS.Return_TempUserCode(MyN, DS.Return_UserCodeIndex, aUcode)
            If MyXintersects.Count = 0 Then Exit Sub
            If OptShowFactored = True Then
                For Each myLoad In MyAreaLoads
                    If myLoad.IsFullAreaLoad Then
                        q += myLoad.ReturnDesignPressure(MyN, aUcode, 1)
                    End If
                Next
                If q = 0 Then Exit Sub
                ' The scale makes the summed arrow 1.5 * T * ScaleY pixels long, whatever q is.
                ' For example, with T = 0.5 and ScaleY = 100, the arrow is 75 pixels long.
                alambda = 1.5 * T * MyG.ScaleY / Math.Abs(q)

                ' Intersections are taken in pairs as the start and end of each span crossed at
                ' ym; an unpaired last entry is skipped.
                For I = 0 To MyXintersects.Count - 2 Step 2
                    zw = z + T
                    ' Positive pressure is drawn on the top face z + T, and negative pressure on
                    ' the bottom face z.
                    If q < 0 Then zw = z
                    DrawFullAreaLoadSide(g, q, Xo, Yo, MyG, DS.ProjectInfo, alambda, ShowTransparentB, TranLevel, MyFont, Color.Red, MyXintersects(I), MyXintersects(I + 1), zw, True)
                Next
            Else
                ' Because aUcode is reset again here, the per-load pressures in this branch use
                ' the reset code, not the one loaded from DS.
                Reset_SoilCode(aUcode)
                For Each myLoad In MyAreaLoads
                    q = myLoad.ReturnDesignPressure(MyN, aUcode, 1)
                    ' When q is zero, alambda keeps the value from the previous load.
                    If q <> 0 Then alambda = 1.5 * T * MyG.ScaleY / Math.Abs(q)
                    For I = 0 To MyXintersects.Count - 2 Step 2
                        zw = z + T
                        If q < 0 Then zw = z
                        DrawFullAreaLoadSide(g, q, Xo, Yo, MyG, DS.ProjectInfo, alambda, ShowTransparentB, TranLevel, MyFont, Color.Red, MyXintersects(I), MyXintersects(I + 1), zw, True)
                    Next
                Next

            End If

        End Sub
        ''' <summary>
        ''' Draws one uniform load from x1 to x2 at height z1. It puts a labelled arrow at each end,
        ''' joins the arrow tails and the bases into a block, and adds unlabelled arrows in between.
        ''' Inactive loads use a thin dashed grey pen, and transparency applies TranLevel as the
        ''' alpha value.
        ''' </summary>
        Public Sub DrawFullAreaLoadSide(ByRef g As Graphics, ByRef q As Double, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, SCLLoad As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, MyC As Color, ByRef x1 As Double, ByRef x2 As Double, ByRef z1 As Double, ByRef IsActiveB As Boolean)
            Dim i, j As Integer
            Dim x2NEW As Integer, y2NEW As Integer
            Dim x1NEW, z1NEW As Integer
            Dim MyScaleload As Double = SCLLoad
            Dim ArrowHeight = 8
            Dim myPen As New Pen(Color.DimGray)
            Dim mybrush As New SolidBrush(MyC)
            Dim scl1 = MyG.ScaleX
            Dim scl2 = MyG.ScaleY
            Dim dirI, dirj As Integer
            Dim xmin, ymin As Double
            ' ReverseX and ReverseY measure screen offsets from the opposite limit in the negative
            ' direction, so every world-to-pixel mapping below follows the axis orientation.
            If MyG.ReverseX = False Then
                dirI = 1
                xmin = MyG.Xmin
            Else
                dirI = -1
                xmin = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                dirj = 1
                ymin = MyG.Ymin
            Else
                dirj = -1
                ymin = MyG.Ymax
            End If
            myPen.Width = 1
            Dim xoNEW As Integer
            xoNEW = Xo + ((x1 - xmin) * dirI * scl1)
            Dim yoNEW As Integer
            yoNEW = Yo + ((z1 - ymin) * dirj * scl2)
            myPen.Color = MyC
            If IsActiveB = False Then
                myPen.Color = Color.DimGray
                mybrush.Color = Color.DimGray
            End If
            If ShowTransparentB = True Then
                myPen.Color = Color.FromArgb(TranLevel, CInt(myPen.Color.R), CInt(myPen.Color.G), CInt(myPen.Color.B))
                mybrush.Color = Color.FromArgb(TranLevel, CInt(mybrush.Color.R), CInt(mybrush.Color.G), CInt(mybrush.Color.B))
            End If
            ' Each end node carries the same force (0, q), so the angle and magnitude are
            ' identical at both ends.
            Dim fx, fy, a, P1, P2 As Double 'load fy and fx, a Is the angle of the load with the x axes. P is the length of the load,x1 and x2 are coordinates of where the load hits the center
            Dim Nox(1), Noy(1), NOfx(1), NOfy(1) As Double
            Nox(0) = x1
            Noy(0) = z1
            NOfx(0) = 0
            NOfy(0) = q
            Nox(1) = x2
            Noy(1) = z1
            NOfx(1) = 0
            NOfy(1) = q

            Dim X1bNew, Y1bNew As Integer
            Dim X2bNew, Y2bNew As Integer
            X1bNew = Xo + ((Nox(0) - xmin) * dirI * scl1)
            Y1bNew = Yo + ((Noy(0) - ymin) * dirj * scl2)
            X2bNew = X1bNew
            Y2bNew = Y1bNew
            If IsActiveB = True Then
                myPen.Color = MyC
                myPen.Width = 2
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Else
                myPen.Color = Color.DimGray
                myPen.Width = 1
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
            If ShowTransparentB = True Then myPen.Color = Color.FromArgb(TranLevel, CInt(myPen.Color.R), CInt(myPen.Color.G), CInt(myPen.Color.B))
            For j = 0 To 1
                x2NEW = Xo + ((Nox(j) - xmin) * dirI * scl1)
                y2NEW = Yo + ((Noy(j) - ymin) * dirj * scl2)
                ' The arrow tail is offset by q * scale against the screen y direction, so
                ' positive q places the tail above the face.
                x1NEW = x2NEW - NOfx(j) * MyScaleload
                z1NEW = y2NEW - NOfy(j) * MyScaleload
                a = Math.Atan(NOfx(j) / NOfy(j))
                P1 = Math.Round((NOfx(j) ^ 2 + NOfy(j) ^ 2) ^ 0.5, 3)
                ' Atan(0 / q) is 0 for either sign of q, so a negative q is turned to pi to flip
                ' the arrow.
                If a = 0 And NOfy(j) < 0 Then a = Math.PI

                DrawLeader(g, x2NEW, y2NEW, P1 * MyScaleload, Math.PI / 2 - a, ArrowHeight, 0, CStr(P1), myPen, MyFont)
                ' On the first pass both lines have their start and end at node 0. On the second
                ' pass they join tail 0 to tail 1 and base 0 to base 1, which closes the load
                ' block.
                g.DrawLine(myPen, x1NEW, z1NEW, X1bNew, Y1bNew)
                g.DrawLine(myPen, x2NEW, y2NEW, X2bNew, Y2bNew)

                X1bNew = x1NEW
                Y1bNew = z1NEW

                X2bNew = x2NEW
                Y2bNew = y2NEW
            Next
            ' The condition holds for the arrays built above, so the intermediate arrows are drawn
            ' for every uniform load.
            If NOfx(0) = 0 And NOfx(1) = 0 And Noy(0) = Noy(1) And NOfy(0) = NOfy(1) Then
                j = 0
                xoNEW = Xo + ((Nox(j) - xmin) * dirI * scl1)
                z1NEW = Yo + ((Noy(j) - ymin) * dirj * scl2)
                a = Math.Atan(NOfx(j) / NOfy(j))
                If a = 0 And NOfy(j) < 0 Then a = Math.PI

                x2NEW = Xo + ((Nox(1) - xmin) * dirI * scl1)
                y2NEW = z1NEW
                P1 = Math.Round((NOfx(j) ^ 2 + NOfy(j) ^ 2) ^ 0.5, 3)

                ' Intermediate arrows go every 50 pixels, leaving 50 pixels clear at each end. A
                ' span of 200 pixels gets arrows at +50, +100 and +150. If x2 maps left of x1,
                ' none are drawn.
                For i = xoNEW + 50 To x2NEW - 50 Step 50
                    DrawLeader(g, i, y2NEW, P1 * MyScaleload, Math.PI / 2 - a, ArrowHeight, 0, "", myPen, MyFont)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Draws the plan reactions for stress point MyN: the pile results through
        ''' DrawShearsOnPlan, then the restraint-spring reactions at each spring's centre.
        ''' </summary>
        Public Sub DrawAllPlanReactions(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef LAT_RES As Integer, ByRef MyPEN As Pen, ByRef SCLLOAD As Double, ByRef MyI As ProjectInformation, ByVal OptShowLocalReactions As Boolean)
            For Each aPile In Piles
                DrawHelicalPileResults.DrawShearsOnPlan(g, MyN, aPile.MyPile.MyRes.StressPoints(MyN), MyG, Xo, Yo, aPile, LAT_RES, MyPEN, SCLLOAD, MyI, OptShowLocalReactions)
            Next
            For Each aRestrainSlabSpring In RestrainSlabSprings
                DrawHelicalPileResults.DrawSpringReactionsOnPlan(g, MyN, aRestrainSlabSpring.xc, aRestrainSlabSpring.yc, aRestrainSlabSpring.Rx(MyN), aRestrainSlabSpring.Ry(MyN), aRestrainSlabSpring.Rz(MyN), MyG, Xo, Yo, LAT_RES, MyPEN, SCLLOAD, MyI)

            Next
        End Sub

        ''' <summary>
        ''' Returns a plan arrow scale that draws the largest reaction 50 units long. A pile
        ''' contributes its bottom shear magnitude plus a quarter of the vertical part of its axial
        ''' force. For example, VBOT_XX = 3, VBOT_YY = 4, Paxial = 40 and angle 0 give 5 + 10 = 15,
        ''' so the scale is 50 / 15 ≈ 3.33. If nothing is loaded, the scale is 10.
        ''' </summary>
        Public Function ReturnPlanReactScale(ByRef MyN As Integer) As Double
            Dim MyMaxV As Double
            For Each aPile In Piles
                MyMaxV = Math.Max(MyMaxV, Math.Sqrt(aPile.MyPile.MyRes.StressPoints(MyN).PYpileRES(0).VBOT_XX ^ 2 + aPile.MyPile.MyRes.StressPoints(MyN).PYpileRES(0).VBOT_YY ^ 2) + 0.25 * Math.Abs(Math.Cos(RAD(aPile.MyPile.MyPile.Angle)) * aPile.MyPile.MyRes.StressPoints(MyN).PYpileRES(0).Paxial))
            Next
            For Each aRestrainSlabSpring In RestrainSlabSprings
                MyMaxV = Math.Max(MyMaxV, Math.Sqrt(aRestrainSlabSpring.Rx(MyN) ^ 2 + aRestrainSlabSpring.Ry(MyN) ^ 2))
            Next
            If MyMaxV > 0 Then
                Return 50 / MyMaxV
            Else
                Return 10
            End If

        End Function
        ''' <summary>
        ''' Returns the same pile measure, maximised over all active footings in L, as a raw value
        ''' rather than a scale; it is 0 when none is found. Restraint springs are not included.
        ''' </summary>
        Public Shared Function ReturnPlanReactScaleGetVmax(ByRef MyN As Integer, ByRef L As List(Of Footing)) As Double
            Dim MyMaxV As Double
            For Each aFoot In L
                ' MyN is clamped to each footing's IsActive range. A request for index 7 on a
                ' footing whose bound is 3 reads index 3, for both the active flag and the stress
                ' point.
                Dim nj As Integer = Math.Min(MyN, aFoot.IsActive.GetUpperBound(0))
                If aFoot.IsActive(nj) = True Then
                    Try
                        For Each aPile In aFoot.Piles
                            MyMaxV = Math.Max(MyMaxV, Math.Sqrt(aPile.MyPile.MyRes.StressPoints(nj).PYpileRES(0).VBOT_XX ^ 2 + aPile.MyPile.MyRes.StressPoints(nj).PYpileRES(0).VBOT_YY ^ 2) + 0.25 * Math.Abs(Math.Cos(RAD(aPile.MyPile.MyPile.Angle)) * aPile.MyPile.MyRes.StressPoints(nj).PYpileRES(0).Paxial))
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Next
            Return MyMaxV
        End Function
        Public Sub DrawSlabStipsBasic(ByRef g As Graphics, ByRef MyG As GraphSetting, Xo As Integer, ByRef Yo As Integer)
            For Each aSlabstrip In SlabStrips
                DrawSlabStrip(aSlabstrip, g, MyG, Xo, Yo, Pens.Red)
            Next
        End Sub
        ''' <summary>
        ''' Builds the strip as a rectangle in local coordinates: its length is the plan distance
        ''' from N1 to N2 and its width is o.Width. It is rotated to the N1 to N2 direction and
        ''' moved to their midpoint. For example, N1 (0,0), N2 (4,0) and width 1 give corners at x
        ''' ±2, y ±0.5, shifted to x from 0 to 4.
        ''' </summary>
        Public Sub DrawSlabStrip(ByRef o As SlabStrip, ByRef g As Graphics, ByRef MyG As GraphSetting, Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen)
            Dim Length As Double = Node_DistancePlan(o.N1global, o.N2global)
            Dim node_xC(3) As Double
            Dim node_yC(3) As Double

            node_xC(0) = -Length / 2
            node_xC(1) = node_xC(0)
            node_xC(2) = Length / 2
            node_xC(3) = node_xC(2)

            node_yC(0) = -o.Width / 2
            node_yC(1) = o.Width / 2
            node_yC(2) = node_yC(1)
            node_yC(3) = node_yC(0)

            Dim angle As Double
            angle = FindAnglefromX(o.N1global, o.N2global)

            If node_xC Is Nothing = False Then
                Dim MyBrush As SolidBrush
                If angle <> 0 Then
                    Rotate_CoordinatesMult(node_xC, node_yC, 0, 0, angle)
                End If
                Dim CenterX, CenterY As Double
                CenterX = 0.5 * (o.N1global.X + o.N2global.X)
                CenterY = 0.5 * (o.N1global.Y + o.N2global.Y)
                Move_Coordinates(node_xC, node_yC, CenterX, CenterY)

                ' An alpha of 25 keeps the fill faint, so the mesh and results under the strip
                ' stay visible.
                MyBrush = New SolidBrush(Color.FromArgb(25, Color.Orange))

                DrawFillPath(g, node_xC, node_yC, MyG, Xo, Yo, MyBrush, MyPen)

                Dim x1, y1, x2, y2 As Integer
                x1 = Xo + ((o.N1global.X - MyG.Xmin) * MyG.ScaleX)
                ' The screen y is measured down from Ymax, which puts plan y upward on screen, and
                ' the dashed centre line then joins the two strip nodes.
                y1 = Yo + ((MyG.Ymax - o.N1global.Y) * MyG.ScaleY)
                x2 = Xo + ((o.N2global.X - MyG.Xmin) * MyG.ScaleX)
                y2 = Yo + ((MyG.Ymax - o.N2global.Y) * MyG.ScaleY)

                Dim MyRef = New Pen(MyPen.Color, 2)
                MyRef.DashStyle = Drawing2D.DashStyle.Dash
                g.DrawLine(MyRef, x1, y1, x2, y2)
            End If

        End Sub
    End Class
End Module
