' Declares part of a designer-generated Windows form class with three label controls and private
' state fields; the module imports let its code use those modules' members without qualifying
' them.
Imports HelixPile.modLatFEM3rdOrder
Imports HelixPile.Modsim
Imports HelixPile.RapidSlabs
Imports HelixPile.SamReport

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers for these labels attach through Handles clauses.
    ''' </summary>
    Friend WithEvents LAB_Rface0 As System.Windows.Forms.Label
    Friend WithEvents Label58FCS As System.Windows.Forms.Label
    Friend WithEvents LAB_F50 As System.Windows.Forms.Label

    ''' <summary>
    ''' Public, so code outside the form can read or set this flag.
    ''' </summary>
    Public GetValues As Boolean
    Private MySP As MOD_Supports.Support
    Private MyP1 As Point
    Private MySPIndex As Integer     'Έναρξη διαχείρισης Αποστάσεων
    Private MyXmin As Double   'για
    Private MyXmax As Double   'καθ-
    Private MyZmin As Double   'μό
    Private MyZmax As Double   'των

    Private tempMatType As Integer
    Private tempMatIndex As Integer

    Private nSectionCur As Integer
    Private MyStage1 As Integer


    Private MySPindexNew As Integer

    Private IsSupportElement As Boolean


End Class
