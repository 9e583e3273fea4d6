' Lets the user edit the bars of the concrete section selected in LST_ConcreteSections, and draws
' that section with its bars. Most handlers read the selected index n, write the edit into
' MyC1(n), then call ResetDetailedSection(n). That call rebuilds DetailSec(n) from MyC1(n) and
' invalidates PIC_Draw1, so the paint handler redraws at a newly computed scale SCL. The mouse
' handlers share COMM_Current, ClickIs, Spos1, Spos2 and tempBars: moving the mouse previews a bar
' layer in tempBars, and clicking commits it to MyC1(n).UserRebars. Double-clicking a drawn bar
' jumps to the control that edits it, and the grid helpers list user layers, steel sections and
' prestress sets in list order.
Partial Public Class FRM_ConcreteSectionsNew
    Inherits Form
#Region "TEXT BOX EVENTS"
    'TEXT BOX EVENTS
    Private Sub TXT_Nrtop_Validated(sender As Object, e As EventArgs) Handles TXT_NRtop.Validated
        ' The Validating handler runs first and cancels on bad input, so reaching here means the
        ' text passed and any earlier error mark can be cleared.
        ErrorProvider1.SetError(sender, "")

        Dim v As String = sender.text
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        ' The text is converted implicitly, and Validating has already raised any value below 2 to
        ' 2.
        MyC1(n).RStop(0).N = sender.Text
        ' While the bottom panel is hidden, the bottom layer takes the same bar count as the top;
        ' any failure in that copy is ignored.
        If Panel_Rebars_Bot.Visible = False Then
            Try
                MyC1(n).RSbot(0).N = sender.Text
                TXT_NRbot.Text = MyC1(n).RSbot(0).N
            Catch ex As Exception

            End Try
        End If
        ' The detailed section is rebuilt so that the drawing shows the new count.
        ResetDetailedSection(n)
        Me.Invalidate()
    End Sub
    Private Sub TXT_Nrbot_Validated(sender As Object, e As EventArgs) Handles TXT_NRbot.Validated
        ErrorProvider1.SetError(sender, "")

        Dim v As String = sender.text
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(n).RSbot(0).N = sender.Text

        ResetDetailedSection(n)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Shared by both count boxes. Any exception, whether from ValidatePositiveNumber or from
    ''' converting the text to Integer, cancels the focus change and shows the message on the box.
    ''' For example "1" is rewritten as "2", and "abc" fails the conversion and is rejected.
    ''' </summary>
    Private Sub TXT_nRtop_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_NRtop.Validating, TXT_NRbot.Validating
        Try

            ValidatePositiveNumber(sender)
            Dim in1 As Integer = sender.text
            If in1 < 2 Then
                in1 = 2
                sender.text = in1
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)

        End Try
    End Sub
#Region "MODIFIED COLORS ON GRIDS"
#End Region

    ''' <summary>
    ''' Keeps DetailSec index-aligned with MyC1. The array is grown when it is shorter, an entry is
    ''' created the first time it is needed, and that entry is refilled from MyC1(n). SLAB is passed
    ''' as False only when the section uses user rebar layers, and IsW is True only for circular
    ''' sections. n is not modified despite ByRef.
    ''' </summary>
    Private Sub ResetDetailedSection(ByRef n As Integer)
        Dim SLAB As Boolean = True

        If MyC1(n).UseUserRebars Then SLAB = False

        ' Example: if MyC1 runs 0..4 and DetailSec runs 0..2, ReDim Preserve extends DetailSec to
        ' 0..4 and keeps entries 0..2; entries 3 and 4 stay Nothing until the next line fills the
        ' one needed.
        If DetailSec.GetUpperBound(0) < MyC1.GetUpperBound(0) Then
            Dim iii As Integer = MyC1.GetUpperBound(0)
            ReDim Preserve DetailSec(iii)
        End If

        If DetailSec(n) Is Nothing Then DetailSec(n) = New ConcreteDetailedSection
        Dim IsW As Boolean
        If MyC1(n).Type = ConcreteSectionType.circularSection Then IsW = True
        ' The rebuild draws on the section, the solver mode and the project's concrete, rebar
        ' steel and general info, so a change to any of these needs this call again.
        DetailSec(n).SetFromConcreteSection(MyC1(n), 0, SLAB, IsW, False, 0, isBeam, MyRCsolver.GeneralMode, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        PIC_Draw1.Invalidate()
    End Sub
    Private Sub CBX_Rtop_SelectedIndexChanged() Handles CBX_Rtop.SelectedIndexChanged
        ' With Resume Next, any failing statement is skipped and the following ones still run, so
        ' ResetDetailedSection is reached even when a step fails.
        On Error Resume Next
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        Dim i As Integer = CBX_Rtop.SelectedIndex
        Dim REBname As String = CBX_Rtop.SelectedItem
        If i >= 0 Then
            MyC1(n).RStop(0).R = RebarFrom(Rebars, REBname)
            MyC1(n).RStop(0).N = Val(TXT_NRtop.Text)
            ' Total area is the single-bar area times the count, rounded to 3 decimals; for
            ' example a bar area of 0.785 with 4 bars gives 3.14.
            MyC1(n).RStop(0).Ast = Math.Round(MyC1(n).RStop(0).R.Ast * MyC1(n).RStop(0).N, 3)
            ' When nWgeneral is 1, the bottom layer is kept as an exact copy of the top layer.
            If nWgeneral = 1 Then
                MyC1(n).RSbot(0).R = MyC1(n).RStop(0).R
                MyC1(n).RSbot(0).N = MyC1(n).RStop(0).N
                MyC1(n).RSbot(0).Ast = MyC1(n).RStop(0).Ast
            End If

            ' The bar size changed, so one clearance value is recomputed from the other;
            ' ClearanceType decides which is recomputed.
            If MyC1(n).ClearanceType = 1 Then
                MyC1(n).SetCvalueAll()
            Else
                MyC1(n).SetCclearFromC()
            End If
        End If
        ResetDetailedSection(n)
    End Sub
    Private Sub CBX_Rbot_SelectedIndexChanged() Handles CBX_Rbot.SelectedIndexChanged
        On Error Resume Next
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        Dim i As Integer = CBX_Rbot.SelectedIndex
        Dim REBname As String = CBX_Rbot.SelectedItem
        If i >= 0 Then
            MyC1(n).RSbot(0).R = RebarFrom(Rebars, REBname)
            ' Unlike the top handler, this does not use Val, so non-numeric text raises an error
            ' and Resume Next skips to the next statement.
            MyC1(n).RSbot(0).N = TXT_NRbot.Text
            MyC1(n).RSbot(0).Ast = Math.Round(MyC1(n).RSbot(0).R.Ast * MyC1(n).RSbot(0).N, 3)
            If MyC1(n).ClearanceType = 1 Then
                MyC1(n).SetCvalueAll()
            Else
                MyC1(n).SetCclearFromC()
            End If


        End If
        ResetDetailedSection(n)
    End Sub
    ''' <summary>
    ''' Replaces Rv with the named bar and rounds its area. The clearance values and their text
    ''' boxes are refreshed through SetAndUpdateCvaluesAndTextBoxes instead of ResetDetailedSection.
    ''' </summary>
    Private Sub CBX_Rv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Rv.SelectedIndexChanged
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        Dim i As Integer = CBX_Rv.SelectedIndex
        Dim REBname As String = CBX_Rv.SelectedItem
        If i >= 0 Then
            MyC1(n).Rv = RebarFrom(Rebars, REBname)
            MyC1(n).Rv.Ast = Math.Round(MyC1(n).Rv.Ast, 3)
        End If

        SetAndUpdateCvaluesAndTextBoxes(MyC1(n))


    End Sub
    ''' <summary>
    ''' Empty or single-space text counts as 0. Whatever bf holds after the FRM_Estimate_Beff
    ''' constructor returns is written to both the text box and the section.
    ''' </summary>
    Private Sub BTN_EST_Beff_Click() Handles BTN_EST_Beff.Click
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        Dim bf As Double
        If TXT_Bf.Text = "" Or TXT_Bf.Text = " " Then bf = 0 Else bf = TXT_Bf.Text
        Dim z As Integer = 0
        Dim BEFF As New FRM_Estimate_Beff(z, n, bf)
        TXT_Bf.Text = bf
        MyC1(n).Bf = bf
        ResetDetailedSection(n)
    End Sub
    ''' <summary>
    ''' The bar indices and the clearance are passed to FRM_ClearenceCalculations. Their values
    ''' after its constructor returns are written back to all three clearance boxes and both combo
    ''' boxes.
    ''' </summary>
    Private Sub BTN_EST_Clearance_Click() Handles BTN_EST_Clearance.Click
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        Dim n1 As Integer = CBX_Rtop.SelectedIndex
        Dim n2 As Integer = CBX_Rv.SelectedIndex
        Dim c As Double
        If TXT_C.Text = "" Or TXT_C.Text = " " Then c = 0 Else c = TXT_C.Text
        Dim CL As New FRM_ClearenceCalculations(n1, n2, c, n)
        TXT_C.Text = c
        TXT_Ctop.Text = c
        TXT_Cbot.Text = c
        CBX_Rtop.SelectedIndex = n1
        CBX_Rv.SelectedIndex = n2

    End Sub
    ''' <summary>
    ''' One handler for every section-type button; each button's Tag holds the ConcreteSectionType
    ''' value assigned to the section.
    ''' </summary>
    Private Sub BTN_Type_Rect_Click(sender As Object, e As EventArgs) Handles BTN_Type_Rect.Click, BTN_Type_T_section.Click, BTN_Type_ReverseT.Click, BTN_Type_Gamma.Click, BTN_Type_Circular.Click, BTN_CircularHollow.Click,
        BTN_Octagon.Click, BTN_Steel.Click, BTN_Timber.Click
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).Type = sender.tag

        ' Types 0 to 3 get default flange and web sizes only where these are still zero. The order
        ' matters because Bf is derived from Tw: with H = 0.6 this gives Tf 0.15, Tw 0.3 and Bf
        ' 0.9.
        Select Case MyC1(LST_ConcreteSections.SelectedIndex).Type
            Case 0, 1, 2, 3
                If MyC1(LST_ConcreteSections.SelectedIndex).Tf = 0 Then MyC1(LST_ConcreteSections.SelectedIndex).Tf = Math.Round(MyC1(LST_ConcreteSections.SelectedIndex).H / 4, 3)
                If MyC1(LST_ConcreteSections.SelectedIndex).Tw = 0 Then MyC1(LST_ConcreteSections.SelectedIndex).Tw = Math.Round(MyC1(LST_ConcreteSections.SelectedIndex).H / 2, 3)
                If MyC1(LST_ConcreteSections.SelectedIndex).Bf = 0 Then MyC1(LST_ConcreteSections.SelectedIndex).Bf = Math.Round(MyC1(LST_ConcreteSections.SelectedIndex).Tw * 3, 3)
            Case ConcreteSectionType.SteelBeam
                ' A steel-beam section is kept with exactly one positioned beam; a list of any
                ' other length is replaced by one new beam.
                If MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS.Count <> 1 Then
                    MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS.Clear()
                    MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS.Add(New PositionedSteelBeam)
                End If
                MyC1(LST_ConcreteSections.SelectedIndex).HasSteelBeams = True
                MyC1(LST_ConcreteSections.SelectedIndex).UseUserRebars = False
                MyC1(LST_ConcreteSections.SelectedIndex).H = 0
                CHK_SteelSecHasConc.Checked = False
                GroupBox7.Visible = False
                GRB_UserRebars.Enabled = False
            ' Every other type drops all steel beams and user rebars.
            Case Else
                MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS.Clear()
                MyC1(LST_ConcreteSections.SelectedIndex).HasSteelBeams = False
                MyC1(LST_ConcreteSections.SelectedIndex).UseUserRebars = False
                GRB_UserRebars.Enabled = False
        End Select
        ChangeTabs(MyC1(LST_ConcreteSections.SelectedIndex))
        ' SCL is reset here; the paint handler computes it again from the picture box size.
        SCL = 0
        UpdateSectionImageOptions(MyC1(LST_ConcreteSections.SelectedIndex))
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With
        UpdateMyForm(MyC1(LST_ConcreteSections.SelectedIndex))
        PIC_Draw1.Invalidate()
        Me.Invalidate()
    End Sub
