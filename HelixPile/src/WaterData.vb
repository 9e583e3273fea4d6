''' <summary>
''' Edits the groundwater settings of one stage of a design section in a modal dialog, then writes
''' them over a chosen range of stages. The second constructor does all the work. It loads the
''' section's units and the stage's water values into the controls and keeps the stage's cloned
''' pressure envelope in uPress. It then shows the form and, only if BTNok_Click set GetValues,
''' calls GetWater and ExamineAllLinks before disposing. The first constructor only registers the
''' form's controls into an XML document. Validating handlers keep the elevation, unit-weight and
''' stage-range boxes numeric and within bounds.
''' </summary>
Public Class WaterData
    ''' <summary>
    ''' Set only by BTNok_Click and read by the constructor after ShowDialog returns. It stays False
    ''' on Cancel, and also when the user declines the results-reset warning.
    ''' </summary>
    Public GetValues As Boolean = False
    Dim nW1 As Integer
    ''' <summary>
    ''' Index of the stage the dialog was opened for. BTNok_Click uses it to clear that stage's
    ''' IsCalculated flag.
    ''' </summary>
    Dim StageCur As Integer
    Dim nSectionCur As Integer
    ''' <summary>
    ''' Working pressure envelope. The constructor replaces it with the result of UPRESSL.Clone, the
    ''' custom pressures form receives it, and GetWater clones it into each stage of the range.
    ''' </summary>
    Dim uPress As New CustomPressureEnvelope

    ''' <summary>
    ''' Builds the XML description of the form's controls only; no section data is loaded and the
    ''' dialog is not shown.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    Sub New(ByRef UseRSide As Object, ByVal nW As Object, ByVal nSectionCur1 As Object, ByVal MyN As Object, ByRef Sender As System.Object)

        ' Must be set before UpdateMyUnits and the Stages lookup below, which both index
        ' DesignSections by it.
        nSectionCur = nSectionCur1
        InitializeComponent()
        InitFormLocale()
        UpdateMyUnits(DesignSections(nSectionCur).MyInfo)

        StageCur = MyN
        uPress = DesignSections(nSectionCur).Stages(StageCur).UPRESSL.Clone


        Me.Text = Me.Text + " Stage: " & MyN
        ' The end-stage box starts at Nstages, so a From–To range by default runs up to the last
        ' stage.
        TXT_Pr2.Text = DesignSections(nSectionCur).Nstages
        nW1 = nW

        With DesignSections(nSectionCur1)
            If .UseRightWall Then
                GRB_WALL2.Visible = True
                GRB_R.Text = "Center Region Water"
                If LangNumber = 1 Then
                    GRB_R.Text = "Acqua zona centrale"
                End If
            End If
        End With

        Dim UseRWALL As Boolean = False
        ' UseRWALL is True only when nW is 1.
        If nW1 = 1 Then UseRWALL = True
        UpdateMyWaterForm(MyN, UseRWALL, nW1, DesignSections(nSectionCur))
        ' Blocks until BTNok or BTNcancel hides the form; the controls stay readable for GetWater
        ' because Dispose comes only afterwards.
        Me.ShowDialog()
        If GetValues Then
            GetWater(Me, MyN, nW1, DesignSections(nSectionCur))
            ' Runs only after the stage values have been written back, and is given the whole
            ' DesignSections collection.
            ExamineAllLinks(nSectionCur, DesignSections)
        End If
        Me.Dispose()
    End Sub

    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        ' An empty box is an error here, whereas ValidateNumber fills it with "0" and accepts it.
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        Dim IsNumber As Boolean = IsNumeric(CStr(sender.Text))
        If IsNumber = False Then
            Throw New Exception("Enter a numeric value")
        End If

        ' Any value below zero, such as "-0.4", is rejected. Zero is accepted.
        If IsNumber AndAlso CDbl(sender.Text) < 0 Then
            Throw New Exception("Enter a positive value")
        End If
    End Sub
    Private Sub ValidateNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            ' An empty elevation box becomes "0", so the CDbl calls in GetWater get a number.
            sender.Text = "0"
            Exit Sub
        End If
        Dim IsNumber As Boolean = IsNumeric(CStr(sender.Text))
        If IsNumber = False Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub
    Private Sub TXThydrostaticwater_Validated(sender As Object, e As EventArgs) Handles TXBhydrostaticWater.Validated, TXT_Wexc.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Both elevation boxes accept any numeric value, including negatives. Setting e.Cancel keeps
    ''' focus in the box until it is corrected.
    ''' </summary>
    Private Sub TXThydrostaticwater_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXBhydrostaticWater.Validating, TXT_Wexc.Validating
        Try
            Call ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXTgw_Validated(sender As Object, e As EventArgs) Handles TXTgw.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXTgw_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXTgw.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr1_Validated(sender As Object, e As EventArgs) Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_Pr1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            Call ValidatePositiveNumber(sender)
            ' Assigning the text to an Integer rounds it, e.g. "2.6" becomes 3 and the box is
            ' rewritten as "3". Non-integer-convertible text throws and is reported by the Catch
            ' below.
            Dim NS As Integer = sender.Text
            sender.Text = NS
            Dim MaxStage As Integer = CInt(TXT_Pr2.Text)
            ' The start stage may go up to the end box value, but never above Nstages.
            MaxStage = Math.Min(MaxStage, DesignSections(nSectionCur).Nstages)
            Dim MinStage As Integer = 0
            ' Example: Nstages 5 and end box 3 give an accepted range of 0..3, so 4 is rejected.
            If NS < MinStage Or NS > MaxStage Then
                Throw New Exception("Enter a stage between " & MinStage & " and " & MaxStage)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr2_Validated(sender As Object, e As EventArgs) Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_Pr2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            Call ValidatePositiveNumber(sender)
            Dim NS As Integer = sender.Text
            sender.Text = NS
            Dim MaxStage As Integer = DesignSections(nSectionCur).Nstages
            ' The lower bound comes from the start box, clamped to at least 0. Example: start box
            ' 2 and Nstages 5 make the end box accept 2..5.
            Dim MinStage As Integer = CInt(TXT_Pr1.Text)
            MinStage = Math.Max(0, MinStage)
            If NS < MinStage Or NS > MaxStage Then
                Throw New Exception("Enter a stage between " & MinStage & " and " & MaxStage)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)
        ' The unit-weight label uses UnitDS; the five length labels all use UnitL.
        LAB_g.Text = MyI.UnitDS
        Lab_L1.Text = MyI.UnitL
        LAB_L2.Text = MyI.UnitL
        LAB_L3.Text = MyI.UnitL
        LAB_L4.Text = MyI.UnitL
        LAB_L5.Text = MyI.UnitL

    End Sub
    Private Sub UpdateMyWaterForm(ByVal MyN As Integer, ByVal UseRWALL As Boolean, ByVal nW1 As Integer, ByRef DS As DesignSection)
        Dim iType As Integer
        With DS
            ' Hydrostatic is checked first so that a Mode outside 1–4 leaves it selected.
            RBwaterHydrostatic.Checked = True
            iType = .Stages(MyN).Water.Mode
            Select Case iType
                Case 1
                    RBwaterHydrostatic.Checked = True
                Case 2
                    RBwaterSimple.Checked = True
                Case 3
                    RBwaterFull.Checked = True
                Case 4
                    RB_User.Checked = True
            End Select

            ' g is read from the section-level Water, not from the stage.
            TXTgw.Text = .Water.g

            TXBhydrostaticWater.Text = .Stages(MyN).Water.Z
            TXT_Wexc.Text = .Stages(MyN).Water.Zexc

            ' Types 0, 1 and 2 map to the three table radio buttons. Any other value leaves the
            ' designer's default selection.
            If .Stages(MyN).Water.Type = 0 Then
                RB_GWTatSubgrade.Checked = True
            End If
            If .Stages(MyN).Water.Type = 1 Then
                RB_Dewater.Checked = True
            End If
            If .Stages(MyN).Water.Type = 2 Then
                RB_GWTgeneral.Checked = True
            End If
        End With
        CHK_UpdateL.Checked = DS.Stages(MyN).Water.UpdatePressures
        CHK_UseLining.Checked = DS.Stages(MyN).Water.UseLining

        ' The update boxes are hidden when stage 0 does not use springs;
        ' CHK_UseLining_CheckedChanged shows them again.
        If DS.Stages(0).UseSprings = False Then
            CHK_UpdateL.Visible = False
            CHK_UpdateR.Visible = False
        End If

        CHK_ConstantHead.Checked = DS.Stages(MyN).Water.ConstantHead
        ' For example, stage 3 shows as "3: " followed by its Name.
        TXT_Stage.Text = MyN & ": " & DS.Stages(MyN).Name
    End Sub
    Private Sub GetWater(ByRef Sender As WaterData, ByVal MyN As Integer, ByVal nW1 As Integer, ByRef DS As DesignSection)
        Dim i, k As Integer
        Dim MinStage As Integer = CInt(TXT_Pr1.Text)
        Dim MaxStage As Integer = CInt(TXT_Pr2.Text)
        ' Nstages is recomputed from the stage count before the range is chosen. Six stages give
        ' Nstages 5, so "all" loops over 0..5.
        DesignSections(nSectionCur).Nstages = DesignSections(nSectionCur).Stages.Count - 1
        ' The three range options are checked in turn. From–To keeps the box values read above,
        ' while the other two overwrite them.
        If RB_PrestALL.Checked Then
            MinStage = 0
            MaxStage = DesignSections(nSectionCur).Nstages
        End If
        If RB_PrestThisStage.Checked Then
            MinStage = MyN
            MaxStage = MyN
        End If
        If RB_PrestFromTo.Checked Then
            MinStage = MinStage
            MaxStage = MaxStage
        End If
        ' The upper bound is inclusive, so the loop writes g for GetNumberOfWalls + 1 entries of
        ' Staging; the text is converted implicitly.
        For iWall As Integer = 0 To DS.GetNumberOfWalls
            DS.Staging(iWall).Water.g = Sender.TXTgw.Text   'Global Water Parameters 
        Next
        ' Every stage in the range gets the same mode, table type, flags and elevations, plus its
        ' own clone of uPress.
        For i = MinStage To MaxStage
            With DS.Stages(i).Water
                If Sender.RBwaterHydrostatic.Checked = True Then .Mode = 1
                If Sender.RBwaterSimple.Checked = True Then .Mode = 2
                If Sender.RBwaterFull.Checked = True Then .Mode = 3
                If Sender.RB_User.Checked = True Then .Mode = 4
                If Sender.RB_GWTatSubgrade.Checked = True Then .Type = 0
                If Sender.RB_Dewater.Checked = True Then .Type = 1
                If Sender.RB_GWTgeneral.Checked = True Then .Type = 2
                .UseLining = CHK_UseLining.Checked
                .UpdatePressures = CHK_UpdateL.Checked
                .ConstantHead = CHK_ConstantHead.Checked

                If k = 0 Then
                    .Z = CDbl(Sender.TXBhydrostaticWater.Text)
                End If
                ' Zexc is read from its own box only for the general table type; otherwise it
                ' equals Z, e.g. Z = 10 with the subgrade type gives Zexc = 10.
                If Sender.RB_GWTgeneral.Checked = True Then
                    .Zexc = CDbl(Sender.TXT_Wexc.Text)
                Else
                    .Zexc = .Z
                End If
                DS.Stages(i).UPRESSL = uPress.Clone
            End With
        Next
    End Sub

    Private Sub BTNok_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' When results exist, the user must confirm the reset. Declining still hides the form with
        ' GetValues False, so nothing is written.
        If IsCalculated Then
            Dim MsgWarning As String, myres As Integer

            If LangNumber = 1 Then
                MsgWarning = "Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf & _
                             "Si desidera procedere?"
                Beep()
                myres = MsgBox(MsgWarning, vbOKCancel, MyProgName & ": Avviso")
            Else
                MsgWarning = "This action will reset project results." & vbCrLf & _
                             "Do you want to proceed?"
                Beep()
                myres = MsgBox(MsgWarning, vbOKCancel, MyProgName & ": WARNING")

            End If
            If myres = vbOK Then
                GetValues = True
                ' Clears the section's flag and the flag of the stage the dialog was opened on.
                DesignSections(nSectionCur).IsCalculated = False
                DesignSections(nSectionCur).Stages(StageCur).IsCalculated = False
            End If
        Else
            GetValues = True
        End If
        Me.Hide()
    End Sub

    Private Sub BTNcancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Subgrade disables both boxes, dewatering enables only TXT_Dewater, and the general type
    ''' enables only TXT_Wexc, the box GetWater reads in that mode.
    ''' </summary>
    Private Sub RB_GWTatSubgrade_CheckedChanged(sender As Object, e As EventArgs) Handles RB_GWTatSubgrade.CheckedChanged
        If RB_GWTatSubgrade.Checked Then
            TXT_Dewater.Enabled = False
            TXT_Wexc.Enabled = False
        End If
    End Sub

    Private Sub RB_Dewater_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Dewater.CheckedChanged
        If RB_Dewater.Checked Then
            TXT_Dewater.Enabled = True
            TXT_Wexc.Enabled = False
        End If
    End Sub

    Private Sub RB_GWTgeneral_CheckedChanged(sender As Object, e As EventArgs) Handles RB_GWTgeneral.CheckedChanged
        If RB_GWTgeneral.Checked Then
            TXT_Dewater.Enabled = False
            TXT_Wexc.Enabled = True
        End If
    End Sub
    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub

    Private Sub RB_User_CheckedChanged(sender As Object, e As EventArgs) Handles RB_User.CheckedChanged
        ' The user-pressure buttons are usable only while Mode 4 is selected.
        BTN_UserNew.Enabled = RB_User.Checked
        BTN_2ndWallUser.Enabled = RB_User.Checked
        BTN_UserNew.Visible = RB_User.Checked
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_CenterEL.CheckedChanged
        ' The center-elevation box, its labels and Panel3 are shown or hidden together with the
        ' checkbox.
        TXT_ELC.Visible = CHK_CenterEL.Checked
        LAB_L5.Visible = CHK_CenterEL.Checked
        LAB_W2_ELC.Visible = CHK_CenterEL.Checked
        Panel3.Visible = CHK_CenterEL.Checked
    End Sub

    Private Sub RBwaterFull_CheckedChanged(sender As Object, e As EventArgs) Handles RBwaterFull.CheckedChanged
        ' Constant head is visible only in full mode, yet GetWater saves its checked state
        ' whatever the mode.
        CHK_ConstantHead.Visible = RBwaterFull.Checked
    End Sub

    Private Sub CHK_UseLining_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseLining.CheckedChanged
        ' Shows both update boxes whether lining is turned on or off, undoing the hide done in
        ' UpdateMyWaterForm.
        CHK_UpdateL.Visible = True
        CHK_UpdateR.Visible = True
    End Sub

    Private Sub BTN_UserNew_Click(sender As Object, e As EventArgs) Handles BTN_UserNew.Click
        ' The pressures form receives uPress itself, the working copy that GetWater later clones
        ' into the stages, together with the section index.
        Dim myFrm As New FRM_CustomPressures(uPress, nSectionCur)
    End Sub
End Class
