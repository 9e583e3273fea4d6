Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents SPLT_DOWNDRAG As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu20 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_DDRAG_IGNORE As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_DDRAG_SPECIFIED As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_DDRAG_UNIFIED As Elegant.Ui.ToggleButton
    Friend WithEvents RGB_3D_FEM_RESULTS As Elegant.Ui.RibbonGroup
    Private WithEvents TGL_FEM_dx As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_dy As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_dz As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_sxx As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_syy As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_szz As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_txy As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_Txz As Elegant.Ui.ToggleButton
    Private WithEvents TGL_FEM_Tyz As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_FEM_SHOW_SOIL As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonGroup34_GEN_TYPE As Elegant.Ui.RibbonGroup
    Friend WithEvents TOG_ANALYSIS_WINKLER As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_ANALYSIS_3D_FEM As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonTabPageDynamic As Elegant.Ui.RibbonTabPage
    Friend WithEvents BTN_TimeHistories As Elegant.Ui.Button
    Friend WithEvents Separator20C As Elegant.Ui.Separator
    Friend WithEvents TOG_PERFORM_CONSOLIDATION As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_EDIT_CONSOLIDATATION_DATES As Elegant.Ui.Button
    Friend WithEvents RibbonGroup34 As Elegant.Ui.RibbonGroup
    Friend WithEvents BTN_DynamicSettings As Elegant.Ui.Button
    Private WithEvents CBX_dynamicTimestepView As Elegant.Ui.ComboBox
    Friend WithEvents BTN_dynamicShowAnalysis As Elegant.Ui.Button
    Friend WithEvents VideoTimerdyn As System.Windows.Forms.Timer
    Friend WithEvents Ribbon_Dynamic_PostProcess As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup37 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_bedrockTHzz As Elegant.Ui.ComboBox
    Private WithEvents CBX_bedrockTHyy As Elegant.Ui.ComboBox
    Private WithEvents CBX_bedrockTHxx As Elegant.Ui.ComboBox
    Friend WithEvents SPLT_LAT_ANALYSIS_TYPE As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu21 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_LAT_DEFINED As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_LAT_PUSHOVER As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_LAT_DYNAMIC As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_LAT_CONSOLIDATION As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_CAN_2018 As Elegant.Ui.Button
End Class
