' Two modules of plain data classes with lookups and XML persistence. The first keeps dated alert
' levels for tagged connections, and containers that link a structural item to its topographic
' measurement points. Writing goes from a container list to each container's WriteToXML, then to
' each connector's WriteToXML. Reading mirrors this by element name: ReadXMLlist builds containers
' and each container's ReadXML builds its connectors. The second module aggregates per-type sensor
' categories of a structure into one maximum category and colour; callers reset with ResetVals,
' fill CAT, VAL and MyColor per entry, then call SetMaxCategoryAndColor.
Imports HelixPile.MOD_AlertHistory

Module MOD_AlertHistory
    ''' <summary>
    ''' Alert level history of one connection, identified by ConnectionTag plus an optional
    ''' ConnectionTagSecondary.
    ''' </summary>
    Public Class AlertHistory
        Public ConnectionTag As String
        Public ConnectionTagSecondary As String
        Public ConnectingItemType As Integer
        Public AlertPoints As List(Of AlertPoint)

        Public Sub New()

            AlertPoints = New List(Of AlertPoint)

        End Sub

        ''' <summary>
        ''' Scans from the end of the list backwards and returns the level of the first point found
        ''' whose date is not after MyDate. That gives the most recent level only when AlertPoints
        ''' is in ascending date order. Example: points on days 1, 5 and 9 with levels 1, 2 and 3,
        ''' queried on day 6, skip day 9 and return 2. A date before every point returns 0, as does
        ''' an empty list.
        ''' </summary>
        Public Function GetAlertLevelAtDate(ByRef MyDate As Date) As Integer
            If AlertPoints Is Nothing Then Return 0
            If AlertPoints.Count = 0 Then Return 0

            Dim myDateValue As Double = MyDate.ToOADate
            For i As Integer = AlertPoints.Count - 1 To 0 Step -1
                If AlertPoints(i).MyDate.ToOADate <= myDateValue Then
                    Return AlertPoints(i).Level
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Takes the last list entry as the latest, so it relies on the same ascending order as
        ''' GetAlertLevelAtDate.
        ''' </summary>
        Public Function GetAlertLevelAtLastDate() As Integer
            If AlertPoints Is Nothing Then Return 0
            If AlertPoints.Count = 0 Then Return 0

            Return AlertPoints(AlertPoints.Count - 1).Level
        End Function
        Public Sub Sort()


        End Sub
        ''' <summary>
        ''' An empty secondary tag matches on the base tag alone, whatever the candidate's own
        ''' secondary tag holds. Otherwise both tags must match. Either way the first match in list
        ''' order is returned, and Nothing comes back when there is none or the list is empty.
        ''' </summary>
        Public Shared Function GetFromBaseAndSecondaryTag(ByRef L As List(Of AlertHistory), ByRef MyTagBaseToMatch As String, ByRef MyTagSecondaryToMatch As String) As AlertHistory
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            If MyTagSecondaryToMatch = "" Then
                For Each mah In L
                    If mah.ConnectionTag = MyTagBaseToMatch Then
                        Return mah
                    End If
                Next
            Else
                For Each mah In L
                    If mah.ConnectionTag = MyTagBaseToMatch And mah.ConnectionTagSecondary = MyTagSecondaryToMatch Then
                        Return mah
                    End If
                Next
            End If


            Return Nothing
        End Function

        Public Class AlertConnectionTypes
            Public Const TYPE_SENSOR As Integer = 1
            Public Const TYPE_TOPOMEASUREMENTSET As Integer = 0
        End Class
    End Class

    Public Class AlertPoint
        Public MyDate As Date
        Public Level As Integer
        Public Function Clone() As AlertPoint
            Dim xx As New AlertPoint
            xx.MyDate = MyDate
            xx.Level = Level
            Return xx
        End Function
    End Class

    ''' <summary>
    ''' Groups the measurement connectors of one structural item, identified by TYPE (one of the
    ''' TYPE_ constants below) and ITEM_TAG.
    ''' </summary>
    Public Class TopoPointConnectorContainer
        Public TYPE As Integer
        Public Const TYPE_ANCHOR As Integer = 0
        Public Const TYPE_STRUT As Integer = 1
        Public Const TYPE_WALESEG As Integer = 2
        Public Const TYPE_EXT_STRUCTURE As Integer = 3
        Public Const TYPE_WALL As Integer = 4
        Public Const TYPE_WALLITEM As Integer = 5
        Public ITEM_TAG As String
        Public ITEM_NAME As String
        Public SiteID As String
        Public Items As List(Of TopoPointConnector)

        Public Sub New()
            Items = New List(Of TopoPointConnector)
        End Sub
        ''' <summary>
        ''' Items gets new connector objects through CloneList, so changing the clone's list or its
        ''' connectors leaves the original alone.
        ''' </summary>
        Public Function Clone() As TopoPointConnectorContainer

            Dim xx As New TopoPointConnectorContainer
            xx.TYPE = TYPE
            xx.ITEM_NAME = ITEM_NAME
            xx.ITEM_TAG = ITEM_TAG
            xx.SiteID = SiteID
            xx.Items = MOD_AlertHistory.TopoPointConnector.CloneList(Items)
            Return xx

        End Function

        ''' <summary>
        ''' A negative TYPE_TO_MATCH acts as a wildcard and matches on the tag only. Example: -1
        ''' with tag "W1" returns the first container tagged "W1" of any type, while 2 returns only
        ''' a TYPE_WALESEG container with that tag.
        ''' </summary>
        Public Shared Function GetItemForTypeAndTag(ByRef TAG_TO_MATCH As String, ByRef TYPE_TO_MATCH As Integer, ByRef LL As List(Of TopoPointConnectorContainer)) As TopoPointConnectorContainer
            If LL Is Nothing Then Return Nothing

            If TYPE_TO_MATCH >= 0 Then
                For Each l In LL
                    If l.TYPE = TYPE_TO_MATCH Then
                        If l.ITEM_TAG = TAG_TO_MATCH Then
                            Return l
                        End If
                    End If
                Next
            Else
                For Each l In LL
                    If l.ITEM_TAG = TAG_TO_MATCH Then
                        Return l
                    End If
                Next
            End If

            Return Nothing

        End Function
        ''' <summary>
        ''' Each child gets its zero-based list position as its ID attribute. A Nothing list still
        ''' writes an empty wrapper element, so the reader always finds the wrapper.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of TopoPointConnectorContainer), Optional ByRef GENNAME As String = "TopoPointConnectorContainerList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")

            If L IsNot Nothing Then
                Dim ic As Integer = -1
                For Each j In L
                    ic += 1
                    j.WriteToXML(w, ic)
                Next
            End If

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Replaces the caller's list with a new one rather than appending. Child nodes with any
        ''' other name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of TopoPointConnectorContainer))
            L = New List(Of TopoPointConnectorContainer)

            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "TopoPointConnectorContainer"
                        Dim xxi As New TopoPointConnectorContainer
                        xxi.ReadXML(w.ChildNodes)
                        L.Add(xxi)
                End Select
            Next


        End Sub
        ''' <summary>
        ''' ReadXML matches child elements by name, so element order matters only for readability.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("TopoPointConnectorContainer")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TYPE", CStr(Me.TYPE))
            w.WriteElementString("ITEM_TAG", Me.ITEM_TAG)
            w.WriteElementString("ITEM_NAME", Me.ITEM_NAME)
            w.WriteElementString("SiteID", Me.SiteID)

            Dim count As Integer = -1
            For Each t As TopoPointConnector In Items
                count += 1
                t.WriteToXML(w, count)
            Next

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Appends connectors to Items without clearing it first, so call it on a fresh instance or
        ''' connectors are duplicated.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)


            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    ' The text is converted implicitly to Integer, so non-numeric text throws
                    ' here.
                    Case "TYPE" : Me.TYPE = w.InnerText
                    Case "ITEM_TAG" : Me.ITEM_TAG = w.InnerText
                    Case "ITEM_NAME" : Me.ITEM_NAME = w.InnerText
                    Case "SiteID" : Me.SiteID = w.InnerText

                    Case "TopoPointConnector"

                        Dim xx As New TopoPointConnector
                        xx.ReadXML(w.ChildNodes)
                        Items.Add(xx)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Both tags must match. The first matching connector is returned.
        ''' </summary>
        Public Function GetTopoConnectorFromMatch(ByRef MyT As TopoPointConnector) As TopoPointConnector
            If Me.Items Is Nothing Then Return Nothing
            If Me.Items.Count = 0 Then Return Nothing

            For Each t In Items
                If t.Tag_MeasurementSet = MyT.Tag_MeasurementSet And t.Tag_Monitoring = MyT.Tag_Monitoring Then
                    Return t
                End If
            Next

            Return Nothing

        End Function
        Public Function GetTopoConnectorIndexFromMatch(ByRef Tag_MeasurementSet_To_Match As String, ByRef Tag_Monitoring_To_Match As String) As Integer
            If Me.Items Is Nothing Then Return -1
            If Me.Items.Count = 0 Then Return -1

            Dim myCounter = -1
            For Each t In Items
                myCounter += 1
                If t.Tag_MeasurementSet = Tag_MeasurementSet_To_Match And t.Tag_Monitoring = Tag_Monitoring_To_Match Then
                    Return myCounter
                End If
            Next

            Return -1

        End Function
        ''' <summary>
        ''' Example: with three connectors and no match, a new connector carrying both tags is
        ''' appended and index 3 is returned. A second call with the same tags then finds it and
        ''' returns 3 again.
        ''' </summary>
        Public Function GetTopoConnectorIndexFromMatchOrAdd(ByRef Tag_MeasurementSet_To_Match As String, ByRef Tag_Monitoring_To_Match As String) As Integer
            Dim itemFoundIndex As Integer = -1

            itemFoundIndex = GetTopoConnectorIndexFromMatch(Tag_MeasurementSet_To_Match, Tag_Monitoring_To_Match)

            If itemFoundIndex >= 0 Then
                Return itemFoundIndex

            Else
                Dim newItem As New TopoPointConnector
                newItem.Tag_MeasurementSet = Tag_MeasurementSet_To_Match
                newItem.Tag_Monitoring = Tag_Monitoring_To_Match
                Items.Add(newItem)
                Return Items.Count - 1
            End If


        End Function
    End Class

    ''' <summary>
    ''' One measurement point linked to a structural item, with coordinates and the two tags used
    ''' for matching.
    ''' </summary>
    Public Class TopoPointConnector
        Public Tag_Monitoring As Object
        Public Tag_MeasurementSet As Object
        Public Name As String

        Public x As Double
        Public y As Double
        Public z As Double

        ''' <summary>
        ''' A Nothing input gives Nothing back, not an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of TopoPointConnector)) As List(Of TopoPointConnector)
            If L Is Nothing Then Return Nothing
            Dim LL As New List(Of TopoPointConnector)
            For Each l1 In L
                LL.Add(l1.clone)
            Next
            Return LL
        End Function

        Public Function clone() As TopoPointConnector
            Dim xx As New TopoPointConnector
            xx.Tag_MeasurementSet = Me.Tag_MeasurementSet
            xx.Tag_Monitoring = Me.Tag_Monitoring
            xx.Name = Me.Name
            xx.x = Me.x
            xx.y = Me.y
            xx.z = Me.z
            Return xx

        End Function
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of TopoPointConnector), Optional ByRef GENNAME As String = "TopoPointConnectorList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")

            If L IsNot Nothing Then
                Dim ic As Integer = -1
                For Each j In L
                    ic += 1
                    j.WriteToXML(w, ic)
                Next
            End If

            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of TopoPointConnector))
            L = New List(Of TopoPointConnector)

            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "TopoPointConnector"
                        Dim xxi As New TopoPointConnector
                        xxi.ReadXML(w.ChildNodes)
                        L.Add(xxi)
                End Select
            Next


        End Sub
        ''' <summary>
        ''' CStr formats the coordinates in the current culture, and ReadXML parses them back with
        ''' CDbl in the same culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("TopoPointConnector")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("Tag_Monitoring", CStr(Me.Tag_Monitoring))
            w.WriteElementString("Tag_MeasurementSet", CStr(Me.Tag_MeasurementSet))
            w.WriteElementString("x", CStr(Me.x))
            w.WriteElementString("y", CStr(Me.y))
            w.WriteElementString("z", CStr(Me.z))

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' The tags come back as String whatever type they held when written. Elements that are
        ''' missing leave their fields at defaults.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)


            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "Tag_Monitoring" : Me.Tag_Monitoring = w.InnerText
                    Case "Tag_MeasurementSet" : Me.Tag_MeasurementSet = w.InnerText
                    Case "Name" : Me.Name = w.InnerText
                    ' CDbl throws on text that is not a number in the current culture, including
                    ' an empty element.
                    Case "x" : Me.x = CDbl(w.InnerText)
                    Case "y" : Me.y = CDbl(w.InnerText)
                    Case "z" : Me.z = CDbl(w.InnerText)
                End Select
            Next

        End Sub
    End Class
