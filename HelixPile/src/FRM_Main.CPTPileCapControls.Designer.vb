Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Private WithEvents BTN_PY_SoilSprings As Elegant.Ui.Button

    Private WithEvents BTN_CheckMethods As Elegant.Ui.Button

    Private WithEvents TOG_ShearStrength As Elegant.Ui.ToggleButton

    Private WithEvents TOG_SuOrC As Elegant.Ui.ToggleButton

    Private WithEvents Separator17 As Elegant.Ui.Separator

    Private WithEvents CBX_CPTs As Elegant.Ui.ComboBox

    Private WithEvents Panel17 As Elegant.Ui.Panel

    Private WithEvents TOG_CPT_u2 As Elegant.Ui.ToggleButton

    Private WithEvents TOG_CPT_fs As Elegant.Ui.ToggleButton

    Private WithEvents TOG_CPT_qt As Elegant.Ui.ToggleButton

    Private WithEvents TOG_CPT_SBTn As Elegant.Ui.ToggleButton

    Private WithEvents CBX_CPT_SideMethod As Elegant.Ui.ComboBox

    Private WithEvents RibbonGroup27 As Elegant.Ui.RibbonGroup

    Private WithEvents Separator18 As Elegant.Ui.Separator

    Private WithEvents Panel18 As Elegant.Ui.Panel

    Private WithEvents Label17 As Elegant.Ui.Label

    Private WithEvents TXT_CPT_fs_PercentToUpper As Elegant.Ui.TextBox

    Private WithEvents RDROP_STR_Standard As Elegant.Ui.DropDown

    Private WithEvents RBTM_STR_Standard_0 As Elegant.Ui.Button

    Private WithEvents RBTM_STR_Standard_1 As Elegant.Ui.Button

    Private WithEvents RBTM_STR_Standard_2 As Elegant.Ui.Button

    Private WithEvents RBTM_STR_Standard_3 As Elegant.Ui.Button

    Private WithEvents RBTM_STR_Standard_4 As Elegant.Ui.Button

    Private WithEvents RBTM_STR_Standard_5 As Elegant.Ui.Button

    Private WithEvents Separator19 As Elegant.Ui.Separator

    Private WithEvents CBX_CPT_TipMethod As Elegant.Ui.ComboBox

    Private WithEvents BTN_CPT_TipAdvanced As Elegant.Ui.Button

    Private WithEvents BTN_TrapezoidalLoads As Elegant.Ui.Button

    Private WithEvents RibbonTabPagePileCaps As Elegant.Ui.RibbonTabPage

    Private WithEvents RibbonGroup9 As Elegant.Ui.RibbonGroup

    Private WithEvents TOG_ANALYSIS_SINGLE_PILE As Elegant.Ui.ToggleButton

    Private WithEvents TOG_ANALYSIS_PILE_CAP As Elegant.Ui.ToggleButton

    Private WithEvents RibbonGroupPC1 As Elegant.Ui.RibbonGroup

    Private WithEvents BTN_EDIT_PILE_CAP As Elegant.Ui.Button

    Private WithEvents RibbonGroup_PileSettings As Elegant.Ui.RibbonGroup

    Private WithEvents Panel20 As Elegant.Ui.Panel

    Private WithEvents CBX_PileAnalysisProfile As Elegant.Ui.ComboBox

    Private WithEvents BTN_EditPileAnalysisProfile As Elegant.Ui.Button

    Private WithEvents TOG_RES_Xaxis As Elegant.Ui.ToggleButton

    Private WithEvents TOG_RES_YAXIS As Elegant.Ui.ToggleButton

    Private WithEvents RibbonGroup64 As Elegant.Ui.RibbonGroup

    Private WithEvents TLSTR_TopView As Elegant.Ui.Button

    Private WithEvents RibbonGroup28 As Elegant.Ui.RibbonGroup

    Private WithEvents BTN_DS_PLAN As Elegant.Ui.Button

    Private WithEvents RGB_CAP_RESULTS As Elegant.Ui.RibbonGroup

End Class
