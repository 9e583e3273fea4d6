Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Cancel = New Elegant.Ui.Button()
        Me.Ok = New Elegant.Ui.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DeleteAll = New Elegant.Ui.Button()
        Me.DeleteSection = New Elegant.Ui.Button()
        Me.AddSection = New Elegant.Ui.Button()
        Me.LST_Sections = New System.Windows.Forms.ListBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Tab_Sections = New System.Windows.Forms.TabControl()
        Me.TAB_ConCirc = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TXT_S1_Fyex = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc2 = New System.Windows.Forms.Label()
        Me.CBX_S1_EXSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.S1tfex = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LAB_DX3 = New System.Windows.Forms.Label()
        Me.S1externalcasing = New System.Windows.Forms.CheckBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.LAB_I1 = New System.Windows.Forms.Label()
        Me.Ixx = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LAB_A1 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.A = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.s1hc = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LAB_DX2 = New System.Windows.Forms.Label()
        Me.S1D = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Panel_Circ = New System.Windows.Forms.Panel()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TXT_S1_Fc = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc1 = New System.Windows.Forms.Label()
        Me.CBX_S1_CONC = New System.Windows.Forms.ComboBox()
        Me.label444 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LAB_DX5 = New System.Windows.Forms.Label()
        Me.S1Dtran = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LAB_DX6 = New System.Windows.Forms.Label()
        Me.S1Stran = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.CBX_S1_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S1Dlong = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.LAB_DX4 = New System.Windows.Forms.Label()
        Me.S1Nlong = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.TXT_S1_Fy = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc3 = New System.Windows.Forms.Label()
        Me.CBX_S1_RBSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.TAB_ConRec = New System.Windows.Forms.TabPage()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.PNL_S2EX = New System.Windows.Forms.Panel()
        Me.TXT_S2_Fyex = New System.Windows.Forms.ComboBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.CBX_S2_EXSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.S2_tfex = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.S2externalcasing = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.S2_W = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.S2_hcW = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.S2_hcH = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.S2_H = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.TXT_S2_Fc = New System.Windows.Forms.ComboBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.CBX_S2_CONC = New System.Windows.Forms.ComboBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.Panel47 = New System.Windows.Forms.Panel()
        Me.S2_Dright = New System.Windows.Forms.TextBox()
        Me.TextBox22 = New System.Windows.Forms.TextBox()
        Me.Panel48 = New System.Windows.Forms.Panel()
        Me.S2_NRight = New System.Windows.Forms.TextBox()
        Me.Label266 = New System.Windows.Forms.Label()
        Me.TextBox23 = New System.Windows.Forms.TextBox()
        Me.Label267 = New System.Windows.Forms.Label()
        Me.TextBox24 = New System.Windows.Forms.TextBox()
        Me.Label268 = New System.Windows.Forms.Label()
        Me.Panel45 = New System.Windows.Forms.Panel()
        Me.S2_Dleft = New System.Windows.Forms.TextBox()
        Me.TextBox18 = New System.Windows.Forms.TextBox()
        Me.Panel46 = New System.Windows.Forms.Panel()
        Me.S2_Nleft = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.TextBox19 = New System.Windows.Forms.TextBox()
        Me.Label264 = New System.Windows.Forms.Label()
        Me.TextBox20 = New System.Windows.Forms.TextBox()
        Me.Label265 = New System.Windows.Forms.Label()
        Me.Panel40 = New System.Windows.Forms.Panel()
        Me.S2_Dtop = New System.Windows.Forms.TextBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Panel44 = New System.Windows.Forms.Panel()
        Me.S2_NTot = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.TextBox16 = New System.Windows.Forms.TextBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Panel20 = New System.Windows.Forms.Panel()
        Me.S2_Dbot = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Panel39 = New System.Windows.Forms.Panel()
        Me.S2_Nbot = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label263 = New System.Windows.Forms.Label()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.S2_Dtrans = New System.Windows.Forms.TextBox()
        Me.Label269 = New System.Windows.Forms.Label()
        Me.S2_Strans = New System.Windows.Forms.TextBox()
        Me.Label270 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.S2_Nstirrups = New System.Windows.Forms.ComboBox()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.TXT_S2_Fy = New System.Windows.Forms.ComboBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.CBX_S2_RBSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.TAB_ConOct = New System.Windows.Forms.TabPage()
        Me.TabControl8 = New System.Windows.Forms.TabControl()
        Me.TabPage22 = New System.Windows.Forms.TabPage()
        Me.GroupBox48 = New System.Windows.Forms.GroupBox()
        Me.PNL_S3EX = New System.Windows.Forms.Panel()
        Me.TXT_S3_Fyex = New System.Windows.Forms.ComboBox()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.CBX_S3_EXSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label181 = New System.Windows.Forms.Label()
        Me.S3_tfex = New System.Windows.Forms.TextBox()
        Me.Label182 = New System.Windows.Forms.Label()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.S3externalcasing = New System.Windows.Forms.CheckBox()
        Me.GroupBox49 = New System.Windows.Forms.GroupBox()
        Me.Panel21 = New System.Windows.Forms.Panel()
        Me.Label215 = New System.Windows.Forms.Label()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.Label216 = New System.Windows.Forms.Label()
        Me.Label217 = New System.Windows.Forms.Label()
        Me.Label218 = New System.Windows.Forms.Label()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.Panel22 = New System.Windows.Forms.Panel()
        Me.S3_hc = New System.Windows.Forms.TextBox()
        Me.Label219 = New System.Windows.Forms.Label()
        Me.Label220 = New System.Windows.Forms.Label()
        Me.S3_S = New System.Windows.Forms.TextBox()
        Me.Label247 = New System.Windows.Forms.Label()
        Me.Label248 = New System.Windows.Forms.Label()
        Me.GroupBox50 = New System.Windows.Forms.GroupBox()
        Me.Panel26 = New System.Windows.Forms.Panel()
        Me.Label249 = New System.Windows.Forms.Label()
        Me.TXT_S3_Fc = New System.Windows.Forms.ComboBox()
        Me.Label250 = New System.Windows.Forms.Label()
        Me.CBX_S3_CONC = New System.Windows.Forms.ComboBox()
        Me.Label251 = New System.Windows.Forms.Label()
        Me.TabPage23 = New System.Windows.Forms.TabPage()
        Me.GroupBox51 = New System.Windows.Forms.GroupBox()
        Me.Panel27 = New System.Windows.Forms.Panel()
        Me.Label252 = New System.Windows.Forms.Label()
        Me.S3_Dtran = New System.Windows.Forms.TextBox()
        Me.Label253 = New System.Windows.Forms.Label()
        Me.Label254 = New System.Windows.Forms.Label()
        Me.S3_Stran = New System.Windows.Forms.TextBox()
        Me.Label255 = New System.Windows.Forms.Label()
        Me.GroupBox52 = New System.Windows.Forms.GroupBox()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.CBX_S3_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S3_Dlong = New System.Windows.Forms.TextBox()
        Me.Label256 = New System.Windows.Forms.Label()
        Me.Label257 = New System.Windows.Forms.Label()
        Me.S3_Nlong = New System.Windows.Forms.TextBox()
        Me.Label258 = New System.Windows.Forms.Label()
        Me.Label259 = New System.Windows.Forms.Label()
        Me.GroupBox53 = New System.Windows.Forms.GroupBox()
        Me.Panel38 = New System.Windows.Forms.Panel()
        Me.Label260 = New System.Windows.Forms.Label()
        Me.TXT_S3_Fy = New System.Windows.Forms.ComboBox()
        Me.Label261 = New System.Windows.Forms.Label()
        Me.CBX_S3_RBSTEEL = New System.Windows.Forms.ComboBox()
        Me.Label262 = New System.Windows.Forms.Label()
        Me.TAB_StI = New System.Windows.Forms.TabPage()
        Me.LAB_Fc7 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.LAB_I2 = New System.Windows.Forms.Label()
        Me.TXT_S4_I = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.LAB_A2 = New System.Windows.Forms.Label()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.TEXT_S4_A = New System.Windows.Forms.TextBox()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.CHBX_S4StrongAxis = New System.Windows.Forms.CheckBox()
        Me.S4_tw = New System.Windows.Forms.TextBox()
        Me.S4_twok = New System.Windows.Forms.Label()
        Me.LAB_DX8 = New System.Windows.Forms.Label()
        Me.S4_tf = New System.Windows.Forms.TextBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.LAB_DX10 = New System.Windows.Forms.Label()
        Me.S4_bf = New System.Windows.Forms.TextBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.LAB_DX9 = New System.Windows.Forms.Label()
        Me.S4_Hw = New System.Windows.Forms.TextBox()
        Me.wdf = New System.Windows.Forms.Label()
        Me.LAB_DX7 = New System.Windows.Forms.Label()
        Me.GroupBox21 = New System.Windows.Forms.GroupBox()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.TXT_S4_FyI = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc4 = New System.Windows.Forms.Label()
        Me.CBX_S4STEEL = New System.Windows.Forms.ComboBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.C = New System.Windows.Forms.TabPage()
        Me.GroupBox22 = New System.Windows.Forms.GroupBox()
        Me.PNL_S4Rein = New System.Windows.Forms.Panel()
        Me.S4_hc = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.LAB_DX12 = New System.Windows.Forms.Label()
        Me.TXT_S4_FyRein = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc6 = New System.Windows.Forms.Label()
        Me.CBX_S4STEELREIN = New System.Windows.Forms.ComboBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.S4_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S4_dbar = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LAB_DX13 = New System.Windows.Forms.Label()
        Me.S4_Nlong = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.CHK_S4Rein = New System.Windows.Forms.CheckBox()
        Me.PNL_S4 = New System.Windows.Forms.GroupBox()
        Me.CHK_S4Grout = New System.Windows.Forms.CheckBox()
        Me.PNL_S4Grout = New System.Windows.Forms.Panel()
        Me.S4_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.LAB_DX11 = New System.Windows.Forms.Label()
        Me.TXT_S4_FcGrout = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc5 = New System.Windows.Forms.Label()
        Me.CBX_S4CONGROUT = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox24 = New System.Windows.Forms.GroupBox()
        Me.PNL_S4EX = New System.Windows.Forms.Panel()
        Me.S4_Dex = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.LAB_DX15 = New System.Windows.Forms.Label()
        Me.TXT_S4_FyEx = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc8 = New System.Windows.Forms.Label()
        Me.CBX_S4STEELEXCAS = New System.Windows.Forms.ComboBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.S4_tfEX = New System.Windows.Forms.TextBox()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.LAB_DX14 = New System.Windows.Forms.Label()
        Me.CHK_S4Ex = New System.Windows.Forms.CheckBox()
        Me.TAB_StR = New System.Windows.Forms.TabPage()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.GroupBox28 = New System.Windows.Forms.GroupBox()
        Me.Panel23 = New System.Windows.Forms.Panel()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.Panel24 = New System.Windows.Forms.Panel()
        Me.S5_th = New System.Windows.Forms.TextBox()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.S5_tb = New System.Windows.Forms.TextBox()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.S5_b = New System.Windows.Forms.TextBox()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.S5_h = New System.Windows.Forms.TextBox()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.GroupBox29 = New System.Windows.Forms.GroupBox()
        Me.Panel25 = New System.Windows.Forms.Panel()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.TXT_S5_FyI = New System.Windows.Forms.ComboBox()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.CBX_S5STEEL = New System.Windows.Forms.ComboBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.GroupBox30 = New System.Windows.Forms.GroupBox()
        Me.PNL_S5Rein = New System.Windows.Forms.Panel()
        Me.S5_hc = New System.Windows.Forms.TextBox()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.TXT_S5_FyRein = New System.Windows.Forms.ComboBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.CBX_S5STEELREIN = New System.Windows.Forms.ComboBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.S5_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S5_dbar = New System.Windows.Forms.TextBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.S5_Nlong = New System.Windows.Forms.TextBox()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.CHK_S5Rein = New System.Windows.Forms.CheckBox()
        Me.GroupBox31 = New System.Windows.Forms.GroupBox()
        Me.CHK_S5Grout = New System.Windows.Forms.CheckBox()
        Me.PNL_S5Grout = New System.Windows.Forms.Panel()
        Me.S5_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.TXT_S5_FcGrout = New System.Windows.Forms.ComboBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.CBX_S5CONGROUT = New System.Windows.Forms.ComboBox()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.GroupBox32 = New System.Windows.Forms.GroupBox()
        Me.PNL_S5EX = New System.Windows.Forms.Panel()
        Me.S5_Dex = New System.Windows.Forms.TextBox()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.TXT_S5_FyEx = New System.Windows.Forms.ComboBox()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.CBX_S5STEELEXCAS = New System.Windows.Forms.ComboBox()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.S5_tfEX = New System.Windows.Forms.TextBox()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.gg = New System.Windows.Forms.Label()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.CHK_S5Ex = New System.Windows.Forms.CheckBox()
        Me.Tab_StRsolid = New System.Windows.Forms.TabPage()
        Me.TabControl6 = New System.Windows.Forms.TabControl()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.GroupBox38 = New System.Windows.Forms.GroupBox()
        Me.Panel35 = New System.Windows.Forms.Panel()
        Me.Label175 = New System.Windows.Forms.Label()
        Me.TextBox42 = New System.Windows.Forms.TextBox()
        Me.Label176 = New System.Windows.Forms.Label()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.TextBox43 = New System.Windows.Forms.TextBox()
        Me.Panel36 = New System.Windows.Forms.Panel()
        Me.S6_b = New System.Windows.Forms.TextBox()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.Label180 = New System.Windows.Forms.Label()
        Me.S6_h = New System.Windows.Forms.TextBox()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.GroupBox39 = New System.Windows.Forms.GroupBox()
        Me.Panel37 = New System.Windows.Forms.Panel()
        Me.Label187 = New System.Windows.Forms.Label()
        Me.TXT_S6_FyI = New System.Windows.Forms.ComboBox()
        Me.Label188 = New System.Windows.Forms.Label()
        Me.CBX_S6STEEL = New System.Windows.Forms.ComboBox()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.GroupBox40 = New System.Windows.Forms.GroupBox()
        Me.PNL_S6Rein = New System.Windows.Forms.Panel()
        Me.S6_hc = New System.Windows.Forms.TextBox()
        Me.Label190 = New System.Windows.Forms.Label()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.TXT_S6_FyRein = New System.Windows.Forms.ComboBox()
        Me.Label192 = New System.Windows.Forms.Label()
        Me.CBX_S6STEELREIN = New System.Windows.Forms.ComboBox()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.Label194 = New System.Windows.Forms.Label()
        Me.S6_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S6_dbar = New System.Windows.Forms.TextBox()
        Me.Label195 = New System.Windows.Forms.Label()
        Me.Label196 = New System.Windows.Forms.Label()
        Me.S6_Nlong = New System.Windows.Forms.TextBox()
        Me.Label197 = New System.Windows.Forms.Label()
        Me.Label198 = New System.Windows.Forms.Label()
        Me.CHK_S6Rein = New System.Windows.Forms.CheckBox()
        Me.GroupBox41 = New System.Windows.Forms.GroupBox()
        Me.CHK_S6Grout = New System.Windows.Forms.CheckBox()
        Me.PNL_S6Grout = New System.Windows.Forms.Panel()
        Me.S6_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label199 = New System.Windows.Forms.Label()
        Me.Label200 = New System.Windows.Forms.Label()
        Me.Label201 = New System.Windows.Forms.Label()
        Me.TXT_S6_FcGrout = New System.Windows.Forms.ComboBox()
        Me.Label202 = New System.Windows.Forms.Label()
        Me.CBX_S6CONGROUT = New System.Windows.Forms.ComboBox()
        Me.Label203 = New System.Windows.Forms.Label()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.GroupBox42 = New System.Windows.Forms.GroupBox()
        Me.PNL_S6EX = New System.Windows.Forms.Panel()
        Me.S6_Dex = New System.Windows.Forms.TextBox()
        Me.Label204 = New System.Windows.Forms.Label()
        Me.Label205 = New System.Windows.Forms.Label()
        Me.TXT_S6_FyEx = New System.Windows.Forms.ComboBox()
        Me.Label206 = New System.Windows.Forms.Label()
        Me.CBX_S6STEELEXCAS = New System.Windows.Forms.ComboBox()
        Me.Label207 = New System.Windows.Forms.Label()
        Me.S6_tfEX = New System.Windows.Forms.TextBox()
        Me.Label208 = New System.Windows.Forms.Label()
        Me.Label209 = New System.Windows.Forms.Label()
        Me.Label210 = New System.Windows.Forms.Label()
        Me.CHK_S6Ex = New System.Windows.Forms.CheckBox()
        Me.Tab_StPipe = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.S7_tp = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.S7_Dpipe = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.GroupBox23 = New System.Windows.Forms.GroupBox()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.TXT_S7_FyI = New System.Windows.Forms.ComboBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.CBX_S7STEEL = New System.Windows.Forms.ComboBox()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.GroupBox25 = New System.Windows.Forms.GroupBox()
        Me.PNL_S7Rein = New System.Windows.Forms.Panel()
        Me.S7_hc = New System.Windows.Forms.TextBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.TXT_S7_FyRein = New System.Windows.Forms.ComboBox()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.CBX_S7STEELREIN = New System.Windows.Forms.ComboBox()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.S7_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S7_dbar = New System.Windows.Forms.TextBox()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.S7_Nlong = New System.Windows.Forms.TextBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.CHK_S7Rein = New System.Windows.Forms.CheckBox()
        Me.GroupBox26 = New System.Windows.Forms.GroupBox()
        Me.CHK_S7Grout = New System.Windows.Forms.CheckBox()
        Me.PNL_S7Grout = New System.Windows.Forms.Panel()
        Me.S7_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.TXT_S7_FcGrout = New System.Windows.Forms.ComboBox()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.CBX_S7CONGROUT = New System.Windows.Forms.ComboBox()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.GroupBox27 = New System.Windows.Forms.GroupBox()
        Me.PNL_S7EX = New System.Windows.Forms.Panel()
        Me.S7_Dex = New System.Windows.Forms.TextBox()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.TXT_S7_FyEx = New System.Windows.Forms.ComboBox()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.CBX_S7STEELEXCAS = New System.Windows.Forms.ComboBox()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.S7_tfEX = New System.Windows.Forms.TextBox()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.CHK_S7Ex = New System.Windows.Forms.CheckBox()
        Me.TAB_StCirc = New System.Windows.Forms.TabPage()
        Me.TabControl7 = New System.Windows.Forms.TabControl()
        Me.TabPage19 = New System.Windows.Forms.TabPage()
        Me.GroupBox43 = New System.Windows.Forms.GroupBox()
        Me.Panel41 = New System.Windows.Forms.Panel()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.TextBox54 = New System.Windows.Forms.TextBox()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.Label213 = New System.Windows.Forms.Label()
        Me.Label214 = New System.Windows.Forms.Label()
        Me.TextBox55 = New System.Windows.Forms.TextBox()
        Me.Panel42 = New System.Windows.Forms.Panel()
        Me.S8_D = New System.Windows.Forms.TextBox()
        Me.Label221 = New System.Windows.Forms.Label()
        Me.Label222 = New System.Windows.Forms.Label()
        Me.GroupBox44 = New System.Windows.Forms.GroupBox()
        Me.Panel43 = New System.Windows.Forms.Panel()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.TXT_S8_FyI = New System.Windows.Forms.ComboBox()
        Me.Label224 = New System.Windows.Forms.Label()
        Me.CBX_S8STEEL = New System.Windows.Forms.ComboBox()
        Me.Label225 = New System.Windows.Forms.Label()
        Me.TabPage20 = New System.Windows.Forms.TabPage()
        Me.GroupBox45 = New System.Windows.Forms.GroupBox()
        Me.PNL_S8Rein = New System.Windows.Forms.Panel()
        Me.S8_hc = New System.Windows.Forms.TextBox()
        Me.Label226 = New System.Windows.Forms.Label()
        Me.Label227 = New System.Windows.Forms.Label()
        Me.TXT_S8_FyRein = New System.Windows.Forms.ComboBox()
        Me.Label228 = New System.Windows.Forms.Label()
        Me.CBX_S8STEELREIN = New System.Windows.Forms.ComboBox()
        Me.Label229 = New System.Windows.Forms.Label()
        Me.Label230 = New System.Windows.Forms.Label()
        Me.S8_Nbundle = New System.Windows.Forms.ComboBox()
        Me.S8_dbar = New System.Windows.Forms.TextBox()
        Me.Label231 = New System.Windows.Forms.Label()
        Me.Label232 = New System.Windows.Forms.Label()
        Me.S8_Nlong = New System.Windows.Forms.TextBox()
        Me.Label233 = New System.Windows.Forms.Label()
        Me.Label234 = New System.Windows.Forms.Label()
        Me.CHK_S8Rein = New System.Windows.Forms.CheckBox()
        Me.GroupBox46 = New System.Windows.Forms.GroupBox()
        Me.CHK_S8Grout = New System.Windows.Forms.CheckBox()
        Me.PNL_S8Grout = New System.Windows.Forms.Panel()
        Me.S8_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label235 = New System.Windows.Forms.Label()
        Me.Label236 = New System.Windows.Forms.Label()
        Me.Label237 = New System.Windows.Forms.Label()
        Me.TXT_S8_FcGrout = New System.Windows.Forms.ComboBox()
        Me.Label238 = New System.Windows.Forms.Label()
        Me.CBX_S8CONGROUT = New System.Windows.Forms.ComboBox()
        Me.Label239 = New System.Windows.Forms.Label()
        Me.TabPage21 = New System.Windows.Forms.TabPage()
        Me.GroupBox47 = New System.Windows.Forms.GroupBox()
        Me.PNL_S8EX = New System.Windows.Forms.Panel()
        Me.S8_Dex = New System.Windows.Forms.TextBox()
        Me.Label240 = New System.Windows.Forms.Label()
        Me.Label241 = New System.Windows.Forms.Label()
        Me.TXT_S8_FyEx = New System.Windows.Forms.ComboBox()
        Me.Label242 = New System.Windows.Forms.Label()
        Me.CBX_S8STEELEXCAS = New System.Windows.Forms.ComboBox()
        Me.Label243 = New System.Windows.Forms.Label()
        Me.S8_tfEX = New System.Windows.Forms.TextBox()
        Me.Label244 = New System.Windows.Forms.Label()
        Me.Label245 = New System.Windows.Forms.Label()
        Me.Label246 = New System.Windows.Forms.Label()
        Me.CHK_S8Ex = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TXT_SectionName = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Combo_SectionType = New System.Windows.Forms.ComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage24 = New System.Windows.Forms.TabPage()
        Me.GroupBox54 = New System.Windows.Forms.GroupBox()
        Me.CHK_HasSteelSections = New System.Windows.Forms.CheckBox()
        Me.BTN_AddSteelSection = New Elegant.Ui.Button()
        Me.BTN_EraseAllSteelSections = New Elegant.Ui.Button()
        Me.DGR_SteelBeams = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn1 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.TabPage25 = New System.Windows.Forms.TabPage()
        Me.BTN_ = New Elegant.Ui.Button()
        Me.DGV_User = New System.Windows.Forms.DataGridView()
        Me.COL_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Edit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GRB_UserRebars = New System.Windows.Forms.GroupBox()
        Me.PAN_UserRebars = New System.Windows.Forms.Panel()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.TOG_Add_Single = New Elegant.Ui.ToggleButton()
        Me.TOG_Add_Line = New Elegant.Ui.ToggleButton()
        Me.TOG_Add_Circular = New Elegant.Ui.ToggleButton()
        Me.CHK_UseCustomReinforcement = New System.Windows.Forms.CheckBox()
        Me.TXT_Detect = New System.Windows.Forms.TextBox()
        Me.LAB_Y = New System.Windows.Forms.Label()
        Me.LAB_X = New System.Windows.Forms.Label()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.Tab_Sections.SuspendLayout()
        Me.TAB_ConCirc.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.Panel_Circ.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.TAB_ConRec.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.PNL_S2EX.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.Panel47.SuspendLayout()
        Me.Panel48.SuspendLayout()
        Me.Panel45.SuspendLayout()
        Me.Panel46.SuspendLayout()
        Me.Panel40.SuspendLayout()
        Me.Panel44.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.Panel39.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.TAB_ConOct.SuspendLayout()
        Me.TabControl8.SuspendLayout()
        Me.TabPage22.SuspendLayout()
        Me.GroupBox48.SuspendLayout()
        Me.PNL_S3EX.SuspendLayout()
        Me.GroupBox49.SuspendLayout()
        Me.Panel21.SuspendLayout()
        Me.Panel22.SuspendLayout()
        Me.GroupBox50.SuspendLayout()
        Me.Panel26.SuspendLayout()
        Me.TabPage23.SuspendLayout()
        Me.GroupBox51.SuspendLayout()
        Me.Panel27.SuspendLayout()
        Me.GroupBox52.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.GroupBox53.SuspendLayout()
        Me.Panel38.SuspendLayout()
        Me.TAB_StI.SuspendLayout()
        Me.LAB_Fc7.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox20.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.GroupBox21.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.C.SuspendLayout()
        Me.GroupBox22.SuspendLayout()
        Me.PNL_S4Rein.SuspendLayout()
        Me.PNL_S4.SuspendLayout()
        Me.PNL_S4Grout.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox24.SuspendLayout()
        Me.PNL_S4EX.SuspendLayout()
        Me.TAB_StR.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.GroupBox28.SuspendLayout()
        Me.Panel23.SuspendLayout()
        Me.Panel24.SuspendLayout()
        Me.GroupBox29.SuspendLayout()
        Me.Panel25.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.GroupBox30.SuspendLayout()
        Me.PNL_S5Rein.SuspendLayout()
        Me.GroupBox31.SuspendLayout()
        Me.PNL_S5Grout.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.GroupBox32.SuspendLayout()
        Me.PNL_S5EX.SuspendLayout()
        Me.Tab_StRsolid.SuspendLayout()
        Me.TabControl6.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.GroupBox38.SuspendLayout()
        Me.Panel35.SuspendLayout()
        Me.Panel36.SuspendLayout()
        Me.GroupBox39.SuspendLayout()
        Me.Panel37.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.GroupBox40.SuspendLayout()
        Me.PNL_S6Rein.SuspendLayout()
        Me.GroupBox41.SuspendLayout()
        Me.PNL_S6Grout.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.GroupBox42.SuspendLayout()
        Me.PNL_S6EX.SuspendLayout()
        Me.Tab_StPipe.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.GroupBox23.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.GroupBox25.SuspendLayout()
        Me.PNL_S7Rein.SuspendLayout()
        Me.GroupBox26.SuspendLayout()
        Me.PNL_S7Grout.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.GroupBox27.SuspendLayout()
        Me.PNL_S7EX.SuspendLayout()
        Me.TAB_StCirc.SuspendLayout()
        Me.TabControl7.SuspendLayout()
        Me.TabPage19.SuspendLayout()
        Me.GroupBox43.SuspendLayout()
        Me.Panel41.SuspendLayout()
        Me.Panel42.SuspendLayout()
        Me.GroupBox44.SuspendLayout()
        Me.Panel43.SuspendLayout()
        Me.TabPage20.SuspendLayout()
        Me.GroupBox45.SuspendLayout()
        Me.PNL_S8Rein.SuspendLayout()
        Me.GroupBox46.SuspendLayout()
        Me.PNL_S8Grout.SuspendLayout()
        Me.TabPage21.SuspendLayout()
        Me.GroupBox47.SuspendLayout()
        Me.PNL_S8EX.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage24.SuspendLayout()
        Me.GroupBox54.SuspendLayout()
        CType(Me.DGR_SteelBeams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage25.SuspendLayout()
        CType(Me.DGV_User, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_UserRebars.SuspendLayout()
        Me.PAN_UserRebars.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox3.Controls.Add(Me.Cancel)
        Me.GroupBox3.Controls.Add(Me.Ok)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(0, 465)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(932, 47)
        Me.GroupBox3.TabIndex = 72
        Me.GroupBox3.TabStop = False
        '
        'Cancel
        '
        Me.Cancel.Id = "6afae52f-f62b-4d0a-849d-8555a7e6f187"
        Me.Cancel.Location = New System.Drawing.Point(643, 14)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(72, 28)
        Me.Cancel.TabIndex = 3
        Me.Cancel.Text = "Cancel"
        '
        'Ok
        '
        Me.Ok.Id = "534bc556-a4e0-4983-8365-6423b2c68327"
        Me.Ok.Location = New System.Drawing.Point(725, 13)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(72, 28)
        Me.Ok.TabIndex = 2
        Me.Ok.Text = "Ok"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.DeleteAll)
        Me.GroupBox2.Controls.Add(Me.DeleteSection)
        Me.GroupBox2.Controls.Add(Me.AddSection)
        Me.GroupBox2.Controls.Add(Me.LST_Sections)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(123, 465)
        Me.GroupBox2.TabIndex = 73
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Concrete Sections"
        '
        'DeleteAll
        '
        Me.DeleteAll.Dock = System.Windows.Forms.DockStyle.Top
        Me.DeleteAll.Id = "cd37bb5c-6c40-4c00-b553-3c23e8498000"
        Me.DeleteAll.Location = New System.Drawing.Point(3, 401)
        Me.DeleteAll.Name = "DeleteAll"
        Me.DeleteAll.Size = New System.Drawing.Size(117, 28)
        Me.DeleteAll.TabIndex = 9
        Me.DeleteAll.Text = "Delete All"
        '
        'DeleteSection
        '
        Me.DeleteSection.Dock = System.Windows.Forms.DockStyle.Top
        Me.DeleteSection.Id = "51d731cc-24da-41c3-8309-438dd42d7299"
        Me.DeleteSection.Location = New System.Drawing.Point(3, 373)
        Me.DeleteSection.Name = "DeleteSection"
        Me.DeleteSection.Size = New System.Drawing.Size(117, 28)
        Me.DeleteSection.TabIndex = 8
        Me.DeleteSection.Text = "Delete Section"
        '
        'AddSection
        '
        Me.AddSection.Dock = System.Windows.Forms.DockStyle.Top
        Me.AddSection.Id = "74a1c368-8765-463d-96ef-92e7224b975a"
        Me.AddSection.Location = New System.Drawing.Point(3, 345)
        Me.AddSection.Name = "AddSection"
        Me.AddSection.Size = New System.Drawing.Size(117, 28)
        Me.AddSection.TabIndex = 7
        Me.AddSection.Text = "Add Section"
        '
        'LST_Sections
        '
        Me.LST_Sections.Dock = System.Windows.Forms.DockStyle.Top
        Me.LST_Sections.Location = New System.Drawing.Point(3, 16)
        Me.LST_Sections.Name = "LST_Sections"
        Me.LST_Sections.Size = New System.Drawing.Size(117, 329)
        Me.LST_Sections.TabIndex = 6
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox5.Controls.Add(Me.GRB_UserRebars)
        Me.GroupBox5.Controls.Add(Me.PictureBox1)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox5.Location = New System.Drawing.Point(487, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(433, 465)
        Me.GroupBox5.TabIndex = 75
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Section "
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(427, 348)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 78
        Me.PictureBox1.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox4.Controls.Add(Me.Tab_Sections)
        Me.GroupBox4.Controls.Add(Me.GroupBox1)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox4.Location = New System.Drawing.Point(123, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(364, 465)
        Me.GroupBox4.TabIndex = 74
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Section Properties"
        '
        'Tab_Sections
        '
        Me.Tab_Sections.Controls.Add(Me.TAB_ConCirc)
        Me.Tab_Sections.Controls.Add(Me.TAB_ConRec)
        Me.Tab_Sections.Controls.Add(Me.TAB_ConOct)
        Me.Tab_Sections.Controls.Add(Me.TAB_StI)
        Me.Tab_Sections.Controls.Add(Me.TAB_StR)
        Me.Tab_Sections.Controls.Add(Me.Tab_StRsolid)
        Me.Tab_Sections.Controls.Add(Me.Tab_StPipe)
        Me.Tab_Sections.Controls.Add(Me.TAB_StCirc)
        Me.Tab_Sections.Dock = System.Windows.Forms.DockStyle.Top
        Me.Tab_Sections.Location = New System.Drawing.Point(3, 91)
        Me.Tab_Sections.Name = "Tab_Sections"
        Me.Tab_Sections.SelectedIndex = 0
        Me.Tab_Sections.Size = New System.Drawing.Size(358, 368)
        Me.Tab_Sections.TabIndex = 1
        '
        'TAB_ConCirc
        '
        Me.TAB_ConCirc.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_ConCirc.Controls.Add(Me.TabControl1)
        Me.TAB_ConCirc.Location = New System.Drawing.Point(4, 22)
        Me.TAB_ConCirc.Name = "TAB_ConCirc"
        Me.TAB_ConCirc.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_ConCirc.Size = New System.Drawing.Size(350, 342)
        Me.TAB_ConCirc.TabIndex = 0
        Me.TAB_ConCirc.Text = "Concrete Circular"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage24)
        Me.TabControl1.Controls.Add(Me.TabPage25)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(344, 336)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox12)
        Me.TabPage1.Controls.Add(Me.GroupBox13)
        Me.TabPage1.Controls.Add(Me.GroupBox9)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(336, 310)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Concrete Section"
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Panel3)
        Me.GroupBox12.Controls.Add(Me.S1externalcasing)
        Me.GroupBox12.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox12.Location = New System.Drawing.Point(3, 145)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(330, 114)
        Me.GroupBox12.TabIndex = 112
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "External Casing"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TXT_S1_Fyex)
        Me.Panel3.Controls.Add(Me.LAB_Fc2)
        Me.Panel3.Controls.Add(Me.CBX_S1_EXSTEEL)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.S1tfex)
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.Label20)
        Me.Panel3.Controls.Add(Me.LAB_DX3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(3, 44)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(324, 67)
        Me.Panel3.TabIndex = 105
        Me.Panel3.Visible = False
        '
        'TXT_S1_Fyex
        '
        Me.TXT_S1_Fyex.Enabled = False
        Me.TXT_S1_Fyex.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S1_Fyex.Location = New System.Drawing.Point(219, 10)
        Me.TXT_S1_Fyex.Name = "TXT_S1_Fyex"
        Me.TXT_S1_Fyex.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S1_Fyex.TabIndex = 113
        '
        'LAB_Fc2
        '
        Me.LAB_Fc2.Location = New System.Drawing.Point(286, 10)
        Me.LAB_Fc2.Name = "LAB_Fc2"
        Me.LAB_Fc2.Size = New System.Drawing.Size(35, 19)
        Me.LAB_Fc2.TabIndex = 112
        Me.LAB_Fc2.Text = "ksi"
        '
        'CBX_S1_EXSTEEL
        '
        Me.CBX_S1_EXSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S1_EXSTEEL.FormattingEnabled = True
        Me.CBX_S1_EXSTEEL.Location = New System.Drawing.Point(98, 10)
        Me.CBX_S1_EXSTEEL.Name = "CBX_S1_EXSTEEL"
        Me.CBX_S1_EXSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S1_EXSTEEL.TabIndex = 114
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(191, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 111
        Me.Label5.Text = "fy"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S1tfex
        '
        Me.S1tfex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1tfex.Location = New System.Drawing.Point(30, 38)
        Me.S1tfex.Name = "S1tfex"
        Me.S1tfex.Size = New System.Drawing.Size(48, 20)
        Me.S1tfex.TabIndex = 105
        Me.S1tfex.Text = "0"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(5, 39)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(24, 16)
        Me.Label19.TabIndex = 104
        Me.Label19.Text = "tf"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(3, 7)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(93, 26)
        Me.Label20.TabIndex = 110
        Me.Label20.Text = "Casing Steel mat."
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX3
        '
        Me.LAB_DX3.Location = New System.Drawing.Point(76, 39)
        Me.LAB_DX3.Name = "LAB_DX3"
        Me.LAB_DX3.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX3.TabIndex = 106
        Me.LAB_DX3.Text = "in"
        '
        'S1externalcasing
        '
        Me.S1externalcasing.AutoSize = True
        Me.S1externalcasing.Location = New System.Drawing.Point(11, 20)
        Me.S1externalcasing.Name = "S1externalcasing"
        Me.S1externalcasing.Size = New System.Drawing.Size(99, 17)
        Me.S1externalcasing.TabIndex = 105
        Me.S1externalcasing.Text = "External Casing"
        Me.S1externalcasing.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Panel5)
        Me.GroupBox13.Controls.Add(Me.Panel6)
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox13.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(330, 83)
        Me.GroupBox13.TabIndex = 111
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Dimensions"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.LAB_I1)
        Me.Panel5.Controls.Add(Me.Ixx)
        Me.Panel5.Controls.Add(Me.Label11)
        Me.Panel5.Controls.Add(Me.LAB_A1)
        Me.Panel5.Controls.Add(Me.Label13)
        Me.Panel5.Controls.Add(Me.A)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(163, 16)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(164, 64)
        Me.Panel5.TabIndex = 106
        '
        'LAB_I1
        '
        Me.LAB_I1.Location = New System.Drawing.Point(104, 34)
        Me.LAB_I1.Name = "LAB_I1"
        Me.LAB_I1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_I1.TabIndex = 121
        Me.LAB_I1.Text = "in^4"
        Me.LAB_I1.Visible = False
        '
        'Ixx
        '
        Me.Ixx.Location = New System.Drawing.Point(56, 34)
        Me.Ixx.Name = "Ixx"
        Me.Ixx.Size = New System.Drawing.Size(48, 20)
        Me.Ixx.TabIndex = 120
        Me.Ixx.Text = "0"
        Me.Ixx.Visible = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(32, 34)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(24, 16)
        Me.Label11.TabIndex = 119
        Me.Label11.Text = "Ixx"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label11.Visible = False
        '
        'LAB_A1
        '
        Me.LAB_A1.Location = New System.Drawing.Point(105, 11)
        Me.LAB_A1.Name = "LAB_A1"
        Me.LAB_A1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_A1.TabIndex = 118
        Me.LAB_A1.Text = "in^2"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(41, 11)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(16, 16)
        Me.Label13.TabIndex = 116
        Me.Label13.Text = "A"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'A
        '
        Me.A.Enabled = False
        Me.A.Location = New System.Drawing.Point(57, 11)
        Me.A.Name = "A"
        Me.A.Size = New System.Drawing.Size(48, 20)
        Me.A.TabIndex = 117
        Me.A.Text = "0"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.s1hc)
        Me.Panel6.Controls.Add(Me.Label14)
        Me.Panel6.Controls.Add(Me.LAB_DX2)
        Me.Panel6.Controls.Add(Me.S1D)
        Me.Panel6.Controls.Add(Me.Label17)
        Me.Panel6.Controls.Add(Me.LAB_DX1)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel6.Location = New System.Drawing.Point(3, 16)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(160, 64)
        Me.Panel6.TabIndex = 105
        '
        's1hc
        '
        Me.s1hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.s1hc.Location = New System.Drawing.Point(53, 36)
        Me.s1hc.Name = "s1hc"
        Me.s1hc.Size = New System.Drawing.Size(48, 20)
        Me.s1hc.TabIndex = 102
        Me.s1hc.Text = "0"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(28, 37)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(24, 16)
        Me.Label14.TabIndex = 101
        Me.Label14.Text = "hc"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX2
        '
        Me.LAB_DX2.Location = New System.Drawing.Point(101, 38)
        Me.LAB_DX2.Name = "LAB_DX2"
        Me.LAB_DX2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX2.TabIndex = 103
        Me.LAB_DX2.Text = "in"
        '
        'S1D
        '
        Me.S1D.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1D.Location = New System.Drawing.Point(54, 7)
        Me.S1D.Name = "S1D"
        Me.S1D.Size = New System.Drawing.Size(48, 20)
        Me.S1D.TabIndex = 99
        Me.S1D.Text = "0"
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(29, 8)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 16)
        Me.Label17.TabIndex = 98
        Me.Label17.Text = "D"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(102, 9)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX1.TabIndex = 100
        Me.LAB_DX1.Text = "in"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Panel_Circ)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox9.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(330, 59)
        Me.GroupBox9.TabIndex = 108
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Material Properties"
        '
        'Panel_Circ
        '
        Me.Panel_Circ.Controls.Add(Me.Label41)
        Me.Panel_Circ.Controls.Add(Me.TXT_S1_Fc)
        Me.Panel_Circ.Controls.Add(Me.LAB_Fc1)
        Me.Panel_Circ.Controls.Add(Me.CBX_S1_CONC)
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
        Me.InitializeComponentPart5()
    End Sub
End Class
