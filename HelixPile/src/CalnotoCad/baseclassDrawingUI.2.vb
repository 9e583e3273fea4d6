' Runs an interactive 2D drawing view on a PictureBox: init wires the box's mouse, resize and
' paint events, and initKeyHandlers wires the host form's keys. draw_transform (scale, pixel
' offsets dx/dy, rotation) is the one mapping shared by painting, pointer coordinates,
' translateScreenCoord and every pan and zoom path. Mouse-down arms a pan through
' parentProject.prState.flag_onPan, mouse-move applies it, and mouse-up clears it, checks for a
' double click and hands the click to the CLI. Redraws only invalidate the box, so Paint does the
' real drawing; init must run first because picBoxRef is set there.
Imports System.Drawing.Drawing2D

Namespace calnotoCad
    Public MustInherit Class baseclassDrawingUI

        ''' <summary>
        ''' Milliseconds allowed between two consecutive mouse-up events for the second one to count
        ''' as a double click.
        ''' </summary>
        Friend Const DOUBLE_CLICK_INTERVAL As Int64 = 400

        Friend name As String
        Friend parentProject As baseClassProject

        ''' <summary>
        ''' World-to-screen mapping: screen x = worldX*scale + dx and screen y = -worldY*scale + dy,
        ''' because entities and pointer marks are drawn at (X, -Y) so that world Y points up.
        ''' </summary>
        Friend draw_transform As New sTransform
        ''' <summary>
        ''' Snapshot of the offsets taken at mouse-down; a drag adds the mouse displacement to these
        ''' rather than to the live offsets, so repeated moves do not accumulate.
        ''' </summary>
        Friend delta_transform As New sTransform

        ''' <summary>
        ''' Time of the previous mouse-up of any button; its default value is far in the past, so
        ''' the very first click is never a double click.
        ''' </summary>
        Friend last_button_time As DateTime
        Friend startX As Integer
        Friend startY As Integer

        Friend pointer As New sPointerType()
        ''' <summary>
        ''' Client size cached by init and Resize; zoomToExtend fits the drawing into these pixel
        ''' dimensions.
        ''' </summary>
        Friend w_width As Int32
        Friend w_height As Int32

        Friend picBoxRef As PictureBox 'Picture Box v Kterem se bude kreslit

        Friend contextMenuMan As classContextMenuManager

        Friend layersPanel As auxLayerPanel 'pokud toto neni Nothing, tak se pouziz

        'Kontext aktivniho vykreslovani
        Friend gotFocus = False
        ''' <summary>
        ''' Kept current by PreviewKeyDown and the form's KeyUp; while set, a left-button drag pans
        ''' instead of acting as a plain click.
        ''' </summary>
        Friend flagKeyDownCTRL As Boolean = False

        Friend flagAllowPan As Boolean = True
        Friend flagAllowZoom As Boolean = True
        Friend flagCheckReactors As Boolean = True

        Friend CLI As baseClassCLI

        Sub New()
        End Sub

        Sub New(ByVal pr As baseClassProject, ByVal _name As String)
            parentProject = pr
            name = _name

            CLI = New baseClassCLI(pr, Me)
        End Sub

        ''' <summary>
        ''' Builds the transform in the order rotate about the pointer's screen position, then
        ''' scale, then translate, each appended so the translation is applied last in pixels. The
        ''' project draws with it first and the overridable extra paint draws on top.
        ''' </summary>
        Friend Sub drawing_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

            Dim M As New Matrix()

            M.RotateAt(draw_transform.rot, New Point(pointer.screenX, pointer.screenY), MatrixOrder.Append)
            M.Scale(draw_transform.scale, draw_transform.scale, MatrixOrder.Append)
            M.Translate(draw_transform.dx, draw_transform.dy, MatrixOrder.Append)

            e.Graphics.Transform = M
            parentProject.draw(e.Graphics)

            drawing_ExtraPaint(e.Graphics)
        End Sub

        ''' <summary>
        ''' Refreshes the cached size so later zoom-to-extent calculations use the current box
        ''' dimensions.
        ''' </summary>
        Private Sub drawing_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
            w_height = picBoxRef.Height
            w_width = picBoxRef.Width
        End Sub


        Friend Sub drawing_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Stores the press position and current offsets as the base for a possible pan in
            ' MouseMove.
            startX = e.X : startY = e.Y
            delta_transform.dx = draw_transform.dx : delta_transform.dy = draw_transform.dy

            ' mouseDown slots are 0 = left, 1 = right, 2 = middle.
            If e.Button = Windows.Forms.MouseButtons.Left Then pointer.mouseDown(0) = True
            If e.Button = Windows.Forms.MouseButtons.Right Then pointer.mouseDown(1) = True
            If e.Button = Windows.Forms.MouseButtons.Middle Then pointer.mouseDown(2) = True

            ' Panning starts with the middle button, or with the left button while CTRL is held.
            If e.Button = Windows.Forms.MouseButtons.Middle _
            Or (e.Button = Windows.Forms.MouseButtons.Left And Me.flagKeyDownCTRL) Then

                parentProject.prState.flag_onPan = True
            End If

            If flagCheckReactors Then
                If parentProject.entities.checkReactors(pointer) Then Me.updateView()
            End If

        End Sub

        Friend Sub drawing_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Ending a pan forces one redraw even if the CLI reports no change.
            If parentProject.prState.flag_onPan = True Then
                parentProject.prState.flag_onPan = False
                Me.updateView()
            End If
            If e.Button = Windows.Forms.MouseButtons.Left Then pointer.mouseDown(0) = False
            If e.Button = Windows.Forms.MouseButtons.Right Then pointer.mouseDown(1) = False
            If e.Button = Windows.Forms.MouseButtons.Middle Then pointer.mouseDown(2) = False

            Dim double_click As Boolean = False

            ' Elapsed time since the previous mouse-up; the button is not compared, so a left then
            ' a right release within the interval also counts as a double click.
            Dim ts As TimeSpan = Now().Subtract(last_button_time)

            If (ts.TotalMilliseconds) < DOUBLE_CLICK_INTERVAL Then double_click = True

            ' The CLI decides what the click means and returns whether the view needs repainting.
            If CLI.clickManager(sender, e, Me, double_click) Then Me.updateView()

            ' Updated after the check so each release is compared with the one before it.
            last_button_time = Now()

        End Sub

        Friend Sub drawing_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Takes focus on every move so the view keeps receiving keyboard input.
            picBoxRef.Focus()

            ' Updates the pointer's world coordinates before the CLI, reactors and overrides read
            ' them.
            pointer.setCoordsByMouse(e, draw_transform)

            Dim needs_redraw = False
            ' An active CLI command redraws on every move, for example to follow rubber-band
            ' previews.
            If CLI.inCommand Then needs_redraw = True

            If parentProject.prState.flag_onPan = True And flagAllowPan = True Then
                ' Offset = offset at press + drag distance; pressing at x=100 with dx=50 and
                ' moving to x=130 gives dx=80.
                draw_transform.dx = delta_transform.dx + e.X - startX
                draw_transform.dy = delta_transform.dy + e.Y - startY
                needs_redraw = True
            End If

            ' Redraw flags are ORed, so any one source wanting a repaint causes a single
            ' invalidate at the end.
            If flagCheckReactors Then needs_redraw = needs_redraw Or parentProject.entities.checkReactors(pointer)

            needs_redraw = needs_redraw Or Me.drawing_ExtraActions_MouseMove(sender, e)

            Me.updateStatusBar(sender, e)

            If needs_redraw Then Me.updateView()

        End Sub

        Friend Sub drawing_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
            picBoxRef.Focus()
            gotFocus = True
        End Sub

        Friend Sub drawing_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If flagAllowZoom = True Then

                ' Zooms about the cursor: dx' = dx*k - (x*k - x) keeps the world point under the
                ' cursor fixed. With scale 1, dx 100, cursor x 200 and k 1.2: before (200-100)/1 =
                ' 100, after dx' = 120-40 = 80 and (200-80)/1.2 = 100. A zero Delta changes
                ' nothing but still repaints.
                If e.Delta > 0 Then
                    draw_transform.scale = draw_transform.scale * 1.2
                    draw_transform.dx = draw_transform.dx * 1.2 - (e.X * 1.2 - e.X)
                    draw_transform.dy = draw_transform.dy * 1.2 - (e.Y * 1.2 - e.Y)
                ElseIf e.Delta < 0 Then
                    draw_transform.scale = draw_transform.scale * 0.8
                    draw_transform.dx = draw_transform.dx * 0.8 - (e.X * 0.8 - e.X)
                    draw_transform.dy = draw_transform.dy * 0.8 - (e.Y * 0.8 - e.Y)

                End If

                ' Text sizing in the project follows the current zoom.
                parentProject.prState.textscale = draw_transform.scale

                ' Recomputes the pointer's world position because the mapping under the cursor
                ' changed.
                pointer.setCoordsByMouse(e, draw_transform)

                Me.updateView()
            End If
        End Sub

        Private Sub drawingForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
            If gotFocus Then
                If Char.IsControl(e.KeyChar) Then

                End If
            End If
        End Sub


        Private Sub drawingForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

            If gotFocus Then
                ' Any key release refreshes the CTRL state from the event's modifier flags.
                Me.flagKeyDownCTRL = e.Control

                Dim delta As Double

                ' Arrow-key pan step; it is multiplied by scale, so it moves 5 world units on
                ' screen.
                delta = 5

                Select Case e.KeyCode
                    Case Keys.PageDown '34
                        Exit Sub

                    Case Keys.PageUp '33
                        Exit Sub

                    Case Keys.End
                        Exit Sub

                    Case Keys.Home
                        Exit Sub

                    Case Keys.Space

                        Me.updateView()

                        Exit Sub

                    ' Keyboard zoom scales only the offsets, so it keeps fixed the world point at
                    ' the box's top-left corner rather than the one under the cursor.
                    Case Keys.Subtract, Keys.OemMinus

                        draw_transform.scale = draw_transform.scale * 0.8
                        draw_transform.dx = draw_transform.dx * 0.8
                        draw_transform.dy = draw_transform.dy * 0.8

                        parentProject.prState.textscale = draw_transform.scale

                        Me.updateView()

                    Case Keys.Add, Keys.Oemplus

                        draw_transform.scale = draw_transform.scale * 1.2
                        draw_transform.dx = draw_transform.dx * 1.2
                        draw_transform.dy = draw_transform.dy * 1.2

                        parentProject.prState.textscale = draw_transform.scale

                        Me.updateView()

                    Case Keys.Left

                        ' Left moves the drawing right on screen (dx grows); the other arrows
                        ' follow the same sign rule.
                        draw_transform.dx += delta * draw_transform.scale
                        Me.updateView()

                    Case Keys.Right

                        draw_transform.dx -= delta * draw_transform.scale
                        Me.updateView()

                    Case Keys.Up

                        draw_transform.dy += delta * draw_transform.scale
                        Me.updateView()

                    Case Keys.Down

                        draw_transform.dy -= delta * draw_transform.scale
                        Me.updateView()

                    Case Else
                End Select

            Else

            End If


        End Sub

        Private Sub drawing_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
            gotFocus = False
        End Sub

        Private Sub drawing_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

            If e.Control Then
                flagKeyDownCTRL = True
            Else
                flagKeyDownCTRL = False
            End If

        End Sub

        ''' <summary>
        ''' Inverse of draw_transform without rotation: X = (x - dx)/scale and Y = (dy - y)/scale,
        ''' with Y flipped back to point up. A scale of zero yields infinite or NaN coordinates.
        ''' </summary>
        Public Function translateScreenCoord(ByVal x As Integer, ByVal y As Integer) As System.Drawing.PointF
            Dim output As New System.Drawing.PointF

            output.X = (x - draw_transform.dx) / (draw_transform.scale)
            output.Y = (-y + draw_transform.dy) / (draw_transform.scale)

            Return output
        End Function

        ''' <summary>
        ''' Toggles a layer panel 220 pixels wide along the left edge of the box at the box's full
        ''' client height; closing it disposes it.
        ''' </summary>
        Friend Sub toggleLayerPanel()

            If IsNothing(Me.layersPanel) Then
                Me.layersPanel = New auxLayerPanel(Me.picBoxRef, Me.parentProject.entities.layers, 0, 0, 220, Me.picBoxRef.ClientSize.Height)
            Else
                Me.layersPanel.Dispose()
                Me.layersPanel = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Only invalidates; painting happens later through drawing_Paint.
        ''' </summary>
        Friend Sub updateView()
            picBoxRef.Invalidate()
        End Sub

        Friend Sub initCommand(ByVal cmd As Int64)
            CLI.initCommand(cmd)
        End Sub

        Friend Sub initCommandVerbose(ByVal cmd As String)
            CLI.dispatcher(cmd)
        End Sub

        ''' <summary>
        ''' Any exception from getting the bounding box or fitting it is swallowed, leaving the view
        ''' as it was.
        ''' </summary>
        Friend Sub zoomToDrawingExtends(Optional ByVal padding As Double = 0)
            Try

                Me.zoomToExtend(Me.parentProject.getDrawingBoundBox, padding)
                Me.updateView()
            Catch ex As Exception

            End Try
        End Sub

        Friend Sub zoomToExtend(ByVal extend As System.Drawing.RectangleF, Optional ByVal padding As Double = 0)

            ' An empty box in either dimension would give an infinite scale, so the view is left
            ' unchanged.
            If IsNothing(extend) Or extend.Width = 0 Or extend.Height = 0 Then Exit Sub

            Dim e_w As Double = extend.Width
            Dim e_h As Double = extend.Height
            ' Padding is added in world units to both sizes, shrinking the fit; the smaller of the
            ' two scales is used so the whole box fits.
            Dim SXTmp As Double = w_width / (e_w + padding)
            Dim SYTmp As Double = w_height / (e_h + padding)
            Dim e_cx As Double = 0
            Dim e_cy As Double = 0

            If SXTmp < SYTmp Then
                draw_transform.scale = SXTmp
            Else
                draw_transform.scale = SYTmp
            End If

            ' e_cx and e_cy are the world-unit margins that centre the box. For a 800x600 view and
            ' a box at (10,20) of 100x50: scale = min(8,12) = 8, e_cx = 0, e_cy = (75-50)/2 =
            ' 12.5, dx = -80, dy = 660, so world Y 20..70 lands on screen rows 500..100.
            e_cx = (w_width / draw_transform.scale - e_w) / 2
            e_cy = (w_height / draw_transform.scale - e_h) / 2

            draw_transform.dx = -(extend.X - e_cx) * draw_transform.scale
            ' Adds w_height because world Y is flipped: the box's lower edge (extend.Y) must map
            ' near the bottom of the box.
            draw_transform.dy = ((extend.Y - e_cy) * draw_transform.scale) + w_height

            parentProject.prState.textscale = draw_transform.scale
        End Sub

        ''' <summary>
        ''' Hook for derived views; it returns whether the move needs a repaint, ORed into
        ''' MouseMove's result.
        ''' </summary>
        Friend Overridable Function drawing_ExtraActions_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Return False ' Vraci informaci jestli se ma prekreslovat pohled nebo ne
        End Function

        ''' <summary>
        ''' Must run before any event or updateView, since those use picBoxRef; it also resets zoom
        ''' to 1 and caches the box size.
        ''' </summary>
        Friend Overridable Sub init(ByVal picBox As PictureBox)

            picBoxRef = picBox

            AddHandler picBox.MouseDown, AddressOf Me.drawing_MouseDown
            AddHandler picBox.MouseMove, AddressOf Me.drawing_MouseMove
            AddHandler picBox.MouseWheel, AddressOf Me.drawing_MouseWheel
            AddHandler picBox.MouseUp, AddressOf Me.drawing_MouseUp

            AddHandler picBox.Resize, AddressOf drawing_Resize
            AddHandler picBox.MouseEnter, AddressOf drawing_MouseEnter
            AddHandler picBox.Paint, AddressOf Me.drawing_Paint

            AddHandler picBox.MouseEnter, AddressOf Me.drawing_MouseEnter
            AddHandler picBox.MouseLeave, AddressOf Me.drawing_MouseLeave
            AddHandler picBox.PreviewKeyDown, AddressOf Me.drawing_PreviewKeyDown

            w_height = picBoxRef.Height
            w_width = picBoxRef.Width

            draw_transform.scale = 1.0

        End Sub

        ''' <summary>
        ''' Keyboard handling hangs on the host form, not the PictureBox, so KeyUp zoom and pan need
        ''' this call as well as init.
        ''' </summary>
        Friend Overridable Sub initKeyHandlers(ByVal frm As Form)

            AddHandler frm.KeyUp, AddressOf Me.drawingForm_KeyUp
            AddHandler frm.KeyPress, AddressOf Me.drawingForm_KeyPress

        End Sub

        Friend Overridable Sub contextMenuShow()
            If Not IsNothing(contextMenuMan) Then
                contextMenuMan.showContextMenu(Control.MousePosition, True)
            End If
        End Sub

        Friend Overridable Sub contextMenuHandler()

            ' The menu command is read from contextMenuMan without a null check, so this is meant
            ' for use only after a menu manager has been set; any command in this base class gives
            ' a beep.
            Dim cmd As String = contextMenuMan.getMenuCommand
            Select Case cmd
                Case "COMMAND"
                Case Else
                    Beep()
            End Select
        End Sub

        ''' <summary>
        ''' Runs after the project has been drawn with the same transform, so CLI previews appear
        ''' above the entities.
        ''' </summary>
        Friend Overridable Sub drawing_ExtraPaint(ByVal surf As Graphics)
            CLI.drawAuxObjects(surf) 'Zobrazeni objektu v definovaneho prikazu v CLI
        End Sub

        Friend Overridable Sub updateStatusBar(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            'Do not use // Need to be soft to be OVERRIDEN IN DERIVED CLASS - OK
        End Sub


    End Class


End Namespace
