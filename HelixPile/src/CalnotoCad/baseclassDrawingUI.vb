' Turns mouse and keyboard events on a PictureBox into panning, zooming and command input for a
' drawing held by a baseClassProject. init wires the PictureBox handlers and initKeyHandlers wires
' the form's key handlers, and input is only handled after both. draw_transform (scale plus dx, dy
' offsets in pixels) is the screen mapping. drawing_Paint applies it, translateScreenCoord inverts
' it with Y flipped, and the pan, wheel, key and fit handlers rewrite it and call updateView.
' Clicks and pointer state are passed on to the CLI object.
Imports System.Windows.Forms
Imports System.Drawing

Namespace CalnotoCad
Public MustInherit Class baseclassDrawingUI
    ''' <summary>
    ''' Milliseconds allowed between two button releases for drawing_MouseUp to report a double
    ''' click.
    ''' </summary>
    Friend Const DOUBLE_CLICK_INTERVAL As Long = 400
    Friend name As String
    Friend parentProject As baseClassProject
    Friend draw_transform As New sTransform
    ''' <summary>
    ''' Snapshot of dx and dy taken at mouse down. Panning adds the total drag distance to it, so
    ''' offsets do not pile up across move events.
    ''' </summary>
    Friend delta_transform As New sTransform
    Friend last_button_time As Date
    Friend startX, startY As Integer
    Friend pointer As New sPointerType
    ''' <summary>
    ''' Picture box size in pixels, refreshed on Resize. zoomToExtend and getCurrentViewport depend
    ''' on it.
    ''' </summary>
    Friend w_width, w_height As Integer
    Friend picBoxRef As PictureBox
    Friend contextMenuMan As classContextMenuManager
    Friend layersPanel As auxLayerPanel
    Friend gotFocus = False ' no fui focuseado
    Friend flagKeyDownCTRL As Boolean = False 'marcador de CTRL
    Friend flagAllowPan As Boolean = True
    Friend flagAllowZoom As Boolean = True
    Friend flagCheckReactors As Boolean = True
    Friend CLI As baseClassCLI

    Public Sub New()

    End Sub

    Public Sub New(pr As baseClassProject, _name As String)
        parentProject = pr
        name = _name
        CLI = New baseClassCLI(pr, Me)
    End Sub

    Friend Sub drawing_Paint(sender As Object, e As PaintEventArgs)
        Dim parametros As New System.Drawing.Drawing2D.Matrix
        ' Appended operations apply in order: a point is rotated about the pointer's screen
        ' position, then scaled, then shifted by dx and dy.
        parametros.RotateAt(draw_transform.rot, New Point(pointer.screenX, pointer.screenY), System.Drawing.Drawing2D.MatrixOrder.Append)
        parametros.Scale(draw_transform.scale, draw_transform.scale, System.Drawing.Drawing2D.MatrixOrder.Append)
        parametros.Translate(draw_transform.dx, draw_transform.dy, System.Drawing.Drawing2D.MatrixOrder.Append)
        e.Graphics.Transform = parametros

        parentProject.draw(e.Graphics)

        ' Extra painting runs after the project, so the CLI's auxiliary objects sit on top of the
        ' drawing.
        drawing_ExtraPaint(e.Graphics)
    End Sub

    Private Sub drawing_Resize(sender As Object, e As EventArgs)
        w_height = picBoxRef.Height
        w_width = picBoxRef.Width
    End Sub

    Friend Sub drawing_MouseDown(sender As Object, e As MouseEventArgs)
        startX = e.X
        startY = e.Y

        delta_transform.dx = draw_transform.dx
        delta_transform.dy = draw_transform.dy

        If e.Button = Windows.Forms.MouseButtons.Left Then
            pointer.mouseDown(0) = True
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            pointer.mouseDown(1) = True
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            pointer.mouseDown(2) = True
        End If

        ' And binds tighter than Or, so panning starts on the middle button, or on the left button
        ' while CTRL is flagged.
        If e.Button = Windows.Forms.MouseButtons.Middle Or e.Button = Windows.Forms.MouseButtons.Left And flagKeyDownCTRL Then parentProject.prState.flag_onPan = True

        If flagCheckReactors Then
            If parentProject.entities.checkReactors(pointer) Then updateView()
        End If

    End Sub

    Friend Sub drawing_MouseUp(sender As Object, e As MouseEventArgs)

        ' detiene el paneo
        If parentProject.prState.flag_onPan Then
            parentProject.prState.flag_onPan = False
            updateView
        End If

        If e.Button = Windows.Forms.MouseButtons.Left Then
            pointer.mouseDown(0) = False
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            pointer.mouseDown(1) = False
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            pointer.mouseDown(2) = False
        End If
        Dim ifDoubleClick As Boolean = False
        ' last_button_time is set only after clickManager, so this measures from the previous
        ' release of any button. The first release compares against the default Date and never
        ' counts as a double click.
        Dim td As TimeSpan = Now.Subtract(last_button_time)
        If td.TotalMilliseconds < DOUBLE_CLICK_INTERVAL Then
            ifDoubleClick = True
        End If


        'detecta si es double click o si se debe usar un criterio temporal:

        If CLI.clickManager(sender, e, Me, ifDoubleClick) Then
            updateView
        End If

        last_button_time = Now
    End Sub

    Friend Sub drawing_MouseMove(sender As Object, e As MouseEventArgs)
        'To delete the dummy line at clicking over buttons outside the drawing area
        picBoxRef.Focus()

        ' Pointer coordinates are refreshed before any check, so the CLI and the reactors see the
        ' current position.
        pointer.setCoordsByMouse(e, draw_transform)

        Dim flagrender As Boolean = False

        If CLI.inCommand Then flagrender = True
        
        'PAN
        If parentProject.prState.flag_onPan And flagAllowPan Then
            ' The offset is the stored one plus the total drag. A drag from x 50 to x 80 with
            ' stored dx 10 gives dx 40, however many move events came in between.
            draw_transform.dx = delta_transform.dx + e.X - startX
            draw_transform.dy = delta_transform.dy + e.Y - startY
            flagrender = True
        End If
        
        'check if mouse hover reactors
        If flagCheckReactors Then
            flagrender = flagrender Or parentProject.entities.checkReactors(pointer)
        End If
        

        flagrender = flagrender Or drawing_ExtraActions_MouseMove(sender, e)

        updateStatusBar(sender, e)
        
        ' One invalidate covers command previews, panning, reactor hover and subclass actions.
        If flagrender Then
            updateView
        End If
    End Sub

    Friend Sub drawing_MouseEnter(sender As Object, e As EventArgs)
        picBoxRef.Focus()
        gotFocus = True
    End Sub

    Friend Sub drawing_MouseWheel(sender As Object, e As MouseEventArgs)
        If flagAllowZoom Then
            If e.Delta > 0 Then
                ' Scaling dx by the same factor and subtracting the cursor's own shift keeps the
                ' drawing point under the cursor fixed. With scale 1, dx 0 and cursor x 100, dx
                ' becomes -20, and drawing x 100 maps to 100 * 1.2 - 20 = 100.
                draw_transform.scale = draw_transform.scale * 1.2
                draw_transform.dx = draw_transform.dx * 1.2 - (e.X * 1.2 - e.X)
                draw_transform.dy = draw_transform.dy * 1.2 - (e.Y * 1.2 - e.Y)
            ElseIf e.Delta < 0 Then
                draw_transform.scale = draw_transform.scale * 0.8
                draw_transform.dx = draw_transform.dx * 0.8 - (e.X * 0.8 - e.X)
                draw_transform.dy = draw_transform.dy * 0.8 - (e.Y * 0.8 - e.Y)
            End If

            ' prState.textscale is kept equal to scale after every zoom path: wheel, keys and
            ' zoomToExtend.
            parentProject.prState.textscale = draw_transform.scale
            pointer.setCoordsByMouse(e, draw_transform)

            updateView
        End If
    End Sub

    Private Sub drawingForm_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' Keys are ignored unless the mouse is over the picture box, because gotFocus is set on
        ' MouseEnter and cleared on MouseLeave.
        If Not gotFocus Then Exit Sub

        If Not Char.IsControl(e.KeyChar) Then
        End If
    End Sub

    Private Sub drawingForm_KeyUp(sender As Object, e As KeyEventArgs)
        If Not gotFocus Then Exit Sub

        ' This is refreshed on every key release, so releasing CTRL clears the flag that enables
        ' left-button panning.
        flagKeyDownCTRL = e.Control

        ' Arrow keys shift by step0 * scale pixels. That is 5 drawing units at any zoom, because
        ' translateScreenCoord divides by scale.
        Dim step0 As Double = 5
        Select Case e.KeyCode
            Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home
            Case Keys.Space
                updateView
            Case Keys.Oemplus, Keys.Add
                ' Unlike the wheel, the keys scale dx and dy about the screen's top-left corner,
                ' so dx 100 becomes 120.
                draw_transform.scale = draw_transform.scale * 1.2
                draw_transform.dx = draw_transform.dx * 1.2
                draw_transform.dy = draw_transform.dy * 1.2
                parentProject.prState.textscale = draw_transform.scale
                updateView
            Case Keys.OemMinus, Keys.Subtract
                draw_transform.scale = draw_transform.scale * 0.8
                draw_transform.dx = draw_transform.dx * 0.8
                draw_transform.dy = draw_transform.dy * 0.8
                parentProject.prState.textscale = draw_transform.scale
                updateView
            Case Keys.Left
                ' Left raises dx, which moves the drawing right on screen. Up raises dy, which
                ' moves it down.
                draw_transform.dx += step0 * draw_transform.scale
                updateView
            Case Keys.Right
                draw_transform.dx -= step0 * draw_transform.scale
                updateView
            Case Keys.Up
                draw_transform.dy += step0 * draw_transform.scale
                updateView
            Case Keys.Down
                draw_transform.dy -= step0 * draw_transform.scale
                updateView
        End Select

    End Sub

    Private Sub drawing_MouseLeave(sender As Object, e As EventArgs)
        gotFocus = False
    End Sub

    Private Sub drawing_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        If e.Control Then
            flagKeyDownCTRL = True
        Else
            flagKeyDownCTRL = False
        End If
    End Sub

    Public Function translateScreenCoord(x As Integer, y As Integer) As PointF
        Dim pp0 As New PointF
        pp0.X = (x - draw_transform.dx) / draw_transform.scale
        ' Screen y grows downward, so drawing Y = (dy - y) / scale. With dy 200 and scale 2,
        ' screen y 200 gives Y 0, and screen y 0 gives Y 100.
        pp0.Y = (-y + draw_transform.dy) / draw_transform.scale
        Return pp0
    End Function

    Friend Sub toggleLayerPanel()
        If IsNothing(layersPanel) Then
            ' The first call creates a panel 220 pixels wide at the left edge, spanning the client
            ' height. The next call disposes it, so calls alternate.
            layersPanel = New auxLayerPanel(picBoxRef, parentProject.entities.layers, 0, 0, 220, picBoxRef.ClientSize.Height)
        Else
            layersPanel.Dispose()
            layersPanel = Nothing
        End If
    End Sub

    Friend Sub updateView()
        ' Invalidate only queues a repaint. The drawing itself happens later in drawing_Paint.
        picBoxRef.Invalidate()
    End Sub

    Friend Sub initCommand(cmd As Long)
        CLI.initCommand(cmd)
    End Sub

    Friend Sub initCommandVerbose(cmd As String)
        CLI.dispatcher(cmd)
    End Sub

    Friend Sub zoomToDrawingExtends(Optional padding As Double = 0)
        Try
            ' Exceptions from fitting are swallowed, and then no repaint is requested.
            zoomToExtend(parentProject.getDrawingBoundBox, padding)
            updateView
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub zoomToExtend(extend As RectangleF, Optional padding As Double = 0)
        ' An extent with zero width or height leaves the transform untouched.
        If IsNothing(extend) Or extend.Width = 0 Or extend.Height = 0 Then Exit Sub
        Dim Ax, Ay As Double
        Dim ww = extend.Width
        Dim hh = extend.Height
        Ax = w_width / (ww + padding)
        Ay = w_height / (hh + padding)

        Dim tempx = 0.0 'temp que compensara en el eje perpendicular a pantalla
        Dim tempy = 0.0 'temp que compensara en el eje perpendicular a pantalla
        ' The smaller factor makes both axes fit, and padding is in drawing units added to each
        ' size. For a 400 by 200 pixel box and a 100 by 100 extent at (0, 0): Ax is 4, Ay is 2,
        ' scale is 2, tempx is 50 and tempy is 0, so dx is 100 and dy is 200, which centres the
        ' extent horizontally.
        If Ax < Ay Then
            draw_transform.scale = Ax
        Else
            draw_transform.scale = Ay
        End If
        tempx = (w_width / draw_transform.scale - ww) / 2
        tempy = (w_height / draw_transform.scale - hh) / 2
        draw_transform.dx = -(extend.X - tempx) * draw_transform.scale
        ' Adding w_height maps drawing Y = extend.Y - tempy onto the bottom pixel row, matching
        ' translateScreenCoord's flipped Y.
        draw_transform.dy = (extend.Y - tempy) * draw_transform.scale + w_height

        parentProject.prState.textscale = draw_transform.scale
    End Sub

    ''' <summary>
    ''' Subclasses return True to ask drawing_MouseMove for a repaint.
    ''' </summary>
    Friend Overridable Function drawing_ExtraActions_MouseMove(sender As Object, e As MouseEventArgs)
        Return False
    End Function

    Friend Overridable Sub init(picBox As PictureBox)

        picBoxRef = picBox

        AddHandler picBox.MouseDown, AddressOf drawing_MouseDown
        AddHandler picBox.MouseMove, AddressOf drawing_MouseMove
        AddHandler picBox.MouseWheel, AddressOf drawing_MouseWheel
        AddHandler picBox.MouseUp, AddressOf drawing_MouseUp
        AddHandler picBox.Resize, AddressOf drawing_Resize
        AddHandler picBox.MouseEnter, AddressOf drawing_MouseEnter

        AddHandler picBox.Paint, AddressOf drawing_Paint
        AddHandler picBox.MouseEnter, AddressOf drawing_MouseEnter
        AddHandler picBox.MouseLeave, AddressOf drawing_MouseLeave
        AddHandler picBox.PreviewKeyDown, AddressOf drawing_PreviewKeyDown
        ' The size is read here because Resize only fires on later size changes. A scale of 1 maps
        ' one drawing unit to one pixel.
        w_height = picBoxRef.Height
        w_width = picBoxRef.Width
        draw_transform.scale = 1
    End Sub
    Friend Overridable Sub initKeyHandlers(frm As Form)
        AddHandler frm.KeyUp, AddressOf drawingForm_KeyUp
        AddHandler frm.KeyPress, AddressOf drawingForm_KeyPress
    End Sub
    Friend Overridable Sub contextMenuShow()
        ' Does nothing until a contextMenuMan has been assigned.
        If Not IsNothing(contextMenuMan) Then contextMenuMan.showContextMenu(Control.MousePosition, True)
    End Sub
    Friend Overridable Sub contextMenuHandler()
        Dim menuComm As String
        menuComm = contextMenuMan.getMenuCommand
        ' Only "COMMAND" passes silently. Any other menu result beeps.
        Select Case menuComm
            Case "COMMAND"
            Case Else
                Beep()
        End Select
    End Sub
    Friend Overridable Sub drawing_ExtraPaint(surf As Graphics)
        ' Receives the Graphics already transformed by drawing_Paint. An override that skips this
        ' base call loses the CLI's auxiliary drawing.
        CLI.drawAuxObjects(surf)
    End Sub
    Friend Overridable Sub updateStatusBar(sender As Object, e As MouseEventArgs)

    End Sub

End Class
End Namespace

'DISPLAY / GUI
