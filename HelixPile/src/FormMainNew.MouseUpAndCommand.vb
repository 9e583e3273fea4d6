' Lets the user drag model items on the drawing control and shows a prompt for the active drawing
' command in the status bar. Mouse-up under the select command commits a drag. It reads the picked
' item's kind from SEL_T and its indexes from SEL_i and SEL_j, takes the new position from
' Xcur/Zcur, and writes it into the parent design section's stages, supports, loads or water.
' After a successful move it re-checks links and redraws. UpdateCurrentCommand maps the active
' command and the click counter ClickIs to a prompt in STB panel 3, and clamps ClickIs to zero for
' multi-click commands. The handlers share class state: SEL_T, SEL_i, SEL_j, Object_Dragging,
' IsCalculated, ClickIs and the cursor coordinates.
Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl


    Sub Me_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        WhatCalledMe = "1: FormMain_New.vb . Me.MouseEnter"
        ' While the excavate command is active, entering the control switches the pointer to an
        ' I-beam. The cursor is set both before and after Show so that the I-beam is the shape
        ' left in place.
        If (DeepCommandManager.IsActive("PushExcavate")) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.IBeam
            System.Windows.Forms.Cursor.Show()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.IBeam
        End If
    End Sub

    Sub Me_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
    End Sub


    Sub Me_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        Dim g As Integer
        Dim strMessage As String
        Dim MoveOK As Boolean
        ' The stage index comes from the current section nSectionCur, but every edit below applies
        ' it to the stages of the parent section nParent. The two sections must therefore have
        ' stages at the same index.
        Dim CurrSectionIndex As Integer = Project3D.DesignSections(nSectionCur).StageCur
        Dim nParent As Integer
        ' All edits in the handler go into this parent section, not into
        ' DesignSections(nSectionCur) itself.
        nParent = GetMyDSparent(Project3D.DesignSections, nSectionCur)

        WhatCalledMe = "1: FormMain_New.vb . Me.MouseUp"
        ' Mouse-up only commits something under the select command; any other command leaves the
        ' model untouched here.
        If (DeepCommandManager.IsActive("PushSelect")) Then
            Try
                strMessage = "Moving this item will reset all calculation results." + vbNewLine
                strMessage += "Do you want to proceed?"
                ' A negative SEL_T means nothing is picked. Both the cancel path and the normal
                ' path set it back to -1, so a further mouse-up without a new pick does nothing.
                If (SEL_T >= 0) Then
                    If (IsCalculated = True) Then
                        ' If the user cancels, the selection and the drag flag are dropped before
                        ' anything in the model changes. If the user answers OK, results are
                        ' cleared first through ResetCalculated, using the parent's stages and the
                        ' current stage index.
                        If (MsgBox(strMessage, vbOKCancel, "DEEP: Warning Results will be reset.") <> vbOK) Then
                            SEL_T = -1
                            Object_Dragging = False
                            Exit Sub
                        Else
                            Dim stageList = Project3D.DesignSections(nParent).Stages()
                            ResetCalculated(stageList, CurrSectionIndex, True)
                        End If
                    End If
                    Select Case SEL_T
                        ' End supports write no coordinate here; they only set MoveOK, so the link
                        ' check below still runs.
                        Case 1 'end supports
                            MoveOK = True
                        Case 2
                            ' Only an interior surface point may move sideways. The first and last
                            ' points (index 0 and the upper bound) keep their X, and only their
                            ' height changes below.
                            If (SEL_i > 0 And SEL_i < Project3D.DesignSections(nParent).Stages(CurrSectionIndex).SurfaceL.GetUpperBound(0)) Then
                                ' The new X must stay between the X of the two neighbours. With
                                ' neighbours at X 10 and 20, Xcur 15 is stored, while Xcur 25
                                ' leaves the Select at once, so neither the height nor the loads
                                ' change and MoveOK stays False.
                                If (Xcur < Project3D.DesignSections(nParent).Stages(CurrSectionIndex).SurfaceL(SEL_i - 1).X Or Xcur > Project3D.DesignSections(nParent).Stages(CurrSectionIndex).SurfaceL(SEL_i + 1).X) Then
                                    Exit Select
                                End If
                                Project3D.DesignSections(nParent).Stages(CurrSectionIndex).SurfaceL(SEL_i).X = Xcur
                                MoveOK = True
                            End If
                            ' The surface point keeps its height in its Y field, so the vertical
                            ' cursor coordinate Zcur is written there.
                            Project3D.DesignSections(nParent).Stages(CurrSectionIndex).SurfaceL(SEL_i).Y = Zcur
                            ' Changing the ground surface makes the surface loads of the parent
                            ' section get refitted.
                            AdjustSurfaceLoads(Project3D.DesignSections(nParent))
                            MoveOK = True
                        Case 4
                            ' Zadj starts as the vertical drag offset from Object_Z, which SEL_j =
                            ' 0 applies. The SEL_j = -2 branch overwrites it with a length before
                            ' use.
                            Dim Zadj As Double = Zcur - Object_Z
                            ' SEL_j selects which handle of the pile support was dragged: -2
                            ' rotates and stretches, -1 changes the free length horizontally, 0
                            ' shifts by the offset, and 1 sets the elevation directly.
                            Select Case SEL_j
                                Case Is = -2
                                    ' A cursor straight above or below the support point gives no
                                    ' usable direction. The jump to aa ends the case without
                                    ' setting MoveOK.
                                    If (Xcur = Project3D.DesignSections(nParent).PileSupports(SEL_i).X) Then
                                        GoTo aa
                                    End If
                                    ' Piles of type 4 or 5 are not reshaped by this handle; the
                                    ' jump to aa leaves them unchanged.
                                    If (Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Type = 4 Or Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Type = 5) Then
                                        GoTo aa
                                    End If
                                    ' Dist2, the distance from the support point (X, Z) to the
                                    ' cursor, becomes the new total pile length.
                                    Dim Dist2 As Double = Math.Sqrt((Xcur - Project3D.DesignSections(nParent).PileSupports(SEL_i).X) ^ 2 + (Zcur - Project3D.DesignSections(nParent).PileSupports(SEL_i).Z) ^ 2)
                                    ' The angle returned by FindAnglefromX is turned by pi and
                                    ' then converted from radians to degrees before it is stored.
                                    Dim ang As Double = FindAnglefromX(Xcur, Zcur, Project3D.DesignSections(nParent).PileSupports(SEL_i).X, Project3D.DesignSections(nParent).PileSupports(SEL_i).Z) - Math.PI
                                    ang *= 180 / Math.PI
                                    ' Zadj is reused here to hold the current total length, Lfree
                                    ' plus Lfix.
                                    Zadj = Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfree + Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfix
                                    ' Both lengths are scaled by the same factor, which keeps
                                    ' their ratio. For example, Lfree 6 and Lfix 4 (total 10)
                                    ' dragged to Dist2 15 gives a factor of 1.5, so Lfree becomes
                                    ' 9 and Lfix becomes 6.
                                    Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Lfree *= Dist2 / Zadj
                                    Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Lfix *= Dist2 / Zadj
                                    Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Angle = ang
                                    MoveOK = True
                                Case Is = -1
                                    If (Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Type = 4 Or Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Type = 5) Then
                                        GoTo aa
                                    End If

                                    ' dL is the free length projected onto X, with its sign
                                    ' flipped. For example, Lfree 10 at angle 0 gives cos 1, so dL
                                    ' is -10.
                                    Dim dL As Double = -Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfree * Math.Cos(Project3D.DesignSections(nParent).PileSupports(SEL_i).Angle * Math.PI / 180)
                                    Dim dX As Double = Xcur - Project3D.DesignSections(nParent).PileSupports(SEL_i).X
                                    If (dL <> 0) Then
                                        ' The free length is scaled so that its horizontal
                                        ' projection matches the drag dX. With dL -10 and dX -5,
                                        ' the new Lfree is 10 × -5 / -10 = 5. When dL is zero the
                                        ' length is left as it is.
                                        Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Lfree = Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfree * dX / dL
                                        If (Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfree < 0) Then
                                            ' A negative result means the drag crossed the support
                                            ' point. The pile is turned by 180 degrees and its
                                            ' length made positive, so an angle of 200 becomes 380
                                            ' and then wraps to 20.
                                            Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Angle = Project3D.DesignSections(nParent).PileSupports(SEL_i).Angle + 180
                                            If (Project3D.DesignSections(nParent).PileSupports(SEL_i).Angle >= 360) Then
                                                Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Angle += -360
                                            End If
                                            Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Lfree = Math.Abs(Project3D.DesignSections(nParent).PileSupports(SEL_i).Lfree)
                                        End If
                                    End If
                                    MoveOK = True
                                Case Is = 0
                                    ' The pile elevation moves by the vertical drag offset, so the
                                    ' grab point need not be the pile's own Z.
                                    Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Z += Zadj
                                    MoveOK = True
                                Case Is = 1
                                    ' This handle places the pile elevation directly at the cursor
                                    ' height.
                                    Project3D.DesignSections(nParent).PileSupports(SEL_i).MyPile.Z = Zcur
                                    MoveOK = True
                            End Select
