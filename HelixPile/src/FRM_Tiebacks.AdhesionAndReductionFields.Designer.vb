Partial Class FRM_Tiebacks
    Inherits System.Windows.Forms.Form

    Friend WithEvents TXT_Ca1 As TextBox
    Friend WithEvents TXT_Ca2 As TextBox
    Friend WithEvents TXT_Clim2 As TextBox
    Friend WithEvents Label32 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents TXT_FSgeotech As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents TXT_Allfactor As TextBox
    Friend WithEvents TXT_fy As ComboBox
    Friend WithEvents Label63 As Label
    Friend WithEvents CBX_Rtop As ComboBox
    Friend WithEvents LAB_A2 As Label
    Friend WithEvents LAB_L2 As Label
    Friend WithEvents LAB_E2 As Label
    Friend WithEvents LAB_Fc2 As Label
    Friend WithEvents LAB_A1 As Label
    Friend WithEvents LAB_E1 As Label
    Friend WithEvents LAB_Bond As Label
    Friend WithEvents LAB_Fc1 As Label
    Friend WithEvents LAB_L1 As Label
    Friend WithEvents LAB_COH As Label
    Friend WithEvents LAB_F4 As Label
    Friend WithEvents LAB_F3 As Label
    Friend WithEvents LAB_F2 As Label
    Friend WithEvents LAB_F1 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents TXT_RED_Lmax As TextBox
    Friend WithEvents TXT_RED_Lmin As TextBox
    Friend WithEvents TXT_RED_DL As TextBox
End Class
