''' <summary>
''' Modal dialog that edits an area load. The constructor fills the type list and copies the
''' caller's load into the working copy tempLA. It then loads the controls from that copy and shows
''' the dialog. Only when OK sets GetVals does Getfrm write the controls and the working perimeter
''' back into the caller's object; Cancel leaves it untouched. One checkbox switches between a
''' single load value for all stages and a per-stage grid of active flags and values.
''' </summary>
Public Class FRM_AreaLoad

#Region "Properties"
    Public GetVals As Boolean
    Dim tempLA As New AreaLoad
#End Region

#Region "Form Procedures"
    Public Sub New(ByRef LA As Object, ByRef MyN As Int32)

        ' This call is required by the designer.
        InitializeComponent()
        UpdateLoadTypes(Me.CBX_Type)
        Me.LAB_Q1.Text = GeneralInfo.UnitS

        ' The dialog edits this copy, so the caller's object changes only in Getfrm, after OK.
        LA.Copy(tempLA)

        Updatefrm(tempLA, MyN)
        ' Blocks until OK or Cancel hides the form; execution then resumes to decide whether to
        ' write back.
        Me.ShowDialog()
        If Me.GetVals = True Then
            Getfrm(LA, MyN)
        End If

    End Sub
    Private Sub Getfrm(ByRef L As AreaLoad, ByRef MyN As Int32)

        L.Name = Me.TXT_Name.Text
        L.IsFullAreaLoad = Me.CHK_ApplyToFullArea.Checked
        ' Guarantees index 0 exists before q is assigned below.
        If L.Load.Count = 0 Then L.Load.Add(New StageAreaLoadParameters())
        Try
            L.Load.Item(0).q = CDbl(Me.TXT_q.Text)
        Catch ex As Exception
            ' On non-numeric input the entry keeps its previous q and the box shows a marker
            ' instead.
            Me.TXT_q.Text = "Not defined"
        End Try
        L.Type = Me.CBX_Type.SelectedIndex
        L.IsSameAllStages = Me.CHK_ApplySameAllStages.Checked
        If L.IsSameAllStages Then
            ' Clamped to the last stage entry so a current stage past the list still sets the
            ' active state of an existing entry.
            Dim j As Int32 = Math.Min(MyN, L.Load.Count - 1)
            L.Load(j).IsActive = Me.CHK_IsActive.Checked
            For i = 0 To L.Load.Count - 1
                ' A non-numeric box (including the marker set above) leaves every stage's q
                ' unchanged.
                If IsNumeric(Me.TXT_q.Text) Then L.Load.Item(i).q = CDbl(Me.TXT_q.Text)
            Next i

        Else
            ' Per-stage mode rebuilds the list from the grid, one entry per row: column 0 equal to
            ' 1 means active, and column 1 holds q.
            L.Load.Clear()
            If Me.DGV.Rows.Count > 0 Then
                For i = 0 To Me.DGV.Rows.Count - 1
                    L.Load.Add(New StageAreaLoadParameters())
                    If Me.DGV.Item(0, i).Value = 1 Then
                        L.Load.Item(i).IsActive = True
                    Else
                        L.Load.Item(i).IsActive = False
                    End If
                    L.Load.Item(i).q = CDbl(Me.DGV.Item(1, i).Value)
                Next i
            End If

        End If

        L.Perim = New SurfaceLine
        ' A fresh perimeter is filled from the working copy, so point edits reach the caller only
        ' on OK.
        Me.tempLA.Perim.Copy(Me.tempLA.Perim, L.Perim)
    End Sub
    Private Sub UpdateLoadTypes(ByRef B As ComboBox)
        B.Items.Clear()
        ' The item order follows LoadType_Describe, so SelectedIndex is stored directly as Type.
        For i = 0 To LoadType.LoadType_Describe.GetUpperBound(0)
            B.Items.Add(LoadType.LoadType_Describe(i))
        Next
    End Sub
    Private Sub Updatefrm(ByRef L As AreaLoad, ByRef MyN As Int32)

        Me.TXT_Name.Text = L.Name
        Me.CHK_ApplyToFullArea.Checked = L.IsFullAreaLoad
        Me.CBX_Type.SelectedIndex = L.Type
        Me.CHK_ApplySameAllStages.Checked = L.IsSameAllStages
        ' The two groups are shown mutually exclusively: F1 for a single value, F2 for the grid.
        Me.GRB_F2.Visible = Not CHK_ApplySameAllStages.Checked
        Me.GRB_F1.Visible = Me.CHK_ApplySameAllStages.Checked
        Me.CHK_IsActive.Checked = L.IsActive(MyN)
        If Me.CHK_ApplySameAllStages.Checked Then
            Try
                Me.TXT_q.Text = L.Load.Item(0).q
            Catch ex As Exception
                Me.TXT_q.Text = "Not defined"
            End Try
        End If
        ' The grid is filled even in single-value mode, so toggling the checkbox shows per-stage
        ' data.
        If L.Load.Count > 0 Then
            UpdateGrid(L, DGV)
        End If


    End Sub
    Private Sub CHK_ApplyToFullArea_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ApplyToFullArea.CheckedChanged
        ' Picking points is offered only when the load does not cover the full area.
        BTN_EditPTS.Visible = Not CHK_ApplyToFullArea.Checked
    End Sub
#End Region

#Region "Button OK"
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
#End Region

    Private Sub CHK_ApplySameAllStages_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.CheckedChanged
        Me.GRB_F2.Visible = Not CHK_ApplySameAllStages.Checked
        Me.GRB_F1.Visible = Me.CHK_ApplySameAllStages.Checked
    End Sub
    Private Sub UpdateGrid(ByRef L As AreaLoad, ByRef D As DataGridView)
        D.Rows.Clear()
        ' Here MyN is the current design section's stage count, not the stage index passed to the
        ' constructor.
        Dim MyN As Int32 = Project3D.DesignSections(nDesignSection).GetNumberOfStages
        If L.Load.Count > 0 Then
            Try
                ' Any failure while resizing is ignored, so the grid still shows the existing
                ' entries.
                L.AdjustForNumberOfStages(MyN)
            Catch ex As Exception

            End Try
            For i = 0 To L.Load.Count - 1
                D.Rows.Add()
                If L.IsActive(i) Then
                    D.Item(0, i).Value = 1
                Else
                    D.Item(0, i).Value = 0
                End If

                D.Item(1, i).Value = L.Load.Item(i).q
                ' Rows with an index above MyN get no stage name in their header.
                If i <= MyN Then
                    D.Rows.Item(i).HeaderCell.Value = Project3D.DesignSections(nDesignSection).Stages(i).Name
                End If
            Next i
        End If

    End Sub

    Private Sub BTN_EditPTS_Click(sender As Object, e As EventArgs) Handles BTN_EditPTS.Click
        Dim Temp As Object = Me.tempLA.Perim
        Dim EditForm As New FRM_EditSurfaceLine(Temp)
        ' Whatever the edit form leaves in Temp becomes the working perimeter used by Getfrm.
        Me.tempLA.Perim = Temp
    End Sub
End Class
