' Provides an interactive plan view for one design section, in which the mouse, keyboard and menus
' add, move, edit, erase and highlight footings, piles, pile-cap outlines and area loads. Each
' handler converts a pixel to model coordinates from the same shared view state: myG.Xmin,
' myG.Ymax, the pixel origin MyXo/MyYo and the scale SCLP. It then runs a hit test or acts on
' whichever command DeepCommandManager reports active. Hit tests fill the SEL_T/SEL_N/SEL_i/Sel_j
' selection fields, which later menu, drag and mouse-up handlers read back. Drawing goes through
' DrawBuffered, which paints the section plan or the project plan into an off-screen buffer. It
' also rebuilds the pixel detection paths and overlays the preview of the command in progress. Two
' modes, chosen by IsProjectPlan in the constructor, pick different drawing and detection
' routines.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class FRM_DrawPlanNew

    ''' <summary>
    ''' Last mouse position in form pixels, not model units. Detection paths are tested against it,
    ''' and context menus open at it, so menu handlers recompute model coordinates from it.
    ''' </summary>
    Private MouseCur As Point
    ''' <summary>
    ''' SCLP is the working scale in pixels per model unit, which zoom multiplies or divides. SCL is
    ''' passed to the section drawing routine. SCL1 is only set equal to SCLP in the constructor.
    ''' </summary>
    Dim SCL, SCLP, SCL1 As Double
    ''' <summary>
    ''' Graph settings shared with the drawing routines; Xmin and Ymax anchor every pixel-to-model
    ''' conversion in this form.
    ''' </summary>
    Dim myG As MODgraphs.GraphSetting
    ''' <summary>
    ''' Pixel margins: MyXo/MyYo are where model space starts on the form, and MyXsp/MyYsp are the
    ''' right/bottom spacing. For an 800-pixel-wide form, DrawBuffered gets MyWidth = 800 - 60 - 40
    ''' = 700.
    ''' </summary>
    Dim MyXo As Int32 = 60, MyYo As Int32 = 60, MyXsp As Int32 = 40, MyYsp As Int32 = 40

    ''' <summary>
    ''' View centre in model units, passed to the drawing routines; the arrow keys, middle-button
    ''' drag and the pan command move it.
    ''' </summary>
    Dim MyXc, MyYc As Double
    ''' <summary>
    ''' Cursor in model units, set on every mouse move and snapped to the grid when snapping is on.
    ''' </summary>
    Dim MyXcur, MyYcur As Double

    Dim MyWidth, MyHeight As Int32

    ''' <summary>
    ''' Last view command: 1 after zoom in, 2 after zoom out; Mouse_Click treats 3 as a pan that
    ''' recentres on the clicked point.
    ''' </summary>
    Dim TrackCommand As Integer
    Dim ShowLetters As Boolean = True
    ''' <summary>
    ''' Selection type from hit testing: -1 means nothing; the handlers here treat 1 as a footing
    ''' indexed by SEL_N and 2 as pile SEL_i inside footing SEL_N.
    ''' </summary>
    Dim SEL_T As Integer = -1
    Dim SEL_N As Integer = -1
    Dim SEL_i As Integer = -1
    Dim Sel_j As Integer = -1
    Dim Sel_Act As Integer

    Private currentContext As BufferedGraphicsContext

    ''' <summary>
    ''' True while a left-button drag of a selected item is in progress; FRM_DrawPlan_MouseUp
    ''' commits the move and clears it.
    ''' </summary>
    Private Object_Dragging As Boolean = False
    ''' <summary>
    ''' Object_X/Object_Y are Integer, so the Double cursor coordinates stored in them are rounded.
    ''' iStage is the stage drawn, and nSectionCur indexes DesignSections.
    ''' </summary>
    Dim Object_X, Object_Y, nSectionCur, iStage As Integer

    Dim IsProjectPlan As Boolean
    ''' <summary>
    ''' InitialX/InitialY hold the model point grabbed by the middle button. Xcur/Ycur copy the
    ''' snapped cursor for the footing preview, area-load clicks and project-plan detection.
    ''' </summary>
    Dim InitialX, InitialY, Xcur, Ycur As Double
    ''' <summary>
    ''' Number of pile-cap outline points clicked so far; 0 means no outline is being drawn.
    ''' </summary>
    Dim ClickIs As Integer
    Dim tempFooting As New Footing(False)
    ''' <summary>
    ''' Area-load polygon vertices, grown by one with ReDim Preserve on each click; MyClickIs is the
    ''' count of vertices stored.
    ''' </summary>
    Dim MyClickedX(), MyClickedY() As Double
    Dim MyClickedItem() As Integer
    Dim MyClickIs As Integer
    ''' <summary>
    ''' True until the first project-plan paint fits the zoom to the model; later paints keep the
    ''' user's zoom and pan.
    ''' </summary>
    Dim SetFirstTimeG As Boolean

    ''' <summary>
    ''' Pile-cap outline being drawn; its highest-index point is the moving end that follows the
    ''' cursor.
    ''' </summary>
    Private tempLINE As New SurfaceLine
    Private tempLineIsVisible As Boolean = False
    ''' <summary>
    ''' Preview pile drawn at the cursor while adding piles; it is also the template copied into
    ''' footings.
    ''' </summary>
    Private tempPile As New FootingPile

    Public Sub New(ByVal nSectionCur1 As Integer, ByVal IsProjectPlan1 As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        nSectionCur = nSectionCur1
        IsProjectPlan = IsProjectPlan1
        ' Starts centred midway between the project's left and right limits: Left = 0 and Right =
        ' 100 give MyXc = 50.
        MyXc = 0.5 * (DesignSections(nSectionCur1).ProjectInfo.Right + DesignSections(nSectionCur1).ProjectInfo.Left)
        MyYc = 0

        ' Initial scale of 10 pixels per model unit.
        SCLP = 10
        SCL1 = SCLP

        myG.MinorGridPenY = New Pen(Color.Black)
        myG.MajorGridPenY = New Pen(Color.Black)
        myG.MinorGridPenX = New Pen(Color.Black)
        myG.MajorGridPenX = New Pen(Color.Black)
        myG.XaxisPen = New Pen(Color.Black)
        myG.YaxisPen = New Pen(Color.Black)

        myG.TickSizeX = 10
        myG.TickSizeXmin = 5
        myG.TickSizeY = 10
        myG.TickSizeYmin = 5

        myG.UseMajorTickX = True
        myG.UseMajorTickY = True
        ' Y increases upward on screen, which matches the conversions that subtract the pixel
        ' offset from myG.Ymax.
        myG.ReverseY = True

        iStage = DesignSections(nSectionCur).StageCur

        ' Copies the first pile support of section 0 as the preview template and activates it for
        ' stage 0. Any failure is swallowed, so the form still opens with the default tempPile.
        Try
            Call DesignSections(0).PileSupports(0).Copy(tempPile.MyPile, True, True)
            Call tempPile.ResetDetailedSection(Project3D)
            tempPile.MyPile.MyPile.IsActive(0) = True
        Catch ex As Exception
        End Try
        ' One tab per stage, labelled from 1 while tab indexes start at 0, so tab k shows stage
        ' index k.
        Dim N As Integer = DesignSections(nSectionCur).GetNumberOfStages()
        For i As Integer = 1 To N
            TBC_Stages.TabPages.Add("Stage " & i)
        Next i

        TBC_Stages.SelectedIndex = iStage

        SetFirstTimeG = True
    End Sub
    Private Sub FRM_DrawPlan_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Pixel to model conversion used throughout: with Xmin = 0, MyXo = 60 and SCLP = 10, pixel
        ' x = 160 gives X = 10; with Ymax = 50, pixel y = 160 gives Y = 50 - 10 = 40.
        Dim tX As Double = (myG.Xmin + (e.X - MyXo) / SCLP)
        Dim tY As Double = (myG.Ymax - (e.Y - MyYo) / SCLP)

        ' The middle button stores the grabbed model point; Me_Move pans the view relative to it
        ' while the button is held.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            InitialX = tX
            InitialY = tY
        End If

        Try
            ' A left press that is not already dragging runs a hit test with the last detection
            ' flag False. A single click then marks the found footing or pile path as selected,
            ' and this selection is what a following drag or menu acts on.
            If Object_Dragging = False And e.Button = Windows.Forms.MouseButtons.Left Then
                Call DetectPlan_MouseDown(iStage, tX, tY, DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, False, nSectionCur, DesignSections(nSectionCur), MouseCur)
                If SEL_T >= 0 Then
                    If e.Clicks = 1 Then
                        Select Case SEL_T
                            Case 1
                                DesignSections(nSectionCur).Footings(SEL_N).DetectPathPlan.IsSelected = True
                            Case 2
                                DesignSections(nSectionCur).Footings(SEL_N).Piles(SEL_i).MyPile.MyPile.DetectPathPlan.IsSelected = True
                        End Select
                    End If
                End If
            End If
        Catch : End Try
    End Sub
    Private Sub FRM_DrawPlan_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Call DrawBuffered()
    End Sub
    Private Sub TLB_Zoom_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        TrackCommand = 1
        SCLP = SCLP * 1.25
        Call DrawBuffered()
    End Sub
    ''' <summary>
    ''' Redraws the whole view: it sizes the plot area from the form, draws the plan for the current
    ''' mode into a fresh buffer, overlays the command preview and copies the buffer to the screen.
    ''' </summary>
    Private Sub DrawBuffered()
        MyWidth = Me.Width - MyXo - MyXsp
        MyHeight = Me.Height - MyYo - MyYsp

        currentContext = BufferedGraphicsManager.Current
        Dim formGraphics As Graphics = Me.CreateGraphics
        Dim myBuffer As BufferedGraphics = currentContext.Allocate(formGraphics, Me.DisplayRectangle)
        Dim g As Graphics = myBuffer.Graphics
        g.Clear(Color.White)
        Dim ShowLoads As Boolean = ShowLoadsOnDrawing

        ' Section plan: draws the current stage with its water, then rebuilds each footing's pixel
        ' detection path, then outlines items under the cursor in cyan.
        If IsProjectPlan = False Then
            Try
                Call MOD_Draw2DPlan.DrawPlan(g, myG, iStage, Nothing, DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur), DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).Water, Nothing, MyXc, MyYc, SCLP, SCL, DesignSections(nSectionCur).ProjectInfo, MyXo, MyYo, MyWidth, MyHeight, ShowLoads, ShowLetters, DesignSections(nSectionCur), D3_ShowBlackWhite, DrawHelicalPileResults.ShowOriginalMesh, ModMain.SLabFEMresults, DrawHelicalPileResults.LateralReactionOnPlan)
            Catch : End Try
            Try
                ' Detection paths are rebuilt with the same origin and scale just used for
                ' drawing, so pixel hit tests follow every zoom and pan.
                For Each F In DesignSections(nSectionCur).Footings
                    F.GenerateDetectionPathTopView(nSectionCur, myG, iStage, MyXo, MyYo, DesignSections(nSectionCur).ProjectInfo, DesignSections(nSectionCur), SCLP)
                Next
            Catch : End Try
            Call DrawSelectedPaths_DSplan(g, Color.Cyan)
        Else
            ' On the first project-plan paint the view is fitted to Perimeters3D, and scale and
            ' centre are taken from the fitted graph; with Xmin = -20 and Xmax = 80, MyXc becomes
            ' 30.
            If SetFirstTimeG Then
                Call SetPlan_ZoomReasonableScale(myG, Perimeters3D, Me.Width, Me.Height, MyXo, MyYo)
                SCLP = myG.ScaleX
                MyXc = (myG.Xmax + myG.Xmin) / 2
                MyYc = (myG.Ymax + myG.Ymin) / 2
                SetFirstTimeG = False
            End If

            Try
                Call Draw_ProjectPlan(g, iStage, DesignSections(nSectionCur), Nothing, Project3D.GeneralInfo, myG, MyHeight, MyWidth, MyXo, MyYo, MyXc, MyYc, SCLP, ShowLetters, ShowLetters, D3_CurrentLevel, False, DrawMyResults, D3_ShowBlackWhite, Show_Assumptions, False, ShowLoads, SLabFEMresults, DrawHelicalPileResults.LateralReactionOnPlan)
                Call DrawSelectedPaths_plan(g, Color.Cyan)
            Catch : End Try
        End If

        ' Previews are drawn last so they sit on top of the plan.
        Call DrawTemporaryItems(g, DesignSections(nSectionCur), iStage, myG, MyXo, MyYo, 1.0R, 1.0R)
        ' Render copies the buffer to the form; the buffer and form graphics are disposed because
        ' a new pair is made on every call.
        myBuffer.Render()
        myBuffer.Dispose()
        formGraphics.Dispose()
    End Sub
    ''' <summary>
    ''' Zooms in by 25%: a scale of 10 becomes 12.5, and zooming out divides by the same factor to
    ''' return to 10.
    ''' </summary>
    Private Sub TLB_Zoom_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TrackCommand = 1
        SCLP = SCLP * 1.25
        Call DrawBuffered()
    End Sub
    Private Sub BTN_ZoomOut_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TrackCommand = 2
        SCLP = SCLP / 1.25
        Call DrawBuffered()
    End Sub
    Private Sub TLB_Move_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Wheel zoom uses a 10% step: up 10 to 11 pixels per unit, down 11 back to 10; a zero delta
    ''' changes nothing.
    ''' </summary>
    Public Sub Me_MouseRoller(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        Dim Val_Renamed As Integer

        Try
            Val_Renamed = e.Delta
            If Val_Renamed > 0 Then
                TrackCommand = 1
                SCLP = SCLP * 1.1
                Call DrawBuffered()
            ElseIf Val_Renamed < 0 Then
                TrackCommand = 2
                SCLP = SCLP / 1.1
                Call DrawBuffered()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles a completed click. Several command branches run in turn, and each acts only if its
    ''' command is active. A final hit test then decides which context menu to open.
    ''' </summary>
    Private Sub Mouse_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim valNODE3D(), valDETstr3D(), valDETwales3D(), valDETanch3D(), valDETwallperimeters3D() As Int32
        Dim ValDetectCaps, ValDetectPiles As List(Of Integer)
        Dim TestString As String
        Dim SelectedItemChanged As Boolean

        Dim MaxStage As Integer
        Dim i As Integer
        ' Largest stage count over all sections, used to size the stage arrays of a new footing.
        For i = 0 To DesignSections.GetUpperBound(0)
            MaxStage = Math.Max(MaxStage, DesignSections(i).GetNumberOfStages)
        Next

        ' Pan: the clicked point becomes the new view centre.
        If TrackCommand = 3 Then 'Pan Command
            Dim X, Y As Int32
            X = e.X
            Y = e.Y
            MyXc = myG.Xmin + (X - MyXo) / SCLP
            MyYc = myG.Ymax - (Y - MyYo) / SCLP

            Call DrawBuffered()
        End If
        MouseCur.X = e.X
        MouseCur.Y = e.Y
        Dim Xp As Double = (myG.Xmin + CDbl((e.X - MyXo) / SCLP))
        Dim Yp As Double = (myG.Ymax - CDbl((e.Y - MyYo) / SCLP))

        Dim FootingNew As Integer
        ' Adds a footing to Footings at the clicked X and at the surface elevation of the current
        ' stage there, then sets its plan Y to the click. The footing form opens for it and all
        ' commands are reset.
        If DeepCommandManager.IsActive("PushAddFooting") Then
            Try
                Footings.Add(New Footing(True))
                FootingNew = Footings.Count - 1
                Call Footings(FootingNew).SetDefault(Xp, Y_SurfaceNoWalls(DesignSections(nSectionCur).StageCur, Xp, DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur)), FootingNew, DesignSections(nSectionCur).StageCur, DesignSections(nSectionCur).Staging(0), DesignSections(nSectionCur).MyInfo.UnitSystem, MaxStage)
                Footings(FootingNew).y = Yp
            Catch : End Try
            Try
                Dim FRM As New FRM_Footing(0, FootingNew, DesignSections(nSectionCur).MyInfo.UnitSystem, DesignSections(nSectionCur).StageCur, False, -1, -1, -1, nSectionCur)
                DeepCommandManager.ResetAllCommand()
                Me.Parent.Invalidate()
            Catch : End Try
        End If
        ' Adds a copy of the preview pile to every active footing whose plan path contains the
        ' cursor pixel, so overlapping footings each receive one; links are re-examined after each
        ' addition.
        If DeepCommandManager.IsActive("PushAddPile") Then
            For i = 0 To DesignSections(nSectionCur).Footings.Count - 1
                With DesignSections(nSectionCur).Footings(i)
                    If .IsActive(DesignSections(nSectionCur).StageCur) Then
                        If .DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                            Call .AddPile(tempPile.MyPile.X, tempPile.MyPile.Y, tempPile, Project3D)
                            Call ExamineAllLinks(nSectionCur, DesignSections)
                            Me.Parent.Invalidate()
                        End If
                    End If
                End With
            Next
        End If
        Try
            ' Erase acts only on a footing (SEL_T = 1) chosen by the earlier hit test, and only
            ' after the user confirms.
            If DeepCommandManager.IsActive("PushErase") Then
                Select Case SEL_T
                    Case 1
                        If MsgBox("Are you sure you want to erase this footing?", MsgBoxStyle.YesNo, "DEEP: Erase Item?") = MsgBoxResult.Yes Then
                            Call EraseFooting(Footings, SEL_N)
                        End If
                End Select
            End If
        Catch : End Try
        Try
            ' Area load: the first click switches drawing to clicked points, and each click
            ' appends the snapped cursor. After three clicks both arrays hold three vertices and
            ' MyClickIs is 3.
            If DeepCommandManager.IsActive("PushAddUniformAreaLoad") Then
                If MyClickIs = 0 Then
                    UseClickedXY = True
                End If
                ReDim Preserve MyClickedX(MyClickIs)
                ReDim Preserve MyClickedY(MyClickIs)
                MyClickedX(MyClickIs) = Xcur
                MyClickedY(MyClickIs) = Ycur
                MyClickIs = MyClickIs + 1
                DesignSections(nSectionCur).UpdateBitmapsNow = True
            End If
        Catch : End Try
        ' Pile-cap outline drawing takes only left clicks.
        If DeepCommandManager.IsActive("PushDrawPileCap") Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Call Handle_ClickDrawTemporaryLine(Xp, Yp)
            End If
        End If


        Try
            If IsProjectPlan = False Then
                ' Runs the hit test with the detection flag True. A double click or right click on
                ' a found item opens RightMenu unless erasing, and a right click on empty space
                ' opens CTNM_Right.
                Call DetectPlan_MouseDown(DesignSections(nSectionCur).StageCur, Xp, Yp, DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, True, nSectionCur, DesignSections(nSectionCur), MouseCur)
                If SEL_T >= 0 And DeepCommandManager.IsActive("PushErase") = False Then
                    If e.Clicks = 2 Or e.Button = Windows.Forms.MouseButtons.Right Then
                        RightMenu.Show(Me, MouseCur)
                    End If
                End If
                If SEL_T < 0 And e.Button = Windows.Forms.MouseButtons.Right Then
                    CTNM_Right.Show(Me, MouseCur)
                End If
            Else
                ' Project plan: UpdateDetectedItems returns -1 when nothing is found, so 0 or more
                ' means at least one item and the support menu opens.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim MyIstage As Integer = TBC_Stages.SelectedIndex
                    If UpdateDetectedItems(MyIstage, valNODE3D, valDETstr3D, valDETwales3D, valDETanch3D, SelectedItemChanged, TestString, valDETwallperimeters3D, ValDetectCaps, ValDetectPiles) >= 0 Then
                        SupportMenu.Show(Me, MouseCur)
                    End If
                End If
            End If

        Catch : End Try
    End Sub
    Private Sub Me_Move(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Keeps keyboard focus in the command box, whose key events are routed to the key
        ' handlers.
        MTXT_Command.Focus()
        MyXcur = myG.Xmin + (e.X - MyXo) / SCLP
        MyYcur = myG.Ymax - (e.Y - MyYo) / SCLP
        ' Snapping floors to the grid, because Int rounds toward negative infinity: with Snap =
        ' 0.5, 3.74 gives 3.5 and -3.74 gives -4.0.
        If Project3D_Deep.SnapOn Then
            MyXcur = Int(MyXcur / Project3D_Deep.Snap) * Project3D_Deep.Snap
            MyYcur = Int(MyYcur / Project3D_Deep.Snap) * Project3D_Deep.Snap
        End If
        Xcur = MyXcur
        Ycur = MyYcur

        Dim STRx As String = "X, Y: " & Math.Round(MyXcur, 2) & ", " & Math.Round(MyYcur, 2)
        STB.Panels(1).Text = "X: " & Math.Round(MyXcur, 3)
        STB.Panels(2).Text = "Y: " & Math.Round(MyYcur, 3)

        ' Project plan status shows an elevation, which is set to 0 here; "Showing all items"
        ' remains only if an exception is thrown.
        If IsProjectPlan Then
            Dim El_ As Double
            Dim SS As String = "Showing all items"
            Try
                Project3D_StageNumber = TBC_Stages.SelectedIndex
                El_ = 0
                SS = "El. " & Math.Round(El_, 3) & GeneralInfo.UnitL
            Catch ex As Exception

            End Try
            STB.Panels(5).Text = SS
        End If
        ' Middle drag shifts the view by the gap between the grabbed point and the cursor. If the
        ' grab was at X = 10 and the cursor now reads 12, DX = -2 and the view moves so model 10
        ' is back under the cursor. Only the centre moves in Y.
        If e.Button = Windows.Forms.MouseButtons.Middle Then

            Dim DX As Double = (InitialX - MyXcur)
            Dim DY As Double = (InitialY - MyYcur)
            With myG
                .Xmin += DX
                .Xmax += DX
            End With
            WhatCalledMe = "1: FormMain_New.vb . Me.MouseRollerDrag"
            MyXc += DX
            MyYc += DY
            DrawBuffered()
            ' Returns early so a pan does not also update hover, previews or dragging.
            Return
        End If

        ' The outline preview is hidden unless the pile-cap branch below shows it again.
        tempLineIsVisible = False
        Dim REDRAW As Boolean = False
        Dim K As Integer = 0
        MouseCur.X = e.X
        MouseCur.Y = e.Y
        Call UpdateCurrentCommand()
        Call DetectMouseIsOver(K, REDRAW, False)

        If DeepCommandManager.IsActive("PushAddPile") Then
            tempPile.MyPile.MyPile.X = MyXcur
            tempPile.MyPile.MyPile.Y = MyYcur
            REDRAW = True
        End If

        ' While drawing a cap outline after the first click, the last point follows the cursor as
        ' a rubber band.
        If DeepCommandManager.IsActive("PushDrawPileCap") Then
            REDRAW = True
            If ClickIs > 0 Then
                tempLineIsVisible = True
                Dim i As Integer = tempLINE.PT.GetUpperBound(0)
                tempLINE.PT(i).X = MyXcur
                tempLINE.PT(i).Y = MyYcur
            End If
        End If

        ' Holding the left button over a selected item starts a drag, and PictureBox1 follows the
        ' cursor pixel as the drag marker.
        If (SEL_T >= 0) And (e.Button = Windows.Forms.MouseButtons.Left) Then
            Object_Dragging = True
            PictureBox1.Visible = True
            Object_X = MyXcur
            Object_Y = MyYcur
            PictureBox1.Left = e.X
            PictureBox1.Top = e.Y

        End If
        If REDRAW = True Then Call DrawBuffered()
    End Sub
    ''' <summary>
    ''' Handles double clicks. In project mode it opens the node editor for a node under the cursor
    ''' through DetectMouseIsOver, then opens RightMenu for any item found in the section hit test.
    ''' </summary>
    Private Sub Me_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick

        MouseCur.X = e.X
        MouseCur.Y = e.Y


        Dim Xp As Double = (myG.Xmin + CDbl((e.X - MyXo) / SCLP))
        Dim Yp As Double = (myG.Ymax - CDbl((e.Y - MyYo) / SCLP))

        If IsProjectPlan Then
            Dim REDRAW As Boolean = False
            Call DetectMouseIsOver(0, REDRAW, True)
        End If

        Try

            Call DetectPlan_MouseDown(DesignSections(nSectionCur).StageCur, Xp, Yp, DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, True, nSectionCur, DesignSections(nSectionCur), MouseCur)
            If SEL_T >= 0 Then
                RightMenu.Show(Me, MouseCur)
            End If
        Catch : End Try

    End Sub
    Public Sub Key_Down(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, MTXT_Command.KeyDown
        Dim STRx, STRy As String
        Dim DY, DX As Double
        Dim REDRAW As Boolean = False
        ' Arrow keys pan the centre by 5 model units, or 2 when the unit system value is above 1;
        ' Up raises MyYc because Y increases upward.
        Dim DEl As Double = 5.0
        If GeneralInfo.UnitSystem > 1 Then DEl = 2.0
        If e.KeyCode = Keys.Up Then
            REDRAW = True
            MyYc += DEl
        End If
        If e.KeyCode = Keys.Left Then
            REDRAW = True
            MyXc += -DEl
        End If
        If e.KeyCode = Keys.Right Then
            REDRAW = True
            MyXc += DEl
        End If
        If e.KeyCode = Keys.Down Then
            REDRAW = True
            MyYc += -DEl
        End If
        ' Delete removes a pile under the cursor through Handle_Delete_Pressed, using the stage of
        ' the selected tab.
        If e.KeyCode = Keys.Delete Then
            Call Handle_Delete_Pressed(TBC_Stages.SelectedIndex)
        End If
        If REDRAW Then
            Me.Invalidate()
        End If
    End Sub

    Public Sub Key_Press(ByVal sender As Object, ByVal ex As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, MTXT_Command.KeyPress

        Dim DS As DesignSection = DesignSections(nSectionCur)
        Dim nStage As Integer = DS.StageCur
        UpdateGenTreeNow = False

        Dim keyStr As String = ex.KeyChar.ToString
        Dim KevVal As Integer = Asc(ex.KeyChar)
        ' Key characters are compared with Keys values because Escape and Enter have the same
        ' codes (27 and 13) as their characters.
        If KevVal = System.Windows.Forms.Keys.Escape Then
            ' Escape cancels every command, discards outline progress and clears the command
            ' status.
            DeepCommandManager.ResetAllCommand()
            ClickIs = 0
            STB.Panels(4).Text = ""
        ElseIf KevVal = System.Windows.Forms.Keys.Enter Then
            UpdateGenTreeNow = True
            ' Enter closes the cap outline and drops the moving end point. It returns before the
            ' command box is cleared and the view redrawn, because Handle_Perimeter3DdrawCompleted
            ' refreshes the view itself.
            If DeepCommandManager.IsActive("PushDrawPileCap") Then
                tempLineIsVisible = False
                ClickIs = 0
                Call Handle_Perimeter3DdrawCompleted(tempLINE, True, True)
                Return
            End If

        Else
            GoTo NOCOMMAND
        End If
        MTXT_Command.Text = ""
        Call DrawBuffered()

        GoTo UPDATECOMMAND
NOCOMMAND:
        ' Backspace (code 8) computes the command text minus its last character; "AB" gives "A"
        ' and a single character gives an empty string.
        If KevVal = 8 Then
            Try
                keyStr = MTXT_Command.Text
                Dim V As Integer = keyStr.Length - 1
                If V > 0 Then
                    keyStr = keyStr.Substring(0, V)
                ElseIf V = 0 Then
                    keyStr = ""
                End If
            Catch ex2 As Exception
            End Try
        Else
            keyStr = ex.KeyChar
        End If
UPDATECOMMAND:
        Call UpdateCurrentCommand()
    End Sub

    Private Sub TSB_Letters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Call DrawBuffered()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub R_ACT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles R_ACT.Click
        ' Cancels any pending drag so choosing a menu item does not leave a footing move armed.
        Object_Dragging = False
        Select Case SEL_T
            Case -1
            Case 0
            Case 1
        End Select
    End Sub

    Private Sub R_DEACT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles R_DEACT.Click
        Object_Dragging = False
        Select Case SEL_T
            Case -1
            Case 0
            Case 1
        End Select
    End Sub

    Private Sub R_EDIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles R_EDIT.Click
        Dim Xp As Double
        Dim Yp As Double
        Try
            ' Model coordinates are recomputed from MouseCur, which is the pixel where the menu
            ' was opened, so the item edited is the one under the menu and not under the current
            ' pointer.
            Xp = (myG.Xmin + CDbl((MouseCur.X - MyXo) / SCLP))
            Yp = (myG.Ymax - CDbl((MouseCur.Y - MyYo) / SCLP))
            Object_Dragging = False
            Call DetectPlan_MouseDown(DesignSections(nSectionCur).StageCur, Xp, Yp, DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, False, nSectionCur, DesignSections(nSectionCur), MouseCur)
            ' The editor opened depends on the selection type: 0 opens the footing form with the
            ' selected indexes, 1 opens the footing form for footing SEL_N, and 2 opens the
            ' helical pile form with the pile and its results.
            Select Case SEL_T
                Case 0
                    Try
                        Call New FRM_Footing(1, 0, Project3D.GeneralInfo.UnitSystem, DesignSections(nSectionCur).StageCur, True, SEL_N, SEL_i, Sel_j, nSectionCur).Dispose()
                    Catch : End Try
                    Me.Refresh()
                Case 1
                    If SEL_N >= 0 Then
                        Dim FRM As FRM_Footing = New FRM_Footing(1, SEL_N, Project3D.GeneralInfo.UnitSystem, DesignSections(nSectionCur).StageCur, False, -1, -1, -1, nSectionCur)
                        Try
                            FRM.Dispose()
                        Catch : End Try
                        Me.Refresh()
                    Else

                    End If
                Case 2
                    If SEL_i >= 0 Then
                        Dim FRMH As New FRM_HelicalPileSupport(DesignSections(nSectionCur).Footings(SEL_N).Piles(SEL_i).MyPile.MyPile, iStage, False, nSectionCur, DesignSections(nSectionCur).Footings(SEL_N).Piles(SEL_i).MyPile.MyRes)
                        Me.Refresh()
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CTNM_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CTNM_Copy.Click
        ' Draws the plan at form size into a bitmap and puts it on the clipboard; the second
        ' argument keeps the data on the clipboard after the application exits.
        Dim BmpWidth As Integer = Me.Width
        Dim BmpHeight As Integer = Me.Height
        Dim MyBitmap = New Bitmap(BmpWidth, BmpHeight)
        Dim myDrawingArea = Graphics.FromImage(MyBitmap)
        Try
            myDrawingArea.Clear(Color.White)
            Call MOD_Draw2DPlan.DrawPlan(myDrawingArea, myG, DesignSections(nSectionCur).StageCur, Footings, DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur), DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).Water, Nothing, MyXc, MyYc, SCLP, SCL, DesignSections(nSectionCur).ProjectInfo, MyXo, MyYo, BmpWidth, BmpHeight, ShowLetters, ShowLetters, DesignSections(nSectionCur), D3_ShowBlackWhite, True, ModMain.SLabFEMresults, DrawHelicalPileResults.LateralReactionOnPlan)
            Windows.Forms.Clipboard.SetDataObject(MyBitmap, True)
            myDrawingArea.Dispose()
            MyBitmap.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub TLR_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TLR_Print.Click
        Try
            Dim docToPrint As New System.Drawing.Printing.PrintDocument
            AddHandler docToPrint.PrintPage, AddressOf PrintDRplan
            docToPrint.Print()
            docToPrint.Dispose()
            Return
        Catch ex As Exception
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Prints a header and then the plan at a fixed page position and size. The section's GlobalXY
    ''' is saved first and restored afterwards, so the print drawing leaves it as it was.
    ''' </summary>
    Private Sub PrintDRplan(ByVal sender As System.Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim MyGX As New MODgraphs.GraphSetting
        MyGX = DesignSections(nSectionCur).GlobalXY
        Dim g As Graphics = ev.Graphics

        Try
            Call PrintHeader(DesignSections(nSectionCur).ProjectInfo, 60, 60, ev, 1)
            Call MOD_Draw2DPlan.DrawPlan(g, myG, DesignSections(nSectionCur).StageCur, Footings, DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur), DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).Water, Nothing, MyXc, MyYc, SCLP, SCL, DesignSections(nSectionCur).ProjectInfo, 60, 220, 600, 800, ShowLetters, ShowLetters, DesignSections(nSectionCur), D3_ShowBlackWhite, True, ModMain.SLabFEMresults, DrawHelicalPileResults.LateralReactionOnPlan)
        Catch ex As Exception
        End Try
        DesignSections(nSectionCur).GlobalXY = MyGX
    End Sub
    Private Sub FRM_DrawPlan_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        MouseCur.X = e.X
        MouseCur.Y = e.Y

        Dim Xp As Double = (myG.Xmin + CDbl((e.X - MyXo) / SCLP))
        Dim Yp As Double = (myG.Ymax - CDbl((e.Y - MyYo) / SCLP))


        Try
            ' Only a footing drag (SEL_T = 1) moves anything. If results exist, the user must
            ' agree to reset them; declining ends the drag and clears the selection without moving
            ' the footing.
            If Object_Dragging = True Then
                Select Case SEL_T
                    Case 0
                    Case 1
                        If IsCalculated Then
                            Dim MSG As String = "This action will reset all calculation results." + Chr(13) + Chr(10)
                            MSG = MSG + "Do you want to proceed?"
                            Beep()
                            Select Case MsgBox(MSG, vbYesNo, "DEEP: WARNING")
                                Case MsgBoxResult.Yes
                                    IsCalculated = False
                                    Call ResetCalculatedDesignSection(DesignSections(nSectionCur), False)
                                Case Else
                                    Object_Dragging = False
                                    PictureBox1.Visible = False
                                    SEL_T = -1
                                    Exit Sub
                            End Select
                        End If
                        ' The footing's plan position becomes the release point, unsnapped.
                        Footings(SEL_N).x = Xp
                        Footings(SEL_N).y = Yp
                End Select
                ' Every release ends the drag and clears the selection, so the next drag needs a
                ' new hit test.
                Object_Dragging = False
                PictureBox1.Visible = False
                SEL_T = -1
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Drag_OnPaint(ByRef g1 As Graphics)

        ' Draws a 75-pixel red disc crossed by two white diagonals. White is colour-keyed as
        ' transparent, so only the red shows and the diagonals appear as gaps.
        Dim gBitmap As New Bitmap(75, 75)
        Dim gv As Graphics = Graphics.FromImage(gBitmap)
        gv.Clear(Color.White)
        gv.FillEllipse(New SolidBrush(Color.Red), 0, 0, gBitmap.Width, gBitmap.Width)
        gv.DrawLine(New Pen(Color.White), 0, 0, gBitmap.Width, gBitmap.Width)
        gv.DrawLine(New Pen(Color.White), gBitmap.Width, 0, 0, gBitmap.Width)
        gv.Dispose()
        Dim gAttr As New ImageAttributes()
        gAttr.SetColorKey(Color.White, Color.White)
        Dim rect1 As New Rectangle(0, 0, gBitmap.Width, gBitmap.Height)
        g1.DrawImage(gBitmap, rect1, 0, 0, gBitmap.Width, gBitmap.Height, GraphicsUnit.Pixel, gAttr)
    End Sub

    Public Sub TBStages_IndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBC_Stages.TabIndexChanged, TBC_Stages.SelectedIndexChanged
        Try
            Dim NewindexStage As Integer = TBC_Stages.SelectedIndex
            ' SelectedIndex is -1 when no tab is selected; that case is ignored, otherwise the
            ' chosen tab becomes the drawn stage and the shared stage number.
            If NewindexStage >= 0 Then
                iStage = NewindexStage
                Project3D_StageNumber = iStage
                Me.Invalidate()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws the preview for the active command. The footing preview comes first, then the
    ''' area-load polygon, and otherwise the pile preview and the cap outline, both of which can
    ''' show.
    ''' </summary>
    Private Sub DrawTemporaryItems(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal MyGraph As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double, ByRef SCLlineLOAD As Double)

        If DeepCommandManager.IsActive("PushAddFooting") Then
            Try
                Call TempFootingLoad_DrawPlan(g, DS, MyN, MyGraph, Xo, Yo, SCLlineLOAD)
            Catch ex As Exception
                ' If the footing preview fails to draw, tempFooting is re-initialised so later
                ' paints can draw it.
                Call TempFooting_Redim()
            End Try
        ElseIf DeepCommandManager.IsActive("PushAddUniformAreaLoad") Then
            Call DrawExcavate(g, MyClickedX, MyClickedY, MyN, MyXo, MyYo, MyGraph, DesignSections(nSectionCur).MyInfo, DesignSections(nSectionCur), Color.Black)
        Else
            If DeepCommandManager.IsActive("PushAddPile") Then
                Try
                    Call tempPile.Draw(g, MyGraph, 0, Xo, Yo, DS.ProjectInfo, 0)
                Catch : End Try
            End If
            If DeepCommandManager.IsActive("PushDrawPileCap") Then
                If ClickIs > 0 And tempLineIsVisible Then
                    ' The outline in progress is drawn dashed dark red so it is not confused with
                    ' finished items.
                    Dim MyPen As New Pen(Color.DarkRed, 1)
                    MyPen.DashStyle = Drawing2D.DashStyle.Dash
                    Call tempLINE.Draw(g, MyXo, MyYo, MyGraph, MyPen)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets tempFooting up as if it were the next footing: with three existing footings it takes
    ''' index 3. It is placed at the cursor X and at the first surface point's elevation of stage 0.
    ''' </summary>
    Private Sub TempFooting_Redim()
        Dim MaxStage As Integer = DesignSections(nSectionCur).GetNumberOfStages
        Dim FootingNew As Integer = Footings.Count - 1
        FootingNew += 1
        Dim YTemp As Double = DesignSections(nSectionCur).Stages(0).SurfaceL(0).Y
        Call tempFooting.SetDefault(Xcur, YTemp, FootingNew, 0, DesignSections(nSectionCur).Staging(0), Project3D.GeneralInfo.UnitSystem, DesignSections(nSectionCur).GetNumberOfStages)
    End Sub
    Private Sub TempFootingLoad_DrawPlan(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal MyGraph As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double)
        ' The preview follows the snapped cursor and is drawn in light gray at the graph's X
        ' scale.
        tempFooting.x = Xcur
        tempFooting.y = Ycur
        Call tempFooting.DrawPlan(g, Color.LightGray, MyN, MyGraph, Xo, Yo, MyGraph.ScaleX, False, False, Project3D.GeneralInfo, False, 0, DesignSections(nSectionCur), 0, False, False, False, 0, False, False)
    End Sub
    Public Sub MTXT_COMMAND_KD(ByVal sender As Object, ByVal ex As System.Windows.Forms.KeyEventArgs) Handles MTXT_Command.KeyDown
        Dim ky As Keys = ex.KeyData
        Dim Val_Renamed As Integer
        Dim KeyValue As String
        Dim MaxStage As Integer
        For i As Integer = 0 To DesignSections.GetUpperBound(0)
            MaxStage = Math.Max(MaxStage, DesignSections(i).GetNumberOfStages)
        Next

        KeyValue = MTXT_Command.Text.ToUpper
        Val_Renamed = ex.KeyValue
        Dim nStage As Integer = DesignSections(nSectionCur).StageCur
        Try
            ' Delete with an empty command box returns at once; no key changes state in this
            ' handler.
            If Val_Renamed = Keys.Delete And KeyValue = "" Then
                Exit Sub
            End If
        Catch ex2 As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Updates hover highlighting and the status text for the item under the cursor. In project
    ''' mode with DoubleClickB set, it also opens the editor for a detected node.
    ''' </summary>
    Public Sub DetectMouseIsOver(ByRef nDESmodel As Integer, ByRef SelectedItemChanged As Boolean, ByVal DoubleClickB As Boolean)
        Dim valNODE3D(), valDETstr3D(), valDETwales3D(), valDETanch3D(), valDETwallperimeters3D() As Int32
        Dim ValDetectCaps As List(Of Integer)
        Dim TempSS As String
        Dim NEWSTR As String = ""
        Dim MyIstage As Integer = TBC_Stages.SelectedIndex
        Dim X, X1 As Int32
        Dim ValDetectPiles As New List(Of Integer)
        Dim DetectedItemChanged As Integer = -1
        Try
            If IsProjectPlan = False Then
                Try
                    ' First pass: inside each active footing under the cursor, piles under the
                    ' cursor are selected and the others deselected. The footing index, not the
                    ' pile index, is added to ValDetectPiles.
                    For X = 0 To (DesignSections(nSectionCur).Footings.Count - 1)
                        With DesignSections(nSectionCur).Footings(X)
                            If .IsActive(DesignSections(nSectionCur).StageCur) Then
                                If .DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                                    For X1 = 0 To (.Piles.Count - 1)
                                        If .Piles(X1).MyPile.MyPile.DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                                            .Piles(X1).MyPile.MyPile.DetectPathPlan.IsSelected = True
                                            ValDetectPiles.Add(X)
                                            NEWSTR = "Pile: " & .Piles(X1).MyPile.MyPile.Name & ", Pile cap :" & X & ", Name: " & .Name
                                        Else
                                            .Piles(X1).MyPile.MyPile.DetectPathPlan.IsSelected = False
                                        End If
                                    Next
                                End If
                            End If
                        End With
                    Next
                Catch : End Try

                DetectedItemChanged = ValDetectPiles.Count
                ' Only when no pile is under the cursor does a second pass select footings, so a
                ' pile takes precedence over the cap that contains it.
                If DetectedItemChanged = 0 Then
                    Try
                        For X = 0 To (DesignSections(nSectionCur).Footings.Count - 1)
                            With DesignSections(nSectionCur).Footings(X)
                                If .IsActive(DesignSections(nSectionCur).StageCur) Then
                                    If .DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                                        NEWSTR = "Pile cap :" & X & ", Name: " & .Name
                                        .DetectPathPlan.IsSelected = True
                                        DetectedItemChanged += 1
                                    Else
                                        .DetectPathPlan.IsSelected = False
                                    End If
                                End If
                            End With
                        Next
                    Catch : End Try
                End If
            Else
                Try
                    ' Project plan tests footings with model coordinates through DetectPlan and
                    ' stops at the first hit.
                    For X = 0 To (Footings.Count - 1)
                        With Footings(X)
                            If .IsActive(DesignSections(nSectionCur).StageCur) Then
                                If .DetectPlan(Xcur, Ycur, DesignSections(nSectionCur).StageCur) Then
                                    NEWSTR = "Footing :" & X & ", Name: " & Footings(X).Name
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                Catch : End Try
            End If
        Catch : End Try


        If IsProjectPlan Then
            Try
                MyIstage = TBC_Stages.SelectedIndex
                DetectedItemChanged = UpdateDetectedItems(MyIstage, valNODE3D, valDETstr3D, valDETwales3D, valDETanch3D, SelectedItemChanged, TempSS, valDETwallperimeters3D, ValDetectPiles, ValDetectCaps)
            Catch : End Try
        End If
        ' In section mode the count is never negative, so every call redraws. In project mode -1
        ' from UpdateDetectedItems means nothing was found and no redraw occurs.
        If DetectedItemChanged >= 0 Then Call DrawBuffered()
        NEWSTR = NEWSTR & TempSS
        ' A blank status is replaced by a single space before it is written to the panel.
        If NEWSTR = "" Then NEWSTR = " "
        STB.Panels(3).Text = NEWSTR
        If DoubleClickB And DetectedItemChanged >= 0 Then Call HandleDoubleClickItemDetected(valDETstr3D, DetectedItemChanged, valDETwales3D, valNODE3D, valDETanch3D, valDETwallperimeters3D)

    End Sub
    ''' <summary>
    ''' Outlines in the given colour, 2 pixels wide, every node whose detection path is marked
    ''' selected.
    ''' </summary>
    Public Function DrawSelectedPaths_plan(ByRef g As Graphics, ByRef MyColor As Color)
        Dim MyPen As New Pen(MyColor)
        MyPen.Width = 2
        Try
            If NODES IsNot Nothing Then
                For I As Integer = 0 To (NODES.GetUpperBound(0))
                    If NODES(I).DetectPath.IsSelected Then
                        g.DrawPath(MyPen, NODES(I).DetectPath.GRP)
                    End If
                Next I
            End If
        Catch : End Try
        MyPen.Dispose()
    End Function
    ''' <summary>
    ''' Highlights by current hover rather than by the selected flag: each footing and each pile
    ''' whose pixel path contains the cursor is outlined.
    ''' </summary>
    Public Function DrawSelectedPaths_DSplan(ByRef g As Graphics, ByRef MyColor As Color)
        Dim MyPen As New Pen(MyColor)
        MyPen.Width = 2
        Try
            If IsProjectPlan = False Then
                For Each F In DesignSections(nSectionCur).Footings
                    With F
                        If .DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                            g.DrawPath(MyPen, F.DetectPathPlan.GRP)
                        End If
                        For Each P In .Piles
                            With P
                                If .MyPile.MyPile.DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                                    g.DrawPath(MyPen, P.MyPile.MyPile.DetectPathPlan.GRP)
                                End If
                            End With
                        Next
                    End With
                Next
            End If
        Catch : End Try
        MyPen.Dispose()
    End Function
    ''' <summary>
    ''' Builds the hover text by concatenating entries without separators; node N1 at (1.23456, 2,
    ''' 0) gives "Node N1 (1.235, 2, 0)", and in section mode the names of the detected pile caps
    ''' follow.
    ''' </summary>
    Private Function DetectionString3D(ByRef valDETstr3D() As Int32, ByRef valDETwales3D() As Int32, ByRef valNode3d() As Int32, ByRef valAnch3D() As Int32, ByRef valDETwallperimeters3D() As Int32, ByRef valDetFootings As List(Of Integer)) As String
        If valNode3d IsNot Nothing Then
            For X As Integer = 0 To valNode3d.GetUpperBound(0)
                DetectionString3D &= "Node " & NODES(valNode3d(X)).Name & " (" & Math.Round(NODES(valNode3d(X)).X, 3) & ", " & Math.Round(NODES(valNode3d(X)).Y, 3) & ", " & Math.Round(NODES(valNode3d(X)).Z, 3) & ")"
            Next
        End If
        If IsProjectPlan = False Then
            If valDetFootings.Count > 0 Then
                For X As Integer = 0 To (valDetFootings.Count - 1)
                    DetectionString3D &= "Pile cap: " & DesignSections(nSectionCur).Footings(valDetFootings(X)).Name
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Whatever the item count, when a node was detected the node form opens for the first one. If
    ''' it returns True, 3D frame results are marked stale and the view repaints.
    ''' </summary>
    Private Sub HandleDoubleClickItemDetected(ByRef valDetStr3D() As Int32, ByVal nItems As Int32, ByRef valDETwales3D() As Int32, ByRef valNODE3D() As Int32, ByRef valAnch3D() As Int32, ByRef valWallPER3D() As Int32)
        If nItems = 0 Then
            If valNODE3D IsNot Nothing Then
                Dim nNode As Integer = valNODE3D(0)
                Dim xx As New FRM_Node3D(NODES(nNode).X, NODES(nNode).Y, NODES(nNode).Z)
                If xx.GetValues = True Then
                    Frame3DisCalculated = False
                    Me.Invalidate()
                End If
            End If

        ElseIf nItems > 0 Then
            If valNODE3D IsNot Nothing Then
                Dim nNode As Integer = valNODE3D(0)
                Dim xx As New FRM_Node3D(NODES(nNode).X, NODES(nNode).Y, NODES(nNode).Z)
                If xx.GetValues = True Then
                    Frame3DisCalculated = False
                    Me.Invalidate()
                End If
            End If
        End If

    End Sub

    Private Sub UpdateCurrentCommand()
        Dim istage As Integer = -1

        On Error Resume Next
        If DeepCommandManager.IsActive("PushAddFooting") Then
            If ClickIs <> 0 Then

            End If
        End If
        If DeepCommandManager.IsActive("PushAddPile") Then
        End If
    End Sub
    ''' <summary>
    ''' Handles one click of the pile-cap outline. A node under the cursor overrides the clicked
    ''' point so the outline snaps to it.
    ''' </summary>
    Private Sub Handle_ClickDrawTemporaryLine(ByVal MyXcur As Double, MyYcur As Double)

        Dim SelChanged As Boolean
        Dim valNODE3D() As Integer = DetectNodes3D(NODES, MouseCur.X, MouseCur.Y, SelChanged)
        If valNODE3D IsNot Nothing Then
            MyXcur = NODES(valNODE3D(0)).X
            MyYcur = NODES(valNODE3D(0)).Y
        End If

        Select Case ClickIs
            ' The first click creates two points at the same spot: the fixed start and the moving
            ' end that MouseMove drags.
            Case 0
                tempLineIsVisible = True
                Call tempLINE.ResetPoints(1, False)
                tempLINE.PT(0).X = MyXcur
                tempLINE.PT(0).Y = MyYcur
                tempLINE.PT(1).X = MyXcur
                tempLINE.PT(1).Y = MyYcur
                ClickIs += 1
            Case Else
                tempLineIsVisible = True
                ' A click that PointIsCloseToStart accepts within 0.5 model units closes the
                ' outline and completes it. Any other click appends a point, which becomes the new
                ' moving end because MouseMove moves the highest-index point.
                If tempLINE.PointIsCloseToStart(MyXcur, MyYcur, 0.5) Then
                    tempLineIsVisible = False
                    ClickIs = 0
                    Call Handle_Perimeter3DdrawCompleted(tempLINE)
                Else
                    Call tempLINE.AddPoint(MyXcur, MyYcur)
                    ClickIs += 1
                End If
        End Select


    End Sub
    ''' <summary>
    ''' Completes an outline: it optionally trims the moving end and offers to edit the points. For
    ''' a pile cap, it turns the outline into footing 0 of the section.
    ''' </summary>
    Private Sub Handle_Perimeter3DdrawCompleted(ByRef s As SurfaceLine, Optional AskWhatIsNext As Boolean = True, Optional OptRemoveLastPT As Boolean = False)
        ' With Enter, the last point is the one still following the cursor and was never
        ' clicked. It is dropped before the outline is edited or used.
        If OptRemoveLastPT Then
            ' Dropping the last point: an outline with upper bound 3 keeps points 0 to 2.
            Dim U = tempLINE.PT.GetUpperBound(0)
            ReDim Preserve tempLINE.PT(U - 1)
        End If
        If MsgBox("Would you like to edit the points in this perimeter?", MsgBoxStyle.YesNo, MyProgName & ": What's next?") = MsgBoxResult.Yes Then

            Dim FRME As New FRM_EditSurfaceLine(tempLINE)
        End If

        ' The outline always reshapes footing 0, which is created with T = 0 when the section has
        ' no footings. Its stage arrays are then resized and it is activated from stage 0 through
        ' all stages.
        If DeepCommandManager.IsActive("PushDrawPileCap") Then
            Dim nFooting As Integer = 0
            With DesignSections(nSectionCur)
                If .Footings.Count = 0 Then
                    .Footings.Add(New Footing(True))
                    .Footings(nFooting).T = 0
                End If
                Call .Footings(nFooting).GenerateFromPath(tempLINE, .Footings(nFooting).x, .Footings(nFooting).y)
                Call .Footings(nFooting).RedimStages(.GetNumberOfStages, True)
                Call .Footings(nFooting).Activate(True, 0, .GetNumberOfStages)
            End With
            ' Clearing the points and commands ends drawing, so the next click starts a new
            ' outline.
            tempLINE.PT = Nothing
            DeepCommandManager.ResetAllCommand()
        End If


        Call UpdateDrawing()
        Me.Refresh()
    End Sub
    Public Sub UpdateDrawing()
        Call DrawBuffered()
    End Sub
    ''' <summary>
    ''' Counts nodes under the cursor, starting from -1 so that -1 means none: two nodes return 1.
    ''' It also builds the hover text.
    ''' </summary>
    Private Function UpdateDetectedItems(ByRef valNode3D() As Int32, ByRef valDETstr3D() As Int32, ByRef valDETwales3D() As Int32, ByRef valDETanch3D() As Int32, ByRef SelectedItemChanged As Boolean, ByRef tempSS As String, ByRef valDETwallperimeter3D() As Int32, ByRef ValDetectCaps As List(Of Integer)) As Integer

        Dim numItems As Integer = -1
        Try
            Dim MyIstage As Integer = TBC_Stages.SelectedIndex

            valNode3D = DetectNodes3D(NODES, MouseCur.X, MouseCur.Y, SelectedItemChanged)


            If valNode3D IsNot Nothing Then numItems += (valNode3D.GetUpperBound(0) + 1)

            tempSS = DetectionString3D(valDETstr3D, valDETwales3D, valNode3D, valDETanch3D, valDETwallperimeter3D, ValDetectCaps)
        Catch : End Try
        Return numItems
    End Function
    ''' <summary>
    ''' Counts items under the cursor, starting from -1: nodes, active footings hit, and piles hit
    ''' in the first detected footing. With no node, one cap and one pile it returns -1 + 1 + 1 = 1.
    ''' </summary>
    Private Function UpdateDetectedItems(ByRef MyN As Integer, ByRef valNode3D() As Int32, ByRef valDETstr3D() As Int32, ByRef valDETwales3D() As Int32, ByRef valDETanch3D() As Int32, ByRef SelectedItemChanged As Boolean, ByRef tempSS As String, ByRef valDETwallperimeter3D() As Int32, ByRef ValDetectCaps As List(Of Integer), ByRef ValDetectPiles As List(Of Integer)) As Integer

        Dim numItems As Integer = -1
        Try
            valNode3D = DetectNodes3D(NODES, MouseCur.X, MouseCur.Y, SelectedItemChanged)

            If valNode3D IsNot Nothing Then numItems += (valNode3D.GetUpperBound(0) + 1)
            ValDetectCaps = DetectListOfFootings(DesignSections(nSectionCur))

            numItems += ValDetectCaps.Count
            If ValDetectCaps.Count > 0 Then
                ValDetectPiles = DetectListOfPilesAtFooting(DesignSections(nSectionCur).Footings(ValDetectCaps(0)))
                numItems += ValDetectPiles.Count
            End If
            tempSS = DetectionString3D(valDETstr3D, valDETwales3D, valNode3D, valDETanch3D, valDETwallperimeter3D, ValDetectCaps)
        Catch : End Try
        Return numItems
    End Function

    ''' <summary>
    ''' Delete asks to remove the first pile under the cursor in the first detected cap and
    ''' refreshes only when that removal is confirmed. A detected node only triggers a repaint.
    ''' </summary>
    Private Sub Handle_Delete_Pressed(ByVal MyN As Integer)
        Dim valNODE3D() As Int32
        Dim valDETstr3D() As Int32
        Dim valDETwales3D() As Int32
        Dim valDETanch3D() As Int32
        Dim valDETwallperimeters3D() As Int32
        Dim SelectedItemChanged As Boolean
        Dim TestString As String
        Dim REDRAW As Boolean = False
        Dim ValDetectCaps As List(Of Integer)
        Dim ValDetPiles As List(Of Integer)
        If UpdateDetectedItems(MyN, valNODE3D, valDETstr3D, valDETanch3D, valDETwales3D, SelectedItemChanged, TestString, valDETwallperimeters3D, ValDetectCaps, ValDetPiles) >= 0 Then
            If valNODE3D IsNot Nothing Then
                Dim nNODE As Int32 = valNODE3D(0)
                Me.Invalidate()
            End If
            If ValDetPiles IsNot Nothing AndAlso ValDetPiles.Count > 0 AndAlso ValDetectCaps.Count > 0 Then
                Dim FF As Footing = DesignSections(nSectionCur).Footings(ValDetectCaps(0))
                Dim PL As FootingPile = FF.Piles(ValDetPiles(0))
                If MsgBox("Are you sure you would like to delete pile: " & PL.MyPile.MyPile.Name, MsgBoxStyle.YesNo, MyProgName & ": Delete pile?") = MsgBoxResult.Yes Then
                    FF.Piles.RemoveAt(ValDetPiles(0))
                    REDRAW = True
                End If

            End If
        End If

        If REDRAW Then Me.Refresh()
    End Sub
    Private Sub Handle_Activate_Deactivate(ByVal MyN As Integer, ByVal DIR As Integer, ByVal tempB As Boolean)
        Dim valNODE3D() As Int32
        Dim valDETstr3D() As Int32
        Dim valDETwales3D() As Int32
        Dim valDETanch3D() As Int32
        Dim valDETwallperimeters3D() As Int32
        Dim SelectedItemChanged As Boolean
        Dim TestString As String
        Dim ValDetectCaps As List(Of Integer)
        Dim ValDetectPiles As List(Of Integer)
        Dim istage As Integer = TBC_Stages.SelectedIndex
        Dim nDetect As Integer = UpdateDetectedItems(istage, valDETstr3D, valDETwales3D, valDETanch3D, valNODE3D, SelectedItemChanged, TestString, valDETwallperimeters3D, ValDetectCaps, ValDetectPiles)
        ' Only when detection returns 0, meaning exactly one item is under the cursor, are the 3D
        ' frame results marked stale.
        If nDetect = 0 Then
            Frame3DisCalculated = False
        End If
    End Sub
    Private Sub ActivateSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateSupport.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, 0, True)
    End Sub
    Private Sub ActivateSupportPreviousStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNU_ActPrevious.Click
        ' The previous stage is clamped at 0, so on the first tab max(-1, 0) gives 0.
        Call Handle_Activate_Deactivate(Math.Max(TBC_Stages.SelectedIndex - 1, 0), 0, True)
    End Sub
    Private Sub DeactivateSupportPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNU_DeactPreviousStage.Click
        Call Handle_Activate_Deactivate(Math.Max(TBC_Stages.SelectedIndex, 0), 0, False)
    End Sub
    Private Sub DeactivateSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeactivateSupport.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, 0, False)
    End Sub
    Private Sub ActivateFromStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateFromStage.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, 1, True)
    End Sub
    Private Sub DeactivateFromStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeactivateFromStage.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, -1, False)
    End Sub
    Private Sub ActivateBeforeStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateBeforeStage.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, -1, True)
    End Sub
    Private Sub DeactivateBeforeStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeactivateBeforeStage.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, -1, False)
    End Sub
    Private Sub ActivateAllStages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateAllStages.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, 2, True)
    End Sub
    Private Sub BTN_OptimizeCap_Click(sender As Object, e As EventArgs) Handles BTN_OptimizeCap.Click
        Try
            ' Recomputes model coordinates from the pixel where the menu opened, then hit-tests
            ' there. Only a footing selection (SEL_T = 1) with a valid index has its reinforcement
            ' optimized.
            MyXcur = (myG.Xmin + CDbl((MouseCur.X - MyXo) / SCLP))
            MyYcur = (myG.Ymax - CDbl((MouseCur.Y - MyYo) / SCLP))
            Object_Dragging = False
            Call DetectPlan_MouseDown(DesignSections(nSectionCur).StageCur, MyXcur, MyYcur, DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, False, nSectionCur, DesignSections(nSectionCur), MouseCur)
            Select Case SEL_T
                Case 1
                    If SEL_N >= 0 Then
                        Call FootingOptimizeReinforcement(DesignSections(), SEL_N, nSectionCur, Project3D)
                        Me.Refresh()
                    End If
                Case 2
                    If SEL_i >= 0 Then

                    End If
                Case 0
            End Select
        Catch ex As Exception

        End Try

    End Sub
    Private Sub DeactivateAllStages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeactivateAllStages.Click
        Call Handle_Activate_Deactivate(TBC_Stages.SelectedIndex, 2, False)
    End Sub

    ''' <summary>
    ''' Returns, in index order, the footings active at the section's current stage whose plan path
    ''' contains the cursor pixel. An exception ends the scan, and the footings found so far are
    ''' returned.
    ''' </summary>
    Private Function DetectListOfFootings(ByRef DS As DesignSection) As List(Of Integer)
        DetectListOfFootings = New List(Of Integer)
        Try
            For I As Integer = 0 To (DS.Footings.Count - 1)
                With DS.Footings(I)
                    If .IsActive(DS.StageCur) Then
                        If .DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                            DetectListOfFootings.Add(I)
                        End If
                    End If
                End With
            Next
        Catch : End Try
        Return DetectListOfFootings
    End Function


    ''' <summary>
    ''' Returns the indexes of the footing's piles whose plan path contains the cursor pixel, or an
    ''' empty list; pile activity is not checked.
    ''' </summary>
    Private Function DetectListOfPilesAtFooting(ByRef F As Footing) As List(Of Integer)
        DetectListOfPilesAtFooting = New List(Of Integer)
        For X1 As Integer = 0 To (F.Piles.Count - 1)
            If F.Piles(X1).MyPile.MyPile.DetectPathPlan.IsDetected(MouseCur.X, MouseCur.Y) Then
                DetectListOfPilesAtFooting.Add(X1)
            End If
        Next
    End Function

End Class
