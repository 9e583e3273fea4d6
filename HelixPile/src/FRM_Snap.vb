''' <summary>
''' Snap grid dimension form
''' </summary>
''' <remarks></remarks>
Public Class FRM_Snap
    ''' <summary>
    ''' Set only by the OK button. The modal constructor copies the entered value back to the caller
    ''' only when this is True, so Cancel or closing the window leaves the caller's value as it was.
    ''' </summary>
    Private GetVals As Boolean = False

    ''' <summary>
    ''' This constructor never shows the form. It builds the controls and localizes them, then
    ''' records them into the given XML node for the localization tables.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        'Add any initialization after the InitializeComponent() call
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Shows the form as a modal dialog and reads the text box once the dialog returns. MySNAP is
    ''' ByRef and is overwritten only when OK was pressed.
    ''' </summary>
    Public Sub New(ByRef MySNAP As Double)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        Dim xSnap As Double
        ShowDialog()

        xSnap = TXT_Snap.Text
        If GetVals Then MySNAP = xSnap

        ' OK and Cancel only hide the form, so it is disposed here after its value has been read.
        Dispose()
    End Sub

    ''' <summary>
    ''' Reports a problem by throwing with the message the Validating handler displays. Empty,
    ''' non-numeric and negative text are rejected, while zero passes.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If
        Dim isItNumber As Boolean = IsNumeric(CStr(sender.Text))
        If Not isItNumber Then
            Throw New Exception("Enter a numeric value")
        End If
        If isItNumber AndAlso _
            CDbl(sender.Text) < 0 Then
            Throw New Exception("Enter a positive value")
        End If

    End Sub
    Private Sub TXT_Pr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Snap.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pr1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Snap.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            ' Cancelling keeps focus in the text box until the entry is valid.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetVals = True
        ' Hide rather than Close, so ShowDialog returns while TXT_Snap can still be read.
        Hide()
    End Sub
    Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
        Hide()
    End Sub
    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
