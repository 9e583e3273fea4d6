''' <summary>
''' Describes and stores links between sensors and the supports or structures they measure.
''' SensorToSupportConnector names the linked item by TYPE and ITEM_TAG and holds a list of
''' SensorLocationConnection entries. Each entry carries a sensor tag, a channel index and a point
''' N3. Both classes copy themselves field by field and write or read themselves as XML elements.
''' Each element carries a numeric ID attribute, and readers rebuild lists from child elements
''' matched by LocalName.
''' </summary>
Module MOD_Sensors_To_Supports
    Public Class SensorToSupportConnector
        ''' <summary>
        ''' Codes 0 to 4 are 3D item kinds and codes from 1000 up are 2D kinds; the support
        ''' calculator handles only codes 0, 1 and 2.
        ''' </summary>
        Public TYPE As Integer
        Public Const TYPE_ANCHOR As Integer = 0
        Public Const TYPE_STRUT As Integer = 1
        Public Const TYPE_WALESEG As Integer = 2
        Public Const TYPE_EXT_STRUCTURE As Integer = 3
        Public Const TYPE_TUNNEL_SEGMENT As Integer = 4

        Public Const TYPE_NOT_CONNECTED_2D As Integer = 1000
        Public Const TYPE_WALL_2D As Integer = 1001
        Public Const TYPE_SUPPORT_2D As Integer = 1002
        Public Const TYPE_WALLELEMENT As Integer = 1003
        Public Const TYPE_SUPPORTELEMENT As Integer = 1004
        Public Const TYPE_TUNNEL_INSTANCE As Integer = 1005

        ''' <summary>
        ''' Looked up against the project's anchors, struts or wale segments to find the linked
        ''' item.
        ''' </summary>
        Public ITEM_TAG As String
        Public ITEM_NAME As String
        Public SiteID As String
        Public SENSOR_CONNECT As New List(Of SensorLocationConnection)
        Public CALC_TYPE As Integer
        Public Const CALC_TYPE_INDIVIDUAL As Integer = 0
        Public Const CALC_TYPE_AVERAGE As Integer = 1
        Public Const CALC_TYPE_PARTIAL_FACTOR As Integer = 2

        Public Function Clone() As SensorToSupportConnector
            Clone = New SensorToSupportConnector
            Clone.TYPE = Me.TYPE
            Clone.SiteID = Me.SiteID
            Clone.ITEM_NAME = Me.ITEM_NAME
            Clone.ITEM_TAG = Me.ITEM_TAG
            Clone.CALC_TYPE = Me.CALC_TYPE
            ' The connection list is copied entry by entry, so editing the clone's connections
            ' leaves this object's entries untouched; a Nothing list stays Nothing.
            Clone.SENSOR_CONNECT = SensorLocationConnection.CloneList(Me.SENSOR_CONNECT)


        End Function


        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SensorToSupportConnector")
            w.WriteAttributeString("ID", ID)
            ' TYPE and CALC_TYPE are integers converted to text for WriteElementString, and
            ' ReadXML turns them back with CInt.
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("ITEM_TAG", ITEM_TAG)
            w.WriteElementString("SiteID", SiteID)
            w.WriteElementString("CALC_TYPE", CALC_TYPE)
            w.WriteElementString("ITEM_NAME", ITEM_NAME)
            SensorLocationConnection.WriteListToXML(w, SENSOR_CONNECT, "SENSOR_CONNECT", "List")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)

            ' Elements with unknown names are ignored, and fields with no element keep their
            ' current values. A non-numeric TYPE or CALC_TYPE makes CInt throw.
            For Each w As System.Xml.XmlNode In wl

                Select Case w.LocalName
                    Case "TYPE"
                        TYPE = CInt(w.InnerText)
                    Case "ITEM_TAG"
                        ITEM_TAG = w.InnerText
                    Case "ITEM_NAME"
                        ITEM_NAME = w.InnerText
                    Case "SiteID"
                        SiteID = w.InnerText
                    Case "CALC_TYPE"
                        CALC_TYPE = CInt(w.InnerText)
                    Case "SENSOR_CONNECT"
                        SensorLocationConnection.ReadXMLlist(w.ChildNodes, SENSOR_CONNECT)

                End Select


            Next
        End Sub
        Public Shared Sub WriteListToXML(ByRef w As Xml.XmlWriter, ByRef L As List(Of SensorToSupportConnector), ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' IDs start at 0 and rise by one per connector. An empty or Nothing list still writes
            ' the wrapper element with no children.
            Dim I As Integer = -1
            If L IsNot Nothing Then
                For Each S As SensorToSupportConnector In L
                    I += 1
                    S.WriteToXML(w, I)
                Next
            End If
            w.WriteEndElement()


        End Sub
        Public Shared Sub ReadXMLlist(ByRef wl As System.Xml.XmlNodeList, ByRef L As List(Of SensorToSupportConnector))
            ' The caller's list is replaced, not appended to. Only child elements named
            ' SensorToSupportConnector are read, so an empty node list gives an empty list, not
            ' Nothing.
            L = New List(Of SensorToSupportConnector)
            For Each w As System.Xml.XmlNode In wl

                Select Case w.LocalName
                    Case "SensorToSupportConnector"
                        Dim S As New SensorToSupportConnector()
                        S.ReadXML(w.ChildNodes)
                        L.Add(S)
                End Select

            Next


        End Sub


        Public Function GetDescription() As String
            Dim S As String = ""
            ' The numbers match the TYPE constants. Codes 4 and the 2D codes get no prefix, so the
            ' description is then just ITEM_NAME.
            Select Case TYPE
                Case 0
                    S = "Ground anchor "
                Case 1
                    S = "Strut "

                Case 2
                    S = "Wale segment "

                Case 3
                    S = "Structure "

            End Select


            S += ITEM_NAME


            Return S
        End Function

    End Class

    Public Class SensorLocationConnection
        Public SensorTag As String
        ''' <summary>
        ''' -1 is the value for no channel chosen; ReadXML replaces it only when a ChannelIndex
        ''' element exists.
        ''' </summary>
        Public ChannelIndex As Integer = -1
        Public UseLocalSystem As Boolean
        Public N3 As New MitaRen.NodeDx
        ''' <summary>
        ''' PartialFactor is neither written to nor read from XML, so a connection loaded from XML
        ''' keeps 1.0.
        ''' </summary>
        Public PartialFactor As Double = 1.0#

        Public Function Clone() As SensorLocationConnection
            Clone = New SensorLocationConnection
            Clone.SensorTag = Me.SensorTag
            ' Coordinates are copied through the Vertex view of N3 into the clone's own new node,
            ' along with Tag and Name.
            CType(Clone.N3, MitaRen.Vertex).x = CType(Me.N3, MitaRen.Vertex).x
            CType(Clone.N3, MitaRen.Vertex).y = CType(Me.N3, MitaRen.Vertex).y
            CType(Clone.N3, MitaRen.Vertex).z = CType(Me.N3, MitaRen.Vertex).z
            Clone.N3.Tag = Me.N3.Tag
            Clone.N3.Name = Me.N3.Name
            Clone.UseLocalSystem = Me.UseLocalSystem
            Clone.PartialFactor = Me.PartialFactor
            Clone.ChannelIndex = Me.ChannelIndex
        End Function
        Public Shared Function CloneList(ByRef L As List(Of SensorLocationConnection)) As List(Of SensorLocationConnection)
            If L Is Nothing Then Return Nothing
            Dim NEWL As New List(Of SensorLocationConnection)
            For Each S As SensorLocationConnection In L
                NEWL.Add(S.Clone())
            Next
            Return NEWL
        End Function


        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SensorLocationConnection")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("SensorTag", SensorTag)
            w.WriteElementString("UseLocalSystem", UseLocalSystem)
            w.WriteElementString("ChannelIndex", ChannelIndex)
            ' The node is written under the element name N3, which is the name ReadXML matches
            ' when rebuilding it.
            MOD_XML.WriteNode3DXToXML(w, N3, "N3", "NodeDX")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)

            For Each w As System.Xml.XmlNode In wl

                Select Case w.LocalName
                    Case "SensorTag"
                        SensorTag = w.InnerText
                    Case "UseLocalSystem"
                        UseLocalSystem = CBool(w.InnerText)
                    Case "ChannelIndex"
                        ChannelIndex = CInt(w.InnerText)
                    Case "N3"
                        ' A fresh node replaces any existing one before it is filled, so values
                        ' from an earlier N3 element do not carry over.
                        N3 = New MitaRen.NodeDx
                        MOD_XML.ReadNode3DXFromXML(w, N3)
                End Select

            Next
        End Sub
        Public Shared Sub WriteListToXML(ByRef w As Xml.XmlWriter, ByRef L As List(Of SensorLocationConnection), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Entries get IDs 0, 1, 2 and so on in list order.
            Dim I As Integer = -1
            If L Is Nothing Then Exit Sub
            For Each S As SensorLocationConnection In L
                I += 1
                S.WriteToXML(w, I)
            Next
            w.WriteEndElement()


        End Sub
        Public Shared Sub ReadXMLlist(ByRef wl As System.Xml.XmlNodeList, ByRef L As List(Of SensorLocationConnection))
            ' As with the connector list reader, the list is replaced, and only
            ' SensorLocationConnection children are kept.
            L = New List(Of SensorLocationConnection)
            For Each w As System.Xml.XmlNode In wl

                Select Case w.LocalName
                    Case "SensorLocationConnection"
                        Dim S As New SensorLocationConnection()
                        S.ReadXML(w.ChildNodes)
                        L.Add(S)
                End Select

            Next


        End Sub
    End Class

End Module
