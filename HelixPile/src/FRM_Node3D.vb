''' <summary>
''' Edit dialog for a 3D point. The coordinate constructor fills three text boxes and unit labels,
''' then shows itself modally. After OK, it writes the parsed values back through its ByRef
''' arguments and sets ValsChanged if any of them differs. The other constructor only localizes the
''' form and passes it to MOD_Localization.AddControlFormToXml.
''' </summary>
Public Class FRM_Node3D
    Public GetValues As Boolean
    Public ValsChanged As Boolean
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        TXT_X.Text = x1
        TXT_Y.Text = y1
        TXT_Z.Text = z1
        LAB_L1.Text = GeneralInfo.UnitL
        LAB_L2.Text = GeneralInfo.UnitL
        LAB_L3.Text = GeneralInfo.UnitL


        ' ShowDialog blocks until OK or Cancel hides the form. Only OK sets GetValues, so Cancel
        ' leaves x1, y1 and z1 untouched.
        Me.ShowDialog()
        If Me.GetValues Then
            Dim x1Old As Double = x1
            Dim y1Old As Double = y1
            Dim z1Old As Double = z1

            ' Text that fails to parse restores the old value. For example, "abc" in X keeps x1
            ' and flags no change.
            If Not Double.TryParse(TXT_X.Text, x1) Then x1 = x1Old
            If Not Double.TryParse(TXT_Y.Text, y1) Then y1 = y1Old
            If Not Double.TryParse(TXT_Z.Text, z1) Then z1 = z1Old
            If x1Old <> x1 Then Me.ValsChanged = True
            If y1Old <> y1 Then Me.ValsChanged = True
            If z1Old <> z1 Then Me.ValsChanged = True
        End If
    End Sub
    Private Sub InitFormLocale()
        Try
            ' Localization errors are swallowed so the dialog still opens.
            MOD_Localization.InitFormLocale(Me)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Me.GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
    Sub Form_loading(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
    Sub Form_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.VisibleChanged

    End Sub

End Class