#End Region

#Region "PICTURE BOX DRAWING"

    ''' <summary>
    ''' The scale is fitted to the current picture box size on every paint. Any error jumps to L0,
    ''' which skips the rest of the drawing. The tempBars preview is drawn only while a draw command
    ''' is active (COMM_Current of 1 or more), with a size of 10 times the scale and never less than
    ''' 10.
    ''' </summary>
    Private Sub PIC1_Paint(sender As Object, e As PaintEventArgs)
        On Error GoTo L0
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        SCL = DetailSec(n).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width, LocalInfo)
        Dim isW As Boolean
        If MyC1(n).Type = ConcreteSectionType.circularSection Then isW = True
        DetailSec(n).Draw(e.Graphics, isW, True, SCL, 0, 0, LocalInfo, DetailSec(n).GRP, CUR_SEC_VIEW, False, True)

        DetailSec(n).DrawSelectedDetectionPaths(e.Graphics)
        If COMM_Current >= 1 Then
            DetailSec(n).DrawPositionedRebars(e.Graphics, tempBars, False, 0, 0, SCL, Math.Max(SCL, 1) * 10, LocalInfo, Color.Black)
        End If
L0:
    End Sub


    ''' <summary>
    ''' Updates hover detection, then converts pixels to section coordinates. X is Left plus the
    ''' rounded value of e.X / SCL. Y is Top minus the rounded value of e.Y / SCL, because screen Y
    ''' grows downward. For example, with Left −200, SCL 0.5 and e.X 100, x is −200 + 200 = 0.
    ''' </summary>
    Public Sub PIC1_MouseMove(sender As Object, e As MouseEventArgs)
        On Error Resume Next
        Dim x As Double, Y As Double
        Dim S1 As String
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        DetailSec(n).SetDetectionStates(e.X, e.Y)
        PIC_Draw1.Invalidate()


        x = LocalInfo.Left + Math.Round(e.X / SCL, 0)
        Y = LocalInfo.Top - Math.Round(e.Y / SCL, 0)
        LAB_X.Text = "x: " & CStr(x) & " mm"
        LAB_Y.Text = "y: " & CStr(Y) & " mm"
        S1 = DetailSec(n).ReturnRebarDetectionString
        Dim tempLayer As ReinforcementLayer
        Select Case COMM_Current
            Case COMM_Draw_RebarLine
                ' ClickIs counts the clicks made so far in the current draw command.
                If ClickIs < 1 Then S1 = "Select 1st point for rebar line"
                If ClickIs = 1 Then
                    S1 = "Select 2nd point for rebar line"
                    Spos2.x = x
                    Spos2.y = Y
                    ' tempBars is rebuilt on every move so that the preview line of 4 top-type
                    ' bars follows the cursor from the first point.
                    Erase tempBars
                    tempLayer = New ReinforcementLayer
                    tempLayer.X1 = Spos1.x
                    tempLayer.Y1 = Spos1.y
                    tempLayer.X2 = Spos2.x
                    tempLayer.Y2 = Spos2.y
                    tempLayer.nBars = 4
                    tempLayer.R = MyC1(n).RStop(0).R
                    tempLayer.Placement = CUR_SEC_VIEW
                    Erase tempBars
                    DetailSec(n).Add_ReinforcementLine(tempLayer, "temp", tempBars)
                End If
            ' In single-bar mode the preview is one top-type bar placed at the cursor.
            Case COMM_Draw_RebarSingle
                S1 = "Select point to add rebar"
                If ClickIs < 1 Then
                    tempLayer = New ReinforcementLayer
                    Spos1.x = x
                    Spos1.y = Y
                    tempLayer.X1 = Spos1.x
                    tempLayer.Y1 = Spos1.y
                    tempLayer.nBars = 1
                    tempLayer.R = MyC1(n).RStop(0).R
                    tempLayer.Placement = CUR_SEC_VIEW
                    Erase tempBars
                    DetailSec(n).Add_ReinforcementLine(tempLayer, "temp", tempBars)

                End If
        End Select
        TXT_Detect.Text = S1
    End Sub
    ''' <summary>
    ''' Uses the same pixel-to-section conversion as MouseMove, so the bar is placed exactly where
    ''' the preview was shown.
    ''' </summary>
    Private Sub PIC_Draw1_MouseClick(sender As Object, e As MouseEventArgs) Handles PIC_Draw1.MouseClick
        On Error Resume Next
        Dim x As Double, Y As Double
        Dim tempLayer As ReinforcementLayer
        Dim n As Integer
        x = LocalInfo.Left + Math.Round(e.X / SCL, 0)
        Y = LocalInfo.Top - Math.Round(e.Y / SCL, 0)

        Select Case COMM_Current
            Case COMM_Draw_RebarLine
                ClickIs += 1
                ' The first click only stores the start point; the second click builds the layer.
                If ClickIs = 1 Then
                    Spos1.x = x
                    Spos1.y = Y
                    PIC_Draw1.Invalidate()
                ElseIf ClickIs = 2 Then
                    Spos2.x = x
                    Spos2.y = Y
                    tempLayer = New ReinforcementLayer
                    tempLayer.X1 = Spos1.x
                    tempLayer.Y1 = Spos1.y
                    tempLayer.X2 = Spos2.x
                    tempLayer.Y2 = Spos2.y
                    tempLayer.nBars = 4
                    n = LST_ConcreteSections.SelectedIndex
                    tempLayer.R = MyC1(n).RStop(0).R
                    ' The layer is shown in FRM_ReinforcementLayerEdit before it is stored.
                    ' AddReinforcementLine appends a slot, which is then overwritten by this layer
                    ' at the last index.
                    Dim obj As New FRM_ReinforcementLayerEdit(tempLayer)
                    MyC1(n).AddReinforcementLine()
                    MyC1(n).UserRebars(MyC1(n).UserRebars.Count - 1) = tempLayer
                    ResetDetailedSection(n)
                    UpdateUserGrid(MyC1(n), DGV_User)
                    ' Resetting ClickIs and the add commands ends the command, so the next click
                    ' starts over.
                    ClickIs = 0
                    ResetAddCommands()
                    Me.Invalidate()
                    PIC_Draw1.Invalidate()
                End If
            Case COMM_Draw_RebarSingle

                ClickIs += 1
                If ClickIs >= 1 Then
                    tempLayer = New ReinforcementLayer
                    Spos1.x = x
                    Spos1.y = Y
                    tempLayer.X1 = Spos1.x
                    tempLayer.Y1 = Spos1.y
                    ' A single bar takes only the clicked point and one bar; X2 and Y2 are copied
                    ' from whatever Spos2 holds.
                    tempLayer.X2 = Spos2.x
                    tempLayer.Y2 = Spos2.y
                    tempLayer.nBars = 1
                    n = LST_ConcreteSections.SelectedIndex
                    tempLayer.R = MyC1(n).RStop(0).R
                    Dim obj As New FRM_ReinforcementLayerEdit(tempLayer)
                    MyC1(n).AddReinforcementLine()
                    MyC1(n).UserRebars(MyC1(n).UserRebars.Count - 1) = tempLayer
                    ResetDetailedSection(n)
                    UpdateUserGrid(MyC1(n), DGV_User)
                    ClickIs = 0
                    ResetAddCommands()
                    Me.Invalidate()
                    PIC_Draw1.Invalidate()
                End If
        End Select
    End Sub
    Private Sub PIC_Draw1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PIC_Draw1.MouseDoubleClick
        On Error Resume Next
        ' Acts on the detailed section of the currently selected concrete section.
        Handle_DoubleClick(DetailSec(LST_ConcreteSections.SelectedIndex))
    End Sub
    ''' <summary>
    ''' Scans every selected bar and branches on its group name. TOP, LEFT and RIGHT focus the top
    ''' bar combo, and BOTTOM focuses the bottom one, both on the first tab. Names starting with
    ''' "GROUP" open that user layer for editing. Any error jumps to L4 and ends the scan.
    ''' </summary>
    Private Sub Handle_DoubleClick(ByRef thisSec As ConcreteDetailedSection)
        On Error GoTo L4
        If thisSec.MyRB Is Nothing Then GoTo L4
        For i = 0 To thisSec.MyRB.GetUpperBound(0)
            'find all selected rebars
            If thisSec.MyRB(i).IsSelected = True Then
                Dim S As String
                S = thisSec.MyRB(i).GROUP.ToUpper
                Select Case S
                    Case "TOP"
                        CBX_Rtop.Focus()
                        TabControl1.SelectedIndex = 0
                    Case "BOTTOM"
                        CBX_Rbot.Focus()
                        TabControl1.SelectedIndex = 0
                    Case "LEFT"
                        CBX_Rtop.Focus()
                        TabControl1.SelectedIndex = 0
                    Case "RIGHT"
                        CBX_Rtop.Focus()
                        TabControl1.SelectedIndex = 0
                End Select
                If thisSec.MyRB(i).GROUP.ToUpper.StartsWith("GROUP") Then
                    ' The number after the first 6 characters is 1-based, matching the grid's
                    ' "Group k" labels; for example "Group 3" gives "3", so j becomes 2.
                    S = thisSec.MyRB(i).GROUP.Substring(6, thisSec.MyRB(i).GROUP.Length - 6)
                    Dim j As Integer
                    j = S
                    j = S - 1

                    'edit user layer group
                    Dim n As Integer = LST_ConcreteSections.SelectedIndex
                    Dim obj As New FRM_ReinforcementLayerEdit(MyC1(n).UserRebars(j))
                    ' The section and the grid are refreshed after the edit form, then the second
                    ' tab is shown.
                    ResetDetailedSection(n)
                    UpdateUserGrid(MyC1(n), DGV_User)
                    TabControl1.SelectedIndex = 1
                    Me.Invalidate()
                End If

            End If
        Next
