' Ribbon fillers of the main form used by UpdateHelicalPileAnalysisSettings: the exposure and downdrag split buttons
' and the dynamic post-processing time steps.
Imports HelixPile.MOD_3D_Project

Partial Public Class FRM_Main
    ''' <summary>Shows the exposure class (0 non aggressive, 1 mild, 2 moderate, 3 severe) on SPLT_EXPOSURE.</summary>
    Private Sub UpdateEXPbutton(ByVal iEXP As Integer)
        Dim T() As Elegant.Ui.ToggleButton = {TOG_EXPOSURE_NON, TOG_EXPOSURE_MILD, TOG_EXPOSURE_MODERATE, TOG_EXPOSURE_SEVERE}
        If iEXP < 0 Or iEXP > T.GetUpperBound(0) Then Exit Sub
        ShowToggleOnSplit(SPLT_EXPOSURE, T, iEXP)
        SPLT_EXPOSURE.Text = "Exposure: " & T(iEXP).Text
    End Sub

    ''' <summary>Shows the downdrag analysis type (0 ignore, 1 specified depth or elevation, 2 unified) on SPLT_DOWNDRAG.</summary>
    Private Sub UpdateDragMethodButton(ByVal iType As Integer)
        Dim T() As Elegant.Ui.ToggleButton = {TOG_DDRAG_IGNORE, TOG_DDRAG_SPECIFIED, TOG_DDRAG_UNIFIED}
        If iType < 0 Or iType > T.GetUpperBound(0) Then Exit Sub
        ShowToggleOnSplit(SPLT_DOWNDRAG, T, iType)
        SPLT_DOWNDRAG.Text = T(iType).Text
    End Sub

    ''' <summary>Presses toggle i of the group (releasing the others) and shows its images on the split button.</summary>
    Private Shared Sub ShowToggleOnSplit(ByRef S As Elegant.Ui.SplitButton, ByRef T() As Elegant.Ui.ToggleButton, ByVal i As Integer)
        For k As Integer = 0 To T.GetUpperBound(0)
            T(k).Pressed = (k = i)
        Next
        S.DefaultLargeImage = T(i).DefaultLargeImage
        S.DefaultSmallImage = T(i).DefaultSmallImage
    End Sub

    ''' <summary>
    ''' Lists the time steps of the current section's dynamic analysis (DYN_N steps of DYN_dt, numbered from 0 like the
    ''' step result files) in CBX_dynamicTimestepView, keeping the chosen step when it still exists.
    ''' </summary>
    Private Sub updateDynamicPropertieS()
        Dim LA = Project3D.DesignSections(nDesignSection).Stages(0).HelicalSettings.LateralAssume
        Dim iSel As Integer = CBX_dynamicTimestepView.SelectedIndex
        CBX_dynamicTimestepView.Items.Clear()
        For i As Integer = 0 To LA.DYN_N - 1
            CBX_dynamicTimestepView.Items.Add("t = " & Math.Round(i * LA.DYN_dt, 6) & " s")
        Next
        If CBX_dynamicTimestepView.Items.Count > 0 Then CBX_dynamicTimestepView.SelectedIndex = If(iSel >= 0 And iSel < LA.DYN_N, iSel, 0)
    End Sub
End Class
