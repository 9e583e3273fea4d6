' Builds the plan path of a subway alignment from its control nodes, and handles XML saving and
' loading and screen selection for alignments. GenereratePathPointList_OLD walks Points in order.
' It copies straight nodes and passes arc nodes to ArcPoints, which samples a circle through three
' nodes. The member ArcNumber records whether the previous step closed an arc. WriteToXML and
' ReadXML map each member to a named child element, and the shared list methods wrap or unwrap
' many alignments, handing nested collections to their own list writers and readers. The two
' detection methods update each alignment's selection flag from a screen position and report which
' indexes were hit.
Imports System.Xml
Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayAlignment
        ''' <summary>
        ''' Appends to v each node of Points3 that follows the first one matching PointToMatch in
        ''' plan, leaving the matched node out. With no match nothing is added; with a match at
        ''' index 2 of a five-node list, nodes 3 and 4 are appended in order.
        ''' </summary>
        Public Shared Function AddLimitedArchPoints(ByRef v As List(Of MOD_RC_Slab.Node3D), ByRef Points3 As List(Of MOD_RC_Slab.Node3D), ByRef PointToMatch As MOD_RC_Slab.Node3D)
            Dim LimIndx As Integer = -1
            For i = 0 To Points3.Count - 1
                If NodesMatchPlan(PointToMatch, Points3(i), False) Then
                    LimIndx = i
                    Exit For
                End If
            Next
            If LimIndx >= 0 Then
                For i = LimIndx + 1 To Points3.Count - 1
                    v.Add(Points3(i))
                Next
            End If
        End Function
        ''' <summary>
        ''' Walks Points once, emitting straight nodes as they are and replacing each pair of Shape
        ''' 1 nodes by a sampled arc. Points(0) is emitted first unconditionally. ArcNumber is a
        ''' member, so this call also leaves it set by the last step.
        ''' </summary>
        Public Function GenereratePathPointList_OLD() As List(Of MOD_RC_Slab.Node3D)
            'Define point count on arc alignment
            Dim v As New List(Of MOD_RC_Slab.Node3D)
            v.Add(Points(0).Point)
            Dim j As Integer
            For j = 1 To Me.Points.Count - 1
                If Points(j).Shape = 0 And Points(j - 1).Shape = 1 And j >= 2 Then
                    v.Add(Points(j).Point)
                    ArcNumber = 0
                ElseIf Points(j).Shape = 0 Then
                    v.Add(Me.Points(j).Point)
                    ArcNumber = 0
                ElseIf Points(j).Shape = 1 And Points(j + 1).Shape = 1 Then
                    If ArcNumber = 0 Then
                        ' After a straight node the arc starts at Points(j-1).
                        Dim newpoints As List(Of MOD_RC_Slab.Node3D) = ArcPoints(Points(j - 1).Point, Points(j).Point, Points(j + 1).Point, Points(j).Shape, Multiplier)
                        ' A Nothing result, which ArcPoints gives for collinear nodes, is replaced
                        ' by the end node alone, so the path still reaches it.
                        If newpoints Is Nothing Then newpoints = New List(Of MOD_RC_Slab.Node3D) From {Points(j).Point}
                        ' Drops the first arc node when it lands, to 7 decimals in X and Y, on the
                        ' last node already emitted, so the joint is not doubled.
                        If Math.Round(newpoints(0).X, 7) = Math.Round(v(v.Count - 1).X, 7) AndAlso Math.Round(newpoints(0).Y, 7) = Math.Round(v(v.Count - 1).Y, 7) Then
                            newpoints.RemoveAt(0)
                        End If
                        v.AddRange(newpoints)
                        ArcNumber = 1
                    ElseIf ArcNumber = 1 Then
                        ' Right after an arc, Points(j-1) is that arc's skipped through-node, so
                        ' the start is Points(j-2), the previous arc's end. Example: an arc at j=3
                        ' uses nodes 2, 3, 4 and skips 4; the next at j=5 starts from node 3.
                        Dim newpoints As List(Of MOD_RC_Slab.Node3D) = ArcPoints(Points(j - 2).Point, Points(j).Point, Points(j + 1).Point, Points(j).Shape, Multiplier)
                        If newpoints Is Nothing Then newpoints = New List(Of MOD_RC_Slab.Node3D) From {Points(j).Point}
                        If Math.Round(newpoints(0).X, 7) = Math.Round(v(v.Count - 1).X, 7) AndAlso Math.Round(newpoints(0).Y, 7) = Math.Round(v(v.Count - 1).Y, 7) Then
                            newpoints.RemoveAt(0)
                        End If
                        v.AddRange(newpoints)
                        ArcNumber = 1
                    ElseIf ArcNumber = 1 And Me.Points.Count - 1 = j Then
                        v.Add(Me.Points(j).Point)
                        ArcNumber = 1
                    End If
                    ' Skips Points(j+1), which the arc consumed as its through-node; changing the
                    ' For variable moves the loop on by two.
                    j += 1
                End If
            Next
            Return v
        End Function
        Public Function GenerateNodes() As List(Of MOD_RC_Slab.Node3D)
            ' Any error raised while building the path makes this return Nothing instead of
            ' throwing, so callers must handle a Nothing result.
            On Error GoTo L0
            Return Me.GenereratePathPointList()
