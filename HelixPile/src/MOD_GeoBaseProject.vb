' Holds a summary record of a geotechnical project (name, identifiers, dates, test counts,
' companies, contacts, areas and a map reference point) and saves it to and loads it from XML. The
' summary is filled from the project's test collections and project information. It is written
' through an XmlWriter as a GeoBaseProjectInfo element, with each nested object writing its own
' child element, and it is rebuilt by matching the child nodes of that element by name.
' Per-test-type counts live in TestSummaryInfo objects that serialize inside the parent element. A
' shared template counter is reset by every constructor and every read, then advanced to hand out
' log template tags.
Imports System.Xml

Module MOD_GeoBaseProject
    Public Class GeoBaseProjectInfo
        Public Name As String
        ''' <summary>
        ''' -1 marks a project with no database ID; it stays -1 unless GenerateSummarysFromGeoTest
        ''' or a read sets it.
        ''' </summary>
        Public DatabaseProjectID As Integer = -1
        Public ProjectID As String
        Public LocalFileName As String
        Public IsActive As Boolean
        ''' <summary>
        ''' Declared without a type, so these hold Object: a Date, or Nothing when a read finds no
        ''' valid value.
        ''' </summary>
        Public DateStarted
        Public DateCompleted
        Public Address As New MapAddress  'THIS WILL BE USE TO CREATE THE LOCATION
        'grab it from the project information form
        Public RefLatitude As Double
        Public RefLongitude As Double
        Public RefAxisTheta As Double 'this is the axis defined by the map
        Public UnitSystem As Integer
        Public Companies As New List(Of CompanyInfo)
        Public Contacts As New List(Of PersonalContactInfo)
        Public TestSummary As New List(Of TestSummaryInfo)
        Public NumberBoringLogs As Integer
        Public NumberSPT As Integer
        Public NumberCPT As Integer
        Public Areas As New List(Of ProjectArea) 'THIS WILL HOLD ALL THE DEFINED ENTITY AREAS NEEEDED FOR THE PROJECT
        ''' <summary>
        ''' Shared across all instances, so creating or reading any project info resets the one
        ''' counter used by GetNextTemplateTag.
        ''' </summary>
        Public Shared TemplateNumber As Integer
        'ACTIVE PROJECT CAN BUD DOWN AND NOT OPEN IN CLOUD
        Public Sub New()
            DateStarted = Date.Today
            DateCompleted = Date.Today
            TemplateNumber = -1
        End Sub

        ''' <summary>
        ''' Copies name, unit system and counts from the loaded data and rebuilds TestSummary,
        ''' adding an entry only for each non-empty test collection.
        ''' </summary>
        Public Sub GenerateSummarysFromGeoTest(ByRef g As GeoBaseProject,
                                               ByRef B As List(Of Boring), ByRef SPT As List(Of SPT_Record),
                                               ByRef CPT As List(Of CPTlog), ByRef MyI As ProjectInformation, OptResetID As Boolean)
            Name = MyI.Name
            UnitSystem = MyI.UnitSystem
            ' Without the flag, an existing ProjectID is kept and the file number is ignored.
            If OptResetID = True Then ProjectID = MyI.FileNumber
            ' One less than the list length, so a list of 5 borings records 4.
            NumberBoringLogs = B.Count - 1
            NumberSPT = SPT.Count
            NumberCPT = CPT.Count
            ' Cleared first so that repeated calls replace the entries instead of appending to
            ' them.
            TestSummary.Clear()
            If g.AtterbergLimits.Count > 0 Then TestSummary.Add(New TestSummaryInfo(6, g.AtterbergLimits))
            If g.FieldVaneTests.Count > 0 Then TestSummary.Add(New TestSummaryInfo(3, g.FieldVaneTests))
            If g.OCRprofiles.Count > 0 Then TestSummary.Add(New TestSummaryInfo(7, g.OCRprofiles))
            If g.PocketPenetrometer.Count > 0 Then TestSummary.Add(New TestSummaryInfo(4, g.PocketPenetrometer))
        End Sub

        ''' <summary>
        ''' Writes scalar fields first, then the address, companies, contacts, test summaries and
        ''' areas, and the reference point last; ReadFromXML matches by element name, so it does not
        ''' depend on this order.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("GeoBaseProjectInfo")
            x.WriteStartAttribute("ID", ID)
            x.WriteElementString("Name", Name)
            x.WriteElementString("ProjectID", ProjectID)
            x.WriteElementString("DatabaseProjectID", DatabaseProjectID)
            x.WriteElementString("LocalFileName", LocalFileName)
            x.WriteElementString("IsActive", IsActive)
            ' Dates are stored as OLE Automation doubles and are skipped when Nothing, so a
            ' missing date writes no element.
            If DateStarted IsNot Nothing Then x.WriteElementString("DateStarted", DateStarted.ToOADate)
            If DateCompleted IsNot Nothing Then x.WriteElementString("DateCompleted", DateCompleted.ToOADate)
            x.WriteElementString("UnitSystem", UnitSystem)
            x.WriteElementString("NumberBoringLogs", NumberBoringLogs)
            x.WriteElementString("NumberSPT", NumberSPT)
            x.WriteElementString("NumberCPT", NumberCPT)
            x.WriteElementString("TemplateNumber", TemplateNumber)

            Address.WriteToXML(x, "Address")
            Dim inva As Integer = 0
            ' Companies and contacts are numbered from 1 in the order they sit in the lists.
            For Each c In Companies
                inva += 1
                c.WriteToXML(x, inva)
            Next
            inva = 0
            For Each p In Contacts
                inva += 1
                p.WriteToXML(x, inva)
            Next
            inva = 0
            For Each t In TestSummary
                t.WriteToXML(x, inva)
            Next
            inva = 0
            For Each pa In Areas
                pa.WriteToXML(x, inva, "ProjectArea")
            Next
            x.WriteElementString("RefLatitude", RefLatitude)
            x.WriteElementString("RefLongitude", RefLongitude)
            x.WriteElementString("RefAxisTheta", RefAxisTheta)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of a GeoBaseProjectInfo element; unknown element names are
        ''' ignored.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNodeList)
            ' Lists, dates and the template counter are reset first, so fields missing from the
            ' XML do not keep values from an earlier load.
            Companies.Clear()
            TestSummary.Clear()
            Contacts.Clear()
            Areas.Clear()
            DateCompleted = Nothing
            DateStarted = Nothing
            TemplateNumber = -1
            For Each x As XmlNode In xL
                Select Case x.LocalName
                    Case "Name"
                        Name = x.InnerText
                    Case "ProjectID"
                        ProjectID = x.InnerText
                    Case "DatabaseProjectID"
                        ' Text is converted implicitly; text that cannot convert raises an
                        ' exception that leaves this method, unlike the date cases.
                        DatabaseProjectID = x.InnerText
                    Case "LocalFileName"
                        LocalFileName = x.InnerText
                    Case "IsActive"
                        IsActive = x.InnerText
                    Case "DateStarted"
                        ' A date that cannot be parsed is swallowed, leaving the field Nothing.
                        Try
                            Dim dv As Double = x.InnerText
                            DateStarted = Date.FromOADate(dv)
                        Catch ex As Exception
                        End Try
                    Case "DateCompleted"
                        Try
                            Dim dv As Double = x.InnerText
                            DateCompleted = Date.FromOADate(dv)
                        Catch ex As Exception
                        End Try
                    Case "UnitSystem"
                        UnitSystem = x.InnerText
                    ' A new address replaces the one from the constructor before it is read, so
                    ' nothing from the old address carries over.
                    Case "MapAddress"
                        Address = New MapAddress
                        Address.ReadXML(x)
                    Case "NumberBoringLogs"
                        NumberBoringLogs = x.InnerText
                    Case "NumberSPT"
                        NumberSPT = x.InnerText
                    Case "NumberCPT"
                        NumberCPT = x.InnerText
                    Case "CompanyInfo"
                        Dim c As New CompanyInfo
                        c.ReadXML(x.ChildNodes)
                        Companies.Add(c)
                    Case "PersonalContactInfo"
                        Dim p As New PersonalContactInfo
                        p.ReadXML(x.ChildNodes)
                        Contacts.Add(p)
                    Case "TestSummaryInfo"
                        Dim t As New TestSummaryInfo
                        t.ReadFromXML(x.ChildNodes)
                        TestSummary.Add(t)
                    Case "ProjectArea"
                        Dim a As New ProjectArea
                        a.ReadXML(x.ChildNodes)
                        Areas.Add(a)
                    Case "TemplateNumber"
                        TemplateNumber = x.InnerText
                    Case "RefLatitude"
                        RefLatitude = x.InnerText
                    Case "RefLongitude"
                        RefLongitude = x.InnerText
                    Case "RefAxisTheta"
                        RefAxisTheta = x.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Builds a multi-line label, for example "Site" with 4 borings and 0 CPT gives "Site", a
        ''' line break and "4 borings"; zero counts add no line.
        ''' </summary>
        Public Function GetMapPinDescription() As String
            Dim s As String = Name
            If NumberBoringLogs > 0 Then s &= vbCrLf & NumberBoringLogs & " borings"
            If NumberCPT > 0 Then s &= vbCrLf & NumberCPT & " CPT"
            Return s
        End Function
        ''' <summary>
        ''' Increments before building the tag, so after a reset to -1 the first tag is
        ''' "LOG_TEMPL_0" and the next is "LOG_TEMPL_1".
        ''' </summary>
        Public Shared Function GetNextTemplateTag() As String
            TemplateNumber += 1
            Return "LOG_TEMPL_" & TemplateNumber
        End Function

    End Class
    ''' <summary>
    ''' Records how many tests of one type a project has, as written by GenerateSummarysFromGeoTest.
    ''' </summary>
    Public Class TestSummaryInfo
        Public TEST_TYPE As Integer  'THIS COMES FROM MOD_GEOTEC_TEST.VB
        Public NumberOfTests As Integer
        Public Sub New()
        End Sub
        Public Sub New(ByRef typ As Integer, ByRef l As List(Of GeotechTest))
            TEST_TYPE = typ
            ' Stores the full list count: 3 entries give 3.
            NumberOfTests = l.Count
        End Sub
        ''' <summary>
        ''' Writes a TestSummaryInfo element whose two children match the names ReadFromXML looks
        ''' for.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("TestSummaryInfo")
            x.WriteStartAttribute("ID", ID)
            x.WriteElementString("TEST_TYPE", TEST_TYPE)
            x.WriteElementString("NumberOfTests", NumberOfTests)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields whose elements are absent keep their previous values, since nothing is reset
        ''' before the loop.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNodeList)
            For Each x As Xml.XmlNode In xL
                Select Case x.LocalName
                    Case "TEST_TYPE"
                        TEST_TYPE = x.InnerText
                    Case "NumberOfTests"
                        NumberOfTests = x.InnerText
                End Select
            Next
        End Sub

    End Class
End Module
