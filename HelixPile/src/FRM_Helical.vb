' Declares a designer-generated Windows Forms window that holds its controls and its state fields.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind event handlers, and assigning a new control moves them
    ''' to it.
    ''' </summary>
    Friend WithEvents TXT_FIN_START_ROT As TextBox
    Friend WithEvents Label53 As Label
    Friend WithEvents Label54 As Label
    Friend WithEvents Panel7 As Panel
    Friend WithEvents BTN_McLean As Elegant.Ui.Button

    Private DGV_PlatesIsUpdating As Boolean
    Public GetValues As Boolean
    Dim nLST As Integer
    ''' <summary>
    ''' Declared without a size, so it is Nothing until ReDim or assignment gives it elements.
    ''' </summary>
    Dim Htemp() As MOD_Helical.Helical_Anchor
    Dim nSectionCur As Integer
    Dim nPlate As Integer
    Dim IsInSingleHelixMode As Boolean

End Class
