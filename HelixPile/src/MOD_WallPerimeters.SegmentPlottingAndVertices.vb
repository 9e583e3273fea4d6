' Draws a wall segment in plan and derives its geometry. Each end is an index into one of two node
' lists, NN or NV, and IsVar1 and IsVar2 pick the list for each end. Most methods start by
' resolving both ends this way, and NV nodes give their Z from element 0. SetDetectionPath keeps a
' screen-space quadrilateral in MyDetect, which the draw methods rebuild, and DrawPlan_FromItems
' places a plan symbol for each wall item. ResetItemsFromDSwall lays items out evenly along the
' segment, and the item-position methods read placed items back through the segment's Tag, which
' SetTag sets.
Imports MitaRen

Partial Module MOD_WallPerimeters

    Partial Class WallSegment

#Region "Plotting"

        ''' <summary>
        ''' Outlines the segment's detection band as a dark gray dash-dot path. Of the many
        ''' parameters, only the node lists, the wall width, the graph setting and the origin affect
        ''' the result. The band uses the negated wall width as its offset, so it spans one wall
        ''' width beside the line between the nodes.
        ''' </summary>
        Sub DrawPlan_Inactive(ByRef g As System.Drawing.Graphics, ByRef MyW As Wall,
                              ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                              ByRef myG As GraphSetting,
                              ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                              ByRef Xo As Double, ByRef Yo As Double,
                              ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off As Double, ByRef TempUP As Boolean,
                              ByRef OptDrawBlackWhite As Boolean, ByRef OptUseCutter As Boolean,
                              ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath,
                              ByRef P3 As Project3D_Deep)

            'Purpose: draw the detection path of the wall

            Try

                Dim X1 As Double
                Dim Y1 As Double
                If IsVar1() = False Then
                    X1 = NN(N1).X
                    Y1 = NN(N1).Y
                Else
                    X1 = NV(N1).X
                    Y1 = NV(N1).Y
                End If
                Dim X2 As Double
                Dim Y2 As Double
                If IsVar2() = False Then
                    X2 = NN(N2).X
                    Y2 = NN(N2).Y
                Else
                    X2 = NV(N2).X
                    Y2 = NV(N2).Y
                End If

                ' Coincident ends give no direction. The throw lands in the empty Catch below, so
                ' nothing is drawn and MyDetect keeps its previous path.
                If X1 = X2 And Y1 = Y2 Then
                    Throw New Exception
                End If

                Dim MyL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
                Dim MyS As Double = MyW.S

                ' The angle takes the end point first and the start point second, the same order
                ' DrawPlan_FromItems uses; ResetItemsFromDSwall passes start then end.
                Dim ThetaRAD As Double = FindAnglefromX(X2, Y2, X1, Y1)
                Dim ThetaG As Double

                'getting the detection path
                Dim myPen As Pen
                Dim CoffPath As Double = -MyW.W

                ' Xo and Yo are Double here but Integer in SetDetectionPath. They are rounded on
                ' the way in, and because both sides are ByRef the rounded values are copied back
                ' to the caller's variables.
                SetDetectionPath(X1, Y1, X2, Y2, ThetaRAD, CoffPath, myG, Xo, Yo)

                myPen = New Pen(Color.DarkGray)
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
                ' The pen is disposed after use, but the path stays owned by MyDetect until the
                ' next SetDetectionPath call replaces it.
                g.DrawPath(myPen, MyDetect.GRP)
                myPen.Dispose()



            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Builds the detection band at twice C_Off1, then draws each wall item of the segment
        ''' through ProjectPlanDraw.DrawPlan_WallSingle. Each item is placed at its local position
        ''' plus its wall section reference point, mapped to world and then screen coordinates.
        ''' TempUP is ByRef and is overwritten per item, so the caller sees the value left by the
        ''' last item.
        ''' </summary>
        Sub DrawPlan_FromItems(ByRef g As System.Drawing.Graphics, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                         ByRef myG As GraphSetting,
                         ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                         ByRef Xo As Double, ByRef Yo As Double,
                           ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off1 As Double, ByRef TempUP As Boolean,
                           ByRef OptDrawBlackWhite As Boolean, ByRef OptUseCutter As Boolean,
                           ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath,
                           ByRef SegmentIndex As Integer, ByRef P3 As Project3D_Deep)

            'Purpose: draw the detection path of the wall

            Dim colordummy As System.Drawing.Color = System.Drawing.Color.Empty

            Try

                Dim ThetaG As Double
                Dim X1 As Double
                Dim Y1 As Double
                If IsVar1() = False Then
                    X1 = NN(N1).X
                    Y1 = NN(N1).Y
                Else
                    X1 = NV(N1).X
                    Y1 = NV(N1).Y
                End If
                Dim X2 As Double
                Dim Y2 As Double
                If IsVar2() = False Then
                    X2 = NN(N2).X
                    Y2 = NN(N2).Y
                Else
                    X2 = NV(N2).X
                    Y2 = NV(N2).Y
                End If

                If X1 = X2 And Y1 = Y2 Then
                    Throw New Exception
                End If

                Dim MyL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
                Dim ThetaRAD As Double = FindAnglefromX(X2, Y2, X1, Y1)
                ThetaG = ThetaRAD * 180 / Math.PI + 0

                ' Symbols are turned a quarter turn from the computed angle: an angle of 30° draws
                ' items at 120°.
                ThetaG += 90

                'getting the detection path
                Dim myPen As Pen
                ' Unlike DrawPlan_Inactive, this path is only stored in MyDetect, not drawn.
                Dim CoffPath As Double = C_Off1 * 2
                SetDetectionPath(X1, Y1, X2, Y2, ThetaRAD, CoffPath, myG, Xo, Yo)

                Dim MyWallItem As List(Of WallItemDx)
                MyWallItem = GetItemList(P3)
                Dim MyWSdx As WallSegmentDx
                MyWSdx = GetSegmentDx(P3)


                Dim indx As Integer
                For indx = 0 To MyWallItem.Count - 1
                    Dim WalltagX As String = MyWallItem(indx).GetSectionTag
                    Dim RefFromLocalTL As Vertex = MyWallItem(indx).Transform.Position
                    Dim MYRef As Vertex = MyWallItem(indx).GetWallSection.GetReferencePoint
                    Dim MyPtTL As Vertex = RefFromLocalTL.Clone
                    ' The position becomes the item's offset plus its wall section's reference
                    ' point, still in segment-local coordinates.
                    MyPtTL += MYRef

                    Dim WindexFromTag As Integer = MOD_Walls.GetWallSectionIndexByTag(P3.WallSections, WalltagX)
                    ' A negative index from the tag lookup is clamped to 0, so the item is then
                    ' drawn with the first wall section.
                    WindexFromTag = Math.Max(WindexFromTag, 0)
                    Dim myWall As Wall = P3.WallSections(WindexFromTag)
                    Dim MyWIndexType As Integer = myWall.WallType


                    ' Per wall type, sets the orientation flag and moves the anchor. Type 1 shifts
                    ' by the item's full x dimension, type 4 moves to the item's centre, and type
                    ' 5 shifts by half its y dimension. Types 2 and 3 move nothing, and types 3
                    ' and 4 keep whatever TempUP the previous item or the caller left.
                    Select Case MyWIndexType
                        Case 0 'foundation
                            TempUP = True

                        Case 1 'SSL

                            TempUP = MyWallItem(indx).isAlternate
                            Dim F As Double = (myWall.Sheet.b * SCL / SCLP)
                            MyPtTL.x += MyWallItem(indx).Dimension.x


                        Case 2 'UD
                            Dim S = myWall.S / 2

                        Case 3 'PL
                            Dim S = 0 * myWall.S / 2

                        Case 4 'CFA
                            MyPtTL.x += MyWallItem(indx).Dimension.x / 2
                            MyPtTL.y += MyWallItem(indx).Dimension.y / 2


                        Case 5 'TSP
                            TempUP = False
                            MyPtTL.y += MyWallItem(indx).Dimension.y / 2

                    End Select


                    ' Segment-local to world coordinates, using the segment's Dx transform.
                    Dim MyPointTL As Vertex = MyWSdx.TransformLocalCoordsToWorld(MyPtTL)

                    Dim X2D As Integer
                    Dim Y2D As Integer
                    ' World to screen: x counts from Xmin and y is flipped from Ymax. With Xo=10,
                    ' ScaleX=2, Xmin=5 and x=8 the pixel x is 16; with Yo=10, ScaleY=2, Ymax=20
                    ' and y=15 the pixel y is 20. Assigning to Integer rounds.
                    X2D = Xo + myG.ScaleX * (MyPointTL.x - myG.Xmin)
                    Y2D = Yo + myG.ScaleY * (myG.Ymax - MyPointTL.y)

                    If myWall.WallType <> 2 Then

                        ProjectPlanDraw.DrawPlan_WallSingle(g, myWall, ThetaG, X2D, Y2D, TempUP, SCL, SCLP, colordummy,
                                     OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, myG)

                    Else
                        ' For type 2 the flag comes from the template index instead: an index of 0
                        ' or less draws up, and any positive index draws down.
                        If MyWallItem(indx).GetTemplateIndex > 0 Then
                            TempUP = False
                        Else
                            TempUP = True
                        End If


                        ProjectPlanDraw.DrawPlan_WallSingle(g, myWall, ThetaG, X2D, Y2D, TempUP, SCL, SCLP, colordummy,
                                     OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, myG)

                    End If
                Next

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Builds MyDetect.GRP as a closed quadrilateral in screen pixels. Corners a and b are the
        ''' segment ends; c and d are the same ends moved C_OFF world units perpendicular to
        ''' ThetaRAD, by (C_OFF·sin θ, −C_OFF·cos θ) in world terms. With θ = 0 and C_OFF = 2, the
        ''' far edge is 2 units lower in world y, which is 2·ScaleY pixels further down on screen. A
        ''' negative C_OFF puts the band on the other side.
        ''' </summary>
        Sub SetDetectionPath(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef ThetaRAD As Double,
                             ByRef C_OFF As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)

            ' MyDetect is created on first use, so the draw methods also work on a segment that
            ' never had a path.
            If MyDetect Is Nothing Then MyDetect = New DetectionPath(0, 0, 0, 0)


            Dim xa As Integer
            Dim Ya As Integer
            Dim Xb As Integer
            Dim Yb As Integer

            Dim xc As Integer
            Dim Yc As Integer
            Dim Xd As Integer
            Dim Yd As Integer


            xa = Xo + MyG.ScaleX * (X1 - MyG.Xmin)
            Ya = Yo + MyG.ScaleY * (MyG.Ymax - Y1)
            Xb = Xo + MyG.ScaleX * (X2 - MyG.Xmin)
            Yb = Yo + MyG.ScaleY * (MyG.Ymax - Y2)

            ' The plus sign inside the flipped y term subtracts in world y, which keeps the offset
            ' perpendicular after the screen flip.
            xc = Xo + MyG.ScaleX * (X1 + C_OFF * Math.Sin(ThetaRAD) - MyG.Xmin)
            Yc = Yo + MyG.ScaleY * (MyG.Ymax - Y1 + C_OFF * Math.Cos(ThetaRAD))
            Xd = Xo + MyG.ScaleX * (X2 + C_OFF * Math.Sin(ThetaRAD) - MyG.Xmin)
            Yd = Yo + MyG.ScaleY * (MyG.Ymax - Y2 + C_OFF * Math.Cos(ThetaRAD))


            'define GRP
            If MyDetect.GRP IsNot Nothing Then MyDetect.GRP.Dispose()
            ' A fresh path on every call; the old one was disposed just above, since each draw
            ' rebuilds it.
            MyDetect.GRP = New System.Drawing.Drawing2D.GraphicsPath 'polygon coordinates
            ' Edges run a→b→d→c, and CloseFigure adds c→a, so the corners are visited in order and
            ' the outline does not cross itself.
            MyDetect.GRP.AddLine(xa, Ya, Xb, Yb)
            MyDetect.GRP.AddLine(Xb, Yb, Xd, Yd)
            MyDetect.GRP.AddLine(Xd, Yd, xc, Yc)
            MyDetect.GRP.CloseFigure()

        End Sub
