<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_StructuralMaterials
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabCon As System.Windows.Forms.TabControl
    Friend WithEvents Tab_Steel As System.Windows.Forms.TabPage
    Friend WithEvents BTN_AddSteel As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents BTN_ImportSteel As System.Windows.Forms.Button
    Friend WithEvents CBX_SteelStandard As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CBX_SteelMat As System.Windows.Forms.ComboBox
    Friend WithEvents DGR_SteelM As System.Windows.Forms.DataGridView
    Friend WithEvents S_TH1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents S_FY1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents S_FU1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents S_Fa1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGR_Steel As System.Windows.Forms.DataGridView
    Friend WithEvents COL_Name As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Fy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Esteel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Gsteel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LST_STL As System.Windows.Forms.ListBox
    Friend WithEvents LAB_FC8 As System.Windows.Forms.Label
    Friend WithEvents TXT_S_Name As System.Windows.Forms.TextBox
    Friend WithEvents TXT_S_E As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TXT_S_Fu As System.Windows.Forms.TextBox
    Friend WithEvents TXT_S_fy As System.Windows.Forms.TextBox
    Friend WithEvents LAB_FC3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents LAB_FC4 As System.Windows.Forms.Label
    Friend WithEvents LAB_G2 As System.Windows.Forms.Label
    Friend WithEvents TXT_S_g As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Tab_Concrete As System.Windows.Forms.TabPage
    Friend WithEvents BTN_Add_Conc As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BTN_Import_Conc As System.Windows.Forms.Button
    Friend WithEvents CBX_ConcStandard As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBX_Conc As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents DGR_Conc As System.Windows.Forms.DataGridView
    Friend WithEvents COL_CName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col_CFc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Cg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col_CE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Cfctp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LST_CONC As System.Windows.Forms.ListBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_C_E As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TXT_Fc As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TXT_C_Ft As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LAB_FC1 As System.Windows.Forms.Label
    Friend WithEvents LAB_G1 As System.Windows.Forms.Label
    Friend WithEvents TXT_C_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_FC2 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TXT_C_g As System.Windows.Forms.TextBox
    Friend WithEvents Tab_Rebar As System.Windows.Forms.TabPage
    Friend WithEvents BTN_Add_RebarSteel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BTN_Import_RebarSteel As System.Windows.Forms.Button
    Friend WithEvents CBX_RebarStandard As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_RebarSteel As System.Windows.Forms.ComboBox
    Friend WithEvents LST_REB As System.Windows.Forms.ListBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TXT_R_Name As System.Windows.Forms.TextBox
    Friend WithEvents TXT_R_Fy As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents TXT_R_E As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc5 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc6 As System.Windows.Forms.Label
    Friend WithEvents Tab_User As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc7 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TXT_UserE As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents LST_User As System.Windows.Forms.ListBox
    Friend WithEvents TXT_User_Name As System.Windows.Forms.TextBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents LAB_g4 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents TXT_W_g As System.Windows.Forms.TextBox
    Friend WithEvents TXT_W_Fvu As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc12 As System.Windows.Forms.Label
    Friend WithEvents TXT_W_Ftu As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc11 As System.Windows.Forms.Label
    Friend WithEvents LST_WOOD As System.Windows.Forms.ListBox
    Friend WithEvents TXT_W_Fbu As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_W_E As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc10 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc13 As System.Windows.Forms.Label
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNDelete As Elegant.Ui.Button
    Friend WithEvents BTNNew As Elegant.Ui.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents TXT_ST_PoissonV As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents TXT_CONC_Poisson As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents TXT_W_Fcu As TextBox
    Friend WithEvents Label32 As Label
    Friend WithEvents LAB_Fc14 As Label
    Friend WithEvents BTN_TIMBER_DEFAULT As Elegant.Ui.Button
    Friend WithEvents TXT_W_Name As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TabPageGFRP As TabPage
    Friend WithEvents GRB_GFRP As GroupBox
    Friend WithEvents DGV_GFRP As DataGridView
    Friend WithEvents COL_DIAM_GFRP As DataGridViewTextBoxColumn
    Friend WithEvents COL_GFRP_Fy As DataGridViewTextBoxColumn
    Friend WithEvents TXT_GFRP_E As TextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents LAB_E_GFRP As Label
    Friend WithEvents TXT_GFRP_Name As TextBox
    Friend WithEvents Label34 As Label
    Friend WithEvents LST_GFRP As ListBox
    Friend WithEvents TXT_R_eRU As TextBox
    Friend WithEvents Label37bb As Label
    Friend WithEvents Label37b As Label
End Class
