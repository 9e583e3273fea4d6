Imports HelixPile
Namespace Global.SolleNia
Partial Class FRM_HelicalAnalysisSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents BTN_FreeColor As System.Windows.Forms.Button
    Friend WithEvents BTN_FixColor As System.Windows.Forms.Button
    Friend WithEvents EfgGroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TXT_Allfactor As System.Windows.Forms.TextBox
    Friend WithEvents PAN_SVE As System.Windows.Forms.Panel
    Friend WithEvents PAN_BOND As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PAN_ADH As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPage3 As Elegant.Ui.TabPage
     Friend WithEvents GRB_CorMethod As GroupBox
     Friend WithEvents CBX_CORMETHOD As ComboBox
     Friend WithEvents GRB_DesignTime As GroupBox
     Friend WithEvents Label2 As Label
     Friend WithEvents Label10 As Label
     Friend WithEvents TXT_TimeDes As TextBox
     Friend WithEvents CHK_ExamineCorrosion As CheckBox
     Friend WithEvents CHK_IncludeTip As CheckBox
     Friend WithEvents Label3 As Label
     Friend WithEvents CBX_CylinderMethod As ComboBox
     Friend WithEvents Label5 As Label
     Friend WithEvents PAN_LimitFgamma As Panel
     Friend WithEvents Label7 As Label
     Friend WithEvents Label8 As Label
     Friend WithEvents TXT_LimitBearingFactor As TextBox
     Friend WithEvents CHK_OptionUseBearingLimit As CheckBox
     Friend WithEvents GroupBox1 As GroupBox
     Friend WithEvents CBX_BearingCapEquation As ComboBox
    Friend WithEvents TabPage4 As Elegant.Ui.TabPage
     Friend WithEvents GRB_DepthOptions As GroupBox
     Friend WithEvents CHK_DepthAnalysis As CheckBox
     Friend WithEvents LAB_L2 As Label
     Friend WithEvents LAB_L1 As Label
     Friend WithEvents Label12 As Label
     Friend WithEvents TXT_DepthSTep As TextBox
     Friend WithEvents Label11 As Label
     Friend WithEvents TXT_MaxDepth As TextBox
     Friend WithEvents Label13 As Label
     Friend WithEvents CHK_ApplyToAll As CheckBox
     Friend WithEvents CHK_PerformSettlement As CheckBox
    Friend WithEvents TabPage5 As Elegant.Ui.TabPage
    Friend WithEvents BTN_PY_Criteria As Elegant.Ui.Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label15 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents TXT_mEL As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents TXT_Bs As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents Label27 As Label
    Friend WithEvents Label31 As Label
    Friend WithEvents TXT_Bpl As TextBox
    Friend WithEvents TXT_A As TextBox
    Friend WithEvents Label34 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents GRB_Criteria As GroupBox
    Friend WithEvents LST_Sections As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
End Class
End Namespace
