Partial Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GRB_Toe As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_HasFailed As System.Windows.Forms.Label
    Friend WithEvents TXT_FS1_EL As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_FS1_D As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TXT_FStoe As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_FSrot As System.Windows.Forms.Label
    Friend WithEvents TXT_FSpas As System.Windows.Forms.Label
    Friend WithEvents FootingMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents Foot_Activate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_Deactivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_Edit As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_Fr As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_FromActivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_FromDeactivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_BeforeActivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_BeforeDeactivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_AllActivate As System.Windows.Forms.MenuItem
    Friend WithEvents Foot_AllDeactivate As System.Windows.Forms.MenuItem
End Class
