' Keeps a named rich text box together with a hide flag and page-visibility settings, and moves it
' to and from XML. WriteToXML writes one AdaptableNote element whose child elements hold the
' note's fields and the box's size, border, multiline flag, RTF content and position. ReadFromXML
' reads those same child names back into the current instance. Clone builds an independent copy,
' carrying over ListOfPages and the text box's properties through reflection.
Imports System.Xml

Module MOD_AdaptableNote
    Public Class AdaptableNote
        Public Name As String
        Public text As New System.Windows.Forms.RichTextBox
        Public Hide As Boolean
        Public PageVisibility As Integer = -1 'If -1 then it applies to all pages
        Public ListOfPages As New List(Of Integer)

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            ' Every WriteElementString call that follows writes a child of this element, until
            ' WriteEndElement closes it.
            w.WriteStartElement("AdaptableNote") : w.WriteStartAttribute("ID", ID) 'Start

            w.WriteElementString("Name", Me.Name)
            ' Booleans, integers and the BorderStyle enum are turned into strings by VB's implicit
            ' conversion, and the enum becomes its numeric value; this is why ReadFromXML can
            ' parse them back with CBool and CInt.
            w.WriteElementString("Hide", Me.Hide)
            w.WriteElementString("PageVisibility", Me.PageVisibility)
            w.WriteElementString("TextWidth", Me.text.Width)
            w.WriteElementString("TextHeight", Me.text.Height)
            w.WriteElementString("BorderStyle", Me.text.BorderStyle)
            w.WriteElementString("Multiline", Me.text.Multiline)
            w.WriteElementString("Rtf", Me.text.Rtf)
            w.WriteElementString("Left", Me.text.Left)
            w.WriteElementString("Top", Me.text.Top)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The list passed in should be the child nodes of one AdaptableNote element. Unknown names
        ''' are ignored and missing ones leave the current values in place. Malformed numbers or
        ''' booleans make CInt or CBool throw, and the fields read before that point stay set.
        ''' Returns Me, so a call can be chained onto New.
        ''' </summary>
        Public Function ReadFromXML(ByRef w As XmlNodeList) As MOD_AdaptableNote.AdaptableNote
            For Each xnod2 As Xml.XmlNode In w
                Select Case xnod2.LocalName
                    Case "Name" : Me.Name = xnod2.InnerText
                    Case "Hide" : Me.Hide = CBool(xnod2.InnerText)
                    Case "PageVisibility" : Me.PageVisibility = CInt(xnod2.InnerText)

                    Case "TextWidth" : Me.text.Width = CInt(xnod2.InnerText)
                    Case "TextHeight" : Me.text.Height = CInt(xnod2.InnerText)
                    Case "BorderStyle" : Me.text.BorderStyle = CInt(xnod2.InnerText)
                    Case "Multiline" : Me.text.Multiline = CBool(xnod2.InnerText)
                    Case "Rtf" : Me.text.Rtf = xnod2.InnerText
                    Case "Left" : Me.text.Left = CInt(xnod2.InnerText)
                    Case "Top" : Me.text.Top = CInt(xnod2.InnerText)


                End Select
            Next
            Return Me
        End Function

        Public Function Clone() As MOD_AdaptableNote.AdaptableNote
            Dim M As New AdaptableNote
            M.Name = Me.Name
            M.Hide = Me.Hide
            M.PageVisibility = Me.PageVisibility

            ' Each page number is copied one at a time, so the clone's list is separate from this
            ' note's list.
            For Each ms As Integer In Me.ListOfPages : M.ListOfPages.Add(ms) : Next
            ' In the first reflection pass, every readable property is set on the new box.
            ' Read-only properties, and any other setter that throws, are skipped silently by the
            ' empty Catch.
            Dim FF() As System.Reflection.PropertyInfo = Me.text.GetType.GetProperties
            For Each FMM As System.Reflection.PropertyInfo In FF
                If FMM.CanRead Then
                    Try
                        M.text.GetType.GetProperty(FMM.Name).SetValue(M.text, FMM.GetValue(Me.text, Nothing))

                    Catch ex As Exception

                    End Try
                End If
            Next

            ' The second pass copies the same properties again, this time checking CanWrite before
            ' setting them; errors are still swallowed.
            Dim mm() As System.Reflection.PropertyInfo = Me.text.GetType.GetProperties
            For Each mf As System.Reflection.PropertyInfo In mm
                If mf.CanRead Then
                    Try
                        If M.text.GetType.GetProperty(mf.Name).CanWrite Then M.text.GetType.GetProperty(mf.Name).SetValue(M.text, mf.GetValue(Me.text, Nothing))
                    Catch ex As Exception

                    End Try
                End If
            Next
            Return M
        End Function
    End Class
End Module