L4:
    End Sub


#End Region

#Region "USER REBAR LAYERS"
    ''' <summary>
    ''' Only switches which panels are visible and enabled; the model is updated in the Click
    ''' handler.
    ''' </summary>
    Private Sub CHK_UseCustomReinforcement_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseCustomReinforcement.CheckedChanged
        GRB_User.Visible = CHK_UseCustomReinforcement.Checked
        If CHK_UseCustomReinforcement.Checked Then
            Panel_Rebars_Bot.Enabled = False
            Panel_Rebars_Top.Enabled = False
        Else
            Panel_Rebars_Bot.Enabled = True
            Panel_Rebars_Top.Enabled = True
        End If
        PAN_UserRebars.Visible = CHK_UseCustomReinforcement.Checked
    End Sub
    Private Sub CHK_UseCustomReinforcement_Clicked(sender As Object, e As EventArgs) Handles CHK_UseCustomReinforcement.Click
        On Error Resume Next
        Dim n = LST_ConcreteSections.SelectedIndex
        ' Stores the choice in the section, rebuilds the drawing, and adds the reinforcement tab
        ' when it is absent or removes it when it is present.
        MyC1(n).UseUserRebars = CHK_UseCustomReinforcement.Checked
        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With
        If CHK_UseCustomReinforcement.Checked Then
            If Not TabControl1.TabPages.Contains(TabReinforcement) Then
                TabControl1.TabPages.Add(TabReinforcement)
            End If
        Else
            If TabControl1.TabPages.Contains(TabReinforcement) Then
                TabControl1.TabPages.Remove(TabReinforcement)
            End If
        End If
        PIC_Draw1.Invalidate()
        Me.Invalidate()
    End Sub
    Private Sub BTN_ResetUserBars_Click() Handles BTN_ResetUserBars.Click
        On Error Resume Next
        Dim n As Integer = LST_ConcreteSections.SelectedIndex
        ' In BasicPositive and GeneralLinear modes, both layers are raised to at least 2 bars
        ' before the user layers are regenerated.
        If MyRCsolver.GeneralMode = SolverMode.BasicPositive Or MyRCsolver.GeneralMode = SolverMode.GeneralLinear Then
            MyC1(n).RStop(0).N = Math.Max(MyC1(n).RStop(0).N, 2)
            MyC1(n).RSbot(0).N = Math.Max(MyC1(n).RSbot(0).N, 2)
        End If
        ' User layers are cleared and rebuilt from the general layout read from DetailSec(n).
        ' DetailSec(n) is only rebuilt after that, at the end of this handler.
        MyC1(n).UserRebars.Clear()
        MyC1(n).ResetUserBarLinesFromGeneral(DetailSec(n))

        TXT_NRbot.Text = MyC1(n).RSbot(0).N
        TXT_NRtop.Text = MyC1(n).RStop(0).N

        UpdateUserGrid(MyC1(n), DGV_User)
        ResetDetailedSection(n)

    End Sub
    ''' <summary>
    ''' Lists one row per user layer, numbered from 1, with its bar count and bar name; a Nothing
    ''' list leaves the grid empty.
    ''' </summary>
    Private Sub UpdateUserGrid(ByRef C As ConcreteSection, ByRef D As DataGridView)
        D.Rows.Clear()
        If C.UserRebars IsNot Nothing Then
            For i = 0 To C.UserRebars.Count - 1
                D.Rows.Add()
                D(0, i).Value = "Group " & i + 1
                D(1, i).Value = C.UserRebars(i).nBars & " bars " & C.UserRebars(i).R.Name
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lists each positioned steel beam by number and designation.
    ''' </summary>
    Private Sub UpdateSteelSectionGrid(ByRef C As ConcreteSection, ByRef D As DataGridView)
        D.Rows.Clear()
        If C.SteelBMS.Count <> 0 Then
            For i = 0 To C.SteelBMS.Count - 1
                D.Rows.Add()
                D(0, i).Value = "Section " & i + 1
                D(1, i).Value = ": " & C.SteelBMS(i).BM.DES
            Next
        End If
    End Sub
    Private Sub UpdatePrestressUserGrid(ByRef C As ConcreteSection, ByRef D As DataGridView)
        D.Rows.Clear()
        ' With no strands the grid is left empty; otherwise each set gets one row, numbered from
        ' 1.
        If C.PRS.PrestressStrands.Count = 0 Then Exit Sub
        For i = 0 To C.PRS.PrestressStrands.Count - 1
            D.Rows.Add()
            D(0, i).Value = "Group " & i + 1
            D(1, i).Value = C.PRS.PrestressStrands(i).nBars & " set " & C.PRS.PrestressStrands(i).R.Name
        Next
    End Sub

#End Region

End Class
