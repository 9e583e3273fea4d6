Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents BTN_IMPORT_LOADS_ETABS As Elegant.Ui.Button
    Friend WithEvents BTN_IMPORT_LOADS_ETABS_TAB As Elegant.Ui.Button
    Friend WithEvents RibbonGroup_Calibrate As Elegant.Ui.RibbonGroup
    Friend WithEvents SPLT_Calibrate As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu30 As Elegant.Ui.PopupMenu
    Friend WithEvents Separator28B As Elegant.Ui.Separator
    Friend WithEvents BTN_Calibrate As Elegant.Ui.Button
    Friend WithEvents SPLT_DISTURBANCE As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu31 As Elegant.Ui.PopupMenu
    Friend WithEvents Separator28HH As Elegant.Ui.Separator
    Friend WithEvents TOG_ConsideDisturbance As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_DistrurbFactors2 As Elegant.Ui.Button
    Friend WithEvents Separator28NH As Elegant.Ui.Separator
    Friend WithEvents TOG_tipBearingFactors As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_TipResponseFactors As Elegant.Ui.Button
    Friend WithEvents BTN_ImportDingoExcel As Elegant.Ui.Button
    Friend WithEvents BTN_ExportDaldaDextoJSON As Elegant.Ui.Button
    Friend WithEvents BTN_ImportMultipleDingo As Elegant.Ui.Button
    Friend WithEvents BTN_ImportMultipleDaldaDexandCalibrate As Elegant.Ui.Button
    Friend WithEvents BTN_FlattenJSONfiles As Elegant.Ui.Button
    Friend WithEvents btn_ImportFHWAdb As Elegant.Ui.Button
    Friend WithEvents BTN_FitBestBoring As Elegant.Ui.Button
    Friend WithEvents BTN_BatchImportFHWA As Elegant.Ui.Button
    Friend WithEvents Separator28 As Elegant.Ui.Separator
    Friend WithEvents Separator29 As Elegant.Ui.Separator
    Friend WithEvents TOG_JSON_ONLY_CPT As Elegant.Ui.ToggleButton
    Friend WithEvents Separator30 As Elegant.Ui.Separator
    Friend WithEvents TOG_JSON_ONLY_CPT_SPT As Elegant.Ui.ToggleButton
    Friend WithEvents SPLT_AI_CHAT As Elegant.Ui.SplitButton
    Friend WithEvents TOG_useTexasConeFriction As Elegant.Ui.ToggleButton
    Friend WithEvents Separator31 As Elegant.Ui.Separator
    Private WithEvents BTN_PilePlugging As Elegant.Ui.Button
    Friend WithEvents RBTM_STR_Standard_1_CAN As Elegant.Ui.Button
    Friend WithEvents RibbonGroup34W As Elegant.Ui.RibbonGroup
    Friend WithEvents BTN_Workshops As Elegant.Ui.Button
    Friend WithEvents BTN_IMPORT_LOADS_ROBOT As Elegant.Ui.Button
    Friend WithEvents BTN_DingoImportMult As Elegant.Ui.Button
    Friend WithEvents BTN_PilotDBbrowse As Elegant.Ui.Button
    Friend WithEvents BTN_PILOT_Import_Multiple As Elegant.Ui.Button
    Friend WithEvents BTN_PILOT_FIX_OLD_METRIC As Elegant.Ui.Button
    Friend WithEvents DRP_CPT_OPTS As Elegant.Ui.DropDown
    Friend WithEvents PopupMenu32 As Elegant.Ui.PopupMenu
    Friend WithEvents CHK_CPT_EstTipProp As Elegant.Ui.ToggleButton
End Class
