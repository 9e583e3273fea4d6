' Validates the edits made in this form's concrete-section input controls and applies them to the
' section in MyC1 that is selected in LST_ConcreteSections. Most numeric text boxes come in pairs
' of handlers. The Validating handler checks the text with ValidateNumber and writes the value
' into the selected section. If anything throws, it cancels the focus change and shows the message
' through ErrorProvider1. The Validated handler then clears that error and calls
' ResetDetailedSection for the selected index so the detailed section and drawing follow the new
' data. The rebar combo boxes use the same split: Validating accepts only text that matches an
' existing list item, and Validated looks the bar up with RebarFrom and rounds its area to three
' decimals.
Imports MathNet.Numerics.Statistics

Imports System.Math
Imports System.ComponentModel


Partial Public Class FRM_ConcreteSectionsNew
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' An empty box is rewritten to "0", so the caller's CDbl succeeds and the field counts as
    ''' zero. Any other text that IsNumeric rejects raises an exception, and the calling Validating
    ''' handler shows its message in ErrorProvider1. Because sender is late bound, this works for
    ''' any control that has a Text property.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)

        If sender.Text.Length = 0 Then
            sender.Text = "0"
        ElseIf Not (IsNumeric(CStr(sender.Text))) Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub

    ''' <summary>
    ''' Runs only when TXT_Theta_Validating did not cancel, so Theta has already been stored;
    ''' rebuilding the detailed section makes it use the new angle.
    ''' </summary>
    Private Sub TXT_Theta_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Theta.Validated

        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With

    End Sub

    Private Sub TXT_Theta_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Theta.Validating
        Try
            ValidateNumber(sender)

            Dim NewTheta As Double = CDbl(sender.Text)
            Dim NewTheta1 As Double = CDbl(TXT_Theta.Text)

            ' Theta is typed in degrees and converted to radians before the cotangent is taken.
            ' For example, 45 gives cot 1.000 and 30 gives cot 1.732, which the label then shows.
            Dim NewThetaRAD As Double = NewTheta1 * PI / 180
            Dim TemptCot_th As Double = 1 / Tan(NewThetaRAD)

            Lbl_cot_theta.Text = "= " & Round(TemptCot_th, 3)

            ' The limit comes from the concrete code of DesignSections(0), not from the selected
            ' section. Both sides are rounded to three decimals, so values that display the same
            ' do not warn. The warning is only a message box, and the angle is still stored below.
            If Round(TemptCot_th, 3) > Round(ConcreteCodes(DesignSections(0).ConcCodeIndex).cot_th, 3) Then
                MsgBox(lstr(99) & vbCrLf & " Value= " & Round(TemptCot_th, 3) & "> max: " & Round(ConcreteCodes(DesignSections(0).ConcCodeIndex).cot_th, 3), 0, lstr(20))
            End If

            MyC1(LST_ConcreteSections.SelectedIndex).Theta = NewTheta1

        Catch ex As Exception
            ' Cancelling keeps focus in the box until it holds a number, so the Validated handler
            ' and its section rebuild do not run on bad input.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' There is no Validating handler for the name, so any text is accepted. The list entry is
    ''' replaced so that LST_ConcreteSections shows the new name. Any failure, such as having no
    ''' selection, is silently ignored.
    ''' </summary>
    Private Sub TXT_Name_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        Try
            ErrorProvider1.SetError(sender, "")
            MyC1(LST_ConcreteSections.SelectedIndex).Name = CType(sender.Text, String)
            LST_ConcreteSections.Items.Item(LST_ConcreteSections.SelectedIndex) = sender.Text
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both TXT_D and TXT_Din, because both only need the error cleared and the
    ''' section rebuilt.
    ''' </summary>
    Private Sub TXT_D_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Din.Validated, TXT_D.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With

    End Sub

    ''' <summary>
    ''' The value typed in TXT_D is stored as the section's H. NewD reads the same control through
    ''' sender and is not used afterwards.
    ''' </summary>
    Private Sub TXT_D_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_D.Validating
        Try
            ValidateNumber(sender)
            Dim NewD As Double = CDbl(sender.Text)
            Dim NewD1 As Double = CDbl(TXT_D.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).H = NewD1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The value is stored as Dinside of the selected section and follows the same empty-to-zero
    ''' and non-numeric rules as the other boxes.
    ''' </summary>
    Private Sub TXT_Din_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Din.Validating
        Try
            ValidateNumber(sender)
            Dim NewDin As Double = CDbl(sender.Text)
            Dim NewDin1 As Double = CDbl(TXT_Din.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).Dinside = NewDin1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Bw_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bw.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With

    End Sub

    ''' <summary>
    ''' For a Rectangular section, the width sets both Bf and Tw, so flange width and web width stay
    ''' equal. For any other shape, only Tw changes.
    ''' </summary>
    Private Sub TXT_Bw_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bw.Validating
        Try
            ValidateNumber(sender)
            Dim NewBw As Double = CDbl(sender.Text)
            Dim NewBw1 As Double = CDbl(TXT_Bw.Text)
            If MyC1(LST_ConcreteSections.SelectedIndex).Type = Shape.Rectangular Then
                MyC1(LST_ConcreteSections.SelectedIndex).Bf = NewBw1
                MyC1(LST_ConcreteSections.SelectedIndex).Tw = NewBw1
            Else
                MyC1(LST_ConcreteSections.SelectedIndex).Tw = NewBw1
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Bf_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bf.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With


    End Sub

    ''' <summary>
    ''' The value is stored in Bf, the same field that TXT_Bw also writes for rectangular sections,
    ''' so whichever box is validated last sets it.
    ''' </summary>
    Private Sub TXT_BfValidating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bf.Validating
        Try
            ValidateNumber(sender)
            Dim NewBf As Double = CDbl(sender.Text)
            Dim NewBf1 As Double = CDbl(TXT_Bf.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).Bf = NewBf1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_tf_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_tf.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With

    End Sub

    ''' <summary>
    ''' The value is stored as Tf of the selected section after the usual numeric check.
    ''' </summary>
    Private Sub TXT_tf_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_tf.Validating
        Try
            ValidateNumber(sender)
            Dim newtf As Double = CDbl(sender.Text)
            Dim newtf1 As Double = CDbl(TXT_tf.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).Tf = newtf1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_R_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_R.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With

    End Sub

    ''' <summary>
    ''' TXT_R writes H, the same field TXT_D writes, so the last of the two boxes to be validated
    ''' sets the section's H.
    ''' </summary>
    Private Sub TXT_R_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_R.Validating
        Try
            ValidateNumber(sender)
            Dim NewD As Double = CDbl(sender.Text)
            Dim NewD1 As Double = CDbl(TXT_R.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).H = NewD1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_C_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_C.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With
    End Sub

    Private Sub TXT_C_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_C.Validating
        Try
            ValidateNumber(sender)
            Dim TmpClear As Double = CDbl(sender.Text)
            Dim TmpClear1 As Double = CDbl(TXT_C.Text)

            ' ClearanceType decides how the entered number is applied: through SetCclearFromC or
            ' through SetCvalueAll. Both calls receive the section's current Rv bar. For any other
            ' ClearanceType the number is checked but the section is left unchanged.
            With (MyC1(LST_ConcreteSections.SelectedIndex))

                Select Case (.ClearanceType)
                    Case CvalueType.Value_of_Cclear_from_C
                        .SetCclearFromC(TmpClear1, .Rv)
                    Case CvalueType.Value_of_Cvalue
                        .SetCvalueAll(TmpClear1, .Rv)
                End Select
            End With
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The section's data is loaded into the controls only for a real selection (sel &gt;= 0). The
    ''' draw scale is then recomputed from the picture box size. Any exception in this part is
    ''' swallowed, and both invalidations after the Try still force a repaint.
    ''' </summary>
    Private Sub LST_ConcreteSections_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim sel As Integer = LST_ConcreteSections.SelectedIndex
            If sel >= 0 Then
                UpdateMyForm(MyC1(sel))
            End If

            SCL = DetailSec(sel).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width,
                                                          LocalInfo)
            Me.Invalidate()

        Catch ex As Exception

        End Try
        Me.Invalidate()
        PIC_Draw1.Invalidate()

    End Sub

    ''' <summary>
    ''' Each shape button shows its sketch from ImageList1. The image indices do not follow button
    ''' order: the circular shape uses image 4 and the G shape uses image 3.
    ''' </summary>
    Private Sub RBTN_Rectangular_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(0)
    End Sub

    Private Sub RBTN_T_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(1)
    End Sub

    Private Sub RBTN_Reversed_T_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(2)
    End Sub

    Private Sub RBTN_Circular_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(4)
    End Sub

    Private Sub RBTN_G_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(3)
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, a failing statement, for example when no section is selected, is
    ''' skipped without notice. Otherwise the chosen concrete's Fc is copied into CBX_Fc for
    ''' display.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ConcMat.SelectedIndexChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).ConcMatIndex = CBX_ConcMat.SelectedIndex
        CBX_Fc.Text = Concrete(MyC1(LST_ConcreteSections.SelectedIndex).ConcMatIndex).Fc
    End Sub

    ''' <summary>
    ''' Stores the selected rebar material index, then shows that steel's Fb in CBX_fyRebar, with
    ''' errors skipped as in the concrete handler.
    ''' </summary>
    Private Sub CBX_RebarMat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_RebarMat.SelectedIndexChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).RebarMatIndex = CBX_RebarMat.SelectedIndex
        CBX_fyRebar.Text = RebarSteel(MyC1(LST_ConcreteSections.SelectedIndex).RebarMatIndex).Fb
    End Sub

    ''' <summary>
    ''' Only the GFRP material index is stored, and nothing on the form is refreshed.
    ''' </summary>
    Private Sub CBX_GFRP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_GFRP.SelectedIndexChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).GFRPmatIndex = CBX_GFRP.SelectedIndex
    End Sub

    ''' <summary>
    ''' Runs after CBX_Rbot_Validating has accepted the text. Only row 0 of the bottom reinforcement
    ''' is changed. Its area is the bar count N times the rounded bar area: for example, 4 bars of
    ''' 1.267 give 5.068. Lookup errors are swallowed, and the section is rebuilt in any case.
    ''' </summary>
    Private Sub CBX_RBot_Validated(sender As Object, e As EventArgs) Handles CBX_Rbot.Validated
        ErrorProvider1.SetError(sender, "")
        Dim StrRbot As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex
        Try
            MyC1(SEL).RSbot(0).R = RebarFrom(Rebars, StrRbot)
            MyC1(SEL).RSbot(0).R.Ast = Math.Round(MyC1(SEL).RSbot(0).R.Ast, 3)
            MyC1(SEL).RSbot(0).Ast = Math.Round(MyC1(SEL).RSbot(0).N * MyC1(SEL).RSbot(0).R.Ast, 3)
        Catch

        End Try
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The typed text is compared case-insensitively with each list item. A match leaves the
    ''' handler through Exit Sub with e.Cancel still False. If nothing matches, an exception is
    ''' thrown, which cancels the change and shows the error.
    ''' </summary>
    Private Sub CBX_Rbot_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_Rbot.Validating
        Try
            Dim StrRBot As String = sender.Text
            For i As Integer = 0 To CBX_Rbot.Items.Count - 1
                If StrComp(StrRBot, CBX_Rbot.Items.Item(i), CompareMethod.Text) = 0 Then Exit Sub
            Next
            StrRBot = "Rebar Designation is not available." & vbCrLf
            StrRBot = "Enter Appropriate Rebar Designation."
            Throw New Exception(StrRBot)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the bottom-bar handler, applied to row 0 of the top reinforcement. It can also
    ''' copy the top row into the bottom row, as the inner comment notes.
    ''' </summary>
    Private Sub CBX_RTop_Validated(sender As Object, e As EventArgs) Handles CBX_Rtop.Validated
        ErrorProvider1.SetError(sender, "")
        Dim StrRTop As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex

        Try
            MyC1(SEL).RStop(0).R = RebarFrom(Rebars, StrRTop)
            MyC1(SEL).RStop(0).R.Ast = Math.Round(MyC1(SEL).RStop(0).R.Ast, 3)
            MyC1(SEL).RStop(0).Ast = Math.Round(MyC1(SEL).RStop(0).N * MyC1(SEL).RStop(0).R.Ast, 3)

            If nWgeneral = 1 Then 'make Ast of Row 2 match with data in Row 1
                MyC1(SEL).RSbot(0).R = MyC1(SEL).RStop(0).R
                MyC1(SEL).RSbot(0).N = MyC1(SEL).RStop(0).N
                MyC1(SEL).RSbot(0).Ast = MyC1(SEL).RStop(0).Ast
            End If

        Catch

        End Try
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With
        Me.Invalidate()
    End Sub

    Private Sub CBX_RTop_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_Rtop.Validating
        Try
            Dim StrRTop As String = sender.Text
            Dim STmp As String
            For i As Integer = 0 To CBX_Rtop.Items.Count - 1
                STmp = CBX_Rtop.Items.Item(i)
                If StrComp(StrRTop, STmp, CompareMethod.Text) = 0 Then Exit Sub
            Next
            StrRTop = "Rebar Designation is not available." & vbCrLf
            StrRTop = "Enter Appropriate Rebar Designation."
            Throw New Exception(StrRTop)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' After the Rv bar changes, SetAndUpdateCvaluesAndTextBoxes recomputes the clearance values
    ''' and their text boxes for the new bar. Unlike the top and bottom handlers, this one does not
    ''' call ResetDetailedSection.
    ''' </summary>
    Private Sub CBX_Rv_Validated(sender As Object, e As EventArgs) Handles CBX_Rv.Validated
        ErrorProvider1.SetError(sender, "")
        Dim StrRv As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex
        Try
            MyC1(SEL).Rv = RebarFrom(Rebars, StrRv)
            MyC1(SEL).Rv.Ast = Math.Round(MyC1(SEL).Rv.Ast, 3)
            SetAndUpdateCvaluesAndTextBoxes(MyC1(SEL))
        Catch
        End Try

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Accepts only a case-insensitive match with an item of CBX_Rv, in the same way as the other
    ''' rebar Validating handlers.
    ''' </summary>
    Private Sub CBX_Rv_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_Rv.Validating
        Try
            Dim StrRTop As String = sender.Text
            Dim STmp As String
            For i As Integer = 0 To CBX_Rv.Items.Count - 1
                STmp = CBX_Rv.Items.Item(i)
                If StrComp(StrRTop, STmp, CompareMethod.Text) = 0 Then Exit Sub
            Next
            StrRTop = "Rebar Designation is not available." & vbCrLf
            StrRTop = "Enter Appropriate Rebar Designation."
            Throw New Exception(StrRTop)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' This handler has no Try block. The text is assigned to Sh through implicit conversion, so it
    ''' relies on the Validating handler having accepted it first.
    ''' </summary>
    Private Sub TXT_RVsH_Validated(sender As Object, e As EventArgs)
        ErrorProvider1.SetError(sender, "")
        Dim StrRVsH As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(SEL).Sh = sender.Text
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The text is stored in Sv by the same implicit conversion. No matching Validating handler for
    ''' this box appears in this class.
    ''' </summary>
    Private Sub TXT_RVsV_Validated(sender As Object, e As EventArgs)
        ErrorProvider1.SetError(sender, "")
        Dim StrRVsV As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(SEL).Sv = sender.Text
        Me.Invalidate()
    End Sub


    ''' <summary>
    ''' Numeric checking here goes through ValidatePositiveNumber rather than ValidateNumber. A
    ''' failure cancels the change and shows the message.
    ''' </summary>
    Private Sub TXT_RVsH_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The bar diameter is derived from the entered area by treating the bar as a circle, D =
    ''' sqrt(4·A/π). For example, an area of 78.54 gives a D of 10.0.
    ''' </summary>
    Private Sub TXT_RV_As_Validated(sender As Object, e As EventArgs)
        ErrorProvider1.SetError(sender, "")
        Dim StrRVsV As String = sender.text
        Dim SEL As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(SEL).Rv.Ast = sender.Text
        Dim D As Double = Math.Sqrt(4 * MyC1(SEL).Rv.Ast / PI)
        MyC1(SEL).Rv.D = D
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' A negative area is reported both in a message box and through ErrorProvider1, and the change
    ''' is cancelled. Zero is accepted, which later makes the derived D equal to 0.
    ''' </summary>
    Private Sub TXT_RV_As_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Try
            ValidateNumber(sender)
            Dim ast As Double = CType(sender.Text, Double)
            If ast < 0 Then
                Dim sast As String = lstr(21)
                MsgBox(sast, 0, lstr(20))
                Throw New Exception(sast)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


End Class
