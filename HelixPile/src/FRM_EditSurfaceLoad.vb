''' <summary>
''' Dialog that edits one surcharge of a design section, showing the values of one construction
''' stage. The second constructor fills the controls from the shared DesignSections array, shows the
''' form modally, and only when OK set GetValues does it copy the controls back with
''' GetSurchargeForm and then call ExamineAllLinks. Each text box has a Validating handler that
''' cancels the focus change and shows an ErrorProvider message on bad input, and a Validated
''' handler that clears it. The checkbox and radio handlers switch which inputs are enabled or
''' visible, and those states decide which range checks run and how values are written back. The
''' first constructor only localizes the form and hands its controls to
''' MOD_Localization.AddControlFormToXml, without showing it.
''' </summary>
Public Class FRM_EditSurfaceLoad
    ''' <summary>
    ''' Set only by the OK button and read after ShowDialog returns, to decide whether the controls
    ''' are written back to the surcharge.
    ''' </summary>
    Public GetValues As Boolean = False
    Dim MySD As New Surcharge
    Dim MyP1 As Point
    Dim MySPIndex As Integer = 0
    ''' <summary>
    ''' Allowed ranges for the X and Z boxes, checked only while the matching box is enabled.
    ''' </summary>
    Dim MyXmin, MyXmax, MyZmin, MyZmax As Double
    ''' <summary>
    ''' Index of the section whose surcharge is edited, after the GetMyDSparent mapping in the
    ''' constructor.
    ''' </summary>
    Dim nSectionCur As Integer
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' The form is only built and described into the XML node here; nothing is loaded or shown.
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)

    End Sub
    ''' <summary>
    ''' Does the whole edit inside the constructor: MyCurrentSP selects the surcharge, MyStage
    ''' selects which Q entry is displayed, and by the time New returns the dialog has closed and
    ''' the form is disposed.
    ''' </summary>
    Public Sub New(ByRef MyCurrentSP As Integer, ByVal MyStage As Integer, ByVal nSectionCur1 As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        nSectionCur = nSectionCur1
        ' The section that is used from here on is whatever GetMyDSparent returns for the given
        ' index, so units, limits and the surcharge itself all come from that section.
        nSectionCur = GetMyDSparent(DesignSections, nSectionCur)
        UpdateMyUnits(DesignSections(nSectionCur).MyInfo)

        ' The combo must be filled before SelectedIndex is set from MySD.Type further down, or
        ' that assignment has no item to select.
        UpdateLoadTypes(CBX_Type)

        MySD = DesignSections(nSectionCur).Surcharges(MyCurrentSP)

        ' The radio label gets the stage number appended, e.g. "...: 2" when MyStage is 2.
        RB_PrestALL.Text = RB_PrestALL.Text & ": " & MyStage

        ' A blank name is stored as a single space, the same rule GetSurchargeForm applies when
        ' writing back.
        If MySD.Name = "" Then MySD.Name = " "
        TXT_Name.Text = MySD.Name

        Dim MyWallindex As Integer = DesignSections(nSectionCur1).Surcharges(MyCurrentSP).WallIndex
        If MySD.IsOnWall = False Then
            ' The X limits come from the section's GlobalXY extents, and its Y extents serve as
            ' the Z limits.
            MyXmin = DesignSections(nSectionCur).GlobalXY.Xmin
            MyXmax = DesignSections(nSectionCur).GlobalXY.Xmax
            CHK_KeepFromWall.Checked = MySD.KeepBehindWall
            Try
                ' Wrapped in Try so that a failing conversion of the keep-back distance shows 0
                ' instead of stopping the dialog.
                TXT_XkeepBack.Text = MySD.XkeepBack
            Catch
                TXT_XkeepBack.Text = 0
            End Try
            MyZmax = DesignSections(nSectionCur).GlobalXY.Ymax
            MyZmin = DesignSections(nSectionCur).GlobalXY.Ymin
        End If

        TXT_X.Text = MySD.X1
        TXT_Z.Text = MySD.Q(MyStage).Z1
        TXT_X2.Text = MySD.X2
        TXT_Z2.Text = MySD.Q(MyStage).Z2
        CHK_Cut.Checked = MySD.CutOffAboveElevation
        LAB_Windex.Text = LAB_Windex.Text & " " & MySD.WallIndex

        ' For surface surcharges the Z boxes are disabled, because the elevations are computed on
        ' save rather than typed.
        If MySD.IsSurface Then
            TXT_X.Enabled = True
            TXT_Z.Enabled = False
            TXT_X2.Enabled = True
            TXT_Z2.Enabled = False
        End If
        TXT_Px.Text = MySD.Q(MyStage).qX1
        TXT_Pz.Text = MySD.Q(MyStage).qZ1
        TXT_Px2.Text = MySD.Q(MyStage).qX2
        TXT_Pz2.Text = MySD.Q(MyStage).qZ2
        CHK_Surface.Checked = MySD.IsSurface
        ' The "To" stage box starts at the section's stage count, so From-To mode initially runs
        ' to the last stage.
        TXT_Pr2.Text = DesignSections(nSectionCur).Nstages
        CHK_Active.Checked = MySD.Q(MyStage).IsActive

        CHK_IsPerm.Checked = MySD.IsPermanent
        ' The field-surcharge option is offered only for surcharges that are not on a wall.
        If MySD.IsOnWall = False Then
            CHK_IsFieldSurcharge.Visible = True
        Else
            CHK_IsFieldSurcharge.Visible = False
        End If
        CHK_IsFieldSurcharge.Checked = MySD.IsFieldSurcharge

        ' Works because UpdateLoadTypes added one item per LoadType_Describe entry, so item i
        ' matches Type value i.
        CBX_Type.SelectedIndex = MySD.Type

        ' Blocks until the OK or Cancel handler hides the form; GetValues is True only if OK was
        ' pressed and, when results existed, the reset was confirmed.
        Me.ShowDialog()
        If GetValues Then
            ' Writes into the array element directly, then ExamineAllLinks is run over the section
            ' with the new values.
            GetSurchargeForm(DesignSections(nSectionCur).Surcharges(MyCurrentSP), MyStage)
            ExamineAllLinks(nSectionCur, DesignSections)
        End If

        ' Disposed here, so the instance cannot be shown again by the caller.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Empty, non-numeric or negative text throws, and zero is accepted.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        ' sender is typed Object, so Text is resolved late-bound and the helper works for any text
        ' control.
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        Dim IsNumber As Boolean = IsNumeric(sender.Text)
        If Not IsNumber Then
            Throw New Exception("Enter a numeric value")
        End If
        If IsNumber Then
            If CDbl(sender.Text) < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike ValidatePositiveNumber, an empty box is accepted and rewritten as "0", and negative
    ''' values pass.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)

        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            Dim IsNumber As Boolean = IsNumeric(sender.Text)
            If Not IsNumber Then
                Throw New Exception("Enter a numeric value")
            End If
        End If
    End Sub

    Private Sub TXT_X_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_X.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_X_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_X.Validating
        Try
            ValidateNumber(sender)
            ' The text is already known to be numeric, so this conversion gives the value for the
            ' range check.
            Dim a As Double = sender.Text
            If TXT_X.Enabled Then
                ' Example: with MyXmin -10.123 and MyXmax 20, entering 25 cancels with "X must be
                ' between -10.12 & 20".
                If a < MyXmin Or a > MyXmax Then
                    Throw New Exception("X must be between " & Math.Round(MyXmin, 2) & " & " & Math.Round(MyXmax, 2))
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Z_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Z_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Z.Validating
        Try
            ValidateNumber(sender)
            Dim a As Double = sender.Text
            If TXT_Z.Enabled Then
                If a < MyZmin Or a > MyZmax Then
                    Throw New Exception("Zmust be between " & Math.Round(MyZmin, 2) & " & " & Math.Round(MyZmax, 2))
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_Pr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pr1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            ValidatePositiveNumber(sender)
            ' Converting to Integer rounds the text and writing it back shows the rounded stage,
            ' e.g. "2.6" becomes "3".
            Dim a As Integer = sender.Text
            sender.Text = a

            ' If the To box holds non-numeric text this conversion throws and is reported through
            ' the same Catch.
            Dim MaxStage As Integer = CInt(TXT_Pr2.Text)
            ' The upper limit is the To stage, but never above the section's stage count.
            MaxStage = Math.Min(MaxStage, DesignSections(nSectionCur).Nstages)
            Dim MinStage As Integer = 0

            ' Example: with To stage 5 and a section of 3 stages, the From stage must lie in 0 to
            ' 3.
            If a < MinStage Or a > MaxStage Then
                Throw New Exception("Enter a stage between " & CStr(MinStage) & " and " & CStr(MaxStage))
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pr2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim a As Integer = sender.Text
            sender.Text = a

            Dim MaxStage As Integer = DesignSections(nSectionCur).Nstages
            ' The lower limit is the From stage, never below 0; e.g. From 2 and 4 stages allow 2
            ' to 4.
            Dim MinStage As Integer = CInt(TXT_Pr1.Text)
            MinStage = Math.Max(0, MinStage)

            If a < MinStage Or a > MaxStage Then
                Throw New Exception("Enter a stage between " & CStr(MinStage) & " and " & CStr(MaxStage))
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Px_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Px.Validated, TXT_Px2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Px_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Px.Validating, TXT_Px2.Validating
        Try
            ValidateNumber(sender)
            ' Only a numeric check: load components may be negative, and a blank box becomes 0.
            Dim a As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pz.Validated, TXT_Pz2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pz_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pz.Validating, TXT_Pz2.Validating
        Try
            ValidateNumber(sender)
            Dim a As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_XkeepBack_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_XkeepBack.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_XkeepBack_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_XkeepBack.Validating
        Try
            ' The keep-back distance must be a non-negative number.
            ValidatePositiveNumber(sender)
            Dim aX As Double = sender.Text
            If TXT_X.Enabled Then
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_X2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_X2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_X2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_X2.Validating
        Try
            ValidateNumber(sender)
            Dim a As Double = sender.Text
            ' The range check on X2 depends on whether TXT_X is enabled.
            If TXT_X.Enabled Then
                If a < MyXmin Or a > MyXmax Then
                    Throw New Exception("X must be between " & Math.Round(MyXmin, 2) & " & " & Math.Round(MyXmax, 2))
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Z2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Z2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Z2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Z2.Validating
        Try
            ValidateNumber(sender)
            Dim a As Double = sender.Text
            If TXT_Z.Enabled Then
                If a < MyZmin Or a > MyZmax Then
                    Throw New Exception("Zmust be between " & Math.Round(MyZmin, 2) & " & " & Math.Round(MyZmax, 2))
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        ' When results already exist, the user must confirm before the edit is accepted, because
        ' accepting clears the calculated flags.
        If IsCalculated = True Then
            'analisi effettuata: chiede se procedere a nuova analisi
            Dim response As Integer

            ' Language 1 shows the Italian prompt, any other value the English one.
            If LangNumber = 1 Then
                response = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf & _
                         "Si desidera procedere?", MsgBoxStyle.OkCancel, MyProgName & " Avviso")
            Else
                response = MsgBox("This action will reset project results." & vbCrLf & _
                         "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName & " WARNING")
            End If

            ' Cancelling the prompt leaves GetValues False, so the form still hides but nothing is
            ' written back.
            If response = MsgBoxResult.Ok Then
                GetValues = True
                IsCalculated = False
                ' Besides the global flag, the current stage of this section is marked as not
                ' calculated.
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False

            End If
        Else
            GetValues = True
        End If

        ' Hiding ends the ShowDialog call in the constructor, which then reads GetValues.
        Me.Hide()
    End Sub
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Item order follows LoadType_Describe, so a selected index equals the load type value stored
    ''' in the surcharge.
    ''' </summary>
    Private Sub UpdateLoadTypes(ByRef B As ComboBox)
        B.Items.Clear()
        For i As Integer = 0 To LoadType.LoadType_Describe.GetUpperBound(0)
            B.Items.Add(LoadType.LoadType_Describe(i))
        Next
    End Sub
    ''' <summary>
    ''' One length label and four labels showing UnitS are set from the project information.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)
        Me.LAB_L1.Text = MyI.UnitL
        Me.LAB_S1.Text = MyI.UnitS
        Me.LAB_S2.Text = MyI.UnitS
        Me.LAB_S3.Text = MyI.UnitS
        Me.LAB_S4.Text = MyI.UnitS
    End Sub
    ''' <summary>
    ''' Copies the dialog into MyS; MyN is the stage shown, and the radio buttons decide how many
    ''' stages receive the load components.
    ''' </summary>
    Private Sub GetSurchargeForm(ByRef MyS As Surcharge, ByVal MyN As Integer)
        If TXT_Name.Text = "" Then
            MyS.Name = " "
        Else : MyS.Name = TXT_Name.Text
        End If
        MyS.X1 = CDbl(TXT_X.Text)
        MyS.X2 = CDbl(TXT_X2.Text)

        ' Nstages is reset to the last stage index before any loop, e.g. 4 stages give Nstages 3
        ' and loops over 0 to 3.
        DesignSections(nSectionCur).Nstages = DesignSections(nSectionCur).Stages.Count - 1

        MyS.Type = CBX_Type.SelectedIndex

        ' All-stages mode copies the four load components into every stage.
        If RB_PrestALL.Checked = True Then
            For I As Integer = 0 To DesignSections(nSectionCur).Nstages
                MyS.Q(I).qX1 = TXT_Px.Text
                MyS.Q(I).qZ1 = TXT_Pz.Text
                MyS.Q(I).qX2 = TXT_Px2.Text
                MyS.Q(I).qZ2 = TXT_Pz2.Text
            Next
        End If
        If RB_PrestFromTo.Checked Then
            Dim PR1 As Integer = CInt(TXT_Pr1.Text)
            ' The To stage is clamped again here, e.g. From 1, To 9 with Nstages 3 updates stages
            ' 1 to 3.
            Dim PR2 As Integer = Math.Min(CInt(TXT_Pr2.Text), DesignSections(nSectionCur).Nstages)
            'dovrebbe essere fatto nel form
            For I As Integer = PR1 To PR2
                MyS.Q(I).qX1 = TXT_Px.Text
                MyS.Q(I).qZ1 = TXT_Pz.Text
                MyS.Q(I).qX2 = TXT_Px2.Text
                MyS.Q(I).qZ2 = TXT_Pz2.Text
            Next
        End If
        ' This-stage mode changes only the Q entry of the stage the dialog was opened for.
        If RB_PrestThisStage.Checked Then
            MyS.Q(MyN).qX1 = TXT_Px.Text
            MyS.Q(MyN).qZ1 = TXT_Pz.Text
            MyS.Q(MyN).qX2 = TXT_Px2.Text
            MyS.Q(MyN).qZ2 = TXT_Pz2.Text
        End If

        MyS.IsSurface = CHK_Surface.Checked

        MyS.IsFieldSurcharge = CHK_IsFieldSurcharge.Checked
        If CHK_Surface.Checked Then
            ' For surface surcharges the elevations are left to AdjustSurfaceSurcharge, which
            ' receives the section and its stages, instead of the disabled Z boxes.
            AdjustSurfaceSurcharge(MyS, DesignSections(nSectionCur).Stages, DesignSections(nSectionCur))
        Else
            ' Non-surface elevations are the same for every stage, so the two Z values are copied
            ' into each one.
            For I As Integer = 0 To DesignSections(nSectionCur).Stages.Count - 1
                MyS.Q(I).Z1 = TXT_Z.Text
                MyS.Q(I).Z2 = TXT_Z2.Text
            Next
        End If
        If CHK_KeepFromWall.Checked Then
            MyS.KeepBehindWall = True
        Else : MyS.KeepBehindWall = False
        End If
        Try
            ' A keep-back text that fails conversion is stored as 0.
            MyS.XkeepBack = CDbl(TXT_XkeepBack.Text)
        Catch
            MyS.XkeepBack = 0
        End Try
        ' Only the displayed stage's active flag is changed; other stages keep theirs.
        MyS.Q(MyN).IsActive = CHK_Active.Checked
        ' Keeps X1 not greater than X2; when they are swapped, each stage's Z, qX and qZ end
        ' values are swapped too, so every value stays with its point, e.g. X1 5, X2 2 becomes X1
        ' 2, X2 5.
        If MyS.X2 < MyS.X1 Then
            Dim DummyD As Double = MyS.X2
            MyS.X2 = MyS.X1
            MyS.X1 = DummyD
            For J As Integer = 0 To DesignSections(nSectionCur).Nstages
                DummyD = MyS.Q(J).Z2
                MyS.Q(J).Z2 = MyS.Q(J).Z1
                MyS.Q(J).Z1 = DummyD
                DummyD = MyS.Q(J).qX2
                MyS.Q(J).qX2 = MyS.Q(J).qX1
                MyS.Q(J).qX1 = DummyD
                DummyD = MyS.Q(J).qZ2
                MyS.Q(J).qZ2 = MyS.Q(J).qZ1
                MyS.Q(J).qZ1 = DummyD
            Next
        End If

        MyS.CutOffAboveElevation = CHK_Cut.Checked
        MyS.IsPermanent = CHK_IsPerm.Checked
    End Sub

    ''' <summary>
    ''' Surface mode disables the Z boxes, which also switches off their range checks, enables the
    ''' field-surcharge option and hides the cut-off option.
    ''' </summary>
    Private Sub CHK_Surface_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Surface.CheckedChanged
        If CHK_Surface.Checked Then
            TXT_Z.Enabled = False
            TXT_Z2.Enabled = False
            CHK_IsFieldSurcharge.Enabled = True
            CHK_Cut.Visible = False
        Else
            TXT_Z.Enabled = True
            TXT_Z2.Enabled = True
            CHK_IsFieldSurcharge.Enabled = False
            CHK_Cut.Visible = True
        End If
    End Sub
    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' The cut-off option is hidden for field or surface surcharges, and GroupBox4 is enabled only
    ''' while that option is visible; a field surcharge also hides GroupBox4.
    ''' </summary>
    Private Sub CHK_IsFieldSurcharge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_IsFieldSurcharge.CheckedChanged
        If CHK_IsFieldSurcharge.Checked Then
            CHK_Cut.Visible = False
            GroupBox4.Visible = False
        Else
            CHK_Cut.Visible = True
        End If
        If CHK_Surface.Checked Then
            CHK_Cut.Visible = False
        End If
        GroupBox4.Enabled = CHK_Cut.Visible
    End Sub

    Private Sub CHK_KeepFromWall_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_KeepFromWall.CheckedChanged
        ' The keep-back distance can be edited only while keeping behind the wall is checked.
        TXT_XkeepBack.Enabled = CHK_KeepFromWall.Checked
    End Sub

    Private Sub RB_PrestFromTo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_PrestFromTo.CheckedChanged
        ' The From and To stage boxes are usable only in From-To mode, matching the branch
        ' GetSurchargeForm takes.
        TXT_Pr1.Enabled = RB_PrestFromTo.Checked
        TXT_Pr2.Enabled = RB_PrestFromTo.Checked
    End Sub

End Class