End Module

Module MOD_SensorExtrudedStructureStatus

    ''' <summary>
    ''' Aggregate alert status of one extruded structure, built from one status entry per sensor
    ''' type.
    ''' </summary>
    Public Class ExtrudedStructureAlertStatus
        Public CATmax As Double
        Public MyColor As Drawing.Color
        Public Status As List(Of SensorStatusExtrudedStructures)

        Public Sub New()
            Status = New List(Of SensorStatusExtrudedStructures)
        End Sub
        ''' <summary>
        ''' Rebuilds the list with exactly three entries: tilt, settlement and strain. After this
        ''' call, ReturnMathingStatusObj returns Nothing for the other type constants until such an
        ''' entry is added.
        ''' </summary>
        Public Sub SetDefaultStatusSets()


            Status.Clear()
            Dim m0 = New SensorStatusExtrudedStructures
            m0.TYPE = SensorStatusExtrudedStructures.TYPE_TILT
            Dim m1 = New SensorStatusExtrudedStructures
            m1.TYPE = SensorStatusExtrudedStructures.TYPE_SETTLEMENT
            Dim m4 = New SensorStatusExtrudedStructures
            m4.TYPE = SensorStatusExtrudedStructures.TYPE_STRAIN
            Status.Add(m0)
            Status.Add(m1)
            Status.Add(m4)


        End Sub

        Function ReturnMathingStatusObj(ByRef TYP_TO_MATCH As Integer) As SensorStatusExtrudedStructures
            For Each s In Status
                If s.TYPE = TYP_TO_MATCH Then
                    Return s
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Starts from 0, so after ResetVals, when every CAT is -1, this returns 0 rather than -1.
        ''' </summary>
        Function ReturnMaxCategory() As Double
            Dim m_maxVal As Double = 0
            For Each m In Status
                m_maxVal = Math.Max(m_maxVal, m.CAT)
            Next
            Return m_maxVal
        End Function
        ''' <summary>
        ''' Picks the colour of the first entry holding the highest CAT above 0, because the strict
        ''' comparison keeps earlier entries on ties. Example: CATs 2, 3, 3 give the second entry's
        ''' colour. When no CAT is above 0, the default Color is returned.
        ''' </summary>
        Function ReturnColorCritical() As Drawing.Color
            Dim m_maxVal As Double = 0
            Dim m_col As Drawing.Color
            For Each m In Status
                If m.CAT > m_maxVal Then
                    m_col = m.MyColor
                    m_maxVal = m.CAT
                End If
            Next
            Return m_col
        End Function
        ''' <summary>
        ''' Example: entry CATs -1, 4, 1 set CATmax to 4 and MyColor to the second entry's colour.
        ''' </summary>
        Public Sub SetMaxCategoryAndColor()
            CATmax = ReturnMaxCategory()
            MyColor = ReturnColorCritical()

        End Sub
        ''' <summary>
        ''' Returns every entry to the constructor's not-computed state (CAT -1) and clears VAL, but
        ''' leaves each entry's colour unchanged.
        ''' </summary>
        Public Sub ResetVals()
            CATmax = -1
            For Each m In Status
                m.CAT = -1
                m.VAL = 0

            Next
        End Sub
    End Class
    Public Class SensorStatusExtrudedStructures
        Public MyColor As Drawing.Color
        Public CAT As Double 'stato computato da 0(top) to 5 (critico), 10 (fine tracciamento)
        Public TYPE As Integer
        Public Const TYPE_TILT As Integer = 0
        Public Const TYPE_SETTLEMENT As Integer = 1
        Public Const TYPE_HOR_DX As Integer = 2
        Public Const TYPE_CRACK As Integer = 3
        Public Const TYPE_STRAIN As Integer = 4
        Public VAL As Double

        ''' <summary>
        ''' -1 marks a category that has not been computed yet, below the 0 to 10 scale.
        ''' </summary>
        Public Sub New()
            CAT = -1
        End Sub
    End Class
    Public Class SensorStatusStructuresCalculator
        Public Shared CalculateOnUpdatedDate As Boolean

    End Class
End Module
