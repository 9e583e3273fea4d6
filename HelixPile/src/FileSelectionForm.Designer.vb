Partial Module ModMain
    Partial Public Class FileSelectionForm
        Inherits System.Windows.Forms.Form

        Private listBoxFiles As System.Windows.Forms.ListBox
        Private lblCount As System.Windows.Forms.Label
        Private btnOK As System.Windows.Forms.Button
        Private btnCancel As System.Windows.Forms.Button
        Private chkSelectAll As System.Windows.Forms.CheckBox

        Private Sub InitializeComponent()
            Me.Text = "Select Excel Files to Process"
            Me.Size = New System.Drawing.Size(600, 500)
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False

            lblCount = New System.Windows.Forms.Label()
            lblCount.Location = New System.Drawing.Point(12, 12)
            lblCount.Size = New System.Drawing.Size(400, 20)
            lblCount.Text = "Found files:"

            chkSelectAll = New System.Windows.Forms.CheckBox()
            chkSelectAll.Location = New System.Drawing.Point(12, 35)
            chkSelectAll.Size = New System.Drawing.Size(100, 20)
            chkSelectAll.Text = "Select All"
            chkSelectAll.Checked = True
            AddHandler chkSelectAll.CheckedChanged, AddressOf ChkSelectAll_CheckedChanged

            listBoxFiles = New System.Windows.Forms.ListBox()
            listBoxFiles.Location = New System.Drawing.Point(12, 60)
            listBoxFiles.Size = New System.Drawing.Size(560, 350)
            listBoxFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            listBoxFiles.HorizontalScrollbar = True

            btnOK = New System.Windows.Forms.Button()
            btnOK.Text = "Process Selected Files"
            btnOK.Size = New System.Drawing.Size(150, 30)
            btnOK.Location = New System.Drawing.Point(300, 420)
            btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            AddHandler btnOK.Click, AddressOf BtnOK_Click

            btnCancel = New System.Windows.Forms.Button()
            btnCancel.Text = "Cancel"
            btnCancel.Size = New System.Drawing.Size(100, 30)
            btnCancel.Location = New System.Drawing.Point(460, 420)
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel

            Me.Controls.AddRange(New System.Windows.Forms.Control() {lblCount, chkSelectAll, listBoxFiles, btnOK, btnCancel})
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
        End Sub
    End Class
End Module
