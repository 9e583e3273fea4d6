Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Private WithEvents TOG_CF_TAB_0 As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CF_TAB_1 As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CF_TAB_2 As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CF_TAB_3 As Elegant.Ui.ToggleButton
    Private WithEvents ToggleButton1 As Elegant.Ui.ToggleButton
    Private WithEvents TOG_CF_TAB_MINUS As Elegant.Ui.ToggleButton
    Private WithEvents BTN_KnowledgeBase As Elegant.Ui.Button
    Private WithEvents CHK_ADD_MULTIPLIERS As Elegant.Ui.CheckBox
    Private WithEvents PANEL_SHAFT_MULTIPLIERS As Elegant.Ui.Panel
    Private WithEvents Panel15 As Elegant.Ui.Panel
    Private WithEvents Label15 As Elegant.Ui.Label
    Private WithEvents Label16 As Elegant.Ui.Label
    Private WithEvents TXT_MULT_Friction As Elegant.Ui.TextBox
    Private WithEvents Panel16 As Elegant.Ui.Panel
    Private WithEvents TXT_MULT_COHESION As Elegant.Ui.TextBox
    Private WithEvents Label18 As Elegant.Ui.Label
    Private WithEvents Label19 As Elegant.Ui.Label
    Private WithEvents RTAB_Lateral As Elegant.Ui.RibbonTabPage
    Private WithEvents RibbonGroup21 As Elegant.Ui.RibbonGroup
    Private WithEvents BTN_Calc_Lateral As Elegant.Ui.Button
    Private WithEvents RibbonGroup23 As Elegant.Ui.RibbonGroup
    Private WithEvents BTN_LATERAL_ASSUME As Elegant.Ui.Button
    Private WithEvents TOG_RES_AxialLoadDistribution As Elegant.Ui.ToggleButton
    Private WithEvents RibbonGroup24 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_LAT_FIXITY As Elegant.Ui.ComboBox
    Private WithEvents RibbonGroup25 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_LAT_LOADTYPE As Elegant.Ui.ComboBox
    Private WithEvents TXT_LAT_NoCycles As Elegant.Ui.TextBox
    Private WithEvents RibbonGroup26 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_LateralLoadTest As Elegant.Ui.ComboBox
    Private WithEvents BTN_LatTests As Elegant.Ui.Button
    Private WithEvents BTN_StartSettings As Elegant.Ui.Button
    Private WithEvents SPL_CodeOptions As Elegant.Ui.SplitButton
    Private WithEvents CBX_PileSTRmethod As Elegant.Ui.ComboBox
    Private WithEvents CBX_DrilledPile_MethodSideRock As Elegant.Ui.ComboBox
    Private WithEvents BTN_PileSections As Elegant.Ui.Button
    Private WithEvents CHK_SETTLE_USEOPT As Elegant.Ui.CheckBox
    Private WithEvents Separator16 As Elegant.Ui.Separator
    Private WithEvents CBX_SPT_Friction As Elegant.Ui.ComboBox
    Private WithEvents CHK_EST_Esoil_From_SPT As Elegant.Ui.CheckBox
    Private WithEvents Panel14 As Elegant.Ui.Panel
    Private WithEvents CHK_EST_SU_From_SPT As Elegant.Ui.CheckBox
    Private WithEvents CHK_Est_OCR_Ko_SPT As Elegant.Ui.CheckBox
    Private WithEvents CBX_SoilEst_RQD As Elegant.Ui.ComboBox
End Class
