' Declares the designer-generated part of a Windows Forms dialog: the WithEvents controls that
' hold tieback inputs such as TXT_Name, TXT_Nstrands, CBX_Dstrand and the fixed and free text
' boxes, plus a few private state fields. Because the controls are declared WithEvents, a Handles
' clause anywhere in the partial class can attach to their events, and assigning a new control to
' a field moves those handlers to it.
Imports System.Windows.Forms
Imports DevExpress.XtraPrinting.Native
Imports HelixPile.MOD_Tiebacks
Imports HelixPile.MOD_TiebackSimple
Imports System.Runtime.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Tiebacks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dim at class level makes this Private, and it starts as False until code in the class sets
    ''' it.
    ''' </summary>
    Dim GetValues As Boolean
    ''' <summary>
    ''' As a class field it keeps its value between method calls instead of resetting, and it starts
    ''' at 0.0.
    ''' </summary>
    Dim TempVal As Double

    Friend WithEvents CHK_UseWire As CheckBox
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is assigned or sized with ReDim,
    ''' and indexing it before then throws NullReferenceException.
    ''' </summary>
    Dim MyTB1() As Tieback
    Friend WithEvents Label44 As Label
    Friend WithEvents CBX_RebarMat As ComboBox
    Friend WithEvents Label41 As Label
    Friend WithEvents CBX_ConcMat As ComboBox
    ''' <summary>
    ''' Private like the other Dim fields, and it starts at 0 until assigned.
    ''' </summary>
    Dim nSectionCur As Integer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents CBX_Dstrand As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_Pressure As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_FRdens As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_Cdens As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_Fc As System.Windows.Forms.TextBox
    Friend WithEvents BTN_FreeColor As System.Windows.Forms.Button
    Friend WithEvents BTN_FixColor As System.Windows.Forms.Button
    Friend WithEvents TXT_Afree As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Pressure As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Afix As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Nstrands As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TXT_Efree As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TXT_Efix As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_Dfix As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    ''' <summary>
    ''' ErrorProvider1 shows its icon beside a control only after SetError is called for that
    ''' control with a message.
    ''' </summary>
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider


    Friend WithEvents TXT_FallGeo As System.Windows.Forms.TextBox

    Friend WithEvents PAN_Adhesion2 As System.Windows.Forms.Panel
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label

    Friend WithEvents TXT_Clim1 As System.Windows.Forms.TextBox
    Friend WithEvents CHK_UseAdhesion As System.Windows.Forms.CheckBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents TXT_Cdens As System.Windows.Forms.TextBox
    Friend WithEvents TXT_DFR_dens As System.Windows.Forms.TextBox
    Friend WithEvents TXT_FmaxGeo As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Fmax As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Fall As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    ''' <summary>
    ''' Like the other WithEvents check boxes, its CheckedChanged event can be handled through a
    ''' Handles clause in this class.
    ''' </summary>
    Friend WithEvents CHK_UserGeoCap As System.Windows.Forms.CheckBox

End Class
