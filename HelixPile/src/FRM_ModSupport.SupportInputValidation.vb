' Validates the numeric fields of the support editing form and switches its controls when the
' tieback option is chosen. Each Validating handler parses the box text and throws on bad input.
' Its catch then sets e.Cancel and shows the message through ErrorProvider1, so focus stays in the
' box, and the paired Validated handler clears that message once the value is accepted. Some
' checks only warn: they offer a typical value in a message box and write it into the box if the
' user agrees. Stage, angle and wall checks read the current design section through nSectionCur,
' and the two stage boxes bound each other.
Imports System.ComponentModel
Imports MathNet.Numerics
Imports MathNet.Numerics.Distributions

Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Free length must be positive. For support type 0, a value under the usual minimum (15 ft
    ''' when UnitSystem is 1, 5 m otherwise) only triggers a yes/no prompt and is never rejected.
    ''' For example, 10 in feet units prompts: Yes replaces the text with 15, and No keeps 10.
    ''' </summary>
    Private Sub TXT_Lfree_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Lfree.Validating
        Try
            ValidatePositiveNumber(sender)
            ' Assigning the late-bound text to a Double throws if it can't be converted, which
            ' lands in the catch and rejects the entry.
            Dim lfree As Double = sender.text
            Dim MyMsgProg As String = MyProgName & ":  Warning"
            ' LangNumber 1 switches the caption and the prompt text to Italian.
            If LangNumber = 1 Then MyMsgProg = MyProgName & ":  Avviso"
            Dim txt As String
            If Project3D.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                If lfree < 15.0 And CBX_SupportType.SelectedIndex = 0 Then
                    txt = "NOTE: Typical Tieback free lengths >= 15 ft " & vbNewLine
                    txt += "Do you want to use 15 ft?"
                    If LangNumber = 1 Then
                        txt = "Normalmente la lunghezza del trefolo è >= 15 ft." & vbNewLine
                        txt += "Si vuole impostare 15 ft ?"
                    End If
                    ' Only a Yes answer changes the box; otherwise the entered value is accepted
                    ' as typed.
                    If MsgBox(txt, vbYesNo, MyMsgProg) = vbYes Then sender.text = 15
                End If
            Else
                If lfree < 5.0 And CBX_SupportType.SelectedIndex = 0 Then
                    txt = "NOTE: Typical Tieback free lengths >= 5 m " & vbNewLine
                    txt += "Do you want to use 5 m?"
                    If LangNumber = 1 Then
                        txt = "Normalmente la lunghezza del trefolo è >= 5 m." & vbNewLine
                        txt += "Si vuole impostare 5 m ?"
                    End If
                    If MsgBox(txt, vbYesNo, MyMsgProg) = vbYes Then sender.text = 5
                End If
            End If
        Catch ex As Exception
            ' Cancelling keeps focus in the box until the value passes, and the message from
            ' ValidatePositiveNumber or from the conversion is shown beside it.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after Validating has passed, so the error icon is cleared by giving it an empty
    ''' message.
    ''' </summary>
    Private Sub TXT_Lfix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Lfix.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Applies the same thresholds and prompts as the free length, but to the fixed length, and its
    ''' message boxes carry no caption.
    ''' </summary>
    Private Sub TXT_Lfix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Lfix.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim lfix As Double = sender.text
            Dim MyMsgProg As String = MyProgName & ":  Warning"
            If LangNumber = 1 Then MyMsgProg = MyProgName & ":  Avviso"
            Dim txt As String
            If Project3D.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                If lfix < 15.0 And CBX_SupportType.SelectedIndex = 0 Then
                    txt = "NOTE: Typical Tieback fixed lengths >= 15 ft " & vbNewLine
                    txt += "Do you want to use 15 ft?"
                    If LangNumber = 1 Then
                        txt = "Normalmente la lunghezza del bulbo è >= 15 ft" & vbNewLine
                        txt += "Si vuole impostare 15 ft ?"
                    End If
                    If MsgBox(txt, vbYesNo) = vbYes Then sender.text = 15
                End If
            Else
                If lfix < 5.0 And CBX_SupportType.SelectedIndex = 0 Then
                    txt = "NOTE: Typical Tieback fixed lengths >= 5 m " & vbNewLine
                    txt += "Do you want to use 5 m?"
                    If LangNumber = 1 Then
                        txt = "Normalmente la lunghezza del bulbo è >= 5 m." & vbNewLine
                        txt += "Si vuole impostare 5 m ?"
                    End If
                    If MsgBox(txt, vbYesNo) = vbYes Then sender.text = 5
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' One handler clears the error for all three stiffness boxes.
    ''' </summary>
    Private Sub TXT_K_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_K.Validated, TXT_Krot.Validated, TXT_ELPL_Stiff.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Uses ValidateNumber rather than ValidatePositiveNumber and then rejects only negatives, so
    ''' zero stiffness is accepted: -1 fails and 0 passes.
    ''' </summary>
    Private Sub TXT_K_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_K.Validating, TXT_Krot.Validating, TXT_ELPL_Stiff.Validating
        Try
            ValidateNumber(sender)
            Dim k As Double = sender.text
            If k < 0 Then
                Throw New Exception("0 or positive number required.")
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Prestress_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Prestress.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' As far as this handler checks, any number is accepted, negatives included; only
    ''' ValidateNumber and the Double conversion can reject it.
    ''' </summary>
    Private Sub TXT_Prestress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Prestress.Validating
        Try
            ValidateNumber(sender)
            Dim out As Double = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' The first stage must not exceed the last stage or Nstages. For
    ''' example, with Pr2 = 3 and Nstages = 5, any value from 0 to 3 passes.
    ''' </summary>
    Private Sub TXT_Pr1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            ValidatePositiveNumber(sender)
            ' Conversion to Integer rounds a decimal entry, and writing it back shows the rounded
            ' stage in the box; for example 3.7 becomes 4 before the range check.
            Dim out As Integer = sender.text
            sender.text = out
            ' Reads the last-stage box as it currently stands; non-numeric text there makes this
            ' conversion throw, and this box is rejected with that message.
            Dim stagemax As Integer = TXT_Pr2.Text
            stagemax = Math.Min(stagemax, Project3D.DesignSections(nSectionCur).Nstages)
            Dim stagemin As Integer = 0
            If out < stagemin Or out > stagemax Then
                Throw New Exception("Enter a stage between " & stagemin & " and " & stagemax)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Mirrors the first-stage check: the last stage must lie between the first stage (floored at
    ''' 0) and Nstages. With Pr1 = 2 and Nstages = 6, values 2 to 6 pass and 7 fails.
    ''' </summary>
    Private Sub TXT_Pr2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim out As Integer = sender.text
            sender.text = out
            Dim stagemax As Integer = Project3D.DesignSections(nSectionCur).Nstages
            Dim stagemin As Integer = TXT_Pr1.Text
            stagemin = Math.Max(0, stagemin)
            If out < stagemin Or out > stagemax Then
                Throw New Exception("Enter a stage between " & stagemin & " and " & stagemax)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_LuH_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LuH.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Unbraced lengths only need to pass ValidatePositiveNumber and convert to Double.
    ''' </summary>
    Private Sub TXT_LuH_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LuH.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim out As Double = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_LuV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LuV.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_LuV_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LuV.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim out As Double = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Angle_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Angle.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' The accepted range is -269 to 360 degrees, widened to -360 to 360 for a support element.
    ''' Other supports face extra vertical checks. Exactly 90, 270 or -90 is rejected unless the
    ''' support's wall uses UseRT_Wall, and angles strictly inside 80 to 100, -100 to -80 or 260 to
    ''' 280 need confirmation. For example, 85 prompts and Cancel rejects it, while 100 passes
    ''' without a prompt.
    ''' </summary>
    Private Sub TXT_Angle_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Angle.Validating
        Dim myangle As Double
        Dim minangle As Double = -269.0
        Dim maxangle As Double = 360.0
        If IsSupportElement Then minangle = -360
        Try
            ValidateNumber(sender)
            myangle = sender.text
            If myangle < minangle Or myangle > maxangle Then
                Dim txt As String
                txt = "NOTE: Angle has to be between " & minangle & " deg " & maxangle & " deg"
                ' The message box and the thrown exception carry the same text, so the user sees
                ' it at once and it also stays beside the box.
                MsgBox(txt, vbOKOnly, MyProgName & ": INVALID ANGLE")

                Throw New Exception(txt)

            End If
            If Not IsSupportElement Then
                ' The wall is found through the WallIndex of the support at MySPindexNew in the
                ' current section.
                If Not Project3D.DesignSections(nSectionCur).MyWall(Project3D.DesignSections(nSectionCur).Supports(MySPindexNew).WallIndex).UseRT_Wall Then
                    ' This runs before the near-vertical bands, so an exact vertical on such a
                    ' wall is refused without a prompt. On a UseRT_Wall wall, 90, 270 and -90 all
                    ' fall inside the bands and are only questioned.
                    If myangle = 90 Or myangle = 270 Or myangle = -90 Then
                        Dim txt As String
                        txt = "NOTE: Support is vertical!"
                        MsgBox(txt, vbOKOnly, MyProgName & ": INVALID ANGLE")

                        Throw New Exception(txt)

                    End If
                End If
                ' Any answer other than OK rejects the value with a fixed message.
                If myangle < 100.0 And myangle > 80 Then
                    If MsgBox("Do you want to keep this value?", MsgBoxStyle.OkCancel, MyProgName & ": NEAR VERTICAL ANGLE") <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
                If myangle > -100.0 And myangle < -80 Then
                    If MsgBox("Do you want to keep this value?", MsgBoxStyle.OkCancel, MyProgName & ": NEAR VERTICAL ANGLE") <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
                If myangle < 280.0 And myangle > 260 Then
                    If MsgBox("Do you want to keep this value?", MsgBoxStyle.OkCancel, MyProgName & ": NEAR VERTICAL ANGLE") <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Rfix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Rfix.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Handles the effective percentage of the fixed length: negatives are rejected, while values
    ''' above 100 or below 25 only prompt. Both later checks compare the value as typed, and no
    ''' number can be both above 100 and below 25, so at most one prompt appears. For example, 10
    ''' prompts to use 25, and No keeps 10.
    ''' </summary>
    Private Sub TXT_Rfix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Rfix.Validating
        Dim mypercent As Double
        Dim minreffix As Double = 25
        Dim minpercent As Double = 0
        Dim maxpercent As Double = 100
        Try
            ValidateNumber(sender)
            mypercent = sender.text

            If mypercent < minpercent Then
                Dim txt As String
                ' Only values below minpercent reach this branch, so 0 itself is not rejected
                ' here.
                txt = "Note: effective percent of fixed length must be >" & minpercent & " % of Lfix"
                MsgBox(txt, vbOKOnly, "Warning: Invalid Value")

                Throw New Exception(txt)
            End If

            If mypercent > maxpercent Then
                Dim mes As String = "Typical effectiveness values between " & minreffix & "% and " & maxpercent & vbNewLine
                mes += "Would you like to use " & maxpercent & "%?"
                If MsgBox(mes, MsgBoxStyle.YesNo, "Note: Possible unreasonable values") = MsgBoxResult.Yes Then
                    sender.text = maxpercent
                End If
            End If
            If mypercent < minreffix Then
                Dim mes As String = "Typical effectiveness values between " & minreffix & "% and " & maxpercent & vbNewLine
                mes += "Would you like to use " & minreffix & "%?"
                If MsgBox(mes, MsgBoxStyle.YesNo, "Note: Possible unreasonable values") = MsgBoxResult.Yes Then
                    sender.text = minreffix
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' One handler clears the error for the slab load box and the thermal box, each of which has
    ''' its own Validating handler below.
    ''' </summary>
    Private Sub TXT_wL_e_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LLslab.Validated, TXT_ThermalE.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_wL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LLslab.Validating
        Try
            ValidateNumber(sender)
            Dim out As Double = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_thermal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_ThermalE.Validating
        Try
            ValidateNumber(sender)
            Dim out As Double = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Support type 4 keeps the prestress options disabled even when the support is active.
    ''' Unchecking also clears CHK_AdjustPrestress, whose handler then disables TXT_Prestress.
    ''' </summary>
    Private Sub CHK_Active_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Active.CheckedChanged
        If CHK_Active.Checked Then
            If CBX_SupportType.SelectedIndex <> 4 Then
                GRB_PrestressOptions.Enabled = True
                GRB_PrestressOptions.Enabled = True
            End If
        Else
            GRB_PrestressOptions.Enabled = False
            GRB_PrestressOptions.Enabled = False
            ' The integer 0 converts to False here.
            CHK_AdjustPrestress.Checked = 0
        End If
    End Sub
    ''' <summary>
    ''' TXT_Prestress is editable only while adjustment is checked.
    ''' </summary>
    Private Sub CHK_AdjustPrestress_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_AdjustPrestress.CheckedChanged
        If CHK_AdjustPrestress.Checked Then
            TXT_Prestress.Enabled = True
            Exit Sub
        End If
        TXT_Prestress.Enabled = False
    End Sub
    ''' <summary>
    ''' Is called with the checked state of the tieback choice instead of handling an event itself.
    ''' Turning the choice off only hides the helical controls. Turning it on rebuilds the index
    ''' list and resets the editing controls for a tieback.
    ''' </summary>
    Private Sub RB_Tieback_CheckedChanged(IsChecked As Boolean)
        If Not IsChecked Then
            CHK_IsHelical.Enabled = False
            CHK_IsHelical.Visible = False
            CBX_SectionType.Visible = False
            Exit Sub
        End If
        Dim i As Integer
        Dim j As Integer
        Dim nSection As Integer = nSectionCur
        ' A negative current section index falls back to section 0, so the array lookups below get
        ' a valid index.
        If nSection < 0 Then nSection = 0

        GRB_Temperature.Visible = False
        CBX_Index.Items.Clear()
        If Project3D.DesignSections(nSection).ShapeType = 3 Then
            PAN_AngB.Visible = True
        End If
        If EnableHelicalAnchors = True Then
            CHK_IsHelical.Enabled = True
        Else
            CHK_IsHelical.Enabled = False
        End If


        ShowStrutSlabBoxes(False, False, False, False)
        EfgGroupBox10.Visible = False

        Try
            If Not EnableHelicalAnchors Then
                ' GetUpperBound is -1 for an empty array, so the loop adds nothing and j stays -1.
                j = Project3D.Tiebacks.GetUpperBound(0)
                For i = 0 To j
                    CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                Next

            Else
                ' With helical anchors enabled, this checkbox decides which array fills CBX_Index,
                ' and the checkbox is made visible below.
                If CHK_IsHelical.Checked Then
                    j = Project3D.HelicalAnchors.GetUpperBound(0)
                    For i = 0 To j
                        CBX_Index.Items.Add(Project3D.HelicalAnchors(i).Name)
                    Next
                Else
                    j = Project3D.Tiebacks.GetUpperBound(0)
                    For i = 0 To j
                        ' In this branch an unnamed tieback gets a default name written back into
                        ' the project; for example, index 2 becomes "Anchor 2".
                        If Project3D.Tiebacks(i).Name = "" Then Project3D.Tiebacks(i).Name = "Anchor " & i
                        CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                    Next
                End If
                CHK_IsHelical.Visible = True
            End If

            ' An index past the end of the list selects the first entry. With an empty list,
            ' nothing is selected and the controls below are still set up.
            If MySPIndex <= j Then
                ' j is the upper bound of whichever array filled the list, so it is the item count
                ' minus one.
                CBX_Index.SelectedIndex = MySPIndex
            ElseIf CBX_Index.Items.Count > 0 Then
                CBX_Index.SelectedIndex = 0
            End If
            EnableGRBoxes(False)

            ' TXT_X gets the wall's X plus W; for example, X = 2 and W = 0.5 give 2.5. The step is
            ' skipped when the support's wall index is below 0.
            If MySP.WallIndex >= 0 Then TXT_X.Text = CStr(Project3D.DesignSections(nSection).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nSection).Staging(MySP.WallIndex).MyWall.W)
            ' These settings come after EnableGRBoxes(False), so they take precedence. The
            ' lengths, index and angle are enabled, while the stiffness, slab load and unbraced
            ' inputs stay disabled.
            TXT_Lfix.Enabled = True
            TXT_Lfree.Enabled = True
            CBX_Index.Enabled = True
            CHK_NonLinear.Enabled = False
            TXT_Angle.Enabled = True
            TXT_LLslab.Enabled = False
            GRB_Unbraced.Enabled = False
            CHK_UserUnbraced.Checked = False
            CHK_UserUnbraced.Enabled = False

            TXT_LLslab.Enabled = False
            TXT_K.Enabled = False
            RBTN_EditSection.Enabled = True
            GRB_PrestressOptions.Enabled = True

            ' The fixed-length effectiveness panel is shown only when the section uses springs or
            ' FE.
            If Not (Project3D.DesignSections(nSection).UseSprings Or Project3D.DesignSections(nSection).UseFE()) Then
                PAN_Rfix.Visible = False
            Else
                PAN_Rfix.Visible = True
            End If
        Catch ex As Exception
        End Try
        ' The empty catch swallows any error in the block above and skips the rest of its
        ' settings, but these lines still run.
        CHK_AutoLength.Enabled = False
        GroupBox1.Enabled = False

        ' With a right wall, a support running between two distinct walls hides PAN_Rfix. One with
        ' either wall index unset, or with both indices on the same wall, shows it. This can
        ' override the visibility set inside the Try.
        If Project3D.DesignSections(nSection).UseSprings Or Project3D.DesignSections(nDesignSection).UseFE() Then
            If Project3D.DesignSections(nSection).UseRightWall Then
                If MySP.WallIndexEnd >= 0 And MySP.WallIndex >= 0 And MySP.WallIndex <> MySP.WallIndexEnd Then
                    PAN_Rfix.Visible = False
                Else
                    PAN_Rfix.Visible = True 'Note: Allows user to keep original values
                End If
            End If
        End If

        SLAB_EffectI.Enabled = False
        ' The moment-connection dropdown follows the slab setting, so both end up disabled.
        DRP_MomentConnect.Enabled = SLAB_EffectI.Enabled

        DisableNotApplicableItemsForTwoWalls(0, MySP)

        ' Stiffness options are shown when the section uses springs, or when the FE check on
        ' nDesignSection is true.
        PAN_StiffnessOptions.Visible = Project3D.DesignSections(nSection).UseSprings
        If Project3D.DesignSections(nDesignSection).UseFE Then PAN_StiffnessOptions.Visible = True
    End Sub
End Class
