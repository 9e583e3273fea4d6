' Switches the support editor's input controls to match the chosen support type: strut, raker,
' pile, slab, fixed, spring, or one of three grid and strip types. Each handler receives the
' checked state of its own option. When checked, it reloads CBX_Index from the matching Project3D
' collection and reselects MySPIndex, or falls back to 0. It then writes a default X position from
' the current wall of design section nSectionCur and enables or hides the panels that apply,
' finishing with DisableNotApplicableItemsForTwoWalls and a type code (0 to 5). EnableGRBoxes and
' ShowStrutSlabBoxes reset shared groups, so each handler sets its own overrides after calling
' them. The unchecked branches undo only a few type-specific controls and leave the rest to the
' handler of the newly checked type.
Partial Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the form up for a strut when IsChecked is True. The strut list depends on the selected
    ''' material, so CBX_SectionType must already hold the wanted material before this runs.
    ''' </summary>
    Private Sub RB_Strut_CheckedChanged(ByVal IsChecked As Boolean)

        Dim Nd As Integer

        If IsChecked = True Then

            Me.CHK_AllowTension.Visible = True
            Me.EfgGroupBox10.Visible = True


            Dim i As Integer

            ' A negative nSectionCur is clamped to the first design section, so -1 reads
            ' DesignSections(0).
            Dim nn As Integer = nSectionCur

            If nn < 0 Then nn = 0

            ' Arguments are unbraced, load, thermal and spring. Struts show the unbraced and
            ' thermal groups, but GroupBox1 (thermal) is disabled again further down unless the
            ' two-wall spring case re-enables it.
            ShowStrutSlabBoxes(True, False, True, False)


            ' PAN_AngB is only ever shown here and is left as it was for other shapes.
            If Project3D.DesignSections(nn).ShapeType = cShapes.cRectangular Then Me.PAN_AngB.Visible = True

            GRB_Temperature.Visible = True


            ' Cleared before the Try so stale names from another support type never remain, even
            ' if loading fails.
            CBX_Index.Items.Clear()
            Try
                CBX_SectionType.Visible = True
                ' Material index picks the source list: concrete reads Struts, timber reads
                ' TimberStrutSections and steel reads HydraulicStruts. An index matching none of
                ' them, such as -1, leaves the list empty.
                Select Case CBX_SectionType.SelectedIndex
                    Case MaterialTypeEnum.i_Concrete
                        Nd = Project3D.Struts.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.Struts(i).name)
                        Next
                    Case MaterialTypeEnum.i_Timber
                        Nd = Project3D.TimberStrutSections.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.TimberStrutSections(i).Name)
                        Next

                    Case MaterialTypeEnum.i_Steel
                        Nd = Project3D.HydraulicStruts.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.HydraulicStruts(i).Name)
                        Next
                End Select


                ' MySPIndex keeps its position if it fits the rebuilt list and otherwise falls
                ' back to 0. If the list is empty, no item is selected.
                If MySPIndex <= CBX_Index.Items.Count - 1 Then
                    CBX_Index.SelectedIndex = MySPIndex
                ElseIf CBX_Index.Items.Count > 0 Then
                    CBX_Index.SelectedIndex = 0
                End If

                ' Runs after the list is built. With False it enables GRB_4, GRB_5, TXT_S and the
                ' prestress group, which the lines below partly override.
                EnableGRBoxes(False)
                ' Default X is the wall's far face, X + W. For example, X = 2.0 and W = 0.5 give
                ' 2.5, which is converted to text by the assignment.
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W
                Me.TXT_Lfix.Enabled = False
                Me.TXT_Lfree.Enabled = True
                Me.CBX_Index.Enabled = True
                Me.CHK_NonLinear.Enabled = False
                Me.TXT_Angle.Enabled = False ''added in. 
                Me.TXT_LLslab.Enabled = False
                Me.GRB_Unbraced.Enabled = True
                Me.Label21.Visible = True
                Me.TXT_LuH.Visible = True
                Me.LAB_L9.Visible = True

                Me.CHK_UserUnbraced.Enabled = True
                Me.TXT_LLslab.Enabled = False
                Me.TXT_K.Enabled = False

                Me.RBTN_EditSection.Enabled = True
                Me.GRB_PrestressOptions.Enabled = True
                Me.CHK_AutoLength.Visible = True
                ' Must follow ShowStrutSlabBoxes, which enabled GroupBox1. Putting it earlier
                ' would leave the thermal group always editable.
                Me.GroupBox1.Enabled = False

                'For two wall problems. 


                If Project3D.DesignSections(nn).UseRightWall Then

                    ' A strut spans two walls only when the section uses a right wall and both
                    ' wall indices are set (0 or more) and different. In that case the length
                    ' comes from the two walls, so auto length is hidden.
                    If MySP.WallIndexEnd >= 0 And MySP.WallIndex >= 0 And MySP.WallIndex <> MySP.WallIndexEnd Then

                        Me.CHK_AutoLength.Visible = False

                        If Project3D.DesignSections(nn).UseSprings Then Me.GroupBox1.Enabled = True

                    End If

                End If

                Me.PAN_Rfix.Visible = False
                Me.SLAB_EffectI.Enabled = False
                Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled ''

                ' Type code 1 identifies a strut to the two-wall filter.
                DisableNotApplicableItemsForTwoWalls(1, MySP)

                Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nn).UseSprings
                CBX_SectionType.Visible = True

            Catch ex As Exception

            End Try
            ' Placed after the Try so the angle stays locked for struts even if a step above threw
            ' and skipped the rest.
            Me.TXT_Angle.Enabled = False

        Else
            ' Unchecking only hides the tension option. The handler for the new type sets
            ' everything else.
            Me.CHK_AllowTension.Visible = False

        End If

        ' The strut prestress warning follows the checked state both ways, so it disappears as
        ' soon as another type is chosen.
        LAB_PRESTRESS_WARNING_STRUTS.Visible = IsChecked

    End Sub
    ''' <summary>
    ''' Sets the form up for a raker. It loads the same three material lists as a strut but enables
    ''' the angle and shows the heel block panel.
    ''' </summary>
    Private Sub RB_Raker_CheckedChanged(ByVal IsChecked As Boolean)


        Dim Nd As Integer
        If IsChecked = True Then
            CBX_Index.Items.Clear()

            GRB_Temperature.Visible = True
            Dim nn As Integer = nSectionCur
            If nn < 0 Then nn = 0

            ' As for struts, the angle panel is only shown for rectangular sections.
            If Project3D.DesignSections(nn).ShapeType = cShapes.cRectangular Then Me.PAN_AngB.Visible = True


            Dim i As Integer


            Try
                CBX_SectionType.Visible = True
                Select Case CBX_SectionType.SelectedIndex
                    Case MaterialTypeEnum.i_Concrete
                        Nd = Project3D.Struts.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.Struts(i).name)
                        Next
                    Case MaterialTypeEnum.i_Timber
                        Nd = Project3D.TimberStrutSections.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.TimberStrutSections(i).Name)
                        Next

                    Case MaterialTypeEnum.i_Steel
                        Nd = Project3D.HydraulicStruts.Count - 1

                        For i = 0 To Nd
                            CBX_Index.Items.Add(Project3D.HydraulicStruts(i).Name)
                        Next
                End Select

                ' Same reselection rule as the strut list: MySPIndex is kept if it fits, otherwise
                ' 0. A MySPIndex of -1 leaves nothing selected.
                If MySPIndex <= CBX_Index.Items.Count - 1 Then
                    CBX_Index.SelectedIndex = MySPIndex
                ElseIf CBX_Index.Items.Count > 0 Then
                    CBX_Index.SelectedIndex = 0
                End If
                ' All four optional groups are hidden for rakers. GRB_Unbraced is enabled below
                ' but stays invisible.
                ShowStrutSlabBoxes(False, False, False, False)
                EfgGroupBox10.Visible = False
                EnableGRBoxes(False)
                ' Rakers also default to the far face of the wall, X + W.
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W
                Me.TXT_Lfix.Enabled = False
                Me.TXT_Lfree.Enabled = True
                Me.CBX_Index.Enabled = True
                Me.CHK_NonLinear.Enabled = False
                ' Unlike struts, the raker angle is user-editable.
                Me.TXT_Angle.Enabled = True
                Me.TXT_LLslab.Enabled = False
                Me.GRB_Unbraced.Enabled = True
                Me.Label21.Visible = True
                Me.TXT_LuH.Visible = True
                Me.LAB_L9.Visible = True

                Me.CHK_UserUnbraced.Enabled = True
                Me.TXT_LLslab.Enabled = False
                Me.TXT_K.Enabled = False

                Me.RBTN_EditSection.Enabled = True
                Me.GRB_PrestressOptions.Enabled = True
                Me.PAN_Rfix.Visible = False

                Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nn).UseSprings
                Me.SLAB_EffectI.Enabled = False
                Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled
                Me.GroupBox1.Enabled = False

                ' Code 2 is shared with piles.
                DisableNotApplicableItemsForTwoWalls(2, MySP)


                Me.CHK_AllowTension.Visible = True

                ' Auto length is always hidden for rakers, with no two-wall check as in the strut
                ' case.
                Me.CHK_AutoLength.Visible = False

                CBX_SectionType.Visible = True

            Catch ex As Exception

            End Try

            ' Outside the Try, so the heel block panel follows the checked state even when loading
            ' the lists failed.
            Me.PAN_HeelBlock.Visible = True
        Else
            Me.PAN_HeelBlock.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Sets the form up for a pile. Piles take their list from NonHelicalSections with no material
    ''' choice, so the section type box is hidden.
    ''' </summary>
    Private Sub RB_Pile_CheckedChanged(ByVal IsChecked As Boolean)

        If IsChecked = True Then
            CBX_Index.Items.Clear()

            GRB_Temperature.Visible = False
            Dim nn As Integer = nSectionCur
            ' Clamp to the first section when no current section is set.
            If nn < 0 Then nn = 0

            If Project3D.DesignSections(nn).ShapeType = cShapes.cRectangular Then Me.PAN_AngB.Visible = True
            Dim Nd As Integer

            Try
                Me.CBX_Index.Visible = True
                Me.ShowStrutSlabBoxes(False, False, False, False)
                Me.EfgGroupBox10.Visible = False
                Me.EnableGRBoxes(False)


                ' Every non-helical section is listed by name, in collection order.
                For Each sec In Project3D.NonHelicalSections
                    Me.CBX_Index.Items.Add(sec.Name)
                Next
                Nd = Project3D.NonHelicalSections.Count - 1

                ' Nd is Count - 1, so with three sections a MySPIndex of 5 falls back to 0, while
                ' 2 stays selected.
                If MySPIndex <= Nd Then
                    CBX_Index.SelectedIndex = MySPIndex
                ElseIf Nd >= 0 Then
                    CBX_Index.SelectedIndex = 0
                End If
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W
                ' Piles are the strut-like type here that enable the fixed length as well as the
                ' free length.
                Me.TXT_Lfix.Enabled = True
                Me.TXT_Lfree.Enabled = True
                Me.CBX_Index.Enabled = True
                Me.CHK_NonLinear.Enabled = False
                Me.TXT_Angle.Enabled = True
                Me.TXT_LLslab.Enabled = False
                Me.GRB_Unbraced.Enabled = True
                Me.Label21.Visible = True
                Me.TXT_LuH.Visible = True
                Me.LAB_L9.Visible = True

                Me.CHK_UserUnbraced.Enabled = True
                Me.TXT_LLslab.Enabled = False
                Me.TXT_K.Enabled = False

                Me.RBTN_EditSection.Enabled = True
                Me.GRB_PrestressOptions.Enabled = True

                Me.PAN_Rfix.Visible = False

                Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nn).UseSprings
                Me.SLAB_EffectI.Enabled = False
                Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled
                Me.GroupBox1.Enabled = False

                DisableNotApplicableItemsForTwoWalls(2, MySP)

                Me.CHK_AllowTension.Visible = True

                Me.CHK_AutoLength.Visible = False
                Me.CBX_Index.Visible = True
                Me.Panel3.Enabled = True
                Me.CBX_Index.Enabled = True
                Me.RBTN_EditSection.Enabled = True
                Me.CBX_SectionType.Visible = False
                Me.PAN_PileTypeMethod.Visible = True


            Catch ex As Exception

            End Try
            ' Repeated after the Try so the section type box is hidden even if an exception
            ' skipped the assignment inside it.
            Me.CBX_SectionType.Visible = False

        Else

            ' The pile method panel exists only for piles and is hidden when another type is
            ' picked.
            Me.PAN_PileTypeMethod.Visible = False

        End If


    End Sub
    ''' <summary>
    ''' Sets the form up for a slab. It also decides whether the load and prestress inputs appear,
    ''' which is applied at the end for both checked and unchecked states.
    ''' </summary>
    Private Sub RB_Slab_CheckedChanged(ByVal IsChecked As Boolean)

        Dim i, nd As Integer
        ' Stays True unless the slab's support ends on a second wall. It also stays True when an
        ' exception skips the test.
        Dim ShowLoadBoxAndPrestress As Boolean = True

        If IsChecked = True Then

            CBX_Index.Items.Clear()

            Me.CHK_TreatAsBaseSlab.Enabled = True
            Me.CHK_TreatAsBaseSlab.Visible = True

            Me.PAN_AngB.Visible = False
            GRB_Temperature.Visible = False

            Me.EfgGroupBox10.Visible = True
            ' The base reaction group tracks CHK_TreatAsBaseSlab at the moment the slab option is
            ' chosen.
            Me.GRB_BaseReaction.Visible = Me.CHK_TreatAsBaseSlab.Checked
            Dim nn As Integer = nSectionCur
            If nn < 0 Then nn = 0


            Try

                ' Slabs is read as an array. An empty array gives an upper bound of -1, so the
                ' loop adds nothing.
                nd = Project3D.Slabs.GetUpperBound(0)
                For i = 0 To nd
                    Me.CBX_Index.Items.Add(Project3D.Slabs(i).Name)
                Next

                If MySPIndex <= nd Then
                    CBX_Index.SelectedIndex = MySPIndex
                ElseIf nd >= 0 Then
                    CBX_Index.SelectedIndex = 0
                End If

                ' Slabs show the unbraced, load and thermal groups, but not the spring group.
                Me.ShowStrutSlabBoxes(True, True, True, False)
                Me.EnableGRBoxes(False)
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W
                Me.TXT_Lfix.Enabled = False
                Me.TXT_Lfree.Enabled = True
                Me.CBX_Index.Enabled = True
                Me.CHK_NonLinear.Enabled = False
                Me.TXT_Angle.Enabled = False  ''added in. 
                Me.TXT_LLslab.Enabled = True
                Me.GRB_Unbraced.Enabled = True

                ' The horizontal unbraced length label and box are hidden for slabs, although the
                ' unbraced group itself stays shown.
                Me.Label21.Visible = False
                Me.TXT_LuH.Visible = False
                Me.LAB_L9.Visible = False

                Me.CHK_UserUnbraced.Enabled = True
                Me.TXT_LLslab.Enabled = True
                Me.TXT_K.Enabled = False
                Me.RBTN_EditSection.Enabled = True

                Me.SLAB_EffectI.Enabled = False
                Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled

                ' When both wall indices are set, prestress is disabled. The slab stiffness and
                ' moment connection controls appear only if the section uses springs or FE.
                If (MySP.WallIndex >= 0 And MySP.WallIndexEnd >= 0) Then
                    GRB_PrestressOptions.Enabled = False

                    If Project3D.DesignSections(nn).UseSprings Or Project3D.DesignSections(nn).UseFE Then
                        Me.SLAB_EffectI.Enabled = True ''Reinstated because of bug from earlier version. 
                        Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled


                        Me.SLAB_EffectI.Visible = True
                        Me.DRP_MomentConnect.Visible = True
                    Else
                        Me.SLAB_EffectI.Visible = False
                        Me.DRP_MomentConnect.Visible = False
                    End If

                Else
                    GRB_PrestressOptions.Enabled = True
                End If


                ' Under FE the stiffness and moment controls are shown and enabled for any slab,
                ' including single-wall ones that the test above left untouched.
                If Project3D.DesignSections(nn).UseFE Then  'Allowing for the slab to be linear elastic or loaded as the base slab in a multi-shoring system.
                    Me.SLAB_EffectI.Enabled = True
                    Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled
                    Me.SLAB_EffectI.Visible = True
                    Me.DRP_MomentConnect.Visible = True
                End If

                Me.PAN_Rfix.Visible = False
                Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nn).UseSprings
                DisableNotApplicableItemsForTwoWalls(3, MySP)

                Me.CHK_AutoLength.Visible = True

                'For two wall problems. 
                If Project3D.DesignSections(nn).UseRightWall Then

                    ' Same two-wall test as struts: different, non-negative wall indices on a
                    ' right-wall section hide auto length.
                    If MySP.WallIndexEnd >= 0 And MySP.WallIndex >= 0 And MySP.WallIndex <> MySP.WallIndexEnd Then

                        Me.CHK_AutoLength.Visible = False

                        If Project3D.DesignSections(nn).UseSprings Then Me.GroupBox1.Enabled = True

                    End If

                End If

                ' The load box and prestress inputs are shown only when the support at
                ' MySPindexNew has no end wall (WallIndexEnd below 0).
                If Project3D.DesignSections(nn).Supports(MySPindexNew).WallIndexEnd < 0 Then
                    ShowLoadBoxAndPrestress = True
                Else
                    ShowLoadBoxAndPrestress = False
                End If

            Catch ex As Exception

            End Try

            ' Hidden whenever the slab is checked, whether or not the Try finished.
            Me.CBX_Permanent.Visible = False
            Me.TXT_Angle.Enabled = False
            Me.CHK_TreatAsBaseSlab.Visible = True
            CBX_SectionType.Visible = False


        Else  ''Base slab (multiple shoring method)
            ShowLoadBoxAndPrestress = True

            ' When the slab option is unchecked, the permanent option returns and the base slab
            ' controls are hidden.
            Me.CBX_Permanent.Visible = True
            Me.CHK_TreatAsBaseSlab.Visible = False
            Me.GRB_BaseReaction.Visible = False

        End If

        ' Applied in both branches. After unchecking, these three controls are always visible
        ' again.
        Me.CHK_AdjustPrestress.Visible = ShowLoadBoxAndPrestress
        Me.TXT_Prestress.Visible = ShowLoadBoxAndPrestress
        Me.LAB_F8.Visible = ShowLoadBoxAndPrestress

    End Sub
    ''' <summary>
    ''' Sets the form up for a fixed support. No section list applies, so CBX_Index is locked, and
    ''' the point defaults to mid-wall.
    ''' </summary>
    Private Sub RB_Fixed_CheckedChanged(ByVal IsChecked As Boolean)

        If IsChecked Then


            ' Called first because it re-enables CBX_Index. The Enabled = False lines after it
            ' would be undone if the order were swapped.
            EnableGRBoxes(True)

            Me.EfgGroupBox10.Visible = False
            GRB_Temperature.Visible = False
            Me.CBX_Index.Enabled = False

            Me.CBX_Index.Enabled = False
            Dim nn As Integer = nSectionCur
            If nn < 0 Then nn = 0

            ' Mid-wall rather than the far face: X = 2.0 and W = 0.5 give 2.25.
            Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W / 2.0
            Me.TXT_Angle.Enabled = False
            Me.TXT_LLslab.Enabled = False
            Me.GRB_Unbraced.Enabled = False
            ' Unchecking raises CHK_UserUnbraced_CheckedChanged when the box was checked, which
            ' disables TXT_LuH and TXT_LuV.
            Me.CHK_UserUnbraced.Checked = False
            Me.CHK_UserUnbraced.Enabled = False
            Me.TXT_LLslab.Enabled = False
            Me.TXT_Z.Enabled = True
            Me.RBTN_EditSection.Enabled = False
            Me.GRB_PrestressOptions.Enabled = False

            Me.PAN_Rfix.Visible = False
            Me.SLAB_EffectI.Enabled = False
            Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled
            Me.CHK_AutoLength.Visible = False
            Me.GroupBox1.Enabled = False

            ' Code 4 identifies a fixed support.
            DisableNotApplicableItemsForTwoWalls(4, MySP)
            ShowStrutSlabBoxes(False, False, False, False)
            Me.PAN_StiffnessOptions.Visible = False
            PAN_AngB.Visible = False
            CBX_SectionType.Visible = False

        End If

    End Sub
    ''' <summary>
    ''' Sets the form up for a spring. Whether the elastic-plastic material inputs show depends on
    ''' both the non-linear and use-material checkboxes.
    ''' </summary>
    Private Sub RB_Spring_CheckedChanged(ByVal IsChecked As Boolean)

        Dim Nd As Integer
        ' Collects whether the elastic-plastic material controls are shown. It is applied to eight
        ' controls at the end in both branches.
        Dim aa As Boolean = False

        If IsChecked Then
            EnableGRBoxes(True)


            GRB_Temperature.Visible = False

            Dim nn As Integer = nSectionCur
            If nn < 0 Then nn = 0

            Me.TXT_K.Enabled = True
            Me.CHK_NonLinear.Enabled = True

            Nd = Springs.GetUpperBound(0)

            CBX_Index.Items.Clear()
            Me.SLAB_EffectI.Enabled = False
            Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled
            Me.EfgGroupBox10.Visible = False
            Try
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W / 2.0

                Me.CHK_NonLinear.Enabled = True
                ' A non-linear spring uses force limits instead of rotational stiffness. A linear
                ' spring does the reverse and never shows the material controls.
                If Me.CHK_NonLinear.Checked = True Then

                    Me.TXT_FSP_MAX.Enabled = True
                    Me.TXT_FSP_MIN.Enabled = True
                    Me.TXT_Krot.Enabled = False
                    If Me.CHK_ELPL_UseMaterial.Checked = True Then
                        aa = True
                    Else
                        aa = False
                    End If

                    Me.GRB_PrestressOptions.Enabled = True

                Else

                    Me.TXT_FSP_MAX.Enabled = False
                    Me.TXT_FSP_MIN.Enabled = False
                    Me.TXT_Krot.Enabled = True
                    aa = False
                    Me.GRB_PrestressOptions.Enabled = False

                End If
                ShowStrutSlabBoxes(False, False, False, True)

                Me.GroupBox1.Enabled = False
                Me.TXT_Lfix.Enabled = False
                Me.TXT_LLslab.Enabled = False
                Me.GRB_Unbraced.Enabled = False
                Me.CHK_UserUnbraced.Checked = False
                Me.CHK_UserUnbraced.Enabled = False
                Me.TXT_LLslab.Enabled = False
                Me.RBTN_EditSection.Enabled = False
                Me.PAN_Rfix.Visible = False

                Me.CHK_AutoLength.Visible = False

                ' The non-linear option is only visible when the current section uses springs.
                Me.CHK_NonLinear.Visible = Project3D.DesignSections(nn).UseSprings


            Catch ex As Exception

                ' On an exception the X default is retried and the index box locked, so the form
                ' still gets a mid-wall position.
                Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W / 2.0
                Me.CBX_Index.Enabled = False
            End Try

            ' These run on both the normal and exception paths. They leave the angle, spacing and
            ' prestress controls enabled whatever branch ran above, overriding
            ' EnableGRBoxes(True).
            Me.TXT_Angle.Enabled = True
            Me.TXT_S.Enabled = True
            Me.GRB_PrestressOptions.Enabled = True


            Me.GRB_PrestressOptions.Enabled = True
            CBX_SectionType.Visible = False


            DisableNotApplicableItemsForTwoWalls(5, MySP)


        Else
            ' When unchecked, every non-linear control is disabled, and aa is False so the
            ' material controls are hidden below.
            Me.CHK_NonLinear.Enabled = False
            Me.CHK_NonLinear.Visible = False
            Me.TXT_Krot.Enabled = False
            Me.TXT_FSP_MAX.Enabled = False
            Me.TXT_FSP_MIN.Enabled = False
            aa = False
            CBX_SectionType.Visible = False

        End If

        Me.LAB_ELPL1.Visible = aa
        Me.LAB_ELPL2.Visible = aa
        Me.LAB_ELPL3.Visible = aa
        Me.LAB_ELPL4.Visible = aa
        Me.CBX_ELPL_MatIndex.Visible = aa
        Me.CBX_MatType.Visible = aa
        Me.TXT_ELPL_Stiff.Visible = aa
        Me.EfgGroupBox7.Visible = aa

    End Sub
    ''' <summary>
    ''' Sets the form up for reinforcement strips or grids. TYP selects the list: 8 for SteelStrips,
    ''' 9 for GeoGrids and 10 for GeoTextiles.
    ''' </summary>
    Private Sub RB_GRIDS_CheckedChanged(ByVal IsChecked As Boolean, ByRef TYP As Integer)

        If IsChecked Then

            Me.GRB_Temperature.Visible = False

            Me.CBX_Index.Items.Clear()

            Dim i, nd As Integer
            Dim nn As Integer = nSectionCur
            If nn < 0 Then nn = 0


            If Project3D.DesignSections(nn).ShapeType = cShapes.cRectangular Then Me.PAN_AngB.Visible = True

            ' The helical option is hidden for these types in both the checked and unchecked
            ' branches.
            Me.CHK_IsHelical.Enabled = False
            Me.CHK_IsHelical.Visible = False

            Me.ShowStrutSlabBoxes(False, False, False, False)
            Me.EfgGroupBox10.Visible = False

            Me.PAN_Width.Visible = True

            ' Any TYP other than 8, 9 or 10 leaves the list empty, so no item is selected unless
            ' MySPIndex is -1.
            Select Case TYP
                Case 8


                    nd = Project3D.SteelStrips.Count - 1

                    For i = 0 To nd
                        Me.CBX_Index.Items.Add(Project3D.SteelStrips(i).Name)
                    Next

                Case 9

                    nd = Project3D.GeoGrids.Count - 1

                    For i = 0 To nd
                        Me.CBX_Index.Items.Add(Project3D.GeoGrids(i).Name)
                    Next

                Case 10

                    nd = Project3D.GeoTextiles.Count - 1

                    For i = 0 To nd
                        Me.CBX_Index.Items.Add(Project3D.GeoTextiles(i).Name)
                    Next

            End Select

            ' Measured from the combo box after loading, so it covers whichever collection was
            ' chosen.
            nd = Me.CBX_Index.Items.Count - 1

            If MySPIndex <= nd Then
                CBX_Index.SelectedIndex = MySPIndex
            ElseIf nd >= 0 Then
                CBX_Index.SelectedIndex = 0
            End If

            Me.EnableGRBoxes(False)
            Me.TXT_X.Text = Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.X + Project3D.DesignSections(nn).Staging(MySP.WallIndex).MyWall.W
            Me.TXT_Lfix.Enabled = True
            Me.TXT_Lfree.Enabled = True
            Me.CBX_Index.Enabled = True
            Me.CHK_NonLinear.Enabled = False
            Me.TXT_Angle.Enabled = True
            Me.TXT_LLslab.Enabled = False
            Me.GRB_Unbraced.Enabled = False
            Me.CHK_UserUnbraced.Checked = False
            Me.CHK_UserUnbraced.Enabled = False
            Me.TXT_LLslab.Enabled = False
            Me.TXT_K.Enabled = False
            Me.RBTN_EditSection.Enabled = True
            Me.GRB_PrestressOptions.Enabled = True
            ' The rotational fixity panel starts shown for spring or FE sections. The right-wall
            ' block below may hide it again.
            If Project3D.DesignSections(nn).UseSprings Or Project3D.DesignSections(nn).UseFE Then
                Me.PAN_Rfix.Visible = True
            Else
                Me.PAN_Rfix.Visible = False
            End If

            Me.CHK_AutoLength.Enabled = False
            Me.GroupBox1.Enabled = False

            ' On a right-wall section, a support spanning two different walls has PAN_Rfix hidden.
            ' Any other support keeps it shown.
            If (Project3D.DesignSections(nn).UseSprings Or Project3D.DesignSections(nDesignSection).UseFE) AndAlso Project3D.DesignSections(nn).UseRightWall Then


                'For two wall problems. 

                If MySP.WallIndexEnd >= 0 And MySP.WallIndex >= 0 And MySP.WallIndex <> MySP.WallIndexEnd Then


                    Me.PAN_Rfix.Visible = False

                Else
                    Me.PAN_Rfix.Visible = True


                End If

            End If
            Me.SLAB_EffectI.Enabled = False
            Me.DRP_MomentConnect.Enabled = Me.SLAB_EffectI.Enabled

            ' Code 0 is used for the strip and grid types.
            DisableNotApplicableItemsForTwoWalls(0, MySP)


            Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nn).UseSprings
            ' Stiffness options show for spring sections and also whenever UseFE is set on the
            ' section at nDesignSection.
            If Project3D.DesignSections(nDesignSection).UseFE Then Me.PAN_StiffnessOptions.Visible = True


        Else
            Me.CHK_IsHelical.Enabled = False
            Me.CHK_IsHelical.Visible = False
            CBX_SectionType.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Enables the shared input groups. Passing True disables GRB_4, GRB_5, TXT_S and the prestress
    ''' group. CBX_Index, GRB_3 and TXT_Z are enabled on every call, so callers must lock them
    ''' afterwards if needed.
    ''' </summary>
    Private Sub EnableGRBoxes(ByVal IsFixedOrSpring As Boolean)
        Dim IsEnabled As Boolean = True
        If IsFixedOrSpring = True Then
            IsEnabled = False
        End If

        Me.CBX_Index.Enabled = True

        ' Any exception from these two assignments is caught and ignored, and the remaining steps
        ' still run.
        Try
            Me.GRB_3.Enabled = True
            Me.TXT_Z.Enabled = True
        Catch ex As Exception
        End Try

        Me.GRB_4.Enabled = IsEnabled
        Me.GRB_5.Enabled = IsEnabled
        Me.TXT_S.Enabled = IsEnabled
        Me.GRB_PrestressOptions.Enabled = IsEnabled

        ' Support type index 5 keeps GRB_5 enabled even when IsFixedOrSpring is True.
        If CBX_SupportType.SelectedIndex = 5 Then
            Me.GRB_5.Enabled = True
        End If

        ' Repeats the effect of IsEnabled for the prestress group, so it is always disabled when
        ' IsFixedOrSpring is True.
        If IsFixedOrSpring Then Me.GRB_PrestressOptions.Enabled = False

        ' PAN_SlabOpt depends only on support type index 3 and is hidden for every other index.
        If Me.CBX_SupportType.SelectedIndex = 3 Then
            Me.PAN_SlabOpt.Visible = True
        Else
            Me.PAN_SlabOpt.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Sets each group's Visible and Enabled to the same value, so a shown group is also editable
    ''' until a caller overrides it.
    ''' </summary>
    Public Sub ShowStrutSlabBoxes(ByVal ShowUnbracedB As Boolean, ByVal ShowLoadB As Boolean, ByVal ShowThermalB As Boolean, ByVal ShowSpringB As Boolean)
        Me.GRB_Unbraced.Visible = ShowUnbracedB
        Me.EfgGroupBox12.Visible = ShowLoadB
        Me.GroupBox1.Visible = ShowThermalB
        Me.EfgGroupBox7.Visible = ShowSpringB

        Me.GRB_Unbraced.Enabled = ShowUnbracedB
        Me.EfgGroupBox12.Enabled = ShowLoadB
        Me.GroupBox1.Enabled = ShowThermalB
        Me.EfgGroupBox7.Enabled = ShowSpringB
    End Sub

    ''' <summary>
    ''' The manual unbraced lengths can be edited only while the user-unbraced box is checked.
    ''' Handlers that uncheck it rely on this to lock both boxes.
    ''' </summary>
    Private Sub CHK_UserUnbraced_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UserUnbraced.CheckedChanged
        If CHK_UserUnbraced.Checked = True Then
            Me.TXT_LuH.Enabled = True
            Me.TXT_LuV.Enabled = True
        Else
            Me.TXT_LuH.Enabled = False
            Me.TXT_LuV.Enabled = False
        End If
    End Sub

End Class
