Public Class FRM_GenericInput

    ''' <summary>
    ''' Stays empty unless OK is clicked, so getValue returns "" after Cancel or closing the window.
    ''' </summary>
    Private value As String = ""
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        value = txtValue.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        AddControlFormToXml(Me, xDoc, node)
    End Sub

    Public Sub New(caption As String, question As String, initialValue As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' The designer text "Annulla" is kept only when LangNumber is 1; any other value replaces
        ' it with "Cancel".
        If LangNumber <> 1 Then
            Cancel_Button.Text = "Cancel"
        End If

        Me.Text = caption
        Me.lblText.Text = question
        Me.txtValue.Text = initialValue


    End Sub

    Public Function getValue() As String
        Return value
    End Function

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
