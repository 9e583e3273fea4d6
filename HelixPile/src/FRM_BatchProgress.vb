' Shows an always-on-top window that reports batch progress and collects a cancel request.
' UpdateProgress and SetCompleted can be called from any thread, because they hand the work to the
' UI thread before touching the bar or labels. The Cancel button's caption doubles as the
' completion state. Until SetCompleted changes it to "Close", clicking or closing only raises
' IsCancelled. After that, the same button closes the form.
Imports System.Windows.Forms
Imports System.Drawing
Public Class FRM_BatchProgress
    Inherits System.Windows.Forms.Form

    ' Properties for communication with the batch processor
    Public Property IsCancelled As Boolean = False
    Public Property CurrentProjectName As String = ""
    Public Property StatusText As String = ""

    ''' <summary>
    ''' Builds the controls first, then applies the window settings; TopMost keeps this window above
    ''' others while the batch runs.
    ''' </summary>
    Friend Sub New()
        InitializeProgressForm()
        
        ' Window settings for modeless operation
        ShowIcon = False
        ShowInTaskbar = False
        BackColor = Color.FromArgb(213, 228, 242)
        
        TopMost = True
    End Sub

    Private Sub InitializeProgressForm()
        ' Form settings
        Text = "Batch Processing Progress"
        Size = New Size(500, 200)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ControlBox = False
        
        ' Status label
        lblStatus = New Label()
        lblStatus.Text = "Initializing batch processing..."
        lblStatus.Location = New Point(15, 15)
        lblStatus.Size = New Size(460, 20)
        lblStatus.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold)
        
        ' Current project label
        lblCurrentProject = New Label()
        lblCurrentProject.Text = "Current Project: None"
        lblCurrentProject.Location = New Point(15, 45)
        lblCurrentProject.Size = New Size(460, 20)
        lblCurrentProject.Font = New Font("Microsoft Sans Serif", 8.5)
        
        ' Progress bar
        progressBar = New ProgressBar()
        progressBar.Location = New Point(15, 75)
        progressBar.Size = New Size(460, 25)
        progressBar.Style = ProgressBarStyle.Continuous
        progressBar.Minimum = 0
        progressBar.Maximum = 100
        progressBar.Value = 0
        
        ' Progress percentage label
        lblProgress = New Label()
        lblProgress.Text = "0 of 0 projects processed"
        lblProgress.Location = New Point(15, 110)
        lblProgress.Size = New Size(460, 20)
        lblProgress.Font = New Font("Microsoft Sans Serif", 8.5)
        lblProgress.TextAlign = ContentAlignment.MiddleCenter
        
        ' Cancel button
        btnCancel = New Button()
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(210, 140)
        btnCancel.Size = New Size(80, 30)
        
        ' Add controls to form
        Controls.AddRange({lblStatus, lblCurrentProject, progressBar, lblProgress, btnCancel})
    End Sub

    ''' <summary>
    ''' Sets the bar to the share of items done: index 3 of 8 gives 3/8*100 = 37.5, which CInt
    ''' rounds to 38. Math.Min keeps an index past the total from exceeding the bar's Maximum of
    ''' 100. With a total of zero the bar keeps its value but the labels still change. DoEvents at
    ''' the end pumps pending messages, so a Cancel click can register while a caller runs its loop
    ''' on the UI thread.
    ''' </summary>
    Public Sub UpdateProgress(currentIndex As Integer, totalCount As Integer, projectName As String, status As String)
        ' Thread-safe UI update
        If Me.InvokeRequired Then
            ' Invoke waits for the UI thread to finish the update, so a worker-thread caller is
            ' held until the display has changed.
            Me.Invoke(Sub() UpdateProgress(currentIndex, totalCount, projectName, status))
            Return
        End If

        ' Update progress bar
        If totalCount > 0 Then
            progressBar.Value = Math.Min(100, CInt((currentIndex / totalCount) * 100))
        End If

        ' Update labels
        lblCurrentProject.Text = $"Current Project: {projectName}"
        lblStatus.Text = status
        lblProgress.Text = $"{currentIndex} of {totalCount} projects processed"
        
        ' Allow the UI to update
        Application.DoEvents()
    End Sub

    Public Sub SetCompleted(successCount As Integer, errorCount As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(Sub() SetCompleted(successCount, errorCount))
            Return
        End If

        ' Fills the bar no matter how many items were reported, including after a cancel request.
        progressBar.Value = 100
        lblStatus.Text = "Batch processing completed!"
        lblCurrentProject.Text = $"Finished: {successCount} successful, {errorCount} errors"
        ' Re-enabling is needed because a cancel click disabled the button; the new caption
        ' switches both the click handler and OnFormClosing over to allowing the close.
        btnCancel.Text = "Close"
        btnCancel.Enabled = True
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The caption is the only record of completion, so this text must match what SetCompleted
        ' sets exactly.
        If btnCancel.Text = "Close" Then
            Me.Close()
        Else
            ' The form only raises this flag; stopping the work is left to whatever code reads
            ' IsCancelled.
            IsCancelled = True
            lblStatus.Text = "Cancelling... please wait"
            btnCancel.Enabled = False
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Passing Nothing to the click handler works because it never reads its arguments.
        If btnCancel.Text <> "Close" AndAlso e.CloseReason = CloseReason.UserClosing Then
            ' If not completed, set cancel flag instead of closing
            e.Cancel = True
            ' A user close before completion is refused and treated as a cancel request, so the window
            ' stays open until SetCompleted has run. Other close reasons proceed.
            btnCancel_Click(Nothing, Nothing)
        End If
        ' The base call still runs, so FormClosing subscribers receive the event with e.Cancel
        ' already set.
        MyBase.OnFormClosing(e)
    End Sub
End Class
