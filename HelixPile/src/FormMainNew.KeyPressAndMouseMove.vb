' Turns typed commands and mouse movement over the section view into model input, status-bar text
' and redraws. Key_Press handles Escape and Enter: Enter parses coordinates typed into
' MTXT_Command to place a surface surcharge (two Enters) or a point load (one Enter) on the parent
' design section. ME_MouseMOVE converts the pointer from pixels to model X/Z, then clamps, snaps
' and rounds it before showing it in the status bar. Both share the ClickIs counter, the Xcur/Zcur
' cursor position and the PointSelectX/Y slots, so typed points and later clicks work on the same
' multi-step command state. Both end by calling UpdateCurrentCommand.
Imports DXSectionLib
Imports DeepCommandMaker
Imports netDxf
Imports System.Drawing.Imaging
Imports Elegant.Ui
Imports DevExpress
Imports TopoMarkMapProjections
Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Raised for keys pressed in the command box, the execute box or the control itself.
    ''' </summary>
    Public Sub Key_Press(ByVal sender As Object, ByVal ex As System.Windows.Forms.KeyPressEventArgs) Handles MTXT_Command.KeyPress, Me.KeyPress, TXT_EXECUTE.KeyPress

        Dim StageDes As Integer = Project3D.DesignSections(nSectionCur).StageCur
        Dim StageDesMAx As Integer = 0
        For iDS As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
            StageDesMAx = Math.Max(StageDesMAx, Project3D.DesignSections(iDS).Stages.Count - 1)
        Next
        UpdateGenTreeNow = False

        Dim s As String = ex.KeyChar.ToString

        Dim i As Integer = Asc(ex.KeyChar)
        Dim X, Y, Z As Double
        Dim j, nDesignSection, k As Integer
        ' Escape (27) releases the tieback command and zeroes ClickIs, so a half-entered
        ' multi-point command starts again from its first point.
        If i = 27 Then
            Call DeepCommandManager.PushButton("PushAddTieback", False)
            ClickIs = 0

        Else
            ' Loads are stored on the parent section returned by GetMyDSparent, which may differ
            ' from nSectionCur.
            nDesignSection = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nSectionCur)


            ' Enter (13) submits the typed text.
            If i = 13 Then

                Dim Q As Boolean = False
                Dim STW As Boolean = Project3D.DesignSections(nSectionCur).IsCalculated Or Project3D.DesignSections(nSectionCur).Stages(StageDes).IsCalculated
                If STW = True Then
                    Q = True
                End If

                UpdateGenTreeNow = True
                Dim CC As String = Me.MTXT_Command.Text
                If DeepCommandManager.IsActive("PushAddSurcharge") = True Then
                    CC = Me.MTXT_Command.Text
                    ' The text is split on spaces. The second number parsed into Y is used as the
                    ' vertical Z coordinate, and Z is not used.
                    If TEXT_ToCoordinates(CC, X, Y, Z, " ", False, True) Then
                        ClickIs = ClickIs + 1
                        ' The first Enter fills slot 1 and the second fills slot 2 and creates the
                        ' load. For example, "0 10" then "5 10" gives a surcharge from (0,10) to
                        ' (5,10).
                        If ClickIs = 1 Then
                            Xcur = X
                            Zcur = Y
                            PointSelectX(1) = X
                            PointSelectY(1) = Y

                        ElseIf ClickIs >= 2 Then
                            Xcur = X
                            Zcur = Y
                            PointSelectX(2) = X
                            PointSelectY(2) = Y

                            ' The stages and current stage index are passed to ResetCalculated
                            ' before the surcharge is added.
                            ResetCalculated(Project3D.DesignSections(nDesignSection).Stages, StageDes, True)
                            Try
                                ' A failure while adding is swallowed, so ExamineAllLinks still
                                ' runs and ClickIs is still reset.
                                AddNewSurfaceSurcharge(Project3D.DesignSections(nDesignSection).Surcharges, PointSelectX(1), PointSelectY(1), PointSelectX(2), PointSelectY(2), 1, 0, nDesignSection)
                            Catch ex1 As Exception

                            End Try
                            ExamineAllLinks(nDesignSection, Project3D.DesignSections)
                            ClickIs = 0
                            DrawBuffered()
                        End If
                    End If
                ElseIf DeepCommandManager.IsActive("PushAddPointLoad") = True Then
                    CC = Me.MTXT_Command.Text

                    If TEXT_ToCoordinates(CC, X, Y, Z, " ", False, True) Then
                        ClickIs = ClickIs + 1

                        If ClickIs = 1 Then
                            Xcur = X
                            Zcur = Y
                            PointSelectX(1) = X
                            PointSelectY(1) = Y
                            Try
                                ' A point load needs only one point, so it is created on the first
                                ' Enter.
                                AddNewSurfaceLineLoad(Project3D.DesignSections(nDesignSection).LineLoads, False, PointSelectX(1), PointSelectY(1), 1, 0, nDesignSection)

                                ExamineAllLinks(nDesignSection, Project3D.DesignSections)
                                ClickIs = 0
                            Catch ex1 As Exception
                                ' On failure, LineLoads is resized to the last stage index and the
                                ' add is retried with the flag set to True.
                                ClickIs = 0
                                RedimMyLineLoads(Project3D.DesignSections(nDesignSection).LineLoads, Project3D.DesignSections(nDesignSection).Stages.Count - 1)
                                AddNewSurfaceLineLoad(Project3D.DesignSections(nDesignSection).LineLoads, True, PointSelectX(1), PointSelectY(1), 1, 0, nDesignSection)
                                ExamineAllLinks(nDesignSection, Project3D.DesignSections)
                            End Try

                        End If
                    End If

                End If
            ElseIf i = 8 Then 'backspace
                ' Backspace computes the text minus its last character, for example "12 3" becomes
                ' "12 ". The result is kept only in the local s, and an empty box leaves s empty.
                Try
                    s = Me.MTXT_Command.Text
                    j = s.Length - 1
                    If j > 0 Then
                        s = s.Substring(0, j)
                    ElseIf j = 0 Then
                        s = ""
                    End If
                Catch ex1 As Exception

                End Try
            Else
                ' The event is not marked handled, so the textbox still receives the character
                ' normally.
                s = ex.KeyChar

            End If
        End If
        ' Escape and Enter always clear the box and redraw, even when the typed coordinates failed
        ' to parse.
        If i = 27 Or i = 13 Then
            Me.MTXT_Command.Text = ""
            DrawBuffered()
        End If


        ' Runs after every key, including ordinary characters.
        UpdateCurrentCommand()

    End Sub


    Private Sub ME_MouseMOVE(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        WhatCalledMe = "1: FormMain_New.vb . Me.MouseMove"

        ' Any exception is swallowed, which skips the remaining updates for that mouse move only.
        Try

            If DeepCommandManager.IsActive("PushSelect") = True Then

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left-drag starts object dragging only while SEL_T is non-negative.
                    If SEL_T >= 0 Then
                        Object_Dragging = True
                        Me.Cursor = Cursors.NoMove2D
                    End If
                Else
                    Me.Cursor = Cursors.Hand
                End If
            Else
                Me.Cursor = Cursors.Default
            End If


            Xcur = e.X
            Zcur = e.Y
            MouseCur.X = e.X
            MouseCur.Y = e.Y

            ' Converts pixels to model units; Z is inverted because screen Y grows downward. With
            ' Xo=50, ScaleX=10 and Xmin=0, pixel 150 gives X=10. With Zo=400, ScaleY=10 and
            ' Ymax=20, pixel 300 gives Z=30, which is then clamped down to 20.
            Xcur = (Xcur - Xo) / Project3D.DesignSections(nSectionCur).GlobalXY.ScaleX + Project3D.DesignSections(nSectionCur).GlobalXY.Xmin
            Zcur = (Zo - Zcur) / Project3D.DesignSections(nSectionCur).GlobalXY.ScaleY + Project3D.DesignSections(nSectionCur).GlobalXY.Ymax

            ' X is bounded by the project's Left/Right limits, while Z is bounded by the drawing
            ' extents Ymin/Ymax.
            If Xcur < Project3D.DesignSections(nSectionCur).ProjectInfo.Left Then Xcur = Project3D.DesignSections(nSectionCur).ProjectInfo.Left
            If Xcur > Project3D.DesignSections(nSectionCur).ProjectInfo.Right Then Xcur = Project3D.DesignSections(nSectionCur).ProjectInfo.Right

            If Zcur > Project3D.DesignSections(nSectionCur).GlobalXY.Ymax Then Zcur = Project3D.DesignSections(nSectionCur).GlobalXY.Ymax
            If Zcur < Project3D.DesignSections(nSectionCur).GlobalXY.Ymin Then Zcur = Project3D.DesignSections(nSectionCur).GlobalXY.Ymin

            If SnapOn = True Then
                ' With Snap=0.5, X=3.26 gives Round(6.52)=7, so X becomes 3.5. Math.Round sends
                ' exact halves to the even integer.
                Xcur = Math.Round(Xcur / Snap, 0) * Snap
                Zcur = Math.Round(Zcur / Snap, 0) * Snap

            End If

            ' Rounds to two decimals so the status bar shows short values.
            Xcur = Math.Round(Xcur, 2)
            Zcur = Math.Round(Zcur, 2)
            Dim Stagename As String = "Stage: "
            ' LangNumber 1 selects the alternative stage label.
            If LangNumber = 1 Then Stagename = "Fase: "
            ' Shows the current stage index against the last stage index, for example "Stage:
            ' 2/4".
            STB.Panels(0).Text = Stagename & Project3D.DesignSections(nSectionCur).StageCur & "/" & Project3D.DesignSections(nSectionCur).Stages.Count - 1

            STB.Panels(1).Text = "X: " & "" & Xcur
            STB.Panels(2).Text = "Z: " & "" & Zcur
            ' Shows the exaggeration as ScaleX/ScaleY: ScaleX 20 and ScaleY 10 give "2H:1V".
            STB.Panels(6).Text = "" & Math.Round(Project3D.DesignSections(nSectionCur).GlobalXY.ScaleX / Project3D.DesignSections(nSectionCur).GlobalXY.ScaleY, 2) & "H:1V"
            ' Panel 3 is cleared when no drawing button is pushed.
            If (DrawButtonsArePushed() = False) Then STB.Panels(3).Text = ""

            UpdateCurrentCommand()

            Dim BB As Boolean = False
            ' DetectMouseIsOver sets BB by reference, and a True value forces the redraw at the
            ' end of the chain.
            DetectMouseIsOver(nSectionCur, BB)


            ' These drawing commands redraw on every move so their preview follows the pointer.
            ' The group and reinforcement commands below redraw only after a first point exists
            ' (ClickIs > 0).
            If DeepCommandManager.IsActive("PushExcavate") = True Then

                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushBackfill") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushDrawWater") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushDrawWaterPorePressureLine") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushDrawCustomLayer") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushDrawCustomSlope") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddSoilNailingFace") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddMSEWall") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddSlopeCenter") = True Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddSoilNailGroup") = True AndAlso ClickIs > 0 Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddSoilReinforcement") = True AndAlso ClickIs > 0 Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddSoilReinforcementGroup") = True AndAlso ClickIs > 0 Then
                DrawBuffered()
            ElseIf DeepCommandManager.IsActive("PushAddMSEWall") = True AndAlso ClickIs > 0 Then
                DrawBuffered()

            ElseIf BB Then
                DrawBuffered()

            End If
            ' Keeps keyboard focus in the command box so typed coordinates reach Key_Press.
            If MTXT_Command.Focused = False Then MTXT_Command.Focus()
        Catch ex As Exception

        End Try

    End Sub

End Class
