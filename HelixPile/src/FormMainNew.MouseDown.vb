' Handles mouse presses on the section drawing of a pile-wall design control. Each click becomes a
' selection, a geometry edit, a load edit or one step of a multi-click drawing command, depending
' on which DeepCommandManager command is active. The handler reads shared state: the current
' section and stage, the snapped cursor Xcur/Zcur, the MouseCur pixels, ClickIs and the
' Clicked/PointSelect arrays. It writes selection results into SEL_T, SEL_i and SEL_j. Detection
' helpers find what lies under the cursor and forms edit it; control then jumps to CCC1 and CC15,
' which record the click count, recalculate pile loads and links if anything changed, request a
' tree refresh and redraw.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Fem3D_to_Fem2D
Imports HelixPile.MOD_DetectItems
Imports HelixPile.MOD_ManageCalculations
Imports HelixPile.MOD_NewGraphicClass
Imports HelixPile.MOD_NewDrawingFunctions

Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs on every mouse press on this control. Most stages sit in their own Try with an empty
    ''' Catch, so a failing detector or form lets the handler carry on, and the redraw at the end
    ''' still runs.
    ''' </summary>
    Public Sub Me_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

        ' Writes a fixed label naming this handler into the shared WhatCalledMe field before any
        ' other work, so the field identifies this handler while the rest of it runs.
        HelixPile.MOD_DesignSection.WhatCalledMe = "1: FormMain_New.vb . Me.MouseDown"

        Dim i, nPOINT, nLINE, nSURFACE, iBORING, k As Integer
        Dim InsideLine As Boolean
        ' These arrays start as Nothing and are handed to DetectMultipleItems. Any that stay
        ' Nothing make GetUpperBound throw below, and the empty Catch turns that into "nothing of
        ' this kind under the cursor".
        Dim Borings(), BoringSheets(), Elastic_Springs(), Surcharges(), PileSupports(), E_Pressure() As Integer
        Dim ItemsSelected(), DesignSectCircle() As Integer
        Dim MoveControlPointsLeft, MoveControlPointsRight As Boolean
        Dim BCS_triggered, UserChangedStage As Boolean

        ' XsPileStart, YsPileStart, YminUser and YmaxUser are reused as scratch values by several
        ' branches: pile end points, view edges during a pan, and neighbour limits and Y range for
        ' the coordinates form.
        Dim XsPileStart, YsPileStart As Double
        Dim LastSectionPoint As Integer
        Dim iREV As Integer

        Dim YminUser, YmaxUser As Double

        Dim iPor As Integer
        Dim iPile, GroupPile As Integer

        Dim iDraw As Integer

        Dim TitleString As String
        Dim MessageString As String

        Dim LineSplit As Boolean

        '---------------------------------------------

        UserDoubleClick = False

        ' j names the current section only long enough to read its active stage. It is then
        ' replaced by the section's parent, so the drawn stage (nStageDraw) comes from the current
        ' section while edits go to the parent.
        Dim j As Integer = nSectionCur
        Dim UpdateDS As Boolean = False
        Dim UpdateTr As Boolean = False
        Dim nStageDraw As Integer = project3D.DesignSections(j).StageCur
        j = GetMyDSparent(project3D.DesignSections, j)
        Dim myPileWall As Integer = j
        ' Hit tests below read section myPileWall while edits write section j. When the global
        ' design section is calculated, the two indices can differ.
        If project3D.DesignSections(ModMain.nDesignSection).IsCalculated Then
            myPileWall = ModMain.nDesignSection
        End If

        ' Default caption for warning boxes. LangNumber 1 selects the Italian caption, and the
        ' same switch picks Italian message text throughout the handler.
        Dim CaptionText As String = "DaldaDex: Warning"
        If LangNumber = 1 Then
            CaptionText = "DaldaDex: Avviso"
        End If

        Dim nSection As Integer
        Dim nLines As Integer

        '---------------added -----start
        UpdateGenTreeNow = False
        ' Keeps Nstages equal to the highest stage index (Count - 1), so 4 stages give Nstages =
        ' 3, before code below sizes lists from it, such as RedimMyLineLoads.
        project3D.DesignSections(j).Nstages = project3D.DesignSections(j).Stages.Count - 1
        Dim GLstages As Integer = 0
        For nSection = 0 To project3D.DesignSections.GetUpperBound(0)
            GLstages = Math.Max(GLstages, project3D.DesignSections(nSection).Stages.Count - 1)
        Next

        Try
            ' Returns keyboard focus to the command text box on every press, before the button is
            ' classified.
            MTXT_Command.Focus()
            ' The middle button only stores the cursor as InitialX/InitialZ and jumps to CC15.
            ' That skips selection and editing, but the delete flag is still cleared and the
            ' drawing redrawn.
            If e.Button = Windows.Forms.MouseButtons.Middle Then
                InitialX = Xcur
                InitialZ = Zcur
                GoTo CC15
            End If
            ' Both flags are cleared first, so any button other than left or right leaves both
            ' False and the later left-button branches do nothing.
            ButtonIsLeft = False : ButtonIsRight = False
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ButtonIsLeft = True : ButtonIsRight = False
            Else
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ButtonIsLeft = False : ButtonIsRight = True
                End If
            End If
        Catch Excep As Exception
        End Try
        Try
            ' A left double click sets UserDoubleClick, which switches later branches from erasing
            ' or drawing to opening edit forms.
            If e.Clicks = 2 And e.Button = Windows.Forms.MouseButtons.Left Then
                UserDoubleClick = True
            Else
                UserDoubleClick = False
            End If
        Catch Excep As Exception
        End Try

        Try
            ' While the delete key is held, the press counts as a plain left single click. The
            ' erase branches, which test ButtonIsLeft and not UserDoubleClick, are then reached
            ' whatever button was used.
            If UserIsPressingDeleteB Then
                UserDoubleClick = False
                ButtonIsLeft = True
            End If

        Catch ex As Exception
        End Try
        '---------------added -----end

        Try
            ' When DrawButtonsArePushed reports no drawing button, the running click count is
            ' reset, so a half-finished multi-click command does not carry its points into the
            ' next action.
            If Not CBool(DrawButtonsArePushed()) Then
                ClickIs = 0
            End If

            ' Selection mode tests categories in a fixed order, and the first hit writes its code
            ' to SEL_T and its index to SEL_i. Codes: 2 Borings, 3 BoringSheets, 4 PileSupports, 1
            ' E_Pressure, 5 Elastic_Springs, 6 Surcharges end point, 9 ItemsSelected, 10
            ' DesignSectCircle, 7 water line, 8 boring pixel. SEL_T stays -1 when no test hits.
            If DeepCommandManager.IsActive("PushSelect") Then
                '---------------added -----start
                SEL_T = -1
                ' Fills the per-category index arrays with the items under the cursor; only the
                ' first entry of each array is used in this mode.
                UpdateDS = DetectMultipleItems(Borings, BoringSheets, Elastic_Springs, Surcharges, PileSupports, E_Pressure, ItemsSelected, DesignSectCircle)
                Try
                    ' If Borings was left Nothing, GetUpperBound throws and the empty Catch moves
                    ' on to the next category. A missing array therefore behaves like an empty
                    ' one, whose upper bound is -1.
                    If Borings.GetUpperBound(0) >= 0 Then
                        SEL_T = 2
                        SEL_i = Borings(0)
                        UpdateGenTreeNow = True
                        GoTo CCC1
                    End If
                Catch ex As Exception
                End Try
                Try
                    If BoringSheets.GetUpperBound(0) >= 0 Then
                        SEL_T = 3
                        SEL_i = BoringSheets(0)
                        UpdateGenTreeNow = True
                        GoTo CCC1
                    End If
                Catch ex As Exception
                End Try
                Try
                    If PileSupports.GetUpperBound(0) >= 0 Then
                        SEL_T = 4
                        SEL_i = PileSupports(0)
                        SEL_j = 0
                        ' The free end of the pile lies Lfree back along its axis from (X, Z),
                        ' with Angle converted from degrees to radians. Example: X = 10, Z = 0,
                        ' Lfree = 2 and Angle = 0 give (8, 0); Angle = 90 gives about (10, -2).
                        XsPileStart = project3D.DesignSections(j).PileSupports(SEL_i).X - (project3D.DesignSections(j).PileSupports(SEL_i).Lfree * Math.Cos(project3D.DesignSections(j).PileSupports(SEL_i).Angle * Math.PI / 180))
                        YsPileStart = project3D.DesignSections(j).PileSupports(SEL_i).Z - (project3D.DesignSections(j).PileSupports(SEL_i).Lfree * Math.Sin(project3D.DesignSections(j).PileSupports(SEL_i).Angle * Math.PI / 180))
                        UpdateDS = False
                        ' SEL_j tells which part of the pile was hit: 0 for the pile itself, -1
                        ' for the free end and -2 for the far end. A MyPile.Type of 2 also turns a
                        ' free-end hit into -2.
                        UpdateDS = DetectPoint(Xcur, Zcur, XsPileStart, YsPileStart, project3D.DesignSections(ModMain.nDesignSection).GlobalXY)
                        If UpdateDS Then
                            SEL_j = -1
                            If project3D.DesignSections(j).PileSupports(SEL_i).MyPile.Type = 2 Then
                                SEL_j = -2
                            End If
                        Else
                            ' If the free end was missed, the far end is tested at Lfree + Lfix
                            ' back along the axis. With the example above and Lfix = 3, it lies at
                            ' (5, 0).
                            XsPileStart = project3D.DesignSections(j).PileSupports(SEL_i).X - ((project3D.DesignSections(j).PileSupports(SEL_i).Lfree + project3D.DesignSections(j).PileSupports(SEL_i).Lfix) * Math.Cos(project3D.DesignSections(j).PileSupports(SEL_i).Angle * Math.PI / 180))
                            YsPileStart = project3D.DesignSections(j).PileSupports(SEL_i).Z - ((project3D.DesignSections(j).PileSupports(SEL_i).Lfree + project3D.DesignSections(j).PileSupports(SEL_i).Lfix) * Math.Sin(project3D.DesignSections(j).PileSupports(SEL_i).Angle * Math.PI / 180))
                            UpdateDS = DetectPoint(Xcur, Zcur, XsPileStart, YsPileStart, project3D.DesignSections(ModMain.nDesignSection).GlobalXY)
                            If UpdateDS Then
                                SEL_j = -2
                            End If
                        End If
                        ' Pile hits keep the raw cursor in Object_X/Object_Z, whereas surcharge
                        ' hits store the grabbed end point.
                        Object_X = Xcur : Object_Z = Zcur
                        UpdateGenTreeNow = True
                        GoTo CCC1
                    End If
                Catch ex As Exception
                End Try
                Try
                    If E_Pressure.GetUpperBound(0) >= 0 Then
                        SEL_T = 1
                        SEL_i = E_Pressure(0)
                        UpdateGenTreeNow = True
                        GoTo CCC1
                    End If
                Catch ex As Exception
                End Try
                Try
                    If Elastic_Springs.GetUpperBound(0) >= 0 Then
                        SEL_T = 5
                        SEL_i = Elastic_Springs(0)
                        UpdateGenTreeNow = True
                        GoTo CCC1
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' A surcharge is selected only when the cursor is on one of its end points in
                    ' the drawn stage: SEL_j = 0 for (X1, Z1) and 1 for (X2, Z2). A hit on its
                    ' body alone leaves SEL_T at -1 and falls through to the later tests.
                    If Surcharges.GetUpperBound(0) >= 0 Then
                        SEL_i = Surcharges(0)
                        SEL_T = -1
                        UpdateDS = UpdateDS - False
                        UpdateDS = DetectPoint(Xcur, Zcur,
                                project3D.DesignSections(myPileWall).Surcharges(SEL_i).X1,
                                 project3D.DesignSections(myPileWall).Surcharges(SEL_i).Q(nStageDraw).Z1,
                                  project3D.DesignSections(ModMain.nDesignSection).GlobalXY)
                        If UpdateDS Then
                            SEL_T = 6 : SEL_j = 0
                            ' The grabbed end point is read from section j, while the hit test
                            ' read myPileWall.
                            Object_X = project3D.DesignSections(j).Surcharges(SEL_i).X1
                            Object_Z = project3D.DesignSections(j).Surcharges(SEL_i).Q(nStageDraw).Z1
                            UpdateGenTreeNow = True
                            GoTo CCC1
                        Else
                            UpdateDS = DetectPoint(Xcur, Zcur,
                                  project3D.DesignSections(myPileWall).Surcharges(SEL_i).X2,
                                  project3D.DesignSections(myPileWall).Surcharges(SEL_i).Q(nStageDraw).Z2,
                                 project3D.DesignSections(ModMain.nDesignSection).GlobalXY)
                            If UpdateDS Then
                                SEL_T = 6 : SEL_j = 1
                                Object_X = project3D.DesignSections(j).Surcharges(SEL_i).X2
                                Object_Z = project3D.DesignSections(j).Surcharges(SEL_i).Q(nStageDraw).Z2
                                UpdateGenTreeNow = True
                                GoTo CCC1
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Tested after all load types, so generic items and design section circles are
                ' selected only when no boring, sheet, support, pressure, spring or surcharge end
                ' is under the cursor.
                If ItemsSelected IsNot Nothing Then
                    SEL_T = 9
                    SEL_i = ItemsSelected(0)
                    UpdateGenTreeNow = True
                    GoTo CCC1
                End If
                If DesignSectCircle IsNot Nothing Then
                    SEL_T = 10
                    SEL_i = DesignSectCircle(0)
                    UpdateGenTreeNow = True
                    GoTo CCC1
                End If
                Try
                    iBORING = -1
                    ' The water line can be selected only in sections that do not use the right
                    ' wall; the hit index becomes SEL_i and SEL_j is set to -1.
                    iBORING = DetectWaterPixel(project3D.DesignSections(myPileWall), MouseCur.X, MouseCur.Y, BCS_triggered, nStageDraw)
                    If iBORING >= 0 Then
                        If project3D.DesignSections(j).UseRightWall = False Then
                            'se Up=Sinistra
                            SEL_T = 7
                            SEL_i = iBORING
                            SEL_j = -1
                            UpdateGenTreeNow = True
                            GoTo CCC1
                        End If
                    End If
                Catch ex As Exception
                End Try
                Try
                    iBORING = -1
                    ' Last test in selection mode: a boring hit above index 0 sets SEL_T = 8.
                    ' Whether or not it hits, and even on an exception, control goes to CCC1, so
                    ' selection mode never reaches the editing branches below.
                    iBORING = DetectBoringPixel(project3D.Borings(project3D.DesignSections(j).BoringIndex), project3D.DesignSections(j).BoringIndex, MouseCur.X, MouseCur.Y, BCS_triggered)
                    If iBORING > 0 Then
                        'se Up=Sinistra
                        SEL_T = 8
                        SEL_i = iBORING
                    End If
                    GoTo CCC1
                Catch ex As Exception
                    GoTo CCC1
                End Try
            End If

            ' Pan: shifts the view window so its centre moves to the cursor. Example: Left = 0,
            ' Right = 20 and Xcur = 15 give centre 10 and shift 5, so the window becomes 5..25.
            ' Top and Bottom shift the same way using Zcur.
            If DeepCommandManager.IsActive("ZoomMoveButton") Then
                XsPileStart = project3D.DesignSections(j).Myinfo.Left
                YsPileStart = project3D.DesignSections(j).Myinfo.Right
                YminUser = (XsPileStart + YsPileStart) / 2
                YmaxUser = Xcur
                YmaxUser = YmaxUser - YminUser
                project3D.DesignSections(j).Myinfo.Left += YmaxUser
                project3D.DesignSections(j).Myinfo.Right += YmaxUser
                XsPileStart = project3D.DesignSections(j).Myinfo.Top
                YsPileStart = project3D.DesignSections(j).Myinfo.Bottom
                YminUser = (XsPileStart + YsPileStart) / 2
                YmaxUser = Zcur
                YmaxUser = YmaxUser - YminUser
                project3D.DesignSections(j).Myinfo.Top += YmaxUser
                project3D.DesignSections(j).Myinfo.Bottom += YmaxUser
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushSplit") AndAlso ButtonIsLeft Then
                '---------------added -----start
                nLines = Detect_StageLine(project3D.DesignSections(myPileWall).Stages(nStageDraw), LineSplit)
                ' Only a left click on a stage line splits it. The split is made at the cursor's X
                ' within the drawn stage of section j, and the tree is then flagged for refresh.
                If nLines >= 0 Then
                    project3D.DesignSections(j).Split_StageLine(nStageDraw, Xcur, project3D.DesignSections(j).Stages(nStageDraw), project3D.DesignSections(j).MyWall(0), project3D)
                    UpdateGenTreeNow = True
                    UpdateTreeItem = 0
                    UpdateTr = True
                End If
                '---------------added -----end
            Else
                ' Default branch. A double click over several overlapping items opens the
                ' multi-select form with all detected arrays and the cursor, then requests a
                ' refresh of the whole tree.
                UpdateDS = DetectMultipleItems(Borings, BoringSheets, Elastic_Springs, Surcharges, PileSupports, E_Pressure, ItemsSelected, DesignSectCircle)
                If UpdateDS And UserDoubleClick Then
                    Try
                        ' Only the form's constructor is called, inside an empty With block; this
                        ' handler calls no method of the form. The same pattern is used for the
                        ' other edit forms below.
                        With New FRM_MultipleSelect(Borings, BoringSheets, Elastic_Springs, Surcharges, PileSupports, E_Pressure, Xcur, Zcur, nSectionCur) : End With
                        UpdateGenTreeNow = True
                        UpdateTreeItem = 0
                        UpdateTreeAll = True
                        UpdateTr = True
                        GoTo CCC1
                    Catch ex As Exception
                    End Try
                End If
                ' iDraw is the index of the drawn stage's SurfaceL point under the cursor, or
                ' negative for none.
                iDraw = DetectStagePointLpixel(project3D.DesignSections(myPileWall).Stages(nStageDraw), MouseCur.X, MouseCur.Y, BCS_triggered)
                If iDraw >= 0 Then
                    ' nPOINT is the last SurfaceL index, the point the messages below call the
                    ' point at the wall.
                    nPOINT = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL.GetUpperBound(0)
                    ' Adding a line load on a surface point: the first click snaps the cursor to
                    ' that point and creates a surface line load there. If the add throws, ClickIs
                    ' is reset, the LineLoads list is resized for Nstages and the add is retried
                    ' with the flag set to True.
                    If DeepCommandManager.IsActive("PushAddPointLoad") Then
                        ClickIs += 1
                        If ClickIs = 1 Then
                            If iDraw >= 0 Then
                                PointSelectX(1) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                                PointSelectY(1) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                                Xcur = PointSelectX(1)
                                Zcur = PointSelectY(1)
                                Try
                                    AddNewSurfaceLineLoad(project3D.DesignSections(j).LineLoads, False,
                                      PointSelectX(1), PointSelectY(1),
                                       1, 0, nSectionCur)
                                Catch ex As Exception
                                    ClickIs = 0
                                    RedimMyLineLoads(project3D.DesignSections(j).LineLoads, project3D.DesignSections(j).Nstages)
                                    AddNewSurfaceLineLoad(project3D.DesignSections(j).LineLoads, True,
                                      PointSelectX(1), PointSelectY(1),
                                       1, 0, nSectionCur)
                                End Try
                                ' The new load is the last in the list, so Count - 1 goes to the
                                ' edit form. Links are then re-examined and every command is
                                ' reset, which ends the command after one load.
                                nLINE = project3D.DesignSections(j).LineLoads.Count - 1
                                With New FRM_EditLineLoad(nLINE, nStageDraw, j) : End With
                                ExamineAllLinks(j, project3D.DesignSections)
                                UpdateGenTreeNow = True
                                UpdateTreeItem = 0
                                UpdateTr = True
                                Call DeepCommandManager.ResetAllCommand()
                            Else
                                ClickIs = 0
                            End If
                            GoTo CCC1
                        End If
                    End If
                    ' A surcharge on surface points takes two clicks. The first stores point 1 in
                    ' PointSelectX/Y(1) and starts a temporary surcharge. The second stores point
                    ' 2, adds the surcharge between the two points, resets ClickIs and opens the
                    ' edit form on the new last surcharge; either click ends at CCC1.
                    If DeepCommandManager.IsActive("PushAddSurcharge") Then
                        ClickIs += 1
                        If ClickIs = 1 Then
                            If iDraw >= 0 Then
                                PointSelectX(1) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                                PointSelectY(1) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                                Call TempSurcharge_PassFirstPoint(project3D.DesignSections(j), nStageDraw, True, False)
                            Else
                                ClickIs = 0
                            End If
                            GoTo CCC1
                        ElseIf ClickIs >= 2 Then
                            PointSelectX(2) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            PointSelectY(2) = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            Xcur = PointSelectX(2)
                            Try
                                AddNewSurfaceSurcharge(project3D.DesignSections(j).Surcharges,
                                                  PointSelectX(1), PointSelectY(1), PointSelectX(2), PointSelectY(2),
                                                  1, 0, nSectionCur)
                            Catch ex As Exception
                            End Try
                            ClickIs = 0
                            ExamineAllLinks(j, project3D.DesignSections)
                            nSURFACE = project3D.DesignSections(j).Surcharges.Count - 1
                            With New FRM_EditSurfaceLoad(nSURFACE, nStageDraw, j) : End With
                            UpdateGenTreeNow = True
                            UpdateTreeItem = 0
                            UpdateTr = True
                            Call DeepCommandManager.ResetAllCommand()
                        End If
                        GoTo CCC1
                    End If
                    ' A single left click, or any click with delete held, on a surface point
                    ' either feeds the drawing commands below with the cursor snapped to that
                    ' point or erases the point.
                    InsideLine = (ButtonIsLeft And Not UserDoubleClick) Or (UserIsPressingDeleteB)
                    If InsideLine AndAlso iDraw >= 0 Then
                        If DeepCommandManager.IsActive("PushExcavate") Then
                            ' The snapped coordinates replace the cursor, and control jumps into
                            ' the shared click-collecting code of the matching command further
                            ' down (CC7 to CC11).
                            Xcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            Zcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            GoTo CC7
                        ElseIf DeepCommandManager.IsActive("PushBackfill") Then
                            Xcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            Zcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            GoTo CC8
                        ElseIf DeepCommandManager.IsActive("PushDrawWater") Then
                            Xcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            Zcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            GoTo CC9
                        ElseIf DeepCommandManager.IsActive("PushDrawWaterPorePressureLine") Then
                            Xcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            Zcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            GoTo CC10
                        ElseIf DeepCommandManager.IsActive("PushDrawCustomLayer") Then
                            Xcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X
                            Zcur = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y
                            GoTo CC11
                        ElseIf DeepCommandManager.IsActive("PushErase") Or (UserIsPressingDeleteB) Then
                            ' LastSectionPoint is 0, so the first profile point (iDraw = 0) and
                            ' the last (iDraw = nPOINT) are refused with a message. Only interior
                            ' points can be erased, and both ends of the surface stay in place.
                            LastSectionPoint = 0
                            nPOINT = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL.GetUpperBound(0)
                            '---------------added -----start
                            iREV = DetectLineLoadPixel(project3D.DesignSections(myPileWall).LineLoads, MouseCur.X, MouseCur.Y, BCS_triggered)
                            iPor = DetectSurchargePixel(project3D.DesignSections(myPileWall).Surcharges, MouseCur.X, MouseCur.Y, BCS_triggered)
                            ' Before erasing the point, the handler looks for a line load or
                            ' surcharge drawn at the same spot and asks which to remove. Yes jumps
                            ' to the removal code at EliminaC or EliminaR; any other answer
                            ' continues to the point checks.
                            If iREV >= 0 Or iPor >= 0 Then
                                If iREV >= 0 And iPor < 0 Then
                                    MessageString = "This point and Line Load " & CStr(iREV) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select Yes to ERASE the Line Load, No to ERASE the Point."
                                    k = MsgBox(MessageString, vbYesNoCancel, "DEEP: Two objects at same coordinates.")
                                    If k = vbYes Then
                                        GoTo EliminaC
                                    End If
                                End If
                                If iPor >= 0 And iREV < 0 Then
                                    MessageString = "This point and Surface Load " & CStr(iPor) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select Yes to ERASE the Surcharge, No to ERASE the Point."
                                    k = MsgBox(MessageString, vbYesNoCancel, "DEEP: Two objects at same coordinates.")
                                    If k = vbYes Then
                                        GoTo EliminaR
                                    End If
                                End If
                                If iREV >= 0 And iPor >= 0 Then
                                    MessageString = "This point, Line Load " & CStr(iREV) & ", Surface Load " & CStr(iPor) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select which object to ERASE"
                                    With New FRM_EDIT_3(nStageDraw, MessageString, iREV, iPor,
                                                                     k, True, nSectionCur) : End With
                                    ' In the three-way form, k = 1 removes the line load and k = 2
                                    ' the surcharge; other values go on to the point checks.
                                    Select Case k
                                        Case 1
                                            GoTo EliminaC
                                        Case 2
                                            GoTo EliminaR
                                    End Select
                                End If
                            End If
                            '---------------added -----end
                            If iDraw = LastSectionPoint Then    'End Section
                                TitleString = "Edge surface point." & vbCrLf
                                TitleString = TitleString & "Can not be erased."
                                If LangNumber = 1 Then
                                    TitleString = "Il punto si trova sulla superficie. Non può essere cancellato"
                                End If
                                MsgBox(TitleString, vbOKOnly, CaptionText)
                            ElseIf iDraw = nPOINT Then      'Wall
                                TitleString = "Surface point at wall." & vbCrLf
                                TitleString = TitleString & "Can not be erased."
                                If LangNumber = 1 Then
                                    TitleString = "Il punto si trova sulla paratia. Non può essere cancellato"
                                End If
                                MsgBox(TitleString, vbOKOnly, CaptionText)
                            Else
                                Beep()
                                TitleString = "This action will erase this surface point." & vbCrLf
                                TitleString = TitleString & "Do you want to delete this point?"
                                If LangNumber = 1 Then
                                    TitleString = "Si desidera cancellare il punto sulla superficie?"
                                End If
                                If MsgBox(TitleString, vbYesNo, CaptionText) = vbYes Then
                                    ' After the point is removed, surface surcharges and surface
                                    ' line loads are re-fitted to the changed profile. A failure
                                    ' in either step is swallowed, and the erase still stands.
                                    Erase_SurfacePoint(project3D.DesignSections(j).Stages(nStageDraw), iDraw, True)
                                    Try
                                        Call AdjustSurfaceLoads(project3D.DesignSections(j))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        For i = 0 To project3D.DesignSections(j).LineLoads.Count - 1
                                            If project3D.DesignSections(j).LineLoads(i).IsSurface Then
                                                AdjustSurfaceLineLoad(project3D.DesignSections(j).LineLoads(i),
                                                   project3D.DesignSections(j).Stages, project3D.DesignSections(j))
                                            End If
                                        Next i
                                    Catch ex As Exception
                                    End Try
                                    UpdateGenTreeNow = True
                                    UpdateTreeItem = 0
                                    UpdateTr = True
                                End If
                            End If
                            GoTo CCC1
                        End If
                    End If
                    ' A left double click on a surface point edits its coordinates, and the Select
                    ' Case sets the limits for the coordinates form. Cases are tested in order, so
                    ' iDraw = 0 never reaches the interior case, where iDraw - 1 and iDraw + 1
                    ' stay within 0..nPOINT. Y limits always come from the section's GlobalXY
                    ' range.
                    If ButtonIsLeft And UserDoubleClick Then
                        Select Case iDraw
                            Case 0
                                XsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(0).X
                                YsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(0).Y
                                YminUser = project3D.DesignSections(j).GlobalXY.Ymin
                                YmaxUser = project3D.DesignSections(j).GlobalXY.Ymax
                                MoveControlPointsLeft = False
                                MoveControlPointsRight = True
                            Case nPOINT
                                XsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(nPOINT).X
                                YsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(nPOINT).Y
                                YminUser = project3D.DesignSections(j).GlobalXY.Ymin
                                YmaxUser = project3D.DesignSections(j).GlobalXY.Ymax
                                MoveControlPointsLeft = False
                                MoveControlPointsRight = True
                            Case Is < nPOINT
                                XsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw - 1).X
                                YsPileStart = project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw + 1).Y
                                YminUser = project3D.DesignSections(j).GlobalXY.Ymin
                                YmaxUser = project3D.DesignSections(j).GlobalXY.Ymax
                                MoveControlPointsLeft = True
                                MoveControlPointsRight = True
                        End Select
                        ' A load-group marker of a pile support under the cursor takes precedence
                        ' over the coordinates form and opens that support's load-group form
                        ' instead.
                        iPile = DetectLoadGroupPixel(project3D.DesignSections(myPileWall).PileSupports, MouseCur.X, MouseCur.Y, BCS_triggered)
                        If iPile >= 0 Then
                            With New FRM_LoadGroup(project3D.DesignSections(myPileWall).PileSupports(iPile).MyLoads, nStageDraw) : End With
                            UpdateTr = True
                            ButtonIsLeft = False : ButtonIsRight = False
                            GoTo CCC1
                        Else
                            'trapezoid Pile's F() element
                            If project3D.DesignSections(myPileWall).PileSupports.Count > 0 Then
                            ' Otherwise only the trapezoidal load combinations of the first pile
                            ' support are hit-tested. GroupPile runs from 1 to Count and indexes
                            ' Combinations(GroupPile - 1); a hit opens the trapezoid form as a
                            ' modal dialog, disposed by Using.
                            For GroupPile = 1 To project3D.DesignSections(myPileWall).PileSupports(0).myLoadsTrap.Combinations.Count
                                If (DetectLoadGroupTrapPixel(project3D.DesignSections(myPileWall).PileSupports(0).myLoadsTrap.Combinations(GroupPile - 1), MouseCur.X, MouseCur.Y, BCS_triggered)) >= 0 Then
                                    Using frmTrap As New FRM_TrapezoidLoadInput(project3D.DesignSections(ModMain.nDesignSection).PileSupports(0).myLoadsTrap, project3D.DesignSections(ModMain.nDesignSection).Nstages)
                                        frmTrap.ShowDialog()
                                    End Using

                                    UpdateTr = True
                                    ButtonIsLeft = False : ButtonIsRight = False
                                    GoTo CCC1
                                End If
                            Next
                            End If
                            '---------------added -----start
                            iREV = DetectLineLoadPixel(project3D.DesignSections(myPileWall).LineLoads, MouseCur.X, MouseCur.Y, BCS_triggered)
                            iPor = DetectSurchargePixel(project3D.DesignSections(myPileWall).Surcharges, MouseCur.X, MouseCur.Y, BCS_triggered)
                            ' A line load or surcharge at the same spot can be edited instead of
                            ' the point. Yes opens the load's edit form and jumps to COORD6, which
                            ' skips the coordinates form but still re-fits the surface loads.
                            If iREV >= 0 Or iPor >= 0 Then
                                If iREV >= 0 And iPor < 0 Then
                                    MessageString = "This point and Line Load " & CStr(iREV) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select Yes to Edit the Line Load, No to edit the Point."
                                    k = MsgBox(MessageString, vbYesNoCancel, "DEEP: Two objects at same coordinates.")
                                    If k = vbYes Then
                                        Try
                                            With New FRM_EditLineLoad(iREV, nStageDraw, nSectionCur) : End With
                                            ButtonIsLeft = False : ButtonIsRight = False
                                            GoTo COORD6
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                                If iPor >= 0 And iREV < 0 Then
                                    MessageString = "This point and Surface Load " & CStr(iPor) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select Yes to Edit the Surcharge, No to edit the Point."
                                    k = MsgBox(MessageString, vbYesNoCancel, "DEEP: Two objects at same coordinates.")
                                    If k = vbYes Then
                                        Try
                                            With New FRM_EditSurfaceLoad(iPor, nStageDraw, nSectionCur) : End With
                                            UpdateTr = True
                                            UpdateTreeItem = 0
                                            ButtonIsLeft = False : ButtonIsRight = False
                                            UpdateGenTreeNow = True
                                            GoTo COORD6
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                                ' When both loads coincide, the three-way form is shown and
                                ' control then goes on to the coordinates form for the point.
                                If iREV >= 0 And iPor >= 0 Then
                                    MessageString = "This point, Line Load " & CStr(iREV) & ", Surface Load " & CStr(iPor) & " coincide" & vbCrLf
                                    MessageString = MessageString & "Select which object to edit"
                                    With New FRM_EDIT_3(nStageDraw, MessageString,
                                                               iREV, iPor, k, False, nSectionCur) : End With
                                End If
                            End If
                        End If
                        '---------------added -----end
                        If Not New FRM_Coordinates(project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).X,
                                       project3D.DesignSections(j).Stages(nStageDraw).SurfaceL(iDraw).Y,
                                       MoveControlPointsLeft, MoveControlPointsRight, XsPileStart, YsPileStart,
                                       YminUser, YmaxUser, nSectionCur).GetValues Then
                            ' When GetValues returns False, the point is treated as unchanged and
                            ' the click ends without re-fitting any loads.
                            GoTo CCC1
                        Else
                            UpdateGenTreeNow = True
                            UpdateTreeItem = 0
                            UpdateTr = True
                        End If
' Every surcharge and line load flagged IsSurface is re-fitted to the stage profiles of section j,
' so loads resting on the ground follow the edited point.
COORD6:
                        Try
                            For i = 0 To project3D.DesignSections(j).Surcharges.Count - 1
                                If project3D.DesignSections(j).Surcharges(i).IsSurface Then
                                    AdjustSurfaceSurcharge(project3D.DesignSections(j).Surcharges(i), project3D.DesignSections(j).Stages, project3D.DesignSections(j))
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        '---------------added -----start
                        Try
                            For i = 0 To project3D.DesignSections(j).LineLoads.Count - 1
                                If project3D.DesignSections(j).LineLoads(i).IsSurface Then
                                    AdjustSurfaceLineLoad(project3D.DesignSections(j).LineLoads(i),
                                                       project3D.DesignSections(j).Stages, project3D.DesignSections(j))
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        '---------------added -----end
                        UpdateGenTreeNow = True
                        UpdateTreeItem = 0
                        UpdateTr = True
                        GoTo CCC1
                    End If
                End If
                ' For PushDraw, ClickIs is incremented and then set back to 0, so this command
                ' collects no clicks here.
                If DeepCommandManager.IsActive("PushDraw") Then
                    ClickIs += 1
                    If ClickIs >= 1 Then
                        ClickIs = 0
                    End If
                Else
                    ' Erasing away from surface points tests, in order, a helical support, a
                    ' surcharge and a line load under the cursor. Each asks for confirmation, and
                    ' the first confirmed removal ends the click; declining one lets the next type
                    ' be tested.
                    If DeepCommandManager.IsActive("PushErase") Or (UserIsPressingDeleteB) Then
                        iPile = DetectHelicalSupportPixel(project3D.DesignSections(myPileWall).PileSupports, MouseCur.X, MouseCur.Y, BCS_triggered)
                        If iPile >= 0 Then
                            If LangNumber = 1 Then
                                k = MsgBox("Sei sicuro di voler eliminare questo supporto?", vbYesNo, "Attenzione: il supporto verrà eliminato")
                            Else
                                k = MsgBox("Are you sure you want to erase this support?",
                                                                       vbYesNo, "Warning: Erase support")
                            End If
                            If k = vbYes Then
                                ' The support is erased through a new Helical_Pile instance,
                                ' acting on section j's support list.
                                Call New MOD_Helical.Helical_Pile().Erase_HelicalSupport(iPile, project3D.DesignSections(j).PileSupports, project3D.DesignSections(j), True)
                                UpdateGenTreeNow = True
                                UpdateTreeItem = 0
                                UpdateTr = True
                                GoTo CCC1
                            End If
                        End If
                        iPor = DetectSurchargePixel(project3D.DesignSections(myPileWall).Surcharges, MouseCur.X, MouseCur.Y, BCS_triggered)
                        If iPor >= 0 Then
                            If LangNumber = 1 Then
                                k = MsgBox("Sei sicuro di voler eliminare questo carico?", vbYesNo, "Attenzione: il carico verrà eliminato")
                            Else
                                k = MsgBox("Are you sure you want to erase this surcharge?",
                                                                       vbYesNo, "Warning: Erase Surcharge")
                            End If
                            If k = vbYes Then
' EliminaR and EliminaC are also entered from the coincidence prompts above, where they reuse iPor
' or iREV as found there.
EliminaR:
                                project3D.DesignSections(j).Surcharges.RemoveAt(iPor)
                                UpdateGenTreeNow = True
                                UpdateTreeItem = 0
                                UpdateTr = True
                                GoTo CCC1
                            End If
                        End If
                        '---------------added -----start
                        iREV = DetectLineLoadPixel(project3D.DesignSections(myPileWall).LineLoads, MouseCur.X, MouseCur.Y, BCS_triggered)
                        If iREV >= 0 Then
                            If LangNumber = 1 Then
                                k = MsgBox("Sei sicuro di voler eliminare questo carico puntiforme?", vbYesNo,
                                           "Attenzione: il carico puntiforme verrà eliminato")
                            Else
                                k = MsgBox("Are you sure you want to erase this line load?", vbYesNo,
                                       "Warning: Erase line load")
                            End If
                            If k = vbYes Then
EliminaC:
                                project3D.DesignSections(j).LineLoads.RemoveAt(iREV)
                                UpdateGenTreeNow = True
                                UpdateTreeItem = 0
                                UpdateTr = True
                                GoTo CCC1
                            End If
                        End If
                        '---------------added -----end
                    End If
                    If DeepCommandManager.IsActive("PushExcavate") Then
' Click collection for the polyline commands. The first click sets UseClickedXY; each click grows
' ClickedX/ClickedY by one with ReDim Preserve and stores the cursor, and the section's bitmaps
' are flagged for rebuild. Example: with ClickIs = 2, the arrays grow to 3 entries, index 2 gets
' the point and ClickIs becomes 3.
CC7:
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushBackfill") Then
' Same collection as CC7, for backfill; also reached from the snapped surface-point branch.
CC8:
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushDrawWater") Then
' Same collection, for the water line; also reached with a snapped surface point.
CC9:
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushDrawWaterPorePressureLine") Then
' Same collection, for the pore pressure line; also reached with a snapped surface point.
CC10:
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushDrawCustomLayer") Then
' Same collection, for custom layers; also reached with a snapped surface point.
CC11:
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushDrawCustomSlope") Then
                        ' Same collection, for custom slopes. This block has no label, so it never
                        ' receives a snapped surface point.
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(ClickIs), ClickedY(ClickIs)
                        ClickedX(ClickIs) = Xcur
                        ClickedY(ClickIs) = Zcur
                        ClickIs += 1
                        project3D.DesignSections(j).UpdateBitmapsNow = True
                    ElseIf DeepCommandManager.IsActive("PushAddSurcharge") Then
                        ' Free surcharge drawing. The first click stores point 1 and starts the
                        ' temporary surcharge; the second takes the cursor X but copies point 1's
                        ' Y, so the surcharge is horizontal. Example: (2, 5) followed by a click
                        ' at (6, 1) gives ends (2, 5) and (6, 5).
                        ClickIs += 1
                        If ClickIs = 1 Then
                            PointSelectX(1) = Xcur
                            PointSelectY(1) = Zcur
                            Call TempSurcharge_PassFirstPoint(project3D.DesignSections(j), nStageDraw, True, False)
                        ElseIf ClickIs >= 2 Then
                            PointSelectX(2) = Xcur
                            PointSelectY(2) = PointSelectY(1)

                            Try
                                DeepCommandCenter.AddNewSurfaceSurchargeWithForm(project3D.DesignSections, j, PointSelectX(1), PointSelectY(1), PointSelectX(2), PointSelectY(2),
                                                        1, 0, nStageDraw, True)
                            Catch ex As Exception
                            End Try
                            ' The surcharge was added through DeepCommandCenter with its own form.
                            ' The click count is then cleared, links are re-examined and all
                            ' commands are reset.
                            ClickIs = 0
                            ExamineAllLinks(j, project3D.DesignSections)
                            UpdateGenTreeNow = True
                            UpdateTreeItem = 0
                            UpdateTr = True
                            Call DeepCommandManager.ResetAllCommand()
                        Else
                            ClickIs = 0
                        End If
                    Else
                        Try
                            iBORING = -1
                            ' When DaldaDexanalysisMode is above zero, double-click editing of
                            ' helical supports is skipped.
                            If project3D.DesignSections(myPileWall).DaldaDexanalysisMode > 0 Then GoTo CC180 ' non si può usare in layered, es per legacy
                            ' A double click on a helical support opens its form, and a True
                            ' result from GetValues requests a full tree refresh. The jump to CCC1
                            ' happens whatever GetValues returned.
                            iPile = DetectHelicalSupportPixel(project3D.DesignSections(myPileWall).PileSupports, MouseCur.X, MouseCur.Y, BCS_triggered)
                            If iPile >= 0 Then
                                If UserDoubleClick Then
                                    Dim FexHS As New FRM_HelicalPileSupport(iPile, nStageDraw, nSectionCur, UserChangedStage)
                                    ButtonIsLeft = False : ButtonIsRight = False
                                    If FexHS.GetValues Then
                                        UpdateGenTreeNow = True
                                        UpdateTreeAll = True
                                        UpdateTr = True
                                    End If
                                    Try
                                        FexHS.Show()
                                        FexHS.Dispose()
                                    Catch ex As Exception
                                    End Try
                                    GoTo CCC1
                                End If
                            End If
                        Catch ex As Exception
                        End Try
CC180:
                        ' When the drawn stage uses a custom water surface, the cursor is on it
                        ' and delete is held, the user is asked whether to drop it. Yes sets
                        ' UseCustomSurface to False and clears CustomSurface.
                        If project3D.DesignSections(j).Stages(nStageDraw).Water.UseCustomSurface Then   'canceling water line
                            iBORING = DetectWaterPixel(project3D.DesignSections(myPileWall),
                                                   MouseCur.X, MouseCur.Y, BCS_triggered, nStageDraw)
                            If iBORING >= 0 Then
                                If UserIsPressingDeleteB Then
                                    If LangNumber = 1 Then
                                        TitleString = "Si desidera eliminare la falda personalizzata?"
                                        CaptionText = MyProgName & ": Avviso"
                                    Else
                                        TitleString = "Would you like to erase this custom water surface line?"
                                        CaptionText = "Warning: Permanent erase item?"
                                    End If
                                    If MsgBox(TitleString, vbYesNo, CaptionText) = vbYes Then
                                        project3D.DesignSections(j).Stages(nStageDraw).Water.UseCustomSurface = False
                                        project3D.DesignSections(j).Stages(nStageDraw).Water.CustomSurface = Nothing
                                    End If
                                End If
                            End If
                        End If
                        ' With no command active, any partial click count is discarded.
                        ClickIs = 0
                    End If
                End If
            End If
CCC1:
            ' ClickXY mirrors ClickIs after this click. An exception anywhere in the main Try
            ' skips this line and leaves ClickXY at its previous value, but the code from CC15
            ' still runs.
            ClickXY = ClickIs
        Catch ex As Exception
        End Try
CC15:
        ' The delete flag covers one press only; it is cleared here on every path, including the
        ' middle-button one.
        UserIsPressingDeleteB = False
        '-----------
        If UpdateTr Then
            ' After any edit, each pile support's plain load set (argument -1) and trapezoidal
            ' load set (argument: the support's index) are recalculated for all stages of section
            ' j. Links are then re-examined.
            If project3D.DesignSections(j).PileSupports.Count <> 0 Then
                For i = 0 To project3D.DesignSections(j).PileSupports.Count - 1
                    project3D.DesignSections(j).PileSupports(i).MyLoads.CalculateAllLoadsAllStages(
                        project3D.DesignSections(j), -1)
                    project3D.DesignSections(j).PileSupports(i).myLoadsTrap.CalculateAllLoadsAllStages(project3D.DesignSections(j), i)
                Next
            End If
            ExamineAllLinks(j, project3D.DesignSections)
        End If
        '------
        If UpdateGenTreeNow Or UpdateTr Then
            ' Either flag leads to a refresh: UpdateGenTreeNow is forced True and the parent is
            ' invalidated so it repaints.
            UpdateGenTreeNow = True
            Me.Parent.Invalidate()
        End If
        ' The drawing is redrawn on every press, whichever path was taken.
        DrawBuffered()
    End Sub

End Class
