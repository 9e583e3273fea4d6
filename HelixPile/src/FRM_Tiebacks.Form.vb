' Fills the tieback editor's controls from one working copy, and is called when the list selection
' changes and when a type button is clicked.
Partial Public Class FRM_Tiebacks
    ''' <summary>Shows MyT in the form: the reverse of GetTBform, with the geotechnical boxes enabled only
    ''' for a user capacity and the type button checked.</summary>
    Private Sub UpdateTBform(ByVal MyT As Tieback)
        TXT_Name.Text = MyT.Name
        ' GetTBform stores an empty bar name as a single space, and Trim turns that back into
        ' "None" here.
        CBX_Rtop.Text = If(MyT.BarName Is Nothing OrElse MyT.BarName.Trim = "", "None", MyT.BarName)
        TXT_Afix.Text = MyT.Afix : TXT_Efix.Text = MyT.Efix : TXT_Dfix.Text = MyT.Dfix : TXT_Fc.Text = MyT.Fc
        CHK_Pressure.Checked = MyT.IsPressured : TXT_Pressure.Text = MyT.Pressure
        ' The strand count is shown in two boxes.
        TXT_Afree.Text = MyT.Afree : TXT_Nstrands.Text = MyT.Nstrands : TXT_Nstrands2.Text = MyT.Nstrands
        CBX_Dstrand.Text = MyT.Dstrand : TXT_Dinternal.Text = MyT.Dinternal
        TXT_Efree.Text = MyT.Efree : TXT_fy.Text = MyT.Fy
        TXT_Fmax.Text = MyT.Fmax : TXT_Fall.Text = MyT.Fall
        BTN_FixColor.BackColor = MyT.FixColor : BTN_FreeColor.BackColor = MyT.StrandColor
        TXT_Allfactor.Text = MyT.AllSTR : TXT_FSgeotech.Text = MyT.FSgeo
        TXT_FallGeo.Text = MyT.FallGEO : TXT_FmaxGeo.Text = MyT.FmaxGEO
        CHK_UserGeoCap.Checked = MyT.UserGeoCap
        TXT_FallGeo.Enabled = MyT.UserGeoCap : TXT_FmaxGeo.Enabled = MyT.UserGeoCap
        TXT_Cdens.Text = MyT.Cmult
        TXT_Ca1.Text = MyT.aC1 : TXT_Ca2.Text = MyT.aC2 : TXT_Clim1.Text = MyT.Clim1 : TXT_Clim2.Text = MyT.Clim2
        CHK_FRdens.Checked = MyT.UseDFR_mult : TXT_DFR_dens.Text = MyT.DFRmult : TXT_DFR_dens.Visible = MyT.UseDFR_mult
        CHK_UseWire.Checked = MyT.UseWire
        ' An index at or beyond the list count leaves the previous selection. A changed index
        ' raises CBX_ConcMat_SelectedIndexChanged_1, which overwrites the Fc and Efix boxes filled
        ' above with the material's values.
        If MyT.ConcMatIndex < CBX_ConcMat.Items.Count Then CBX_ConcMat.SelectedIndex = MyT.ConcMatIndex
        ' In the same way, a changed index overwrites the fy box with the steel's first Ft entry.
        If MyT.RebarMatIndex < CBX_RebarMat.Items.Count Then CBX_RebarMat.SelectedIndex = MyT.RebarMatIndex
        TXT_Ixx.Text = MyT.Ixx : TXT_Sxx.Text = MyT.Sxx : TXT_Zxx.Text = MyT.Zxx
        ' Checking a button raises RB_Type_0_CheckedChanged, which shows and enables the panels
        ' for that type.
        RB_Type_0.Checked = (MyT.Type = 0) : RB_Type_1.Checked = (MyT.Type = 1) : RB_Type_2.Checked = (MyT.Type = 2)
    End Sub
End Class
