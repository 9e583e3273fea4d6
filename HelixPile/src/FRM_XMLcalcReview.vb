''' <summary>
''' Calculation review of a support: the rows of its critical XML result are written as an HTML
''' page (path\calcFile) and shown in a browser window.
''' </summary>
Friend Class FRM_XMLcalcReview
    Inherits Form

    Public Sub New(ByVal nDesignSection As Integer, ByVal R As MOD_XmlResults.MyXML_Result, ByVal path As String, ByVal calcFile As String)
        Dim sb As New System.Text.StringBuilder
        sb.Append("<html><head><meta charset=""utf-8""><title>Calculation</title></head><body style=""font-family:Arial;font-size:10pt"">")
        sb.Append("<h3>Design section " & nDesignSection + 1 & ": critical results</h3>")
        If R IsNot Nothing Then
            For Each s In R.MyRow
                sb.Append("<p>" & Net.WebUtility.HtmlEncode(s) & "</p>")
            Next
        End If
        sb.Append("</body></html>")
        Dim f As String = IO.Path.Combine(path, calcFile)
        IO.File.WriteAllText(f, sb.ToString)
        Text = "Calculation review"
        Size = New Size(800, 900)
        Dim wb As New WebBrowser With {.Dock = DockStyle.Fill}
        Controls.Add(wb)
        wb.Navigate(f)
        Show()
    End Sub
End Class
