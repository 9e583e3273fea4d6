' Manages the seismic input form's soil-class and building-code options, its validation and how it
' closes. When the soil class changes and code-based accelerations are checked, the form asks
' whether to update the S factor. With no code selected, S comes from the Tag of the matching
' category menu item. With code index 1, the change is passed to S_CatOtherOptions_Click, which
' computes S through SeismicWallResultCalculator. CodeOptionsChanged1 sets the captions, Tags,
' visibility and enabled state of those menu items for a code index. OK and Cancel only hide the
' form; the load and visibility handlers set and clear VoiceOffForForm.
Partial Public Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    Private Sub LST_EQ_SoilClass_SelectedValueChanged(sender As Object, e As EventArgs) Handles LST_EQ_SoilClass.SelectedValueChanged
        Dim CAPTION As String
        Dim SoilIndex As String
        Dim NEW_S As Double
        Dim msg As String
        Try
            ' Nothing happens unless the code checkbox is ticked and IsUpdatingB is False. Soil
            ' index 0 is also ignored, so only entries from 1 upward bring up the prompt.
            If CHK_EQ_UseCodeAx.Checked = True And IsUpdatingB = False Then
                ' SoilIndex is a String, so the index is stored as text and compared numerically
                ' through implicit conversion. For example, index 3 becomes "3", passes the > 0
                ' test and matches Case 3.
                SoilIndex = LST_EQ_SoilClass.SelectedIndex
                If SoilIndex > 0 Then
                    If LangNumber = 1 Then
                        msg = "Avviso: Aggiornare la categoria del sottosuolo?"
                        CAPTION = "La categoria del sottosuolo è cambiata." & vbCrLf
                        CAPTION += "Si desidera aggiornare automaticamente il fattore S?"
                    Else
                        msg = "Warning: Update Soil Site Factor?"
                        CAPTION = "Soil type class changed." & vbCrLf
                        CAPTION += "Would you like to automatically update the S factor?"
                    End If

                    ' Answering No skips both the S update and the recalculation reminder.
                    Select Case MsgBox(CAPTION, MsgBoxStyle.YesNo, msg)

                        Case MsgBoxResult.Yes

                            Select Case LST_EQ_Code.SelectedIndex

                                ' An index above 6 matches no case, so NEW_S keeps its default of
                                ' 0 and 0 is written to TXT_EQ_S. A Tag that cannot convert to
                                ' Double throws and ends up in the Catch below.
                                Case -1    'no code selected

                                    Select Case SoilIndex
                                        Case 1
                                            NEW_S = S_CatA.Tag
                                        Case 2
                                            NEW_S = S_CatB.Tag
                                        Case 3
                                            NEW_S = S_CatC.Tag
                                        Case 4
                                            NEW_S = S_CatD.Tag
                                        Case 5
                                            NEW_S = S_CatE.Tag
                                        Case 6
                                            NEW_S = S_catF.Tag
                                    End Select

                                    TXT_EQ_S.Text = NEW_S


                                ' Any code index other than -1 and 1 leaves S unchanged but still
                                ' shows the reminder that follows.
                                Case 1      'Italian Code
                                    S_CatOtherOptions_Click(S_CatOtherOptions, Nothing)

                            End Select

                            If LangNumber = 1 Then
                                msg = "Avviso: Ricalcolo accelerazioni"
                                CAPTION = "Ricalcolare manualmente le accelerazioni di progetto"
                            Else
                                CAPTION = "Please recalculate your design accelerations manually."
                                msg = "Warning: Recalculate accelerations"
                            End If

                            ' Shown after every Yes answer, whichever branch ran.
                            MsgBox(CAPTION, MsgBoxStyle.OkOnly, msg)

                    End Select


                End If
            End If
        Catch ex As Exception
            ' Conversion errors from this handler, including the unguarded conversions in
            ' S_CatOtherOptions_Click, are reported here with the program name as title.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MyProgName)


        End Try
    End Sub


    'set the visible options in Se_sos according to the selected code
    Public Sub CodeOptionsChanged1(ByVal n As Integer)
        ' Every flag starts False and every zone value starts at 0. Only n = 1 changes any of
        ' them, so for n = 0, n = 2 or any other value everything below ends up hidden or zeroed.
        Dim cat_A As Boolean
        Dim cat_B As Boolean
        Dim cat_C As Boolean
        Dim cat_D As Boolean
        Dim cat_E As Boolean
        Dim cat_F As Boolean
        Dim ShowOtherOptions As Boolean
        Dim CAPTION_Other As String
        Dim CAPTION_OtherZones As String
        Dim ZoneA, ZoneB, ZoneC, ZoneD, ZoneF As Double
        Dim OtherZoneVisible As Boolean
        Dim ZoneA_Visible As Boolean
        Dim ZoneB_Visible As Boolean
        Dim ZoneC_Visible As Boolean
        Dim ZoneD_Visible As Boolean
        Dim ZoneF_Visible As Boolean
        Dim OtherSiteFactor_visible As Boolean

        Try

            ' English defaults; only the Italian case replaces them, with a translation when
            ' LangNumber is 1.
            CAPTION_Other = "Other options"
            CAPTION_OtherZones = "Other options"
            Select Case n
                Case 0
                Case 1
                    ShowOtherOptions = True
                    CAPTION_Other = "Calculate from ITA DM-08, Table 3.2V"
                    OtherZoneVisible = True
                    CAPTION_OtherZones = "From ITA DM-08 Seimic net"
                    If LangNumber = 1 Then
                        CAPTION_Other = "Calcola da ITA DM-08, Tabella 3.2V"
                        CAPTION_OtherZones = "Da ITA DM-08, Reticolo Sismico"
                    End If


                    'italian code so set these... may change if user selects another option
                    ZoneA = 0.35
                    ZoneB = 0.25
                    ZoneC = 0.15
                    ZoneD = 0.05
                    OtherSiteFactor_visible = True


                    ' The text is compared numerically with 1, so text that is not a number throws
                    ' into the empty Catch. The assignments after End Try still run. The inner
                    ' test also requires code index 1. For example, with B at "0.8", the box
                    ' ticked and index 1 selected, the warning appears and B becomes 1.
                    If TXT_EQ_B.Text <> 1 And CHK_EQ_UseCodeAx.Checked = True Then          '01/03/2024
                        If CHK_EQ_UseCodeAx.Checked = True And LST_EQ_Code.SelectedIndex = 1 Then 'IT code
                            Dim msg1 As String
                            msg1 = "Warning: Italian Code used. Beta Semirigid changed to 1"
                            If LangNumber = 1 Then
                                msg1 = "Attenzione: Normativa Italiana in uso. Beta = 1" & vbCrLf
                            End If
                            MsgBox(msg1, MsgBoxStyle.OkOnly, "Warning: Code Value Change")
                            TXT_EQ_B.Text = 1
                        End If
                    End If


                Case 2
            End Select

        Catch ex As Exception

        End Try

        ' Runs outside the Try, so the controls are updated even when the Beta check throws.
        Me.ZoneOther.Visible = OtherZoneVisible

        Me.ZoneOther.Enabled = OtherZoneVisible

        Me.ZoneOther.Text = CAPTION_OtherZones


        ' For n = 1, Zone1 to Zone4 receive 0.35, 0.25, 0.15 and 0.05; for any other n they
        ' receive 0. Zone5 always gets 0 because ZoneF is never assigned.
        Me.Zone1.Tag = ZoneA
        Me.Zone2.Tag = ZoneB
        Me.Zone3.Tag = ZoneC
        Me.Zone4.Tag = ZoneD
        Me.Zone5.Tag = ZoneF

        'set visibility of menu to reflect the code in use

        Me.S_CatA.Enabled = cat_A
        ' The cat_ flags are never set True, so all six category items are hidden and disabled for
        ' every n. Their Tags are still read by the soil-class handler.
        Me.S_CatA.Visible = cat_A

        Me.S_CatB.Enabled = cat_B
        Me.S_CatB.Visible = cat_B

        Me.S_CatC.Enabled = cat_C
        Me.S_CatC.Visible = cat_C

        Me.S_CatD.Enabled = cat_D
        Me.S_CatD.Visible = cat_D

        Me.S_CatE.Enabled = cat_E
        Me.S_CatE.Visible = cat_E

        Me.S_catF.Enabled = cat_F
        Me.S_catF.Visible = cat_F

        Me.S_CatOtherOptions.Visible = ShowOtherOptions
        Me.S_CatOtherOptions.Enabled = ShowOtherOptions
        Me.S_CatOtherOptions.Text = CAPTION_Other


        ' The ZoneA to ZoneF visibility flags are also never set, so the five zone items stay
        ' hidden; only ZoneOther can appear, and only for n = 1.
        Me.Zone1.Visible = ZoneA_Visible
        Me.Zone1.Enabled = ZoneA_Visible

        Me.Zone2.Visible = ZoneB_Visible
        Me.Zone2.Enabled = ZoneB_Visible

        Me.Zone3.Visible = ZoneC_Visible
        Me.Zone3.Enabled = ZoneC_Visible

        Me.Zone4.Visible = ZoneD_Visible
        Me.Zone4.Enabled = ZoneD_Visible

        Me.Zone5.Visible = ZoneF_Visible
        Me.Zone5.Enabled = ZoneF_Visible

        ' The Fo label and box are shown only for n = 1, the same code index for which
        ' S_CatOtherOptions_Click reads TXT_EQ_Fo.
        Me.LAB_Fo.Visible = OtherSiteFactor_visible
        Me.TXT_EQ_Fo.Visible = OtherSiteFactor_visible


    End Sub

    Private Sub S_CatOtherOptions_Click(sender As Object, e As EventArgs) Handles S_CatOtherOptions.Click
        Dim peak_axial As Double
        Dim Fo As Double
        Dim S_new As Double
        Dim Zone As Integer

        ' Has no effect while code-based accelerations are off.
        If CHK_EQ_UseCodeAx.Checked = True Then

            ' These conversions are outside the Try below, so non-numeric text throws here. When
            ' called from the soil-class handler, that handler's Catch shows its message.
            peak_axial = Me.TXT_AxBase.Text
            Fo = TXT_EQ_Fo.Text

            ' Zone holds the code list index, not a seismic zone; only index 1 computes a value.
            Zone = LST_EQ_Code.SelectedIndex

            Select Case Zone

                Case 1                                 'IT06
                    Try
                        ' The soil class text, Fo and base acceleration feed the DM08 calculation.
                        ' The result is rounded to three decimals, and any failure leaves TXT_EQ_S
                        ' unchanged without a message.
                        S_new = SeismicWallResultCalculator.DM08_EQ_SsFactor(LST_EQ_SoilClass.Text, Fo, peak_axial)
                        TXT_EQ_S.Text = Math.Round(S_new, 3)
                    Catch ex As Exception

                    End Try


            End Select


        End If

    End Sub

    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        ' Hide keeps the instance and its control values, and GetValues tells the caller that OK
        ' was pressed.
        GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTN_cancel_Click(sender As Object, e As EventArgs) Handles BTN_cancel.Click
        ' GetValues is not reset, so it keeps whatever value it had before.
        Me.Hide()
    End Sub

    Private Sub InitFormLocale()
        Dim tMenu As ToolStripMenuItem

        MOD_Localization.InitFormLocale(Me)


        ' Each top-level item of every context menu is localised with the form's name as the key
        ' prefix.
        For Each tMenu In Me.CNTM_Abase.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.CNTM_Importance.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.CNTM_R.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.CNTM_S.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.CNTM_Stopo.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.CNTM_VmaxByAmax.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next
        For Each tMenu In Me.ContextMenuStrip1.Items
            InitToolMenuItem(tMenu, Me.Name)
        Next

    End Sub

    'validating functions for TextBoxes RU
    Private Sub TXT_EQ_RU_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_EQ_Ru.Validating
        Try
            ' Ru must lie between 0 and 1. On failure the full exception text goes to the error
            ' provider and Cancel keeps focus on the box.
            ValidateNumber(Me.TXT_EQ_Ru, 0.0, 1.0, " ")

        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.ToString)
            e.Cancel = True
        End Try
    End Sub

    'for this group of textboxes: clear error provider
    Private Sub TXT_EQ_RU_Validated(sender As Object, e As EventArgs) Handles TXT_EQ_Ru.Validated
        ' Runs only after validation succeeds, removing any earlier error mark.
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub CHK_EQ_UseCustomTrapezoi_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_EQ_UseCustomTrapezoi.CheckedChanged
        Me.Panel_TrapValues.Visible = CHK_EQ_UseCustomTrapezoi.Checked

    End Sub

    Private Sub TXT_EQ_TopTrap_Validated(sender As Object, e As EventArgs) Handles TXT_EQ_TrapezoidTop.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_EQ_TopTrap_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_EQ_TrapezoidTop.Validating
        Dim value As Double
        Dim min_val As Double
        Dim max_val As Double
        Dim err_msg As String

        min_val = 0.0
        max_val = 100

        Try
            ' The general number check runs first; the 0 to 100 range check is applied only after
            ' it passes.
            ValidateNumber(sender)

            value = sender.Text

            ' The limits are inclusive. For example, 120 shows the message box, then the throw
            ' reuses the Catch to cancel and flag the box.
            If value < min_val Or value > max_val Then
                'value is out of bounds
                err_msg = "NOTE: " & min_val & "% <= value <= " & max_val & "%"
                MsgBox(err_msg, MsgBoxStyle.OkOnly, MyProgName & ":  INVALID percentage")

                Throw New Exception(err_msg)
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub BTN_Edit_CustomPress_Click(sender As Object, e As EventArgs) Handles BTN_Edit_CustomPress.Click



    End Sub

    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load

        VoiceOffForForm = True

    End Sub

    Private Sub CBX_Method_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Method.SelectedIndexChanged

        'trapezoidal loading
        Dim chk_TrapLoading As Boolean


        Dim chk_Userpress As Boolean
        Dim chk_SeismicSurcharge As Boolean

        Dim Eurocode As Boolean

        ' Cases 3 and 6 both choose the Eurocode path, index 4 matches no case, and case 8 only
        ' shows the trapezoidal group without calling any method.
        Select Case Me.CBX_Method.SelectedIndex

            'Semi-Rigid
            Case 0
                chk_SeismicSurcharge = True
                Me.RB_SemiRigid_CheckedChanged()
            Case 1
                Me.RB_RichardsShi_CheckedChanged()
            Case 2
                Me.RB_BuildingCode_CheckedChanged()
            Case 3
                Eurocode = True
                Me.RB_WoodManual_CheckedChanged()
            'NA for Figure 16, 18, 20, 22 -> Case 4
            'NA for Figure 15 -> Case 5
            Case 5
                chk_TrapLoading = True
                Me.RB_MononobeOkabe_CheckedChanged()

            Case 6
                Eurocode = True
                Me.RB_WoodManual_CheckedChanged()
            Case 7 'User defined trapezoudal loading
                chk_Userpress = True
                Me.RB_UserEQ()
            Case 8
                chk_TrapLoading = True

        End Select

        ' Every flag defaults to False, so each control is hidden unless the chosen case set its
        ' flag.
        Me.Panel5.Visible = chk_SeismicSurcharge
        Me.GRB_TrapezoidalPressures.Visible = chk_TrapLoading

        Me.BTN_Edit_CustomPress.Visible = chk_Userpress
        Me.EFG7_UserEQ.Visible = Eurocode

    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        If Me.Visible = False Then
            ' Cleared whenever the form is hidden, including through OK and Cancel.
            VoiceOffForForm = False
        End If


    End Sub


End Class
