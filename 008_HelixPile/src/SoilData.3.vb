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
                TXT_KpCV.Enabled = EnableSoilSpringParameters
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
                ' Model 4 belongs only to clay, so leaving clay resets both the stored model and
                ' the list to the first entry.
                If (MySoils(i).Model = 4) Then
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
                PAN_RatioErock_Side.Visible = True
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



End Class