#End Region

        ''' <summary>
        ''' A node index only identifies a node together with its list, so both the index and IsVar
        ''' must match. The result is true if either end matches.
        ''' </summary>
        Function IsConnectedToNodeIndex(ByRef Nindex As Integer, ByRef IsVar As Boolean) As Boolean

            Dim OUTPUT As Boolean
            If IsVar1() = IsVar AndAlso N1() = Nindex Then OUTPUT = True
            If IsVar2() = IsVar AndAlso N2() = Nindex Then OUTPUT = True

            Return OUTPUT

        End Function


        ''' <summary>
        ''' Keeps end indices valid after the node at NodeDelIndx1 is removed from the list chosen
        ''' by IsVAR: indices above it drop by one, so deleting 3 turns 5 into 4. An end that points
        ''' at the deleted index itself, or into the other list, is left unchanged.
        ''' </summary>
        Sub ResetNodesForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean)

            If IsVar1() = IsVAR AndAlso N1() > NodeDelIndx1 Then Me.StartPT.N1 -= 1
            If IsVar2() = IsVAR AndAlso N2() > NodeDelIndx1 Then Me.EndPT.N1 -= 1

        End Sub


        ''' <summary>
        ''' Rebuilds Items as evenly spaced wall items along the segment, no further apart than the
        ''' wall's spacing, anchored at the start node and rotated to the segment's angle. Ends that
        ''' coincide in plan leave Items untouched. OptSetLastElement is only read.
        ''' </summary>
        Sub ResetItemsFromDSwall(ByRef MyW As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyI As ProjectInformation, ByVal OptSet1stElement As Boolean, ByRef OptSetLastElement As Boolean, ByRef WallSectionIndex As Integer)

            Dim X1 As Double
            Dim Y1 As Double
            Dim Z1 As Double
            If IsVar1() = False Then
                X1 = NN(N1).X
                Y1 = NN(N1).Y
                Z1 = NN(N1).Z
            Else
                X1 = NV(N1).X
                Y1 = NV(N1).Y
                ' Only element 0 of the variable node's Z is used.
                Z1 = NV(N1).Z(0)
            End If
            Dim X2 As Double
            Dim Y2 As Double
            Dim Z2 As Double
            If IsVar2() = False Then
                X2 = NN(N2).X
                Y2 = NN(N2).Y
                Z2 = NN(N2).Z
            Else
                X2 = NV(N2).X
                Y2 = NV(N2).Y
                Z2 = NV(N2).Z(0)
            End If

            If X1 = X2 And Y1 = Y2 Then
            Else
                Dim MyL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
                Dim MyS As Double = MyW.S
                ' Type 1 walls space items by sheet width times ConvDX instead of S.
                If MyW.WallType = 1 Then MyS = MyW.Sheet.b * MyI.ConvDX

                Dim MyWindex As Integer = MyW.WallType
                ' Assigning the quotient to Integer rounds it to the nearest whole number, with
                ' ties to even, so the count can come out one short. The check below adds one when
                ' the resulting spacing, compared at 3 decimals, exceeds MyS. L=10, S=3: 3.33
                ' rounds to 3, and 10/3 > 3, so the count becomes 4 at 2.5 apart. L=10, S=4: 2.5
                ' rounds to 2, and 5 > 4, so the count becomes 3. When L is under half of S the
                ' count rounds to 0, L/0 is infinity, and the count becomes 1.
                Dim numberOfItem As Integer = MyL / MyS
                If Math.Round(MyL / numberOfItem, 3) > Math.Round(MyS, 3) Then
                    numberOfItem += 1
                    Dim Swspacing As Double = MyL / numberOfItem
                End If


                ' The angle is taken start to end and stored in degrees as the rotation of Items.
                Dim ThetaRAD As Double = FindAnglefromX(X1, Y1, X2, Y2)
                Dim ThetaG = ThetaRAD * (180 / Math.PI)

                Me.Items.Transform.Position.x = X1
                Me.Items.Transform.Position.y = Y1
                Me.Items.Transform.Position.z = Z1

                Me.Items.Transform.Rotation.z = ThetaG


                Dim indexStart As Integer
                Dim indexEND As Integer = numberOfItem
                ' Index 0 is at the start node and index numberOfItem at the end node, and the
                ' flags drop either end item. L=10 with 4 spaces gives x = 0, 2.5, 5, 7.5, 10, or
                ' only 2.5 to 7.5 with both flags False.
                If OptSet1stElement = False Then indexStart = 1
                If OptSetLastElement = False Then indexEND = numberOfItem - 1

                Me.Items.ItemList.Clear()
                Dim i As Integer
                For i = indexStart To indexEND
                    Dim Newitem As New WallItemDx
                    Newitem.Name = Me.Name & "_" & i
                    ' The tag comes from the module-level Project3D, looked up with the
                    ' WallSectionIndex argument.
                    Newitem.SectionTag = Project3D.WallSections(WallSectionIndex).Tag
                    ' x is the distance along the segment in local coordinates; y and z keep the
                    ' new item's defaults.
                    Newitem.Transform.Position.x = i * MyL / numberOfItem
                    Me.Items.ItemList.Add(Newitem)
                Next


            End If

        End Sub

        ''' <summary>
        ''' Returns a new NODE holding the start node's plan position, elevation and tag. When
        ''' UseCustomElevationStart is set, StartElevation replaces the node's Z.
        ''' </summary>
        Function GetStartVertexDX(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As NODE
            Dim OUTPUT As New NODE(False)
            If IsVar1() = False Then
                OUTPUT.X = NN(N1).X
                OUTPUT.Y = NN(N1).Y
                OUTPUT.Z = NN(N1).Z
                OUTPUT.TAG = NN(N1).TAG

            Else
                OUTPUT.X = NV(N1).X
                OUTPUT.Y = NV(N1).Y
                OUTPUT.Z = NV(N1).Z(0)
                OUTPUT.TAG = NV(N1).TAG

            End If

            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = StartElevation

            Return OUTPUT

        End Function
        ''' <summary>
        ''' Same as GetStartVertexDX, but fills a Node3D.
        ''' </summary>
        Function GetStartVertexNode3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Node3D
            Dim OUTPUT As New Node3D
            If IsVar1() = False Then
                OUTPUT.X = NN(N1).X
                OUTPUT.Y = NN(N1).Y
                OUTPUT.Z = NN(N1).Z
                OUTPUT.TAG = NN(N1).TAG

            Else
                OUTPUT.X = NV(N1).X
                OUTPUT.Y = NV(N1).Y
                OUTPUT.Z = NV(N1).Z(0)
                OUTPUT.TAG = NV(N1).TAG

            End If

            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = StartElevation

            Return OUTPUT

        End Function

        ''' <summary>
        ''' After the custom elevation override, adds the z of the first wall item's position, so
        ''' the result sits at item level; with no items it equals the plain start vertex.
        ''' </summary>
        Function GetStartVertexDX(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), OptCondiderWallItemPlacement As Boolean, ByRef P3 As Project3D_Deep) As NODE
            Dim OUTPUT As New NODE(False)
            If IsVar1() = False Then
                OUTPUT.X = NN(N1).X
                OUTPUT.Y = NN(N1).Y
                OUTPUT.Z = NN(N1).Z
                OUTPUT.TAG = NN(N1).TAG

            Else
                OUTPUT.X = NV(N1).X
                OUTPUT.Y = NV(N1).Y
                OUTPUT.Z = NV(N1).Z(0)
                OUTPUT.TAG = NV(N1).TAG

            End If

            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = StartElevation

            'consider wall item placement
            If OptCondiderWallItemPlacement = True AndAlso Not Me.Items Is Nothing AndAlso
                    Not Me.Items.ItemList Is Nothing AndAlso Items.ItemList.Count > 0 Then

                Dim TranformPosOfItm = Me.Items.ItemList(0).Transform.Position

                ' StartElevation 5 with the custom flag set and a first item at z 0.3 gives Z 5.3.
                OUTPUT.Z += TranformPosOfItm.z

            End If

            Return OUTPUT

        End Function

        ''' <summary>
        ''' End counterpart, using EndElevation. The item offset also comes from the first item,
        ''' ItemList(0), just as at the start.
        ''' </summary>
        Function GetEndVertexDX(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), OptCondiderWallItemPlacement As Boolean) As NODE
            Dim OUTPUT As New NODE(False)
            If IsVar2() = False Then
                OUTPUT.X = NN(N2).X
                OUTPUT.Y = NN(N2).Y
                OUTPUT.Z = NN(N2).Z
                OUTPUT.TAG = NN(N2).TAG

            Else
                OUTPUT.X = NV(N2).X
                OUTPUT.Y = NV(N2).Y
                OUTPUT.Z = NV(N2).Z(0)
                OUTPUT.TAG = NV(N2).TAG

            End If
            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = EndElevation

            'consider wall item placement
            If OptCondiderWallItemPlacement = True AndAlso Not Me.Items Is Nothing AndAlso
                    Not Me.Items.ItemList Is Nothing AndAlso Items.ItemList.Count > 0 Then

                Dim TranformPosOfItm = Me.Items.ItemList(0).Transform.Position

                OUTPUT.Z += TranformPosOfItm.z

            End If

            Return OUTPUT

        End Function

        ''' <summary>
        ''' End vertex without the item offset; the plan length, angle, normal and projection
        ''' methods use this form.
        ''' </summary>
        Function GetEndVertexDX(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As NODE
            Dim OUTPUT As New NODE(False)
            If IsVar2() = False Then
                OUTPUT.X = NN(N2).X
                OUTPUT.Y = NN(N2).Y
                OUTPUT.Z = NN(N2).Z
                OUTPUT.TAG = NN(N2).TAG

            Else
                OUTPUT.X = NV(N2).X
                OUTPUT.Y = NV(N2).Y
                OUTPUT.Z = NV(N2).Z(0)
                OUTPUT.TAG = NV(N2).TAG

            End If
            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = EndElevation


            Return OUTPUT

        End Function

        ''' <summary>
        ''' Node3D form of GetEndVertexDX without the item offset.
        ''' </summary>
        Function GetEndVertexNode3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Node3D
            Dim OUTPUT As New Node3D
            If IsVar2() = False Then
                OUTPUT.X = NN(N2).X
                OUTPUT.Y = NN(N2).Y
                OUTPUT.Z = NN(N2).Z
                OUTPUT.TAG = NN(N2).TAG

            Else
                OUTPUT.X = NV(N2).X
                OUTPUT.Y = NV(N2).Y
                OUTPUT.Z = NV(N2).Z(0)
                OUTPUT.TAG = NV(N2).TAG

            End If
            'output using custom elevation start
            If UseCustomElevationStart Then OUTPUT.Z = EndElevation


            Return OUTPUT

        End Function

        ''' <summary>
        ''' Projects the cursor point onto the line through the segment ends; Projection_PointToLine
        ''' writes the foot into DX. Returns the plan distance from the start to that foot. The
        ''' result is never negative, so it does not tell which side of the start the foot lies on.
        ''' </summary>
        Function DistanceFromStartAtProjection(ByRef myXcur As Double, ByRef MyYcur As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim DX As New NODE(False) 'projected
            Dim DX1 = GetStartVertexDX(NN, NV)
            Dim DX2 = GetEndVertexDX(NN, NV)

            Projection_PointToLine(DX1.X, DX1.Y, DX2.X, DX2.Y, myXcur, MyYcur, DX.X, DX.Y)

            Return Math.Sqrt((DX.X - DX1.X) ^ 2 + (DX.Y - DX1.Y) ^ 2)

        End Function

        ''' <summary>
        ''' Without DoNotLinkToDesignSection, the index comes from the design section array;
        ''' otherwise it is the segment's own WallSectionIndex. The perimeter's DS_Index and W_Index
        ''' are read even when UseCustomDS replaces the result, so they must be valid indices in
        ''' both cases.
        ''' </summary>
        Function ReturnWallSegmentWallSectionIndex(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Integer
            Dim OUTPUT As Integer

            If DoNotLinkToDesignSection = False Then

                OUTPUT = DS(WP.DS_Index).MyWallIndex(WP.W_Index)

                If UseCustomDS = True Then
                    OUTPUT = DS(DSindex).MyWallIndex(WallIndex)

                End If

            Else
                OUTPUT = Me.WallSectionIndex

            End If

            Return OUTPUT

        End Function
        ''' <summary>
        ''' Unlinked segments use their own L1; linked ones read the wall length from the custom
        ''' design section or from the perimeter's.
        ''' </summary>
        Function ReturnBaseWallLength(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Double
            Dim OUTPUT As Double

            If DoNotLinkToDesignSection = True Then
                OUTPUT = L1

            Else

                If UseCustomDS = True Then
                    OUTPUT = DS(DSindex).Staging(WallIndex).MyWall.L
                Else
                    OUTPUT = DS(WP.DS_Index).MyWall(WP.W_Index).L
                End If

            End If

            Return OUTPUT

        End Function

        ''' <summary>
        ''' Same as ReturnBaseWallLength, except that unlinked segments use L2; both linked branches
        ''' give the same length as at the start.
        ''' </summary>
        Function ReturnBaseWallLengthEND(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Double
            Dim OUTPUT As Double

            If DoNotLinkToDesignSection = True Then
                OUTPUT = L2

            Else

                If UseCustomDS = True Then
                    OUTPUT = DS(DSindex).Staging(WallIndex).MyWall.L
                Else
                    OUTPUT = DS(WP.DS_Index).MyWall(WP.W_Index).L
                End If

            End If

            Return OUTPUT


        End Function
        Function ReturnBaseWallWidth(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Double
            Dim OUTPUT As Double

            If DoNotLinkToDesignSection = True Then
                ' Unlinked segments read the width from the module-level Project3D.
                OUTPUT = Project3D.WallSections(WallSectionIndex).W

            Else
                If UseCustomDS = True Then
                    OUTPUT = DS(DSindex).Staging(WallIndex).MyWall.W
                Else
                    ' A negative W_Index is clamped to 0, and because WP is ByRef the clamped
                    ' value is stored back for the caller.
                    If WP.W_Index < 0 Then WP.W_Index = 0

                    OUTPUT = DS(WP.DS_Index).MyWall(WP.W_Index).W
                End If

            End If

            Return OUTPUT


        End Function
        Function ReturnSegmentPlanLength(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            'purpose: return base wall length
            Dim DX = GetStartVertexDX(NN, NV)
            Dim DX2 = GetEndVertexDX(NN, NV)
            Dim L As Double


            ' Plan length ignores Z and custom elevations: ends at (0,0) and (3,4) give 5.
            L = Math.Sqrt((DX.X - DX2.X) ^ 2 + (DX.Y - DX2.Y) ^ 2)

            Return L

        End Function

        Function GetAngleFromXrad(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double

            Dim DX = GetStartVertexDX(NN, NV)
            Dim DX2 = GetEndVertexDX(NN, NV)
            Dim ThetaRAD As Double

            ' Angle is taken start to end, the same order ResetItemsFromDSwall uses.
            ThetaRAD = FindAnglefromX(DX, DX2)

            Return ThetaRAD
        End Function

        Function GetNormalVector(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Node3D
            Dim OUTPUT As Node3D
            Dim DX = GetStartVertexDX(NN, NV)
            Dim DX2 = GetEndVertexDX(NN, NV)

            Dim ThetaRAD = FindAnglefromX(DX, DX2)
            ' Unit plan vector a quarter turn clockwise from the segment angle. An angle of 0
            ' gives (0, −1, 0) up to round-off, and an angle of π/2 gives (1, 0, 0).
            ThetaRAD -= Math.PI / 2
            OUTPUT = New Node3D
            OUTPUT.X = Math.Cos(ThetaRAD)
            OUTPUT.Y = Math.Sin(ThetaRAD)
            OUTPUT.Z = 0

            Return OUTPUT
        End Function


        Sub SetTag(perimeterTag, segmentIndex)

            ' Parameters are untyped, so they are Object. The tag set here is the key the
            ' item-position methods pass to GetSegmentReferencePoints.
            Me.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetWallSegmentTagByIndex(perimeterTag, segmentIndex)

        End Sub

        Function GetPositionOfSingleWallItems(ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim PositionsOfItems As New List(Of Double)

            ' Keeps only the x of each reference point the wrapper gives for this Tag, with no
            ' type filter and the elevation flag off. A Nothing result gives an empty list.
            Dim SegmentReferencePoints = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, Nothing, False, 0, False)

            If Not SegmentReferencePoints Is Nothing Then
                For Each RefPt In SegmentReferencePoints
                    PositionsOfItems.Add(RefPt.x)

                Next
            End If

            Return PositionsOfItems
        End Function
        Function GetPositionOfSingleWallItems(ByRef EL As Double, ByRef p3 As Project3D_Deep) As List(Of Double)
            Dim PositionsOfItems As New List(Of Double)

            ' Same as the first overload, but passes EL with the elevation flag set.
            Dim SegmentReferencePoints = p3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, Nothing, True, EL, False)

            If Not SegmentReferencePoints Is Nothing Then
                For Each RefPt In SegmentReferencePoints
                    PositionsOfItems.Add(RefPt.x)

                Next
            End If

            Return PositionsOfItems
        End Function

        ''' <summary>
        ''' Gets a list of positions of items at a specific elevation, NO z value will be returned
        ''' </summary>
        ''' <param name="InludedWallTypes">wall types to include</param>
        Function GetPositionOfSingleWallItems(EL As Double, ByRef InludedWallTypes As List(Of Integer), ByRef P3 As Project3D_Deep) As List(Of Double)

            Dim PositionsOfItems As New List(Of Double)

            ' The type list is passed on as the filter; the other overloads pass Nothing there.
            Dim SegmentReferencePoints = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, InludedWallTypes, True, EL, False)

            If Not SegmentReferencePoints Is Nothing Then
                For Each RefPt In SegmentReferencePoints
                    PositionsOfItems.Add(RefPt.x)

                Next
            End If

            Return PositionsOfItems
        End Function

        ''' <summary>
        ''' Returns 3D nodes for the segment's wall items at their height above the start vertex.
        ''' The wrapper's reference points have x along the segment; they are rotated by the segment
        ''' angle and shifted by the start point's plan position. Optionally, the start and end
        ''' vertices are added where no item already sits.
        ''' </summary>
        Function GetWallItemPositionTop(ByRef P3 As Project3D_Deep, IncludeStartEndPTS As Boolean, Optional OffsetForPileCenter As Boolean = False) As List(Of NODE)


            'purpose the availbale method offsets to the base of pile, whereby this method quires the node that the pile is drawn on
            'specifically for drawing piel wall items in 3D correctly

            'OffsetForPileCenter: specifies if the pile item location x position should be offset so that the pile center is at the input x coordinate

            Dim StartPT As NODE = GetStartVertexDX(P3.NODES, P3.NODES_VAR, True, P3)
            ' Both ends include the first item's z, and the start elevation then lifts every item
            ' node.
            Dim EndPT As NODE = GetEndVertexDX(P3.NODES, P3.NODES_VAR, True)

            Dim sEL = StartPT.Z
            Dim eEL = sEL

            ' If the wrapper has no data for this Tag, the project is re-initialised once and the
            ' lookup retried. If it is still Nothing or empty, the result is an empty list, even
            ' when IncludeStartEndPTS is True.
            Dim BaseRefPts = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, Nothing, False, sEL, False)
            If BaseRefPts Is Nothing Then
                P3.InitializeFromProject()
                BaseRefPts = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, Nothing, False, sEL, False)

            End If
            If BaseRefPts Is Nothing OrElse BaseRefPts.Count = 0 Then Return New List(Of NODE)

            If OffsetForPileCenter = True Then
                'modify the x pointLocation

                Dim MyItemList = Me.GetSegmentDx(P3).GetItemList

                ' Items and reference points are paired by position in their lists. Items beyond
                ' the last reference point, and items whose section tag is not found, are skipped.
                Dim reflistMaxindx As Integer = BaseRefPts.Count - 1

                If Not MyItemList Is Nothing Then

                    For tsIndex As Integer = 0 To MyItemList.Count - 1
                        If tsIndex <= reflistMaxindx Then
                            Dim wallTag As String = MyItemList(tsIndex).GetWallSection.getTag
                            Dim wallTindex As Integer = Wall.ReturnIndexFromTag(P3.WallSections, wallTag)

                            If wallTindex >= 0 Then
                                ' The offset is subtracted directly on the wrapper's reference
                                ' point objects.
                                BaseRefPts(tsIndex).x -= P3.WallSections(wallTindex).GetDrawOffset(P3.GeneralInfo).X

                            End If

                        End If

                    Next
                End If
            End If

            Dim outputList As New List(Of NODE)
            Dim ThetaGrd = FindAnglefromX(StartPT, EndPT) 'start and end relative to plan

            'current coords are relative to X = 0 

            For Each refEntPT In BaseRefPts
                ' Local to 3D: x along the segment, y across it set to 0, and z the item height
                ' added to the start elevation.
                outputList.Add(New NODE(False) With {.X = refEntPT.x, .Y = 0, .Z = refEntPT.z + sEL})

            Next

            Dim firstItemAtStart As Boolean = False
            Dim LastItemAtEnd As Boolean = False
            Dim SegmentLength = Node_DistancePlan(StartPT, EndPT)

            ' Both checks see x after the pile-center offset. The first uses an exact compare with
            ' 0; the last is rounded to 3 decimals against the plan length.
            If BaseRefPts(0).x = 0 Then
                firstItemAtStart = True
            End If

            ' With a plan length of 12.0004, a last x of 12.0001 still counts as at the end,
            ' because both round to 12.
            If Math.Round(BaseRefPts(BaseRefPts.Count - 1).x, 3) = Math.Round(SegmentLength, 3) Then
                LastItemAtEnd = True

            End If

            Dim POwdther As Double = 0
            Dim Poy As Double = 0
            ' Rotation by the segment angle is skipped when the angle is 0; the origin passed is
            ' (0, 0), the local start.
            If ThetaGrd <> 0 Then Rotate_CoordinatesMult(outputList, POwdther, Poy, ThetaGrd)

            'get coords relative to PT1
            For Each node_ In outputList
                ' Only X and Y are shifted; Z already holds the absolute height.
                node_.X += StartPT.X
                node_.Y += StartPT.Y


            Next


            ' The added end nodes are the same StartPT and EndPT objects used above, so their Z
            ' includes the first item's z.
            If IncludeStartEndPTS = True Then
                'add the start and end point to the result if they are not present

                If firstItemAtStart = False Then
                    'add to list
                    outputList.Insert(0, StartPT)

                End If

                If LastItemAtEnd = False Then
                    'add to list
                    outputList.Add(EndPT)

                End If

            End If

            ' Only the first and last nodes are compared. When they share X, or Y, every node is
            ' given that value, which removes tiny rotation round-off on segments parallel to an
            ' axis, such as a cosine near 6e-17 at a right angle.
            If outputList.Count > 1 Then
                'if all the x values are thesame and all the y values are theSAme, make thesame as the first PT
                If outputList(0).X = outputList(outputList.Count - 1).X Then
                    For ACtualIndex As Integer = 1 To outputList.Count - 1
                        outputList(ACtualIndex).X = outputList(0).X

                    Next
                End If

                If outputList(0).Y = outputList(outputList.Count - 1).Y Then
                    For ACtualIndex As Integer = 1 To outputList.Count - 1
                        outputList(ACtualIndex).Y = outputList(0).Y

                    Next
                End If

            End If


            Return outputList

        End Function

    End Class

End Module
