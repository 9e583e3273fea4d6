' Draws the vertical profile of subway tunnels and searches for possible connections between
' station candidates. SubwayConstructionSection picks the section that applies at a station value
' MyX, either one whose station range contains it or a default section. SubwayVerticalViewItem
' turns parallel lists of X positions and top and bottom Z values into a filled tunnel band with a
' dashed alignment line. Draw also stores the hit-test shapes that IsDetected and DetectedItemList
' test, so hit tests only match what the latest Draw call produced. SubwayOptionNodes compares the
' in and out points of station candidates in pairs, using angle, distance and crossing tests, and
' collects node lists for the pairs that pass.
Imports HelixPile.MOD_3D_Project

Partial Module MOD_SubwayAlignment
#Region "SubwayDesign"
    'Tunnel Config for Vertical Alignment
    Partial Public Class SubwayConstructionSection
        ''' <summary>
        ''' Returns a section in a single pass, or Nothing. The first STATION_DEF 1 entry whose
        ''' STATION1..STATION2 range contains MyX is returned at once. If none matches, the last
        ''' STATION_DEF 0 entry seen is the fallback. Entries with any other STATION_DEF are
        ''' ignored. A negative TypeToMatch means the TYPE field is not checked. Example: with [def
        ''' 0, def 1 over 100..200, def 1 over 150..300] and MyX 160, entry 1 is returned; with MyX
        ''' 50, entry 0 is returned.
        ''' </summary>
        Public Shared Function ReturnApplicableAtStation(ByRef MyX As Double, ByRef L As List(Of SubwayConstructionSection), Optional ByRef TypeToMatch As Integer = (-1)) As SubwayConstructionSection
            If TypeToMatch < 0 Then
                Dim GenDef As Integer = -1
                For I = 0 To L.Count - 1
                    Select Case L(I).STATION_DEF
                        Case 0
                            GenDef = I
                        Case 1
                            ' Both bounds are inclusive, so MyX equal to STATION1 or STATION2
                            ' counts as inside the range.
                            If MyX >= L(I).STATION1 And MyX <= L(I).STATION2 Then
                                Return L(I)
                            End If
                    End Select
                Next
                If GenDef >= 0 Then
                    Return L(GenDef)
                Else
                    Return Nothing
                End If
            Else
                Dim GenDef As Integer = -1
                For I = 0 To L.Count - 1
                    ' Same search as the branch above, limited to entries whose TYPE equals
                    ' TypeToMatch; an empty list or no match of that type gives Nothing.
                    If L(I).TYPE = TypeToMatch Then
                        Select Case L(I).STATION_DEF
                            Case 0
                                GenDef = I
                            Case 1
                                If MyX >= L(I).STATION1 And MyX <= L(I).STATION2 Then
                                    Return L(I)
                                End If
                        End Select
                    End If
                Next
                If GenDef >= 0 Then
                    Return L(GenDef)
                Else
                    Return Nothing
                End If
            End If
        End Function
        ''' <summary>
        ''' Index version of the search above, but it never returns early. Every matching entry,
        ''' default or ranged, overwrites GenDef, so the last match in list order wins. Example:
        ''' with [def 1 over 100..200, def 0] and MyX 150 this returns 1, the default, while
        ''' ReturnApplicableAtStation would return entry 0. The result is -1 for an empty list or
        ''' when nothing matches.
        ''' </summary>
        Public Shared Function ReturnApplicableIndexAtStation(ByRef MyX As Double, ByRef L As List(Of SubwayConstructionSection), Optional ByRef TypeToMatch As List(Of Integer) = Nothing) As Integer
            If TypeToMatch Is Nothing Then
                Dim GenDef As Integer = -1
                For I = 0 To L.Count - 1
                    Select Case L(I).STATION_DEF
                        Case 0
                            GenDef = I
                        Case 1
                            If MyX >= L(I).STATION1 And MyX <= L(I).STATION2 Then
                                GenDef = I
                            End If
                    End Select
                Next
                Return GenDef
            Else
                Dim GenDef As Integer = -1
                For I = 0 To L.Count - 1
                    ' Passing Nothing skips the TYPE filter, while an empty list (not Nothing)
                    ' matches no entry and so gives -1.
                    If TypeToMatch.Contains(L(I).TYPE) Then
                        Select Case L(I).STATION_DEF
                            Case 0
                                GenDef = I
                            Case 1
                                If MyX >= L(I).STATION1 And MyX <= L(I).STATION2 Then
                                    GenDef = I
                                End If
                        End Select
                    End If
                Next
                Return GenDef
            End If
        End Function
    End Class
    Public Class SubwayVerticalViewItemCollection
        Public Items As New List(Of SubwayVerticalViewItem)
        Public SubwayLineIndex As Integer = -1
        Public Name As String
        ''' <summary>
        ''' Copies only Items, each through its own CLone; the copy keeps the default
        ''' SubwayLineIndex of -1 and an unset Name.
        ''' </summary>
        Public Function Clone() As SubwayVerticalViewItemCollection
            Dim ACopy As New SubwayVerticalViewItemCollection
            For Each it In Items
                ACopy.Items.Add(it.CLone)
            Next
            Return ACopy
        End Function
        ''' <summary>
        ''' Items are drawn in list order, so later items paint over earlier ones. Each item also
        ''' rebuilds its hit-test shapes here.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen, ByRef MyB As Brush)
            For Each I In Items
                I.Draw(g, MyG, Xo, Yo, MyPen, MyB)
            Next
        End Sub
    End Class
    Public Class SubwayVerticalViewItem
        Public MyLine As New NodePath3D
        Public NodeDetect As New List(Of DetectionPath)
        Public MyDetect As New DetectionPath
        Public MyDetectLine As New DetectionPath
        Public Name As String
        ''' <summary>
        ''' Parallel lists: TOPZ and BOTZ must have at least as many entries as Xpos, because Draw
        ''' reads all three for every index up to Xpos.Count - 1.
        ''' </summary>
        Public Xpos As New List(Of Double)
        Public TOPZ As New List(Of Double)
        Public BOTZ As New List(Of Double)
        Public TUNNEL_TAG As String
        Public STATION_TAG As String
        Public TYPE As Integer
        Public SubwayLineIndx As Integer = -1
        Public STATION_INDX As Integer = -1
        ''' <summary>
        ''' The X, top and bottom lists are copied value by value, and MyLine goes through its own
        ''' Clone. The detection paths are not copied, so the copy starts with the new DetectionPath
        ''' objects from the field initializers until its first Draw.
        ''' </summary>
        Public Function CLone() As SubwayVerticalViewItem
            Dim Tрешение As New SubwayVerticalViewItem
            Tрешение.MyLine = MyLine.Clone("")
            Tрешение.Name = Name
            Tрешение.Xpos.AddRange(Xpos)
            Tрешение.TOPZ.AddRange(TOPZ)
            Tрешение.BOTZ.AddRange(BOTZ)
            Tрешение.TYPE = TYPE
            Tрешение.SubwayLineIndx = SubwayLineIndx
            Tрешение.STATION_INDX = STATION_INDX
            Tрешение.TUNNEL_TAG = TUNNEL_TAG
            Tрешение.STATION_TAG = STATION_TAG
            Return Tрешение
        End Function
        ''' <summary>
        ''' Draws the shape for TYPE 0 or 1 and, as a side effect, rebuilds the GraphicsPath objects
        ''' that IsDetected later hit-tests. Any other TYPE, or fewer than two X positions, draws
        ''' nothing and leaves the previous detection shapes in place.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen, ByRef MyB As Brush)
            Dim GrpTop As New System.Drawing.Drawing2D.GraphicsPath
            Dim GrpBottom As New System.Drawing.Drawing2D.GraphicsPath
            Dim MyPointTop() As Point
            Dim MyPointBot() As Point
            Dim PenSelected As New Pen(System.Drawing.Color.Cyan, 2.0)
            ' Keeps one NodeDetect entry per MyLine point by adding or trimming from the end.
            ' IsDetected can then report iPT as a point index.
            If Not NodeDetect.Count = MyLine.PT.Count Then
                    If NodeDetect.Count < MyLine.PT.Count Then
                        For I = NodeDetect.Count To MyLine.PT.Count - 1
                            NodeDetect.Add(New DetectionPath)
                        Next
                    Else
                        For I = NodeDetect.Count - 1 To MyLine.PT.Count Step -1
                            NodeDetect.RemoveAt(I)
                        Next
                    End If

                End If
            Select Case TYPE
                Case 0
                    If Xpos.Count > 1 Then
                        Dim nPT As Integer = Xpos.Count - 1
                    ReDim MyPointTop(nPT)
                    ReDim MyPointBot(nPT)
                    For I = 0 To nPT
                        ' World to screen mapping: X = Xo + (x - Xmin)·ScaleX and Y = Yo + (Ymax -
                        ' z)·ScaleY, so larger Z is drawn higher. Example: Xo 10, Xmin 0, ScaleX
                        ' 0.5 and x 100 give X 60; Yo 0, Ymax 50, ScaleY 2 and z 40 give Y 20.
                        MyPointTop(I).X = Xo + (Xpos(I) - MyG.Xmin) * MyG.ScaleX
                        MyPointTop(I).Y = Yo + (MyG.Ymax - TOPZ(I)) * MyG.ScaleY
                    Next
                    ' The bottom edge is stored right to left: with nPT = 2, MyPointBot(0) is
                    ' point 2 and MyPointBot(2) is point 0. Top plus bottom then run around the
                    ' outline as one ring.
                    For I = nPT To 0 Step -1
                        MyPointBot(nPT - I).X = Xo + (Xpos(I) - MyG.Xmin) * MyG.ScaleX
                        MyPointBot(nPT - I).Y = Yo + (MyG.Ymax - BOTZ(I)) * MyG.ScaleY
                    Next
                    GrpTop.AddLines(MyPointTop)
                    GrpBottom.AddLines(MyPointBot)
                    Dim GrpTunnel As New Drawing2D.GraphicsPath
                    ' Connecting the figures joins the last top point to the first stored bottom
                    ' point, which lies at the same X. CloseFigure then joins the left ends,
                    ' giving a closed band to fill.
                    GrpTunnel.AddPath(GrpTop, True)
                    GrpTunnel.AddPath(GrpBottom, True)
                    GrpTunnel.CloseFigure()
                    g.FillPath(MyB, GrpTunnel)
                    ' Only the top and bottom edges are stroked for TYPE 0; the vertical end edges
                    ' added by the connections are filled but not outlined.
                    g.DrawPath(MyPen, GrpTop)
                    g.DrawPath(MyPen, GrpBottom)
                    GrpTunnel.Dispose()
                    ' Reuses the X values already in MyPointTop and replaces Y with MyLine's Z, so
                    ' MyLine.PT must have at least nPT + 1 points.
                    For I = 0 To nPT
                        MyPointTop(I).Y = Yo + (MyG.Ymax - MyLine.PT(I).Z) * MyG.ScaleY
                    Next
                    GrpTop.Dispose()
                    GrpTop = New System.Drawing.Drawing2D.GraphicsPath
                    GrpTop.AddLines(MyPointTop)

                    Dim penV As New System.Drawing.Pen(System.Drawing.Color.Blue, 1.0)
                    penV.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                    g.DrawPath(penV, GrpTop)
                    penV.Dispose()

                    MyDetectLine.GRP = New System.Drawing.Drawing2D.GraphicsPath
                    ' Widen replaces GrpTop with the outline of a 2-pixel stroke, so the stored
                    ' hit area is a thin band around the dashed line. The highlight below also
                    ' draws that widened outline.
                    GrpTop.Widen(PenSelected)
                    MyDetectLine.GRP.AddPath(GrpTop, True)
                    If MyDetectLine.IsSelected Then
                        g.DrawPath(PenSelected, GrpTop)
                    End If
                    For I = 0 To nPT
                        If NodeDetect(I).IsSelected Then
                            NodeDetect(I).GRP = New System.Drawing.Drawing2D.GraphicsPath
                            ' Each node marker is a 4×4 ellipse centred on the alignment point. It
                            ' serves as both the drawn circle and the hit area that IsDetected
                            ' tests.
                            NodeDetect(I).GRP.AddEllipse(MyPointTop(I).X - 2, MyPointTop(I).Y - 2, 4, 4)
                            NodeDetect(I).GRP.CloseFigure()
                            g.DrawPath(PenSelected, NodeDetect(I).GRP)
                        Else
                            NodeDetect(I).GRP = New System.Drawing.Drawing2D.GraphicsPath
                            NodeDetect(I).GRP.AddEllipse(MyPointTop(I).X - 2, MyPointTop(I).Y - 2, 4, 4)
                            NodeDetect(I).GRP.CloseFigure()
                            g.DrawPath(MyPen, NodeDetect(I).GRP)
                        End If
                    Next
                    End If
                ' TYPE 1 strokes the whole closed outline and uses the widened tunnel outline as
                ' its single hit area in MyDetect. The dashed alignment line is drawn, but no node
                ' markers are, and MyDetectLine is not updated.
                Case 1
                    If Xpos.Count > 1 Then
                        Dim nPT As Integer = Xpos.Count - 1
                        ReDim MyPointTop(nPT)
                        ReDim MyPointBot(nPT)
                        For I = 0 To nPT
                            MyPointTop(I).X = Xo + (Xpos(I) - MyG.Xmin) * MyG.ScaleX
                            MyPointTop(I).Y = Yo + (MyG.Ymax - TOPZ(I)) * MyG.ScaleY
                        Next
                        For I = nPT To 0 Step -1
                            MyPointBot(nPT - I).X = Xo + (Xpos(I) - MyG.Xmin) * MyG.ScaleX
                            MyPointBot(nPT - I).Y = Yo + (MyG.Ymax - BOTZ(I)) * MyG.ScaleY
                        Next
                        GrpTop.AddLines(MyPointTop)
                        GrpBottom.AddLines(MyPointBot)
                        Dim GrpTunnel As New Drawing2D.GraphicsPath
                        GrpTunnel.AddPath(GrpTop, True)
                        GrpTunnel.AddPath(GrpBottom, True)
                        GrpTunnel.CloseFigure()
                        g.FillPath(MyB, GrpTunnel)
                        g.DrawPath(MyPen, GrpTunnel)
                        MyDetect.GRP = New System.Drawing.Drawing2D.GraphicsPath
                    GrpTunnel.Widen(PenSelected)
                    MyDetect.GRP.AddPath(GrpTunnel, True)
                    GrpTunnel.Dispose()

                    If MyDetect.IsSelected Then
                        g.DrawPath(PenSelected, MyDetect.GRP)
                    End If
                    ' Same dashed alignment line as TYPE 0, again reading MyLine.PT for each index
                    ' up to nPT.
                    For I = 0 To nPT
                            MyPointTop(I).Y = Yo + (MyG.Ymax - MyLine.PT(I).Z) * MyG.ScaleY
                        Next
                        GrpTop.Dispose()
                        GrpTop = New System.Drawing.Drawing2D.GraphicsPath
                        GrpTop.AddLines(MyPointTop)

                        Dim penV As New System.Drawing.Pen(System.Drawing.Color.Blue, 1.0)
                        penV.DashStyle = Drawing.Drawing2D.DashStyle.Dash
                        g.DrawPath(penV, GrpTop)
                        penV.Dispose()

                    End If

            End Select
            ' GrpTop may have been replaced inside the cases; the current instance is disposed
            ' here, and each earlier one was disposed before being replaced.
            PenSelected.Dispose()
            GrpTop.Dispose()
            GrpBottom.Dispose()


        End Sub
        ''' <summary>
        ''' The result is built by assigning to IsDetected, so it stays False unless a test hits.
        ''' SelectedChange is only ever set to True here, never reset, so the caller must clear it
        ''' first. iPT is reset to -1 and stays -1 for TYPE 1 and for other TYPE values.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef iPT As Integer, ByRef SelectedChange As Boolean) As Boolean
            iPT = -1
            Select Case TYPE
                Case 0
                    ' Every node is tested, and its selection is set or cleared by that result, so
                    ' iPT ends as the index of the last hit node. A hit node still counts even
                    ' when the line test below misses.
                    For I = 0 To NodeDetect.Count - 1
                        If NodeDetect(I).IsDetected(MyX, MyY) Then
                            If Not NodeDetect(I).IsSelected Then SelectedChange = True
                            NodeDetect(I).IsSelected = True
                            iPT = I
                            IsDetected = True
                        Else
                            If NodeDetect(I).IsSelected Then SelectedChange = True
                            NodeDetect(I).IsSelected = False
                        End If
                    Next
                    ' The line hit area is tested after the nodes, so a click on a node that also
                    ' touches the line selects both.
                    If (MyDetectLine.IsDetected(MyX, MyY)) Then
                        If Not MyDetectLine.IsSelected Then SelectedChange = True
                        MyDetectLine.IsSelected = True
                        Return True
                    Else
                        If MyDetectLine.IsSelected Then SelectedChange = True
                        MyDetectLine.IsSelected = False
                    End If
                Case 1
                    ' TYPE 1 has one hit area covering the whole widened outline, so selection is
                    ' all or nothing.
                    If (MyDetect.IsDetected(MyX, MyY)) Then
                        IsDetected = True
                        If Not MyDetect.IsSelected Then SelectedChange = True
                        MyDetect.IsSelected = True
                    Else
                        If MyDetect.IsSelected Then SelectedChange = True
                        MyDetect.IsSelected = False
                    End If
            End Select

        End Function
        ''' <summary>
        ''' Calls IsDetected on every item, so items that miss are deselected as a side effect. Each
        ''' hit adds a PairItemSelection with Index2 set to the item index and Index3 set to the
        ''' node index, or -1 when no node was hit. SelectedChange accumulates over all items.
        ''' </summary>
        Public Shared Function DetectedItemList(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of SubwayVerticalViewItem), ByRef SelectedChange As Boolean) As List(Of PairItemSelection)
            Dim Tрешение As New List(Of PairItemSelection)
            Dim iPT As Integer = -1
            For I = 0 To L.Count - 1
                If L(I).IsDetected(MyX, MyY, iPT, SelectedChange) Then
                    Tрешение.Add(New PairItemSelection With {.Index2 = I, .Index3 = iPT})
                End If
            Next
            Return Tрешение
        End Function
    End Class
    Partial Public Class SubwayOptionNodes
        Public CandidateAIndex As Integer = -1
        Public CandidateBIndex As Integer = -1

        Public NodeList As New List(Of Node3D)
        Public ConnectionA As Integer = -1
        Public ConnectionB As Integer = -1
        Public pointinCanA As Integer = -1
        Public pointinCanB As Integer = -1
        ''' <summary>
        ''' Returns a boxed Boolean that is True when the direction angles FindAnglefromX gives for
        ''' segments A and B differ by no more than AngleError (default π/2). The difference is
        ''' taken as a plain absolute value, without wrapping.
        ''' </summary>
        Public Shared Function ConnectPoints(ByRef NodeAStart As NODE, ByRef NodeAEnd As NODE, ByRef NodeBStart As NODE, ByRef NodeBEnd As NODE, Optional ByVal AngleError As Double = Math.PI / 2, Optional Radious As Double = 500.0) As Object
            Dim AngleX As Double = FindAnglefromX(NodeAStart, NodeAEnd)
            Dim AngleY As Double = FindAnglefromX(NodeBStart, NodeBEnd)
            Dim AngleDif As Double = Math.Abs(AngleX - AngleY)
            Dim TerminationFOund = False
            If Math.Abs(AngleDif) <= AngleError Then
                'Same Angle
                TerminationFOund = True
            End If
            Return TerminationFOund
        End Function
        ''' <summary>
        ''' Returns 0, 1 or 2 as a boxed Integer. 1 means B fits A with B taken in its stored
        ''' direction, 2 means it fits with B reversed, and 0 means no connection. The forward test
        ''' runs first, so 2 is only possible when the forward alignment test fails.
        ''' </summary>
        Public Shared Function StationsConnectionCheck(ByRef NodeAStart As Node3D, ByRef NodeAEnd As Node3D, ByRef NodeBStart As Node3D, ByRef NodeBEnd As Node3D, ByRef RefA As List(Of Integer), ByRef RefB As List(Of Integer), Optional ByVal minimumDistanse As Double = 500.0, Optional ByVal maximumdistance As Double = 3000.00, Optional ByVal AngleDif As Double = Math.PI / 2.0, Optional TriangleAngle As Double = Math.PI / 3.0) As Object
            'Returns NOthing | A | B depending on the connection situation
            While AngleDif > 2 * Math.PI : AngleDif -= 2 * Math.PI : End While
            ' Only subtracts full turns while the value is above 2π; values at or below 2π,
            ' including negatives, pass through unchanged.
            While TriangleAngle > 2 * Math.PI : TriangleAngle -= 2 * Math.PI : End While
            Dim Outcome As Integer = 0
            Dim AngleX As Double = FindAnglefromX(NodeAStart, NodeAEnd)
            Dim RoughPointAEnd As New Node3D
            ' Moves NodeAEnd forward by minimumDistanse along A's direction angle; the new X and Y
            ' reach the caller through the ByRef parameter. Example: with the default of 500 this
            ' adds 500·cos(AngleX) and 500·sin(AngleX). The moved end is what the triangle test
            ' and getifnodescantconnect then use.
            RoughPointAEnd.X = (minimumDistanse * Math.Cos(AngleX))
            RoughPointAEnd.Y = (minimumDistanse * Math.Sin(AngleX))
            NodeAEnd.X = RoughPointAEnd.X + NodeAEnd.X
            NodeAEnd.Y = RoughPointAEnd.Y + NodeAEnd.Y

            Dim AngleY As Double = FindAnglefromX(NodeBStart, NodeBEnd)
            ' AnglesBack is B's direction taken from end to start, used to test whether B fits
            ' when reversed.
            Dim AnglesBack As Double = FindAnglefromX(NodeBEnd, NodeBStart)
            Dim AngleDifA As Double = AngleX - AngleY
            While AngleDifA > Math.PI * 2 + 0.1 : AngleDifA -= Math.PI * 2 : End While
            Dim AngleDifB As Double = AngleX - AnglesBack
            While AngleDifB >= Math.PI * 2 + 0.1 : AngleDifB -= Math.PI * 2 : End While
            If Math.Abs(AngleDifA) < Math.Abs(AngleDif) Then
                'So the Pint to Pint Line well aligns with AngleA
                'SO imagine a triangle with Point A Start as Vertex
                Dim Distanse As Double = Math.Sqrt((NodeAStart.X - NodeBStart.X) ^ 2 + (NodeAStart.Y - NodeBStart.Y) ^ 2)
                ' Both bounds are exclusive: with the defaults, a start-to-start distance of 1001
                ' passes, while 500 or 3000 exactly fails.
                If Distanse > minimumDistanse And Distanse < maximumdistance Then
                    Dim AngleTriang = FindAnglefromX(NodeAEnd, NodeBStart)
                    Dim AngleTriangDif As Double = AngleX - AngleTriang
                    While AngleTriangDif > Math.PI * 2 : AngleTriangDif -= Math.PI * 2 : End While
                    ' The angle from the moved A end to B's start must stay within TriangleAngle
                    ' of A's direction, and the crossing tests in getifnodescantconnect must also
                    ' pass.
                    If Math.Abs(AngleTriangDif) < Math.Abs(TriangleAngle) And getifnodescantconnect(NodeAStart, NodeAEnd, NodeBStart, NodeBEnd) Then Outcome = 1
                End If
            ElseIf Math.Abs(AngleDifB) < Math.Abs(AngleDif) Then
                'So the Pint to Pint Line well aligns with AngleA
                'SO imagine a triangle with Point A Start as Vertex
                Dim Distanse As Double = Math.Sqrt((NodeAStart.X - NodeBEnd.X) ^ 2 + (NodeAStart.Y - NodeBEnd.Y) ^ 2)
                ' Same test as above with B reversed: distance and triangle angle are measured to
                ' NodeBEnd instead of NodeBStart.
                If Distanse > minimumDistanse And Distanse < maximumdistance Then
                    Dim AngleTriang = FindAnglefromX(NodeAEnd, NodeBEnd)
                    Dim AngleTriangDif As Double = AngleX - AngleTriang
                    While AngleTriangDif >= Math.PI * 2 - 0.1 : AngleTriangDif -= Math.PI * 2 : End While
                    If Math.Abs(AngleTriangDif) < Math.Abs(TriangleAngle) And getifnodescantconnect(NodeAStart, NodeAEnd, NodeBStart, NodeBEnd) Then Outcome = 2
                End If
            End If
            Return Outcome
        End Function
        ''' <summary>
        ''' Starts at True and returns False if any of three tests fails. The first two are sign
        ''' tests on products of angle differences: a negative product means a segment's direction
        ''' angle lies strictly between the angles toward the other segment's two ends. A product of
        ''' exactly zero does not fail.
        ''' </summary>
        Public Shared Function getifnodescantconnect(ByRef NodeAStart As Node3D, ByRef NodeAEnd As Node3D, ByRef NodeBStart As Node3D, ByRef NodeBEnd As Node3D) As Boolean
            Dim Check1 As Boolean = True
            Dim AngleXA As Double = FindAnglefromX(NodeAStart, NodeAEnd)
            Dim AngleXB As Double = FindAnglefromX(NodeAStart, NodeBEnd)
            Dim AngleY As Double = FindAnglefromX(NodeAStart, NodeBStart)

            Dim AngleYA As Double = FindAnglefromX(NodeBStart, NodeBEnd)
            Dim AnglesBack As Double = FindAnglefromX(NodeAEnd, NodeBEnd)
            Dim AngleB As Double = FindAnglefromX(NodeAEnd, NodeBStart)
            ' Example: AngleXA 1.0, AngleXB 0.8 and AngleY 1.3 give (0.2)·(-0.3) = -0.06, which is
            ' below zero, so the check fails.
            Dim Test1 As Double = (AngleXA - AngleXB) * (AngleXA - AngleY)
            If Test1 < 0.0 Then

                Check1 = False
            End If
            ' Same sign test for B's direction against the angles from A's end to B's end and to
            ' B's start.
            Dim Test2 As Double = (AngleYA - AnglesBack) * (AngleYA - AngleB)
            If Test2 < 0.0 Then
                Check1 = False
            End If
            ' The third test fails when the angle FindAngle_From3Points returns for BStart, AStart
            ' and BEnd is below π/2.
            If FindAngle_From3Points(NodeBStart, NodeAStart, NodeBEnd) < Math.PI / 2.0 Then
                Check1 = False
            End If
            Return Check1
        End Function
        ''' <summary>
        ''' Checks every road of every candidate in StationList against every road of
        ''' StationCandidate, with fixed limits of 500 to 3000 in distance, π/2 for alignment and
        ''' π/3 for the triangle angle. The first block takes each alignment road as IN to OUT and
        ''' the second block as OUT to IN. Each passing pair adds one node list from
        ''' GetNodesFromRoads.
        ''' </summary>
        Public Shared Function GeneratePointListFromGenStation(ByRef p3 As Project3D_Deep, ByRef StationList As List(Of StationPositionCandidate), ByRef StationCandidate As StationPositionCandidate)
            'This find the Spatial Connections of 2 station segments and returns the Points along Route 1 for interval ADDITION
            Dim ALLnodes As New List(Of List(Of Node3D))

            For Each AlignmentCandidate As StationPositionCandidate In StationList
                For iMyRoad = 0 To AlignmentCandidate.RoadRef.Count - 1
                    For pt = 0 To StationCandidate.RoadRef.Count - 1
                        ' PT_IN, PT_OUT, RoadRef and ST are read at the same road index, with the
                        ' loop bound taken from RoadRef.Count, so the other lists must be at least
                        ' as long.
                        Dim Outcome As Integer = StationsConnectionCheck(AlignmentCandidate.PT_IN(iMyRoad), AlignmentCandidate.PT_OUT(iMyRoad), StationCandidate.PT_IN(pt), StationCandidate.PT_OUT(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), 500.0, 3000.0, Math.PI / 2.0, Math.PI / 3.0)
                        Select Case Outcome
                            ' Outcome is an Integer, so Case Nothing matches 0, the no-connection
                            ' result, and adds nothing.
                            Case Nothing
                            Case 1
                                ALLnodes.Add(GetNodesFromRoads(AlignmentCandidate.PT_IN(iMyRoad), AlignmentCandidate.PT_OUT(iMyRoad), StationCandidate.PT_IN(pt), StationCandidate.PT_OUT(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), p3, AlignmentCandidate.ST(iMyRoad).PointOfRef, StationCandidate.ST(pt).PointOfRef))
                            Case 2
                                ' For outcome 2 the station candidate's OUT and IN points are
                                ' passed swapped, so GetNodesFromRoads receives B in the reversed
                                ' orientation that passed the test.
                                ALLnodes.Add(GetNodesFromRoads(AlignmentCandidate.PT_IN(iMyRoad), AlignmentCandidate.PT_OUT(iMyRoad), StationCandidate.PT_OUT(pt), StationCandidate.PT_IN(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), p3, AlignmentCandidate.ST(iMyRoad).PointOfRef, StationCandidate.ST(pt).PointOfRef))
                        End Select
                    Next

                Next
                ' Repeats the search with the alignment road reversed, so a pair can add up to two
                ' node lists, one for each orientation of the alignment road.
                For iMyRoad = 0 To AlignmentCandidate.RoadRef.Count - 1
                    For pt = 0 To StationCandidate.RoadRef.Count - 1
                        Dim Outcome As Integer = StationsConnectionCheck(AlignmentCandidate.PT_OUT(iMyRoad), AlignmentCandidate.PT_IN(iMyRoad), StationCandidate.PT_IN(pt), StationCandidate.PT_OUT(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), 500.0, 3000.0, Math.PI / 2.0, Math.PI / 3.0)
                        Select Case Outcome
                            Case Nothing
                            Case 1
                                ALLnodes.Add(GetNodesFromRoads(AlignmentCandidate.PT_OUT(iMyRoad), AlignmentCandidate.PT_IN(iMyRoad), StationCandidate.PT_IN(pt), StationCandidate.PT_OUT(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), p3, AlignmentCandidate.ST(iMyRoad).PointOfRef, StationCandidate.ST(pt).PointOfRef))
                            Case 2
                                ALLnodes.Add(GetNodesFromRoads(AlignmentCandidate.PT_OUT(iMyRoad), AlignmentCandidate.PT_IN(iMyRoad), StationCandidate.PT_OUT(pt), StationCandidate.PT_IN(pt), AlignmentCandidate.RoadRef(iMyRoad), StationCandidate.RoadRef(pt), p3, AlignmentCandidate.ST(iMyRoad).PointOfRef, StationCandidate.ST(pt).PointOfRef))
                        End Select
                    Next
                Next

            Next
            Return ALLnodes
        End Function

        End Class
#End Region
End Module
