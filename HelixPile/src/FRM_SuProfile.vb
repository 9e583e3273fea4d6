''' <summary>
''' Edits a list of undrained strength (Su) profiles in a modal dialog. The constructor works on a
''' copy made by CloneList, shows the form, and copies the list back into the caller's ByRef
''' argument only after OK. If the dialog closes any other way, it restores SuProfile.CounterNextTag
''' instead. LST and L are kept as parallel lists, so LST.SelectedIndex is the index into L that
''' every edit handler writes to. Selecting an item loads it into the name box, soil combo and grid.
''' IsUpdating silences the grid and field handlers while values are being loaded into them.
''' </summary>
Public Class FRM_SuProfile
    Public getVals As Boolean
    Dim L As New List(Of SuProfile)
    Dim InitCounter As Integer
    ''' <summary>
    ''' DV is the elevation step for a row the user adds to the grid; it becomes 2 when UnitSystem
    ''' is above 1.
    ''' </summary>
    Dim DV As Double = 5
    Dim IsUpdating As Boolean
    Friend Sub New(ByRef LL As List(Of SuProfile), ByRef n As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        ' Stored so that a cancelled dialog can put the tag counter back to its value when the
        ' form opened.
        InitCounter = SuProfile.CounterNextTag
        L = SuProfile.CloneList(LL)
        UpdateSoilComb(CBX_SoilIndex)
        ' LST is filled from LL while the edits go to L, so the two lists must stay in the same
        ' order.
        For Each s As SuProfile In LL
            LST.Items.Add(s.Name)
        Next
        If Project3D.GeneralInfo.UnitSystem > 1 Then DV = 2
        COL_EL.HeaderText &= "(" & Project3D.GeneralInfo.UnitL & ")"
        COL_Su.HeaderText &= "(" & Project3D.GeneralInfo.UnitC & ")"
        ' Add any initialization after the InitializeComponent() call.
        If n >= 0 Then
            ''got it
            If LL.Count > 0 Then LST.SelectedIndex = n
        Else
            ''unknwon, just selected first
            If L.Count > 0 Then LST.SelectedIndex = 0
        End If
        ' ShowDialog blocks until BTNOk hides the form or the form is closed; getVals then says
        ' which of the two happened.
        Me.ShowDialog()
        If getVals = True Then
            LL = SuProfile.CloneList(L)
        Else
            SuProfile.CounterNextTag = InitCounter
        End If
    End Sub

    Private Sub UpdateSoilComb(ByRef C As ComboBox)
        ''Aggiungo le tipologie di suoli  
        C.Items.Add("Applicable to all clays")
        ' Combo entry 0 is the "all clays" option, so combo index k matches Soils(k) and Soils(0)
        ' never appears by its own name.
        For i As Integer = 1 To Project3D.Soils.Count - 1
            C.Items.Add(Project3D.Soils(i).Name)
        Next
    End Sub

    Private Sub UpdateFRM(ByRef o As SuProfile)
        TXT_Name.Text = o.Name
        CBX_SoilIndex.SelectedIndex = o.SoilIndex
        updateSuDGV(o, DGV)
    End Sub
    Private Sub updateSuDGV(ByRef o As SuProfile, ByRef D As DataGridView)
        IsUpdating = True
        D.Rows.Clear()
        ' i starts at -1 so the first point lands in grid row 0, keeping row index equal to point
        ' index.
        Dim i As Integer = -1
        For Each p As SuProfilePoint In o.PT
            i += 1
            D.Rows.Add()
            UpdateDGVrow(D, i, p)
        Next
        IsUpdating = False
    End Sub

    Private Sub UpdateDGVrow(ByRef d As DataGridView, ByRef i As Integer, ByRef p As SuProfilePoint)
        d.Item(0, i).Value = p.EL
        d.Item(1, i).Value = p.Su
        d.Item(2, i).Value = p.OCR
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        getVals = True
        Me.Hide()
    End Sub

    Private Sub RBTN_New1_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click

        Dim o As New SuProfile(True)
        LST.Enabled = True
        L.Add(o)
        ' The name comes from the count, so names can repeat: with two profiles, delete one and
        ' add one, and the new one is "Su 2" again.
        o.Name = "Su " & L.Count
        LST.Items.Add(o.Name)
        ' Changing the selection raises LST_SelectedIndexChanged, which loads the new profile into
        ' the controls.
        LST.SelectedIndex = LST.Items.Count - 1
    End Sub

    Private Sub RBTN_Delete1_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        If LST.SelectedIndex >= 0 Then
            Dim i As Integer = LST.SelectedIndex
            L.RemoveAt(i)
            LST.Items.RemoveAt(i)
        End If
        If L.Count = 0 Then
            LST.Enabled = False
            GRB.Enabled = False
        End If
    End Sub

    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        If IsUpdating Then Exit Sub
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Exit Sub
        ' sender is late-bound here; it is TXT_Name, whose Validated event this handler takes.
        L(i).Name = sender.Text
        LST.Items.Item(i) = L(i).Name
    End Sub

    Private Sub CBX_SoiLIndx(sender As Object, e As EventArgs) Handles CBX_SoilIndex.SelectionChangeCommitted
        If IsUpdating Then Exit Sub
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Exit Sub
        L(i).SoilIndex = CBX_SoilIndex.SelectedIndex
    End Sub

    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        If LST.SelectedIndex < 0 Then Exit Sub
        Dim o As New SuProfile(True)
        L.Add(o)
        o.Name = "Su " & L.Count
        Dim i As Integer = LST.SelectedIndex
        ' Only the points are copied from the selected profile; the name and soil index come from
        ' the new instance.
        o.PT = SuProfilePoint.CloneList(L(i).PT)
        LST.Items.Add(o.Name)
        LST.SelectedIndex = LST.Items.Count - 1

    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        If LST.SelectedIndex >= 0 Then
            GRB.Enabled = True
            Dim i As Integer = LST.SelectedIndex
            UpdateFRM(L(i))
        Else
            GRB.Enabled = False
        End If
    End Sub

    Private Sub DGV_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValidated
        If IsUpdating Then Exit Sub
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim j As Integer = e.RowIndex
        ' Any exception from a value conversion is swallowed, so the grid keeps the typed text and
        ' the point keeps its old value.
        Try
            Select Case e.ColumnIndex
                Case 0
                    L(i).PT(j).EL = DGV.Item(0, j).Value
                Case 1
                    L(i).PT(j).Su = DGV.Item(1, j).Value
                Case 2
                    L(i).PT(j).OCR = DGV.Item(2, j).Value
            End Select
        Catch ex As Exception

        End Try
    End Sub


    Private Sub DGV_UserDeletedRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        If IsUpdating Then Exit Sub
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim j As Integer = e.Row.Index
        ' The grid's blank new-row line has no matching point, so deleting it must not touch PT.
        If DGV.Rows(j).IsNewRow Then Exit Sub
        L(i).PT.RemoveAt(j)
    End Sub

    Private Sub DGV_UserAddedRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV.UserAddedRow
        If IsUpdating Then Exit Sub
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim p As New SuProfilePoint
        p.OCR = 1
        ' Each added point steps down from the last one, e.g. a last EL of 10 with DV = 5 gives EL
        ' = 5. The first point keeps the default EL.
        If L(i).PT.Count > 0 Then
            Dim k As Integer = L(i).PT.Count - 1
            p.EL = L(i).PT(k).EL - DV
        End If
        L(i).PT.Add(p)
        Dim j As Integer = L(i).PT.Count - 1
        ' j is also the added grid row's index, because PT now has one point per grid row apart
        ' from the blank new-row line.
        UpdateDGVrow(DGV, j, L(i).PT(j))

    End Sub

    Private Sub BTN_MOVE_Click(sender As Object, e As EventArgs) Handles BTN_MOVE.Click
        ' This local L hides the field, so the profile list is reached through Me.L.
        Dim L As Integer = LST.SelectedIndex
        If L < 0 Then Exit Sub
        Dim DZ As Double
        If Not Double.TryParse(TXT_DZ.Text, DZ) Then Exit Sub
        Me.L(L).Move(DZ)
        updateSuDGV(Me.L(L), DGV)
    End Sub
End Class
