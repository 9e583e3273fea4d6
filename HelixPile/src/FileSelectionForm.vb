' Lets the user pick a subset of a given list of file paths in a dialog. The constructor stores
' the paths in AllFiles, shows only each file name in the list box in the same order, and
' preselects every entry, so a list box index maps straight back to AllFiles. The select-all box
' sets every entry to its checked state. On OK the chosen indices become full paths in
' SelectedFiles. With nothing chosen, a warning appears, DialogResult stays None and the form
' remains open.
Partial Module ModMain
    Partial Public Class FileSelectionForm

        Public Property SelectedFiles As List(Of String)
        Public Property AllFiles As List(Of String)

        Public Sub New(ByVal files As List(Of String))
            InitializeComponent()
            AllFiles = files
            SelectedFiles = New List(Of String)
            PopulateFileList()
        End Sub

        Private Sub PopulateFileList()
            listBoxFiles.Items.Clear()
            For Each f As String In AllFiles
                listBoxFiles.Items.Add(IO.Path.GetFileName(f))
            Next f
            lblCount.Text = String.Format("Found {0} Excel files. Select files to process:", AllFiles.Count)
            For i As Integer = 0 To listBoxFiles.Items.Count - 1
                listBoxFiles.SetSelected(i, True)
            Next i
        End Sub

        Private Sub ChkSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            For i As Integer = 0 To listBoxFiles.Items.Count - 1
                listBoxFiles.SetSelected(i, chkSelectAll.Checked)
            Next i
        End Sub

        Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
            SelectedFiles.Clear()
            For Each idx As Integer In listBoxFiles.SelectedIndices
                SelectedFiles.Add(AllFiles(idx))
            Next idx
            If SelectedFiles.Count = 0 Then
                MessageBox.Show("Please select at least one file to process.", "No Files Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Return
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End Sub
    End Class
End Module
