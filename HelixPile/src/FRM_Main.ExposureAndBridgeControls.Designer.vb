Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents RibbonGroup_Ddrag As Elegant.Ui.RibbonGroup
    Private WithEvents BTN_RiskSettings As Elegant.Ui.Button
    Private WithEvents SPLT_EXPOSURE As Elegant.Ui.SplitButton
    Private WithEvents TOG_EXPOSURE_NON As Elegant.Ui.ToggleButton
    Private WithEvents TOG_EXPOSURE_MILD As Elegant.Ui.ToggleButton
    Private WithEvents TOG_EXPOSURE_MODERATE As Elegant.Ui.ToggleButton
    Private WithEvents TOG_EXPOSURE_SEVERE As Elegant.Ui.ToggleButton
    Private WithEvents DRP_CAP_PLAN_REACT As Elegant.Ui.DropDown
    Private WithEvents TOG_CAP_PILE_R_NotVisib As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_PILE_R_Total As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_PILE_R_XY As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_PILE_R_X As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_PILE_R_Y As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CAP_PILE_R_LocalXY As Elegant.Ui.ToggleButton
    Private WithEvents TOG_FE_ORIGINAL_MESH As Elegant.Ui.ToggleButton
    Private WithEvents TOG_ShowPileXDirection As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonTab_SuperStructure As Elegant.Ui.RibbonTabPage
    Private WithEvents TOG_ANALYSIS_STRUCTURE As Elegant.Ui.ToggleButton
    Private WithEvents RibbonGroup31 As Elegant.Ui.RibbonGroup
    Private WithEvents Button7 As Elegant.Ui.Button
    Private WithEvents RibbonGroup32 As Elegant.Ui.RibbonGroup
    Private WithEvents Bridge_EditPiers As Elegant.Ui.Button
    Private WithEvents Bridge_EditAbutments As Elegant.Ui.Button
    Private WithEvents RibbonGroup33 As Elegant.Ui.RibbonGroup
    Private WithEvents Bridge_EditDeckSections As Elegant.Ui.Button
    Private WithEvents Bridge_EditDiaSections As Elegant.Ui.Button
    Private WithEvents Bridge_Bearings As Elegant.Ui.Button
    Private WithEvents RibbonGroup35 As Elegant.Ui.RibbonGroup
    Private WithEvents SplitButton1 As Elegant.Ui.SplitButton
    Private WithEvents Bridge_EditFoundations As Elegant.Ui.Button
    Private WithEvents Bridge_EditElements As Elegant.Ui.Button
    Friend WithEvents SPLT_SETTLEMENT_METHOD As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu18 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_SETTLE_DEFAULT As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_SETTLE_ONEIL As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonGroup34_lims As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_LimitShaftResistance As Elegant.Ui.ComboBox
    Friend WithEvents BTN_SCODES_GEN_AASHTO2012 As Elegant.Ui.Button
    Friend WithEvents BTN_SCODES_GEN_AASHTO_8th As Elegant.Ui.Button
    Friend WithEvents BTN_SCODES_GEN_AASHTO_9th As Elegant.Ui.Button
    Friend WithEvents SPLT_TORQUE_METHOD As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu19 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_TORQUE_METHOD_Kt As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_TORQUE_METHOD_ADVANCED As Elegant.Ui.ToggleButton
End Class
