' Holds the mouse pointer's state for a drawing view: its screen position, its world position
' derived from the view transform, which buttons are pressed and any snapped point.
' setCoordsByMouse must be called before draw, because draw sizes its markers by the scale of the
' transform stored there. draw paints the cursor widget selected by pointerType and then a mark
' for the snapped point selected by snapType, all in world coordinates with Y negated to match the
' view's flipped axis.
Imports HelixPile.CalnotoCad

Namespace calnotoCad

    Public Class sPointerType

        Friend screenX As Integer
        Friend screenY As Integer

        ''' <summary>
        ''' World coordinates computed from screen position; Y points up, so drawing uses -Y.
        ''' </summary>
        Friend X As Double
        Friend Y As Double

        Private mouseArgs As System.Windows.Forms.MouseEventArgs
        ''' <summary>
        ''' Transform last passed to setCoordsByMouse; draw divides pixel sizes by its scale so
        ''' markers keep a fixed size on screen.
        ''' </summary>
        Private transform As sTransform = New sTransform

        ''' <summary>
        ''' When true, snapX and snapY hold the snapped world point that draw marks.
        ''' </summary>
        Friend snapped As Boolean
        Friend snapX As Double
        Friend snapY As Double
        Friend snapType As Integer
        Friend pointerType As Integer

        ''' <summary>
        ''' Three entries, indexed 0 = left, 1 = right, 2 = middle button, as set by the view's
        ''' mouse handlers.
        ''' </summary>
        Friend mouseDown(2) As Boolean

        Public Structure sSnapType
            Const OFF = 0
            Const POINT = 1
            Const ENDPOINT = 3
            Const PERPENTICULAR = 4
            Const NEAREST = 5
            Const ALL = 100

            Const TOPOPOINT = 101
            Const INCLINOMETER = 102
            Const SNAPTABLE = 255

        End Structure

        Public Structure sPointerWidget
            Const OFF = 0
            Const NORMAL = 1
            Const CROSS = 2
            Const PICKBOX = 3
        End Structure

        Friend Sub setCoordsByMouse(e As System.Windows.Forms.MouseEventArgs, ByRef draw_transform As sTransform)

            mouseArgs = e

            screenX = e.X
            screenY = e.Y

            transform = draw_transform

            ' Same inversion as the view's translateScreenCoord: X = (x - dx)/scale, Y = (dy -
            ' y)/scale; with dx 0, dy 600, scale 2, screen (100,200) gives world (50,200).
            X = (screenX - draw_transform.dx) / (draw_transform.scale)
            Y = (-screenY + draw_transform.dy) / (draw_transform.scale)

        End Sub

        ''' <summary>
        ''' Passing Nothing clears the snap, so draw then shows no snap mark.
        ''' </summary>
        Friend Sub setSnapPoint(pt As sVertexType)
            If Not IsNothing(pt) Then
                snapped = True
                snapX = pt.x
                snapY = pt.y
            Else
                snapped = False
            End If

        End Sub

        Friend Sub draw(surf As System.Drawing.Graphics)

            Select Case pointerType
                Case sPointerWidget.CROSS
                    ' A zero-width GDI+ pen always draws one pixel wide, whatever the transform's
                    ' scale.
                    Dim pen As System.Drawing.Pen = New System.Drawing.Pen(Brushes.Wheat, 0)
                    ' Half-length of each cross arm: 50 pixels expressed in world units.
                    Dim d As Double = 50 / transform.scale

                    surf.DrawLine(pen, New System.Drawing.PointF(X - d, -Y), New System.Drawing.PointF(X + d, -Y))
                    surf.DrawLine(pen, New System.Drawing.PointF(X, -Y - d), New System.Drawing.PointF(X, -Y + d))
                    pen.Dispose()

                Case sPointerWidget.PICKBOX
                    Dim pen As System.Drawing.Pen = New System.Drawing.Pen(Brushes.Cyan, 1 / transform.scale)
                    ' 17-pixel pick box centred on the pointer, with a 1-pixel outline.
                    Dim d As Double = 17 / transform.scale

                    surf.DrawRectangles(pen, {New System.Drawing.RectangleF(X - d / 2, -Y - d / 2, d, d)})
                    pen.Dispose()

            End Select

            If snapped Then
                Select Case snapType

                    ' OFF and snap type 2 end the method without drawing a snap mark.
                    Case sSnapType.OFF
                        Return

                    Case 2
                        Return

                    Case sSnapType.ENDPOINT
                        Dim pen As System.Drawing.Pen = New System.Drawing.Pen(Brushes.Blue, 2 / transform.scale)
                        ' Endpoint mark: a 15-pixel square with a 2-pixel outline centred on the
                        ' snap point.
                        Dim d As Double = 15 / transform.scale
                        Try ' Pro benevolnost ... objekt musi byt zobraziteln a ne ztracit signifikantni pocet bodu
                            surf.DrawRectangles(pen, {New System.Drawing.RectangleF(snapX - d / 2, -snapY - d / 2, d, d)})
                        Catch ex As Exception
                        End Try
                        pen.Dispose()
                        Return

                    Case sSnapType.POINT
                        Dim pen As System.Drawing.Pen = New System.Drawing.Pen(Brushes.Blue, 2 / transform.scale)
                        ' Point mark: a circle of 5-pixel radius.
                        Dim d As Double = 5 / transform.scale
                        Try ' Pro benevolnost ... objekt musi byt zobraziteln a ne ztracit signifikantni pocet bodu
                            surf.DrawEllipse(pen, New RectangleF(snapX - d, -snapY - d, d * 2, d * 2))

                        Catch ex As Exception

                        End Try
                        pen.Dispose()
                        Return

                    Case sSnapType.INCLINOMETER
                        Dim pen As System.Drawing.Pen = New System.Drawing.Pen(Brushes.Blue, 2 / transform.scale)
                        Dim d As Double = 15 / transform.scale
                        Try ' Pro benevolnost ... objekt musi byt zobraziteln a ne ztracit signifikantni pocet bodu
                            ' Unlike the other marks these circle sizes are in world units, so
                            ' they grow and shrink with the zoom.
                            surf.DrawEllipse(pen, New RectangleF(snapX - 2, -snapY - 2, 4, 4))
                            surf.DrawEllipse(pen, New RectangleF(snapX - 2.5, -snapY - 2.5, 5, 5))

                        Catch ex As Exception

                        End Try
                        pen.Dispose()
                End Select


            End If

        End Sub

    End Class

End Namespace
