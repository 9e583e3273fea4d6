' Loads station template settings from XML, rebuilds the template outline for rectangle or circle
' shapes, and derives perimeter, area, path crossings, a closed polyline and rigid moves from its
' nodes. SubwayConstructionSection holds a named construction type over the whole alignment or a
' station range, and can be written to XML, read back, cloned and tested against a station. Option
' Strict Off lets XML InnerText strings be assigned straight to numeric, Boolean and integer
' fields through implicit conversion, so text that cannot convert fails at run time.
Option Strict Off
Option Explicit On

Imports HelixPile.MOD_RC_Slab
Partial Module MOD_SubwayAlignment


    Partial Public Class StationTemplate

        ''' <summary>
        ''' Each child is matched by its local name; unknown names are skipped, and fields with no
        ''' element keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            Dim W As Xml.XmlNode

            For Each W In wl
                Dim GENNAME As String = W.LocalName
                Select Case GENNAME
                    Case "Name" : Name = W.InnerText
                    Case "Multiplier" : Multiplier = W.InnerText
                    Case "Azimuth" : Azimuth = W.InnerText
                    Case "AngleFromX" : AngleFromX = W.InnerText
                    Case "PointOfRef" : Call ReadNode3DFromXML(W, PointOfRef)
                    ' Points is rebuilt from the children of this element by
                    ' AlignmentNode.ReadXMLlist.
                    Case "Points" : Dim TMPL As Xml.XmlNodeList = W.ChildNodes
                        Call AlignmentNode.ReadXMLlist(TMPL, Points)
                    Case "Depth" : Depth = W.InnerText
                    Case "Width" : width = W.InnerText
                    Case "Length" : Length = W.InnerText
                    Case "ArcNumber" : ArcNumber = W.InnerText 'so far unused
                    Case "Radius" : Radius = W.InnerText


                    ' The colour is stored as one packed ARGB integer, which FromArgb splits into
                    ' its alpha, red, green and blue bytes.
                    Case "MyColor" : Dim iCol As Integer = W.InnerText
                        MyColor = System.Drawing.Color.FromArgb(iCol)
                    Case "TUNNEL_SECTION_TAG" : TUNNEL_SECTION_TAG = W.InnerText
                    Case "CONSTRUCTION_TYPE" : CONSTRUCTION_TYPE = W.InnerText
                    Case "WALL_SECTION_TAG" : WALL_SECTION_TAG = W.InnerText
                    Case "EL_BASE" : EL_BASE = W.InnerText
                    Case "GENERAL_SHAPE_TYPE" : GENERAL_SHAPE_TYPE = W.InnerText
                    Case "RelationshipToTunnelingWorks" : RelationToTunnelingWorks = W.InnerText

                    Case "WallEmbedUserRock" : WallEmbedUserRock = W.InnerText

                    Case "SupportElMode" : SupportElMode = W.InnerText
                    Case "SupportELS" : Call ReadDoubleListFromXML(W, SupportELS)
                    Case "SupportDepths" : Call ReadDoubleListFromXML(W, SupportDepths)

                    Case "ExcavateToCloseRock" : ExcavateToCloseRock = W.InnerText
                    Case "TopElevation" : TopElevation = W.InnerText

                    Case "WaterElevation" : WaterElevation = W.InnerText

                    Case "WallTypeMode" : WallTypeMode = W.InnerText
                    Case "WallTypeUser" : WallTypeUser = W.InnerText
                    Case "LocationIsFixed" : LocationIsFixed = W.InnerText

                End Select
            Next
        End Sub
        ''' <summary>
        ''' L is replaced by a new list, so anything it held before is dropped. Each
        ''' StationRoadRefList element becomes one inner integer list, in document order, and other
        ''' elements are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlistRoadRef(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of List(Of Integer)))
            L = New List(Of List(Of Integer))
            Dim w As Xml.XmlNode
            For Each w In wl
                Dim myName As String = w.LocalName
                Select Case myName
                    Case "StationRoadRefList" : Dim tmp As New List(Of Integer)
                        ReadIntegerListFromXML(w, tmp)
                        L.Add(tmp)
                End Select

            Next
        End Sub

        ''' <summary>
        ''' L is replaced by a new list. Each StationTemplate element becomes a new template filled
        ''' by ReadXML from that element's children.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of StationTemplate))
            L = New List(Of StationTemplate)
            Dim w As Xml.XmlNode
            For Each w In wl
                Dim myName As String = w.LocalName
                Select Case myName
                    Case "StationTemplate" : Dim tmp As New StationTemplate
                        tmp.ReadXML(w.ChildNodes)
                        L.Add(tmp)
                End Select

            Next
        End Sub


        ''' <summary>
        ''' For types 0 and 1, Points is emptied before the builder runs, so the outline comes only
        ''' from Length and width or from Radius. Type 2 and any other value leave Points as they
        ''' are, for example as read from XML.
        ''' </summary>
        Public Sub RegeneratePoints()
            Select Case GENERAL_SHAPE_TYPE
                Case 0 ' lockagon utility
                    Points.Clear()
                    Me.addRectangle(Length, width)
                Case 1 ' circle
                    Points.Clear()
                    Me.AddCircle(Radius)
                Case 2
                Case Else : Exit Sub
            End Select


        End Sub

        ''' <summary>
        ''' Sums plan distances over consecutive node pairs from GenerateNodes. No segment from the
        ''' last node back to the first is added here. For nodes (0,0), (4,0) and (4,3) the result
        ''' is 4 + 3 = 7. A single node gives 0 because the loop does not run.
        ''' </summary>
        Public Function ReturnPerimeterLength() As Double

            Dim N As List(Of MOD_RC_Slab.Node3D) = GenerateNodes()
            If N Is Nothing Then Return 0
            If N.Count < 1 Then Return 0

            Dim out As Double
            For i As Integer = 0 To N.Count - 2
                out += Node_DistancePlan(N(i), N(i + 1))

            Next

            Return out
        End Function
        ''' <summary>
        ''' Area comes from Region_Area over the generated nodes. A Nothing node list returns 0.
        ''' </summary>
        Public Function ReturnArea() As Double


            Dim N As List(Of MOD_RC_Slab.Node3D) = GenerateNodes()
            If N Is Nothing Then Return 0

            Return Region_Area(N, True)

        End Function

        ''' <summary>
        ''' Each consecutive node pair is treated as one segment and intersected with path P. The
        ''' hits are gathered in segment order, and segments with no hits add nothing.
        ''' </summary>
        Public Function IntersectionPointsWithPath(ByRef P As List(Of Node3D)) As List(Of Node3D)
            Dim OUT As New List(Of Node3D)
            Dim MYTMP As New List(Of MOD_RC_Slab.Node3D)

            Dim N As List(Of MOD_RC_Slab.Node3D) = GenerateNodes()
            For i As Integer = 0 To N.Count - 2

                MYTMP = Path3D_Segment_Intersect_List(P, N(i), N(i + 1))
                If MYTMP IsNot Nothing Then
                    If MYTMP.Count > 0 Then
                        OUT.AddRange(MYTMP)
                    End If

                End If

            Next

            Return OUT

        End Function

        ''' <summary>
        ''' Reads Points directly rather than GenerateNodes, adding one vertex per point.
        ''' </summary>
        Public Function GenerateSpolyline() As CalnotoCad.sPolylineType
            Dim OUT As New CalnotoCad.sPolylineType

            ' Marking the polyline closed joins the last vertex to the first without repeating a
            ' vertex.
            OUT.closed = True
            For Each N As AlignmentNode In Points
                Call OUT.addVertex(New CalnotoCad.sPolylineVertexType(N.Point.X, N.Point.Y, N.Point.Z))
            Next
            Return OUT
        End Function


        ''' <summary>
        ''' The reference point, when present, and every outline point shift by the same offsets, so
        ''' the shape and its reference stay aligned.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            If PointOfRef IsNot Nothing Then
                Call PointOfRef.Move(DX, DY, DZ)

            End If
            For Each p As AlignmentNode In Points
                Call p.Point.Move(DX, DY, DZ)
            Next
        End Sub

    End Class
    Partial Public Class SubwayConstructionSection


        Public NAME As String
        ''' <summary>
        ''' Takes STATION_DEF_WHOLE_ALIGNMENT or STATION_DEF_SPECIFIED_PTS. STATION1 and STATION2
        ''' matter only for the second.
        ''' </summary>
        Public STATION_DEF As Integer = 0
        Public Const STATION_DEF_WHOLE_ALIGNMENT As Integer = 0
        Public Const STATION_DEF_SPECIFIED_PTS As Integer = 1
        Public STATION1 As Double ' MY X
        Public STATION2 As Double
        ''' <summary>
        ''' Takes one of the TYPE_ constants below. GetQuickDescription gives a label only for these
        ''' values.
        ''' </summary>
        Public TYPE As Integer
        Public Const TYPE_SINGLE_TUNNEL As Integer = 0
        Public Const TYPE_DOUBLE_TUNNEL As Integer = 1
        Public Const TYPE_SOE_OPEN As Integer = 2
        Public Const TYPE_SOE_CUT_COVER As Integer = 3
        Public Const TYPE_OPEN_CUT As Integer = 4
        Public Const TYPE_UTILITY As Integer = 5
        Public TUNNEL_SECTION_TAG As String
        Public WALL_SECTION_TAG As String
        ''' <summary>
        ''' Defaults to struts. The value is one of the SOE_SUPPORT constants that follow.
        ''' </summary>
        Public SOE_SUPPORT_TYPE As Integer = SOE_SUPPORT_STRUTS
        Public Const SOE_SUPPORT_STRUTS As Integer = 0
        Public Const SOE_SUPPORTS_ANCHORS As Integer = 1
        Public Const SOE_SUPPORTS_SLABS As Integer = 2
        ''' <summary>
        ''' This spelling is also the XML element name in WriteToXML and ReadXML, so renaming it
        ''' breaks reading of saved files.
        ''' </summary>
        Public ClearananceDoubleTunnels As Double = 10
        Public RailLinesPerTunnel As Integer = 1
        Public TwoDirectional As Boolean = False


        ''' <summary>
        ''' NAME "A" with STATION_DEF 1 over 100.12345 to 250 and TYPE 1 gives "A: From ST. 100.123
        ''' to 250,  Double Tunnel". The space that starts each type label follows the ", ". An
        ''' unknown TYPE leaves a trailing ", ".
        ''' </summary>
        Public Function GetQuickDescription() As String
            Dim out As String = NAME
            Select Case STATION_DEF
                Case STATION_DEF_WHOLE_ALIGNMENT : out &= ": All alignment"
                Case STATION_DEF_SPECIFIED_PTS : out &= ": From ST. " & Math.Round(STATION1, 3) & " to " & Math.Round(STATION2, 3)
            End Select
            Dim MyType As String = ""

            Select Case TYPE
                Case TYPE_SINGLE_TUNNEL : MyType = " Single Tunnel"
                Case TYPE_DOUBLE_TUNNEL : MyType = " Double Tunnel"
                Case TYPE_SOE_OPEN : MyType = " Supported Cut"
                Case TYPE_SOE_CUT_COVER : MyType = " Cut & Cover Tunnel"
                Case TYPE_OPEN_CUT : MyType = " Open cut"
                Case TYPE_UTILITY : MyType = " utility"
            End Select

            out &= ", " & MyType

            Return out
        End Function

        ''' <summary>
        ''' Writes one wrapper element with ID attribute "List". Each section's ID is its zero-based
        ''' position in L. A Nothing list still writes an empty wrapper.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SubwayConstructionSection), Optional ByRef GENNAME As String = "SubwayConstructionSectionList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")

            Dim Q As Integer
            If L IsNot Nothing Then
                Q = -1
                For Each S As SubwayConstructionSection In L
                    Q = Q + 1
                    S.WriteToXML(w, Q, "SubwayConstructionSection")
                Next
            End If

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' L is replaced by a new list. Only SubwayConstructionSection elements are read, each into
        ''' a fresh section.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SubwayConstructionSection))
            L = New List(Of SubwayConstructionSection)
            Dim w As Xml.XmlNode
            For Each w In wn
                Dim GENNAME As String = w.LocalName
                Select Case GENNAME
                    Case "SubwayConstructionSection" : Dim T As New SubwayConstructionSection
                        T.ReadXML(w.ChildNodes)
                        L.Add(T)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' A Nothing list gives Nothing rather than an empty list. Otherwise each entry is copied
        ''' through Clone.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SubwayConstructionSection)) As List(Of SubwayConstructionSection)
            If L Is Nothing Then Return Nothing
            Dim OUT As New List(Of SubwayConstructionSection)
            For Each w As SubwayConstructionSection In L
                OUT.Add(w.Clone)
            Next
            Return OUT
        End Function
        ''' <summary>
        ''' Copies the same fields that WriteToXML saves. A new field must be added here, in
        ''' WriteToXML and in ReadXML to survive both copying and saving.
        ''' </summary>
        Public Function Clone() As SubwayConstructionSection
            Dim OUT As New SubwayConstructionSection
            OUT.NAME = NAME
            OUT.STATION_DEF = STATION_DEF
            OUT.STATION1 = STATION1
            OUT.STATION2 = STATION2
            OUT.TYPE = TYPE
            OUT.TUNNEL_SECTION_TAG = TUNNEL_SECTION_TAG
            OUT.WALL_SECTION_TAG = WALL_SECTION_TAG
            OUT.SOE_SUPPORT_TYPE = SOE_SUPPORT_TYPE
            OUT.ClearananceDoubleTunnels = ClearananceDoubleTunnels
            OUT.RailLinesPerTunnel = RailLinesPerTunnel
            OUT.TwoDirectional = TwoDirectional

            Return OUT
        End Function
        ''' <summary>
        ''' Each value is written as element text through implicit conversion, and Booleans become
        ''' "True" or "False". Element names must match the case labels in ReadXML to be read back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SubwayConstructionSection")

            w.WriteStartElement(GENNAME)

            ' ReadXML has no case for ID, so this index is ignored when the file is loaded.
            w.WriteElementString("ID", ID)

            w.WriteElementString("NAME", NAME)

            w.WriteElementString("STATION_DEF", STATION_DEF)

            w.WriteElementString("STATION1", STATION1)

            w.WriteElementString("STATION2", STATION2)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("TUNNEL_SECTION_TAG", TUNNEL_SECTION_TAG)

            w.WriteElementString("WALL_SECTION_TAG", WALL_SECTION_TAG)

            w.WriteElementString("SOE_SUPPORT_TYPE", SOE_SUPPORT_TYPE)

            w.WriteElementString("ClearananceDoubleTunnels", ClearananceDoubleTunnels)

            w.WriteElementString("RailLinesPerTunnel", RailLinesPerTunnel)


            w.WriteElementString("TwoDirectional", TwoDirectional)



            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Fields without a matching element keep their current or default values. Text is
        ''' converted back implicitly into each field's type.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            Dim W As Xml.XmlNode
            For Each W In wn
                Dim GENNAME As String = W.LocalName
                Select Case GENNAME

                    Case "NAME" : NAME = W.InnerText
                    Case "STATION_DEF" : STATION_DEF = W.InnerText
                    Case "STATION1" : STATION1 = W.InnerText

                    Case "STATION2" : STATION2 = W.InnerText
                    Case "TYPE" : TYPE = W.InnerText
                    Case "TUNNEL_SECTION_TAG" : TUNNEL_SECTION_TAG = W.InnerText
                    Case "WALL_SECTION_TAG" : WALL_SECTION_TAG = W.InnerText

                    Case "SOE_SUPPORT_TYPE" : SOE_SUPPORT_TYPE = W.InnerText
                    Case "ClearananceDoubleTunnels" : ClearananceDoubleTunnels = W.InnerText

                    Case "RailLinesPerTunnel" : RailLinesPerTunnel = W.InnerText
                    Case "TwoDirectional" : TwoDirectional = W.InnerText

                End Select
            Next

        End Sub


        ''' <summary>
        ''' Mode 0 applies at every station. Mode 1 uses an inclusive range: with STATION1 100 and
        ''' STATION2 200, stations 100 and 200 return True and 200.1 returns False. A range where
        ''' STATION1 exceeds STATION2 never matches, and any other mode returns False.
        ''' </summary>
        Public Function IsApplicableAtStation(ByRef MyX As Double) As Boolean
            Select Case STATION_DEF
                Case 0 : Return True
                Case 1
                    If MyX >= STATION1 And MyX <= STATION2 Then Return True
            End Select
            Return False
        End Function
    End Class

End Module
