' Loads report text strings from a per-language XML file, looks them up by key, and exports a
' DevExpress report to a Word document. The lookup functions read the shared strings and
' sectionsStrings nodes and return an empty string whenever a node or key is missing, so lstr
' yields text only after initializeStrings has run. exportToWord renders each page into its own
' temporary RTF file and inserts it into one Word document.
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Module Reports

    Public xmlPath As String = Application.StartupPath + "\temp_xml\"
    Public strings As Xml.XmlNode = Nothing
    Public sectionsStrings As Xml.XmlNode = Nothing
    Public useInfoRectInSketches As Boolean = True
    Public useInfoRectInGraphs As Boolean = True
    ''' <summary>
    ''' Built once, when the module is first used, by creating a report form and copying its logo
    ''' picture into a new bitmap.
    ''' </summary>
    Public logoImage As New Bitmap(New FRM_Reports().imgReportLogo.Image)

    Function lstr(ByRef id As String) As String
        Try
            Return strings.SelectSingleNode(id).InnerText
        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    Function lstr(ByRef id As Integer) As String
        Try
            ' Integer ids become element names, so 12 reads the child element Str12.
            Return strings.SelectSingleNode("Str" & id).InnerText
        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    Function sstr(ByRef id As Integer) As String
        Try
            Return sectionsStrings.SelectSingleNode("Sec" & id).InnerText
        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    Public Sub initializeStrings()
        Dim xmlNode As System.Xml.XmlNode
        Dim xmlDocument As System.Xml.XmlDataDocument

        Dim pathName As String = Application.StartupPath

        Try
            ' If the startup path contains DEEP after its first character, everything after that
            ' word is cut, so C:\x\DEEP\bin\Debug becomes C:\x\DEEP and the Language folder is
            ' looked for there.
            Dim ind As Integer = pathName.LastIndexOf("DEEP")
            If ind > 0 Then pathName = pathName.Remove(ind + 4)
        Catch ex As Exception

        End Try
        xmlDocument = New Xml.XmlDataDocument()
        ' The file name is the current language's name followed by Report.xml. A missing file or
        ' node throws out of this sub, because it has no handler.
        xmlDocument.Load(pathName + "\Language\" + CurrentLanguage.name + "Report.xml")
        xmlNode = xmlDocument.SelectSingleNode("Language")
        strings = xmlNode.SelectSingleNode("ReportStrings")
    End Sub

    Private initialized As Boolean = False

    Public Sub initlialize()
        Try
            ' Any failure in SubReport.initialize is swallowed.
            Call SubReport.initialize()
        Catch ex As Exception

        End Try
    End Sub

    Public Function exportToWord(ByRef report As DevExpress.XtraReports.UI.XtraReport, ByRef fileName As String) As Boolean

        If report Is Nothing Then
            exportToWord = False
            Exit Function
        End If

        Try

            report.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFilePageByPage

            ' A report whose pages were put together from several (all design sections) already
            ' has them; creating its document again would keep only its own.
            If report.Pages.Count = 0 Then report.CreateDocument()

            Dim wapp As New Microsoft.Office.Interop.Word.ApplicationClass()
            With wapp.Documents
                Dim d As Microsoft.Office.Interop.Word.Document = .Add()
                For p As Integer = 0 To report.Pages.Count - 1
                    ' Each page goes into a fresh one-band report whose document is created first,
                    ' so that page is exported alone to an RTF file named from fileName plus the
                    ' page index.
                    Dim report2 As DevExpress.XtraReports.UI.XtraReport = New DevExpress.XtraReports.UI.XtraReport()
                    Dim band2 As DevExpress.XtraReports.UI.ReportHeaderBand = New DevExpress.XtraReports.UI.ReportHeaderBand()
                    report2.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFilePageByPage
                    report2.Bands.Add(band2)
                    report2.CreateDocument()
                    report2.Pages.Add(report.Pages(p))
                    report2.PrintingSystem.ContinuousPageNumbering = True
                    Dim name = fileName + p.ToString() + "_tmp.rtf"
                    report2.ExportToRtf(name)
                    ' Each page's file goes in at the end of the document, as exportToWordSelDS does.
                    d.Range().Paragraphs.Last.Range.InsertFile(name)
                    System.IO.File.Delete(name)
                Next
                d.SaveAs(fileName)
                wapp.Quit()
            End With
            exportToWord = True
        Catch ex As Exception
            ' Any exception, including one from Word automation, makes the result False.
            exportToWord = False
        End Try
    End Function

End Module
