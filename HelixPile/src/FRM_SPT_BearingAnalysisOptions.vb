''' <summary>
''' A modal options dialog for the SPT bearing analysis settings. The constructor copies the shared
''' SPT_Analysis_Settings into the controls, shows the form modally and, only after OK, writes the
''' controls back and resets the design sections. Each soil type has an averaging factor, a Qmax cap
''' and a checkbox that enables the cap and shows its panel. Two preset buttons fill the caps, and
''' optionally the F factors, with fixed defaults converted to the current unit system.
''' </summary>
Public Class FRM_SPT_BearingAnalysisOptions
    Public GetValues As Boolean
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        UpdateFrm(SPT_Analysis_Settings)
        ' ShowDialog blocks the constructor until OK or Cancel hides the form, and only OK sets
        ' GetValues.
        Me.ShowDialog()
        If GetValues Then
            GetFrm(SPT_Analysis_Settings)
            ' Design sections are reset only when edited settings were accepted.
            ResetALLDesignSections(DesignSections)
        End If

    End Sub
    ''' <summary>
    ''' Array slots follow a fixed soil order: 0 sands, 1 clays, 2 silts, 3 gravel, 4 IGM, 5 rock.
    ''' GetFrm must use the same mapping, which is why the controls are not listed in index order.
    ''' </summary>
    Private Sub UpdateFrm(ByRef S As SPT_Bearing_Analysis)

        TXT_Fsands.Text = S.Lamda_Ave(0)
        TXT_FSILTS.Text = S.Lamda_Ave(2)
        TXT_FCLAYS.Text = S.Lamda_Ave(1)
        TXT_FIGM.Text = S.Lamda_Ave(4)
        TXT_FROCKS.Text = S.Lamda_Ave(5)
        TXT_FGRAVEL.Text = S.Lamda_Ave(3)
        TXT_Lamda.Text = S.Lamda
        LAB_L1.Text = GeneralInfo.UnitS
        TXT_Qmax_Sands.Text = S.Qmax(0)
        TXT_Qmax_Silts.Text = S.Qmax(2)
        TXT_Qmax_Clays.Text = S.Qmax(1)
        TXT_Qmax_IGM.Text = S.Qmax(4)
        TXT_Qmax_Rock.Text = S.Qmax(5)
        TXT_Qmax_Gravel.Text = S.Qmax(3)

        ' Each box's CheckedChanged handler shows or hides its matching panel whenever the value
        ' changes.
        CHK_Qmax_Sands.Checked = S.UseQmax(0)
        CHK_Qmax_Silts.Checked = S.UseQmax(2)
        CHK_Qmax_Clays.Checked = S.UseQmax(1)
        CHK_Qmax_IGM.Checked = S.UseQmax(4)
        CHK_Qmax_Rock.Checked = S.UseQmax(5)
        CHK_Qmax_Gravel.Checked = S.UseQmax(3)

        LAB_S1.Text = GeneralInfo.UnitS
        LAB_S2.Text = GeneralInfo.UnitS
        LAB_S3.Text = GeneralInfo.UnitS
        LAB_S4.Text = GeneralInfo.UnitS
        LAB_S5.Text = GeneralInfo.UnitS
        LAB_S6.Text = GeneralInfo.UnitS
    End Sub

    Private Sub GetFrm(ByRef S As SPT_Bearing_Analysis)
        ' With On Error Resume Next, a text that CDbl cannot parse skips only that assignment.
        ' That slot keeps its previous value and the remaining fields are still read.
        On Error Resume Next
        S.Lamda_Ave(0) = CDbl(TXT_Fsands.Text)
        S.Lamda_Ave(2) = CDbl(TXT_FSILTS.Text)
        S.Lamda_Ave(1) = CDbl(TXT_FCLAYS.Text)
        S.Lamda_Ave(4) = CDbl(TXT_FIGM.Text)
        S.Lamda_Ave(5) = CDbl(TXT_FROCKS.Text)
        S.Lamda_Ave(3) = CDbl(TXT_FGRAVEL.Text)
        S.Lamda = CDbl(TXT_Lamda.Text)
        S.Qmax(0) = CDbl(TXT_Qmax_Sands.Text)
        S.Qmax(2) = CDbl(TXT_Qmax_Silts.Text)
        S.Qmax(1) = CDbl(TXT_Qmax_Clays.Text)
        S.Qmax(4) = CDbl(TXT_Qmax_IGM.Text)
        S.Qmax(5) = CDbl(TXT_Qmax_Rock.Text)
        S.Qmax(3) = CDbl(TXT_Qmax_Gravel.Text)

        ' Checkbox states are copied even if some number texts failed to parse above.
        S.UseQmax(0) = CHK_Qmax_Sands.Checked
        S.UseQmax(2) = CHK_Qmax_Silts.Checked
        S.UseQmax(1) = CHK_Qmax_Clays.Checked
        S.UseQmax(4) = CHK_Qmax_IGM.Checked
        S.UseQmax(5) = CHK_Qmax_Rock.Checked
        S.UseQmax(3) = CHK_Qmax_Gravel.Checked

    End Sub


    ''' <summary>
    ''' Hiding rather than closing returns from ShowDialog while keeping the controls alive for
    ''' GetFrm.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetValues = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A hidden panel does not stop GetFrm from storing its Qmax text; only UseQmax records whether
    ''' the cap applies.
    ''' </summary>
    Private Sub CHK_Qmax_Sands_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_Sands.CheckedChanged
        PAN_SANDS.Visible = CHK_Qmax_Sands.Checked
    End Sub

    Private Sub CHK_Qmax_IGM_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_IGM.CheckedChanged
        PAN_IGM.Visible = CHK_Qmax_IGM.Checked
    End Sub

    Private Sub CHK_Qmax_Clays_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_Clays.CheckedChanged
        PAN_CLAYS.Visible = CHK_Qmax_Clays.Checked
    End Sub

    Private Sub CHK_Qmax_Silts_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_Silts.CheckedChanged
        PAN_SILTS.Visible = CHK_Qmax_Silts.Checked
    End Sub

    Private Sub CHK_Qmax_Gravel_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_Gravel.CheckedChanged
        PAN_GRAVEL.Visible = CHK_Qmax_Gravel.Checked
    End Sub

    Private Sub CHK_Qmax_Rock_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Qmax_Rock.CheckedChanged
        PAN_ROCK.Visible = CHK_Qmax_Rock.Checked
    End Sub

    Private Sub BTN_FHWA_GEC10_Click(sender As Object, e As EventArgs) Handles BTN_FHWA_GEC10.Click
        ' FHWA GEC 10
        Dim GEC10_Qmax As Double = 60
        Dim GEC10_Qmax_Rock As Double = 200

        ' Defaults are in the first unit system. For UnitSystem above 1 they are scaled by
        ' UnitConvert(0).S / UnitConvert(UnitSystem - 1).S (for example, UnitSystem 3 divides by
        ' UnitConvert(2).S) and then rounded to RoundF decimals. Values of 1 or less keep 60 and
        ' 200 unchanged.
        If GeneralInfo.UnitSystem > 1 Then
            GEC10_Qmax *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
            GEC10_Qmax_Rock *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
            GEC10_Qmax = Math.Round(GEC10_Qmax, Project3D.GeneralInfo.RoundF)
            GEC10_Qmax_Rock = Math.Round(GEC10_Qmax_Rock, Project3D.GeneralInfo.RoundF)
        End If

        ' Every soil type gets a cap: rock takes the rock value and the other five take the
        ' general value.
        CHK_Qmax_Sands.Checked = True
        CHK_Qmax_Silts.Checked = True
        CHK_Qmax_Clays.Checked = True
        CHK_Qmax_IGM.Checked = True
        CHK_Qmax_Rock.Checked = True
        CHK_Qmax_Gravel.Checked = True

        TXT_Qmax_Sands.Text = GEC10_Qmax
        TXT_Qmax_Silts.Text = GEC10_Qmax
        TXT_Qmax_Clays.Text = GEC10_Qmax
        TXT_Qmax_IGM.Text = GEC10_Qmax
        TXT_Qmax_Rock.Text = GEC10_Qmax_Rock
        TXT_Qmax_Gravel.Text = GEC10_Qmax
    End Sub

    Private Sub BTN_ApplyFHWA_GEC8_Click(sender As Object, e As EventArgs) Handles BTN_ApplyFHWA_GEC8.Click
        ' FHWA GEC 8
        Dim GEC08_Qmax As Double = 90
        Dim GEC08_Qmax_Rock As Double = 200

        If GeneralInfo.UnitSystem > 1 Then
            GEC08_Qmax *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
            GEC08_Qmax_Rock *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
            GEC08_Qmax = Math.Round(GEC08_Qmax, Project3D.GeneralInfo.RoundF)
            GEC08_Qmax_Rock = Math.Round(GEC08_Qmax_Rock, Project3D.GeneralInfo.RoundF)
        End If


        ' Clays are unchecked and their Qmax text is left as is. An earlier clay cap therefore
        ' stays in the hidden box and is stored with UseQmax off.
        CHK_Qmax_Sands.Checked = True
        CHK_Qmax_Silts.Checked = True
        CHK_Qmax_Clays.Checked = False
        CHK_Qmax_IGM.Checked = True
        CHK_Qmax_Rock.Checked = True
        CHK_Qmax_Gravel.Checked = True

        TXT_Qmax_Sands.Text = GEC08_Qmax
        TXT_Qmax_Silts.Text = GEC08_Qmax
        TXT_Qmax_IGM.Text = GEC08_Qmax
        TXT_Qmax_Rock.Text = GEC08_Qmax_Rock
        TXT_Qmax_Gravel.Text = GEC08_Qmax

        ' Yes sets F for sands, silts and gravel to 9.23. The clays, IGM and rock factors and
        ' Lamda are left unchanged, and No leaves every factor as entered.
        If MsgBox("The FHWA 1999 method (used in GEC8) is more conservative vs. later research by about 30%.Later research suggests factors F= 12 for sand whereas FHWA 1999 assumes F=9.23." & vbCrLf & "Would you like to adjust the F factors for individual soils to FHWA 1999?", MsgBoxStyle.YesNo, "Options for adjusting SPT calculations") = vbYes Then
            Dim FHWA99Sands As Double
            Dim FHWA99Silts As Double
            Dim FHWA99Gravel As Double

            FHWA99Sands = 9.23
            FHWA99Gravel = FHWA99Sands
            FHWA99Silts = FHWA99Sands

            TXT_Fsands.Text = FHWA99Sands
            TXT_FSILTS.Text = FHWA99Silts
            TXT_FGRAVEL.Text = FHWA99Gravel
        End If

    End Sub

    ''' <summary>
    ''' Cancel hides without setting GetValues, so the constructor skips GetFrm and the reset.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
End Class
