' Declares part of a Windows Forms wizard form. It holds control fields for labels, panels, text
' boxes, check boxes, buttons, a combo box and a group box, mixing Elegant.Ui and standard
' controls. It also holds form-level state such as flags, a boring index, pile, project, bitmap
' and steel-beam values.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Reflection.Emit
Imports ClipperLib
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring these WithEvents lets handlers in this class attach through Handles clauses, and
    ''' Friend lets other code in the same assembly reach the controls.
    ''' </summary>
    Friend WithEvents Label75 As Elegant.Ui.Label
    Friend WithEvents Panel18 As Elegant.Ui.Panel
    Friend WithEvents PAN_GEO_FS As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents CBX_RiskBased As System.Windows.Forms.ComboBox
    Friend WithEvents Panel_LimQtensSVE As System.Windows.Forms.Panel
    Friend WithEvents Label62T As System.Windows.Forms.Label
    Friend WithEvents TXT_MaxPercentQultT As System.Windows.Forms.TextBox
    Friend WithEvents CHK_LimitTensionSVE As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_TXcone As System.Windows.Forms.Panel
    Friend WithEvents Label77 As System.Windows.Forms.Label
    Friend WithEvents BTN_Ideal As Elegant.Ui.Button
    Friend WithEvents LAB_DIP_PILE As System.Windows.Forms.Label
    Friend WithEvents BTN_ImportDuctilePipe1 As Elegant.Ui.Button
    Friend WithEvents BTN_EDIT_DCP As Elegant.Ui.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents CHK_FILL_PIPE As System.Windows.Forms.CheckBox
    Friend WithEvents GRB_PileAI As System.Windows.Forms.GroupBox
    Friend WithEvents Label80 As System.Windows.Forms.Label
    Friend WithEvents BTN_MAP As Elegant.Ui.Button
    Friend WithEvents TXT_City As Elegant.Ui.TextBox
    Friend WithEvents Label2CT As Elegant.Ui.Label
    Friend WithEvents TXT_State As Elegant.Ui.TextBox
    Friend WithEvents Label2ss As Elegant.Ui.Label
    Friend WithEvents TXT_Address As Elegant.Ui.TextBox
    Friend WithEvents Label81 As Elegant.Ui.Label
    Friend WithEvents TXT_Country As Elegant.Ui.TextBox
    Friend WithEvents Label1C As Elegant.Ui.Label

    ''' <summary>
    ''' These public fields start as False or 0, so any code that reads them before assigning them
    ''' sees those defaults.
    ''' </summary>
    Public GetVals As Boolean
    Public iBoringIndex As Integer
    Public PerformCalcs As Boolean
    ''' <summary>
    ''' The array is declared without bounds, so it stays Nothing until it is assigned or ReDim'd,
    ''' and indexing it before then throws.
    ''' </summary>
    Dim Htemp() As MOD_Helical.Helical_Anchor
    Dim PileSectionEdited As Boolean
    Dim MyPile1 As MOD_PileClass.Pile
    Dim MyInfo As MODprojectInfo.ProjectInformation
    Dim MyBMP As Bitmap
    ''' <summary>
    ''' Class-level Dim makes this field private to the form, and the list stays Nothing until a New
    ''' list is assigned.
    ''' </summary>
    Dim TempNonHelicalSections As List(Of Object)
    Dim BM As MOD_SteelBeams.SteelBeam


    ''' <summary>
    ''' This field is public so code outside the form can set it, and it starts False.
    ''' </summary>
    Public LatLongValuesPassed As Boolean

End Class
