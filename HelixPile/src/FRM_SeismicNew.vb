' Declares per-instance state for a designer-generated Windows Forms partial class and imports
' Elegant.Ui.
Imports Elegant.Ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' Public, so code outside the form can read or set it; starts False.
    ''' </summary>
    Public GetValues As Boolean
    ''' <summary>
    ''' Dim makes these fields private; Booleans start False and Integers start 0.
    ''' </summary>
    Dim Nst As Integer
    Dim EditRight1 As Boolean
    Dim EditBoth1 As Boolean
    Dim OptionSelect1 As Integer
    Dim PARATIE_OKB As Boolean
    Dim IsUpdatingB As Boolean
    Dim MyDSnumber As Integer
    Dim MyWindex As Integer

End Class
