''' <summary>
''' A modal review dialog listing one grid row per boring-assignment result: the section, its
''' current boring with that boring's method and fitness, and the recommended boring with its method
''' and fitness. Each row gets a Reassign checkbox, pre-checked by a fitness-band rule and editable
''' only where the recommended boring differs from the original. CellFormatting colours the fitness
''' and method cells on every repaint, using the result stored in each row's Tag. When "Apply
''' Selected" is clicked, the checkbox states are copied into ReassignmentDecisions, keyed by
''' section index, before the dialog closes with OK, so the caller reads that dictionary after
''' ShowDialog returns.
''' </summary>
Public Class FRM_BoringReassignment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Held as given by the caller and walked once by PopulateDataGrid; each element is also kept
    ''' in its row's Tag for formatting.
    ''' </summary>
    Private results As List(Of FHWAcleanupMethodsForBorings.BoringAssignmentResult)
    Private dgvResults As DataGridView
    Private buttonPanel As Panel
    Private btnOK, btnCancel As Button
    Private lblTitle As Label

    ''' <summary>
    ''' Filled only by btnOK_Click, with section index mapped to checkbox state and only for rows
    ''' where the boring actually changes; Cancel leaves it untouched.
    ''' </summary>
    Public Property ReassignmentDecisions As New Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' The columns must exist before PopulateDataGrid writes cells by column name, so
    ''' InitializeForm has to run first.
    ''' </summary>
    Friend Sub New(assignmentResults As List(Of FHWAcleanupMethodsForBorings.BoringAssignmentResult))
        MyBase.New()
        results = assignmentResults
        InitializeForm()
        PopulateDataGrid()
    End Sub

    Private Sub InitializeForm()
        ' Form properties
        Me.Text = "Boring Reassignment Recommendations"
        ' A fixed dialog border plus disabled maximize means this size stays put, which Form_Load
        ' relies on when it places the buttons once.
        Me.Size = New Size(1100, 700)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ShowIcon = False
        Me.Font = New Font("Segoe UI", 9)

        ' Title label
        lblTitle = New Label()
        lblTitle.Text = "Review Recommended Boring Reassignments"
        lblTitle.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblTitle.Dock = DockStyle.Top
        lblTitle.Height = 45
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        lblTitle.BackColor = SystemColors.Control
        lblTitle.Padding = New Padding(5)

        ' Button panel
        buttonPanel = New Panel()
        buttonPanel.Height = 55
        buttonPanel.Dock = DockStyle.Bottom

        ' Cancel button
        btnCancel = New Button()
        btnCancel.Text = "Cancel"
        btnCancel.Size = New Size(100, 30)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' Setting DialogResult on the buttons makes either one close the modal dialog with that
        ' result, without needing a Close call.
        btnCancel.DialogResult = DialogResult.Cancel

        ' OK button
        btnOK = New Button()
        btnOK.Text = "Apply Selected"
        btnOK.Size = New Size(120, 30)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnOK.DialogResult = DialogResult.OK
        ' This handler runs before the dialog closes, so the decisions are collected while the
        ' grid still holds the user's edits.
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' Add buttons to panel
        buttonPanel.Controls.Add(btnOK)
        buttonPanel.Controls.Add(btnCancel)

        ' DataGridView
        dgvResults = New DataGridView()
        dgvResults.Dock = DockStyle.Fill
        dgvResults.AllowUserToAddRows = False
        dgvResults.AllowUserToDeleteRows = False
        dgvResults.AllowUserToResizeRows = False
        dgvResults.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvResults.MultiSelect = False
        dgvResults.ReadOnly = False
        dgvResults.RowHeadersVisible = False
        dgvResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgvResults.BackgroundColor = SystemColors.Window
        dgvResults.BorderStyle = BorderStyle.Fixed3D
        dgvResults.CellBorderStyle = DataGridViewCellBorderStyle.Single
        dgvResults.GridColor = SystemColors.ControlDark
        dgvResults.Font = New Font("Segoe UI", 9)
        dgvResults.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ' A fixed 40-pixel header height, together with the wrap mode set in SetupDataGridColumns,
        ' leaves room for the two-line headers built with vbCrLf.
        dgvResults.ColumnHeadersHeight = 40

        ' Setup columns
        SetupDataGridColumns()

        ' Add controls to form
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(buttonPanel)
        ' Docking is laid out from the back of the z-order to the front, so the Fill grid must be
        ' frontmost to take only the space the top label and bottom panel leave over.
        Me.Controls.Add(dgvResults)

        ' Set Z-order for proper layout
        lblTitle.SendToBack()
        dgvResults.BringToFront()

        ' Handle form load event for positioning buttons
        AddHandler Load, AddressOf Form_Load
    End Sub

    Private Sub SetupDataGridColumns()
        ' Section column
        Dim sectionColumn As New DataGridViewTextBoxColumn()
        sectionColumn.Name = "Section"
        sectionColumn.HeaderText = "Section"
        sectionColumn.ReadOnly = True
        ' With Fill sizing, the visible weights add up to 120, so this column gets 12/120, or 10%,
        ' of the grid width; the hidden columns do not count.
        sectionColumn.FillWeight = 12
        dgvResults.Columns.Add(sectionColumn)

        ' Current Boring column
        Dim currentBoringColumn As New DataGridViewTextBoxColumn()
        currentBoringColumn.Name = "CurrentBoring"
        currentBoringColumn.HeaderText = "Current" & vbCrLf & "Boring"
        currentBoringColumn.ReadOnly = True
        currentBoringColumn.FillWeight = 15
        dgvResults.Columns.Add(currentBoringColumn)

        ' Current Method column
        Dim currentMethodColumn As New DataGridViewTextBoxColumn()
        currentMethodColumn.Name = "CurrentMethod"
        currentMethodColumn.HeaderText = "Current" & vbCrLf & "Method"
        currentMethodColumn.ReadOnly = True
        currentMethodColumn.FillWeight = 18
        dgvResults.Columns.Add(currentMethodColumn)

        ' Current Fitness column
        Dim currentFitnessColumn As New DataGridViewTextBoxColumn()
        currentFitnessColumn.Name = "CurrentFitness"
        currentFitnessColumn.HeaderText = "Current" & vbCrLf & "Fitness"
        currentFitnessColumn.ReadOnly = True
        currentFitnessColumn.FillWeight = 15
        dgvResults.Columns.Add(currentFitnessColumn)

        ' Recommended Boring column
        Dim recommendedBoringColumn As New DataGridViewTextBoxColumn()
        recommendedBoringColumn.Name = "RecommendedBoring"
        recommendedBoringColumn.HeaderText = "Recommended" & vbCrLf & "Boring"
        recommendedBoringColumn.ReadOnly = True
        recommendedBoringColumn.FillWeight = 15
        dgvResults.Columns.Add(recommendedBoringColumn)

        ' Recommended Method column
        Dim recommendedMethodColumn As New DataGridViewTextBoxColumn()
        recommendedMethodColumn.Name = "RecommendedMethod"
        recommendedMethodColumn.HeaderText = "Recommended" & vbCrLf & "Method"
        recommendedMethodColumn.ReadOnly = True
        recommendedMethodColumn.FillWeight = 18
        dgvResults.Columns.Add(recommendedMethodColumn)

        ' Recommended Fitness column
        Dim recommendedFitnessColumn As New DataGridViewTextBoxColumn()
        recommendedFitnessColumn.Name = "RecommendedFitness"
        recommendedFitnessColumn.HeaderText = "Recommended" & vbCrLf & "Fitness"
        recommendedFitnessColumn.ReadOnly = True
        recommendedFitnessColumn.FillWeight = 15
        dgvResults.Columns.Add(recommendedFitnessColumn)

        ' Reassign checkbox column
        Dim reassignColumn As New DataGridViewCheckBoxColumn()
        reassignColumn.Name = "Reassign"
        reassignColumn.HeaderText = "Reassign"
        ' Only this column is editable, and PopulateDataGrid further locks individual cells on
        ' rows that are not reassignments.
        reassignColumn.ReadOnly = False
        reassignColumn.FillWeight = 12
        dgvResults.Columns.Add(reassignColumn)

        ' Hidden columns for selection handling
        Dim sectionIndexColumn As New DataGridViewTextBoxColumn()
        sectionIndexColumn.Name = "SectionIndex"
        sectionIndexColumn.Visible = False
        dgvResults.Columns.Add(sectionIndexColumn)

        Dim isReassignColumn As New DataGridViewTextBoxColumn()
        isReassignColumn.Name = "IsReassignment"
        isReassignColumn.Visible = False
        dgvResults.Columns.Add(isReassignColumn)

        ' Set header cell style
        dgvResults.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        dgvResults.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.ControlLight
        dgvResults.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvResults.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True

        ' Add event handlers for color coding and checkbox logic
        AddHandler dgvResults.CellFormatting, AddressOf dgvResults_CellFormatting
        AddHandler dgvResults.CellValueChanged, AddressOf dgvResults_CellValueChanged
        ' Without the dirty-state handler, a checkbox click would stay uncommitted until the cell
        ' lost focus, and a Value read at OK time could then miss the last click.
        AddHandler dgvResults.CurrentCellDirtyStateChanged, AddressOf dgvResults_CurrentCellDirtyStateChanged
    End Sub

    Private Sub PopulateDataGrid()
        dgvResults.Rows.Clear()

        For Each result In results
            ' Get current boring fitness score
            Dim currentFitness = GetCurrentBoringFitness(result)
            Dim currentMethod = GetCurrentBoringMethod(result)
            Dim isReassignment = (result.NewBoringIndex <> result.OriginalBoringIndex)
            ' 0.9 to 1.1 is the same band ApplyFitnessColorCoding paints green, so a checked box
            ' lines up with a green recommended cell.
            Dim recommendedAcceptable = (result.BestFitnessScore >= 0.9 AndAlso result.BestFitnessScore <= 1.1)
            Dim currentAcceptable = (currentFitness >= 0.9 AndAlso currentFitness <= 1.1)

            ' Checkbox should be checked if: reassignment + recommended acceptable + current not acceptable
            Dim shouldCheck = isReassignment AndAlso recommendedAcceptable AndAlso Not currentAcceptable

            ' Add row with dual information
            Dim rowIndex = dgvResults.Rows.Add()
            Dim row = dgvResults.Rows(rowIndex)

            ' Set section and current data
            row.Cells("Section").Value = result.DesignSectionIndex.ToString()
            row.Cells("CurrentBoring").Value = result.OriginalBoringIndex.ToString()
            row.Cells("CurrentMethod").Value = currentMethod
            ' GetCurrentBoringFitness returns 0 when no successful test exists for the original
            ' boring, so a missing calculation and a non-positive score both show "Failed"; 0.95
            ' shows as "0.950".
            If currentFitness > 0 Then
                row.Cells("CurrentFitness").Value = currentFitness.ToString("F3")
            Else
                row.Cells("CurrentFitness").Value = "Failed"
            End If

            ' Set recommended data
            row.Cells("RecommendedBoring").Value = result.NewBoringIndex.ToString()
            ' An empty method name is shown as "Description", matching the fallback used in
            ' GetCurrentBoringMethod, so the two method columns compare alike.
            row.Cells("RecommendedMethod").Value = If(String.IsNullOrEmpty(result.BestMethod),
                                               "Description", result.BestMethod)
            If result.BestFitnessScore > 0 Then
                row.Cells("RecommendedFitness").Value = result.BestFitnessScore.ToString("F3")
            Else
                row.Cells("RecommendedFitness").Value = "Failed"
            End If

            ' Set reassign checkbox
            If isReassignment Then
                row.Cells("Reassign").Value = shouldCheck
                row.Cells("Reassign").ReadOnly = False  ' Enabled
            Else
                row.Cells("Reassign").Value = False
                ' Cell-level ReadOnly overrides the column's editable setting, so rows that keep
                ' their boring cannot be ticked and always report False.
                row.Cells("Reassign").ReadOnly = True  ' Disabled for non-reassignments
            End If

            ' Set hidden data for selection handling
            row.Cells("SectionIndex").Value = result.DesignSectionIndex
            row.Cells("IsReassignment").Value = isReassignment
            ' The result object is kept on the row so the formatting handler can recolour cells
            ' from the raw numbers rather than the formatted text.
            row.Tag = result
        Next
    End Sub


    Private Sub dgvResults_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex >= 0 Then
            Dim row = dgvResults.Rows(e.RowIndex)
            Dim result = CType(row.Tag, FHWAcleanupMethodsForBorings.BoringAssignmentResult)

            ' Skip formatting for rows with no result data
            If result.DesignSectionIndex = 0 AndAlso result.OriginalBoringIndex = 0 Then Return

            ' Color coding for fitness scores (both current and recommended)
            If e.ColumnIndex = dgvResults.Columns("CurrentFitness").Index Then
                ' Color coding for current fitness score
                Dim currentFitness = GetCurrentBoringFitness(result)
                ' Colour comes from the raw fitness, not the cell text, so a "Failed" cell falls
                ' into the gray branch because its value is 0.
                ApplyFitnessColorCoding(e.CellStyle, currentFitness)

            ElseIf e.ColumnIndex = dgvResults.Columns("RecommendedFitness").Index Then
                ' Color coding for recommended fitness score
                ApplyFitnessColorCoding(e.CellStyle, result.BestFitnessScore)

            ElseIf e.ColumnIndex = dgvResults.Columns("RecommendedBoring").Index Then
                ' Highlight if reassignment
                If result.NewBoringIndex <> result.OriginalBoringIndex Then
                    e.CellStyle.Font = New Font("Segoe UI", 9, FontStyle.Bold)
                    e.CellStyle.ForeColor = Color.Blue
                End If

            ElseIf e.ColumnIndex = dgvResults.Columns("RecommendedMethod").Index Then
                ' Color coding for method
                ApplyMethodColorCoding(e.CellStyle, e.Value?.ToString())
                ' Highlight if different from current method
                Dim currentMethod = GetCurrentBoringMethod(result)
                ' The same "Description" fallback is applied here as in PopulateDataGrid; when the
                ' original boring failed, GetCurrentBoringMethod yields "Boring", so the
                ' recommended method is always bolded in that case.
                If If(String.IsNullOrEmpty(result.BestMethod), "Description", result.BestMethod) <> currentMethod Then
                    e.CellStyle.Font = New Font("Segoe UI", 9, FontStyle.Bold)
                    e.CellStyle.ForeColor = Color.DarkGreen
                End If

            ElseIf e.ColumnIndex = dgvResults.Columns("CurrentMethod").Index Then
                ' Color coding for method
                ApplyMethodColorCoding(e.CellStyle, e.Value?.ToString())

            ElseIf e.ColumnIndex = dgvResults.Columns("Reassign").Index Then
                ' Disable checkbox for non-reassignments
                If Not CBool(row.Cells("IsReassignment").Value) Then
                    e.CellStyle.BackColor = Color.LightGray
                    e.CellStyle.ForeColor = Color.DarkGray
                End If
            End If

            ' Center align all cells
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
    End Sub

    Private Sub ApplyFitnessColorCoding(cellStyle As DataGridViewCellStyle, fitness As Double)
        ' Bands: values at or below 0 are gray (failed), 0.9 to 1.1 green, 0.75 to 1.25 yellow and
        ' anything else pink; for example, 0.8 and 1.2 give yellow and 1.3 gives pink.
        If fitness > 0 Then
            If fitness >= 0.9 AndAlso fitness <= 1.1 Then
                cellStyle.BackColor = Color.LightGreen
            ElseIf fitness >= 0.75 AndAlso fitness <= 1.25 Then
                cellStyle.BackColor = Color.LightYellow
            Else
                cellStyle.BackColor = Color.LightPink
            End If
        Else
            cellStyle.BackColor = Color.LightGray  ' Failed calculations
        End If
    End Sub

    Private Sub ApplyMethodColorCoding(cellStyle As DataGridViewCellStyle, method As String)
        ' The match ignores case through ToUpper; names not listed, including the "Boring"
        ' fallback, become white, and a null or empty name leaves the style unchanged.
        If Not String.IsNullOrEmpty(method) Then
            Select Case method.ToUpper()
                Case "DESCRIPTION"
                    cellStyle.BackColor = Color.LightBlue
                Case "SPT"
                    cellStyle.BackColor = Color.LightCyan
                Case "CPT-ESLAMI", "CPT-LCPC", "CPT-EC7"
                    cellStyle.BackColor = Color.LightSalmon
                Case Else
                    cellStyle.BackColor = Color.White
            End Select
        End If
    End Sub

    Private Sub dgvResults_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        ' Commit the changes immediately for checkbox columns
        If dgvResults.IsCurrentCellDirty Then
            ' Committing on every dirty change makes checkbox toggles take effect at once and
            ' raises CellValueChanged without waiting for the cell to lose focus.
            dgvResults.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvResults_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex >= 0 Then
            Dim columnIndex = e.ColumnIndex
            Dim reassignColIndex = dgvResults.Columns("Reassign").Index
        End If
    End Sub

    ''' <summary>
    ''' Scans the tested borings for the first successful entry matching the original boring index;
    ''' 0 signals that none was found, and callers treat that as "Failed".
    ''' </summary>
    Private Function GetCurrentBoringFitness(result As FHWAcleanupMethodsForBorings.BoringAssignmentResult) As Double
        ' Get the current boring's fitness score from tested borings
        For Each tested In result.TestedBorings
            If tested.BoringIndex = result.OriginalBoringIndex AndAlso tested.CalculationSuccessful Then
                Return tested.FitnessScore
            End If
        Next
        Return 0  ' Current boring had failed calculation
    End Function

    ''' <summary>
    ''' Uses the same first-match search as GetCurrentBoringFitness, so the method and fitness shown
    ''' always come from the same tested entry.
    ''' </summary>
    Private Function GetCurrentBoringMethod(result As FHWAcleanupMethodsForBorings.BoringAssignmentResult) As String
        ' Get the current boring's method used in its calculation
        For Each tested In result.TestedBorings
            If tested.BoringIndex = result.OriginalBoringIndex AndAlso tested.CalculationSuccessful Then
                Return If(String.IsNullOrEmpty(tested.MethodUsed), "Description", tested.MethodUsed)
            End If
        Next
        Return "Boring"  ' Fallback
    End Function

    ''' <summary>
    ''' Unlike GetCurrentBoringMethod, this takes any boring index, skips successful entries with an
    ''' empty method name and continues searching, and falls back to "Description" on no match or on
    ''' an exception.
    ''' </summary>
    Private Function DetermineMethodFromSettings(result As FHWAcleanupMethodsForBorings.BoringAssignmentResult, boringIndex As Integer) As String
        Try
            ' Get the method directly from the MethodUsed property that was stored during the calculation
            For Each tested In result.TestedBorings
                If tested.BoringIndex = boringIndex AndAlso tested.CalculationSuccessful AndAlso Not String.IsNullOrEmpty(tested.MethodUsed) Then
                    ' Return the actual method that was used in the calculation
                    Return tested.MethodUsed
                End If
            Next
            Return "Description"  ' Fallback
        Catch ex As Exception
            Return "Description"  ' Fallback on any error
        End Try
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' Collect reassignment decisions from checkboxes
        ReassignmentDecisions.Clear()

        For Each row As DataGridViewRow In dgvResults.Rows
            ' The Nothing check guards the CBool conversion; only reassignment rows become
            ' entries, so a section missing from the dictionary means its boring stays as it was.
            If row.Cells("IsReassignment").Value IsNot Nothing AndAlso CBool(row.Cells("IsReassignment").Value) Then
                Dim sectionIndex As Integer = CInt(row.Cells("SectionIndex").Value)
                Dim shouldReassign As Boolean = CBool(row.Cells("Reassign").Value)
                ' Assigning through the indexer instead of calling Add means a repeated section
                ' index overwrites the earlier row's choice rather than throwing.
                ReassignmentDecisions(sectionIndex) = shouldReassign
            End If
        Next
    End Sub

    ''' <summary>
    ''' This must be called by the owner after construction; the buttons sit at fixed left-hand
    ''' positions in the bottom panel, clear of the OK and Cancel buttons placed on the right.
    ''' </summary>
    Public Sub AddSelectAllButtons()
        ' Select All button
        Dim selectAllBtn As New Button()
        selectAllBtn.Text = "Select All"
        selectAllBtn.Size = New Size(80, 30)
        selectAllBtn.Location = New Point(10, 12)
        AddHandler selectAllBtn.Click, Sub() SetAllCheckboxes(True)

        ' Select None button
        Dim selectNoneBtn As New Button()
        selectNoneBtn.Text = "Select None"
        selectNoneBtn.Size = New Size(80, 30)
        selectNoneBtn.Location = New Point(100, 12)
        AddHandler selectNoneBtn.Click, Sub() SetAllCheckboxes(False)

        buttonPanel.Controls.Add(selectAllBtn)
        buttonPanel.Controls.Add(selectNoneBtn)
    End Sub

    Private Sub SetAllCheckboxes(checked As Boolean)
        For Each row As DataGridViewRow In dgvResults.Rows
            ' The same filter as btnOK_Click skips locked non-reassignment rows, so "Select All"
            ' never ticks a row whose boring is unchanged.
            If row.Cells("IsReassignment").Value IsNot Nothing AndAlso CBool(row.Cells("IsReassignment").Value) Then
                row.Cells("Reassign").Value = checked
            End If
        Next
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs)
        ' Position buttons perfectly - OK then Cancel across bottom-right
        btnCancel.Location = New Point(buttonPanel.Width - btnCancel.Width - 15, 12)
        btnOK.Location = New Point(btnCancel.Left - btnOK.Width - 10, 12)
    End Sub

End Class
