''' <summary>
''' Edits one line load of one design section for a given stage, then writes the result back only
''' after the user confirms. The stage-aware constructor copies the load's values into the controls
''' and shows the form modally. If BTNOk_Click set GetValues, it copies the fields back through
''' GetLineLoadForm and calls ExamineAllLinks. Each text box's Validating handler checks its field
''' when focus leaves it, using the X and Z bounds the constructor stored. Failures are reported
''' through ErrorProvider1, and focus stays in the box. The XML constructor only builds and
''' localizes the form and registers its controls under the given node.
''' </summary>
Public Class FRM_EditLineLoad
    ''' <summary>
    ''' Set to True only by BTNOk_Click when the user proceeds; the constructor reads it after
    ''' ShowDialog returns to decide whether to write back.
    ''' </summary>
    Public GetValues As Boolean = False
    ''' <summary>
    ''' Used only to fill the controls; the write-back goes to
    ''' DesignSections(nSectionCur).LineLoads(MyCurrentLP) directly, not through this field.
    ''' </summary>
    Dim MyLD As LineLoad
    Dim MyP1 As Point
    Dim nSectionCur As Integer

    Dim MySPIndex As Integer = 0
    ''' <summary>
    ''' These stay at zero unless the stage-aware constructor sets them; the Z bounds come from the
    ''' project's Bottom and Top.
    ''' </summary>
    Dim MyXmin, MyXmax, MyZmin, MyZmax As Double

    ''' <summary>
    ''' Loads no line load and shows no dialog; it builds and localizes the controls, then hands the
    ''' form to AddControlFormToXml with the document and node.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Me.InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Does the whole edit in one call: fill the controls, show modally, write back, dispose. The
    ''' caller sees the result only as changes in DesignSections.
    ''' </summary>
    Public Sub New(ByRef MyCurrentLP As Integer,
                   ByVal MyStage As Integer, ByVal nSectionCur1 As Integer)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        nSectionCur = nSectionCur1
        UpdateMyUnits(DesignSections(nSectionCur).MyInfo)

        MyLD = DesignSections(nSectionCur).LineLoads(MyCurrentLP)

        ' A blank name is shown as a single space; GetLineLoadForm applies the same rule when
        ' writing back.
        If MyLD.name = "" Then MyLD.name = " "
        TXT_Name.Text = MyLD.name

        ' Appends the current stage to the label, so stage 3 gives a label ending in ": 3".
        RB_PrestALL.Text += ": " & MyStage
        Dim myWallnumber As Integer = DesignSections(nSectionCur1).LineLoads(MyCurrentLP).WallIndex
        ' X range limits are set only for loads not on a wall. For wall loads TXT_X stays disabled,
        ' so its range check is skipped.
        If Me.MyLD.IsOnWall = False Then
            MyXmin = DesignSections(nSectionCur).GlobalXY.Xmin
            MyXmax = DesignSections(nSectionCur).GlobalXY.Xmax
            Me.TXT_X.Enabled = True
        End If
        Me.CHK_KeepFromWall.Checked = MyLD.KeepBehindWall
        ' Any exception while putting Xkeepback into the box falls back to showing 0.
        Try
            Me.TXT_XkeepBack.Text = MyLD.Xkeepback
        Catch
            Me.TXT_XkeepBack.Text = 0
        End Try

        Me.TXT_X.Text = MyLD.X
        ' Z, Px, Pz and IsActive are indexed by stage, and the form shows only the values for
        ' MyStage.
        Me.TXT_Z.Text = MyLD.Z(MyStage)
        MyZmin = DesignSections(nSectionCur).ProjectInfo.Bottom
        MyZmax = DesignSections(nSectionCur).ProjectInfo.Top

        ' A surface load's Z is set by AdjustSurfaceLineLoad during write-back, so it is not
        ' edited here.
        If MyLD.IsSurface Then
            'SURFACE LOAD--------------------
            Me.TXT_X.Enabled = Not Me.MyLD.IsOnWall
            Me.TXT_Z.Enabled = False

        End If

        Me.TXT_Px.Text = MyLD.Px(MyStage)
        Me.TXT_Pz.Text = MyLD.Pz(MyStage)
        ' Changing Checked raises CHK_Surface_CheckedChanged, which also toggles TXT_Z and
        ' CHK_Cut; the wall check below runs after it, so a wall load's CHK_Cut ends hidden.
        Me.CHK_Surface.Checked = Me.MyLD.IsSurface
        ' The To stage starts at Nstages, so a From-To range initially runs to the last stage.
        Me.TXT_Pr2.Text = DesignSections(nSectionCur).Nstages
        Me.CHK_Active.Checked = MyLD.IsActive(MyStage)
        Me.CHK_Cut.Checked = Me.MyLD.CutOffAboveElevation
        If Me.MyLD.IsOnWall Then Me.CHK_Cut.Visible = False


        ' Both buttons only hide the form, so ShowDialog returns here with the controls intact for
        ' GetLineLoadForm, and the form is disposed afterwards.
        Me.ShowDialog()
        If Me.GetValues = True Then
            GetLineLoadForm(DesignSections(nSectionCur).LineLoads(MyCurrentLP), MyStage)
            ExamineAllLinks(nSectionCur, DesignSections)
        End If
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Any value below zero, such as "-0.4", fails. Zero is accepted.
    ''' </summary>
    Private Sub ValidatePositiveNumber(sender As Object)
        If sender.Text.Length = 0 Then Throw New Exception("This is a required field")
        Dim valid As Boolean = IsNumeric(sender.Text)
        If valid = False Then Throw New Exception("Enter a numeric value")
        If valid = True Then
            If CDbl(sender.Text) < 0 Then Throw New Exception("Enter a positive value")
        End If
    End Sub
    ''' <summary>
    ''' Unlike ValidatePositiveNumber, an empty box is accepted and filled with "0", and negative
    ''' values pass.
    ''' </summary>
    Private Sub ValidateNumber(sender As Object)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
            Exit Sub
        End If
        Dim valid As Boolean = IsNumeric(sender.Text)
        If valid = False Then Throw New Exception("Enter a numeric value")
    End Sub

    Private Sub TXT_X_Validated(sender As Object, e As EventArgs) Handles TXT_X.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Example: with MyXmin -10 and MyXmax 25, typing 30 raises "X must be between -10 &amp; 25"
    ''' and keeps focus in the box. The range check is skipped while the box is disabled.
    ''' </summary>
    Private Sub TXT_X_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_X.Validating
        Try
            ValidateNumber(sender)
            Dim x As Double = sender.Text
            Dim z As Double = Me.TXT_Z.Text
            If TXT_X.Enabled Then
                If x < MyXmin Or x > MyXmax Then Throw New Exception("X must be between " & Math.Round(MyXmin, 2) & " & " & Math.Round(MyXmax, 2))
            End If
        Catch ex As Exception
            ' Cancelling the event keeps focus in the box until its value passes.
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Z_Validated(sender As Object, e As EventArgs) Handles TXT_Z.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' The range check is skipped for surface loads, because their TXT_Z is disabled.
    ''' </summary>
    Private Sub TXT_Z_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Z.Validating
        Try
            ValidateNumber(sender)
            Dim z As Double = sender.Text
            If TXT_Z.Enabled Then
                If z < MyZmin Or z > MyZmax Then Throw New Exception("Zmust be between " & Math.Round(MyZmin, 2) & " & " & Math.Round(MyZmax, 2))
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pr1_Validated(sender As Object, e As EventArgs) Handles TXT_Pr1.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' The text is converted to an integer and written back, so "2.6" becomes "3". The upper bound
    ''' is capped by Nstages: with To at 5 and Nstages at 4, From may be 0 to 4.
    ''' </summary>
    Private Sub TXT_Pr1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim s1 As Integer = sender.Text
            sender.Text = s1
            Dim s2 As Integer = Me.TXT_Pr2.Text
            ' The upper bound is the To stage, but never above Nstages.
            s2 = Math.Min(s2, DesignSections(nSectionCur).Nstages)
            Dim MIN As Integer = 0
            If s1 < MIN Or s1 > s2 Then Throw New Exception("Enter a stage between " & MIN & " and " & s2)
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pr2_Validated(sender As Object, e As EventArgs) Handles TXT_Pr2.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' The To stage must lie between the From stage (never taken below 0) and Nstages.
    ''' </summary>
    Private Sub TXT_Pr2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim s2 As Integer = sender.Text
            sender.Text = s2
            Dim MAX As Integer = DesignSections(nSectionCur).Nstages
            Dim s1 As Integer = Me.TXT_Pr1.Text
            s1 = Math.Max(0, s1)
            If s2 < s1 Or s2 > MAX Then Throw New Exception("Enter a stage between " & s1 & " and " & MAX)
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Px_Validated(sender As Object, e As EventArgs) Handles TXT_Px.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Any numeric value is allowed here, including a negative one; empty text becomes 0.
    ''' </summary>
    Private Sub TXT_Px_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Px.Validating
        Try
            ValidateNumber(sender)
            Dim act As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pz_Validated(sender As Object, e As EventArgs) Handles TXT_Pz.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_Pz_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Pz.Validating
        Try
            ValidateNumber(sender)
            Dim act As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_XkeepBack_Validated(sender As Object, e As EventArgs) Handles TXT_XkeepBack.Validated
        Me.ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' The keep-back distance must be zero or more, and an empty box is rejected.
    ''' </summary>
    Private Sub TXT_XkeepBack_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_XkeepBack.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim act As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Dim answer As Int32
        ' The reset warning appears only when results exist. If it is cancelled, GetValues stays
        ' False, nothing is written and no results are reset, yet the dialog still closes.
        If IsCalculated Then
            If LangNumber = 1 Then
                answer = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbNewLine &
                                     "Si desidera procedere?", MsgBoxStyle.OkCancel, MyProgName & " Avviso")
            Else
                answer = MsgBox("This action will reset project results." & vbNewLine &
                                     "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName & " WARNING")
            End If
            If answer = MsgBoxResult.Ok Then
                GetValues = True
                DesignSections(nSectionCur).IsCalculated = False
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False
            End If
        Else
            GetValues = True
        End If
        ' Resetting happens here, before the form hides, so it runs before the constructor writes
        ' the new values back.
        If GetValues Then ResetALLDesignSections(DesignSections)
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)

        Me.LAB_L1.Text = MyI.UnitL
        Me.LAB_FL1.Text = MyI.UnitF & "/" & MyI.UnitL
        Me.LAB_FL2.Text = MyI.UnitF & "/" & MyI.UnitL

    End Sub

    ''' <summary>
    ''' The radio buttons choose which stages receive Px, Pz and Z: every stage, a From-To range, or
    ''' only stage MyN.
    ''' </summary>
    Private Sub GetLineLoadForm(ByRef MyL As LineLoad, ByVal MyN As Integer)
        'LINE LOADS                          
        MyL.X = Me.TXT_X.Text
        If TXT_Name.Text = "" Then
            MyL.name = " "
        Else
            MyL.name = TXT_Name.Text
        End If

        ' Stage change stuff------------------
        Dim i As Integer
        Dim j, k As Integer
        '-------------------------------------
        If Me.RB_PrestALL.Checked Then
            ' The loop runs from 0 to Nstages inclusive, so the per-stage arrays must hold Nstages
            ' + 1 entries.
            For i = 0 To DesignSections(nSectionCur).Nstages
                MyL.Px(i) = CDbl(Me.TXT_Px.Text)
                MyL.Pz(i) = CDbl(Me.TXT_Pz.Text)
            Next
        End If
        If Me.RB_PrestFromTo.Checked Then
            j = CInt(Me.TXT_Pr1.Text)
            ' The upper index is capped at Stages.Count - 1; for example, To = 6 with five stages
            ' writes stages j through 4.
            k = Math.Min(CInt(Me.TXT_Pr2.Text), DesignSections(nSectionCur).Stages.Count - 1)
            For i = j To k
                MyL.Px(i) = CDbl(Me.TXT_Px.Text)
                MyL.Pz(i) = CDbl(Me.TXT_Pz.Text)
            Next
        End If
        If Me.RB_PrestThisStage.Checked Then
            MyL.Px(MyN) = CDbl(Me.TXT_Px.Text)
            MyL.Pz(MyN) = CDbl(Me.TXT_Pz.Text)
        End If

        ' For a surface load, TXT_Z is ignored and AdjustSurfaceLineLoad receives the section and
        ' its stages.
        If Me.CHK_Surface.Checked Then
            'SURFACE LOAD--------------------
            MyL.IsSurface = True
            AdjustSurfaceLineLoad(MyL, DesignSections(nSectionCur).Stages, DesignSections(nSectionCur))

        Else
            'Normal Line Load----------------
            MyL.IsSurface = False
            If Me.RB_PrestALL.Checked Then
                For i = 0 To DesignSections(nSectionCur).Nstages
                    MyL.Z(i) = CDbl(Me.TXT_Z.Text)
                Next
            End If
            If Me.RB_PrestFromTo.Checked Then
                j = CInt(Me.TXT_Pr1.Text)
                k = Math.Min(CInt(Me.TXT_Pr2.Text), DesignSections(nSectionCur).Stages.Count - 1)
                For i = j To k
                    MyL.Z(i) = CDbl(Me.TXT_Z.Text)
                Next
            End If
            If Me.RB_PrestThisStage.Checked Then
                MyL.Z(MyN) = CDbl(Me.TXT_Z.Text)
            End If
        End If

        If Me.CHK_KeepFromWall.Checked Then
            MyL.KeepBehindWall = True
        Else
            MyL.KeepBehindWall = False
        End If

        ' Text that fails to convert, including text left in a disabled box, stores 0.
        Try
            MyL.Xkeepback = CDbl(Me.TXT_XkeepBack.Text)
        Catch ex As Exception
            MyL.Xkeepback = 0
        End Try
        ' IsActive is written only for stage MyN, whichever stage scope the radio buttons select.
        MyL.IsActive(MyN) = CHK_Active.Checked
        MyL.CutOffAboveElevation = CHK_Cut.Checked
    End Sub

    ''' <summary>
    ''' Unchecking shows CHK_Cut and enables TXT_Z whether or not the load is on a wall.
    ''' </summary>
    Private Sub CHK_Surface_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Surface.CheckedChanged
        If CHK_Surface.Checked = True Then
            Me.TXT_Z.Enabled = False
            Me.CHK_Cut.Visible = False
        Else
            Me.TXT_Z.Enabled = True
            Me.CHK_Cut.Visible = True
        End If
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' The keep-back distance can be edited only while keeping behind the wall is checked.
    ''' </summary>
    Private Sub CHK_KeepFromWall_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_KeepFromWall.CheckedChanged
        Me.TXT_XkeepBack.Enabled = Me.CHK_KeepFromWall.Checked
    End Sub

    ''' <summary>
    ''' The From and To boxes are editable only while the From-To scope is selected.
    ''' </summary>
    Private Sub RB_PrestFromTo_CheckedChanged(sender As Object, e As EventArgs) Handles RB_PrestFromTo.CheckedChanged
        Me.TXT_Pr1.Enabled = Me.RB_PrestFromTo.Checked()
        Me.TXT_Pr2.Enabled = Me.RB_PrestFromTo.Checked()
    End Sub
End Class
