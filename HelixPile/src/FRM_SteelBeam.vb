' Runs a modal dialog for choosing or typing a steel member section (rolled beam, channel, double
' beam, pipe or hollow section) and editing its properties. The constructor fills the section
' lists and copies the passed object into MyBM. UpdateStrutForm then pushes MyBM into the text
' boxes and radios, while the type radio handlers and EnableBeam decide which fields show.
' Database lookups and file loads replace MyBM and redraw the form, and each text box's Validated
' handler writes its checked value back into MyBM. When OK hides the form with a positive Fy,
' GetStrutFromForm reads every box into MyBM and the constructor returns it through S.
Imports System.ComponentModel
Imports System.IO
Public Class FRM_SteelBeam
    ''' <summary>
    ''' Working section shared by all handlers: lookups replace it wholesale, Validated handlers
    ''' update single properties, and GetStrutFromForm overwrites it from the text boxes once OK is
    ''' pressed.
    ''' </summary>
    Private MyBM As SteelBeam
    ''' <summary>
    ''' Set to True only by BTNOk_Click after Fy passes its check; the constructor assigns MyBM back
    ''' to its caller's argument only when this is True.
    ''' </summary>
    Public GetValues As Boolean

    ''' <summary>
    ''' Builds the form and runs it modally, so the code after ShowDialog handles the dialog's
    ''' result. The Enable flags hide the matching type choice, and EnableIsFlatB enables or
    ''' disables the orientation group.
    ''' </summary>
    Public Sub New(ByRef S As Object, ByRef EnableHS As Boolean, ByRef EnablePipes As Boolean, ByRef EnableH As Boolean, ByVal EnableIsFlatB As Boolean)
        ' Questa chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        MyBM = S
        'Add any initialization after the InitializeComponent() call.
        UpdateMyUnits(DesignSections(nDesignSection).MyInfo)
        UpdateBeamListFromDataBase(CBX_SteelSection, DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, False, True, ReadCanadianSteelMemberDatabase)
        ' The double-beam list is a copy of the single-beam list, so it can only be filled after
        ' the beam list has been loaded from the database.
        For i = 0 To CBX_SteelSection.Items.Count - 1
            CBX_SteelSectionDouble.Items.Add(CBX_SteelSection.Items(i).ToString)
        Next
        UpdatePipeListFromDB("~", CBX_Pipe, DesignSections(nDesignSection).SizeStandard)
        UpdateEUdesignations(Show_EuropeanBeamDimensions)
        UpdateHSSsecitonListFromDB(CBX_SectionsHSS, Project3D.GeneralInfo.UnitSystem, DesignSections(nDesignSection).SizeStandard)
        ' Runs after all lists are filled so the names it writes into the combo boxes can match
        ' loaded items. Checking a type radio here fires its CheckedChanged handler, which sets
        ' visibility and GroupBox3.Enabled; the flag-driven settings below come afterwards so they
        ' override those handlers.
        UpdateStrutForm(MyBM)
        GroupBox3.Enabled = EnableIsFlatB
        If EnableHS = False Then
            RB_HollowSection.Visible = False
            CBX_SectionsHSS.Visible = False
        End If
        If EnablePipes = False Then
            RB_IsPipe.Visible = False
            CBX_Pipe.Visible = False
            Label23.Visible = False
        End If
        If EnableH = False Then
            RB_IsBeam.Visible = False
            CBX_SteelSection.Visible = False
        End If
        ' Blocks until BTNOk_Click or BTNCancel_Click hides the form.
        ShowDialog()

        If GetValues = True Then
            ' Every text box is read again here, so typed values reach the result even if their
            ' Validated handler never ran.
            GetStrutFromForm(MyBM)
            S = MyBM
        End If
    End Sub

    ''' <summary>
    ''' Writes unit strings from the project information into the labels beside each field: all
    ''' eight length labels get UnitD, LAB_Cw gets UnitD followed by 6, and the inertia, modulus,
    ''' area, weight, Fy and E labels get their own units.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)
        Dim Usi As String = MyI.UnitI
        Dim UsSx As String = MyI.UnitSxx
        Dim UsA As String = MyI.UnitA
        Dim Usfy As String = MyI.UnitFy
        Dim usE As String = MyI.UnitE
        Dim usWDL As String = MyI.UnitWDL
        LAB_Cw.Text = MyI.UnitD & "6"
        LAB_E.Text = MyI.UnitE
        LAB_A1.Text = UsA
        LAB_L1.Text = MyI.UnitD
        LAB_L2.Text = MyI.UnitD
        LAB_L3.Text = MyI.UnitD
        LAB_L4.Text = MyI.UnitD
        LAB_L5.Text = MyI.UnitD
        LAB_L6.Text = MyI.UnitD
        LAB_L7.Text = MyI.UnitD
        LAB_L8.Text = MyI.UnitD
        LAB_I1.Text = Usi
        LAB_I2.Text = Usi
        LAB_I3.Text = Usi
        LAB_Sx1.Text = UsSx
        LAB_Sx2.Text = UsSx
        LAB_Sx3.Text = UsSx
        LAB_Sx4.Text = UsSx
        LAB_W.Text = usWDL
        LAB_Fy.Text = Usfy
        LAB_E.Text = usE
    End Sub

    ''' <summary>
    ''' Copies every text box into BM by assigning the Text strings directly, then derives the type
    ''' code and orientation from the radios. TXT_Tw feeds both tw and tP because one box serves as
    ''' web and pipe wall thickness.
    ''' </summary>
    Private Sub GetStrutFromForm(ByRef BM As SteelBeam)
        BM.A = TXT_Afix.Text
        BM.bf = TXT_Bf.Text
        BM.D = TXT_D.Text
        BM.E = TXT_E.Text
        ' An E of zero falls back to Steel(0).E.
        If BM.E = 0 Then
            BM.E = Steel(0).E
        End If
        BM.Fy = TXT_Fy.Text
        BM.Ixx = TXT_Ixx.Text
        BM.Iyy = TXT_Iyy.Text
        BM.k = TXT_k.Text
        BM.Sxx = TXT_Sxx.Text
        BM.Syy = TXT_Syy.Text
        BM.tw = TXT_Tw.Text
        BM.tP = TXT_Tw.Text
        BM.tf = TXT_tf.Text
        BM.rX = TXT_rX.Text
        BM.rY = TXT_rY.Text
        BM.J = TXT_J.Text
        BM.W = TXT_W.Text
        BM.Cw = TXT_Cw.Text
        BM.Zxx = TXT_Zxx.Text
        BM.Zyy = TXT_Zyy.Text
        BM.rT = TXT_rT.Text
        ' Type codes follow the checked radio: beam 0, channel 3 (a beam with CHK_isChannel
        ' ticked), pipe 1, hollow section 2, double beam 10. The checks run in that order, so the
        ' last match wins; with none checked BM.Type keeps its previous value.
        If RB_IsBeam.Checked = True Then
            BM.Type = 0
            BM.tw = TXT_Tw.Text
            If CHK_isChannel.Checked = True Then
                BM.Type = 3
            End If
        End If
        If RB_IsPipe.Checked = True Then
            BM.Type = 1
            BM.tP = TXT_Tw.Text
        End If
        If RB_HollowSection.Checked = True Then
            BM.Type = 2
        End If
        If RB_DoubleBeam.Checked = True Then
            BM.Type = 10
        End If
        ' Rotation is 0 only when not flat and vertical is checked; flat or a custom choice gives 90.
        ' TXT_AngleB is not read.
        If RB_IsFlat.Checked = True Then
            BM.IsFlat = True
        Else
            BM.IsFlat = False
        End If
        BM.Rotation = If(RB_IsVertical.Checked AndAlso Not BM.IsFlat, 0.0, 90.0)
    End Sub

    ''' <summary>
    ''' Reverse of GetStrutFromForm: writes BM into the text boxes, then picks the type radio,
    ''' enabled fields, rotation choice and combo texts from BM.Type, IsCustom, IsFlat, Rotation and
    ''' UserDefinedProperties. Setting a radio's Checked fires its CheckedChanged handler, which
    ''' calls EnableBeam too, so the explicit EnableBeam calls here and the later IsCustom branch
    ''' decide the final state.
    ''' </summary>
    Private Sub UpdateStrutForm(ByRef BM As SteelBeam)
        TXT_Afix.Text = BM.A
        TXT_Bf.Text = BM.bf
        TXT_D.Text = BM.D
        TXT_E.Text = BM.E
        TXT_Fy.Text = BM.Fy
        TXT_Ixx.Text = BM.Ixx
        TXT_Iyy.Text = BM.Iyy
        TXT_k.Text = BM.k
        TXT_Sxx.Text = BM.Sxx
        TXT_Syy.Text = BM.Syy
        TXT_Tw.Text = BM.tw
        TXT_tf.Text = BM.tf
        TXT_rX.Text = BM.rX
        TXT_rY.Text = BM.rY
        TXT_J.Text = BM.J
        TXT_W.Text = BM.W
        TXT_Cw.Text = BM.Cw
        TXT_Zxx.Text = BM.Zxx
        TXT_Zyy.Text = BM.Zyy
        TXT_rT.Text = BM.rT
        ' Types 0 and 3 both use the single-beam list; a failure to set the combo text is shown as
        ' a message and the rest of the update continues.
        If BM.Type = 0 Or BM.Type = 3 Then
            Try
                CBX_SteelSection.Text = BM.Section
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            RB_IsBeam.Checked = True
            EnableBeam(True, False, False)
            TXT_Tw.Text = BM.tw
            LabelTw.Text = "tW"
        End If
        If BM.Type = 10 Then
            Try
                CBX_SteelSectionDouble.Text = BM.Section
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            RB_DoubleBeam.Checked = True
            EnableBeam(True, False, False, True)
            TXT_Tw.Text = BM.tw
            LabelTw.Text = "tW"
        End If
        ' This class only ever sets CHK_isChannel to True; no branch here clears it for other
        ' types.
        If BM.Type = 3 Then
            CHK_isChannel.Checked = True
        End If
        ' Pipes show the wall thickness tP in the shared thickness box and relabel it tP.
        If BM.Type = 1 Then
            CBX_Pipe.Text = BM.Section
            RB_IsPipe.Checked = True
            EnableBeam(False, True, False)
            LabelTw.Text = "tP"
            TXT_Tw.Text = BM.tP
        End If
        ' Hollow sections also read their thickness from tP but keep the tW label.
        If BM.Type = 2 Then
            CBX_Pipe.Text = BM.Section
            RB_HollowSection.Checked = True
            EnableBeam(False, False, True)
            LabelTw.Text = "tW"
            TXT_Tw.Text = BM.tP
        End If
        ' Custom sections enable beam and pipe fields together but lock both lists, so values can
        ' only be typed.
        If BM.IsCustom = True Then
            EnableBeam(True, True, False)
            CBX_SteelSection.Enabled = False
            CBX_Pipe.Enabled = False
            LabelTw.Text = "tW"
        End If
        ' IsFlat wins and forces 90 into a locked box; otherwise 0 selects vertical with the box
        ' locked, and any other value, for example 45, selects the custom option and leaves the
        ' box editable.
        TXT_AngleB.Text = BM.Rotation
        If BM.IsFlat Then
            RB_IsFlat.Checked = True
            TXT_AngleB.Enabled = False
            TXT_AngleB.Text = 90
        ElseIf BM.Rotation = 0.0 Then
            RB_IsVertical.Checked = True
            TXT_AngleB.Enabled = False
        Else
            RB_RotateCustom.Checked = True
            TXT_AngleB.Enabled = True
        End If

        ' When properties are not user defined, the designation DES is written into all three
        ' lists at once, whichever type is active.
        If BM.UserDefinedProperties = True Then
            'mantain last specification in the property box
        Else
            CBX_SectionsHSS.Text = BM.DES
            CBX_Pipe.Text = BM.DES
            CBX_SteelSection.Text = BM.DES
        End If


    End Sub


    ''' <summary>
    ''' Also runs when the radio was already checked, where CheckedChanged does not fire, so a click
    ''' always reapplies the beam layout.
    ''' </summary>
    Private Sub RB_IsBeam_Clicked(sender As Object, e As EventArgs) Handles RB_IsBeam.Click
        RB_IsBeam.Checked = True
        If RB_IsBeam.Checked = True Then
            EnableBeam(True, False, False)
            LabelTw.Text = "tw"
        End If
    End Sub
    ''' <summary>
    ''' Same as the beam click handler, for pipes: a click on an already checked radio still
    ''' reapplies the pipe layout and the tP label.
    ''' </summary>
    Private Sub RB_IsPipe_Clicked(sender As Object, e As EventArgs) Handles RB_IsPipe.Click
        RB_IsPipe.Checked = True
        If RB_IsPipe.Checked = True Then
            EnableBeam(False, True, False)
            LabelTw.Text = "tP"
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the type-specific fields; flange width, k, rT, flange thickness and Cw belong
    ''' to beams. Hollow sections reuse the flange width field, so it is switched back on when
    ''' BoolHSS is True even though BoolBeam is False. The double-beam list is disabled on every
    ''' call and enabled only for IsDoubleBeam, which also locks the single-beam list.
    ''' </summary>
    Private Sub EnableBeam(ByVal BoolBeam As Boolean, ByVal BoolPipe As Boolean, ByRef BoolHSS As Boolean, Optional IsDoubleBeam As Boolean = False)
        CBX_SteelSection.Enabled = BoolBeam
        CBX_Pipe.Enabled = BoolPipe
        CBX_SectionsHSS.Visible = BoolHSS
        CBX_SteelSectionDouble.Enabled = False
        If IsDoubleBeam = True Then
            CBX_SteelSectionDouble.Enabled = True
            CBX_SteelSection.Enabled = False
        End If
        TXT_Bf.Enabled = BoolBeam
        TXT_Bf.Visible = BoolBeam
        D_bf.Visible = BoolBeam
        LAB_L2.Visible = BoolBeam
        If BoolHSS = True Then
            TXT_Bf.Enabled = BoolHSS
            TXT_Bf.Visible = BoolHSS
            D_bf.Visible = BoolHSS
            LAB_L2.Visible = BoolHSS
        End If
        TXT_k.Enabled = BoolBeam
        TXT_k.Visible = BoolBeam
        Label30.Visible = BoolBeam
        LAB_L5.Visible = BoolBeam
        TXT_rT.Enabled = BoolBeam
        TXT_rT.Visible = BoolBeam
        D_rT.Visible = BoolBeam
        LAB_L8.Visible = BoolBeam
        TXT_tf.Enabled = BoolBeam
        TXT_tf.Visible = BoolBeam
        TXT_tfLab.Visible = BoolBeam
        LAB_L3.Visible = BoolBeam
        TXT_Cw.Enabled = BoolBeam
        TXT_Cw.Visible = BoolBeam
        D_Cw.Visible = BoolBeam
        LAB_Cw.Visible = BoolBeam
    End Sub

    ''' <summary>
    ''' Asks before discarding results when the global IsCalculated is set, in Italian when
    ''' LangNumber is 1 and in English otherwise. OK clears the global flag and each stage flag of
    ''' the current design section and returns True; Cancel, or no results to lose, returns False
    ''' and changes nothing.
    ''' </summary>
    Private Function MSG_ResetCalculation(ByRef IsCalced As Boolean) As Boolean
        Dim val As Integer
        Dim IsDoubled As Boolean = False
        If IsCalculated Then
            If LangNumber = 1 Then
                Dim txt As String
                txt = "Questa azione cancellerà i risultati dell' analisi precedente." & vbNewLine
                txt = txt & "Si desidera procedere?"
                Beep()
                val = MsgBox(txt, MsgBoxStyle.OkCancel, "DeepEX: Avviso")
            Else
                Dim txt As String = "This action will reset project results." & vbNewLine & "Do you want to proceed?"
                Beep()
                val = MsgBox(txt, MsgBoxStyle.OkCancel, "DEEP: WARNING")
            End If

            If val = vbOK Then
                IsDoubled = True
                Dim p As Integer
                IsCalculated = False
                For p = 0 To DesignSections(nDesignSection).Stages.Count - 1
                    DesignSections(nDesignSection).Stages(p).IsCalculated = False
                Next
            End If
        Else
            IsDoubled = False
        End If
        Return IsDoubled
    End Function

    ''' <summary>
    ''' Rejects empty, non-numeric and negative text, such as -0.4. Zero passes.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        Dim value As Boolean
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        Else
            value = IsNumeric(CStr(sender.Text))
            If value = False Then
                Throw New Exception("Enter a numeric value")
            Else
                If value = True Then
                    If CDbl(sender.Text) < 0 Then
                        Throw New Exception("Enter a positive value")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lenient counterpart of ValidatePositiveNumber: an empty box is filled with 0 instead of
    ''' rejected, and negative numbers pass; only non-numeric text throws.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        Dim value As Boolean
        If sender.Text.Length = 0 Then
            sender.text = "0"
        Else
            value = IsNumeric(CStr(sender.Text))
            If value = False Then
                Throw New Exception("Enter a numeric value")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only after the Validating step accepted the text: clears the error mark and stores the
    ''' value in MyBM.A.
    ''' </summary>
    Private Sub TXT_Afree_Validated(sender As Object, e As EventArgs)
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        MyBM.A = sender.Text
    End Sub

    ''' <summary>
    ''' Every Validating handler here follows this pattern: a rejected value sets e.Cancel, which
    ''' keeps focus in the box, and ErrorProvider1 shows the exception message beside it.
    ''' </summary>
    Private Sub TXT_Afree_Validating(sender As Object, e As CancelEventArgs)
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For a pipe, a wall thickness of more than half the new diameter is reset to 0 in MyBM: with
    ''' D 10 and tP 6, 10 is less than 12 so tP becomes 0.
    ''' </summary>
    Private Sub TXT_D_Validated(sender As Object, e As EventArgs) Handles TXT_D.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        MyBM.D = sender.Text
        If MyBM.Type = 1 Then
            If MyBM.D < 2 * MyBM.tP Then
                MyBM.tP = 0
            End If
        End If
    End Sub

    Private Sub TXT_D_Validating(sender As Object, e As CancelEventArgs) Handles TXT_D.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Fy_Validated(sender As Object, e As EventArgs) Handles TXT_Fy.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        MyBM.Fy = sender.Text
    End Sub

    ''' <summary>
    ''' Zero passes here but is refused later by BTNOk_Click.
    ''' </summary>
    Private Sub TXT_Fy_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Fy.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_E_Validated(sender As Object, e As EventArgs) Handles TXT_E.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.E = sender.Text
    End Sub

    ''' <summary>
    ''' E is checked like the other properties, so 0 is accepted here and is replaced by Steel(0).E
    ''' only when GetStrutFromForm runs.
    ''' </summary>
    Private Sub TXT_E_Validating(sender As Object, e As CancelEventArgs) Handles TXT_E.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Ixx_Validated(sender As Object, e As EventArgs) Handles TXT_Ixx.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Ixx = sender.Text
    End Sub

    Private Sub TXT_Ixx_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Ixx.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Iyy_Validated(sender As Object, e As EventArgs) Handles TXT_Iyy.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Iyy = sender.Text
    End Sub

    Private Sub TXT_Iyy_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Iyy.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_k_Validated(sender As Object, e As EventArgs) Handles TXT_k.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.k = sender.Text
    End Sub

    Private Sub TXT_k_Validating(sender As Object, e As CancelEventArgs) Handles TXT_k.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Sxx_Validated(sender As Object, e As EventArgs) Handles TXT_Sxx.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Sxx = sender.Text
    End Sub

    Private Sub TXT_Sxx_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Sxx.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Syy_Validated(sender As Object, e As EventArgs) Handles TXT_Syy.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Syy = sender.Text
    End Sub

    Private Sub TXT_Syy_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Syy.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_tf_Validated(sender As Object, e As EventArgs) Handles TXT_tf.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.tf = sender.Text
    End Sub

    Private Sub TXT_tf_Validating(sender As Object, e As CancelEventArgs) Handles TXT_tf.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' One box holds both web and pipe wall thickness, so both properties get the value whatever
    ''' the current type.
    ''' </summary>
    Private Sub TXT_tW_Validated(sender As Object, e As EventArgs) Handles TXT_Tw.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.tw = sender.Text
        MyBM.tP = sender.Text
    End Sub

    Private Sub TXT_tW_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Tw.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Zxx_Validated(sender As Object, e As EventArgs) Handles TXT_Zxx.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Zxx = sender.Text
    End Sub

    Private Sub TXT_Zxx_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Zxx.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Zyy_Validated(sender As Object, e As EventArgs) Handles TXT_Zyy.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.Zyy = sender.Text
    End Sub

    Private Sub TXT_Zyy_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Zyy.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_J_Validated(sender As Object, e As EventArgs) Handles TXT_J.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.J = sender.Text
    End Sub

    Private Sub TXT_J_Validating(sender As Object, e As CancelEventArgs) Handles TXT_J.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_W_Validated(sender As Object, e As EventArgs) Handles TXT_W.Validated
        ErrorProvider1.SetError(sender, "")
        MyBM.W = sender.Text
    End Sub

    Private Sub TXT_W_Validating(sender As Object, e As CancelEventArgs) Handles TXT_W.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' A comma strips commas from the current text, upper-cases it and swallows the key, so w12
    ''' followed by a comma becomes W12. Enter looks up the upper-cased designation as a single
    ''' beam; other keys pass through and the upper-cased copy is discarded.
    ''' </summary>
    Private Sub CBX_SteelSection_keypressed(Sender As Object, e As KeyPressEventArgs) Handles CBX_SteelSection.KeyPress
        Dim Str As String
        Str = Sender.text
        Str = Str.ToUpper
        If e.KeyChar = "," Then
            Str = Str.Replace(",", "")
            Sender.Text = Str
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Cr Then
            ''section enter
            MyBM.Section = Str
            CBX_SteelSection.Text = Str
            Call BeamSectionEnterNew(Str)
        Else
            Str = Str
        End If
    End Sub

    ''' <summary>
    ''' Replaces MyBM with the database section named Beamdesignation, keeping the user's E, Fy and
    ''' IsFlat, and sets Section to the database designation DES. With IsDouble the section goes
    ''' through DoubleHBoxCalculator and is stored as type 10. If the lookup returns False, MyBM and
    ''' the form stay as they were.
    ''' </summary>
    Private Sub BeamSectionEnterNew(ByVal Beamdesignation As String, Optional IsDouble As Boolean = False)
        Dim SS As New SteelBeam
        Dim E, Fy As Double
        Dim Flat As Boolean
        Dim SType As Integer
        If GetSteelBeamFromDataBaseNew(Beamdesignation, SS, ReadMetricSteelMemberDatabase,
Project3D.GeneralInfo.UnitSystem, True) Then
            If IsDouble Then
                SS = DoubleHBoxCalculator.CalculateDoubleHBoxSection(SS, True)
                SType = 10
                SS.Type = 10
            End If
            ' E, Fy and IsFlat are saved before MyBM is replaced, because assigning SS would
            ' otherwise overwrite them.
            E = MyBM.E
            Fy = MyBM.Fy
            Flat = MyBM.IsFlat
            ' Read from SS after the double conversion, so a double beam keeps type 10.
            SType = SS.Type
            MyBM = SS
            MyBM.Section = MyBM.DES
            MyBM.E = E
            MyBM.Fy = Fy
            MyBM.IsFlat = Flat
            MyBM.Type = SType
            UpdateStrutForm(MyBM)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds MyBM as a non-custom pipe of diameter D1 and wall T1, with equal properties about
    ''' both axes, every value rounded to RoundDX places and Cw fixed at 1, then refreshes the form.
    ''' </summary>
    Sub UpdateMyPipeProp(ByVal D1 As Double, ByVal T1 As Double)
        MyBM.Type = 1
        MyBM.IsCustom = False
        MyBM.D = D1
        MyBM.tP = T1
        MyBM.tw = T1
        MyBM.Ixx = PipeI(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.Iyy = MyBM.Ixx
        MyBM.Sxx = PipeSxx(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.Syy = MyBM.Sxx
        MyBM.A = PipeA(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.rX = Math.Round(Radius_Gyration(MyBM.Ixx, MyBM.A), 2)
        MyBM.rY = Math.Round(Radius_Gyration(MyBM.Iyy, MyBM.A), 2)
        MyBM.Zxx = PipeZ(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.Zyy = PipeZ(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.J = PipeJ(D1, T1, Project3D.GeneralInfo.RoundDX)
        MyBM.Cw = 1
        ' Weight is A times 490 divided by 144 before any unit change; A of 10 gives about 34.03.
        MyBM.W = MyBM.A / 144.0 * 490.0
        Dim U As Integer = DesignSections(nDesignSection).MyInfo.UnitSystem
        ' Unit systems 2 and above divide W by the W factor of UnitConvert(U - 1) and round it to
        ' that entry's rW digits; lower systems keep the raw value.
        If U >= 2 Then
            MyBM.W *= (1 / UnitConvert(U - 1).W)
            MyBM.W = Math.Round(MyBM.W, UnitConvert(U - 1).rW)
        End If
        Call UpdateStrutForm(MyBM)
    End Sub

    ''' <summary>
    ''' Applies the typed designation for the pipe or single-beam choice only; hollow and double
    ''' sections are applied through their own lists. Any exception from the lookups is discarded.
    ''' </summary>
    Private Sub BTN_ApplySection_Click(sender As Object, e As EventArgs) Handles BTN_ApplySection.Click
        Dim Str As String = Nothing
        Try
            If RB_IsPipe.Checked = True Then
                Str = CBX_Pipe.Text
                Call PipeSectionEnter(Str)
            End If
            If RB_IsBeam.Checked = True Then
                Str = CBX_SteelSection.Text
                Call BeamSectionEnterNew(Str)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' For pipes only, recomputes area, inertias and section moduli from the typed diameter and
    ''' thickness without touching MyBM; if either box fails to convert, both values become 0.
    ''' </summary>
    Private Sub BTN_Recalculate_Click(sender As Object, e As EventArgs) Handles BTN_Recalculate.Click
        Dim D, TH As Double
        If RB_IsPipe.Checked = True Then
            Try
                D = CDbl(TXT_D.Text)
                TH = CDbl(TXT_Tw.Text)
            Catch ex As Exception
                D = 0.0
                TH = 0.0
            End Try
            Dim FY As Double
            Try
                FY = CDbl(TXT_Fy.Text)
            Catch ex As Exception
            End Try
            TXT_Afix.Text = PipeA(D, TH, Project3D.GeneralInfo.RoundDX)
            TXT_Ixx.Text = PipeI(D, TH, Project3D.GeneralInfo.RoundDX)
            TXT_Iyy.Text = PipeI(D, TH, Project3D.GeneralInfo.RoundDX)
            TXT_Sxx.Text = PipeSxx(D, TH, Project3D.GeneralInfo.RoundDX)
            ' A pipe has the same section modulus about both axes, so the Syy box copies Sxx.
            TXT_Syy.Text = TXT_Sxx.Text
        End If
    End Sub

    ''' <summary>
    ''' Hide rather than Close lets ShowDialog return in the constructor with the controls still
    ''' available to GetStrutFromForm.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Fy must be greater than zero. Non-numeric text is treated as not specified.
        If Not IsNumeric(TXT_Fy.Text) OrElse CDbl(TXT_Fy.Text) <= 0.0 Then
            MsgBox("Yield strength of steel not specified.", MsgBoxStyle.OkOnly, MyProgName & ": Warning")
            TXT_Fy.Focus()
            Exit Sub
        End If
        GetValues = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Leaves GetValues False, so the constructor skips copying values back.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub RB_RotateCustom_CheckedChanged(ByVal sender As Object, e As EventArgs) Handles RB_RotateCustom.CheckedChanged

    End Sub

    Private Sub RB_IsVertical_CheckedChanged(sender As Object, e As EventArgs) Handles RB_IsVertical.CheckedChanged

    End Sub

    Private Sub RB_IsFlat_CheckedChanged(sender As Object, e As EventArgs) Handles RB_IsFlat.CheckedChanged

    End Sub


    ''' <summary>
    ''' Manual editing switches the property group and the E box on or off together.
    ''' </summary>
    Private Sub CHK_ManualEdit_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ManualEdit.CheckedChanged
        If sender.Checked = True Then
            EfgGroupBox4.Enabled = True
        Else
            EfgGroupBox4.Enabled = False
        End If
        TXT_E.Enabled = EfgGroupBox4.Enabled
    End Sub


    ''' <summary>
    ''' Relabels the property captions with symbols such as h, Wel.y and Wpl.y when ShowEUdim is
    ''' True; False leaves the designer captions untouched.
    ''' </summary>
    Private Sub UpdateEUdesignations(ByRef ShowEUdim As Boolean)
        If ShowEUdim = True Then
            D_D.Text = "h"
            D_bf.Text = "b"
            D_Cw.Text = "Iw"
            D_Ixx.Text = "Iy"
            D_Iyy.Text = "Iz"
            D_j.Text = "It"
            D_rx.Text = "iy"
            D_ry.Text = "iz"
            D_rT.Text = "it"
            D_Sxx.Text = "Wel.y"
            D_Syy.Text = "Wel.z"
            D_Zxx.Text = "Wpl.y"
            D_Zyy.Text = "Wpl.z"
        End If
    End Sub

    ''' <summary>
    ''' Delegates caption translation for this form to MOD_Localization.
    ''' </summary>
    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub


    ''' <summary>
    ''' Loads the chosen hollow section, carrying over the current E and Fy, and on success makes it
    ''' MyBM with both Section and DES set to the list text. The lookup uses the size standard of
    ''' DesignSections(0), and errors are ignored.
    ''' </summary>
    Private Sub CBX_HSS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SectionsHSS.SelectedValueChanged
        Dim i As Integer
        Try
            Dim Str As String = CBX_SectionsHSS.SelectedItem
            If i >= 0 Then
                Dim BeamOut As SteelBeam
                BeamOut.E = MyBM.E
                BeamOut.Fy = MyBM.Fy
                If HSS_Beam_FromDataBase(Str, BeamOut, DesignSections(0).SizeStandard, Project3D.GeneralInfo.UnitSystem) Then
                    MyBM = BeamOut
                    MyBM.Section = Str
                    MyBM.DES = Str
                    Call UpdateStrutForm(MyBM)
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Same comma and Enter handling as the beam list, for hollow sections; on Enter the form is
    ''' refreshed from the loaded section, with E and Fy carried over, before it becomes MyBM.
    ''' </summary>
    Private Sub CBX_HSS_keypressed(Sender As Object, e As KeyPressEventArgs) Handles CBX_SectionsHSS.KeyPress
        Dim Str As String
        Str = Sender.text
        Str = Str.ToUpper
        If e.KeyChar = "," Then
            Str = Str.Replace(",", "")
            Sender.Text = Str
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Cr Then
            ''section enter
            MyBM.Section = Str
            CBX_Pipe.Text = Str
            Dim BeamOut As SteelBeam
            BeamOut.E = MyBM.E
            BeamOut.Fy = MyBM.Fy
            If HSS_Beam_FromDataBase(Str, BeamOut, DesignSections(0).SizeStandard, Project3D.GeneralInfo.UnitSystem) Then
                Call UpdateStrutForm(BeamOut)
                MyBM = BeamOut
            End If
        Else
            Str = Str
        End If

    End Sub


    ''' <summary>
    ''' The output file is overwritten. File number 189 is closed first in case it was left open,
    ''' and write failures are reported to the user.
    ''' </summary>
    Private Sub tplSaveAs_Click(sender As Object, e As EventArgs) Handles BTN_DataBaseSave.Click
        Dim Str As String
        Dim SaveFile As New SaveFileDialog()
        SaveFile.Filter = "DeepEX steel beam section data (*.DEEPSC)""|*.DEEPSC"
        SaveFile.FilterIndex = 0
        SaveFile.AddExtension = True
        ' The suggested file name is the current designation.
        SaveFile.FileName = MyBM.DES
        SaveFile.InitialDirectory = ModMain.ParentDirectory & "TXTdata\StrutDatabase"
        Dim val As DialogResult = SaveFile.ShowDialog()
        If val = DialogResult.OK Then
            Dim h As Integer = 189
            Try
                ' The section is turned into one text line before the file is opened, so an error
                ' there leaves any existing file untouched.
                Str = SteelBeamToDatabase(MyBM, MyVersion, Project3D.GeneralInfo, "~")
                FileClose(h)
                FileOpen(h, SaveFile.FileName, OpenMode.Output)
                PrintLine(h, Str)
                FileClose(h)
            Catch ex As Exception
                FileClose(h)
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, MyProgName & ": Warning")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Loads a section file into MyBM and refreshes the form; success or failure is reported in
    ''' Italian for LangNumber 1 and in English otherwise.
    ''' </summary>
    Private Sub tplLoad_Click(sender As Object, e As EventArgs) Handles BTN_DataBase.Click
        Dim OpenFile As New OpenFileDialog()
        OpenFile.Filter = "DeepEX steel section section data (*.DEEPSC)""|*.DEEPSC"
        OpenFile.FilterIndex = 0
        OpenFile.AddExtension = True
        OpenFile.InitialDirectory = Application.StartupPath
        ' Only this second assignment of InitialDirectory takes effect.
        OpenFile.InitialDirectory = ModMain.ParentDirectory & "TXTdata\StrutDatabase"
        Dim val As DialogResult = OpenFile.ShowDialog()
        If val = DialogResult.OK And File.Exists(OpenFile.FileName) Then
            ' From here any runtime error moves on to the next statement; an error while reading
            ' or parsing leaves ok False, so the failure message is shown.
            On Error Resume Next
            Dim ff As String
            ff = FileToString(OpenFile.FileName, 189)
            ' Closes file number 189, the number passed to FileToString.
            FileClose(189)
            Dim ok As Boolean = SteelBeamFromDatabase(ff, MyBM, Project3D.GeneralInfo, "~")
            If ok = True Then
                If LangNumber <> 1 Then
                    MsgBox("Section added from database", MsgBoxStyle.OkOnly, MyProgName & ": Note")
                Else
                    MsgBox("Sectione importato correttamente", MsgBoxStyle.OkOnly, MyProgName & ": Conferma Importazione")
                End If
                UpdateStrutForm(MyBM)
            Else
                If LangNumber <> 1 Then
                    MsgBox("Section could not be added from database", MsgBoxStyle.OkOnly, MyProgName & ": Note")
                Else
                    MsgBox("Sectione no importato correttamente", MsgBoxStyle.OkOnly, MyProgName & ": No Importazione")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The beam layout also shows the orientation group and picture; unchecking only hides this
    ''' radio's own list, leaving the layout to the newly checked radio's handler.
    ''' </summary>
    Private Sub RB_IsBeam_CheckedChanged(sender As Object, e As EventArgs) Handles RB_IsBeam.CheckedChanged
        If RB_IsBeam.Checked = True Then
            EnableBeam(True, False, False)
            LabelTw.Text = "tw"
            GroupBox3.Visible = True
            GroupBox3.Enabled = True
            PictureBox1.Visible = True
        End If
        CBX_SteelSection.Visible = RB_IsBeam.Checked
    End Sub

    ''' <summary>
    ''' Pipes have no orientation choice, so the orientation group and picture are hidden and
    ''' disabled.
    ''' </summary>
    Private Sub RB_IsPipe_CheckedChanged(sender As Object, e As EventArgs) Handles RB_IsPipe.CheckedChanged
        If RB_IsPipe.Checked = True Then
            EnableBeam(False, True, False)
            LabelTw.Text = "tP"
            GroupBox3.Visible = False
            GroupBox3.Enabled = False
            PictureBox1.Visible = False
        End If
        CBX_Pipe.Visible = RB_IsPipe.Checked
        Label23.Visible = RB_IsPipe.Checked
    End Sub

    ''' <summary>
    ''' Hollow sections also hide the orientation group; EnableBeam shows their list through
    ''' BoolHSS.
    ''' </summary>
    Private Sub RB_HollowSection_CheckedChanged(sender As Object, e As EventArgs) Handles RB_HollowSection.CheckedChanged
        If RB_HollowSection.Checked = True Then
            EnableBeam(False, False, True)
            LabelTw.Text = "tw"
            GroupBox3.Visible = False
            GroupBox3.Enabled = False
            PictureBox1.Visible = False
        End If
        CBX_SectionsHSS.Visible = RB_HollowSection.Checked
    End Sub

    ''' <summary>
    ''' A double beam reuses the beam layout but makes CBX_SteelSectionDouble the active list.
    ''' </summary>
    Private Sub RB_DoubleBeam_CheckedChanged(sender As Object, e As EventArgs) Handles RB_DoubleBeam.CheckedChanged
        If RB_DoubleBeam.Checked = True Then
            EnableBeam(True, False, False, True)
            LabelTw.Text = "tw"
            GroupBox3.Visible = True
            GroupBox3.Enabled = True
            PictureBox1.Visible = True
        End If
        CBX_SteelSectionDouble.Visible = RB_DoubleBeam.Checked
    End Sub


    Private Sub CBX_SteelSection_RegionChanged(sender As Object, e As EventArgs) Handles CBX_SteelSection.RegionChanged

    End Sub
    ''' <summary>
    ''' SelectionChangeCommitted fires only when the user picks an item, not when UpdateStrutForm
    ''' writes Text, so refreshing the form does not start another lookup.
    ''' </summary>
    Private Sub CBX_SteelSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SteelSection.SelectionChangeCommitted
        Try
            Dim s As String = CBX_SteelSection.SelectedItem
            Call BeamSectionEnterNew(s)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' A Nothing item, as when the selection is cleared, is ignored.
    ''' </summary>
    Private Sub CBX_Pipe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Pipe.SelectedIndexChanged
        Dim s As String = CBX_Pipe.SelectedItem
        If Not s Is Nothing Then
            Call PipeSectionEnter(s)
        End If
    End Sub

    ''' <summary>
    ''' Pipe-list version of the comma and Enter handling.
    ''' </summary>
    Private Sub CBX_Pipe_keypressed(Sender As Object, e As KeyPressEventArgs) Handles CBX_Pipe.KeyPress
        Dim Str As String
        Str = Sender.text
        Str = Str.ToUpper
        If e.KeyChar = "," Then
            Str = Str.Replace(",", "")
            Sender.Text = Str
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Cr Then
            ''section enter
            MyBM.Section = Str
            CBX_Pipe.Text = Str
            Call PipeSectionEnter(Str)
        Else
            Str = Str
        End If
    End Sub
    ''' <summary>
    ''' Parses a pipe designation and computes its properties from diameter and wall thickness.
    ''' Accepted forms start with PM, CHS or PP, followed by diameter, X and thickness. A bad
    ''' number, a thickness above half the diameter or an unknown prefix jumps to SetDesignation,
    ''' which only records the text as Section and DES and leaves the other properties unchanged.
    ''' </summary>
    Private Sub PipeSectionEnter(ByVal PipeDesignation As String)
        'PMdxTth  pipe metric
        Dim D, TH As Double
        Dim Longi As Integer
        Dim LastChar As Integer
        Dim PipeType As String
        Dim Car As String
        Dim pipeName As String
        pipeName = PipeDesignation.ToUpper
        ' Appending CR LF gives the thickness a terminator to read up to and guarantees at least
        ' two characters, so the prefix read below cannot fail even for empty input.
        pipeName = pipeName.TrimEnd(" ") & ControlChars.Cr & ControlChars.Lf

        LastChar = pipeName.Length
        PipeType = pipeName.Chars(0) & pipeName.Chars(1)
        ' CHS shares this branch; its three-letter prefix moves the start position to 3.
        If StrComp(PipeType, "PM", vbTextCompare) = 0 Or pipeName.StartsWith("CHS") Then
            Longi = 2
            If pipeName.StartsWith("CHS") Then Longi = 3
            Car = GetTextToChar(pipeName, Longi, LastChar, "X", True)
            Try
                D = CDbl(Car)
            Catch ex As Exception
                GoTo SetDesignation
            End Try
            ' Moves past the diameter and the X: for PM100X5, Longi goes from 2 to 6, where the
            ' thickness starts.
            Longi += Len(Car) + 1

            Car = GetTextToChar(pipeName, Longi, LastChar, ControlChars.Cr & ControlChars.Lf, True)
            Try
                TH = CDbl(Car)
            Catch ex As Exception
                GoTo SetDesignation
            End Try

            ' A wall thicker than the radius, for example 100X60, cannot be a pipe, so the text is
            ' kept only as a designation.
            If TH > D / 2.0 Then GoTo SetDesignation

            MyBM.Section = PipeDesignation
            MyBM.DES = PipeDesignation
            ' Unit system 1 divides both sizes by 25.4, so 100 becomes about 3.94. Other systems
            ' divide by 10 and rescale by the ratio of Dx factors between entry 1 and the
            ' project's unit system.
            If DesignSections(nDesignSection).MyInfo.UnitSystem = 1 Then
                D /= 25.4
                TH /= 25.4
            Else
                D = D / 10.0 * UnitConvert(1).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
                TH = TH / 10.0 * UnitConvert(1).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
            End If

        ElseIf StrComp(PipeType, "PP", vbTextCompare) = 0 Then
            Longi = 2
            Car = GetTextToChar(pipeName, Longi, LastChar, "X", True)
            Try
                D = CDbl(Car)
            Catch ex As Exception
                GoTo SetDesignation
            End Try
            Longi += Len(Car) + 1
            Car = GetTextToChar(pipeName, Longi, LastChar, ControlChars.Cr & ControlChars.Lf, True)
            Try
                TH = CDbl(Car)
            Catch ex As Exception
                GoTo SetDesignation
            End Try
            If TH > D / 2 Then GoTo SetDesignation

            MyBM.Section = PipeDesignation
            MyBM.DES = PipeDesignation
            ' PP sizes are rescaled only for unit systems above 1, by the Dx ratio between entry 0
            ' and the project's unit system.
            If DesignSections(nDesignSection).MyInfo.UnitSystem > 1 Then
                D = D * UnitConvert(0).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
                TH = TH * UnitConvert(0).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
            End If
        Else
            GoTo SetDesignation
        End If
        MyBM.Type = 1
        MyBM.IsCustom = False
        MyBM.D = D
        MyBM.tP = TH

        MyBM.tw = TH
        MyBM.Ixx = PipeI(D, TH, Project3D.GeneralInfo.RoundIX)
        MyBM.Iyy = MyBM.Ixx
        MyBM.Sxx = PipeSxx(D, TH, Project3D.GeneralInfo.RoundSX)
        MyBM.Syy = MyBM.Sxx
        MyBM.A = PipeA(D, TH, Project3D.GeneralInfo.RoundA)
        MyBM.rX = Math.Round(Radius_Gyration(MyBM.Ixx, MyBM.A), Project3D.GeneralInfo.RoundDX)
        MyBM.rY = Math.Round(Radius_Gyration(MyBM.Iyy, MyBM.A), Project3D.GeneralInfo.RoundDX)
        MyBM.Zxx = PipeZ(D, TH, Project3D.GeneralInfo.RoundSX)
        MyBM.Zyy = PipeZ(D, TH, Project3D.GeneralInfo.RoundSX)
        MyBM.J = PipeJ(D, TH, Project3D.GeneralInfo.RoundIX)
        MyBM.Cw = 1
        ' Weight starts as A times 490 divided by 144; for unit systems 2 and above it is then
        ' scaled by the area and weight factor ratios.
        MyBM.W = MyBM.A / 144.0 * 490.0
        Dim U As Integer = DesignSections(nDesignSection).MyInfo.UnitSystem
        If U >= 2 Then   'convert from userunits to lb/ft whatever units are
            MyBM.W *= UnitConvert(GeneralInfo.UnitSystem - 1).A / UnitConvert(0).A
            MyBM.W *= UnitConvert(0).W / UnitConvert(DesignSections(nDesignSection).MyInfo.UnitSystem - 1).W
        End If

        Dim u1 As UnitConversion = DetermineUnitConvertor(UnitConvert(U - 1), UnitConvert(U - 1))

        ' For unit system 4, units are adjusted only when W does not round to zero at u1.rW
        ' digits; every other system always adjusts.
        If GeneralInfo.UnitSystem = 4 Then
            If Math.Round(MyBM.W, u1.rW) <> 0 Then
                Call ModifyUnits_SteelBeam(MyBM, u1, True)
            End If
        Else
            Call ModifyUnits_SteelBeam(MyBM, u1, True)
        End If
        Call UpdateStrutForm(MyBM)
' Reached on every path, including success, so Section and DES always end up as the text as typed,
' not the upper-cased copy parsed above.
SetDesignation:
        MyBM.Section = PipeDesignation
        MyBM.DES = PipeDesignation
    End Sub

    ''' <summary>
    ''' Same as the single-beam selection, but passes IsDouble so BeamSectionEnterNew builds the
    ''' double section.
    ''' </summary>
    Private Sub CBX_SteelSectionDouble_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SteelSectionDouble.SelectionChangeCommitted
        Try
            Dim s As String = CBX_SteelSectionDouble.SelectedItem
            Call BeamSectionEnterNew(s, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Takes valFy from FRM_SteelBeam_Mat and writes it into TXT_Fy only when positive; it reaches
    ''' MyBM when OK reads the text boxes. Errors are ignored.
    ''' </summary>
    Private Sub BTN_SelectFy_Click(sender As Object, e As EventArgs) Handles BTN_SelectFy.Click
        Try
            Dim FRM As New FRM_SteelBeam_Mat()
            If FRM.valFy > 0 Then
                TXT_Fy.Text = FRM.valFy
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
