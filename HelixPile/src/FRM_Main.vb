' Declares part of the main Windows Forms window: three public dictionaries, each pairing a tab
' page with one form type, plus a public Boolean flag.
Imports System.Threading
Imports HelixPile.PileModifier
Imports DeepEx2.StructuresLib
Imports DeepExLink.ApplicationCodename
Imports HelixPile.CalibrationClass

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dictionary keys are unique, so each TabPage maps to at most one FormMainNew.
    ''' </summary>
    Public tabFormHash As Dictionary(Of System.Windows.Forms.TabPage, FormMainNew)

    Public tabFormHashPlan As Dictionary(Of System.Windows.Forms.TabPage, FRM_DrawPlanNew)

    Public tabFormHash3D As Dictionary(Of System.Windows.Forms.TabPage, FRM_3DVIEW)

    Public MyTabsAreUpdatingNow As Boolean

    ''' <summary>
    ''' This is the standard designer container field.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