L0:
            Return Nothing
        End Function

        ''' <summary>
        ''' Samples the circle through three plan points from pointSTART to pointEND on the side
        ''' passing pointMID, then inserts pointMID itself. Only alignment = 1 produces samples; any
        ''' other value returns just a clone of pointSTART. Z is interpolated linearly along the
        ''' samples, while the inserted pointMID keeps its own Z.
        ''' </summary>
        Shared Function ArcPoints(ByRef pointSTART As MOD_RC_Slab.Node3D, ByRef pointEND As MOD_RC_Slab.Node3D, ByRef pointMID As MOD_RC_Slab.Node3D, ByRef alignment As Integer, ByRef pointsMultiplier As Integer)
            'Shape Align = 0 (a=pointsstart, b=pointsend, c=pointmid
            Dim x1 As Double = pointSTART.X
            Dim y1 As Double = pointSTART.Y
            Dim x2 As Double = pointEND.X
            Dim y2 As Double = pointEND.Y
            Dim x3 As Double = pointMID.X
            Dim y3 As Double = pointMID.Y
            Dim PLANE_X As New List(Of Double)
            Dim PLANE_Y As New List(Of Double)
            Dim alignmentPoints As New List(Of MOD_RC_Slab.Node3D)
            If alignment = 1 Then ' Check alignment shape (clockwise or counter clockwise = 1)
                Dim a As Double = 2 * (x1 - x2)
                Dim b As Double = 2 * (y1 - y2)
                Dim c As Double = 2 * (x1 - x3)
                Dim d As Double = 2 * (y1 - y3)
                ' Find arc distance
                Dim f As Double = x1 ^ 2 - x2 ^ 2 + y1 ^ 2 - y2 ^ 2
                Dim g As Double = x1 ^ 2 - x3 ^ 2 + y1 ^ 2 - y3 ^ 2
                ' Subtracting the circle equation at the start from those at the end and mid gives
                ' a*X + b*Y = f and c*X + d*Y = g. This solves them by Cramer's rule for the centre.
                ' Collinear points give an infinite or NaN centre.
                Dim ARC_Y As Double = ((a * g - c * f) / (a * d - b * c))
                Dim ARC_X As Double = ((f * d - b * g) / (a * d - b * c))
                Dim ARC_R As Double = Math.Sqrt((x1 - ARC_X) ^ 2 + (y1 - ARC_Y) ^ 2)
                'Return Nothing and select the middle point
                If Double.IsNaN(ARC_R) Or Double.IsInfinity(ARC_R) Then
                    PLANE_X.Add(((x1 + x2) / 2))
                    PLANE_Y.Add(((y1 + y2) / 2))
                    Return Nothing
                End If
                ' Start, End, and Middle angles
                Dim START_angle As Double = Math.Atan2(y1 - ARC_Y, x1 - ARC_X)
                If START_angle < 0 Then
                    START_angle += 2 * Math.PI
                End If
                Dim END_angle As Double = Math.Atan2(y2 - ARC_Y, x2 - ARC_X)
                If END_angle < 0 Then
                    END_angle += 2 * Math.PI
                End If
                Dim MID_angle As Double = Math.Atan2(y3 - ARC_Y, x3 - ARC_X)
                If MID_angle < 0 Then
                    MID_angle += 2 * Math.PI
                End If
                '   Find lesser arc distance between start to end
                If (MID_angle > Math.Max(END_angle, START_angle) Or MID_angle < Math.Min(END_angle, START_angle)) Then
                    ' One interval per about 15 degrees of sweep, scaled by pointsMultiplier, with
                    ' at least 7; the sweep is turned into degrees using 3.14. Example: a
                    ' 90-degree sweep with multiplier 1 gives 6.003, rounded up to 7.
                    Dim ArcIntervals As Integer = Math.Max(7, Math.Ceiling((Math.PI * 2 - Math.Abs(END_angle - START_angle)) / 2 / 3.14 * 360 / 15 * pointsMultiplier))
                    For j = 1 To ArcIntervals
                        Dim InvertFlow As Double = 1
                        ' The wrapped sweep runs downward from the start when the end angle is the
                        ' larger one and upward otherwise; in the 350° to 10° example it climbs
                        ' from 350° to 370°.
                        If END_angle > START_angle Then
                            InvertFlow = -1
                        End If
                        Dim myAngle As Double = START_angle + InvertFlow * j / ArcIntervals * (2 * Math.PI - Math.Abs(END_angle - START_angle))
                        PLANE_X.Add(ARC_X + Math.Cos(myAngle) * ARC_R)
                        PLANE_Y.Add(ARC_Y + Math.Sin(myAngle) * ARC_R)
                    Next
                Else
                    Dim ArcIntervals As Integer = Math.Max(7, Math.Ceiling(Math.Abs(END_angle - START_angle) / 2 / 3.14 * 360 / 15 * pointsMultiplier))
                    ' Samples start at j = 1, so the start angle is not sampled here, and the last
                    ' one lands exactly on the end angle.
                    For j = 1 To ArcIntervals
                        ' The signed difference lets the direct case move up or down as needed.
                        Dim myAngle As Double = START_angle + j / ArcIntervals * (END_angle - START_angle)
                        PLANE_X.Add(ARC_X + Math.Cos(myAngle) * ARC_R)
                        PLANE_Y.Add(ARC_Y + Math.Sin(myAngle) * ARC_R)
                    Next
                End If
            End If
            ' Group Plane_X and Plane_Y to MyPoints
            Dim MyDistances As New List(Of Double)
            Dim ClosestIndex As Integer = -1
            Dim ClosestDistance As Double
            ' The start clone is entry 0 of both alignmentPoints and MyDistances, so sample j sits
            ' at index j + 1 in each.
            alignmentPoints.Add(pointSTART.Clone)
            MyDistances.Add(Node_DistancePlan(alignmentPoints(0), pointMID))
            ClosestDistance = MyDistances(0)
            ClosestIndex = 0
            For j As Integer = 0 To PLANE_X.Count - 1
                Dim MyZXY As New MOD_RC_Slab.Node3D()
                If j = PLANE_X.Count Then
                    MyZXY = pointEND.Clone
                Else
                    MyZXY.X = PLANE_X(j)
                    MyZXY.Y = PLANE_Y(j)
                End If
                ' Z runs from the start's Z on the first sample to the end's Z on the last.
                MyZXY.Z = pointSTART.Z + (pointEND.Z - pointSTART.Z) * j / (PLANE_X.Count - 1)
                MyDistances.Add(Node_DistancePlan(MyZXY, pointMID))
                If ClosestIndex < 0 Then
                    ClosestIndex = 0
                    ClosestDistance = MyDistances(0)
                Else
                    ' MyDistances(j) is the entry added before this pass, so the search covers the
                    ' start clone and every sample but the last.
                    If MyDistances(j) < ClosestDistance Then
                        ClosestIndex = j
                        ClosestDistance = MyDistances(j)
                    End If
                End If
                alignmentPoints.Add(MyZXY)
            Next
            'Apply centerpoint by polar coordinates
            If ClosestIndex > 0 Then
                Dim Dist1 As Double = (MyDistances(ClosestIndex - 1) + MyDistances(ClosestIndex))
                Dim Dist2 As Double = (MyDistances(ClosestIndex) + MyDistances(ClosestIndex + 1))
                If Dist1 > Dist2 Then
                    ClosestIndex = ClosestIndex + 1
                End If
                alignmentPoints.Insert(ClosestIndex, pointMID.Clone)
            End If
            Return alignmentPoints
        End Function
        ''' <summary>
        ''' Writes one GenName element with ID "List" holding each alignment, whose ID is its
        ''' position in L counted from 0; a Nothing list still writes the empty wrapper.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SubwayAlignment), Optional ByRef GenName As String = "SubwayAlignmentList")
            w.WriteStartElement(GenName)
            w.WriteAttributeString("ID", "List")
            If Not L Is Nothing Then
                Dim i As Integer = -1
                For Each v In L
                    i += 1
                    v.WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Writes each saved member as a child of one SubwayAlignment element. ReadXML matches
        ''' children by name, so order may change but each name here must keep its Case there.
        ''' Colour is stored as its ARGB integer; nested collections, StageManager and HYDsettings
        ''' write their own subtrees.
        ''' </summary>
        Public Overloads Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("SubwayAlignment")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("TAG", Me.TAG)
            w.WriteElementString("Multiplier", Me.Multiplier)
            w.WriteElementString("ArcNumber", Me.ArcNumber)
            AlignmentNode.WriteXMLlist(w, Me.Points, "Points")
            StationTemplate.WriteXMLlist(w, Me.Stations, "Stations")
            w.WriteElementString("MyColor", Me.MyColor.ToArgb)
            w.WriteElementString("IsLocked", Me.IsLocked)
            VerticalAlignmentCollection.WriteXMLlist(w, Me.VerticalProfiles, "VerticalProfiles")
            SubwayConstructionSection.WriteXMLlist(w, Me.ConstructionSections, "ConstructionSections")
            w.WriteElementString("GeoSectionTag", Me.GeoSectionTag)
            w.WriteElementString("IsExisting", Me.IsExisting)
            w.WriteElementString("Type", Me.TYPE)
            w.WriteElementString("ExamineDisplacements", Me.ExamineDisplacements)
            w.WriteElementString("UTILITY_SUBTYPE", Me.UTILITY_SUBTYPE)
            w.WriteElementString("DiameterDX", Me.DiameterDX)
            w.WriteElementString("DiameterDXdrilling", Me.DiameterDXdrilling)
            w.WriteElementString("MAT_TYPE", Me.MAT_TYPE)
            w.WriteElementString("PercentCondition", Me.PercentCondition)
            w.WriteElementString("DamageProfileTag", Me.DamageProfileTag)
            w.WriteElementString("SegmentTypLength", Me.SegmentTypLength)
            w.WriteElementString("TunnelConstructionType", Me.TunnelConstructionType)
            w.WriteElementString("TunnelPurpose", Me.TunnelPurpose)
            w.WriteElementString("OperationalProfileTag", Me.OperationalProfileTag)
            w.WriteElementString("YearsInService", Me.YearsInService)
            Me.StageManager.WriteToXML(w, "StageManager", "StageManager")
            Me.HYDsettings.WriteToXML(w, "HYDsettings", "HYDsettings")
            w.WriteElementString("UtilitySectionTag", Me.UtilitySectionTag)
            w.WriteElementString("DiameterBorePipe", Me.DiameterBorePipe)
            w.WriteElementString("UseVerticalProfiles", Me.UseVerticalProfiles)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns members from child elements by local name; unknown names are ignored and absent
        ''' ones leave the member as it was. Text is converted implicitly to each member's type, so
        ''' text that cannot be converted throws. Nested lists get the child nodes of their wrapper
        ''' element.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "Name"
                        Name = n.InnerText
                    Case "TAG"
                        TAG = n.InnerText
                    Case "Multiplier"
                        Multiplier = n.InnerText
                    Case "ArcNumber"
                        ArcNumber = n.InnerText
                    Case "Points"
                        AlignmentNode.ReadXMLlist(n.ChildNodes, Me.Points)
                    Case "Stations"
                        StationTemplate.ReadXMLlist(n.ChildNodes, Me.Stations)
                    Case "MyColor"
                        ' The stored ARGB integer is parsed first, then rebuilt into a colour.
                        Dim IntColor As Integer = n.InnerText
                        Me.MyColor = System.Drawing.Color.FromArgb(IntColor)
                    Case "IsLocked"
                        IsLocked = n.InnerText
                    Case "VerticalProfiles"
                        VerticalAlignmentCollection.ReadXMLlist(n.ChildNodes, Me.VerticalProfiles)
                    Case "ConstructionSections"
                        SubwayConstructionSection.ReadXMLlist(n.ChildNodes, Me.ConstructionSections)
                    Case "GeoSectionTag"
                        Me.GeoSectionTag = n.InnerText
                    Case "IsExisting"
                        Me.IsExisting = n.InnerText
                    Case "Type"
                        Me.TYPE = n.InnerText
                    Case "ExamineDisplacements"
                        Me.ExamineDisplacements = n.InnerText
                    Case "UTILITY_SUBTYPE"
                        Me.UTILITY_SUBTYPE = n.InnerText
                    Case "DiameterDX"
                        Me.DiameterDX = n.InnerText
                    Case "DiameterDXdrilling"
                        Me.DiameterDXdrilling = n.InnerText
                    Case "MAT_TYPE"
                        Me.MAT_TYPE = n.InnerText
                    Case "PercentCondition"
                        Me.PercentCondition = n.InnerText
                    Case "DamageProfileTag"
                        Me.DamageProfileTag = n.InnerText
                    Case "SegmentTypLength"
                        Me.SegmentTypLength = n.InnerText
                    Case "TunnelConstructionType"
                        Me.TunnelConstructionType = n.InnerText
                    Case "TunnelPurpose"
                        Me.TunnelPurpose = n.InnerText
                    Case "OperationalProfileTag"
                        Me.OperationalProfileTag = n.InnerText
                    Case "YearsInService"
                        Me.YearsInService = n.InnerText
                    Case "StageManager"
                        Me.StageManager.ReadXML(n.ChildNodes)
                    Case "HYDsettings"
                        Me.HYDsettings.ReadXML(n.ChildNodes)
                    Case "UtilitySectionTag"
                        Me.UtilitySectionTag = n.InnerText
                    Case "DiameterBorePipe"
                        Me.DiameterBorePipe = n.InnerText
                    Case "UseVerticalProfiles"
                        Me.UseVerticalProfiles = n.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Replaces the caller's list with a new one even when no SubwayAlignment children exist;
        ''' the ID attribute written by WriteXMLlist is not read back.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SubwayAlignment))
            L = New List(Of SubwayAlignment)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "SubwayAlignment"
                        Dim v As New SubwayAlignment
                        v.ReadXML(n.ChildNodes)
                        L.Add(v)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Hit-tests each alignment at (MyX, MyY) with MyDetect, selecting hits and deselecting the
        ''' rest, and returns the hit indexes. ChangeHasOccured is only set to True, when a flag
        ''' flips, so the caller must reset it beforehand. A Nothing or empty list returns Nothing
        ''' rather than an empty list.
        ''' </summary>
        Public Shared Function ListOfDetectedItems(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of SubwayAlignment), ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            Dim v As New List(Of Integer)
            For i = 0 To L.Count - 1
                If L(i).MyDetect.IsDetected(MyX, MyY) Then
                    'Add the detected item
                    If Not L(i).MyDetect.IsSelected Then
                        ChangeHasOccured = True
                    End If
                    L(i).MyDetect.IsSelected = True
                    v.Add(i)
                Else
                    If L(i).MyDetect.IsSelected Then
                        ChangeHasOccured = True
                    End If
                    L(i).MyDetect.IsSelected = False
                End If
            Next
            Return v
        End Function
        ''' <summary>
        ''' Same selection pass as ListOfDetectedItems but on MyDetect2d, so this selection state is
        ''' kept apart from the MyDetect one.
        ''' </summary>
        Public Shared Function ListOfDetectedItems2D(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of SubwayAlignment), ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            Dim v As New List(Of Integer)
            For i = 0 To L.Count - 1
                If L(i).MyDetect2d.IsDetected(MyX, MyY) Then
                    'Add the detected item
                    If Not L(i).MyDetect2d.IsSelected Then
                        ChangeHasOccured = True
                    End If
                    L(i).MyDetect2d.IsSelected = True
                    v.Add(i)
                Else
                    If L(i).MyDetect2d.IsSelected Then
                        ChangeHasOccured = True
                    End If
                    L(i).MyDetect2d.IsSelected = False
                End If
            Next
            Return v
        End Function
#Region "Utility Section Alignment Attributes"
        'Section Properties
#End Region
    End Class

End Module
