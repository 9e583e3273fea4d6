''' <summary>
''' Represents a piezometer installation as a named list of depth segments, with deep copy and XML
''' round-tripping. PiezometerInstall owns its Segs list: Copy rebuilds a target's list from
''' PiezometerSeg.Clone, WriteToXML writes each segment as a nested "PiezometerSegment" element, and
''' ReadXML rebuilds segments from those same elements. Database IDs start at -1, and Copy and Clone
''' carry them over only when asked, so a copy can be saved as a new record.
''' </summary>
Module MOD_PiezometerInstall


    Public Class PiezometerInstall

        Public DatabaseID As Integer = -1

        Public Name As String 'Name of the extensometer...might also be called pipe??? EXTposit?
        Public Segs As New List(Of PiezometerSeg)

        'might as well include it here...(may want to just track depths also - but store this here to be
        'more abstract in the object. Even a "piezometer" typically just one or two points...

        'actually allow a 1D elevation and 
        Public HasGeoRef As Boolean
        Public Latitude As Double
        Public Longitude As Double
        Public Elev As Double
        Public x As Double
        Public y As Double

        ''' <summary>
        ''' Copies the name and segments into p, not into Me. Because p is ByRef, a caller passing
        ''' Nothing gets back a new instance. The target's existing segments are cleared first, so
        ''' repeated copies never accumulate segments.
        ''' </summary>
        Public Sub Copy(ByRef p As PiezometerInstall, ByRef CopyDBids As Boolean)

            If p Is Nothing Then
                p = New PiezometerInstall
            End If

            If CopyDBids = True Then
                p.DatabaseID = Me.DatabaseID
            End If
            p.Name = Name
            p.Segs.Clear()
            ' Each segment is cloned rather than shared, so later edits to the copy's segments
            ' leave this object's segments unchanged.
            For Each S As PiezometerSeg In Me.Segs
                Dim t As New PiezometerSeg
                t = S.Clone(CopyDBids)
                p.Segs.Add(t)
            Next

        End Sub

        'Revised Spring 08. Allows for different ID in
        'in XML file.
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("PiezometerInstall")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("DatabaseID", DatabaseID)
            w.WriteElementString("Name", Name)
            ' Starts at -1 so the first segment is written with ID 0, the next with 1, and so on
            ' in list order.
            Dim q As Integer = -1
            For Each S As PiezometerSeg In Segs
                q = q + 1
                S.WriteToXML(w, q)
            Next
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef xw As System.Xml.XmlNodeList)

            ' Clearing first makes reading replace any existing segments instead of appending to
            ' them. Element names not listed below are silently skipped.
            Segs.Clear()
            For Each xwx As Xml.XmlNode In xw
                Select Case xwx.LocalName
                    Case "DatabaseID"
                        ' InnerText is converted implicitly to Integer, so non-numeric text here
                        ' raises a conversion error.
                        DatabaseID = xwx.InnerText
                    Case "Name"
                        Name = xwx.InnerText
                    Case "PiezometerSegment"
                        Dim s As New PiezometerSeg
                        s.ReadXML(xwx.ChildNodes)
                        Segs.Add(s)
                End Select
            Next
        End Sub
    End Class

    Public Class PiezometerSeg
        Inherits Object

        Public DatabaseID As Integer = -1
        Public Name As String
        Public StartDepth As Double
        Public EndDepth As Double
        ''' <summary>
        ''' Holds one of the TYPE_ constants below, from 0 to 10.
        ''' </summary>
        Public TYPE As Integer '0 pipe only

        ''' <summary>
        ''' Declared without a type, so these four fields are Object and stay Nothing until set.
        ''' WriteToXML relies on that to decide whether to write each optional element.
        ''' </summary>
        Public Offset
        Public Note
        Public DepthShowNote
        Public DepthToPointArrow

        'must stay aligned with ExtensometerArrow...
        Public Const TYPE_PIPE_ONLY As Integer = 0
        Public Const TYPE_PERFORATED_PIPE As Integer = 1
        Public Const TYPE_CAP As Integer = 2
        Public Const TYPE_CASANGRADE_TIP As Integer = 3
        Public Const TYPE_GROUT As Integer = 4
        Public Const TYPE_BENTONITE As Integer = 5
        Public Const TYPE_SENSOR_IN_FILTER As Integer = 6
        Public Const TYPE_SENSOR_IN_SOIL As Integer = 7
        Public Const TYPE_CABLE As Integer = 8
        Public Const TYPE_EXPENDABLE_POINT As Integer = 9
        Public Const TYPE_SAND As Integer = 10

        ''' <summary>
        ''' Copies every field. DatabaseID keeps its default of -1 unless CopyDBids is True.
        ''' </summary>
        Public Function Clone(ByVal CopyDBids As Boolean) As PiezometerSeg
            Dim c As New PiezometerSeg
            If CopyDBids = True Then
                c.DatabaseID = Me.DatabaseID
            End If
            c.Name = Me.Name
            c.EndDepth = Me.EndDepth
            c.DepthShowNote = Me.DepthShowNote
            c.StartDepth = Me.StartDepth
            c.TYPE = Me.TYPE
            c.Offset = Me.Offset
            c.Note = Me.Note
            c.DepthToPointArrow = Me.DepthToPointArrow

            Return c
        End Function

        'Revised Spring 08. Allows for different ID in
        'in XML file.
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("PiezometerSegment")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("DepthEnd", EndDepth)
            w.WriteElementString("DepthStart", StartDepth)
            w.WriteElementString("Type", TYPE)

            'optional nodes
            If Offset Is Nothing = False Then
                w.WriteElementString("Offset", Offset)
            End If

            If Note Is Nothing = False Then
                w.WriteElementString("Note", Note)
            End If

            If DepthShowNote Is Nothing = False Then
                w.WriteElementString("DepthShowNote", DepthShowNote)
            End If


            If DepthToPointArrow Is Nothing = False Then
                w.WriteElementString("DepthToPointArrow", DepthToPointArrow)
            End If

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Unlike PiezometerInstall.ReadXML, this does not reset fields first, so values absent
        ''' from the XML keep whatever the object already held.
        ''' </summary>
        Public Sub ReadXML(ByRef x As System.Xml.XmlNodeList)
            For Each xx As Xml.XmlNode In x
                Select Case xx.LocalName
                    Case "Name"
                        Name = xx.InnerText
                    Case "DepthEnd"
                        EndDepth = xx.InnerText
                    Case "DepthStart"
                        StartDepth = xx.InnerText
                    Case "Type"
                        TYPE = xx.InnerText
                    Case "Offset"
                        Dim s As Integer
                        ' Offset is stored as an Integer, while DepthShowNote and
                        ' DepthToPointArrow below are stored as Double, which fixes their runtime
                        ' types after a read.
                        s = xx.InnerText
                        Me.Offset = s
                    Case "Note"
                        Note = xx.InnerText
                    Case "DepthShowNote"
                        Dim s As Double
                        s = xx.InnerText
                        Me.DepthShowNote = s
                    Case "DepthToPointArrow"
                        Dim s As Double
                        s = xx.InnerText
                        Me.DepthToPointArrow = s


                End Select
            Next
        End Sub

    End Class


End Module
