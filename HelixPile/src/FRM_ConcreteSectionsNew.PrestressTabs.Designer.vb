Partial Class FRM_ConcreteSectionsNew
    Inherits System.Windows.Forms.Form

    Friend WithEvents BTN_Octagon As Elegant.Ui.Button
    Friend WithEvents BTN_Steel As Elegant.Ui.Button
    Friend WithEvents BTN_Timber As Elegant.Ui.Button
    Friend WithEvents PAN_SHEAR_SH As System.Windows.Forms.Panel
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents BTN_GEN_ENV As System.Windows.Forms.Button
    Friend WithEvents CVP As correlationControl.CorrelationValuePicker

    Friend WithEvents PAN_REBAR_MAT As System.Windows.Forms.Panel
    Friend WithEvents PAN_RebarSteel As System.Windows.Forms.Panel
    Friend WithEvents CHK_UseGFRP As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_GFRP As System.Windows.Forms.Panel
    Friend WithEvents GFRP_MAT As Label
    Friend WithEvents CBX_GFRP As System.Windows.Forms.ComboBox


    'PRESTRESS
    'Prestressed Section
    Friend WithEvents TAB_PRESTRESSED As TabPage
    Friend WithEvents PAN_PRESTRESS_TYPE As System.Windows.Forms.Panel
    Friend WithEvents CBX_ConcSectionSubType As ComboBox
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents CBX_MAT_TYPE_PRESTRESS As ComboBox
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents CBX_PrestressLayout As ComboBox
    Friend WithEvents Panel5 As Panel
    Friend WithEvents GRB_PRESTRESS_DIM As GroupBox
    Friend WithEvents PAN_PRESTRESS_DIM_B As Panel
    Friend WithEvents TXT_PrestressB As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents LAB_DX31 As Label
    Friend WithEvents PAN_PRESTRESS_DIM_D As Panel
    Friend WithEvents Label28 As Label
    Friend WithEvents TXT_Prestress_Nx As TextBox
    Friend WithEvents TXT_Prestress_Dx As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents LAB_DX30 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents TXT_Prestress_Ny As TextBox
    Friend WithEvents GRB_PrestressBars As GroupBox
    Private WithEvents BTN_PrestressErase As Elegant.Ui.Button
    Private WithEvents BTN_PrestressReset As Elegant.Ui.Button
    Friend WithEvents DGV_PrestressedBars As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewButtonColumn2 As DataGridViewButtonColumn
    Friend WithEvents TAB_PRESTRESS_ADV As TabPage
    Friend WithEvents Label30 As Label
    Friend WithEvents TXT_PRS_ti As TextBox
    Friend WithEvents Label31 As Label
    Friend WithEvents Label32 As Label
    Friend WithEvents TXT_PRS_td As TextBox
    Friend WithEvents Label33 As Label
    Friend WithEvents Label34 As Label
    Friend WithEvents TXT_PRS_tf As TextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents TXT_PRS_CE As TextBox
End Class
