Partial Class FRM_Main
    Inherits System.Windows.Forms.Form


    Private WithEvents TOG_RES_CAP_Mxx As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_RES_Myy As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_DXX As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_Vxx As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_RES_Vyy As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_DYY As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_AXIAL As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_DZZ As Elegant.Ui.ToggleButton
    Private WithEvents RibbonGroup31_ViewY As Elegant.Ui.RibbonGroup
    Private WithEvents NUM_ViewY As Elegant.Ui.NumericUpDown
    Private WithEvents NUM_ViewWidth As Elegant.Ui.NumericUpDown
    Private WithEvents BTN_PileCap3D As Elegant.Ui.Button
    Private WithEvents BTN_Pile_CapWiz As Elegant.Ui.Button
    Private WithEvents TOG_ADD_PILE As Elegant.Ui.ToggleButton
    Private WithEvents TOG_PileCap_Draw As Elegant.Ui.ToggleButton
    Private WithEvents CHK_UsePileAnalysisProfiles As Elegant.Ui.CheckBox
    Private WithEvents CBX_Helical_Su_Disturbance As Elegant.Ui.ComboBox
    Private WithEvents TOG_DeformedMesh As Elegant.Ui.ToggleButton
    Private WithEvents TOG_RES_CAP_PRESS As Elegant.Ui.ToggleButton
    Friend WithEvents PopupMenu16 As Elegant.Ui.PopupMenu
    Friend WithEvents PopupMenu17 As Elegant.Ui.PopupMenu
    Private WithEvents TOG_RES_COMBINED As Elegant.Ui.ToggleButton
    Private WithEvents TOG_ShowGlobalAxes As Elegant.Ui.ToggleButton
    Private WithEvents RibbonGroupPanel_EQ1 As Elegant.Ui.RibbonGroup
    Private WithEvents CHK_UseSeismic As Elegant.Ui.CheckBox
    Private WithEvents PanelEQ As Elegant.Ui.Panel
    Private WithEvents RTXT_EQ_Ay As Elegant.Ui.NumericUpDown
    Private WithEvents Label24ay As Elegant.Ui.Label
    Private WithEvents Label25ay As Elegant.Ui.Label
    Private WithEvents RTXT_EQ_Az As Elegant.Ui.NumericUpDown
    Private WithEvents RTXT_EQ_Ax As Elegant.Ui.NumericUpDown
    Private WithEvents Label20 As Elegant.Ui.Label
    Private WithEvents Label21 As Elegant.Ui.Label
    Private WithEvents Label22 As Elegant.Ui.Label
    Private WithEvents Label23 As Elegant.Ui.Label
    Private WithEvents BTN_CheckUpdates As Elegant.Ui.Button
    Private WithEvents BTN_STRC_AS_2159 As Elegant.Ui.Button


    Private WithEvents RibbonGroupRisk As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_RiskMethod As Elegant.Ui.ComboBox
End Class
