' Holds the designer-generated form's working state: two Helical_Pile values, a starting point, X
' and Z bounds, material, section, stage and index counters, a results reference, and fixed
' pile-type codes.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_HelicalPileSupport
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label51 As System.Windows.Forms.Label

    Dim MySP As MOD_Helical.Helical_Pile
    Dim MySPTemp As MOD_Helical.Helical_Pile
    Dim MyP1 As System.Drawing.Point 'AS THE STARTING LOCATION
    Dim MyInitPileType As Integer
    ''' <summary>
    ''' Bounds are kept in X and Z pairs, each pair as a minimum and a maximum Double.
    ''' </summary>
    Dim MyXmin As Double
    Dim MyXmax As Double
    Dim MyZmin As Double
    Dim MyZmax As Double

    Dim tempMatType As Integer
    Dim tempMatIndex As Integer
    Dim nSectionCur As Integer
    Dim MyStage1 As Integer
    Dim MySPindexNew As Integer

    ''' <summary>
    ''' The three pile-type codes are distinct, running from 0 to 2.
    ''' </summary>
    Const Const_Ishelical As Integer = 0
    Const Const_IsNotHelical As Integer = 1
    Const Const_StoneColumn As Integer = 2
    Dim MyresRef As MOD_HelicalPileResults.HelicalPileResults

End Class
