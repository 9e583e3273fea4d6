' Edits a set of minimum and maximum load values for the first case of a soil code combination.
' The constructor fills the form from SC.S(0), then blocks in ShowDialog until either button hides
' the form. Only the OK button sets GetVals, so the edited values are written back into SC.S(0)
' only when the user confirms, before New returns.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_UserLoadComb
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TXT_LL_FCD_Max As TextBox
    Friend WithEvents TXT_LL_RCB_Min As TextBox
    Friend WithEvents Label87 As Label
    Friend WithEvents TXT_LL_RCB_Max As TextBox
    Friend WithEvents TXT_LL_RCO_Min As TextBox
    Friend WithEvents Label85 As Label
    Friend WithEvents TXT_LL_RCO_Max As TextBox
    Friend WithEvents TXT_LL_RCFL_Min As TextBox
    Friend WithEvents Label86 As Label
    Friend WithEvents TXT_LL_RCFL_Max As TextBox
    Friend WithEvents TXT_LL_MTW_Min As TextBox
    Friend WithEvents Label88 As Label
    Friend WithEvents TXT_LL_MTW_Max As TextBox
    Friend WithEvents TXT_FLPn_Min As TextBox
    Friend WithEvents Label90 As Label
    Friend WithEvents TXT_FLPn_MAX As TextBox
    Friend WithEvents TXT_FLPW_Min As TextBox
    Friend WithEvents Label89 As Label
    Friend WithEvents TXT_FLPW_Max As TextBox
    Friend WithEvents TXT_FPND_Min As TextBox
    Friend WithEvents Label91 As Label
    Friend WithEvents TXT_FPND_Max As TextBox
    Friend WithEvents TXT_Feu_Min As TextBox
    Friend WithEvents Label92 As Label
    Friend WithEvents TXT_Feu_Max As TextBox
    Friend WithEvents TXt_FE_Min As TextBox
    Friend WithEvents Label93 As Label
    Friend WithEvents TXT_FE_max As TextBox

    'GET VALS TO REDUCE CODE
    Public GetVals As Boolean

    ''' <summary>
    ''' Shows case 0 of combination SC modally from the constructor; OK (GetVals) writes the edited
    ''' values back into it before New returns.
    ''' </summary>
    Friend Sub New(ByRef SC As MOD_SoilCodes.General_SoilCode)
        InitializeComponent()
        ' Fills the form before it is shown, so the user starts from the current values of case 0.
        UpdateFRM(SC.S(0))
        ' Blocks until the form is hidden; both buttons hide it, which ends the modal loop.
        Me.ShowDialog()
        ' Cancel leaves GetVals at its default False, so SC.S(0) is then left unchanged.
        If GetVals Then GetFRM(SC.S(0))
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Set before Hide so the flag is already True when ShowDialog returns inside New.
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        ' Hides without setting GetVals, so New skips the write-back.
        Me.Hide()
    End Sub
    Public AASHTOlist As List(Of Integer)
    Public BS6349 As List(Of Integer)
    Public OtherLoads1 As List(Of Integer)

    Private PileR As List(Of MOD_SoilCodes.PileResistanceFactors)
    Private PileRAASHTO As List(Of MOD_SoilCodes.Pile_ResistaceFactorsAASHTO)

End Class
