Imports System.ComponentModel


Partial Public Class SoilData
    Inherits System.Windows.Forms.Form

    Private Sub TXT_Cr_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Cr.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            ' Cancelling keeps focus in the box until it holds a positive number. The message from
            ' the thrown exception is what the user sees beside the field.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after TXT_Cv_Validating has passed, because a cancelled Validating stops Validated
    ''' from firing. Only positive numbers reach the layer. Clearing the error first removes the
    ''' icon left by an earlier rejected entry.
    ''' </summary>
    Private Sub TXT_Cv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Cv.Validated
        ErrorProvider1.SetError(sender, "")

        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        ' SoilsList row n maps to MySoils(n + 1), so with no row selected SelectedIndex is -1 and
        ' this writes to MySoils(0). Every handler in this form uses the same offset, so changing
        ' it in one place desynchronises the list from the stored layers.
        Dim i As Integer = SoilsList.SelectedIndex + 1

        ' The text is converted on assignment through late binding, since sender is typed Object.
        MySoils(i).Cv = sender.Text
    End Sub

    Private Sub TXT_Cv_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Cv.Validating
        Try
            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Ch_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Ch.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).Ch = sender.Text

    End Sub

    Private Sub TXT_Ch_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Ch.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pref_Validated(sender As Object, e As EventArgs) Handles TXT_Pref.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).Pref = sender.Text
    End Sub

    Private Sub TXT_Pref_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Pref.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_kReese_Validated(sender As Object, e As EventArgs) Handles TXT_Kreese.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).kReese = sender.Text


    End Sub
    Private Sub TXT_Kreese_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Kreese.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_e50_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_e50.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).e50 = sender.Text
    End Sub
    ''' <summary>
    ''' Shared by TXT_e50 and TXT_RockQu, so a change here alters the check for both boxes.
    ''' </summary>
    Private Sub TXT_e50_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_e50.Validating, TXT_RockQu.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_RockQu_Validated(sender As Object, e As EventArgs) Handles TXT_RockQu.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).RockQu = sender.Text

    End Sub

    Private Sub TXT_RQD_Validated(sender As Object, e As EventArgs) Handles TXT_RQD.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).RQD = sender.Text

    End Sub
    Private Sub TXT_Krm_Validated(sender As Object, e As EventArgs) Handles TXT_Krm.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).Krm = sender.Text

    End Sub

    Private Sub TXT_qBearingULT_Validated(sender As Object, e As EventArgs) Handles TXT_qBearingULT.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).qBearingULT = sender.Text

    End Sub
    Private Sub TXT_f_Validated(sender As Object, e As EventArgs) Handles TXT_f.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).f = sender.Text

    End Sub
    Private Sub TXT_Kur_Validated(sender As Object, e As EventArgs) Handles TXT_Kur.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        MySoils(i).rkur = sender.Text
    End Sub
    Private Sub TXT_Ksnails_Validated(sender As Object, e As EventArgs) Handles TXT_KsNails.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA


        MySoils(i).Ks_Nails = sender.Text

    End Sub
    ''' <summary>
    ''' Shared by TXT_f, TXT_KsNails and TXT_Kur.
    ''' </summary>
    Private Sub TXT_f_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_f.Validating, TXT_KsNails.Validating, TXT_Kur.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Keeps IsDrained and IsUndrained opposite, so exactly one is true after the undrained button
    ''' loses focus.
    ''' </summary>
    Private Sub CHK_U_Validated(sender As Object, e As EventArgs) Handles CHK_Undrained.Validated
        Dim i As Integer = SoilsList.SelectedIndex + 1

        If CHK_Undrained.Checked Then
            MySoils(i).IsDrained = False
            MySoils(i).IsUndrained = True
        Else
            MySoils(i).IsUndrained = False
            MySoils(i).IsDrained = True
        End If

    End Sub



    ''' <summary>
    ''' Acts only when sand becomes checked. When it is unchecked, the newly checked type's handler
    ''' sets the layout instead. Spring fields are enabled only when EnableSoilSpringParameters is
    ''' on.
    ''' </summary>
    Private Sub RB_Sand_CheckedChanged(ByVal IsChecked As Boolean)

        'Called when the  is toggled on/off or when

        Dim s As String

        s = ""
        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        ' Any exception inside this block is swallowed, so the remaining layout steps are skipped
        ' without notice.
        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then

                TXT_Su.Enabled = False
                TXT_MinSh.Enabled = False
                TXT_minKa.Enabled = False

                GroupBox6.Visible = False
                TXT_KpCV.Enabled = False
                TXT_KaCV.Enabled = False
                BTN_KaCV_Est.Enabled = False
                BTTN_Est_KpCV.Enabled = False

                LAB_KaCV.Visible = False
                LAB_KpCV.Visible = False
                TXT_KaP.Enabled = EnableSoilSpringParameters
                TXT_KpP.Enabled = EnableSoilSpringParameters
                BTN_Est_KpP.Enabled = EnableSoilSpringParameters

                TXT_KaCV.Visible = False
                TXT_KpCV.Visible = False
                BTN_KaCV_Est.Visible = False
                BTTN_Est_KpCV.Visible = False

                TXT_FRcv.BackColor = Color.White
                TXT_FRpeak.BackColor = Color.White

                PAN_ROCK2.Visible = False

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub RB_IGM_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        'Called when the  is toggled on/off or when

        Dim s As String

        ' sender must expose Text, or this late-bound read throws before the Try is reached.
        s = sender.text ' THIS SHOULD AVOID THE NON NULL ENTRY

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        Try 'In case of items in another radiobutton group which is updating

            ' Index 4 of CBX_SoilType matches SoilType 4, the code RB_IGM_Clicked stores.
            If CBX_SoilType.SelectedIndex = 4 Then

                TXT_Su.Enabled = False
                TXT_MinSh.Enabled = False
                TXT_minKa.Enabled = False

                GroupBox6.Visible = False
                TXT_KpCV.Enabled = False
                TXT_KaCV.Enabled = False
                BTN_KaCV_Est.Enabled = False
                BTTN_Est_KpCV.Enabled = False

                LAB_KaCV.Visible = False
                LAB_KpCV.Visible = False
                TXT_KaP.Enabled = EnableSoilSpringParameters
                TXT_KpP.Enabled = EnableSoilSpringParameters
                BTN_Est_KpP.Enabled = EnableSoilSpringParameters

                TXT_KaCV.Visible = False
                TXT_KpCV.Visible = False
                BTN_KaCV_Est.Visible = False
                BTTN_Est_KpCV.Visible = False


                TXT_FRcv.BackColor = Color.White
                TXT_FRpeak.BackColor = Color.White

                ' Same layout as sand, except that PAN_ROCK2 is shown for intermediate material.
                PAN_ROCK2.Visible = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Soil type codes written by the Clicked handlers are 0 sand, 1 clay, 2 silt, 3 gravel, 4
    ''' intermediate material, 5 rock.
    ''' </summary>
    Private Sub RB_Sand_Clicked(ByVal IsChecked As Boolean)

        Dim myindex As Integer = SoilsList.SelectedIndex + 1

        Try 'In case of items in another radiobutton group which is updating

            If IsChecked = True Then
                MySoils(myindex).SoilType = 0
            End If

        Catch ex As Exception

        End Try

        ' Called outside the Try on both check and uncheck, so an exception here reaches the
        ' caller. It also runs for a layer whose SoilType did not change.
        UpdateLateralPYpileModelData(MySoils(myindex))

    End Sub


    Private Sub RB_Silt_CheckedChanged(ByVal IsChecked As Boolean)

        'Called when the  is toggled on/off or when

        Dim myindex As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        ' Set before the Try, so the springs group follows EnableSoilSpringParameters even if a
        ' later step fails.
        GRB_Springs.Enabled = EnableSoilSpringParameters

        Try 'In case of items in another radiobutton group which is updating

            If IsChecked = True Then
                GroupBox6.Visible = False
                TXT_Su.Enabled = False
                TXT_MinSh.Enabled = False
                TXT_minKa.Enabled = False
                TXT_KpCV.Enabled = False
                TXT_KaCV.Enabled = False
                TXT_KaP.Enabled = EnableSoilSpringParameters
                TXT_KpP.Enabled = EnableSoilSpringParameters
                BTN_Est_KpP.Enabled = EnableSoilSpringParameters


                TXT_KaCV.Visible = False
                TXT_KpCV.Visible = False
                BTN_KaCV_Est.Visible = False
                BTTN_Est_KpCV.Visible = False
                PAN_ROCK2.Visible = False

                ' Silt uses the plain Ka and Kp captions. Clay renames them KaP and KpP.
                LAB_KaP.Text = "Ka"
                LAB_KpP.Text = "Kp"

            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub RB_Silt_Clicked(ByVal IsChecked As Boolean)

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        GRB_Springs.Enabled = EnableSoilSpringParameters
        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then
                MySoils(i).SoilType = 2
            End If

        Catch ex As Exception

        End Try

        UpdateLateralPYpileModelData(MySoils(i))

    End Sub

    ''' <summary>
    ''' IsChecked is passed ByRef, so the caller's variable is exposed to any assignment made here.
    ''' </summary>
    Private Sub RB_Gravel_Clicked(ByRef IsChecked As Boolean)
        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA
        Try 'In case of items in another radiobutton group which is updating

            If IsChecked = True Then

                MySoils(i).SoilType = 3

            End If

        Catch ex As Exception

        End Try

        UpdateLateralPYpileModelData(MySoils(i))

    End Sub


    Private Sub RB_Clay_CheckedChanged(ByVal IsChecked As Boolean)

        'Called when the  is toggled on/off or when

        Dim s As String

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        ' Tracks IsChecked directly, so the clay panel hides as soon as clay is unchecked.
        PAN_CLAY.Visible = IsChecked
        Try 'In case of items in another radiobutton group which is updating

            If IsChecked = True Then
                LAB_KaP.Text = "KaP"
                LAB_KpP.Text = "KpP"
                GroupBox6.Visible = True
                CHK_Undrained.Enabled = True
                CHK_IsDrained.Enabled = True
                TXT_Su.Enabled = True
                GRB_Springs.Enabled = EnableSoilSpringParameters
                ' The English title is set only when LangNumber is not 1. The Else branch sets its
                ' title unconditionally.
                If LangNumber <> 1 Then GRB_Springs.Text = "Clay-model Spring Parameters"

                TXT_KpCV.Enabled = True
                TXT_KaCV.Enabled = True
                TXT_KaP.Enabled = EnableSoilSpringParameters
                TXT_KpP.Enabled = EnableSoilSpringParameters
                BTN_Est_KpP.Enabled = EnableSoilSpringParameters
                BTN_KaCV_Est.Enabled = True
                BTTN_Est_KpCV.Enabled = EnableSoilSpringParameters
                TXT_MinSh.Enabled = True
                TXT_minKa.Enabled = True
                LAB_KaCV.Visible = True
                LAB_KpCV.Visible = True
                BTTN_Est_KpCV.Visible = True
                TXT_KpCV.Visible = True
                TXT_KaCV.Visible = True
                BTTN_Est_KpCV.Enabled = EnableSoilSpringParameters
                BTN_KaCV_Est.Enabled = EnableSoilSpringParameters
                BTN_KaCV_Est.Visible = True
                GRB_SimpleClay.Visible = True
                GRB_SimpleClay.Enabled = True

                ' Pale yellow (R255 G255 B192) marks the two friction fields while clay is
                ' selected. Every other soil type resets them to white.
                TXT_FRcv.BackColor = Color.FromArgb(255, 255, 255, 192)
                TXT_FRpeak.BackColor = Color.FromArgb(255, 255, 255, 192)

                PAN_ROCK2.Visible = False

            Else

                ' A fourth model entry is offered only while clay is checked. Leaving clay drops
                ' it, so index 3 is never selectable for other soil types.
                If LST_Model.Items.Count = 4 Then LST_Model.Items.RemoveAt(3)

                GRB_Springs.Enabled = True
                GRB_Springs.Text = "Soil Model Spring Parameters"
                CHK_Undrained.Enabled = False
                CHK_IsDrained.Enabled = False

                TXT_KpCV.Enabled = False
                TXT_KaCV.Enabled = False

                ' This moves only the list selection. The stored Model changes when LST_Model next
                ' validates.
                If MySoils(i).Model >= 3 Then LST_Model.SelectedIndex = 0

                ' With nothing selected, this restores the stored model. If Model is beyond the
                ' remaining items, the assignment throws and the empty Catch ends the rest of this
                ' branch.
                If LST_Model.SelectedIndex < 0 Then
                    LST_Model.SelectedIndex = MySoils(i).Model

                End If

                TXT_Su.Enabled = False
                TXT_MinSh.Enabled = False
                TXT_minKa.Enabled = False

                BTN_KaCV_Est.Enabled = False
                BTTN_Est_KpCV.Enabled = False
                TXT_KpCV.Visible = False
                TXT_KaCV.Visible = False

                BTN_KaCV_Est.Visible = False
                BTTN_Est_KpCV.Visible = False
                LAB_KaP.Text = "Ka"
                LAB_KpP.Text = "Kp"
                LAB_KaCV.Visible = False
                LAB_KpCV.Visible = False
                BTTN_Est_KpCV.Visible = False
                BTTN_Est_KpCV.Enabled = False
                BTN_KaCV_Est.Enabled = False
                BTN_KaCV_Est.Visible = False

                GRB_SimpleClay.Visible = False


                TXT_FRcv.BackColor = Color.White
                TXT_FRpeak.BackColor = Color.White

            End If
        Catch ex As Exception

        End Try
        ' These lines run after both branches, so they override any value set above. Spring
        ' parameters always follow EnableSoilSpringParameters, and GRB_SimpleClay always ends
        ' hidden.
        GRB_Springs.Enabled = EnableSoilSpringParameters
        GRB_Ereload.Visible = False
        GRB_SimpleClay.Visible = False
    End Sub
    Private Sub RB_Clay_Clicked(ByVal IsChecked As Boolean)

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then
                MySoils(i).SoilType = 1
            Else
                If LST_Model.Items.Count = 4 Then LST_Model.Items.RemoveAt(3)
                ' The fourth model (index 3) belongs only to clay, so leaving clay resets both the
                ' stored model and the list to the first entry.
                If (MySoils(i).Model >= 3) Then
                    MySoils(i).Model = 0
                    LST_Model.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception

        End Try

        GRB_Springs.Enabled = EnableSoilSpringParameters
        UpdateLateralPYpileModelData(MySoils(i))

    End Sub
    ''' <summary>
    ''' Rock and the other types swap two panels. Rock shows the side ratio panel and hides Pref,
    ''' and unchecking rock reverses both.
    ''' </summary>
    Private Sub RB_Rock_CheckedChanged(ByVal IsChecked As Boolean)

        Dim s As String

        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then

                GroupBox6.Visible = False
                TXT_Su.Enabled = False
                TXT_MinSh.Enabled = False
                TXT_minKa.Enabled = False
                TXT_KaP.Enabled = EnableSoilSpringParameters
                TXT_KpCV.Enabled = EnableSoilSpringParameters
                BTN_Est_KpP.Enabled = True
                PAN_ROCK2.Visible = True
                PAN_RatioErock_Side.Visible = True
                PAN_Pref.Visible = False

            Else

                PAN_RatioErock_Side.Visible = False
                PAN_Pref.Visible = True


            End If

        Catch ex As Exception

        End Try
        GRB_Springs.Enabled = EnableSoilSpringParameters
    End Sub

    Private Sub RB_Rock_Clicked(ByVal IsChecked As Boolean)

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then
                MySoils(i).SoilType = 5
            Else
                PAN_RatioErock_Side.Visible = False
            End If

        Catch ex As Exception

        End Try

        GRB_Springs.Enabled = EnableSoilSpringParameters
        UpdateLateralPYpileModelData(MySoils(i))
    End Sub
    Private Sub RB_IGM_Clicked(ByVal IsChecked As Boolean)

        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        Try 'In case of items in another radiobutton group which is updating


            If IsChecked = True Then
                MySoils(i).SoilType = 4
            End If
        Catch ex As Exception

        End Try

        GRB_Springs.Enabled = EnableSoilSpringParameters
        UpdateLateralPYpileModelData(MySoils(i))
    End Sub

    ''' <summary>
    ''' Model is stored as the list position. With no selection SelectedIndex is -1, which is
    ''' clamped to 0, so the first model becomes the default.
    ''' </summary>
    Private Sub LST_Model_UserChangedValue(sender As Object, e As EventArgs) Handles LST_Model.Validated

        'ANNOTATION: THIS IS THE ONLY ONE NOT PASSING BY THE DATAGRID:

        Dim s As Integer = LST_Model.SelectedIndex
        Dim i As Integer = SoilsList.SelectedIndex + 1 'NOTA BENE: QUA SI DEVE FARE QUESTO PER LA MODIFICA AUTOMATICA

        MySoils(i).Model = s
        If (MySoils(i).Model < 0) Then MySoils(i).Model = 0

    End Sub

    ''' <summary>
    ''' Box to soil field, the reverse of TransferSoiltoPanel: each box stores its text on the soil.
    ''' </summary>
    Private Function SoilBoxSetters() As Dictionary(Of TextBox, Action(Of MODsoils.Soil, String))
        Return New Dictionary(Of TextBox, Action(Of MODsoils.Soil, String)) From {
            {TXTname, Sub(S, t) S.Name = t}, {TXT_Describe, Sub(S, t) S.Description = t}, {TXTgt, Sub(S, t) S.gt = t}, {TXTgd, Sub(S, t) S.gd = t},
            {TXTfr, Sub(S, t) S.FR = t}, {TXTc, Sub(S, t) S.c = t}, {TXT_Su, Sub(S, t) S.Su = t}, {TXT_v, Sub(S, t) S.v = t},
            {TXT_FRcv, Sub(S, t) S.FRcv = t}, {TXT_FRpeak, Sub(S, t) S.FRpeak = t}, {TXT_Eload, Sub(S, t) S.E = t}, {TXT_m, Sub(S, t) S.m = t},
            {TXT_Pref, Sub(S, t) S.Pref = t}, {TXT_AlphaV, Sub(S, t) S.Coefv = t}, {TXT_AlphaH, Sub(S, t) S.Coefh = t}, {TXT_Eu, Sub(S, t) S.Eu = t},
            {TXT_Kwu, Sub(S, t) S.Kwu = t}, {TXT_rEur, Sub(S, t) S.rEur = t}, {TXT_vur, Sub(S, t) S.vur = t}, {TXT_f, Sub(S, t) S.f = t},
            {TXT_Kur, Sub(S, t) S.rkur = t}, {TXT_KsNails, Sub(S, t) S.Ks_Nails = t}, {TXT_BondNails, Sub(S, t) S.BondNails = t},
            {TXT_Bond, Sub(S, t) S.Bond = t}, {TXT_REC, Sub(S, t) S.REC = t}, {TXT_KoNC, Sub(S, t) S.KoNC = t}, {TXT_nOCR, Sub(S, t) S.nOCR = t},
            {TXT_KaP, Sub(S, t) S.KaP = t}, {TXT_KpP, Sub(S, t) S.KpP = t}, {TXT_KaCV, Sub(S, t) S.KaCV = t}, {TXT_KpCV, Sub(S, t) S.KpCV = t},
            {TXT_MinSh, Sub(S, t) S.MinSh = t}, {TXT_minKa, Sub(S, t) S.MinK = t}, {TXT_kx, Sub(S, t) S.Kx = t}, {TXT_Ky, Sub(S, t) S.Kz = t},
            {TXT_Eoed, Sub(S, t) S.Eoed = t}, {TXT_Cc, Sub(S, t) S.Cc = t}, {TXT_Cr, Sub(S, t) S.Cr = t}, {TXT_Cv, Sub(S, t) S.Cv = t},
            {TXT_Ch, Sub(S, t) S.Ch = t}, {TXT_SPTave, Sub(S, t) S.nSPT = t}, {TXT_Nmin, Sub(S, t) S.nSPTmin = t},
            {TXT_Nmax, Sub(S, t) S.nSPTmax = t}, {TXT_N60, Sub(S, t) S.N60 = t}, {TXT_nHammer, Sub(S, t) S.nHammer = t},
            {TXT_DR, Sub(S, t) S.DR = t}, {TXT_D50, Sub(S, t) S.D50 = t}, {TXT_SVeff, Sub(S, t) S.SVeff = t}, {TXT_SVtot, Sub(S, t) S.SVtot = t},
            {TXT_OCR, Sub(S, t) S.OCR = t}, {TXT_PIindex, Sub(S, t) S.PIindex = t}, {TXT_ConeQtip, Sub(S, t) S.qC = t},
            {TXT_ConeQshaft, Sub(S, t) S.qS = t}, {TXT_ConeN, Sub(S, t) S.qNK = t}, {TXT_PL, Sub(S, t) S.PL = t}, {TXT_D10, Sub(S, t) S.D10 = t},
            {TXT_D30, Sub(S, t) S.D30 = t}, {TXT_D60, Sub(S, t) S.D60 = t}, {TXT_Cu, Sub(S, t) S.Cu = t}, {TXT_Ccc, Sub(S, t) S.Ccc = t},
            {TXT_eVoid, Sub(S, t) S.eVoid = t}, {TXT_gSolids, Sub(S, t) S.gSolids = t}, {TXT_LLimit, Sub(S, t) S.LLlimit = t},
            {TXT_PLlimit, Sub(S, t) S.PLlimit = t}, {TXT_MC, Sub(S, t) S.MC = t}, {TXT_PercentFines, Sub(S, t) S.PercentFines = t},
            {TXT_PercentGravel, Sub(S, t) S.PercentGravel = t}, {TXT_WellGradedPercent, Sub(S, t) S.WellGradedPercent = t},
            {TXT_rF, Sub(S, t) S.rF = t}, {TXT_erF, Sub(S, t) S.eRF = t}, {TXT_Kreese, Sub(S, t) S.kReese = t}, {TXT_e50, Sub(S, t) S.e50 = t},
            {TXT_RockQu, Sub(S, t) S.RockQu = t}, {TXT_RockQt, Sub(S, t) S.RockQt = t}, {TXT_RQD, Sub(S, t) S.RQD = t},
            {TXT_Krm, Sub(S, t) S.Krm = t}, {TXT_RatioErock_Side, Sub(S, t) S.RatioErock_Side = t},
            {TXT_Joint_Sv, Sub(S, t) S.RockJoint_Spacing = t}, {TXT_Joint_Tv, Sub(S, t) S.RockJoint_Thickness = t},
            {TXT_qBearingULT, Sub(S, t) S.qBearingULT = t}, {TXT_SuStart, Sub(S, t) S.SuStart = t}, {TXT_fClaysSuSVE, Sub(S, t) S.fClaySVEslope = t},
            {TXT_ePeak, Sub(S, t) S.ePeak = t}, {TXT_Eresidual, Sub(S, t) S.eResidual = t},
            {TXT_ResidualStrengthReduce, Sub(S, t) S.RatioResidualReduce = t}}
    End Function

    ''' <summary>
    ''' The boxes without a handler of their own store their text on the selected soil (a new name
    ''' also shows in the list).
    ''' </summary>
    Private Sub TXT_Soil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTname.Validated, TXT_Describe.Validated, TXTgt.Validated, TXTgd.Validated, TXTfr.Validated, TXTc.Validated, TXT_Su.Validated, TXT_v.Validated, TXT_FRcv.Validated, TXT_FRpeak.Validated, TXT_Eload.Validated, TXT_m.Validated, TXT_AlphaV.Validated, TXT_AlphaH.Validated, TXT_Eu.Validated, TXT_Kwu.Validated, TXT_rEur.Validated, TXT_vur.Validated, TXT_BondNails.Validated, TXT_Bond.Validated, TXT_REC.Validated, TXT_KoNC.Validated, TXT_nOCR.Validated, TXT_KaP.Validated, TXT_KpP.Validated, TXT_KaCV.Validated, TXT_KpCV.Validated, TXT_MinSh.Validated, TXT_minKa.Validated, TXT_kx.Validated, TXT_Ky.Validated, TXT_Eoed.Validated, TXT_Cc.Validated, TXT_Cr.Validated, TXT_SPTave.Validated, TXT_Nmin.Validated, TXT_Nmax.Validated, TXT_N60.Validated, TXT_nHammer.Validated, TXT_DR.Validated, TXT_D50.Validated, TXT_SVeff.Validated, TXT_SVtot.Validated, TXT_OCR.Validated, TXT_PIindex.Validated, TXT_ConeQtip.Validated, TXT_ConeQshaft.Validated, TXT_ConeN.Validated, TXT_PL.Validated, TXT_D10.Validated, TXT_D30.Validated, TXT_D60.Validated, TXT_Cu.Validated, TXT_Ccc.Validated, TXT_eVoid.Validated, TXT_gSolids.Validated, TXT_LLimit.Validated, TXT_PLlimit.Validated, TXT_MC.Validated, TXT_PercentFines.Validated, TXT_WellGradedPercent.Validated, TXT_rF.Validated, TXT_erF.Validated, TXT_RockQt.Validated, TXT_RatioErock_Side.Validated, TXT_SuStart.Validated
        ErrorProvider1.SetError(sender, "")
        Dim i As Integer = SoilsList.SelectedIndex + 1
        SoilBoxSetters()(sender)(MySoils(i), sender.Text)
        If sender Is TXTname AndAlso i > 0 Then SoilsList.Items(i - 1) = MySoils(i).Name
    End Sub

    Private Sub TXT_Soil_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXTgt.Validating, TXTgd.Validating, TXTfr.Validating, TXTc.Validating, TXT_Su.Validating, TXT_v.Validating, TXT_FRcv.Validating, TXT_FRpeak.Validating, TXT_Eload.Validating, TXT_m.Validating, TXT_AlphaV.Validating, TXT_AlphaH.Validating, TXT_Eu.Validating, TXT_Kwu.Validating, TXT_rEur.Validating, TXT_vur.Validating, TXT_BondNails.Validating, TXT_Bond.Validating, TXT_REC.Validating, TXT_KoNC.Validating, TXT_nOCR.Validating, TXT_KaP.Validating, TXT_KpP.Validating, TXT_KaCV.Validating, TXT_KpCV.Validating, TXT_MinSh.Validating, TXT_minKa.Validating, TXT_kx.Validating, TXT_Ky.Validating, TXT_Eoed.Validating, TXT_Cc.Validating, TXT_SPTave.Validating, TXT_Nmin.Validating, TXT_Nmax.Validating, TXT_N60.Validating, TXT_nHammer.Validating, TXT_DR.Validating, TXT_D50.Validating, TXT_SVeff.Validating, TXT_SVtot.Validating, TXT_OCR.Validating, TXT_PIindex.Validating, TXT_ConeQtip.Validating, TXT_ConeQshaft.Validating, TXT_ConeN.Validating, TXT_PL.Validating, TXT_D10.Validating, TXT_D30.Validating, TXT_D60.Validating, TXT_Cu.Validating, TXT_Ccc.Validating, TXT_eVoid.Validating, TXT_gSolids.Validating, TXT_LLimit.Validating, TXT_PLlimit.Validating, TXT_MC.Validating, TXT_PercentFines.Validating, TXT_WellGradedPercent.Validating, TXT_rF.Validating, TXT_erF.Validating, TXT_RockQt.Validating, TXT_RatioErock_Side.Validating, TXT_SuStart.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The checks, options and p-y model buttons store their state on the selected soil, as
    ''' TransferSoiltoPanel shows it.
    ''' </summary>
    Private Sub CHK_Soil_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CHKvary.Click, CHK_UseParatieResistance.Click, CHK_UseSuSVE.Click, CHK_JointsOpen.Click, CHK_RockUse_c_Friction.Click, RB_Clay_EU.Click, RB_Clay_Kwu.Click, CHK_IsDrained.Click, CHK_Undrained.Click, CBX_CHARACTER.SelectionChangeCommitted, RB_PYpile_Model_Sand_API.Click, RB_PYpile_Model_Sand_Reese.Click, RB_PYpile_Model_SILT.Click, RB_PYpile_Model_ClayNW.Click, RB_PYpile_Model_ClayW.Click, RB_PYpile_Model_RockWeak.Click, RB_PYpile_Model_ClaySoft.Click
        Dim S As MODsoils.Soil = MySoils(SoilsList.SelectedIndex + 1)
        If sender Is CHKvary Then S.UseInVariation = CHKvary.Checked
        If sender Is CHK_UseParatieResistance Then S.UseParatieResistance = CHK_UseParatieResistance.Checked
        If sender Is CHK_UseSuSVE Then S.UseClaySVEslope = CHK_UseSuSVE.Checked : PAN_SuSVE.Enabled = S.UseClaySVEslope
        If sender Is CHK_JointsOpen Then S.Rock_JointsOpen = CHK_JointsOpen.Checked
        If sender Is CHK_RockUse_c_Friction Then S.RockDoNotUseQu = CHK_RockUse_c_Friction.Checked
        If sender Is RB_Clay_EU OrElse sender Is RB_Clay_Kwu Then S.SimpleClayType = If(RB_Clay_Kwu.Checked, 1, 0)
        If sender Is CHK_IsDrained OrElse sender Is CHK_Undrained Then CHK_U_Validated(sender, e)
        If sender Is CBX_CHARACTER AndAlso CBX_CHARACTER.SelectedIndex >= 0 Then S.SandCharacter = CBX_CHARACTER.SelectedIndex
        If CStr(sender.Tag) <> "" Then S.PYmodel = CInt(sender.Tag) : UpdateLateralPYpileModelData(S)
    End Sub

    Private Sub SoilsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SoilsList.SelectedIndexChanged
        If SoilsList.SelectedIndex >= 0 Then TransferSoiltoPanel(SoilsList.SelectedIndex + 1)
    End Sub

    ''' <summary>
    ''' Adds a soil to the end of the list and selects it (MyOriginalSoilNumber -1: not a project
    ''' soil yet).
    ''' </summary>
    Private Sub AddSoil(ByVal S As MODsoils.Soil)
        MySoils.Add(S)
        MyOriginalSoilNumber.Add(-1)
        MyNsoils = MySoils.Count - 1 : MODsoils.Nsoils = MyNsoils
        UpdateSoilsForm(MyNsoils)
    End Sub

    ''' <summary>
    ''' A new soil is the fill soil of a new project (ResetMySoils), in the project's units.
    ''' </summary>
    Private Sub BTN_New_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_New.Click
        Dim L As New List(Of MODsoils.Soil)
        MODsoils.ResetMySoils(Project3D.GeneralInfo, L)
        L(1).Name = "Soil " & MySoils.Count
        AddSoil(L(1))
    End Sub

    Private Sub BTN_CLONE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_CLONE.Click
        Dim i As Integer = SoilsList.SelectedIndex + 1
        If i < 1 Then Exit Sub
        Dim S As MODsoils.Soil = MySoils(i).Clone(False, False)
        S.Name &= " (copy)"
        AddSoil(S)
    End Sub

    Private Sub BTN_Copy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Copy.Click
        CopySoilIndex = SoilsList.SelectedIndex + 1
    End Sub

    ''' <summary>
    ''' The copied soil's properties replace those of the selected soil, which keeps its name.
    ''' </summary>
    Private Sub BTN_Paste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Paste.Click
        Dim i As Integer = SoilsList.SelectedIndex + 1
        If CopySoilIndex < 1 OrElse i < 1 OrElse CopySoilIndex = i Then Exit Sub
        Dim MyName As String = MySoils(i).Name
        MySoils(CopySoilIndex).Copy(MySoils(i))
        MySoils(i).Name = MyName
        TransferSoiltoPanel(i)
    End Sub

    ''' <summary>
    ''' Deletes the selected soil, or all of them. The list keeps at least one soil: a new one
    ''' takes the place of the last.
    ''' </summary>
    Private Sub BTN_Delete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Delete.Click, BTN_DeleteALl.Click
        Dim i As Integer = If(sender Is BTN_DeleteALl, 1, SoilsList.SelectedIndex + 1)
        If i < 1 Then Exit Sub
        Dim n As Integer = If(sender Is BTN_DeleteALl, MyNsoils, 1)
        MySoils.RemoveRange(i, n)
        MyOriginalSoilNumber.RemoveRange(i, n)
        CopySoilIndex = -1
        MyNsoils = MySoils.Count - 1 : MODsoils.Nsoils = MyNsoils
        If MyNsoils = 0 Then BTN_New_Click(sender, e) Else UpdateSoilsForm(Math.Min(i, MyNsoils))
    End Sub

    Private Sub BTNColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNColor.Click
        Dim i As Integer = SoilsList.SelectedIndex + 1
        Using D As New ColorDialog With {.Color = MySoils(i).Color}
            If D.ShowDialog() <> DialogResult.OK Then Exit Sub
            MySoils(i).Color = D.Color
            BTNColor.BackColor = D.Color
        End Using
    End Sub

    ''' <summary>
    ''' Writes the edited soils to the project. Soils that came from the project take the edits in
    ''' place (they keep their tags and database ids), soils added here join with a new tag, and
    ''' boring layers and Su profiles follow their soil to its new number; those whose soil was
    ''' deleted take soil 1.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNOk.Click
        Dim P As List(Of MODsoils.Soil) = Project3D.Soils
        Dim L As New List(Of MODsoils.Soil)
        For j As Integer = 0 To MySoils.Count - 1
            Dim o As Integer = MyOriginalSoilNumber(j)
            If o >= 0 Then
                MySoils(j).Copy(P(o))
                L.Add(P(o))
            Else
                MySoils(j).TAG = MODsoils.Soil.GetNextTag()
                L.Add(MySoils(j))
            End If
        Next
        Dim NewNumber = Function(k As Integer) As Integer
                            Dim j As Integer = MyOriginalSoilNumber.IndexOf(k)
                            Return If(j < 0, 1, j)
                        End Function
        For Each B As MOD_BoringClass.Boring In Project3D.Borings
            If B Is Nothing Then Continue For
            For Each Ly As MOD_BoringClass.SoilLayer In B.MyLayers
                If Ly IsNot Nothing Then Ly.LayerIndx = NewNumber(Ly.LayerIndx)
            Next
        Next
        For Each SU As MOD_SuProfile.SuProfile In Project3D.SuProfiles
            If SU.SoilIndex > 0 Then SU.SoilIndex = NewNumber(SU.SoilIndex)
        Next
        P.Clear()
        P.AddRange(L)
        MODsoils.Nsoils = P.Count - 1
        UserHasClickedOK = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
