''' <summary>
''' A modal dialog that lets the user choose either an Access database file or a typed SQL Server
''' connection string, and hands back a ready connection string through SelectedConnectionString.
''' The constructor builds every control in code, selects the Access option and refills the path
''' from the shared dbName. Both radio buttons route to UpdateUI, which enables only the inputs of
''' the chosen option. btnOK_Click validates the choice and builds an OLE DB string from the file
''' extension; any failed check resets DialogResult to None so the dialog stays open.
''' </summary>
Public Class FRM_FHWADatabaseSelector

    ''' <summary>
    ''' Assigned only in btnOK_Click after validation passes, so a cancelled dialog leaves it empty.
    ''' </summary>
    Public Property SelectedConnectionString As String = ""
    ''' <summary>
    ''' Shared across instances, so a path picked with Browse in one dialog is prefilled in every
    ''' later dialog in the same process; only Browse writes it.
    ''' </summary>
    Public Shared dbName As String = ""

    ''' <summary>
    ''' Initializes a new instance of the FRM_FHWADatabaseSelector form.
    ''' </summary>
    Public Sub New(Optional ByVal GeneralDescription As String = "FHWA")
        ' The controls are created here, so this must run before the lines below touch
        ' rbAccessFile or txtFilePath.
        InitializeMyForm(GeneralDescription)

        ' Set form properties
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.BackColor = Color.FromArgb(213, 228, 242)
        ' Setting this raises CheckedChanged, whose handler reruns UpdateUI; without it the SQL
        ' Server inputs enabled by the earlier UpdateUI call would stay active.
        rbAccessFile.Checked = True

        ' Empty means no file was browsed yet in this process.
        If dbName <> "" Then
            txtFilePath.Text = dbName
        End If
    End Sub
    ''' <summary>
    ''' Initializes the form controls and layout
    ''' </summary>
    Private Sub InitializeMyForm(Optional ByVal GeneralDescription As String = "FHWA")

        ' Form setup
        Me.Text = "Select " & GeneralDescription & " Database"
        Me.Size = New Size(500, 300)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        ' Instructions Label
        lblInstructions = New Label()
        lblInstructions.Text = "Select the " & GeneralDescription & " database you want to connect to:"
        lblInstructions.Location = New Point(15, 15)
        lblInstructions.Size = New Size(450, 20)
        lblInstructions.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold)

        ' Access Database Option
        rbAccessFile = New RadioButton()
        rbAccessFile.Text = "Access Database File (.mdb or .accdb)"
        rbAccessFile.Location = New Point(20, 50)
        rbAccessFile.Size = New Size(300, 25)

        ' File path textbox for Access
        txtFilePath = New TextBox()
        txtFilePath.Location = New Point(40, 80)
        txtFilePath.Size = New Size(320, 25)
        ' Read-only so the path can only come from the Browse dialog, which keeps it equal to
        ' dbName.
        txtFilePath.ReadOnly = True
        txtFilePath.BackColor = SystemColors.Window

        ' Browse button
        btnBrowse = New Button()
        btnBrowse.Text = "Browse..."
        btnBrowse.Location = New Point(370, 79)
        btnBrowse.Size = New Size(80, 27)

        ' SQL Server Connection String Option
        rbSqlServer = New RadioButton()
        rbSqlServer.Text = "SQL Server Connection String"
        rbSqlServer.Location = New Point(20, 120)
        rbSqlServer.Size = New Size(300, 25)

        ' Connection string textbox for SQL Server
        txtConnectionString = New TextBox()
        txtConnectionString.Location = New Point(40, 150)
        txtConnectionString.Size = New Size(420, 25)
        ' This preset text is not blank, so btnOK_Click accepts it as-is if the user never edits
        ' it.
        txtConnectionString.Text = "Server=your_server;Database=FHWA_Database;Integrated Security=true;"
        txtConnectionString.Enabled = False

        ' OK and Cancel buttons
        btnOK = New Button()
        btnOK.Text = "OK"
        btnOK.Location = New Point(285, 220)
        btnOK.Size = New Size(80, 30)
        ' Clicking sets the form's DialogResult to OK before btnOK_Click runs, which is why each
        ' failed check there resets it to None.
        btnOK.DialogResult = DialogResult.OK

        btnCancel = New Button()
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(375, 220)
        btnCancel.Size = New Size(80, 30)
        btnCancel.DialogResult = DialogResult.Cancel

        ' Add controls to form
        Me.Controls.AddRange(New Control() {lblInstructions, rbAccessFile, txtFilePath, btnBrowse,
                                          rbSqlServer, txtConnectionString, btnOK, btnCancel})

        ' Set form button properties
        Me.AcceptButton = btnOK
        ' Escape closes with Cancel without running any validation; AcceptButton likewise sends
        ' Enter through btnOK_Click.
        Me.CancelButton = btnCancel

        ' Neither radio button is checked yet, so this call takes the SQL Server branch; the
        ' constructor then flips it.
        UpdateUI()

    End Sub

    ''' <summary>
    ''' Handles radio button for Access file option
    ''' </summary>
    Private Sub rbAccessFile_CheckedChanged(sender As Object, e As EventArgs) Handles rbAccessFile.CheckedChanged
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Handles radio button for SQL Server connection string option
    ''' </summary>
    Private Sub rbSqlServer_CheckedChanged(sender As Object, e As EventArgs) Handles rbSqlServer.CheckedChanged
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Updates UI controls based on selected option
    ''' </summary>
    Private Sub UpdateUI()

        ' The Else branch covers both SQL Server being checked and no option being checked.
        If rbAccessFile.Checked Then
            txtFilePath.Enabled = True
            btnBrowse.Enabled = True
            txtConnectionString.Enabled = False
            txtConnectionString.BackColor = SystemColors.Control
        Else
            txtFilePath.Enabled = False
            btnBrowse.Enabled = False
            txtConnectionString.Enabled = True
            txtConnectionString.BackColor = SystemColors.Window
        End If

    End Sub

    ''' <summary>
    ''' Handles Browse button click for Access file selection
    ''' </summary>
    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click

        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Access Database Files|*.mdb;*.accdb|All Files|*.*"
            openFileDialog.Title = "Select FHWA Access Database"
            openFileDialog.CheckFileExists = True

            ' Cancelling the file dialog keeps the current path and dbName unchanged.
            If openFileDialog.ShowDialog(Me) = DialogResult.OK Then
                txtFilePath.Text = openFileDialog.FileName
                ' Stored so the next dialog opens with this path.
                dbName = txtFilePath.Text
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Handles OK button click and validates selection
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If rbAccessFile.Checked Then
            ' Validate Access database file
            If String.IsNullOrEmpty(txtFilePath.Text) Then
                ' Reached when nothing was browsed here and dbName gave no prefill.
                MessageBox.Show("Please select an Access database file.", "No File Selected",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DialogResult = DialogResult.None
                Return
            End If

            ' A prefilled dbName path may have been moved or deleted since it was browsed, so
            ' existence is checked again.
            If Not IO.File.Exists(txtFilePath.Text) Then
                MessageBox.Show("The selected file does not exist.", "File Not Found",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DialogResult = DialogResult.None
                Return
            End If

            ' Check file extension
            Dim extension As String = IO.Path.GetExtension(txtFilePath.Text).ToLower()
            ' The extension is compared in lower case: "Bridges.ACCDB" gives ".accdb" and the ACE
            ' 12.0 provider, ".mdb" gives Jet 4.0, and a name with no extension gives "" and is
            ' rejected.
            If extension = ".mdb" Then
                SelectedConnectionString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={txtFilePath.Text}"
            ElseIf extension = ".accdb" Then
                SelectedConnectionString = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={txtFilePath.Text}"
            Else
                MessageBox.Show("Please select a valid Access database file (.mdb or .accdb).", "Invalid File Type",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DialogResult = DialogResult.None
                Return
            End If

        Else
            ' Validate SQL Server connection string
            If String.IsNullOrWhiteSpace(txtConnectionString.Text) Then
                MessageBox.Show("Please enter a SQL Server connection string.", "No Connection String",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DialogResult = DialogResult.None
                Return
            End If

            ' Only surrounding whitespace is removed; the string's contents are not checked.
            SelectedConnectionString = txtConnectionString.Text.Trim()
        End If

        ' Setting OK explicitly and closing ends the dialog, so ShowDialog returns OK with
        ' SelectedConnectionString filled.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub


End Class
