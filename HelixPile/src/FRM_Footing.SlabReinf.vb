' The general slab reinforcement controls of the footing form.
Partial Friend Class FRM_Footing
    ''' <summary>
    ''' Lists the bars of the section's size standard in CBX_Rtop_xx and shows the preferred top xx reinforcement of the
    ''' footing copy tempFT: its bar and spacing.
    ''' </summary>
    Private Sub UpdateSlabReinfGeneral()
        CBX_Rtop_xx.Items.Clear()
        UploadARebarCBX(CBX_Rtop_xx, Rebars(), DesignSections(nSectionCur).SizeStandard, 0)
        Dim R = tempFT.PreferredReinforcements.RTOPxx
        If R Is Nothing Then Exit Sub
        If R.R.Name IsNot Nothing Then CBX_Rtop_xx.SelectedIndex = CBX_Rtop_xx.Items.IndexOf(R.R.Name)
        TXT_RTOP_S_xx.Text = R.Space.ToString
    End Sub
End Class
