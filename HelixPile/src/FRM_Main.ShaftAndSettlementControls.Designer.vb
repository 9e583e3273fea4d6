Imports Elegant.Ui

Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Private WithEvents CBX_Creductions As Elegant.Ui.ComboBox
    Private WithEvents PAN_SingleFactorC As Elegant.Ui.Panel
    Private WithEvents RibbonGroup17 As Elegant.Ui.RibbonGroup
    Private WithEvents Panel11 As Elegant.Ui.Panel
    Private WithEvents Panel12 As Elegant.Ui.Panel
    Private WithEvents Label10 As Elegant.Ui.Label
    Private WithEvents Label11 As Elegant.Ui.Label
    Private WithEvents TXT_DFRC As Elegant.Ui.TextBox
    Private WithEvents Label3 As Elegant.Ui.Label
    Private WithEvents TXT_DFRP As Elegant.Ui.TextBox
    Private WithEvents Label9 As Elegant.Ui.Label
    Private WithEvents Label7 As Elegant.Ui.Label
    Private WithEvents Label4 As Elegant.Ui.Label
    Private WithEvents RibbonGroup18 As Elegant.Ui.RibbonGroup
    Private WithEvents CBX_CylinderMethod As Elegant.Ui.ComboBox
    Private WithEvents Label5 As Elegant.Ui.Label
    Private WithEvents TXT_Cdens As Elegant.Ui.TextBox
    Private WithEvents CHK_UseShaftDisturb As Elegant.Ui.CheckBox
    Private WithEvents TXT_ShaftDisturbC As Elegant.Ui.TextBox
    Private WithEvents RibbonGroup19 As Elegant.Ui.RibbonGroup
    Private WithEvents CHK_ExamineCorrosion As Elegant.Ui.CheckBox
    Private WithEvents PAN_DesignTime As Elegant.Ui.Panel
    Private WithEvents TXT_DesignTime As Elegant.Ui.TextBox
    Private WithEvents CBX_CORMETHOD As Elegant.Ui.ComboBox
    Private WithEvents BTN_EditPile As Elegant.Ui.Button
    Private WithEvents RibbonTab_PY As Elegant.Ui.RibbonTabPage
    Private WithEvents RibbonGroup20 As Elegant.Ui.RibbonGroup
    Private WithEvents CHK_PerformSettlement As Elegant.Ui.CheckBox
    Private WithEvents PAN_SETTLEMENT As Elegant.Ui.Panel
    Private WithEvents CHK_DefineCapfromPY As Elegant.Ui.CheckBox
    Private WithEvents CHK_Settlement_IncludeCorrosion As Elegant.Ui.CheckBox
    Private WithEvents RGB_Settlement As Elegant.Ui.RibbonGroup
    Private WithEvents RibbonGroup22 As Elegant.Ui.RibbonGroup
    Private WithEvents BTN_PY_Criteria As Elegant.Ui.Button
    Private WithEvents Panel10 As Elegant.Ui.Panel
    Private WithEvents TXT_Rm As Elegant.Ui.TextBox
    Private WithEvents Label12 As Elegant.Ui.Label
    Private WithEvents TXT_yMax As Elegant.Ui.TextBox
    Private WithEvents Label6 As Elegant.Ui.Label
    Private WithEvents Label13 As Elegant.Ui.Label
    Private WithEvents TXT_Settlement_Aeff As Elegant.Ui.TextBox
    Private WithEvents Label14 As Elegant.Ui.Label
    Private WithEvents LAB_DX1 As Elegant.Ui.Label
    Private WithEvents TOG_AxialLoad As Elegant.Ui.ToggleButton
    Private WithEvents RBTN_Results_Axial_Ult As Elegant.Ui.ToggleButton
    Private WithEvents TOG_ShowAllGEOcaps As Elegant.Ui.ToggleButton
    Private WithEvents CBX_BearingFormula As Elegant.Ui.ComboBox
End Class
