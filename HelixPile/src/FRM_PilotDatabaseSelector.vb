' Shows a fixed modal dialog that lets the user pick an Access database file, and reports OK only
' once that path has passed validation. The constructor builds the controls in code through
' InitializeMyForm, then fills the text box from the shared dbName, so a path chosen in an earlier
' instance is offered again. Browse writes the chosen path to both the text box and dbName. The OK
' handler checks the text box and, on success, copies it to SelectedFilePath, which callers read
' after ShowDialog returns OK.
Imports System.Windows.Forms

Public Class FRM_PilotDatabaseSelector
    ''' <summary>
    ''' Shared by all instances, so it outlives each dialog; every successful browse updates it,
    ''' even if the user then cancels.
    ''' </summary>
    Public Shared dbName As String = ""

    ''' <summary>
    ''' Set only after every OK check passes; it stays empty after Cancel or a failed check.
    ''' </summary>
    Public Property SelectedFilePath As String = ""
    Public Sub New()
        Call InitializeMyForm()

        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.BackColor = Color.FromArgb(213, 228, 242)

        ' An empty dbName leaves the text box blank, so pressing OK straight away stops at the
        ' empty-path check.
        If dbName = "" Then
        Else
            txtFilePath.Text = dbName
        End If


    End Sub

    Private Sub InitializeMyForm()
        Me.Text = "Select PILOT Database"
        Me.Size = New Size(500, 180)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        ' Label
        lblInstructions = New Label()
        lblInstructions.Text = "Select the PILOT Iowa pile load test database:"
        lblInstructions.Location = New Point(15, 15)
        lblInstructions.Size = New Size(460, 20)
        lblInstructions.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold)

        ' TextBox - full width minus button
        txtFilePath = New TextBox()
        txtFilePath.Location = New Point(20, 50)
        txtFilePath.Size = New Size(350, 25)   ' Full width minus button
        ' Read-only, so the path can come only from Browse or from the dbName prefill.
        txtFilePath.ReadOnly = True
        txtFilePath.BackColor = SystemColors.Window

        ' Browse Button - full height to match textbox
        btnBrowse = New Button()
        btnBrowse.Text = "Browse..."
        btnBrowse.Location = New Point(380, 49)
        btnBrowse.Size = New Size(90, 27)   ' Full height to match textbox

        ' OK Button
        btnOK = New Button()
        btnOK.Text = "OK"
        btnOK.Location = New Point(305, 100)
        btnOK.Size = New Size(80, 30)
        ' This closes the dialog with OK on any click by default, so the click handler resets
        ' DialogResult to None on each failed check to keep the dialog open.
        btnOK.DialogResult = DialogResult.OK

        ' Cancel Button
        btnCancel = New Button()
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(395, 100)
        btnCancel.Size = New Size(80, 30)
        btnCancel.DialogResult = DialogResult.Cancel

        ' Add controls to form
        Me.Controls.AddRange(New Control() {lblInstructions, txtFilePath, btnBrowse, btnOK, btnCancel})

        ' Set form behavior
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using openFileDialog As New OpenFileDialog()
            ' The All Files entry lets any file be picked here, but the OK handler still rejects
            ' anything not ending in .mdb or .accdb.
            openFileDialog.Filter = "Access Database Files (*.accdb)|*.accdb|Access 2003 Files (*.mdb)|*.mdb|All Files|*.*"
            openFileDialog.Title = "Select PILOT Iowa Database"
            openFileDialog.CheckFileExists = True
            ' FilterIndex counts from 1, so 1 shows the .accdb entry first.
            openFileDialog.FilterIndex = 1

            If openFileDialog.ShowDialog(Me) = DialogResult.OK Then
                txtFilePath.Text = openFileDialog.FileName
                dbName = txtFilePath.Text
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Validate the selected file
        If String.IsNullOrEmpty(txtFilePath.Text) Then
            MessageBox.Show("Please select a PILOT Iowa database file.", "No File Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.DialogResult = DialogResult.None
            Return
        End If

        If Not System.IO.File.Exists(txtFilePath.Text) Then
            MessageBox.Show("The selected file does not exist.", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.DialogResult = DialogResult.None
            Return
        End If

        ' Check file extension
        Dim extension As String = System.IO.Path.GetExtension(txtFilePath.Text).ToLower()
        If extension <> ".mdb" AndAlso extension <> ".accdb" Then
            MessageBox.Show("Please select a valid Access database file (.mdb or .accdb).", "Invalid File Type", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.DialogResult = DialogResult.None
            Return
        End If

        ' Try to connect to validate the database
        Try
            ' Opening and then closing a connection tests that the file can really be opened as a
            ' database; an exception of any type is shown with its message and keeps the dialog
            ' open.
            Using testConnection As OleDb.OleDbConnection = MOD_ImportPILOTdatabase.CreatePILOTConnection(txtFilePath.Text)
                testConnection.Open()
                testConnection.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show($"Unable to connect to the database:{vbCrLf}{vbCrLf}{ex.Message}", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.None
            Return
        End Try

        SelectedFilePath = txtFilePath.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub


End Class
