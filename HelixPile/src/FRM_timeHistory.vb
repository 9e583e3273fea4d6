' Edits the shared list of time-history multiplier records in a dialog, working on a separate list
' that is only handed to DynamicExcitation.TimeHistoryMultipliers when OK is pressed. The list box
' picks a record: recordToForm fills the name box and grid from it, and FormToRecord writes the
' grid back after a validated numeric cell. triggerCellChange is cleared while the grid is being
' refilled, so validation during the refill writes nothing back. drawPoints plots the selected
' record's t and m values as one curve.
Imports correlationControl

Public Class FRM_timeHistory
    Public control_pressed As Boolean = Nothing
    Public timehistoryMultiplierTemp As New List(Of timeHistoryMultiplier)
    Public Sub New()
        InitializeComponent()
        LST_Records.SelectionMode = SelectionMode.One
        ' Records are added through copyMe into the working list. Cancel closes without assigning
        ' this list back.
        For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1
            Me.timehistoryMultiplierTemp.Add(DynamicExcitation.TimeHistoryMultipliers(i).copyMe)
        Next
        For i = 0 To timehistoryMultiplierTemp.Count - 1
            LST_Records.Items.Add(timehistoryMultiplierTemp(i).name)
        Next
        ' GroupBox3 is only enabled here when at least one record exists.
        If Me.timehistoryMultiplierTemp.Count > 0 Then
            GroupBox3.Enabled = True
        End If
        If LST_Records.Items.Count > 0 Then
            LST_Records.SelectedIndex = 0
            drawPoints()
        End If
    End Sub
    Public Sub recordToForm(ByRef record As timeHistoryMultiplier)
        Me.TXT_Name.Text = record.name
        DGV_data.Rows.Clear()
        For i = 0 To record.m.Count - 1
            ' Each row holds one t and m pair. The loop runs over m's count, so t needs at least
            ' as many entries.
            Me.DGV_data.Rows.Add(New String() {record.t(i), record.m(i)})
        Next

    End Sub
    Public Sub FormToRecord(ByRef record As timeHistoryMultiplier)
        record.t.Clear()
        record.m.Clear()
        ' The name is not read from the form here. TXT_Name's Validated handler stores it instead.
        Me.TXT_Name.Text = record.name
        For i = 0 To DGV_data.Rows.Count - 1
            record.t.Add(DGV_data.Rows(i).Cells(0).Value)
            record.m.Add(DGV_data.Rows(i).Cells(1).Value)
        Next
    End Sub

    Private Sub New_record_Click(sender As System.Object, e As System.EventArgs) Handles RBTN_New1.Click
        ' The default name uses count plus one. With two records the new one is "record 3", so
        ' after deletions two records can share a name.
        Me.timehistoryMultiplierTemp.Add(New timeHistoryMultiplier("record " & Me.timehistoryMultiplierTemp.Count + 1))
        Me.LST_Records.Items.Add(Me.timehistoryMultiplierTemp.Last.name)
        triggerCellChange = False
        Call recordToForm(Me.timehistoryMultiplierTemp.Last)
        triggerCellChange = True
        ' Setting SelectedIndex raises SelectedIndexChanged, which reloads the same record with
        ' the guard cleared.
        LST_Records.SelectedIndex = Me.timehistoryMultiplierTemp.Count - 1
        GroupBox3.Enabled = True
    End Sub

    Private Sub RBTN_Delete_TunnelSection_Click(sender As Object, e As System.EventArgs) Handles RBTN_Delete1.Click
        Dim index As Integer = LST_Records.SelectedIndex
        ' Nothing is removed without a selection or when only one record is left, so this button
        ' never empties the list.
        If index < 0 Or LST_Records.Items.Count = 1 Then Exit Sub

        Me.timehistoryMultiplierTemp.RemoveAt(index)
        LST_Records.Items.RemoveAt(index)
    End Sub
    Public triggerCellChange As Boolean = True
    Private Sub LST_Records_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles LST_Records.SelectedIndexChanged
        triggerCellChange = False

        If LST_Records.SelectedIndex > -1 Then
            Call recordToForm(Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex))
        End If

        triggerCellChange = True
    End Sub

    ''' <summary>
    ''' This runs on Validated, not TextChanged. It renames both the record and its list entry once
    ''' the box passes validation.
    ''' </summary>
    Private Sub TXT_Name_TextChanged(sender As Object, e As System.EventArgs) Handles TXT_Name.Validated
        If LST_Records.SelectedIndex > -1 Then
            Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).name = TXT_Name.Text
            LST_Records.Items(LST_Records.SelectedIndex) = TXT_Name.Text
        End If
    End Sub

    Private Sub BTNOk_Click(sender As System.Object, e As System.EventArgs) Handles BTNOk.Click
        ' The working list itself is assigned, not a copy.
        DynamicExcitation.TimeHistoryMultipliers = Me.timehistoryMultiplierTemp
        Me.Close()
    End Sub

    Private Sub BTNCancel_Click(sender As System.Object, e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles BTN_addPoint.Click
        ' A new point starts at 0,0. The record only picks it up when a grid cell is next
        ' validated.
        DGV_data.Rows.Add(New String() {0, 0})
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles BTN_deletePoint.Click
        ' Removing from the highest index down keeps the lower indices valid during the loop.
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DGV_data)
            DGV_data.Rows.RemoveAt(rowIndex)
        Next
    End Sub
    Private Sub DGV_data_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DGV_data.KeyDown
        ' The Control state is tracked across KeyDown and KeyUp, because V arrives as a separate
        ' key event.
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.RControlKey Then
            control_pressed = True
        End If
        If e.KeyCode = Keys.V And control_pressed = True Then
            control_pressed = False
            Dim clipboardText As String = Clipboard.GetText()
            Dim vlines() As String = Split("" & vbTab & "", vbCrLf, , )
            ' Clipboard lines are split on CR LF, and each line is split on tabs. Only lines with
            ' exactly two fields are added, so "0.5<tab>1.2" appends t=0.5, m=1.2, while
            ' three-column or blank lines are skipped.
            Dim vcell() As String = Split(clipboardText, vbCrLf, , )
            For i As Integer = 0 To vcell.Length - 1
                vlines = Split(vcell(i), vbTab, , )
                If vlines.Length = 2 Then
                    Me.DGV_data.Rows.Add(New String() {vlines(0), vlines(1)})
                End If
            Next i
        End If
    End Sub
    Private Sub DGV_data_Keyup(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DGV_data.KeyUp
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.RControlKey Then
            control_pressed = False
        End If
    End Sub
    Private Sub DGV_data_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_data.CellValidated
        ' During a refill, both the write-back and the message are skipped.
        If triggerCellChange = True Then

            ' Only the validated cell is checked. FormToRecord then copies every row.
            If IsNumeric(Me.DGV_data.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then
                If Me.LST_Records.SelectedIndex > -1 Then
                    Call FormToRecord(Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex))
                End If
            Else
                MsgBox("add Numeric values!", MsgBoxStyle.Critical)
            End If
        End If
        Call drawPoints()
    End Sub
    Sub drawPoints()
        If LST_Records.SelectedIndex > -1 Then
            ' Any exception, such as a t or m value that can't convert to Double, is swallowed.
            ' Since the curves were already cleared, the plot is left empty.
            Try
                CVP_Multiplier.clearCurves()
                ' Dim X(n - 1) gives n elements, so a record with no points gives empty arrays.
                Dim X(Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).m.Count - 1) As Double
                Dim Y(Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).m.Count - 1) As Double
                For i = 0 To Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).m.Count - 1
                    X(i) = Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).t(i)
                    Y(i) = Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).m(i)
                Next
                Dim p As New correlationControl.GraphCurve(Me.timehistoryMultiplierTemp(LST_Records.SelectedIndex).name, Color.Black, X, Y)

                CVP_Multiplier.addCurve(p)

            Catch ex As Exception

            End Try
        End If

    End Sub
End Class
