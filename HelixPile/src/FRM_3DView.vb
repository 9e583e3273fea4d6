' Shows the current design section in an OpenTK GL control, with one tab per stage, and lets the
' mouse orbit, pan and zoom the view. update3DGraphics rebuilds the section's geometry for
' currentStg; within this form it runs from the constructors and the stage tab handler. A timer
' invalidates the control, and each Paint first syncs the tabs with the section's stage data, then
' calls render3Dgraphics. render3Dgraphics draws a gradient background and then the single pile,
' pile cap or bridge scene. The mouse handlers change the shared Camera and target points, which
' every render pass hands to graphSetup.
Imports OpenTK
Imports OpenTK.Audio
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL


Public Class FRM_3DVIEW


    ''' <summary>
    ''' The value is assigned to TimerRender.Interval, which counts milliseconds, so 50 gives a
    ''' redraw request about every 50 ms.
    ''' </summary>
    Private FPS As Single = 50            ''fps for render timer and text
    ''' <summary>
    ''' The eye position starts offset by (+30, -30, +30) from target, giving a diagonal view from
    ''' above; the mouse handlers move it, and every render passes it to graphSetup.
    ''' </summary>
    Private Camera As point3d = New point3d(30, -30, 30, 0)
    Private target As point3d = New point3d(0, 0, 0, 0)
    ''' <summary>
    ''' leftright and updown are filled by calculateMovingVectors when the middle button is pressed,
    ''' and are then used as pan directions for the rest of that drag.
    ''' </summary>
    Private leftright As point3d = New point3d(0, 0, 0, 0)
    Private updown As point3d = New point3d(0, 0, 0, 0)
    Private GraphsOn As Boolean = True
    Private rotatingModel As Boolean = False
    Private rotatingModelonY As Boolean = False
    Private initialMousePosition As point2d = New point2d(0, 0)
    Private PreviousStepMousePosition As point2d = New point2d(0, 0)
    Private MoveIsOn As Boolean
    Public DeformationScale As Double = 10          ''deformation graphics
    Private VideoIndex As Integer                           ''Video motion by user, indicated with VideoIndex as the current frame at the stages
    Private VideoMaximumTick As Integer = 100               ''Maximum tick in video, used to adjust its speed
    Private pause As Boolean = True                         ''Video motion by user
    ''' <summary>
    ''' Z is treated as up; it is passed to graphSetup and to the local X rotation.
    ''' </summary>
    Private upvector As point3d = New point3d(0, 0, 1, 0)
    Private localanglesign As Double = 1.0
    ''' <summary>
    ''' The footing that is being drawn or updated; renderFooting sets it before calling
    ''' render2Dcomponents(currentDS), which reads its shell and soil results and load labels.
    ''' </summary>
    Private Ftemp As Footing
    ''' <summary>
    ''' Stage index shared by the update and render paths; the stage tab handler sets it, and
    ''' render3Dgraphics clamps it before each frame.
    ''' </summary>
    Private currentStg As Integer
    ''' <summary>
    ''' Rebuilt in each frame that shows a colour scale, and read back later in the same pass to
    ''' draw the scale text.
    ''' </summary>
    Private colorbar As colorbarGraphics3d

#Region "INITIALIZERS"
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TimerRender.Interval = FPS
        ' The timer only invalidates the control, so ticks are handled by the message loop after
        ' construction has finished.
        TimerRender.Start()                                         'start render timer
        ' The context is made current before the font and the colour chart texture are loaded, so
        ' they are created in this control's GL context.
        glcontrol1.MakeCurrent()        'set glcontrol1 as the receiver of the openTK commands
        Arial14.load14Font()
        loadtexture(2, graphics3dDIR + "3dgraphics\colorbar2.png")  'load colorchart
        ' One tab is added for each stage, labelled from 1; tab index i - 1 therefore stands for
        ' stage index i - 1.
        For i As Integer = 1 To Project3D.DesignSections(nDesignSection).GetNumberOfStages()                 'add all stages (every time)
            TBC_Stages.TabPages.Add("Stage " & i)
        Next

        ' Setting SelectedIndex raises SelectedIndexChanged when the value actually changes, and
        ' that sets currentStg through TBStages_IndexChanged.
        TBC_Stages.SelectedIndex = Project3D.DesignSections(nDesignSection).StageCur   'make computational Stage tab selected
        ' Called directly as well, so geometry is built even when the assignment above causes no
        ' change event, for example when StageCur is already 0.
        update3DGraphics()

    End Sub
    ''' <summary>
    ''' Same setup as the parameterless constructor, but the view is centred on the given point,
    ''' with the camera keeping the default (+30, -30, +30) offset from it.
    ''' </summary>
    Public Sub New(ByVal tarx As Double, ByVal tary As Double, ByVal tarz As Double)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TimerRender.Interval = FPS
        TimerRender.Start()                                         'start render timer
        glcontrol1.MakeCurrent()        'set glcontrol1 as the receiver of the openTK commands
        Arial14.load14Font()
        loadtexture(2, graphics3dDIR + "3dgraphics\colorbar2.png")  'load colorchart
        For i As Integer = 1 To Project3D.DesignSections(nDesignSection).GetNumberOfStages()                 'add all stages (every time)
            TBC_Stages.TabPages.Add("Stage " & i)
        Next

        TBC_Stages.SelectedIndex = Project3D.DesignSections(nDesignSection).StageCur   'make computational Stage tab selected
        ' For target (5, 10, -2) the camera is placed at (35, -20, 28).
        Camera.x = tarx + 30
        Camera.y = tary - 30
        Camera.z = tarz + 30
        target.x = tarx
        target.y = tary
        target.z = tarz
        update3DGraphics()
    End Sub
    ''' <summary>
    ''' Handles both tab events, so one selection can run the update twice.
    ''' </summary>
    Public Sub TBStages_IndexChanged(sender As Object, e As EventArgs) Handles TBC_Stages.TabIndexChanged, TBC_Stages.SelectedIndexChanged
        Try
            Dim indx As Integer = TBC_Stages.SelectedIndex
            If indx >= 0 Then
                ' The tab index is clamped to the last stage, because the tab count can exceed the
                ' stage count; with 3 stages, selecting tab 3 gives stage 2.
                currentStg = Math.Min(indx, Project3D.DesignSections(nDesignSection).Stages.Count - 1)
                ' Writing StageCur back keeps the Paint handler from switching the tab back to the
                ' old stage.
                Project3D.DesignSections(nDesignSection).StageCur = currentStg
                update3DGraphics()
            End If
        Catch ex As Exception
            ' Any failure while switching stage, including a failure inside update3DGraphics, is
            ' shown to the user rather than thrown.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub glcontrol1_Paint(sender As Object, e As PaintEventArgs) Handles glcontrol1.Paint
        ' Brings the selected tab in line with a stage change made through StageCur; the
        ' assignment raises the index-changed handler, which rebuilds the geometry.
        If TBC_Stages.SelectedIndex <> Project3D.DesignSections(nDesignSection).StageCur Then
            TBC_Stages.SelectedIndex = Project3D.DesignSections(nDesignSection).StageCur
        End If
        'add new stages
        Dim newIndex As Integer = Project3D.DesignSections(nDesignSection).GetNumberOfStages() + 1
        ' The tab count is brought to GetNumberOfStages() + 1, which is one more than the
        ' constructor adds. With 3 stages and 3 tabs, newIndex is 4, so one tab labelled "Stage "
        ' & (3 + 1 - 1), that is "Stage 3", is added.
        Dim oldIndex As Integer = TBC_Stages.TabPages.Count
        If newIndex > TBC_Stages.TabPages.Count Then
            ' In VB the For bound is evaluated once, so Count can grow inside the loop without
            ' changing the number of tabs added.
            For i As Integer = 1 To newIndex - TBC_Stages.TabPages.Count
                TBC_Stages.TabPages.Add("Stage " & oldIndex + i - 1)
            Next
        ElseIf TBC_Stages.TabPages.Count > newIndex Then
            For i As Integer = 1 To TBC_Stages.TabPages.Count - newIndex
                ' Tabs are removed from the end, Count - newIndex times, with that count fixed
                ' when the loop starts.
                TBC_Stages.TabPages.RemoveAt(TBC_Stages.TabPages.Count - 1)
            Next
        End If
        ' Draws with the geometry already built; this handler does not call update3DGraphics
        ' itself.
        render3Dgraphics()
    End Sub
    ''' <summary>
    ''' Draws one frame: it clears and draws the background, draws the scene chosen by the section's
    ''' analysis mode, then presents the frame.
    ''' </summary>
    Public Sub render3Dgraphics()
        Dim currentds As Integer = nDesignSection
        ' Clamps the stage into 0 to Stages.Count - 1; with no stages, Min gives -1 and Max turns
        ' it into 0.
        currentStg = Math.Max(0, Math.Min(currentStg, Project3D.DesignSections(nDesignSection).Stages.Count - 1))
        glcontrol1.MakeCurrent()
        ' The background quads below cover the whole viewport, so this clear colour is overwritten
        ' every frame.
        GL.ClearColor(Color.White)
        drawbackground()


        Select Case Project3D.DesignSections(currentds).DaldaDexanalysisMode
            Case Deep_Foundation_analysis_mode.singlePile
                Dim clear As Boolean = False
                renderSinglePile(currentds, clear)
            Case (Deep_Foundation_analysis_mode.pileCap)
                renderPileCapMode(currentds)
            Case (Deep_Foundation_analysis_mode.bridge)
                renderBridgeMode(currentds)
        End Select
        ' Setting SwapInterval to True turns on vertical sync before the buffers are swapped.
        GraphicsContext.CurrentContext.SwapInterval = True
        glcontrol1.SwapBuffers()
    End Sub
    ''' <summary>
    ''' Draws a two-band background in pixel coordinates: the lower 40% is near-white, and above it
    ''' a quad shades from near-white to blue at the top edge. With a 500 px control the split is at
    ''' 200 px.
    ''' </summary>
    Public Sub drawbackground()
        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.Clear(ClearBufferMask.DepthBufferBit)
        GL.Disable(EnableCap.Lighting)
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()
        ' The orthographic matrix goes onto the identity modelview matrix, so vertices are given
        ' in control pixels with the origin at the bottom-left.
        GL.Ortho(0, glcontrol1.Width, 0, glcontrol1.Height, -1, 1)
        Dim ratio As Double = 0.4
        GL.Begin(BeginMode.Quads)
        GL.Color3(0.99, 0.99, 0.99)
        GL.Vertex2(0, 0)
        GL.Vertex2(glcontrol1.Width, 0)
        GL.Color3(0.99, 0.99, 0.99)
        GL.Vertex2(glcontrol1.Width, ratio * glcontrol1.Height)
        GL.Vertex2(0, ratio * glcontrol1.Height)
        GL.End()
        GL.Begin(BeginMode.Quads)
        GL.Color3(0.99, 0.99, 0.99)
        GL.Vertex2(0, ratio * glcontrol1.Height)
        GL.Vertex2(glcontrol1.Width, ratio * glcontrol1.Height)
        ' VB's / is floating-point division, so these are fractions such as 66 / 255 ≈ 0.259 and
        ' not integer zeros.
        GL.Color3(66 / 255, 121 / 255, 163 / 255)
        GL.Vertex2(glcontrol1.Width, glcontrol1.Height)
        GL.Vertex2(0, glcontrol1.Height)
        GL.End()
        ' The depth buffer is cleared again, so the background never hides scene geometry drawn
        ' later.
        GL.Clear(ClearBufferMask.DepthBufferBit)
    End Sub
    ''' <summary>
    ''' Draws a red cube with edge 10 at the origin from client-side arrays, with one corner normal
    ''' per vertex.
    ''' </summary>
    Public Sub renderCube()
        GL.LineWidth(1)
        GL.PolygonOffset(1, 1)
        graphSetup(glcontrol1, Camera, target, upvector, False, False)
        GL.Enable(EnableCap.PolygonOffsetFill)
        GL.EnableClientState(ArrayCap.VertexArray)
        GL.EnableClientState(ArrayCap.ColorArray)
        GL.EnableClientState(ArrayCap.NormalArray)
        Dim SIDE As Single = 10

        ' New Single(23) gives 24 elements: 8 corners times 3 coordinates.
        Dim Vertex As Single() = New Single(23) {
        0, 0, 0,
        SIDE, 0, 0,
        SIDE, SIDE, 0,
        0, SIDE, 0,
        0, 0, SIDE,
        SIDE, 0, SIDE,
        SIDE, SIDE, SIDE,
        0, SIDE, SIDE}

        Dim Colors As Single() = New Single(23) {
        1, 0, 0,
        1, 0, 0,
        1, 0, 0,
        1, 0, 0,
        1, 0, 0,
        1, 0, 0,
        1, 0, 0,
        1, 0, 0}

        ' Each normal points along the corner's diagonal; components of ±1/√3 give unit length.
        Dim Normals As Single() = New Single(23) {
        -1 / Math.Sqrt(3), -1 / Math.Sqrt(3), -1 / Math.Sqrt(3),
        1 / Math.Sqrt(3), -1 / Math.Sqrt(3), -1 / Math.Sqrt(3),
        1 / Math.Sqrt(3), 1 / Math.Sqrt(3), -1 / Math.Sqrt(3),
        -1 / Math.Sqrt(3), 1 / Math.Sqrt(3), -1 / Math.Sqrt(3),
        -1 / Math.Sqrt(3), -1 / Math.Sqrt(3), 1 / Math.Sqrt(3),
        1 / Math.Sqrt(3), -1 / Math.Sqrt(3), 1 / Math.Sqrt(3),
        1 / Math.Sqrt(3), 1 / Math.Sqrt(3), 1 / Math.Sqrt(3),
        -1 / Math.Sqrt(3), 1 / Math.Sqrt(3), 1 / Math.Sqrt(3)}

        ' Six faces of four corner indices each, 24 indices in all, drawn as quads.
        Dim Quads As Integer() = New Integer(23) {
        0, 1, 2, 3,
        4, 5, 6, 7,
        0, 1, 5, 4,
        3, 2, 6, 7,
        1, 2, 6, 5,
        0, 3, 7, 4}

        GL.VertexPointer(3, VertexPointerType.Float, 0, Vertex)
        GL.ColorPointer(3, ColorPointerType.Float, 0, Colors)
        GL.NormalPointer(NormalPointerType.Float, 0, Normals)

        GL.DrawElements(BeginMode.Quads, Quads.Count, DrawElementsType.UnsignedInt, Quads)

        GL.DisableClientState(ArrayCap.NormalArray)
        GL.DisableClientState(ArrayCap.VertexArray)
        GL.DisableClientState(ArrayCap.ColorArray)

    End Sub
    ''' <summary>
    ''' Draws the single-pile scene in one of two ways. When the section is a ModelType 1 FEM model
    ''' with a loaded post-process type, the FEM model draws itself. Otherwise, PileSupports(0) is
    ''' drawn together with optional soil FEM and soil layer boxes.
    ''' </summary>
    Public Sub renderSinglePile(ByRef currentds As Integer, ByRef clear As Boolean)
        Dim simplepostFEMexists As Boolean = False             ''state check if simple FEM model is loaded
        If Project3D.DesignSections(currentds).ModelType = 1 And Not IsNothing(Project3D.DesignSections(currentds).systematicFEMmodel) Then
            If Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype <> postprocesstype.nofils Then
                simplepostFEMexists = True
            End If
        End If
        ' The mesh case draws the mesh alone. The mesh-and-results case draws results and the 2D
        ' colour bar only when that stage is calculated, and draws nothing when it is not.
        If simplepostFEMexists Then
            GL.LineWidth(1)
            GL.PolygonOffset(1, 1)
            graphSetup(glcontrol1, Camera, target, upvector, False, False)

            GL.Enable(EnableCap.PolygonOffsetFill)
            If GraphsOn Then
                GL.EnableClientState(ArrayCap.VertexArray)
                GL.EnableClientState(ArrayCap.ColorArray)
                If Not IsNothing(Project3D.DesignSections(currentds).systematicFEMmodel) Then
                    Select Case Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype
                        Case postprocesstype.mesh
                            Project3D.DesignSections(currentds).systematicFEMmodel.render3DFEMmesh(currentStg)
                        Case postprocesstype.meshandpost
                            If Not Project3D.DesignSections(currentds).systematicFEMmodel.IsCalculated(currentStg) Then
                                Exit Select
                            End If
                            Project3D.DesignSections(currentds).systematicFEMmodel.render3DFEMpost(currentStg)
                            render2Dcomponents(Project3D.DesignSections(currentds).systematicFEMmodel, True)
                    End Select
                End If
                GL.Disable(EnableCap.PolygonOffsetFill)
                GL.DisableClientState(ArrayCap.VertexArray)
                GL.DisableClientState(ArrayCap.ColorArray)
                ' Returns early so the non-FEM branch is skipped.
                Exit Sub
            End If

        Else
            GL.LineWidth(1)
            GL.PolygonOffset(1, 1)
            graphSetup(glcontrol1, Camera, target, upvector, clear, False)

            GL.Enable(EnableCap.PolygonOffsetFill)
            If GraphsOn Then
                GL.EnableClientState(ArrayCap.VertexArray)
                GL.EnableClientState(ArrayCap.ColorArray)
                ' Needs at least one pile support; only index 0 is drawn.
                Project3D.DesignSections(currentds).PileSupports(0).renderGraphics3D()
                If Project3D.DesignSections(currentds).ModelType = 1 And Project3D.DesignSections(currentds).showSoilFEM Then
                    Project3D.DesignSections(currentds).PileSupports(0).renderSoilFemGraphics(currentds)
                End If
                If Project3D.DesignSections(currentds).ModelType = 0 Or Not Project3D.DesignSections(currentds).IsCalculated Then
                    ' Soil boxes are shown only for ModelType 0 or before calculation.
                    ' ProjectInfo.Left and Right are passed for both the x and the y range, so the
                    ' soil block is square in plan.
                    renderSoilLayers(Project3D.DesignSections(currentds).ProjectInfo.Left, Project3D.DesignSections(currentds).ProjectInfo.Right, Project3D.DesignSections(currentds).ProjectInfo.Left, Project3D.DesignSections(currentds).ProjectInfo.Right)
                End If
                GL.Disable(EnableCap.PolygonOffsetFill)
                GL.DisableClientState(ArrayCap.VertexArray)
                GL.DisableClientState(ArrayCap.ColorArray)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Pile cap counterpart of renderSinglePile: it uses the same FEM test, and in the non-FEM case
    ''' it draws each footing through renderFooting.
    ''' </summary>
    Public Sub renderPileCapMode(ByRef currentds As Integer)
        Dim femPostExists As Boolean = False             ''state check if simple FEM model is loaded
        If Project3D.DesignSections(currentds).ModelType = 1 And Not IsNothing(Project3D.DesignSections(currentds).systematicFEMmodel) Then
            If Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype <> postprocesstype.nofils Then
                femPostExists = True
            End If
        End If
        If femPostExists Then
            GL.LineWidth(1)
            GL.PolygonOffset(1, 1)
            graphSetup(glcontrol1, Camera, target, upvector, False, False)

            GL.Enable(EnableCap.PolygonOffsetFill)
            If GraphsOn Then
                GL.EnableClientState(ArrayCap.VertexArray)
                GL.EnableClientState(ArrayCap.ColorArray)
                If Not IsNothing(Project3D.DesignSections(currentds).systematicFEMmodel) Then
                    Select Case Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype
                        Case postprocesstype.mesh
                            Project3D.DesignSections(currentds).systematicFEMmodel.render3DFEMmesh(currentStg)
                        Case postprocesstype.meshandpost
                            If Not Project3D.DesignSections(currentds).systematicFEMmodel.IsCalculated(currentStg) Then
                                Exit Select
                            End If
                            Project3D.DesignSections(currentds).systematicFEMmodel.render3DFEMpost(currentStg)
                            ' Only Footings(0) gets M, N and Q plots in the FEM results view.
                            renderMNQpiles(Project3D.DesignSections(currentds).Footings(0), currentds)
                            render2Dcomponents(Project3D.DesignSections(currentds).systematicFEMmodel, True)
                    End Select
                End If
                GL.Disable(EnableCap.PolygonOffsetFill)
                GL.DisableClientState(ArrayCap.VertexArray)
                GL.DisableClientState(ArrayCap.ColorArray)
                Exit Sub
            End If

        ElseIf Project3D.DesignSections(currentds).Footings.Count > 0 Then
            For ifoot As Integer = 0 To Project3D.DesignSections(currentds).Footings.Count - 1
                renderFooting(currentds, ifoot, False)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Plots moment, shear and axial results for each pile of the footing at currentStg, using the
    ''' pile's X, Y and Z stress point coordinates.
    ''' </summary>
    Friend Sub renderMNQpiles(ByRef Footing As Footing, ByRef currentDs As Integer)
        Dim stressscale As Double
        For j As Integer = 0 To Footing.Piles.Count - 1
            ' Stops at the first pile without stress points, so the piles after it are not plotted
            ' either.
            If Footing.Piles(j).MyPile.MyRes.StressPoints Is Nothing Then Exit For
            Try
                ' The plot scale is 0.3 times Lf of the pile's last Li entry; Lf = 20 gives 6.
                stressscale = 0.3 * Footing.Piles(j).MyPile.MyPile.Li(Footing.Piles(j).MyPile.MyPile.Li.Count - 1).Lf
                ' Any exception for one pile, such as currentStg lying past its stress points, is
                ' swallowed so the loop moves on to the next pile.
                renderPlotMQdxNonFEM(Footing.Piles(j).MyPile.MyRes.StressPoints(currentStg).X, Footing.Piles(j).MyPile.MyRes.StressPoints(currentStg).Y, Footing.Piles(j).MyPile.MyRes.StressPoints(currentStg).Z, Footing.Piles(j).MyPile.MyRes.StressPoints(currentStg), stressscale, DrawMyResults, Project3D.DesignSections(currentDs).PileCapPileSummary)
            Catch
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Draws the screen-space overlay for an FEM model. It switches to pixel coordinates, gets the
    ''' stage's colour bar range and title from the model, draws the bar and then the text.
    ''' </summary>
    Friend Sub render2Dcomponents(ByRef system As systematicFEMmodel3D, ByRef renderPost As Boolean)

        GL.Disable(EnableCap.Lighting)
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()
        GL.Ortho(0, glcontrol1.Width, 0, glcontrol1.Height, -1, 1)
        Dim titletext As String = ""
        Dim minvalue As Double, maxvalue As Double
        Dim reversevalue As Boolean
        Dim renderbar As Boolean
        If renderPost Then
            ' Fills titletext, minvalue, maxvalue, reversevalue and renderbar by reference for the
            ' current stage.
            system.getColorBarVars(currentStg, titletext, minvalue, maxvalue, reversevalue, renderbar)
            If renderbar Then
                ' The bar is placed from 5% of the control width on both axes, with 80 and 180
                ' passed as its last arguments; on a 1000 px control that is 50 px in from the
                ' corner.
                colorbar = New colorbarGraphics3d(Arial14, titletext, minvalue, maxvalue, 0.05 * glcontrol1.Width, 0.05 * glcontrol1.Width, 80, 180)
                colorbar.reversebarvalues = reversevalue
                colorbar.renderColorbar()
            End If
        End If
        ''        texts
        GL.Enable(EnableCap.Texture2D)
        If renderPost Then
            ' Guarded by renderbar so that it draws only a bar built in this frame.
            If renderbar Then colorbar.rendertext()
            ' Extra model information is anchored at 5% of the width and 95% of the height, near
            ' the top-left corner.
            system.RenderAdditionalInfoTopLeft(0, 0.05 * glcontrol1.Width, 0.95 * glcontrol1.Height)
        End If

        GL.Disable(EnableCap.Texture2D)

    End Sub
    ''' <summary>
    ''' Draws the bridge model first and then every footing over it.
    ''' </summary>
    Public Sub renderBridgeMode(ByRef currentds As Integer)
        renderBridge(currentds, 1.0)
        If Project3D.DesignSections(currentds).Footings.Count > 0 Then
            For ifoot As Integer = 0 To Project3D.DesignSections(currentds).Footings.Count - 1
                renderFooting(currentds, ifoot, False)
            Next
        End If

    End Sub
    Public Sub renderBridge(ByRef currentds As Integer, ByRef scalefactor As Double)
        GL.LineWidth(1)
        GL.PolygonOffset(1, 1)
        ' graphSetup gets True as its last argument here, where the other scenes pass False.
        graphSetup(glcontrol1, Camera, target, upvector, False, True)

        GL.Enable(EnableCap.PolygonOffsetFill)
        If GraphsOn Then
            GL.EnableClientState(ArrayCap.VertexArray)
            GL.EnableClientState(ArrayCap.ColorArray)
            ' The camera is passed through so the bridge model can use the eye position while
            ' drawing.
            Project3D.DesignSections(currentds).BridgeAnalysis.Bridgemodel.RenderBridge(Camera, currentds, currentStg)
            GL.DisableClientState(ArrayCap.VertexArray)
            GL.DisableClientState(ArrayCap.ColorArray)
        End If

    End Sub
    ''' <summary>
    ''' Draws one footing: its loads, slab and piles, then the stage's M, N and Q plots when results
    ''' exist, then soil boxes and the 2D overlay. The footing is stored in Ftemp because
    ''' render2Dcomponents(currentDS) reads it.
    ''' </summary>
    Public Sub renderFooting(ByRef currentDS As Integer, ByRef ifoot As Integer, ByRef clear As Boolean)
        Ftemp = Project3D.DesignSections(currentDS).Footings(ifoot)
        GL.LineWidth(1)
        GL.PolygonOffset(1, 1)
        graphSetup(glcontrol1, Camera, target, upvector, clear, False)

        GL.Enable(EnableCap.PolygonOffsetFill)
        If GraphsOn Then
            GL.EnableClientState(ArrayCap.VertexArray)
            GL.EnableClientState(ArrayCap.ColorArray)
            Ftemp.renderLoadGraphics()
            Ftemp.renderSlabGraphics(currentDS, currentStg)
            Ftemp.renderpilegraphics()
            ' Resets the offset after the footing's own drawing calls, before the result plots.
            GL.PolygonOffset(1, 1)
            If Ftemp.CapMeshResults.Count > 0 And Project3D.DesignSections(currentDS).IsCalculated Then
                Select Case Project3D.DesignSections(currentDS).DaldaDexanalysisMode
                    ' Pile cap results are plotted at each stress point's X, Y and Z through the
                    ' non-FEM plot routine.
                    Case Deep_Foundation_analysis_mode.pileCap 'draw M Q N  values on pile locations
                        For j As Integer = 0 To Ftemp.Piles.Count - 1
                            If Ftemp.Piles(j).MyPile.MyRes.StressPoints Is Nothing Then Exit For
                            Try
                                Dim stressscale As Double = 0.3 * Ftemp.Piles(j).MyPile.MyPile.Li(Ftemp.Piles(j).MyPile.MyPile.Li.Count - 1).Lf
                                renderPlotMQdxNonFEM(Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).X, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).Y, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).Z, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg), stressscale, DrawMyResults, Project3D.DesignSections(currentDS).PileCapPileSummary)
                            Catch
                            End Try
                        Next
                    ' Bridge results use the X3D, Y3D and Z3D coordinates and renderPlotMQdx
                    ' instead.
                    Case Deep_Foundation_analysis_mode.bridge
                        For j As Integer = 0 To Ftemp.Piles.Count - 1
                            ' As in renderMNQpiles, the loop stops at the first pile without
                            ' stress points, and a failure for one pile is swallowed.
                            If Ftemp.Piles(j).MyPile.MyRes.StressPoints Is Nothing Then Exit For
                            Try
                                Dim stressscale As Double = 0.3 * Ftemp.Piles(j).MyPile.MyPile.Li(Ftemp.Piles(j).MyPile.MyPile.Li.Count - 1).Lf
                                renderPlotMQdx(Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).X3D, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).Y3D, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg).Z3D, Ftemp.Piles(j).MyPile.MyRes.StressPoints(currentStg), stressscale, DrawMyResults, Project3D.DesignSections(currentDS).PileCapPileSummary)
                            Catch
                            End Try
                        Next
                End Select
            End If
            If Project3D.DesignSections(currentDS).ModelType = 0 Or Not Project3D.DesignSections(currentDS).IsCalculated Then
                ' This overload centres the boxes under the pile support or the first footing.
                renderSoilLayers()
            End If
            GL.Disable(EnableCap.PolygonOffsetFill)
            GL.DisableClientState(ArrayCap.VertexArray)
            GL.DisableClientState(ArrayCap.ColorArray)
            ' Runs once per footing, so the overlay is redrawn for each footing in the section.
            render2Dcomponents(currentDS)
        End If
    End Sub
    ''' <summary>
    ''' Screen-space overlay for footing results, read from Ftemp: an optional slab result colour
    ''' bar, an optional soil result colour bar, then load labels and the bar text.
    ''' </summary>
    Public Sub render2Dcomponents(currentds As Object)
        GL.Disable(EnableCap.Lighting)
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()
        GL.Ortho(0, glcontrol1.Width, 0, glcontrol1.Height, -1, 1)
        ' A slab bar is drawn only when a slab result is selected (SLabFEMresults above 0) and the
        ' section is calculated.
        If ModMain.SLabFEMresults > 0 And Project3D.DesignSections(currentds).IsCalculated Then
            ' This model is created only to map the selected slab result through
            ' DaldadexTodEEPEXslabresults.
            Dim soilFEMmodelcheck As New systematicFEMmodel3D(0, 0)
            Dim titletext As String = Ftemp.ShellCoords(currentStg).getDesctiption(soilFEMmodelcheck.DaldadexTodEEPEXslabresults(ModMain.SLabFEMresults), Project3D)
            colorbar = New colorbarGraphics3d(Arial14, titletext, Ftemp.ShellCoords(currentStg).getminValue(soilFEMmodelcheck.DaldadexTodEEPEXslabresults(ModMain.SLabFEMresults)), Ftemp.ShellCoords(currentStg).getmaxValue(soilFEMmodelcheck.DaldadexTodEEPEXslabresults(ModMain.SLabFEMresults)), 0.05 * glcontrol1.Width, 0.05 * glcontrol1.Width, 80, 180)
            colorbar.renderColorbar()
        End If
        ' The soil bar uses SoilFEMresults above -1, so selection 0 already shows it, unlike the
        ' slab test. When both bars apply, this one replaces the slab bar in the colorbar field.
        If Project3D.DesignSections(currentds).ModelType = 1 AndAlso (ModMain.SoilFEMresults > -1 And Project3D.DesignSections(currentds).IsCalculated) Then
            colorbar = New colorbarGraphics3d(Arial14, Ftemp.soilMeshResults(currentStg).getDesctiption, Ftemp.soilMeshResults(currentStg).getminValue, Ftemp.soilMeshResults(currentStg).getmaxValue, 0.05 * glcontrol1.Width, 0.05 * glcontrol1.Width, 80, 180)
            colorbar.renderColorbar()
        End If
        ''        texts
        GL.Enable(EnableCap.Texture2D)
        ' Load labels are placed using the current Camera and target.
        Ftemp.drawLoadTextGraphics(glcontrol1, Camera, target)
        ' The text calls repeat the conditions used to build the bars, so colorbar has been set in
        ' this frame before its text is drawn.
        If ModMain.SLabFEMresults > 0 And Project3D.DesignSections(currentds).IsCalculated Then
            colorbar.rendertext()
        End If
        If Project3D.DesignSections(currentds).ModelType = 1 And ModMain.SoilFEMresults > -1 And Project3D.DesignSections(currentds).IsCalculated Then
            colorbar.rendertext()
        End If

        GL.Disable(EnableCap.Texture2D)

    End Sub
    ''' <summary>
    ''' Rebuilds the geometry for the current stage according to the section's analysis mode;
    ''' rendering only draws what this last built.
    ''' </summary>
    Public Sub update3DGraphics()
        Dim currentds As Integer = nDesignSection
        Select Case Project3D.DesignSections(currentds).DaldaDexanalysisMode
            Case Deep_Foundation_analysis_mode.singlePile
                update3DsinglepileMode()
            Case (Deep_Foundation_analysis_mode.pileCap)
                update3DpilecapMode()
            Case (Deep_Foundation_analysis_mode.bridge)
                update3DbridgeMode()
        End Select
    End Sub
    ''' <summary>
    ''' In the FEM case with a calculated ModelType 1, this refreshes the mesh or, for a calculated
    ''' stage, reads that stage's results and then rebuilds the result view. Otherwise it rebuilds
    ''' the pile support, deformed or not.
    ''' </summary>
    Public Sub update3DsinglepileMode()

        Dim currentds As Integer = nDesignSection
        Dim iStg As Integer = currentStg

        If Project3D.DesignSections(currentds).ModelType = 1 And Project3D.DesignSections(currentds).IsCalculated Then
            Dim newSlabDeformedMeshIsVisible As Boolean = ModMain.SlabDeformedMeshIsVisible
            Dim changeToComputed As Boolean = Project3D.DesignSections(currentds).IsCalculated
            Select Case Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype
                Case postprocesstype.mesh
                    Project3D.DesignSections(currentds).systematicFEMmodel.update3DFEMmesh(iStg)
                Case postprocesstype.meshandpost
                    If Not Project3D.DesignSections(currentds).systematicFEMmodel.IsCalculated(iStg) Then
                        Exit Select
                    End If
                    ' Results are read before update3DFEMpost so that the post view is built from
                    ' this stage's data.
                    Project3D.DesignSections(currentds).systematicFEMmodel.readResults(iStg)
                    Project3D.DesignSections(currentds).systematicFEMmodel.update3DFEMpost(iStg)
            End Select
        Else
            Dim deformScale As Double
            Dim condition As Boolean = ModMain.SlabDeformedMeshIsVisible And Project3D.DesignSections(currentds).IsCalculated
            ' For example, userscale 10 and a displacement scale of 50 give 10 × 0.1 × 50 = 50.
            If condition Then deformScale = Project3D.DesignSections(currentds).userscale * 0.1 * Project3D.DesignSections(currentds).PileSupports(0).getDispScale(iStg)
            If Not condition Then
                ' The undeformed view is rebuilt when the deformed mesh is hidden or the section
                ' is not calculated.
                Project3D.DesignSections(currentds).PileSupports(0).updateGraphics3D(0, 0, 0, 0)
            Else
                Project3D.DesignSections(currentds).PileSupports(0).updateGraphics3Ddeformed(0, 0, 0, deformScale, iStg)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same FEM path as the single pile mode. Otherwise each footing is sized from its outline and
    ''' its loads, slab and piles are rebuilt for the stage.
    ''' </summary>
    Public Sub update3DpilecapMode()
        Dim currentds As Integer = nDesignSection
        Dim iStg As Integer = currentStg
        If Project3D.DesignSections(currentds).ModelType = 1 And Project3D.DesignSections(currentds).IsCalculated Then
            Dim newSlabDeformedMeshIsVisible As Boolean = ModMain.SlabDeformedMeshIsVisible
            Dim changeToComputed As Boolean = Project3D.DesignSections(currentds).IsCalculated
            Select Case Project3D.DesignSections(currentds).systematicFEMmodel.PostProcesstype
                Case postprocesstype.mesh
                    Project3D.DesignSections(currentds).systematicFEMmodel.update3DFEMmesh(iStg)
                Case postprocesstype.meshandpost
                    If Not Project3D.DesignSections(currentds).systematicFEMmodel.IsCalculated(iStg) Then
                        Exit Select
                    End If
                    Project3D.DesignSections(currentds).systematicFEMmodel.readResults(iStg)
                    Project3D.DesignSections(currentds).systematicFEMmodel.update3DFEMpost(iStg)
            End Select
        Else
            If Project3D.DesignSections(currentds).Footings.Count > 0 Then
                For ifoot As Integer = 0 To Project3D.DesignSections(currentds).Footings.Count - 1
                    Ftemp = Project3D.DesignSections(currentds).Footings(ifoot)
                    Dim PtsX() As Double, PtsY() As Double
                    ' Fills PtsX and PtsY with the outline points by reference.
                    Ftemp.GeneratePathPTS(PtsX, PtsY, True, False)
                    ' If the outline has no points, the box stays at 0 and the loop below does not
                    ' run, because GetUpperBound of an empty array is -1.
                    Dim minX As Double = If(PtsX.Length > 0, PtsX(0), 0), minY As Double = If(PtsY.Length > 0, PtsY(0), 0)
                    Dim maxX As Double = minX, maxY As Double = minY
                    ' minX, minY, maxX and maxY start at the first point, so the box covers only the outline.
                    ' A cap with points from x 5 to 15 gives minX 5, maxX 15 and an x span of 10.
                    For k As Integer = 0 To PtsX.GetUpperBound(0)
                        minX = Math.Min(minX, PtsX(k))
                        minY = Math.Min(minY, PtsY(k))
                        maxX = Math.Max(maxX, PtsX(k))
                        maxY = Math.Max(maxY, PtsY(k))
                    Next
                    ' The larger plan span sets the size: x from 5 to 15 and y from 0 to 4 give
                    ' 10.
                    Dim foundationWidth As Double = Math.Max(Math.Abs(minX - maxX), Math.Abs(minY - maxY))
                    Dim condition As Boolean = ModMain.SlabDeformedMeshIsVisible And Project3D.DesignSections(currentds).IsCalculated
                    Dim deformScale As Double
                    ' This scale is computed whenever the deformed mesh is visible and cap mesh results
                    ' exist for the stage, but the piles use it only when the section is also calculated.
                    If ModMain.SlabDeformedMeshIsVisible AndAlso Ftemp.CapMeshResults.Count > iStg Then
                        ' For example, userscale 10, width 10 and a deform scale of 2 give 10 ×
                        ' 0.1 × 10 × 2 = 20.
                        deformScale = Project3D.DesignSections(currentds).userscale * 0.1 * foundationWidth * Ftemp.CapMeshResults(iStg).getDeformScale()
                    End If
                    ' Load symbols are sized at 15% of the footing width, so 1.5 for a 10-wide
                    ' cap.
                    Ftemp.updateloadgraphics(iStg, foundationWidth * 0.15)
                    Ftemp.updateSlabGraphics(currentds, iStg, foundationWidth, minX, maxX, minY, maxY, deformScale)
                    Ftemp.updatepilegraphics(iStg, condition, deformScale)
                Next
            End If
        End If

    End Sub
    Public Sub update3DbridgeMode()
        Dim currentds As Integer = nDesignSection
        Dim iStg As Integer = currentStg
        ' Bridge geometry is built entirely by the bridge model for this section and stage.
        Project3D.DesignSections(currentds).BridgeAnalysis.Bridgemodel.update3Dgraphics(currentds, iStg)
    End Sub
    ''' <summary>
    ''' Draws one box per soil layer of the boring at x = 0, for stage StageCur rather than
    ''' currentStg.
    ''' </summary>
    Public Sub renderSoilLayers()
        Dim ds As Integer = nDesignSection
        Dim iStg As Integer = Project3D.DesignSections(ds).StageCur

        ' X comes from the midpoint of Left and Right; Y gets the same value but is always
        ' replaced just below.
        Dim X As Double = (Project3D.DesignSections(ds).ProjectInfo.Left + Project3D.DesignSections(ds).ProjectInfo.Right) / 2
        Dim Y As Double = (Project3D.DesignSections(ds).ProjectInfo.Left + Project3D.DesignSections(ds).ProjectInfo.Right) / 2
        If Project3D.DesignSections(ds).ModelType = 0 Then
            Y = Project3D.DesignSections(ds).PileSupports(0).Y
        Else
            ' In both branches Y starts at the pile support's Y; for other model types, the first
            ' footing's y wins when a footing exists.
            Y = Project3D.DesignSections(ds).PileSupports(0).Y
            If Project3D.DesignSections(ds).Footings.Count > 0 Then Y = Project3D.DesignSections(ds).Footings(0).y
        End If
        ' Length and width are both Left - Right, so their sign follows those two values.
        Dim LTH As Double = Project3D.DesignSections(ds).ProjectInfo.Left - Project3D.DesignSections(ds).ProjectInfo.Right
        Dim WDL As Double = Project3D.DesignSections(ds).ProjectInfo.Left - Project3D.DesignSections(ds).ProjectInfo.Right
        ' Multiplied by 0, so the distance passed on is always 0.
        Dim cutdistance As Double = 0 * Math.Sqrt(Math.Pow(Camera.x, 2) + Math.Pow(Camera.y, 2) + Math.Pow(Camera.z, 2))

        Dim myBoring = Project3D.DesignSections(ds).BoringAtX(0, iStg, Project3D.Soils) 'Changed to 0
        ' Layers are indexed from 1; each box runs from the layer's elevation down to the next
        ' layer's elevation.
        For i As Integer = 1 To myBoring.Nlayers
            Dim zd As Single = myBoring.EL(i)
            Dim zu As Single
            If i = myBoring.Nlayers Then
                ' The last layer has no lower elevation, so it is drawn 60 deep; EL = -12 gives a
                ' bottom at -72.
                zu = myBoring.EL(i) - 60
            Else
                zu = myBoring.EL(i + 1)
            End If
            ' With EL(1) = 0 and EL(2) = -5, layer 1's box has height 5; its colour comes from the
            ' soil referenced by the layer's LayerIndx.
            renderBox(X, Y, zd, LTH, WDL, zd - zu, 0.13 * 1, cutdistance, Project3D.Soils(myBoring.MyLayers(i).LayerIndx).Color)
        Next
    End Sub
    ''' <summary>
    ''' Soil boxes centred on the given ranges and stretched to 1.5 times their size, for scenes
    ''' without a footing.
    ''' </summary>
    Public Sub renderSoilLayers(ByVal xL As Double, ByVal xR As Double, ByVal yL As Double, ByVal yR As Double) 'soil layers without foundation
        Dim ds As Integer = nDesignSection
        Dim iStg As Integer = Project3D.DesignSections(ds).StageCur

        Dim x1, y1, x2, y2 As Double
        x1 = xL : x2 = xR
        y1 = yL : y2 = yR
        Dim Xm = (x1 + x2) / 2
        Dim Ym = (y1 + y2) / 2
        ' For Left -20 and Right 20, Xm is 0 and LTH is 60.
        Dim LTH = (x2 - x1) * 1.5
        Dim WDL = (y2 - y1) * 1.5
        Dim cutdistance As Double = 0 * Math.Sqrt(Math.Pow(Camera.x, 2) + Math.Pow(Camera.y, 2) + Math.Pow(Camera.z, 2))

        Dim myBoring = Project3D.DesignSections(ds).BoringAtX(0, iStg, Project3D.Soils) 'Changed to 0
        For i As Integer = 1 To myBoring.Nlayers
            Dim zd As Single = myBoring.EL(i)
            Dim zu As Single
            If i = myBoring.Nlayers Then
                zu = myBoring.EL(i) - 60
            Else
                zu = myBoring.EL(i + 1)
            End If
            renderBox(Xm, Ym, zd, LTH, WDL, zd - zu, 0.13 * 1, cutdistance, Project3D.Soils(myBoring.MyLayers(i).LayerIndx).Color)
        Next

    End Sub

    Private Sub TimerRender_Tick(sender As Object, e As EventArgs) Handles TimerRender.Tick
        ' Each tick switches graphics back on and asks for a repaint, which runs glcontrol1_Paint.
        GraphsOn = True
        glcontrol1.Invalidate()                     ''causes to call paint function
    End Sub

    ''' <summary>
    ''' Starts a drag mode from the pressed button: left rotates about Z, right rotates about the
    ''' local X axis, and middle pans. Each mode records the press point that later moves are
    ''' measured from.
    ''' </summary>
    Private Sub glcontrol1_MouseDown(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseDown
        If e.Button = MouseButtons.Left Then
            rotatingModel = True
            initialMousePosition.x = e.X
            initialMousePosition.y = e.Y
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
        End If

        ' Exit Sub keeps the right-button branch from falling through to the middle-button check.
        If e.Button = MouseButtons.Right Then
            rotatingModelonY = True
            initialMousePosition.x = e.X
            initialMousePosition.y = e.Y
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
            Exit Sub
        End If
        If e.Button = MouseButtons.Middle Then
            ' Pan directions are computed from the camera and target at the moment of the press.
            calculateMovingVectors(Camera, target, leftright, updown)    ''Calculate leftright and updown vectors
            MoveIsOn = True
            initialMousePosition.x = e.X
            initialMousePosition.y = e.Y
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
        End If

    End Sub

    Private Sub glcontrol1_Mouseup(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseUp
        ' Only panning ends here; the rotation flags are cleared by the Click and MouseLeave
        ' handlers.
        MoveIsOn = False
    End Sub

    ''' <summary>
    ''' Handles one active mode per move, checking the local X rotation first, then Z rotation, then
    ''' panning. Rotation angles scale with the distance from the press point; on a 500 px tall
    ''' control, a drag of 100 px gives 10 × 100 / 500 / 2 = 1.
    ''' </summary>
    Private Sub glcontrol1_MouseMove(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseMove
        If rotatingModelonY Then
            ' When the previous step was at least as far from the press point as this one, the
            ' pointer is heading back and the raw sign is kept; otherwise the sign is flipped.
            If Math.Abs(PreviousStepMousePosition.y - initialMousePosition.y) >= Math.Abs(e.Y - initialMousePosition.y) Then
                rotateGraphicsLocalX(target, Camera, 10 * (e.Y - initialMousePosition.y) / glcontrol1.Height / 2, localanglesign, upvector) '' to the left
            Else
                rotateGraphicsLocalX(target, Camera, -10 * (e.Y - initialMousePosition.y) / glcontrol1.Height / 2, localanglesign, upvector) '' to the left
            End If
            PreviousStepMousePosition.x = e.X
            ' Stores this position so the next move can compare its distance against it.
            PreviousStepMousePosition.y = e.Y
            Exit Sub
        End If

        If rotatingModel Then
            If Math.Abs(PreviousStepMousePosition.x - initialMousePosition.x) >= Math.Abs(e.X - initialMousePosition.x) Then
                rotateGraphicsZ(target, Camera, 10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2)                    '' to the left
            Else
                rotateGraphicsZ(target, Camera, -10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2)                    '' to the left
            End If
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
            Exit Sub
        End If
        If MoveIsOn Then                                                                                                        ''leftright and updown are computed on each button click 

            ' A 50 px drag on a 1000 px wide control gives 0.1 × 50 / 1000 / 2 = 0.0025.
            Dim Sensitivityx = 0.1 * (e.X - initialMousePosition.x) / (glcontrol1.Width) / 2
            Dim Sensitivityy = 0.1 * (e.Y - initialMousePosition.y) / (glcontrol1.Height) / 2

            ' Nonzero values smaller than 0.00001 are raised to that size while keeping their
            ' sign, so slow drags still move; zero stays zero.
            If Math.Abs(Sensitivityx) < 0.00001 And Math.Abs(Sensitivityx) > 0 Then Sensitivityx = Sensitivityx / (Math.Abs(Sensitivityx)) * 0.00001
            If Math.Abs(Sensitivityy) < 0.00001 And Math.Abs(Sensitivityy) > 0 Then Sensitivityy = Sensitivityy / (Math.Abs(Sensitivityy)) * 0.00001
            ' Camera and target move by the same vector, so the viewing direction is unchanged;
            ' only updown changes the height.
            Camera.x += leftright.x * Sensitivityx + updown.x * Sensitivityy                                                     ''leftright : [++]  ->  right      [--]  ->  left
            Camera.y += leftright.y * Sensitivityx + updown.y * Sensitivityy                                                     ''updown   : [++]  ->  front      [--]  ->  behind
            Camera.z += updown.z * Sensitivityy

            target.x += leftright.x * Sensitivityx + updown.x * Sensitivityy
            target.y += leftright.y * Sensitivityx + updown.y * Sensitivityy
            target.z += updown.z * Sensitivityy

            ' After the shared pan, the camera and target are also passed to moveXYZ with a
            ' horizontal amount of 10 × dx / width / 2.
            moveXYZ(Camera, target, 10 * (e.X - initialMousePosition.x) / glcontrol1.Width / 2, 0)
            'Left - Right
            PreviousStepMousePosition.x = e.X
            PreviousStepMousePosition.y = e.Y
        End If

    End Sub

    Private Sub glcontrol1_MouseWheel(sender As Object, e As MouseEventArgs) Handles glcontrol1.MouseWheel
        'ScrollWheel
        zoomInandOut(target, Camera, 1 - e.Delta / 1200)
    End Sub

    Private Sub glcontrol1_Click(sender As Object, e As EventArgs) Handles glcontrol1.Click
        ' A click or leaving the control ends every drag mode.
        rotatingModel = False
        rotatingModelonY = False
        MoveIsOn = False
    End Sub

    Private Sub glcontrol1_MouseLeave(sender As Object, e As EventArgs) Handles glcontrol1.MouseLeave
        rotatingModel = False
        rotatingModelonY = False
        MoveIsOn = False
    End Sub
#End Region
End Class
