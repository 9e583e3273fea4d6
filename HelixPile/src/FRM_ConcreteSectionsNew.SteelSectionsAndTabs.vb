' Event handlers for the section editor form. They cover rebar drawing modes, the user
' reinforcement and steel beam grids, stirrup legs, tab visibility by section type, timber and
' grout sizes, the M-N envelope plot, GFRP and prestress material choice. Nearly every handler
' reads LST_ConcreteSections.SelectedIndex, uses it to pick the same entry in MyC1 (the editable
' sections) and DetailSec (their drawable detail), changes MyC1 first and then rebuilds DetailSec.
' Rebuilding happens through ResetDetailedSection or SetFromConcreteSection, and the handler then
' invalidates PIC_Draw1 so the picture is redrawn from the new detail. COMM_Current holds the
' active drawing command shared with the drawing code.
Imports System.ComponentModel
Imports DevExpress.XtraPrinting.Native
Imports DeepExCloud
Imports correlationControl

Partial Public Class FRM_ConcreteSectionsNew
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The three add toggles form an exclusive group. COMM_Current is zeroed first so that
    ''' releasing a toggle leaves no command active. If unpressing the other two raises their
    ''' PressedChanged handlers, those also zero COMM_Current, so the new command must be assigned
    ''' after them. Any tempBars in progress are discarded.
    ''' </summary>
    Private Sub TOG_Add_Line_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TOG_Add_Line.PressedChanged
        COMM_Current = 0
        If TOG_Add_Line.Pressed = True Then
            Me.TOG_Add_Single.Pressed = False
            Me.TOG_Add_Circular.Pressed = False
            COMM_Current = COMM_Draw_RebarLine
            tempBars = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the line toggle, selecting the single-bar drawing command.
    ''' </summary>
    Private Sub TOG_Add_Single_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TOG_Add_Single.PressedChanged
        COMM_Current = 0
        If TOG_Add_Single.Pressed = True Then
            Me.TOG_Add_Line.Pressed = False
            Me.TOG_Add_Circular.Pressed = False
            COMM_Current = COMM_Draw_RebarSingle
            tempBars = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the line toggle, selecting the circular-pattern drawing command.
    ''' </summary>
    Private Sub TOG_Add_Circular_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TOG_Add_Circular.PressedChanged
        COMM_Current = 0
        If TOG_Add_Circular.Pressed = True Then
            Me.TOG_Add_Line.Pressed = False
            Me.TOG_Add_Single.Pressed = False
            COMM_Current = COMM_Draw_RebarCircle
            tempBars = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Releases all three toggles and leaves no drawing command. Any handler raised by the
    ''' unpressing only zeroes COMM_Current again.
    ''' </summary>
    Private Sub ResetAddCommands()
        TOG_Add_Circular.Pressed = False
        TOG_Add_Line.Pressed = False
        TOG_Add_Single.Pressed = False
        COMM_Current = 0
    End Sub


    ''' <summary>
    ''' Removes every user reinforcement layer of the selected section, then rebuilds the grid and
    ''' the detailed section from the emptied list. With no selection the index is -1, and each line
    ''' then raises and is skipped under On Error Resume Next.
    ''' </summary>
    Private Sub BTN__Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_.Click
        On Error Resume Next
        Dim ID As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(ID).UserRebars.Clear()
        UpdateUserGrid(MyC1(ID), DGV_User)
        ResetDetailedSection(ID)
    End Sub

    ''' <summary>
    ''' Column 1 is the edit column, and row R is taken as UserRebars(R), so grid rows must stay in
    ''' the same order as the layer list. The layer object is handed to the edit form, after which
    ''' the detailed section and the grid are rebuilt from the model.
    ''' </summary>
    Private Sub DGV_User_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_User.CellContentClick
        On Error Resume Next
        Select Case e.ColumnIndex
            Case 1
                Dim R As Integer = e.RowIndex
                Dim I As Integer = LST_ConcreteSections.SelectedIndex
                Dim f As New FRM_ReinforcementLayerEdit(MyC1(I).UserRebars(R))
                ResetDetailedSection(I)
                UpdateUserGrid(MyC1(I), DGV_User)

                Me.Invalidate()
        End Select
    End Sub

    ''' <summary>
    ''' Row index recorded by UserDeletingRow for use in UserDeletedRow; -1 means none has been
    ''' recorded yet.
    ''' </summary>
    Private userRowBeingDeleted As Integer = -1

    ''' <summary>
    ''' Runs while the row still exists, so e.Row.Index still matches the position of the layer in
    ''' UserRebars.
    ''' </summary>
    Private Sub DGV_User_RecordDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV_User.UserDeletingRow
        userRowBeingDeleted = e.Row.Index
    End Sub

    ''' <summary>
    ''' This handles UserDeletedRow, so the grid row is already gone; the layer removed is the
    ''' row index recorded by UserDeletingRow, and the grid is then rebuilt from the model's layers.
    ''' </summary>
    Private Sub DGV_User_RowDeleted(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGV_User.UserDeletedRow
        On Error Resume Next
        Dim ID As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(ID).DeleteUserReinforcementLayer(userRowBeingDeleted)
        UpdateUserGrid(MyC1(ID), DGV_User)
        PIC_Draw1.Invalidate()
    End Sub

    ''' <summary>
    ''' The chosen view index is stored in the shared CUR_SEC_VIEW, and every DetailSec entry is
    ''' built with it, so all sections are rebuilt, not just the selected one. An error jumps to kr,
    ''' skipping the remaining rebuilds and the repaint.
    ''' </summary>
    Private Sub CBX_ShowReinforcement_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_ShowReinforcement.SelectedIndexChanged
        On Error GoTo kr
        CUR_SEC_VIEW = CBX_ShowReinforcement.SelectedIndex
        For i = 0 To MyC1.GetUpperBound(0)
            DetailSec(i) = New ConcreteDetailedSection
            DetailSec(i).SetFromConcreteSection(MyC1(i), 0, True, False, True, CUR_SEC_VIEW, isBeam, MyRCsolver.GeneralMode, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        Next
        PIC_Draw1.Invalidate()

        Me.Invalidate()

kr:
    End Sub

    ''' <summary>
    ''' Stores the chosen leg count, which comes from the combo text through implicit conversion.
    ''' Only in GeneralMode 0 is it copied into the first bottom and top shear rows. With nWgeneral
    ''' 1, legs beyond two go to single left and right rows that take C and R from the top row. For
    ''' example, 4 legs gives top and bottom N = 4 and left and right N = 2, while 2 or fewer sets
    ''' both side arrays to Nothing.
    ''' </summary>
    Private Sub CBX_N_of_stirrup_legs_SelectedChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_N_of_stirrup_legs.SelectionChangeCommitted
        On Error Resume Next
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(I).N_stirrup_legs = CBX_N_of_stirrup_legs.Text
        If MyRCsolver.GeneralMode = 0 Then


            Select Case nWgeneral
                Case 0
                    MyC1(I).RSbot(0).N = MyC1(I).N_stirrup_legs
                    MyC1(I).RStop(0).N = MyC1(I).N_stirrup_legs
                Case 1
                    MyC1(I).RSbot(0).N = MyC1(I).N_stirrup_legs
                    MyC1(I).RStop(0).N = MyC1(I).N_stirrup_legs
                    If MyC1(I).N_stirrup_legs > 2 Then
                        ' ReDim without Preserve replaces each side array with one fresh element,
                        ' dropping any earlier side rows.
                        ReDim MyC1(I).RSleft(0)
                        ReDim MyC1(I).RSright(0)
                        MyC1(I).RSleft(0).N = MyC1(I).N_stirrup_legs - 2
                        MyC1(I).RSright(0).N = MyC1(I).N_stirrup_legs - 2
                        MyC1(I).RSright(0).C = MyC1(I).RStop(0).C
                        MyC1(I).RSleft(0).C = MyC1(I).RStop(0).C
                        MyC1(I).RSleft(0).R = MyC1(I).RStop(0).R
                        MyC1(I).RSright(0).R = MyC1(I).RStop(0).R
                    Else
                        MyC1(I).RSleft = Nothing
                        MyC1(I).RSright = Nothing

                    End If


            End Select
        End If

        ' The detailed section is rebuilt directly, with the same arguments the view handler uses,
        ' so the drawing shows the new shear layout.
        DetailSec(I) = New ConcreteDetailedSection
        DetailSec(I).SetFromConcreteSection(MyC1(I), 0, True, False, True, CUR_SEC_VIEW, isBeam, MyRCsolver.GeneralMode, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        PIC_Draw1.Invalidate()

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The leg selector and its label are hidden for sheet pile, hollow bar and CFFP sections and
    ''' shown for every other type. MyC is only read here.
    ''' </summary>
    Private Sub ShowOrHideShearBarNumbers(ByRef MyC As ConcreteSection)

        Dim vis As Boolean = True
        If MyC.Type = ConcreteSectionType.SheetPile Or MyC.Type = ConcreteSectionType.HollowBar Or MyC.Type = ConcreteSectionType.CFFP_pile Then vis = False
        CBX_N_of_stirrup_legs.Visible = vis
        Label1.Visible = vis
    End Sub
    Private Sub CBX_N_of_stirrup_legs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_N_of_stirrup_legs.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Column 1 edits the positioned steel beam at row R, so SteelBMS must keep the grid's row
    ''' order. Afterwards the grid is rebuilt, and a non-empty list turns on both the check box and
    ''' HasSteelBeams; neither is turned off here.
    ''' </summary>
    Private Sub DGR_SteelBeams_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR_SteelBeams.CellContentClick
        On Error Resume Next


        Select Case e.ColumnIndex
            Case 1 'edit
                Dim R As Integer = e.RowIndex
                Dim I As Integer = LST_ConcreteSections.SelectedIndex
                Dim f As New FRM_PositionedSteelBeam(MyC1(I).SteelBMS(R))
                ResetDetailedSection(I)
                UpdateSteelSectionGrid(MyC1(I), DGR_SteelBeams)
                If MyC1(I).SteelBMS.Count > 0 Then
                    Me.CHK_HasSteelSections.Checked = True
                    MyC1(I).HasSteelBeams = True

                End If
                Me.Invalidate()
        End Select
    End Sub

    Private Sub DGR_SteelBeams_RowDeleting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR_SteelBeams.UserDeletingRow
        ' This handles UserDeletingRow, which runs before the grid drops the row, once for each
        ' row being deleted. SteelBMS must keep the same order as the grid rows.
        On Error Resume Next
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        Dim R As Integer = e.Row.Index
        MyC1(I).SteelBMS.RemoveAt(R)
        ResetDetailedSection(I)

        ' The draw scale is recomputed from the picture box size so that the drawing fits the
        ' section once the beam is gone.
        SCL = DetailSec(I).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width, LocalInfo)
        Me.Invalidate()
        PIC_Draw1.Invalidate()
    End Sub

    ''' <summary>
    ''' Empties the steel beam list and rebuilds the detailed section and the grid. HasSteelBeams
    ''' and its check box keep their current values.
    ''' </summary>
    Private Sub BTN_EraseAllSteelSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_EraseAllSteelSections.Click
        On Error Resume Next
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(I).SteelBMS.Clear()
        ResetDetailedSection(I)


        UpdateSteelSectionGrid(MyC1(I), DGR_SteelBeams)

        PIC_Draw1.Invalidate()
    End Sub

    ''' <summary>
    ''' Shared by both add buttons. The new beam takes its yield strength and modulus from Steel(0)
    ''' before it is passed to the edit form. It is then appended, and a non-empty list turns on the
    ''' check box and HasSteelBeams. Finally the detailed section is rebuilt and the draw scale
    ''' recomputed so that the new beam fits in view.
    ''' </summary>
    Private Sub BTN_AddSteelSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_AddSteelSection.Click, BTN_AddHollowBar.Click


        On Error Resume Next
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        Dim BL As New PositionedSteelBeam
        BL.BM.Fy = Steel(0).Fb
        BL.BM.E = Steel(0).E

        Dim f As New FRM_PositionedSteelBeam(BL)


        MyC1(I).SteelBMS.Add(BL)
        UpdateSteelSectionGrid(MyC1(I), DGR_SteelBeams)
        If MyC1(I).SteelBMS.Count > 0 Then
            Me.CHK_HasSteelSections.Checked = True
            MyC1(I).HasSteelBeams = True

        End If
        I = LST_ConcreteSections.SelectedIndex
        ResetDetailedSection(I)
        SCL = DetailSec(I).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width, LocalInfo)
        Me.Invalidate()

        PIC_Draw1.Invalidate()

    End Sub

    ''' <summary>
    ''' A user click copies the check state into the model and recomputes the draw scale from the
    ''' existing DetailSec entry, which is not rebuilt here.
    ''' </summary>
    Private Sub CHK_HasSteelSections_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_HasSteelSections.Click
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(I).HasSteelBeams = CHK_HasSteelSections.Checked
        I = LST_ConcreteSections.SelectedIndex
        SCL = DetailSec(I).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width, LocalInfo)
        Me.Invalidate()
        PIC_Draw1.Invalidate()
    End Sub

    ''' <summary>
    ''' Works on SteelBMS(0) of the selected section, so that list needs at least one beam. The
    ''' rotation typed in TXT_Rotation is applied to the beam before the copy. If GetValues returns
    ''' True, the name box shows the stored designation. The button's error is then cleared and the
    ''' detailed section rebuilt.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim BM As SteelBeam = MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0).BM
        Dim FR As New FRM_SteelBeam(BM, True, True, True, False)

        BM.Rotation = TXT_Rotation.Text
        InterfaceAdditionalFunctions.copySteelBeam(MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0), BM)
        If FR.GetValues = True Then
            TXT_SteelSectionName.Text = MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0).BM.DES
        End If
        ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(LST_ConcreteSections.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Same flow as the steel beam button, with the ductile iron pile form and its GetVALS result.
    ''' </summary>
    Private Sub BTN_ImportDuctilePipe1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ImportDuctilePipe1.Click


        Dim BM As SteelBeam = MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0).BM


        Dim FR As New FRM_DuctileIronPiles(BM)
        BM.Rotation = TXT_Rotation.Text
        InterfaceAdditionalFunctions.copySteelBeam(MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0), BM)
        If FR.GetVALS = True Then
            TXT_SteelSectionName.Text = MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0).BM.DES
        End If
        ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(LST_ConcreteSections.SelectedIndex)

    End Sub

#Region "clean Useless Tabs"
    ''' <summary>
    ''' Shows only the tabs that fit the section type. A steel section keeps TabSteelSection, a
    ''' timber section keeps TabTimber, and all other types get the concrete tabs, trimmed by
    ''' prestress type. The Contains checks stop Add from inserting a page twice and Remove from
    ''' acting on a page that is absent. Add appends at the end, so page order depends on the order
    ''' of earlier calls. User rebars are enabled only for the concrete case.
    ''' </summary>
    Friend Sub ChangeTabs(ByVal w As ConcreteSection)
        If w.Type = ConcreteSectionType.SteelSection Then

            GRB_UserRebars.Enabled = False

            If TabControl1.TabPages.Contains(TabSteelSection) = False Then
                TabControl1.TabPages.Add(TabSteelSection)
            End If


            If TabControl1.TabPages.Contains(TabProperties) Then
                TabControl1.TabPages.Remove(TabProperties)
            End If
            If TabControl1.TabPages.Contains(TabReinforcement) Then
                TabControl1.TabPages.Remove(TabReinforcement)
            End If
            If TabControl1.TabPages.Contains(TabSteelSectionsConc) Then
                TabControl1.TabPages.Remove(TabSteelSectionsConc)
            End If
            If TabControl1.TabPages.Contains(TabTimber) Then
                TabControl1.TabPages.Remove(TabTimber)
            End If
            If TabControl1.TabPages.Contains(TAB_PRESTRESSED) Then
                TabControl1.TabPages.Remove(TAB_PRESTRESSED)
            End If
            If TabControl1.TabPages.Contains(TAB_PRESTRESS_ADV) Then
                TabControl1.TabPages.Remove(TAB_PRESTRESS_ADV)
            End If
            PAN_PRESTRESS_TYPE.Visible = False
        Else
            If w.Type = ConcreteSectionType.Timber Then
                GRB_UserRebars.Enabled = False
                If TabControl1.TabPages.Contains(TabTimber) = False Then
                    TabControl1.TabPages.Add(TabTimber)
                End If
                If TabControl1.TabPages.Contains(TabProperties) Then
                    TabControl1.TabPages.Remove(TabProperties)
                End If
                If TabControl1.TabPages.Contains(TabReinforcement) Then
                    TabControl1.TabPages.Remove(TabReinforcement)
                End If
                If TabControl1.TabPages.Contains(TabSteelSectionsConc) Then
                    TabControl1.TabPages.Remove(TabSteelSectionsConc)
                End If
                If TabControl1.TabPages.Contains(TabSteelSection) Then
                    TabControl1.TabPages.Remove(TabSteelSection)
                End If
                If TabControl1.TabPages.Contains(TAB_PRESTRESSED) Then
                    TabControl1.TabPages.Remove(TAB_PRESTRESSED)
                End If
                If TabControl1.TabPages.Contains(TAB_PRESTRESS_ADV) Then
                    TabControl1.TabPages.Remove(TAB_PRESTRESS_ADV)
                End If
                PAN_PRESTRESS_TYPE.Visible = False
            Else
                GRB_UserRebars.Enabled = True
                If TabControl1.TabPages.Contains(TabSteelSection) Then
                    TabControl1.TabPages.Remove(TabSteelSection)
                End If
                If TabControl1.TabPages.Contains(TabProperties) = False Then
                    TabControl1.TabPages.Add(TabProperties)
                End If
                If TabControl1.TabPages.Contains(TabReinforcement) = False Then
                    TabControl1.TabPages.Add(TabReinforcement)
                End If
                If TabControl1.TabPages.Contains(TAB_PRESTRESSED) = False Then
                    TabControl1.TabPages.Add(TAB_PRESTRESSED)
                End If
                If TabControl1.TabPages.Contains(TAB_PRESTRESS_ADV) = False Then
                    TabControl1.TabPages.Add(TAB_PRESTRESS_ADV)
                End If
                If TabControl1.TabPages.Contains(TabSteelSectionsConc) = False Then
                    TabControl1.TabPages.Add(TabSteelSectionsConc)
                End If
                If TabControl1.TabPages.Contains(TabTimber) Then
                    TabControl1.TabPages.Remove(TabTimber)
                End If
                PAN_PRESTRESS_TYPE.Visible = True
                ' PlainUserRebars drops the steel-in-concrete and reinforcement tabs, and
                ' SteelBeam_PreStressed drops the basic prestress tab. Any other prestress type
                ' keeps all five concrete tabs added above.
                Select Case w.PRS.PrestressType

                    Case PrestressedTypesSpecial.PlainUserRebars
                        TabControl1.TabPages.Remove(TabSteelSectionsConc)
                        TabControl1.TabPages.Remove(TabReinforcement)
                    Case PrestressedTypesSpecial.SteelBeam_PreStressed
                        TabControl1.TabPages.Remove(TAB_PRESTRESSED)
                End Select


            End If
        End If


    End Sub

#End Region
    ''' <summary>
    ''' Runs only after Validating succeeds. It clears the error, rebuilds the detailed section with
    ''' the new rotation and then sets SelectedIndex back to its current value.
    ''' </summary>
    Private Sub TXT_Rotation_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Rotation.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            Dim I As Integer = .SelectedIndex
            ResetDetailedSection(I)
            .SelectedIndex = I
        End With
    End Sub
    ''' <summary>
    ''' ValidateNumber and the conversion to Double raise on bad text. The catch cancels the event,
    ''' which keeps focus in the box, and shows the message. The rotation goes to SteelBMS(0), and
    ''' BL is written back to the list so that the change is kept even if PositionedSteelBeam is a
    ''' value type.
    ''' </summary>
    Private Sub TXT_Rotation_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Rotation.Validating
        Try
            ValidateNumber(sender)
            Dim Val As Double = sender.Text
            Val = TXT_Rotation.Text
            Dim BL As PositionedSteelBeam = MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0)
            BL.BM.Rotation = Val
            MyC1(LST_ConcreteSections.SelectedIndex).SteelBMS(0) = BL
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Assigns the rotation and swallows any exception raised by the Rotation setter.
    ''' </summary>
    Private Sub SetBMrot(ByRef B As SteelBeam, ByRef val As Double)
        Try
            B.Rotation = val
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' GroupBox7 is shown exactly when the check box is checked, and the flag is stored on the
    ''' section. After that the draw scale is recomputed from the existing detailed section.
    ''' </summary>
    Private Sub CHK_SteelSecHasConc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_SteelSecHasConc.Click
        Dim I As Integer

        I = LST_ConcreteSections.SelectedIndex
        If Me.CHK_SteelSecHasConc.Checked = True Then
            Me.GroupBox7.Visible = True
        Else
            Me.GroupBox7.Visible = False
        End If
        MyC1(I).SteelSecHasConc = Me.CHK_SteelSecHasConc.Checked
        I = LST_ConcreteSections.SelectedIndex
        SCL = DetailSec(I).SetDrawScale(0, 0, PIC_Draw1.Height, PIC_Draw1.Width, LocalInfo)
        Me.Invalidate()

        PIC_Draw1.Invalidate()
    End Sub
    ''' <summary>
    ''' Same post-validation refresh as the rotation box.
    ''' </summary>
    Private Sub TXT_GroutDiameter_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_GroutDiameter.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            Dim I As Integer = .SelectedIndex
            ResetDetailedSection(I)
            .SelectedIndex = I
        End With
    End Sub
    ''' <summary>
    ''' The grout diameter is mirrored into TXT_R and stored as the section height H. Bad text is
    ''' rejected through the same Cancel and ErrorProvider path as the rotation box.
    ''' </summary>
    Private Sub TXT_GroutDiameter_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_GroutDiameter.Validating
        Try
            ValidateNumber(sender)
            Dim Val As Double = sender.Text
            TXT_R.Text = TXT_GroutDiameter.Text

            Val = TXT_GroutDiameter.Text
            MyC1(LST_ConcreteSections.SelectedIndex).H = Val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same post-validation refresh as the rotation box.
    ''' </summary>
    Private Sub TXT_Dtimber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Dtimber.Validated
        ErrorProvider1.SetError(sender, "")
        With LST_ConcreteSections
            Dim I As Integer = .SelectedIndex
            ResetDetailedSection(I)
            .SelectedIndex = I
        End With
    End Sub
    ''' <summary>
    ''' The timber diameter is handled the same way as the grout diameter: it is copied to TXT_R and
    ''' stored as H.
    ''' </summary>
    Private Sub TXT_Dtimber_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Dtimber.Validating
        Try
            ValidateNumber(sender)
            Dim Val As Double = sender.Text
            TXT_R.Text = TXT_Dtimber.Text

            Val = TXT_Dtimber.Text
            MyC1(LST_ConcreteSections.SelectedIndex).H = Val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the timber material index and shows that material's Fc from Project3D.Timber. With no
    ''' selection the lookups raise and are skipped under On Error Resume Next.
    ''' </summary>
    Private Sub CBX_TimberMat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_TimberMat.SelectedIndexChanged
        On Error Resume Next

        MyC1(LST_ConcreteSections.SelectedIndex).TimberMatIndex = CBX_TimberMat.SelectedIndex
        CBX_Fc.Text = Project3D.Timber(MyC1(LST_ConcreteSections.SelectedIndex).TimberMatIndex).Fc
    End Sub

    Private Sub CHK_SteelSecHasConc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_SteelSecHasConc.CheckedChanged

    End Sub

    Private Sub Panel3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel3.Paint

    End Sub
    Private Sub BTN_GEN_ENV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_GEN_ENV.Click
        Try

            ' The old curves are cleared first, so any exception below, which is reported, leaves
            ' the plot empty instead of showing a stale envelope.
            Me.CVP.clearCurves()
            ' The envelope is computed on the copy MYCS, so setting Fc, Fy and the design
            ' strengths does not change the stored section. The concrete code comes from
            ' DesignSections(0), not from the selected section.
            Dim Detail As New ConcreteDetailedSection, MYCS As New ConcreteSection(0)
            Dim II As Integer, concCode As Integer
            II = LST_ConcreteSections.SelectedIndex
            MyC1(II).Copy(MYCS)
            concCode = DesignSections(0).ConcCodeIndex

            MYCS.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
            MYCS.Pass_Fcd_Fyd(ConcreteCodes(concCode))
            Detail.SetFromConcreteSection(MYCS, 0, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
            Dim PHI_minus As Double
            ' The material factor is taken from the GFRP design code and passed to
            ' GenerateEnvelope.
            PHI_minus = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(True, True)

            Detail.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, MYCS, ConcreteCodes(concCode), PHI_minus, Project3D.GeneralInfo, False, False, 0)
            CVP.XAxisTitle = "Moment M (" & GeneralInfo.UnitM & ")"
            CVP.YAxisTitle = "Axial Load N(" & GeneralInfo.UnitF & ")"


            ' Menv and Nenv, filled by GenerateEnvelope, are plotted as a single curve, with
            ' moment on the x axis and axial load on the y axis.
            CVP.addCurve(New GraphCurve("M-N", Color.Red, Detail.Menv, Detail.Nenv))

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The GFRP and rebar steel panels always have opposite visibility. CheckedChanged also fires
    ''' when Checked is set from code, so loading a section updates the panels without writing to
    ''' the model.
    ''' </summary>
    Private Sub CHK_UseGFRP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseGFRP.CheckedChanged
        Me.PAN_GFRP.Visible = Me.CHK_UseGFRP.Checked
        Me.PAN_RebarSteel.Visible = Not Me.PAN_GFRP.Visible
    End Sub

    ''' <summary>
    ''' Only a user click writes UseGFRP, so setting the check box from code leaves the model
    ''' unchanged.
    ''' </summary>
    Private Sub CHK_UseGFRP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseGFRP.Click
        Dim i = LST_ConcreteSections.SelectedIndex
        MyC1(i).UseGFRP = CHK_UseGFRP.Checked
    End Sub

    ''' <summary>
    ''' The guard skips the handler when nothing is selected (index -1). The sub type index is
    ''' stored as PrestressType, and the tabs are then recomputed because ChangeTabs trims pages by
    ''' that value.
    ''' </summary>
    Private Sub CBX_ConcSectionSubType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_ConcSectionSubType.SelectedIndexChanged
        Dim i = LST_ConcreteSections.SelectedIndex
        If i >= 0 Then
            MyC1(i).PRS.PrestressType = CBX_ConcSectionSubType.SelectedIndex
            ChangeTabs(MyC1(i))
            ResetDetailedSection(i)
            Invalidate()
        End If

    End Sub


    ''' <summary>
    ''' Combo index ranges pick the material: 0 and 1 give Steel, 2 and 3 give Timber, and 4 and
    ''' above give GFRP. For example, index 3 gives Timber with PrestressBarIndex 3. An index of -1
    ''' is stored as 0 by Math.Max and falls in the Steel range. The user bars are then reset from
    ''' the matching PrestressedReinforcements entry.
    ''' </summary>
    Private Sub CBX_MAT_TYPE_PRESTRESS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_MAT_TYPE_PRESTRESS.SelectedIndexChanged
        Dim i = LST_ConcreteSections.SelectedIndex
        If i >= 0 Then
            MyC1(i).PRS.PrestressBarIndex = Math.Max(CBX_MAT_TYPE_PRESTRESS.SelectedIndex, 0)
            If CBX_MAT_TYPE_PRESTRESS.SelectedIndex < 2 Then MyC1(i).PRS.PrestressMatType = MatTypeSpecial.Steel
            If CBX_MAT_TYPE_PRESTRESS.SelectedIndex > 1 And CBX_MAT_TYPE_PRESTRESS.SelectedIndex < 4 Then MyC1(i).PRS.PrestressMatType = MatTypeSpecial.Timber
            If CBX_MAT_TYPE_PRESTRESS.SelectedIndex > 3 Then MyC1(i).PRS.PrestressMatType = MatTypeSpecial.GFRP
            MyC1(i).PRS.ResetUserBars(Project3D.PrestressedReinforcements(MyC1(i).PRS.PrestressBarIndex))
            ResetDetailedSection(i)
            Invalidate()
        End If

    End Sub



End Class
