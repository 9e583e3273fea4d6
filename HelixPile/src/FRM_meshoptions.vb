' Shows a dialog for editing the mesh settings held on a DesignSection. The constructor loads the
' stored values into the controls. Validating handlers reset bad entries as the user leaves each
' box. OK copies the controls back into DSref and closes with DialogResult.OK, while Cancel closes
' without writing anything.
Imports MOD_DesignSection
Public Class FRM_meshoptions
    Dim DSref As DesignSection
    ''' <summary>
    ''' Stores the passed section in DSref before calling uploadtoForm, which reads from DSref.
    ''' </summary>
    Friend Sub New(ByRef DS As DesignSection)
        ' This call is required by the designer.
        InitializeComponent()
        DSref = DS
        uploadtoForm()
    End Sub
    Public Sub uploadtoForm()
        CHKB_UserMesh.Checked = DSref.userMesh
        TXT_DLsoilFEM.Text = DSref.meshSoilFEM
        TXT_NpileFEM.Text = DSref.meshNpileFEM
        TXT_NpilePY.Text = DSref.meshNpilePY
        TXT_DLraftFEM.Text = DSref.meshraftFEM

        ' The stored refinement value is used directly as the list position, so it must fall
        ' within the combo's item range.
        CBX_meshrefinement.SelectedIndex = DSref.meshrefinement

        LBL_L1.Text = GeneralInfo().UnitL
        LBL_L2.Text = GeneralInfo().UnitL
    End Sub
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNOk.Click
        DSref.userMesh = CHKB_UserMesh.Checked
        ' These conversions rely on the Validating handlers having left numeric text in each box.
        DSref.meshSoilFEM = CDbl(TXT_DLsoilFEM.Text)
        DSref.meshNpileFEM = CInt(TXT_NpileFEM.Text)
        DSref.meshNpilePY = CInt(TXT_NpilePY.Text)
        DSref.meshraftFEM = CDbl(TXT_DLraftFEM.Text)

        DSref.meshrefinement = CBX_meshrefinement.SelectedIndex
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Entries that are not numeric, or are zero, negative or not whole numbers such as 2.5, are
    ''' replaced by 60 with a warning.
    ''' </summary>
    Private Sub validateTextNpilePY(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_NpilePY.Validating
        If IsNumeric(sender.text) Then
            If sender.text <= 0 Or Not Integer.TryParse(sender.text, 1) Then
                sender.text = 60
                MsgBox("Add positive integer value", MsgBoxStyle.Exclamation)
            End If
        Else
            sender.text = 60
            MsgBox("Add numeric value", MsgBoxStyle.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Follows the same rule as the p-y count box, but the default is 10.
    ''' </summary>
    Private Sub validateTextNpileFEM(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_NpileFEM.Validating
        If IsNumeric(sender.text) Then
            If sender.text <= 0 Or Not Integer.TryParse(sender.text, 1) Then
                sender.text = 10
                MsgBox("Add positive integer value", MsgBoxStyle.Exclamation)
            End If
        Else
            sender.text = 10
            MsgBox("Add numeric value", MsgBoxStyle.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Accepts any positive number, fractions included, and otherwise resets the box to 1.
    ''' </summary>
    Private Sub validateTextsoilFEM(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_DLsoilFEM.Validating
        If IsNumeric(sender.text) Then
            If sender.text <= 0 Then
                sender.text = 1
                MsgBox("Add positive value", MsgBoxStyle.Exclamation)
            End If
        Else
            sender.text = 1
            MsgBox("Add numeric value", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Only checks that the text is numeric, and restores the value last saved in DSref rather than
    ''' a fixed default.
    ''' </summary>
    Private Sub validateTextraftFEM(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_DLraftFEM.Validating
        If Not IsNumeric(TXT_DLraftFEM.Text) Then
            TXT_DLraftFEM.Text = DSref.meshraftFEM
            MsgBox("Add numeric value", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Manual sizes and the refinement preset exclude each other: checking the box enables both
    ''' groups and disables the refinement list.
    ''' </summary>
    Private Sub CHKB_UserMesh_CheckedChanged(sender As Object, e As EventArgs) Handles CHKB_UserMesh.CheckedChanged
        GroupBox1.Enabled = CHKB_UserMesh.Checked
        GroupBox2.Enabled = CHKB_UserMesh.Checked
        CBX_meshrefinement.Enabled = Not CHKB_UserMesh.Checked
    End Sub

    Private Sub validateTextsoilFEM(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DLsoilFEM.Validating

    End Sub
End Class