' Jump target for the skipped pile cases. It sits at the end of case 4, so those paths leave
' MoveOK False.
aa:
                        Case 5
                            ' A line load attached to a wall keeps its X. Its height is still
                            ' written for every stage, because Z holds one value per stage.
                            If (Project3D.DesignSections(nParent).LineLoads(SEL_i).IsOnWall = False) Then
                                Project3D.DesignSections(nParent).LineLoads(SEL_i).X = Xcur
                                MoveOK = True
                            End If
                            For g = 0 To Project3D.DesignSections(nParent).Stages.Count - 1
                                Project3D.DesignSections(nParent).LineLoads(SEL_i).Z(g) = Zcur
                            Next

                            AdjustSurfaceLoads(Project3D.DesignSections(nParent))
                            MoveOK = True
                        Case 6
                            ' SetX moves the dragged end SEL_j. If that end passes the other one,
                            ' the points are swapped so that X1 ≤ X2 holds; dragging X1 from 2 to
                            ' 8 while X2 is 5 ends with X1 5 and X2 8.
                            Project3D.DesignSections(nParent).Surcharges(SEL_i).SetX(SEL_j, Xcur)
                            If (Project3D.DesignSections(nParent).Surcharges(SEL_i).X2 < Project3D.DesignSections(nParent).Surcharges(SEL_i).X1) Then
                                Project3D.DesignSections(nParent).Surcharges(SEL_i).Swap_Surcharge_Points()
                            End If
                            For g = 0 To Project3D.DesignSections(nParent).Stages.Count - 1
                                ' The surcharge height at the dragged end is set to the cursor
                                ' height for each stage of the section.
                                Project3D.DesignSections(nParent).Surcharges(SEL_i).SetZ(SEL_j, Zcur, g)
                            Next
                            AdjustSurfaceLoads(Project3D.DesignSections(nParent))
                            MoveOK = True
                        Case 7
                            ' SEL_i 0 moves the water level Z and SEL_i 1 moves Zexc. Both set
                            ' Water.Type to 2, and any other SEL_i changes nothing.
                            If (SEL_i = 0) Then
                                Project3D.DesignSections(nParent).Stages(CurrSectionIndex).Water.Z = Zcur
                                Project3D.DesignSections(nParent).Stages(CurrSectionIndex).Water.Type = 2
                                MoveOK = True
                            ElseIf (SEL_i = 1) Then
                                Project3D.DesignSections(nParent).Stages(CurrSectionIndex).Water.Zexc = Zcur
                                Project3D.DesignSections(nParent).Stages(CurrSectionIndex).Water.Type = 2
                                MoveOK = True
                            End If
                        Case 8
                            ' Only the boring's X follows the cursor. MoveOK stays False, so the
                            ' link check is not run for this case.
                            Project3D.Borings(Project3D.DesignSections(nParent).BoringIndex).X = Xcur
                        Case 9
                        Case 10
                    End Select

                    ' ExamineAllLinks runs over the whole section list only after a branch
                    ' confirmed a move.
                    If (MoveOK = True) Then
                        ExamineAllLinks(nParent, Project3D.DesignSections)
                    End If

                    ' A redraw happens only when a drag was in progress; a click-release without
                    ' dragging skips DrawBuffered.
                    If (Object_Dragging = True) Then
                        Object_Dragging = False
                        DrawBuffered()
                    End If

                    SEL_T = -1
                End If
            Catch ex As Exception
                g = g
                ' The exception text is shown to the user. On this path the resets of
                ' Object_Dragging and SEL_T above are skipped.
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks the status bar prompt from the first matching command in a fixed order, and for
    ''' multi-click commands from ClickIs. Most multi-click commands first raise a negative ClickIs
    ''' to 0, and at count 2 they clear the prompt.
    ''' </summary>
    Public Sub UpdateCurrentCommand()
        Dim DrMess As String
        WhatCalledMe = "1: FormMain_New.vb . SUB UpdateCurrentCommand"
        ' When no draw button is pushed the prompt starts blank, and any matching branch below
        ' replaces it.
        If (DrawButtonsArePushed() = False) Then
            DrMess = ""
        End If
        If (DeepCommandManager.IsActive("PushSelect")) Then
            ' Switching to select restarts the click counter, so a draw command begun later starts
            ' at its first point.
            ClickIs = 0
            DrMess = "Select item, hold and move mouse to change coordinates."
        ElseIf (DeepCommandManager.IsActive("PushDraw")) Then
            ' A negative counter is read as the first click, so "Pick point." appears for both
            ' counts 0 and 1.
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Pick point."
                Case 1
                    DrMess = "Pick point."
            End Select
        ElseIf (DeepCommandManager.IsActive("PushErase")) Then
            DrMess = "Select item to erase."
        ElseIf (DeepCommandManager.IsActive("PushAddFooting")) Then
            DrMess = "Select/Enter Location to Add New Footing (x z y)"
        ElseIf (DeepCommandManager.IsActive("PushAddBuilding")) Then
            DrMess = "Select/Enter (x z y) building corner."
        ElseIf (DeepCommandManager.IsActive("PushAddTieback")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            ' Tieback entry takes two points, at the wall and then at the far end. At count 2 the
            ' input is complete and the prompt is cleared.
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st tieback point at wall (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd tieback point (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSoilNail")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point to add the nail at start (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at end (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSoilNailGroup")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point to add the nail group at top (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at bottom for nail group (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSoilReinforcement")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point to add the soil reinforcement at start (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at end (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddMSEWall")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point to add the MSE Wall at start (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at end (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSoilReinforcementGroup")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point to add the soil reinforcement group at top (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at bottom for soil reinforcement group (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSoilNailingFace")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point for soil nail facing at top (x z)"
                Case Is >= 1
                    ' From the second click on, the point number comes from the entries already in
                    ' ClickedX. An upper bound of 0 means one stored point, so the prompt asks for
                    ' point 2; ENTER ends the list.
                    DrMess = "Select/Enter point " + CStr(ClickedX.GetUpperBound(0) + 2) + " for soil nailing below  (x z) press ENTER to complete"
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddMSEWall")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st point for MSE wall at top (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd point at base for MSE wall press ENTER (hor. base)"
                Case 2
                    DrMess = "Select/Enter 3nd point at base for MSE wall press ENTER (inclined base)"
                Case 3
                    DrMess = "Select/Enter last point at top for MSE wall"
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddStrut")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st Strut Location at wall (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd Strut point (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddRaker")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st Raker Location at wall (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd Raker point (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddSlab")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st Floor Slab Location at wall (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd Floor Slab point (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddFixity")) Then
            DrMess = "Select/Enter fixity location at wall (x z)"
        ElseIf (DeepCommandManager.IsActive("PushAddSpring")) Then
            DrMess = "Select/Enter spring location at wall (x z)"
        ElseIf (DeepCommandManager.IsActive("PushAddSurcharge")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st Surface Surcharge location (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd Surface Surcharge location (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddWallSurcharge")) Then
            If (ClickIs < 0) Then
                ClickIs = 0
            End If
            Select Case ClickIs
                Case 0
                    DrMess = "Select/Enter 1st Surcharge location at wall (x z)"
                Case 1
                    DrMess = "Select/Enter 2nd Surcharge location at wall (x z)"
                Case 2
                    DrMess = ""
            End Select
        ElseIf (DeepCommandManager.IsActive("PushAddMoment")) Then
            DrMess = "Select/Enter Moment Load Location on a wall(x z)"
        ElseIf (DeepCommandManager.IsActive("PushAddPointLoad")) Then
            ' The point load command prompts for a surface line load location.
            DrMess = "Select/Enter Surface Line Load Location (x z)"
        ElseIf (DeepCommandManager.IsActive("PushAddWallLineLoad")) Then
            DrMess = "Select/Enter Line Load location at wall (x z)"
        Else
            ' This is a separate If, not part of the chain below. The prescribed prompt stays
            ' unless a command tested below is also active.
            If (DeepCommandManager.IsActive("PushAddPrescribed")) Then
                DrMess = "Select/Enter prescribed condition location at wall (x z)"
            End If

            If (DeepCommandManager.IsActive("PushAddWaleBeam")) Then
                DrMess = "Select support to add the wale beam"
            ElseIf (DeepCommandManager.IsActive("PushExcavate")) Then
                ' The open-ended point commands do not clamp ClickIs. A negative count matches
                ' neither case and leaves the prompt as set above, while any count above 0 asks
                ' for the next point.
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/Enter 1st excavation point (x z)"
                    Case Is > 0
                        DrMess = "Pick/Enter next excav. point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushBackfill")) Then
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/enter 1st Backfill point (x z)"
                    Case Is > 0
                        DrMess = "Pick/enter next Backfill point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushDrawWater")) Then
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/enter 1st water point (x z)"
                    Case Is > 0
                        DrMess = "Pick/enter next water point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushDrawCustomLayer")) Then
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/enter 1st layer point (x z)"
                    Case Is > 0
                        DrMess = "Pick/enter next layer point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushDrawCustomSlope")) Then
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/enter 1st custom slope failure point (x z)"
                    Case Is > 0
                        DrMess = "Pick/enter next custom slope failure point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushDrawWaterPorePressureLine")) Then
                Select Case ClickIs
                    Case 0
                        DrMess = "Pick/enter 1st pore pressure line point (x z)"
                    Case Is > 0
                        DrMess = "Pick/enter next pore pressure line point (enter to complete)"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAutodesign")) Then
                DrMess = "Select Support or Wall to Redesign"
            ElseIf (DeepCommandManager.IsActive("PushDesignSupport")) Then
                DrMess = "Select support to redesign structural properties (STR)"
            ElseIf (DeepCommandManager.IsActive("PushAutoDesignGEO")) Then
                DrMess = "Select ground anchor to redesign fixed length (GEO)"
            ElseIf (DeepCommandManager.IsActive("PushDesignWall")) Then
                DrMess = "Select wall to redesign (STR)"
            ElseIf (DeepCommandManager.IsActive("PushAddLeftWall")) Then
                If (ClickIs < 0) Then
                    ClickIs = 0
                End If
                ' Wall beams take two points in the same way as tiebacks, and the prompt clears
                ' once both are in.
                Select Case ClickIs
                    Case 0
                        DrMess = "Select/Enter left wall beam 1st point (x z)"
                    Case 1
                        DrMess = "Select/Enter left wall beam 2nd point (x z)"
                    Case 2
                        DrMess = ""
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAddRightWall")) Then
                If (ClickIs < 0) Then
                    ClickIs = 0
                End If
                Select Case ClickIs
                    Case 0
                        DrMess = "Select/Enter right wall beam 1st point (x z)"
                    Case 1
                        DrMess = "Select/Enter right wall beam 2nd point (x z)"
                    Case 2
                        DrMess = ""
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAddSlopeRect")) Then
                If (ClickIs < 0) Then
                    ClickIs = 0
                End If
                ' The slope grid, radius and block commands have no count-2 case. A third click
                ' keeps the earlier prompt.
                Select Case ClickIs
                    Case 0
                        DrMess = "Select/Enter 1st point for slope search grid"
                    Case 1
                        DrMess = "Select/Enter 2nd point for slope search grid"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAddSlopeRadius")) Then
                If (ClickIs < 0) Then
                    ClickIs = 0
                End If
                Select Case ClickIs
                    Case 0
                        DrMess = "Select/Enter 1st point (start) for passing radius"
                    Case 1
                        DrMess = "Select/Enter 2nd point (end) for passing radius"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAddSlopeBlock")) Then
                If (ClickIs < 0) Then
                    ClickIs = 0
                End If
                Select Case ClickIs
                    Case 0
                        DrMess = "Select/Enter 1st point (start) for block analysis"
                    Case 1
                        DrMess = "Select/Enter 2nd point (end) for block analysis"
                End Select
            ElseIf (DeepCommandManager.IsActive("PushAddSlopeCenter")) Then
                DrMess = "Select/Enter point for slope search center"
            ElseIf (DeepCommandManager.IsActive("PushSplit")) Then
                DrMess = "Select with mouse a surface line to split"
            End If
        End If
        ' The prompt is always written to STB panel 3, whichever branch chose it.
        STB.Panels(3).Text = DrMess
    End Sub

End Class
