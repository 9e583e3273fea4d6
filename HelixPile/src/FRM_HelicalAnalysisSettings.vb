' Declares the controls of a Windows Forms settings window and a few fields that hold its working
' state. Every control is a Friend WithEvents field, so methods of this class with Handles clauses
' can react to clicks, text edits and checkbox changes, and other code in the same assembly can
' read the controls directly. The last three fields hold state beyond the controls: a
' MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings value, an Integer and a public Boolean
' flag. Since the class is Partial, these declarations merge with any other Partial block of the
' same class into one type.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_HelicalAnalysisSettings
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these are WithEvents fields, assigning a different Button to one moves every
    ''' Handles-bound handler to the new instance and detaches it from the old one. Handlers stay
    ''' wired to a replaced control only when the replacement is assigned through the field.
    ''' </summary>
    Friend WithEvents BTN_FreeColor As System.Windows.Forms.Button
    Friend WithEvents BTN_FixColor As System.Windows.Forms.Button
    Friend WithEvents EfgGroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    ''' <summary>
    ''' A TextBox holds only a String in Text, so any number typed here has to be parsed before it
    ''' is used. Input that does not parse has to be dealt with by whatever code reads the box.
    ''' </summary>
    Friend WithEvents TXT_Allfactor As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Setting Enabled or Visible on a Panel or GroupBox applies to every control it contains, so
    ''' one assignment to a container like this switches a whole group of inputs on or off.
    ''' </summary>
    Friend WithEvents PAN_SVE As System.Windows.Forms.Panel
    Friend WithEvents PAN_BOND As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PAN_ADH As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' TabPage3, TabPage4, TabPage5 and the buttons typed as Elegant.Ui come from that UI library
    ''' rather than System.Windows.Forms, so their properties and events follow that library's API
    ''' instead of the standard control classes.
    ''' </summary>
    Friend WithEvents TabPage3 As Elegant.Ui.TabPage
    Friend WithEvents GRB_CorMethod As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' SelectedIndex is -1 while no entry is chosen, here and in the other CBX_ boxes. Code that
    ''' uses it as an index has to handle that case first.
    ''' </summary>
    Friend WithEvents CBX_CORMETHOD As System.Windows.Forms.ComboBox
    Friend WithEvents GRB_DesignTime As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TXT_TimeDes As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A CheckBox reports its state through Checked, which starts False. CheckedChanged fires on
    ''' each change, including changes made from code, so its handlers run while values are loaded
    ''' into the form as well as on user clicks.
    ''' </summary>
    Friend WithEvents CHK_ExamineCorrosion As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_IncludeTip As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_CylinderMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PAN_LimitFgamma As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_LimitBearingFactor As System.Windows.Forms.TextBox
    Friend WithEvents CHK_OptionUseBearingLimit As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_BearingCapEquation As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage4 As Elegant.Ui.TabPage
    Friend WithEvents GRB_DepthOptions As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A Handles clause names its control by field name, so renaming a field here also means
    ''' updating every Handles clause and every Friend reference to it elsewhere in the assembly, or
    ''' the build fails.
    ''' </summary>
    Friend WithEvents CHK_DepthAnalysis As System.Windows.Forms.CheckBox
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    ''' <summary>
    ''' Visual Basic matches identifiers without regard to case, so TXT_DepthSTep and TXT_DepthStep
    ''' name the same field and references may use either spelling.
    ''' </summary>
    Friend WithEvents TXT_DepthSTep As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_MaxDepth As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CHK_ApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_PerformSettlement As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage5 As Elegant.Ui.TabPage
    ''' <summary>
    ''' An Elegant.Ui.Button is not a System.Windows.Forms.Button, so code that handles buttons
    ''' through the standard Button type does not cover BTN_PY_Criteria or BTN_DistrurbFactors.
    ''' </summary>
    Friend WithEvents BTN_PY_Criteria As Elegant.Ui.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TXT_mEL As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TXT_Bs As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TXT_Bpl As System.Windows.Forms.TextBox
    Friend WithEvents TXT_A As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents GRB_Criteria As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' In Details view each item's SubItems line up with ColumnHeader1 to ColumnHeader6 by index,
    ''' where index 0 is the item's own text. Sub-items past the sixth column are not displayed.
    ''' </summary>
    Friend WithEvents LST_Sections As System.Windows.Forms.ListView
    ''' <summary>
    ''' Columns appear on screen in the order of their position in the ListView's Columns collection
    ''' and their DisplayIndex, not in the order of the digits in these field names.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents CHK_DefineCapfromPY As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_Distrubance As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_DistrurbFactors As Elegant.Ui.Button
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents TXT_Rm As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents TXT_Shaft_EXP As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents TXT_Ymax As System.Windows.Forms.TextBox
    Friend WithEvents LAB_DX2 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents TXT_Settlement_Aeff As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CHK_Settlement_IncludeCorrosion As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TXT_ShaftDisturbC As System.Windows.Forms.TextBox
    Friend WithEvents CHK_UseShaftDisturb As System.Windows.Forms.CheckBox
    Friend WithEvents CBX_SoilPropertiesFromSPT As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents CHK_EST_SU_From_SPT As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_EST_Esoil_From_SPT As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ALLSTAGES As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_BEARING_FORM As System.Windows.Forms.Panel
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents CBX_Formulation As System.Windows.Forms.ComboBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents TXT_EXP_Rf As System.Windows.Forms.TextBox
    Friend WithEvents CBX_Adhesion_Mode As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_ADH_SINGLE As System.Windows.Forms.Panel
    Friend WithEvents GRP_DrilledPiles As System.Windows.Forms.GroupBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents TXT_Drilled_Cfactor As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents TXT_Drilled_ADH_Steel As System.Windows.Forms.TextBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents TXT_Drilled_Nc As System.Windows.Forms.TextBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents CBX_Drilled_Bearing As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_Est_OCR_Ko_SPT As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_MaxPercentQultT As System.Windows.Forms.TextBox
    Friend WithEvents CHK_LimitTensionSVE As System.Windows.Forms.CheckBox
    Friend WithEvents Panel_LimQtensSVE As System.Windows.Forms.Panel
    Friend WithEvents Label62T As System.Windows.Forms.Label
    Friend WithEvents CBX_Norlund As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_Norlund As System.Windows.Forms.Panel
    ''' <summary>
    ''' This bare type name resolves only through an import of System.Windows.Forms, unlike the
    ''' fully qualified declarations above it.
    ''' </summary>
    Friend WithEvents Label62 As Label

    ''' <summary>
    ''' This field is declared without WithEvents, so no Handles clause can bind to its events.
    ''' </summary>
    Private Htemp As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings
    ''' <summary>
    ''' An Integer field starts at 0 until assigned, so a value of 0 cannot be told apart from one
    ''' set on purpose.
    ''' </summary>
    Private nSectionCur As Integer
    ''' <summary>
    ''' As a Public Boolean this reads False until something sets it, and any caller holding the
    ''' form can read or change it.
    ''' </summary>
    Public GetValues As Boolean

End Class
