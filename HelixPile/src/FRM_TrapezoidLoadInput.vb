''' <summary>
''' Trapezoidal (distributed) loads along a pile, stage by stage. Li/Lf are the start and end
''' positions along the pile, Qx/Qz the horizontal and vertical intensities at those points. Edits
''' copies; OK replaces the group's loads and rebuilds its combinations as copies. The caller
''' shows the form.
''' </summary>
Public Class FRM_TrapezoidLoadInput
    ''' <summary>
    ''' Set only in BTN_OK_Click, so it stays False when the form is closed with Cancel or any other
    ''' way.
    ''' </summary>
    Public GetVals As Boolean
    Private Group As MOD_DesignSection.TrapLoadGroup
    Private LoadsTemp As New List(Of BasicLoadTrap)
    Private NstagesCount As Integer
    ''' <summary>
    ''' -1 means no stage has been shown yet, so the first ReadStage call exits instead of reading
    ''' an empty grid into the loads.
    ''' </summary>
    Private StageCur As Integer = -1

    Friend Sub New(ByRef LoadGroup As MOD_DesignSection.TrapLoadGroup, ByVal Nstages As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Group = LoadGroup
        ' Nstages is the index of the last stage.
        NstagesCount = Math.Max(1, Nstages + 1)
        If Group IsNot Nothing Then
            For Each L In Group.myLoads
                ' Edits go to resized copies, so the group's own loads change only when OK is
                ' pressed.
                LoadsTemp.Add(FitStages(L.copyme()))
            Next
        End If
        For i As Integer = 0 To NstagesCount - 1
            CBX_Stage.Items.Add("Stage " & i)
        Next
        Try
            LAB_Units.Text = "Positions in " & Project3D.GeneralInfo.UnitL & ", intensities in " & Project3D.GeneralInfo.UnitWL
        Catch ex As Exception
        End Try
        ' The selected index starts at -1, so this raises SelectedIndexChanged, which shows stage
        ' 0. ReadStage is skipped there because StageCur is still -1.
        CBX_Stage.SelectedIndex = 0
    End Sub

    ''' <summary>Makes the stage arrays of a load match the number of stages.</summary>
    Private Function FitStages(ByVal L As BasicLoadTrap) As BasicLoadTrap
        Dim n As Integer = NstagesCount - 1
        If L.Qxs Is Nothing OrElse L.Qxs.GetUpperBound(0) <> n Then
            Dim old As Integer = If(L.Qxs Is Nothing, -1, L.Qxs.GetUpperBound(0))
            ReDim Preserve L.Qxs(n), L.Qxf(n), L.Qys(n), L.Qyf(n), L.Qzs(n), L.Qzf(n), L.Li(n), L.Lf(n), L.IsActive(n)
            ' New slots copy the last existing stage. For example, an upper bound of 1 grown to 3
            ' fills stages 2 and 3 from stage 1. Arrays that were Nothing leave the new slots at
            ' their defaults. Shrinking only truncates, because this loop then does not run.
            For i As Integer = Math.Max(old + 1, 0) To n
                If old >= 0 Then
                    L.Qxs(i) = L.Qxs(old) : L.Qxf(i) = L.Qxf(old) : L.Qys(i) = L.Qys(old) : L.Qyf(i) = L.Qyf(old)
                    L.Qzs(i) = L.Qzs(old) : L.Qzf(i) = L.Qzf(old) : L.Li(i) = L.Li(old) : L.Lf(i) = L.Lf(old) : L.IsActive(i) = L.IsActive(old)
                End If
            Next
        End If
        Return L
    End Function

    Private Sub ShowStage(ByVal S As Integer)
        DGV_Loads.Rows.Clear()
        For Each L In LoadsTemp
            ' The column order here must match the cell indices that ReadStage reads back.
            DGV_Loads.Rows.Add(L.name, L.Li(S), L.Lf(S), L.Qxs(S), L.Qxf(S), L.Qzs(S), L.Qzf(S), L.IsActive(S), L.IsPermanent, L.IsSameAllStages)
        Next
    End Sub

    Private Function Num(ByVal v As Object) As Double
        Dim d As Double
        ' The parse result is ignored, so empty or unparsable text becomes 0. The text is parsed
        ' with the current culture.
        Double.TryParse(CStr(v), d)
        Return d
    End Function

    ''' <summary>Reads the grid into the loads for stage S (every stage when a load is the same in all).</summary>
    Private Sub ReadStage(ByVal S As Integer)
        If S < 0 Then Exit Sub
        ' Commits the cell still being edited, so its value is read too.
        DGV_Loads.EndEdit()
        For r As Integer = 0 To Math.Min(DGV_Loads.Rows.Count, LoadsTemp.Count) - 1
            Dim C = DGV_Loads.Rows(r).Cells
            Dim L As BasicLoadTrap = LoadsTemp(r)
            L.name = CStr(C(0).Value)
            L.IsPermanent = CBool(C(8).Value)
            L.IsSameAllStages = CBool(C(9).Value)
            Dim i1 As Integer = S, i2 As Integer = S
            ' A shared load takes the shown values in every stage. For example, with 3 stages,
            ' editing stage 1 writes indices 0 to 2.
            If L.IsSameAllStages Then i1 = 0 : i2 = NstagesCount - 1
            For i As Integer = i1 To i2
                L.Li(i) = Num(C(1).Value) : L.Lf(i) = Num(C(2).Value)
                L.Qxs(i) = Num(C(3).Value) : L.Qxf(i) = Num(C(4).Value)
                L.Qzs(i) = Num(C(5).Value) : L.Qzf(i) = Num(C(6).Value)
                L.IsActive(i) = CBool(C(7).Value)
            Next
        Next
    End Sub

    Private Sub CBX_Stage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Stage.SelectedIndexChanged
        ' The shown stage is saved before switching, otherwise its edits would be lost when the
        ' grid is refilled.
        ReadStage(StageCur)
        StageCur = CBX_Stage.SelectedIndex
        ShowStage(StageCur)
    End Sub

    Private Sub BTN_Add_Click(sender As Object, e As EventArgs) Handles BTN_Add.Click
        ReadStage(StageCur)
        Dim L As New BasicLoadTrap(NstagesCount)
        L.name = "Trapezoidal load " & (LoadsTemp.Count + 1)
        For i As Integer = 0 To NstagesCount - 1
            ' The load is active from the current stage onward. For example, with StageCur 1 of 3
            ' stages, stage 0 is off and stages 1 and 2 are on.
            L.IsActive(i) = (i >= StageCur)
        Next
        LoadsTemp.Add(L)
        ShowStage(StageCur)
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If DGV_Loads.CurrentRow Is Nothing Then Exit Sub
        ReadStage(StageCur)
        ' The row index equals the list index because ShowStage adds rows in list order. Reading
        ' first keeps the other rows' edits.
        LoadsTemp.RemoveAt(DGV_Loads.CurrentRow.Index)
        ShowStage(StageCur)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ReadStage(StageCur)
        If Group IsNot Nothing Then
            ' Loads are replaced by the edited objects, and the combinations are rebuilt as
            ' separate copies of them.
            Group.myLoads.Clear()
            Group.Combinations.Clear()
            For Each L In LoadsTemp
                Group.myLoads.Add(L)
                Group.Combinations.Add(L.copyme())
            Next
        End If
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
