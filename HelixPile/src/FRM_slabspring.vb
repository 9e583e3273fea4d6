''' <summary>
''' Edits a slab spring in a dialog. The constructor copies the passed object's three stiffnesses,
''' its X and Y coordinates and its name into text boxes, and labels them with the current units.
''' Button1 writes the boxes back into the held object and closes. Button2 closes without writing
''' anything. Validated handlers reset bad entries to 0.
''' </summary>
Public Class FRM_slabspring
    Dim LAref As New slabSpring
    Sub New(ByRef LA As Object, ByRef MyN As Integer)
        ' Questa chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        LAref = LA
        ' This must follow InitializeComponent, because the text boxes exist only after that call.
        updatefrm(LAref)
        updateUnits()
    End Sub
    Sub updatefrm(ByVal spring As slabSpring)
        TXT_kx.Text = spring.Kx
        TXT_ky.Text = spring.Ky
        TXT_kz.Text = spring.Kz

        TXT_X1.Text = spring.xc
        TXT_Y1.Text = spring.yc
        TXT_Name.Text = spring.name
    End Sub
    Sub updateUnits()
        LBL_L1.Text = GeneralInfo().UnitL
        LBL_L2.Text = GeneralInfo().UnitL

        LAB_Kx.Text = GeneralInfo().UnitF & "/" & GeneralInfo().UnitL
        LAB_Ky.Text = GeneralInfo().UnitF & "/" & GeneralInfo().UnitL
        LAB_Kz.Text = GeneralInfo().UnitF & "/" & GeneralInfo().UnitL
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each assignment converts text to a number implicitly, which is why the Validated
        ' handlers force invalid entries to 0.
        LAref.Kx = TXT_kx.Text
        LAref.Ky = TXT_ky.Text
        LAref.Kz = TXT_kz.Text

        LAref.xc = TXT_X1.Text
        LAref.yc = TXT_Y1.Text
        LAref.name = TXT_Name.Text
        Me.Close()
    End Sub

    Private Sub TXT_k_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_ky.Validated, TXT_kx.Validated, TXT_kz.Validated
        If IsNumeric(sender.Text) Then
            ' For example, "-2.5" passes IsNumeric, compares below 0, and is reset to 0.
            If sender.text < 0 Then
                MsgBox("add positive numeric value!!", MsgBoxStyle.Critical)
                sender.text = 0
            End If
        Else
            MsgBox("add positive numeric value!!", MsgBoxStyle.Critical)
            sender.text = 0
        End If
    End Sub
    ''' <summary>
    ''' Coordinates may be negative, so only non-numeric text is rejected.
    ''' </summary>
    Private Sub TXT_X1_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_Y1.Validated, TXT_X1.Validated
        If Not IsNumeric(sender.Text) Then
            MsgBox("add numeric value!!", MsgBoxStyle.Critical)
            sender.text = 0
        End If
    End Sub
End Class
