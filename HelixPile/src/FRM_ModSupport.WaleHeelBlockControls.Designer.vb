Imports System.Windows.Forms

Partial Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents LAB_SLAB_ENVELOPES As System.Windows.Forms.Label
    Friend WithEvents CHK_AllowTension As Elegant.Ui.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Drop_DownSlave As Elegant.Ui.DropDown
    Friend WithEvents CHK_IsSlave As Elegant.Ui.CheckBox
    Friend WithEvents PopupMenu2 As Elegant.Ui.PopupMenu
    Friend WithEvents BTN_SlaveNo As Elegant.Ui.Button
    Friend WithEvents BTN_SlaveYes As Elegant.Ui.Button
    Friend WithEvents TXT_Ubotton As System.Windows.Forms.Label
    Friend WithEvents LAB_WL1 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents DGV_SLabs As System.Windows.Forms.DataGridView
    Friend WithEvents COL_P As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_M As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_V As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_RAT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CHK_ChangeType As Elegant.Ui.CheckBox
    Friend WithEvents CBX_Permanent As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TXT_GeoCalc As System.Windows.Forms.Label
    Friend WithEvents TXT_STR_Calc As System.Windows.Forms.Label
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents CHK_Slab_ApplySameLoad As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_WaleSupport As System.Windows.Forms.Panel
    Friend WithEvents CBX_Position As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Warnings As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents PAN_HeelBlock As System.Windows.Forms.Panel
    Friend WithEvents CHK_ConnectToHeelBlock As Elegant.Ui.CheckBox
    Friend WithEvents CBX_HeelBlocks As System.Windows.Forms.ComboBox
    Friend WithEvents Panel_WalerSupportR As System.Windows.Forms.Panel
    Friend WithEvents TXT_Rnormal As System.Windows.Forms.Label
    Friend WithEvents LAB_F22 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Button1N As Elegant.Ui.Button
    Friend WithEvents CNTM_Alpha As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Right0DegToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Left180DegToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTN_ShowCalcs As System.Windows.Forms.Button
    Friend WithEvents CBX_SupportType As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_IsHelical As Elegant.Ui.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CHK_TreatAsBaseSlab As Elegant.Ui.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PAN_SPRING_REGULAR As System.Windows.Forms.Panel
    Friend WithEvents GRB_SecondaryPY As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_SecondaryPY As Elegant.Ui.CheckBox
    Friend WithEvents CBX_Position2 As System.Windows.Forms.ComboBox
    Friend WithEvents GRB_WalerPosition As System.Windows.Forms.GroupBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents LAB_PRESTRESS_WARNING_STRUTS As System.Windows.Forms.Label
    Friend WithEvents PAN_SlabOpt As System.Windows.Forms.Panel
    Friend WithEvents GRB_Paccidental As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_F26 As System.Windows.Forms.Label
    Friend WithEvents LAB_F25 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label

End Class
