''' <summary>
''' Dialog for a cut section line that labels its six length inputs with the project's length unit;
''' OK and Cancel both just close it.
''' </summary>
Public Class FRM_cutSectionLine
    Dim projectref As Project3D_Deep
    Friend Sub New(ByRef project3d As Project3D_Deep)
        InitializeComponent()
        Me.projectref = project3d
        ' These labels exist only after InitializeComponent has run, so this must follow it.
        LBL_l1.Text = project3d.GeneralInfo.UnitL
        LBL_l2.Text = project3d.GeneralInfo.UnitL
        LBL_l3.Text = project3d.GeneralInfo.UnitL
        LBL_l4.Text = project3d.GeneralInfo.UnitL
        LBL_l5.Text = project3d.GeneralInfo.UnitL
        LBL_l6.Text = project3d.GeneralInfo.UnitL
    End Sub
    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        Me.Close()
    End Sub


    Private Sub BTN_cancel_Click(sender As Object, e As EventArgs) Handles BTN_cancel.Click
        Me.Close()
    End Sub


End Class
