' Models a vertical profile as named collections of straight or single-curve segments, each
' bounded by two points that carry a station, ground elevation, depth and 3D position. Clone and
' XML read/write work level by level: each collection delegates to its segments and each segment
' to its points, and readers match child nodes by local name and skip any others. After points are
' edited, SetElevations must run before sampling. It resolves each segment's start and end Z from
' first to last, chaining connected starts to the previous end, and then recomputes line slopes.
' GetElevationPTAtX then asks every segment for a point at a station.
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_XML
Imports System.Xml


Module MOD_VerticalProfile

    ''' <summary>
    ''' Segment order matters: SetLineElevations chains each segment to its neighbours, and
    ''' GetNamePos reads the first and last segments.
    ''' </summary>
    Public Class VerticalAlignmentCollection
        Public Name As String
        Public Segment As New List(Of VerticalAlignmentLine)

        ''' <summary>
        ''' A Nothing input gives Nothing, not an empty list; each collection is rebuilt through
        ''' Clone, so the returned list and its collections are new objects.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of VerticalAlignmentCollection)) As List(Of VerticalAlignmentCollection)
            If L Is Nothing Then Return Nothing
            Dim mReturn As New List(Of VerticalAlignmentCollection)
            For Each oA As VerticalAlignmentCollection In L
                mReturn.Add(oA.Clone)
            Next
            Return mReturn
        End Function
        Public Function Clone() As VerticalAlignmentCollection
            Dim mReturn As New VerticalAlignmentCollection
            mReturn.Name = Me.Name
            For Each oS In Me.Segment
                mReturn.Segment.Add(oS.Clone)
            Next
            Return mReturn
        End Function
        ''' <summary>
        ''' A Nothing list still writes the empty wrapper element; each collection gets its
        ''' zero-based index as its ID, which ReadXMLlist does not read back.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of VerticalAlignmentCollection), Optional ByRef GENNAME As String = "VerticalAlignmentCollectionList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            If Not L Is Nothing Then
                Dim i As Integer = -1
                For Each a In L
                    i = i + 1
                    a.WriteToXML(w, CStr(i), "VerticalAlignmentCollection")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is always replaced by a new list, so an empty node list yields an empty list; only
        ''' nodes named VerticalAlignmentCollection become entries.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of VerticalAlignmentCollection))
            L = New List(Of VerticalAlignmentCollection)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "VerticalAlignmentCollection"
                        Dim c As New VerticalAlignmentCollection
                        c.ReadXML(w.ChildNodes)
                        L.Add(c)
                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "VerticalAlignmentCollection")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' Bracketed because Is is a keyword; starting at -1 makes the first segment ID "0".
            Dim [iS] As Integer = -1
            For Each s In Me.Segment
                [iS] += 1
                s.WriteToXML(w, CStr([iS]), "VerticalAlignmentLine")
            Next
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' Clearing first makes a read replace the segments rather than append to them; Name
            ' keeps its old value if no Name node is present.
            Me.Segment.Clear()
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "Name" : Me.Name = w.InnerText
                    Case "VerticalAlignmentLine"
                        Dim mNode As New VerticalAlignmentLine
                        mNode.ReadXML(w.ChildNodes)
                        Me.Segment.Add(mNode)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Rounds the first start station and the last end station to one decimal, e.g. 12.34 and
        ''' 99.96 give "ST: 12.3 to 100"; an empty collection gives "".
        ''' </summary>
        Public Function GetNamePos() As String
            If Me.Segment.Count = 0 Then Return ""
            Return "ST: " & Math.Round(Me.Segment.Item(0).PT1.STATION, 1) & " to " & Math.Round(Me.Segment.Item(Me.Segment.Count - 1).PT2.STATION, 1)
        End Function
        Public Sub SetElevations()
            VerticalAlignmentLine.SetLineElevations(Me.Segment)
        End Sub
        ''' <summary>
        ''' A station where one segment ends and the next begins at the same station matches both,
        ''' since the bounds are inclusive, so two points come back; no match returns Nothing rather
        ''' than an empty list.
        ''' </summary>
        Public Function GetElevationPTAtX(ByRef MyX As Double) As List(Of VerticalAlingmentPT)
            Dim mReturn As New List(Of VerticalAlingmentPT)
            For Each oS In Me.Segment
                Dim oPT = oS.GetElevationAtStation(MyX)
                If Not oPT Is Nothing Then mReturn.Add(oPT)
            Next
            If mReturn.Count = 0 Then Return Nothing
            Return mReturn
        End Function

    End Class


    Public Class VerticalAlignmentLine
        ''' <summary>
        ''' When True, SetLineElevations overwrites PT1's Z with the previous segment's PT2 Z, after
        ''' any depth-based start has been computed.
        ''' </summary>
        Public StartIsConnectedToPrevious As Boolean = True
        ''' <summary>
        ''' TYPE_ELEV keeps the stored Z; TYPE_DEPTH derives Z as GroundEL minus Depth.
        ''' </summary>
        Public TYPE_Z As Integer
        Public Const TYPE_ELEV As Integer = 0
        Public Const TYPE_DEPTH As Integer = 1
        Public PT1 As New VerticalAlingmentPT
        Public PT2 As New VerticalAlingmentPT
        ''' <summary>
        ''' Selects how PT2's Z is found: stored or depth-based, from SLOPE_PERCENT, or taken from
        ''' the next segment's start.
        ''' </summary>
        Public END_PT_DEFINITION As Integer 'end point
        Public Const END_PT_USE_POINT As Integer = 0
        Public Const END_PT_USE_SLOPE As Integer = 1
        Public Const END_PT_USE_NEXT_PT As Integer = 2
        ''' <summary>
        ''' Rise per 100 units of station; it is an input for the slope and next-point modes, and
        ''' ComputeSlope overwrites it for lines in the other modes.
        ''' </summary>
        Public SLOPE_PERCENT As Double = 0
        'general
        Public TYPE_GENERAL As Integer = 0
        Public Const TYPE_GENERAL_LINE As Integer = 0
        Public Const TYPE_CURVE_SINGLE As Integer = 1
        Public Const GENERAL_PROFILE_LINE As Integer = TYPE_GENERAL_LINE, GENERAL_PROFILE_CURVE As Integer = TYPE_CURVE_SINGLE
        ''' <summary>
        ''' Only read for TYPE_CURVE_SINGLE.
        ''' </summary>
        Public Radius As Double = 0
        Public Function Clone() As VerticalAlignmentLine
            Dim mReturn As New VerticalAlignmentLine
            mReturn.StartIsConnectedToPrevious = Me.StartIsConnectedToPrevious
            mReturn.TYPE_Z = Me.TYPE_Z
            mReturn.PT1 = Me.PT1.Clone
            mReturn.PT2 = Me.PT2.Clone
            mReturn.END_PT_DEFINITION = Me.END_PT_DEFINITION
            mReturn.SLOPE_PERCENT = Me.SLOPE_PERCENT
            mReturn.Radius = Me.Radius
            mReturn.TYPE_GENERAL = Me.TYPE_GENERAL
            Return mReturn
        End Function
        ''' <summary>
        ''' Numbers and Booleans are turned into text implicitly here and parsed back with CBool,
        ''' CInt and CDbl in ReadXML, so both directions use Visual Basic's culture-aware
        ''' conversions.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "VerticalAlignmentLine")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("StartIsConnectedToPrevious", StartIsConnectedToPrevious)
            w.WriteElementString("TYPE_Z", TYPE_Z)
            w.WriteElementString("END_PT_DEFINITION", END_PT_DEFINITION)
            w.WriteElementString("SLOPE_PERCENT", SLOPE_PERCENT)
            PT1.WriteToXML(w, "PT1", "PT1")
            PT2.WriteToXML(w, "PT2", "PT2")
            w.WriteElementString("TYPE_GENERAL", TYPE_GENERAL)
            w.WriteElementString("Radius", Radius)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields are not reset, so a missing element leaves its current value; text that cannot be
        ''' converted makes the CBool, CInt or CDbl call throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "StartIsConnectedToPrevious" : StartIsConnectedToPrevious = CBool(w.InnerText)
                    Case "TYPE_Z" : TYPE_Z = CInt(w.InnerText)
                    Case "END_PT_DEFINITION" : END_PT_DEFINITION = CInt(w.InnerText)
                    Case "SLOPE_PERCENT" : SLOPE_PERCENT = CDbl(w.InnerText)
                    Case "PT1" : PT1.ReadXML(w.ChildNodes)
                    Case "PT2" : PT2.ReadXML(w.ChildNodes)
                    Case "TYPE_GENERAL" : TYPE_GENERAL = CInt(w.InnerText)
                    Case "Radius" : Radius = CDbl(w.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Per segment, the start is resolved first, then overridden by the previous end if
        ''' connected, then the end is resolved, possibly from the next segment's start. Slopes are
        ''' computed only in a second pass, once every Z is known.
        ''' </summary>
        Public Shared Sub SetLineElevations(ByRef L As List(Of VerticalAlignmentLine))
            For i = 0 To L.Count - 1
                '(first segment to last segment)x(start to end points)
                L(i).SetElevationsStart()
                If i > 0 Then
                    If L(i).StartIsConnectedToPrevious Then
                        L.Item(i).PT1.POS.Z = L(i - 1).PT2.POS.Z
                    End If
                End If
                ' Only non-last segments receive a neighbour, so END_PT_USE_NEXT_PT on the last
                ' segment keeps its slope-based end.
                If i < L.Count - 1 Then
                    L(i).SetElevationsEnd(L(i + 1)) 'actual point end
                Else
                    L(i).SetElevationsEnd() 'actual point end
                End If
            Next
            For Each oL In L
                oL.ComputeSlope()
            Next
        End Sub
        ''' <summary>
        ''' Example for TYPE_DEPTH: GroundEL 105 and Depth 3 give a Z of 102. Any other TYPE_Z
        ''' leaves Z unchanged.
        ''' </summary>
        Public Sub SetElevationsStart()
            Select Case TYPE_Z
                Case Is = TYPE_ELEV
                    'do nothing
                Case Is = TYPE_DEPTH
                    Me.PT1.POS.Z = Me.PT1.GroundEL - Me.PT1.Depth
            End Select
        End Sub
        ''' <summary>
        ''' Same as the overload above, but the ground elevation comes from the caller instead of
        ''' PT1.GroundEL.
        ''' </summary>
        Public Sub SetElevationsStart(ByRef GroundEL As Double)
            Select Case TYPE_Z
                Case Is = TYPE_ELEV
                    'do nothing
                Case Is = TYPE_DEPTH
                    Me.PT1.POS.Z = GroundEL - Me.PT1.Depth
            End Select
        End Sub
        Public Sub SetElevationsEnd(Optional ByRef oStartPT As VerticalAlignmentLine = Nothing)
            Select Case END_PT_DEFINITION
                Case Is = END_PT_USE_POINT
                    Select Case TYPE_Z
                        Case Is = TYPE_ELEV
                            'do nothing
                        Case Is = TYPE_DEPTH
                            Me.PT2.POS.Z = Me.PT2.GroundEL - Me.PT2.Depth
                    End Select
                Case Is = END_PT_USE_SLOPE
                    ' Example: PT1 Z 100, slope 2, stations 0 to 50 give 100 + 2 * 50 / 100 = 101.
                    Me.PT2.POS.Z = Me.PT1.POS.Z + Me.SLOPE_PERCENT * (Me.PT2.STATION - Me.PT1.STATION) / 100
                ' The slope-based value stands only when there is no next segment. Otherwise the
                ' next segment's start is resolved from its own TYPE_Z and copied here, so both
                ' segments share that elevation.
                Case Is = END_PT_USE_NEXT_PT 'define relative to other point
                    Me.PT2.POS.Z = Me.PT1.POS.Z + Me.SLOPE_PERCENT * (Me.PT2.STATION - Me.PT1.STATION) / 100
                    If Not oStartPT Is Nothing Then
                        oStartPT.SetElevationsStart()
                        Me.PT2.POS.Z = oStartPT.PT1.POS.Z
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Slope-defined segments keep the entered slope, and curves keep theirs. For a line, Z 100
        ''' to 101.5 over stations 0 to 50 gives 3. Equal stations give an infinite or NaN result
        ''' rather than an exception, because this is Double division.
        ''' </summary>
        Public Sub ComputeSlope()
            If Me.END_PT_DEFINITION = END_PT_USE_SLOPE Then Exit Sub
            If Me.TYPE_GENERAL = TYPE_GENERAL_LINE Then
                Me.SLOPE_PERCENT = (Me.PT2.POS.Z - Me.PT1.POS.Z) * 100 / (Me.PT2.STATION - Me.PT1.STATION)
            End If
        End Sub
        ''' <summary>
        ''' Bounds are inclusive. X and Y are always interpolated by station between the end
        ''' positions, whatever the segment type, and Z comes from GetElevationAtStationBase.
        ''' </summary>
        Public Function GetElevationAtStation(ByRef MyX As Double) As VerticalAlingmentPT
            If MyX < Me.PT1.STATION Then Return Nothing
            If MyX > Me.PT2.STATION Then Return Nothing
            Dim mReturn As New VerticalAlingmentPT
            mReturn.STATION = MyX
            mReturn.POS.Z = GetElevationAtStationBase(MyX)
            mReturn.POS.X = Mod_Math.Find_VALinBetweenX(MyX, Me.PT1.STATION, Me.PT1.POS.X, Me.PT2.STATION, Me.PT2.POS.X)
            mReturn.POS.Y = Mod_Math.Find_VALinBetweenX(MyX, Me.PT1.STATION, Me.PT1.POS.Y, Me.PT2.STATION, Me.PT2.POS.Y)
            Return mReturn
        End Function
        Public Function GetElevationAtStationBase(ByRef MyX As Double) As Double
            Select Case Me.TYPE_GENERAL
                Case Is = TYPE_GENERAL_LINE
                    Return Find_VALinBetweenX(MyX, Me.PT1.STATION, Me.PT1.POS.Z, Me.PT2.STATION, Me.PT2.POS.Z)
                ' The arc is a circle tangent at PT1 to the point's own SLOPE_PERCENT, not the
                ' segment's, with its centre a radius away along the perpendicular.
                Case Is = TYPE_CURVE_SINGLE
                    If Me.Radius > 0 Then
                        ' The station span must fit within the diameter, or the straight-line
                        ' fallback below is used.
                        If Math.Abs(PT2.STATION - PT1.STATION) <= Me.Radius * 2 Then 'safe check
                            ' Example: PT1 at station 0, Z 100, slope 0, Radius 100 puts the
                            ' centre at (0, 200). At station 60, Asin(0.6) has cosine 0.8, so Z =
                            ' 200 - 80 = 120.
                            Dim alpha = Math.Atan(PT1.SLOPE_PERCENT / 100)
                            alpha = alpha + Math.PI / 2
                            Dim oPTC As New Node3D
                            oPTC.X = PT1.STATION + Me.Radius * Math.Cos(alpha)
                            oPTC.Z = PT1.POS.Z + Me.Radius * Math.Sin(alpha)

                            Dim MyZ As Double
                            Dim tdeltaZNEWPT As Double = Math.Asin((MyX - oPTC.X) / Me.Radius)
                            If oPTC.Z > PT1.POS.Z Then
                                MyZ = oPTC.Z - Me.Radius * Math.Abs(Math.Cos(tdeltaZNEWPT))
                            Else
                                MyZ = oPTC.Z + Me.Radius * Math.Abs(Math.Cos(tdeltaZNEWPT))
                            End If
                            ' NaN occurs when MyX is more than one radius from the centre station,
                            ' because Asin then gets a value outside -1 to 1.
                            If Not Double.IsNaN(MyZ) Then Return MyZ
                        End If
                    End If
                    ' Falls back to a straight line when the radius is not positive, the station
                    ' span exceeds the diameter, or the station lies beyond the circle's reach.
                    Return Find_VALinBetweenX(MyX, Me.PT1.STATION, Me.PT1.POS.Z, Me.PT2.STATION, Me.PT2.POS.Z)
            End Select
            ' Reached only for a TYPE_GENERAL that is neither line nor single curve.
            Return 0
        End Function


    End Class
    ''' <summary>
    ''' Depth and GroundEL matter only for TYPE_DEPTH segments; SLOPE_PERCENT here sets the start
    ''' tangent of a single curve.
    ''' </summary>
    Public Class VerticalAlingmentPT
        Public Depth As Double
        Public STATION As Double
        Public SLOPE_PERCENT As Double
        Public GroundEL As Double
        Public POS As New Node3D
        Public Function Clone() As VerticalAlingmentPT
            Dim mReturn As New VerticalAlingmentPT
            mReturn.Depth = Me.Depth
            mReturn.STATION = Me.STATION
            mReturn.SLOPE_PERCENT = Me.SLOPE_PERCENT
            mReturn.GroundEL = Me.GroundEL
            mReturn.POS = Me.POS.Clone
            Return mReturn
        End Function
        ''' <summary>
        ''' The position is written by WriteNode3DToXML, and ReadXML finds it again by the local
        ''' name POS.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "VerticalAlignmentPT")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Depth", Depth)
            w.WriteElementString("STATION", STATION)
            w.WriteElementString("SLOPE_PERCENT", SLOPE_PERCENT)
            w.WriteElementString("GroundEL", GroundEL)
            WriteNode3DToXML(w, POS, "POS", "PT")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' As with segments, fields missing from the XML keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "Depth" : Depth = CDbl(w.InnerText)
                    Case "STATION" : STATION = CDbl(w.InnerText)
                    Case "SLOPE_PERCENT" : SLOPE_PERCENT = CDbl(w.InnerText)
                    Case "GroundEL" : GroundEL = CDbl(w.InnerText)
                    Case "POS" : ReadNode3DFromXML(w, POS)
                End Select
            Next
        End Sub
    End Class


End Module
