Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents RibbonGroup39EQ As Elegant.Ui.RibbonGroup
    Friend WithEvents BTN_LEM_EQ As Elegant.Ui.ToggleButton
    Friend WithEvents DRP_Loads As Elegant.Ui.DropDown
    Friend WithEvents PopupMenu26 As Elegant.Ui.PopupMenu
    Friend WithEvents Separator26 As Elegant.Ui.Separator
    Friend WithEvents btnAddStripSurcharge2 As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_SCODES_GEN_ASCE722_ASD As Elegant.Ui.Button
    Friend WithEvents BTN_SCODES_GEN_ASCE722_LRFD As Elegant.Ui.Button
    Friend WithEvents TOG_PunchingShowTensionOnly As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_TORQUE_KT_USEMAXCAP As Elegant.Ui.ToggleButton
    Friend WithEvents Separator27 As Elegant.Ui.Separator
    Private WithEvents CHK_IgnoreCylinderMode As Elegant.Ui.CheckBox
    Friend WithEvents TOG_PILERES_LOCAL_REACT As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_Salman24_NoTCPlimit As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_SCODES_GEN_ASNZ1002 As Elegant.Ui.Button
    Friend WithEvents BTN_ASNZS_1170_NoARR As Elegant.Ui.Button
    Friend WithEvents TOG_UseMobAxialSTR As Elegant.Ui.ToggleButton
    Private WithEvents CBX_MomentXX As Elegant.Ui.ComboBox
    Private WithEvents CBX_MomentYY As Elegant.Ui.ComboBox
    Friend WithEvents TOG_TORQUE_METHOD_Kt_Perko As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonGroup39 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_DCP_Index As Elegant.Ui.ComboBox
    Friend WithEvents SPLT_DCP As Elegant.Ui.SplitButton
    Friend WithEvents RibbonGroupDCP As Elegant.Ui.RibbonGroup
    Friend WithEvents SPLT_DCP_Methods As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu27 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_DCP_IGNORE As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_DCP_TRM As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_SCODES_CALTRANS_2019_FULL As Elegant.Ui.Button
    Friend WithEvents BTN_SCODES_CALTRANS_2019_ABUTMENTS As Elegant.Ui.Button
    Friend WithEvents SPL_IMPORT_LOADS As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu28 As Elegant.Ui.PopupMenu
    Friend WithEvents BTN_IMPORT_LOADS_SAP As Elegant.Ui.Button
    Friend WithEvents BTN_ImportSAP2000_TAB As Elegant.Ui.Button
    Friend WithEvents BTN_ADD_NEW_LOADIMPORTER As Elegant.Ui.Button
    Friend WithEvents SPLT_SOILS As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu29 As Elegant.Ui.PopupMenu
    Friend WithEvents BTN_SuProfileLists As Elegant.Ui.Button
    Friend WithEvents DropDownImportDB As Elegant.Ui.DropDown
    Friend WithEvents ApplicationMenuRightPanePopupMenu2 As Elegant.Ui.ApplicationMenuRightPanePopupMenu
    Friend WithEvents BTN_ImportDingo As Elegant.Ui.Button
End Class
