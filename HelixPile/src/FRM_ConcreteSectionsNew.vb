' Declares the controls and the form-level state of a Windows Forms dialog whose
' designer-generated partial class mixes standard controls with Elegant.Ui buttons and toggle
' buttons. The state fields hold arrays of ConcreteSection and ConcreteDetailedSection, a working
' ConcreteSection, a drawing scale, integer drawing command codes and two sNodeCl positions. All
' of these are instance fields, so every method of the form reads and writes the same values.
' GetVals and ValuesChanged are Public, so a calling form can set or read them directly. No field
' here has an initializer: arrays start as Nothing, and Integer, Double and Boolean fields start
' at zero or False until other code assigns them.
Imports DevExpress.Office.Model
Imports MathNet.Numerics
Imports DevExpress.XtraReports.Configuration
Imports SAP2000v1

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_ConcreteSectionsNew
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared Friend WithEvents, so handlers in this class can bind to it through
    ''' a Handles clause and other code in the same assembly can reach it. Assigning a new instance
    ''' to one of these variables moves its Handles-bound handlers from the old control to the new
    ''' one.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LST_ConcreteSections As System.Windows.Forms.ListBox
    ''' <summary>
    ''' These buttons come from the Elegant.Ui library rather than System.Windows.Forms, so their
    ''' events and properties follow that library's Button type.
    ''' </summary>
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label80 As System.Windows.Forms.Label
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    ''' <summary>
    ''' TextBox.Text is always a string, so any numeric use of these values needs parsing, including
    ''' for empty or non-numeric input.
    ''' </summary>
    Friend WithEvents TXT_Ctop As System.Windows.Forms.TextBox
    Friend WithEvents LAB_C_b_1 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents TXT_Cbot As System.Windows.Forms.TextBox
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents LAB_C_b_2 As System.Windows.Forms.Label
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents PIC_Draw1 As System.Windows.Forms.PictureBox
    Friend WithEvents GRB_UserRebars As System.Windows.Forms.GroupBox
    Friend WithEvents PAN_UserRebars As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' The three toggle buttons are separate controls, so nothing here keeps more than one of them
    ''' from being pressed at once.
    ''' </summary>
    Friend WithEvents TOG_Add_Single As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_Add_Line As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_Add_Circular As Elegant.Ui.ToggleButton
    Friend WithEvents CHK_UseCustomReinforcement As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Reading a ComboBox's selection gives -1 or Nothing when nothing is selected, so code using
    ''' these boxes must handle that case.
    ''' </summary>
    Friend WithEvents CBX_ShowReinforcement As System.Windows.Forms.ComboBox
    Friend WithEvents TXT_Detect As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Y As System.Windows.Forms.Label
    Friend WithEvents LAB_X As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabProperties As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Lbl_cot_theta As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CBX_Rv As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_N_of_stirrup_legs As System.Windows.Forms.ComboBox
    Friend WithEvents Panel_shear_reinf_properties As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LAB_D23 As System.Windows.Forms.Label
    Friend WithEvents TXT_RV_sH As System.Windows.Forms.TextBox
    Friend WithEvents TXT_RV_sV As System.Windows.Forms.TextBox
    Friend WithEvents LAB_D22 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TXT_Theta As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_Theta As System.Windows.Forms.Label
    Friend WithEvents Lbl_Alpha As System.Windows.Forms.Label
    Friend WithEvents TXT_Alpha As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel_Rebars_Bot As System.Windows.Forms.Panel
    Friend WithEvents Panel_Long_Reinf_PropertiesBot As System.Windows.Forms.Panel
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents TXT_PRS_H As System.Windows.Forms.TextBox
    Friend WithEvents PAN_PRS_JACK_MAX As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents TXT_PRS_JACK_MAX_P As System.Windows.Forms.TextBox
    Friend WithEvents CHK_PRS_JackLimit As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_ImportDuctilePipe1 As Elegant.Ui.Button
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents CBX_CLEAR As System.Windows.Forms.ComboBox

#Region "COMMENTS"
    'Control panels/tabs are organized into two main areas
    '1 - The main Tab Control
    '2 - The Steps control
#End Region

#Region "Form Variables"

    ''' <summary>
    ''' Storage variable for concrete sections (type ConcreteSection)
    ''' </summary>
    Dim MyC1() As ConcreteSection

    ''' <summary>
    ''' Storage variable for detailed sections (type ConcreteDetailedSection)
    ''' </summary>
    Dim DetailSec() As ConcreteDetailedSection

    ''' <summary>
    ''' Indicates if form wishes to set or get values from outer form/thread
    ''' </summary>
    Public GetVals As Boolean

    ''' <summary>
    ''' Used to construct the concrete section object.
    ''' </summary>    
    ''' <remarks></remarks>
    Dim Wtemp As ConcreteSection

    ''' <summary>
    ''' Selection variable element (beziel/pile/shaft/deck etc etc
    ''' </summary>
    ''' <remarks></remarks>
    Dim El_Type As Integer

    ''' <summary>
    ''' Indicates that sections values were changed
    ''' </summary>
    ''' <remarks></remarks>
    Public ValuesChanged As Boolean

    ''' <summary>
    ''' Shows drawing of beam
    ''' </summary>
    ''' <remarks></remarks>
    Dim LocalInfo As ProjectInformation


    ''' <summary>
    ''' Local variable for drawing
    ''' </summary>
    ''' <remarks></remarks>
    Dim SCL As Double

    ''' <summary>
    ''' Current drawing command
    ''' </summary>
    Dim COMM_Current As Integer
    ''' <summary>
    ''' The drawing command codes are plain Integer fields rather than an enumeration, and none has
    ''' an initializer, so each is zero until assigned.
    ''' </summary>
    Dim COMM_Draw_RebarLine As Integer
    Dim COMM_Draw_RebarSingle As Integer
    Dim COMM_Draw_RebarCircle As Integer

    ''' <summary>
    ''' tempBars stays Nothing until it is dimensioned, so reading Length or indexing it before a
    ''' ReDim raises an exception.
    ''' </summary>
    Dim tempBars() As RebarPositioned
    Dim tempLR As ReinforcementLayer

#End Region

#Region "Drawing Commands"

    ''' <summary>
    ''' Spos1 and Spos2 are declared without New, so they are Nothing if sNodeCl is a class and hold
    ''' default field values if it is a structure.
    ''' </summary>
    Dim Spos1 As sNodeCl
    Dim Spos2 As sNodeCl
    ''' <summary>
    ''' ClickIs and CUR_SEC_VIEW are Integers that start at zero.
    ''' </summary>
    Dim ClickIs As Integer
    Dim CUR_SEC_VIEW As Integer

#End Region

    ''' <summary>
    ''' isBeam starts as False until it is assigned.
    ''' </summary>
    Dim isBeam As Boolean


    ''' <summary>
    ''' nWgeneral is an Integer that starts at zero until it is assigned.
    ''' </summary>
    Dim nWgeneral As Integer


End Class
