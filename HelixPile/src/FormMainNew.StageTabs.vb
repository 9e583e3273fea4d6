' The stage tabs of the main form.
Partial Public Class FormMainNew
    ''' <summary>
    ''' Rebuilds the tabs of TBC to one per stage of DS, named after the stage, and selects the section's current stage.
    ''' </summary>
    Private Sub Update_TBstages(ByRef DS As MOD_DesignSection.DesignSection, ByRef TBC As TabControl)
        TBC.SuspendLayout()
        Do While TBC.TabPages.Count > DS.Stages.Count : TBC.TabPages.RemoveAt(TBC.TabPages.Count - 1) : Loop
        For i As Integer = 0 To DS.Stages.Count - 1
            If i >= TBC.TabPages.Count Then TBC.TabPages.Add(DS.Stages(i).Name) Else TBC.TabPages(i).Text = DS.Stages(i).Name
        Next
        TBC.ResumeLayout()
        If DS.StageCur >= 0 AndAlso DS.StageCur < TBC.TabPages.Count Then TBC.SelectedIndex = DS.StageCur
    End Sub
End Class
