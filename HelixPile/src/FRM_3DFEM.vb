' Shows the project's 3D finite-element model on an OpenTK GLControl, one tab per construction
' stage. A timer invalidates the control at the FPS rate. Paint calls render3Dgraphics, which
' clears the frame, draws the gradient background and calls renderPreprocessing. That method sets
' the camera through graphSetup, branches on systematic3d.PostProcesstype (0 preprocessing, 1
' mesh, 2 results) to draw the stage, then overlays 2D widgets in pixel coordinates. The mouse
' handlers change the shared Camera, target and upvector fields, which the next frame picks up,
' while updateGraphics rebuilds a stage's drawable data so that rendering only has to draw it.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports DeepEx
Imports DeepEx.ResultElement
Imports DeepEx.Windows
Imports GeometryLibNet.MOD_triangulator
Imports GeometryLibNet.pointGeneratorGrid
Imports OpenTK.Graphics.OpenGL
Imports Clipper2Lib
Imports DeepExCloud
Imports HelixPile.MOD_3D_Project

Public Class FRM_3DFEM

    ''' <summary>
    ''' Request flag for rebuilding the stage tabs; renderPreprocessing and the Invalidated handler
    ''' check it, and updateMyStageTabs clears it.
    ''' </summary>
    Public Shared UpdateStageTabs As Boolean = False
    ''' <summary>
    ''' Folder holding the texture images; the constructor sets it from VersionRelease.
    ''' </summary>
    Public Shared graphics3Dpath As String

    ''' <summary>
    ''' Frame rate for TimerRender; the interval becomes 1000 / 30 = 33.3, stored as a 33 ms integer
    ''' interval.
    ''' </summary>
    Dim FPS As Single = 30

    'point a camera
    Dim Camera As New point3d(30, -30, 30, 0)

    'point of the camera target 
    Dim target As New point3d(0, 0, 0, 0)

    ''' <summary>
    ''' Pan directions filled by calculateMovingVectors when the middle button goes down, then
    ''' reused for the whole drag.
    ''' </summary>
    Private leftright As New point3d(0, 0, 0, 0)
    Private updown As New point3d(0, 0, 0, 0)

    Dim GraphsOn As Boolean = True

    'Used for rotating the model
    Dim rotatingModel As Boolean = False
    ''' <summary>
    ''' Set by a right-button press while rotation is active; MouseMove then tilts the view about
    ''' the local X axis instead of turning it about Z.
    ''' </summary>
    Dim rotatingModelonY As Boolean = False
    ''' <summary>
    ''' Press position; every drag step measures its offset from here, not from the last event.
    ''' </summary>
    Dim initialMousePosition As New point2d(0, 0)
    ''' <summary>
    ''' Last position seen by MouseMove, used to tell whether the pointer is heading back toward the
    ''' press point.
    ''' </summary>
    Dim PreviousStepMousePosition As New point2d(0, 0)

    Dim MoveIsOn As Boolean
    Public DeformationScale As Double = 10.0

    Private VideoIndex As Integer
    Private VideoMaximumTick As Integer = 100
    Private pause As Boolean = True
    ''' <summary>
    ''' Starts as world Z up; graphSetup and rotateGraphicsLocalX both receive it by reference.
    ''' </summary>
    Dim upvector As New point3d(0, 0, 1, 0)
    ''' <summary>
    ''' Sign factor passed to rotateGraphicsLocalX on each vertical-tilt step.
    ''' </summary>
    Dim localanglesign As Double = 1.0

    ''' <summary>
    ''' tarx, tary and tarz become the camera target, and the camera starts at an offset of (+30,
    ''' -30, +30) from it.
    ''' </summary>
    Public Sub New(ByVal tarx As Double, ByVal tary As Double, ByVal tarz As Double)


        ' This call is required by the designer.
        InitializeComponent()
        GroupBox1.Visible = False

        ' Add any initialization after the InitializeComponent() call.
        Me.TimerRender.Interval = 1000 / FPS
        Me.TimerRender.Start()
        ' The GL context must be current before the font and textures are loaded, or they would be
        ' created in no context or the wrong one.
        glcontrol1.MakeCurrent()
        Arial14.load14Font()
        If VersionRelease Then
            graphics3Dpath = ParentDirectory + "graphics3D\"
        Else
            graphics3Dpath = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "3dgraphics\"
        End If
        ' Texture ids are fixed here: 2 is the colour bar, and 3 and 4 are the off and on images
        ' that renderRotationButton binds.
        loadtexture(2, graphics3Dpath + "colorbar2.png")
        Project3D.FEM3D_modelproperties.UseFEM3D = True

        loadtexture(3, graphics3Dpath + "IconOff80.png")
        loadtexture(4, graphics3Dpath + "IconOn80.png")
        ' One tab is added per stage, and a tab's index is used directly as the stage number
        ' everywhere in this form.
        For i = 1 To Project3D.MaxNumberOfStages
            TBC_Stages.TabPages.Add("Stage " & i)
        Next
        ' StageTriger stays False while the tabs are added so that the selection events do
        ' nothing; it is switched on before the selection below, so that selection does update
        ' Project3D.StageNumber and calls updateGraphics, which skips the work while systematic3d
        ' is still Nothing.
        StageTriger = True
        ' Clamps a stored stage to the current maximum, e.g. stage 7 with 5 stages becomes 5; -1
        ' means no stage was chosen and falls back to the first tab.
        Project3D.StageNumber = Math.Min(Project3D.StageNumber, Project3D.MaxNumberOfStages)
        If Project3D.StageNumber = -1 Then
            TBC_Stages.SelectedIndex = 0
            Project3D.StageNumber = 0
        Else
            TBC_Stages.SelectedIndex = Project3D.StageNumber
        End If


        FRM_3DFEM.UpdateStageTabs = False
        'initial camera
        Camera.x = tarx + 30
        Camera.y = tary - 30
        Camera.z = tarz + 30
        target.x = tarx 'one of the center points
        target.y = tary 'other center point
        target.z = tarz

        ' The stage-property list is kept at MaxNumberOfStages + 1 entries. E.g. Count 3 with 5
        ' stages adds entries for i = 3..5, giving 6; Count 8 with 5 stages removes 8 - 1 - 5 = 2
        ' from the end, also giving 6. With no model yet, MaxNumberOfStages + 1 entries are
        ' appended.
        If IsNothing(Project3D.systematic3d) = True Then

            For i = 0 To Project3D.MaxNumberOfStages
                Project3D.FEM3d_stageproperties.Add(New FEM3D_Stage_properties)
            Next
        ElseIf Project3D.MaxNumberOfStages > Project3D.FEM3d_stageproperties.Count - 1 Then
            For i = Project3D.FEM3d_stageproperties.Count To Project3D.MaxNumberOfStages
                Project3D.FEM3d_stageproperties.Add(New FEM3D_Stage_properties)
            Next
        ElseIf Project3D.MaxNumberOfStages < Project3D.FEM3d_stageproperties.Count - 1 Then
            For i = 1 To Project3D.FEM3d_stageproperties.Count - 1 - Project3D.MaxNumberOfStages
                Project3D.FEM3d_stageproperties.RemoveAt(Project3D.FEM3d_stageproperties.Count - 1)
            Next
        End If

        If IsNothing(Project3D.systematic3d) = True Then

            ' The boundaries are adjusted from the world perimeter before the systematic model is
            ' built from the project.
            Project3D.FEM3D_modelproperties.AdjustBoundariesFromWorldPerimeter(Project3D)
            Project3D.systematic3d = New systematicFEMmodel3D(Project3D, False, False)
        Else
            ' With an existing model, only the selected stage's drawable data is rebuilt.
            updateGraphics(TBC_Stages.SelectedIndex)
        End If

    End Sub

    'programs functions
    Private Sub glcontrol1_Paint(sender As Object, e As PaintEventArgs) Handles glcontrol1.Paint
        render3Dgraphics()
    End Sub
    Private Sub TimerRender_Tick(sender As Object, e As EventArgs) Handles TimerRender.Tick
        ' Invalidate queues a Paint, so frames are drawn at the timer rate rather than only when
        ' the window needs repainting.
        GraphsOn = True
        Me.glcontrol1.Invalidate()

    End Sub
    'main functions
    Public Sub render3Dgraphics() 'render background functions and render GUI
        Dim nsec = nDesignSection
        glcontrol1.MakeCurrent()
        GL.ClearColor(Color.White)

        drawbackground()
        renderPreprocessing(glcontrol1)

        ' In OpenTK a negative swap interval asks for adaptive vertical sync where the driver
        ' supports it.
        OpenTK.Graphics.GraphicsContext.CurrentContext.SwapInterval = -1
        glcontrol1.SwapBuffers()

    End Sub
    ''' <summary>
    ''' Draws data that updateGraphics has already prepared; unlike RenderFEM3D, it does not update
    ''' anything itself.
    ''' </summary>
    Sub renderPreprocessing(ByRef g As OpenTK.GLControl)
        Dim MyN As Integer = TBC_Stages.SelectedIndex

        If FRM_3DFEM.UpdateStageTabs = True Then

            updateMyStageTabs()

            ' Keeps the stage index within range after tabs may have been removed.
            MyN = Math.Min(MyN, Project3D.MaxNumberOfStages)
        End If


        GL.LineWidth(1)
        ' With PolygonOffsetFill on, filled faces are pushed slightly back in depth, so edge lines
        ' at the same depth are not hidden by z-fighting.
        GL.PolygonOffset(1, 1)
        graphSetup(g, Camera, target, upvector, False, False)

        GL.Enable(EnableCap.PolygonOffsetFill)
        ' The vertex and colour client arrays stay enabled while the stage and overlay draw, and
        ' are switched off at the end of the frame.
        GL.EnableClientState(ArrayCap.VertexArray)
        GL.EnableClientState(ArrayCap.ColorArray)
        ' Only mode 2 asks the overlay for the colour bar and stage information; any other value
        ' leaves just the background and nothing from this Select.
        Select Case Project3D.systematic3d.PostProcesstype
            Case 0
                Project3D.systematic3d.render3DFEMpreprocessing(MyN)
                Me.render2Dcomponents(False)
            Case 1
                Project3D.systematic3d.render3DFEMmesh(MyN)
                Me.render2Dcomponents(False)

            Case 2
                Project3D.systematic3d.render3DFEMpost(MyN)
                Me.render2Dcomponents(True)


        End Select


        GL.Disable(EnableCap.PolygonOffsetFill)

        GL.DisableClientState(ArrayCap.VertexArray)
        GL.DisableClientState(ArrayCap.ColorArray)

    End Sub
    ''' <summary>
    ''' Shared variant for callers outside this form that supply their own control, camera, colour
    ''' bar and font. It rebuilds the stage data on every call before drawing it. In results mode a
    ''' stage that has not been calculated falls back to its mesh.
    ''' </summary>
    Public Shared Sub RenderFEM3D(ByRef g As OpenTK.GLControl, ByRef MyN As Integer, ByRef colorBar As colorbarGraphics3d, ByRef Camera As point3d, ByRef target As point3d, ByRef upvector As point3d, ByRef Arial14 As font3D)
        GL.LineWidth(1)
        GL.PolygonOffset(1, 1)
        graphSetup(g, Camera, target, upvector, False, False)

        GL.Enable(EnableCap.PolygonOffsetFill)
        GL.EnableClientState(ArrayCap.VertexArray)
        GL.EnableClientState(ArrayCap.ColorArray)
        Select Case Project3D.systematic3d.PostProcesstype
            Case 0
                Project3D.systematic3d.update3DFEMpreprocessing(MyN)
                Project3D.systematic3d.render3DFEMpreprocessing(MyN)
            Case 1

                Project3D.systematic3d.update3DFEMmesh(MyN)
                Project3D.systematic3d.render3DFEMmesh(MyN)

            Case 2
                If Project3D.systematic3d.IsCalculated(MyN) = True Then
                    Project3D.systematic3d.update3DFEMmesh(MyN)
                    ' Results are read after the mesh update and before render3DFEMpost, which
                    ' draws them.
                    Project3D.systematic3d.readResults(MyN)
                    Project3D.systematic3d.render3DFEMpost(MyN)
                    render2Dcomponents(g, MyN, colorBar, Arial14)
                Else
                    Project3D.systematic3d.update3DFEMmesh(MyN)
                    Project3D.systematic3d.render3DFEMmesh(MyN)
                End If

        End Select


        GL.Disable(EnableCap.PolygonOffsetFill)

        GL.DisableClientState(ArrayCap.VertexArray)
        GL.DisableClientState(ArrayCap.ColorArray)


    End Sub
    ''' <summary>
    ''' Paints the lower 40% of the control near-white, then a gradient from near-white at 40% of
    ''' the height to blue at the top. E.g. height 500 gives a flat band over 0–200 and a gradient
    ''' over 200–500.
    ''' </summary>
    Public Sub drawbackground()

        'Background
        GL.Clear(ClearBufferMask.ColorBufferBit)

        GL.Clear(ClearBufferMask.DepthBufferBit)

        GL.Disable(EnableCap.Lighting) 'disable lighting

        GL.MatrixMode(MatrixMode.Projection) ' Select The Projection Matrix
        GL.LoadIdentity() ' Reset The Projection Matrix
        GL.MatrixMode(MatrixMode.Modelview) ' Select The Modelview Matrix
        GL.LoadIdentity() ' Reset The Modelview Matrix
        ' Pixel coordinates with the origin at bottom-left and y increasing upward, the opposite
        ' of mouse coordinates.
        GL.Ortho(0, glcontrol1.Width, 0, glcontrol1.Height, -1, 1) ' bottom-left corner 

        Dim tdL As Double = 0.4
        GL.Begin(BeginMode.Quads)
        GL.Color3(0.9999, 0.9999, 0.9999)
        GL.Vertex2(0, 0)
        GL.Vertex2(glcontrol1.Width, 0)
        GL.Color3(0.9999, 0.9999, 0.9999)
        GL.Vertex2(glcontrol1.Width, glcontrol1.Height * tdL)
        GL.Vertex2(0, glcontrol1.Height * tdL)

        GL.End()
        GL.Begin(BeginMode.Quads)
        GL.Color3(0.9999, 0.9999, 0.9999)
        GL.Vertex2(0, glcontrol1.Height * tdL)
        GL.Vertex2(glcontrol1.Width, glcontrol1.Height * tdL)
        GL.Color3(0.25882352941176473, 0.4745098039215686, 0.6392156862745098)
        GL.Vertex2(glcontrol1.Width, glcontrol1.Height)
        GL.Vertex2(0, glcontrol1.Height)

        GL.End()
        ' Depth is cleared again so the background quads cannot hide any part of the model drawn
        ' afterwards.
        GL.Clear(ClearBufferMask.DepthBufferBit)


    End Sub

    ''' <summary>
    ''' Draws a red cube of side 10 from the origin using indexed client arrays: 8 shared vertices
    ''' and 6 quad faces.
    ''' </summary>
    Public Sub renderCube()


        GL.LineWidth(1)
        GL.PolygonOffset(1, 1)
        graphSetup(glcontrol1, Camera, target, upvector, False, False)

        GL.Enable(EnableCap.PolygonOffsetFill)
        GL.EnableClientState(ArrayCap.VertexArray)
        GL.EnableClientState(ArrayCap.ColorArray)
        GL.EnableClientState(ArrayCap.NormalArray)
        Dim a As Single = 10.0F
        Dim vertices() As Single = {0.0F, 0.0F, 0.0F,
               a, 0.0F, 0.0F,
               a, a, 0.0F,
               0.0F, a, 0.0F,
               0.0F, 0.0F, a,
               a, 0.0F, a,
               a, a, a,
               0.0F, a, a}
        Dim VerticesColor() As Single = {1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F,
                1.0F, 0.0F, 0.0F}
        ' 1/√3 ≈ 0.577 makes each (±1, ±1, ±1) corner normal unit length, so each points
        ' diagonally out of its corner.
        Dim rad3 As Double = 1 / Math.Sqrt(3)
        Dim VerticesNormals() As Single = {-rad3, -rad3, -rad3,
               rad3, -rad3, -rad3,
               rad3, rad3, -rad3,
               -rad3, rad3, -rad3,
               -rad3, -rad3, rad3,
               rad3, -rad3, rad3,
               rad3, rad3, rad3,
               -rad3, rad3, rad3}
        ' Each group of four indices is one face, giving 24 indices; GetUpperBound(0) + 1 yields
        ' that count for DrawElements.
        Dim FacesVertices() As Integer = {0, 1, 2, 3,
                4, 5, 6, 7,
                0, 1, 5, 4,
                3, 2, 6, 7,
                1, 2, 6, 5,
                0, 3, 7, 4}

        GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
        GL.ColorPointer(3, ColorPointerType.Float, 0, VerticesColor)
        GL.NormalPointer(NormalPointerType.Float, 0, VerticesNormals)
        GL.DrawElements(BeginMode.Quads, FacesVertices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, FacesVertices)

        GL.DisableClientState(ArrayCap.NormalArray)
        GL.DisableClientState(ArrayCap.VertexArray)
        GL.DisableClientState(ArrayCap.ColorArray)


    End Sub
    ''' <summary>
    ''' Switches to pixel coordinates and draws the overlay. In results mode it builds a fresh
    ''' colour bar every frame from getColorBarVars and adds the stage information at the top left.
    ''' The rotation toggle button is drawn in every mode.
    ''' </summary>
    Public Sub render2Dcomponents(ByRef renderPost As Boolean)
        Dim pname As String = ""
        ' Placeholders set to their defaults (0, False); getColorBarVars fills them by reference.
        ' tstg tells whether the stage has colour-bar data.
        Dim cmin As Double = Nothing
        Dim cmax As Double = Nothing
        Dim reverseBar As Boolean = Nothing
        Dim tstg As Boolean = Nothing

        'Parts rendered in 2D after this line
        GL.Disable(EnableCap.Lighting) 'disable lighting

        GL.MatrixMode(MatrixMode.Projection) ' Select The Projection Matrix
        GL.LoadIdentity() ' Reset The Projection Matrix
        GL.MatrixMode(MatrixMode.Modelview) ' Select The Modelview Matrix
        GL.LoadIdentity() ' Reset The Modelview Matrix
        GL.Ortho(0, glcontrol1.Width, 0, glcontrol1.Height, -1, 1) ' bottom-left corner 

        If renderPost = True Then
            Project3D.systematic3d.getColorBarVars(TBC_Stages.SelectedIndex, pname, cmin, cmax, reverseBar, tstg)
            If tstg = True Then
                ' The bar sits 5% of the width from the left and bottom, e.g. at (50, 50) on a
                ' 1000-pixel-wide control, and is 80 by 180.
                colorbar = New colorbarGraphics3d(Arial14, pname, cmin, cmax, CSng(0.05 * glcontrol1.Width), CSng(0.05 * glcontrol1.Width), 80, 180)
                colorbar.reversebarvalues = reverseBar
                Me.colorbar.renderColorbar()
            End If
        End If

        ' Text and icons are drawn as textured quads, so Texture2D is on only for this part of the
        ' overlay.
        GL.Enable(EnableCap.Texture2D)

        If renderPost = True Then
            If tstg = True Then Me.colorbar.rendertext()
            Project3D.systematic3d.RenderAdditionalInfoTopLeft(TBC_Stages.SelectedIndex, 0.05 * glcontrol1.Width, 0.95 * glcontrol1.Height)
        End If

        ' Drawn 20 px from the left and 20 px below the top, 80 px square. In mouse coordinates it
        ' spans about x 20–100, y 20–100, inside the x < 100, y < 100 area that MouseDown treats
        ' as the toggle.
        Me.renderRotationButton(20, glcontrol1.Height - 100, 80)
        GL.Disable(EnableCap.Texture2D)

    End Sub
    ''' <summary>
    ''' Shared overlay for RenderFEM3D: colour bar only, with no stage information and no rotation
    ''' button. The caller's colour-bar reference is replaced by the new instance.
    ''' </summary>
    Public Shared Sub render2Dcomponents(ByRef g As OpenTK.GLControl, ByRef MyN As Integer, ByRef colorbar As colorbarGraphics3d, ByRef Arial14 As font3D)
        'Parts rendered in 2D after this line
        GL.Disable(EnableCap.Lighting) 'disable lighting

        GL.MatrixMode(MatrixMode.Projection) ' Select The Projection Matrix
        GL.LoadIdentity() ' Reset The Projection Matrix
        GL.MatrixMode(MatrixMode.Modelview) ' Select The Modelview Matrix
        GL.LoadIdentity() ' Reset The Modelview Matrix
        GL.Ortho(0, g.Width, 0, g.Height, -1, 1) ' bottom-left corner 
        Dim pname As String = ""
        Dim cmin As Double = Nothing
        Dim cmax As Double = Nothing
        Dim reverseBar As Boolean = Nothing
        Dim tstg As Boolean = Nothing

        Project3D.systematic3d.getColorBarVars(MyN, pname, cmin, cmax, reverseBar, tstg)
        If tstg = True Then
            colorbar = New colorbarGraphics3d(Arial14, pname, cmin, cmax, 0.05 * g.Width, 0.05 * g.Width, 80, 180)
            colorbar.reversebarvalues = reverseBar
            colorbar.renderColorbar()
        End If

        GL.Enable(EnableCap.Texture2D)
        If tstg = True Then colorbar.rendertext()
        GL.Disable(EnableCap.Texture2D)

    End Sub

    ''' <summary>
    ''' When True, left and right drags rotate the view; when False, a right click opens the context
    ''' menu instead.
    ''' </summary>
    Private ActivedRotation As Boolean = True
    Private colorbar As colorbarGraphics3d
    Public Arial14 As New font3D(0)
    ''' <summary>
    ''' Binds texture 4 when rotation is on and 3 when it is off. The white colour keeps the texture
    ''' untinted under the default texture mode.
    ''' </summary>
    Public Sub renderRotationButton(ByRef xo As Integer, ByRef yo As Integer, ByRef width As Integer)

        If ActivedRotation Then
            GL.Color4(Color.White.R / 255, Color.White.G / 255, Color.White.B / 255, 1.0)
            GL.BindTexture(TextureTarget.Texture2D, 4)
        Else
            GL.BindTexture(TextureTarget.Texture2D, 3)
        End If

        GL.Begin(BeginMode.Quads)
        GL.TexCoord2(0, 0)
        GL.Vertex3(xo, yo, 0)
        GL.TexCoord2(1, 0)
        GL.Vertex3(xo + width, yo, 0)
        GL.TexCoord2(1, 1)
        GL.Vertex3(xo + width, yo + width, 1)
        GL.TexCoord2(0, 1)
        GL.Vertex3(xo, yo + width, 1)
        GL.End()
    End Sub

    ''' <summary>
    ''' Rebuilds drawable data for a stage; a negative MyN means the selected tab and is written
    ''' back to the caller's variable. Nothing happens until systematic3d exists. In results mode an
    ''' unanalysed stage shows its mesh and a message instead.
    ''' </summary>
    Public Sub updateGraphics(ByRef MyN As Integer)

        If MyN < 0 Then MyN = TBC_Stages.SelectedIndex

        If IsNothing(Project3D.systematic3d) = False Then

            If Project3D.systematic3d.PostProcesstype = 0 Then
                Project3D.systematic3d.update3DFEMpreprocessing(MyN)
            ElseIf Project3D.systematic3d.PostProcesstype = 1 Then
                Project3D.systematic3d.update3DFEMmesh(MyN)
            ElseIf Project3D.systematic3d.PostProcesstype = 2 Then

                If Project3D.systematic3d.IsCalculated(MyN) = True Then
                    Project3D.systematic3d.readResults(MyN)
                    Project3D.systematic3d.update3DFEMpost(MyN)
                Else
                    Project3D.systematic3d.update3DFEMmesh(MyN)
                    MsgBox("Current Stg " & TBC_Stages.SelectedIndex & " Not analyzed.")
                End If


            End If
        End If


    End Sub

    'Control events (mouse, timer, etc)
    Private Sub glcontrol1_MouseDown(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseDown
        ' A click in the top-left 100 px square only toggles rotation; Exit Sub stops the same
        ' click from also starting a drag.
        If e.X < 100 And e.Y < 100 Then
            ActivedRotation = Not ActivedRotation
            Exit Sub
        End If

        If ActivedRotation Then
            If e.Button = MouseButtons.Left Then
                rotatingModel = True
                initialMousePosition.x = e.X
                initialMousePosition.y = e.Y
                PreviousStepMousePosition.x = e.X
                PreviousStepMousePosition.y = e.Y
            End If
            If e.Button = MouseButtons.Right Then
                rotatingModelonY = True
                initialMousePosition.x = e.X
                initialMousePosition.y = e.Y
                PreviousStepMousePosition.x = e.X
                PreviousStepMousePosition.y = e.Y
            End If
        Else

            If e.Button = MouseButtons.Right Then
                ContextMenuStrip1.Show(glcontrol1.PointToScreen(New Point(e.X, e.Y)))
            End If

        End If

        ' Middle-button panning works whether rotation is on or off; the pan directions are
        ' computed once from the current camera and target.
        If e.Button = MouseButtons.Middle Then
            calculateMovingVectors(Camera, target, leftright, updown)
            MoveIsOn = True
            initialMousePosition.x = e.X
            initialMousePosition.y = e.Y
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y

        End If
    End Sub
    Private Sub glcontrol1_Mouseup(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseUp

        ' Only panning ends on release; the rotation flags are cleared in the Click and MouseLeave
        ' handlers.
        MoveIsOn = False


    End Sub
    Private Sub glcontrol1_MouseMove(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseMove
        If rotatingModelonY = True Then
            ' The angle uses the total vertical offset from the press point, 10·dy/height/2. The
            ' sign is flipped when the pointer moves further from the start than on the previous
            ' step. E.g. height 500, press at y 100, previous y 140, now y 150: 40 < 50, so the
            ' angle is -10·50/500/2 = -0.5.
            If Math.Abs(PreviousStepMousePosition.y - initialMousePosition.y) >= Math.Abs(e.Y - initialMousePosition.y) Then
                rotateGraphicsLocalX(target, Camera, 10 * (e.Y - initialMousePosition.y) / glcontrol1.Height / 2.0, localanglesign, upvector) 'turn point of
            Else
                rotateGraphicsLocalX(target, Camera, -10 * (e.Y - initialMousePosition.y) / glcontrol1.Height / 2.0, localanglesign, upvector) 'turn point of
            End If

            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y

        ElseIf rotatingModel = True Then
            ' Same rule as the vertical tilt, applied horizontally with the control width, for
            ' turning about Z.
            If Math.Abs(PreviousStepMousePosition.x - initialMousePosition.x) >= Math.Abs(e.X - initialMousePosition.x) Then
                rotateGraphicsZ(target, Camera, 10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2.0) 'turn point of
            Else
                rotateGraphicsZ(target, Camera, -10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2.0) 'turn point of
            End If

            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y

        ElseIf MoveIsOn Then 'moving

            'Targets
            Dim DLX As Double = 0.1 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2.0
            Dim DLY As Double = 0.1 * (e.Y - initialMousePosition.y) / glcontrol1.Height / 2.0

            ' Non-zero steps smaller than 1e-5 are raised to ±1e-5 with their sign kept; an exact
            ' zero stays zero.
            If Math.Abs(DLX) < 0.00001 And Math.Abs(DLX) > 0 Then
                DLX = DLX / (Math.Abs(DLX)) * 0.00001
            End If
            If Math.Abs(DLY) < 0.00001 And Math.Abs(DLY) > 0 Then
                DLY = DLY / (Math.Abs(DLY)) * 0.00001
            End If


            ' Camera and target move by the same vector, so the viewing direction is unchanged.
            ' leftright has no z term, so horizontal drags keep the height.
            Camera.x += leftright.x * DLX + updown.x * DLY
            Camera.y += leftright.y * DLX + updown.y * DLY
            Camera.z += updown.z * DLY


            target.x += leftright.x * DLX + updown.x * DLY 'Multiples DL to move in camera 
            target.y += leftright.y * DLX + updown.y * DLY 'orientation
            target.z += updown.z * DLY

            moveXYZ(Camera, target, 10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2.0, 0.0) 'turn point of
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
        End If

    End Sub
    Private Sub glcontrol1_MouseWheel(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseWheel
        ' One wheel notch forward (Delta 120) gives a factor of 0.9 and one notch back gives 1.1.
        zoomInandOut(target, Camera, 1.0 - e.Delta / 1200)
    End Sub
    Private Sub glcontrol1_Click(sender As Object, e As EventArgs) Handles glcontrol1.Click
        rotatingModel = False
        rotatingModelonY = False
        MoveIsOn = False
    End Sub
    Private Sub glcontrol1_MouseLeave(sender As Object, e As EventArgs) Handles glcontrol1.MouseLeave
        rotatingModel = False
        rotatingModelonY = False
        MoveIsOn = False

    End Sub

    ''' <summary>
    ''' Gates the tab selection handler so that tabs added during construction do not change the
    ''' project stage.
    ''' </summary>
    Private StageTriger As Boolean = False
    ''' <summary>
    ''' Keeps Project3D.StageNumber equal to the selected tab index and rebuilds that stage's
    ''' graphics.
    ''' </summary>
    Private Sub cbx_stage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TBC_Stages.TabIndexChanged, TBC_Stages.SelectedIndexChanged
        If StageTriger = True Then
            Project3D.StageNumber = TBC_Stages.SelectedIndex
            updateGraphics(TBC_Stages.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' A second path for the tab rebuild request besides the per-frame check in
    ''' renderPreprocessing.
    ''' </summary>
    Private Sub FRM_3DFEM_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated
        If UpdateStageTabs Then
            updateMyStageTabs()
        End If
    End Sub

    ''' <summary>
    ''' Brings the tab count to MaxNumberOfStages + 1. E.g. 4 tabs with 5 stages adds "Stage 4" and
    ''' "Stage 5"; 8 tabs with 5 stages removes indices 7 and 6, walking backward so the remaining
    ''' indices stay valid.
    ''' </summary>
    Public Sub updateMyStageTabs()
        FRM_3DFEM.UpdateStageTabs = False

        If Project3D.MaxNumberOfStages() > TBC_Stages.TabPages.Count - 1 Then
            For i = TBC_Stages.TabPages.Count - 1 + 1 To Project3D.MaxNumberOfStages
                TBC_Stages.TabPages.Add("Stage " & i)
            Next
        Else
            For i = TBC_Stages.TabPages.Count - 1 To Project3D.MaxNumberOfStages + 1 Step -1
                TBC_Stages.TabPages.RemoveAt(i)
            Next

        End If

    End Sub


    Private Sub BTN_addBeam_Click(sender As Object, e As EventArgs) Handles BTN_addBeam.Click

        ' The edit dialog opens modally and receives this form.
        Dim Bedit As New BuildingEdit(Me)
        Bedit.ShowDialog()

    End Sub

    ''' <summary>
    ''' Asks for a .GIF path, with an overwrite prompt, and passes it to ExportImages only if the
    ''' user confirms.
    ''' </summary>
    Public Sub GenerateAnimatedGIF(Optional ByVal LastClear As Boolean = False)

        'Ask the file path and other parameters
        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.Filter = "GIF Files (*.GIF)|*.GIF"
        saveFileDialog1.Title = "Export gif animated file from FEM3D view"
        saveFileDialog1.OverwritePrompt = True

        If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            ExportImages((saveFileDialog1.FileName), LastClear)
        End If

    End Sub

    Public Sub ExportImages(ByRef outputFile As String, Optional ByVal LastClear As Boolean = False)

    End Sub

    ''' <summary>
    ''' Copies the control's current framebuffer into a 24-bit bitmap and saves it as PNG whatever
    ''' the file extension. GL rows run bottom-up, hence the vertical flip.
    ''' </summary>
    Public Sub SaveOpenGLControlImage(ByVal glControl As OpenTK.GLControl, ByVal fileName As String)

        glControl.MakeCurrent()

        Dim width As Integer = glControl.Width
        Dim height As Integer = glControl.Height

        Using bitmap As New Bitmap(width, height)
        Dim data As BitmapData

        Dim bitmapBounds As New Rectangle(0, 0, width, height)

        data = bitmap.LockBits(bitmapBounds, ImageLockMode.WriteOnly, Imaging.PixelFormat.Format24bppRgb)
        Dim pixels As IntPtr = data.Scan0()
        ' GDI+ stores 24-bit pixels in B, G, R byte order, so Bgr is read. Its 4-byte row padding
        ' matches GL only while the pack alignment stays at the default of 4.
        GL.ReadPixels(0, 0, width, height, OpenTK.Graphics.OpenGL.PixelFormat.Bgr, PixelType.UnsignedByte, pixels)
        bitmap.UnlockBits(data)

        bitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)
        bitmap.Save(fileName, ImageFormat.Png)
        End Using

    End Sub

    Private Sub BTN_slabResults_Click(sender As Object, e As EventArgs) Handles BTN_slabResults.Click
        ' The slab result viewer opens modeless, so both windows stay usable.
        Dim SlabResultEditor As New FRM_FEslabVisualizer(Project3D)
        SlabResultEditor.Show()
    End Sub

End Class
