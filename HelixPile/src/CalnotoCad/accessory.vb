' Holds the vertices picked so far for an interactive drawing command and draws a dashed preview
' of the shape being built, plus the mouse pointer and its snap marker. A caller feeds clicks
' through addVertex, which advances cmdStep and reports through isCompleted when the command's
' type has enough points. reset, removeVertex and repeatWithLast rewind that progress. Both draw
' methods write coordinates with y negated, and sizes meant to stay fixed on screen are divided by
' the draw scale. sPointerType turns mouse pixels into world coordinates and keeps the current
' snap point.
Namespace CalnotoCad
Class accessory
    Sub New(_type As Long)
        type = _type
    End Sub

    ''' <summary>
    ''' Appends the vertex and, unless advanceOnAdd is False, counts it as a step. Passing False
    ''' stores a point without moving the command toward completion, so cmdStep can lag behind the
    ''' list length. Returns whether the step count now meets the type's threshold.
    ''' </summary>
    Friend Function addVertex(vert As sVertexType, Optional advanceOnAdd As Boolean = True) As Boolean
        tempVertexList.Add(vert)
        If advanceOnAdd Then
            cmdStep += 1
        End If
        Return isCompleted()
    End Function

    Public Sub addVertex(pointF As PointF)
        addVertex(New sVertexType(pointF.X, pointF.Y))
    End Sub

    Public Sub addVertex(_x As Double, _y As Double)
        addVertex(New sVertexType(_x, _y))
    End Sub
    Friend Function getAccessoryType() As Long
        Return type
    End Function

    ''' <summary>
    ''' Copies the vertices into a new array with y negated to match the flipped drawing space, so
    ''' (3, 4) becomes (3, -4). An empty list yields a zero-length array because the upper bound
    ''' becomes -1.
    ''' </summary>
    Public Function getVertexListAsPointF() As PointF()

        Dim myPoint As PointF
        Dim myarray(tempVertexList.Count - 1) As PointF

        For q = 0 To tempVertexList.Count - 1
            myPoint = New PointF(tempVertexList(q).x, -tempVertexList(q).y)
            myarray(q) = myPoint
        Next
        Return myarray

    End Function

    ''' <summary>
    ''' Returns the list itself, so changes made by the caller alter this accessory's state
    ''' directly.
    ''' </summary>
    Friend Function getVertexList() As List(Of sVertexType)

        Return tempVertexList


    End Function

    Friend Function removeVertex(Optional pos As Long = -1) As Long

        Dim ipos As Long

        ' -1 selects the last vertex.
        If pos = -1 Then
            ipos = tempVertexList.Count - 1
        Else
            ipos = pos
        End If
        ' Nothing is removed once the step count is zero. An out-of-range index throws inside
        ' RemoveAt; the exception is swallowed and cmdStep stays as it was.
        If cmdStep > 0 Then
            Try
                tempVertexList.RemoveAt(ipos)
                cmdStep -= 1
            Catch ex As Exception

            End Try

        End If

        ' The remaining step count lets the caller tell whether the command has been fully
        ' rewound.
        Return cmdStep

    End Function

    Friend Function repeatWithLast() As Long


        Try
            ' Keeps only the last vertex and treats it as the first step of a new shape, so a
            ' chained command continues from where the previous one ended. With an empty list the
            ' count is -1, RemoveRange throws, and the state is left unchanged.
            tempVertexList.RemoveRange(0, tempVertexList.Count - 1)
            cmdStep = 1

        Catch ex As Exception

        End Try


    End Function


    Friend Sub reset()
        tempVertexList.Clear()
        cmdStep = 0
    End Sub

    ''' <summary>
    ''' Compares cmdStep, not the list length, with each type's required count: two for line,
    ''' rectangle, polyline, polygon and set-surface, and one for topo point, circle and
    ''' set-pointer. A type not listed never completes.
    ''' </summary>
    Friend Overridable Function isCompleted() As Boolean
        Dim completed As Boolean = False
        Select Case type
            Case sAccessoryType.sCommandTypeLine
                If cmdStep < 2 Then

                Else
                    completed = True
                End If
            Case sAccessoryType.sCommandTypeTopoPoint
                If cmdStep < 1 Then

                Else
                    completed = True
                End If

            Case sAccessoryType.sCommandTypeRectangle
                If cmdStep < 2 Then

                Else
                    completed = True
                End If

            Case sAccessoryType.sCommandTypeCircle
                If cmdStep < 1 Then

                Else
                    completed = True
                End If

            Case sAccessoryType.sCommandTypePolyline
                If cmdStep < 2 Then

                Else
                    completed = True
                End If

            Case sAccessoryType.sCommandTypePolygon
                If cmdStep < 2 Then

                Else
                    completed = True
                End If
            Case sAccessoryType.sCommandType_SetSurface
                If cmdStep < 2 Then

                Else
                    completed = True
                End If

            Case sAccessoryType.sCommandType_SetPointer
                If cmdStep >= 1 Then
                    completed = True
                End If
        End Select

        Return completed
    End Function

    Friend Sub draw(surf As Graphics, state As baseclassDrawingUI)
        Dim pointerVert As sVertexType
        pointerVert = New sVertexType(state.pointer.X, state.pointer.Y)


        ' A width of 0 draws the thinnest line whatever the transform.
        Dim drawPen As Pen = New Pen(Brushes.DarkCyan, 0)
        drawPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        drawPen.DashPattern = {5 / state.draw_transform.scale, 5 / state.draw_transform.scale}

        ' In the cases wrapped in Try, a missing vertex throws on the index and is swallowed, so
        ' that part of the preview is skipped for this frame.
        Select Case type
            Case sAccessoryType.sCommandTypeLine
                Try
                    surf.DrawLines(drawPen, New PointF() {tempVertexList(0).convert2screenPointF(), pointerVert.convert2screenPointF()})
                Catch ex As Exception

                End Try

            Case sAccessoryType.sCommandTypeRectangle
                ' The rubber-band rectangle is shown only between the first and second click.
                Select Case cmdStep
                    Case 1
                        ' The first corner and the pointer are normalised to a lower-left corner
                        ' plus a size. Corner (2, 3) and pointer (5, 1) give minx 2, miny 1, dx 3,
                        ' dy 2. The rectangle is then placed at (2, -3), so after the flip it
                        ' spans world y 1 to 3.
                        Dim minx = Math.Min(tempVertexList(0).x, pointerVert.x)
                        Dim miny = Math.Min(tempVertexList(0).y, pointerVert.y)
                        Dim dx = Math.Abs(pointerVert.x - tempVertexList(0).x)
                        Dim dy = Math.Abs(tempVertexList(0).y - pointerVert.y)

                        Try
                            surf.DrawRectangles(drawPen, {New RectangleF(minx, -miny - dy, dx, dy)})
                        Catch e As Exception

                        End Try
                End Select
            Case sAccessoryType.sCommandTypeCircle

                ' Previews a box of the stored size whose lower-left corner sits at the pointer.
                ' With pointer (4, 6) and size (2, 1), the box is drawn at (4, -7).
                Dim minx = pointerVert.x
                Dim miny = pointerVert.y
                Dim dx = size.x
                Dim dy = size.y

                Try
                    surf.DrawRectangles(drawPen, {New RectangleF(minx, -miny - dy, dx, dy)})
                Catch e As Exception

                End Try

            Case sAccessoryType.sCommandTypePolyline

                ' Segments already placed are drawn only when there are at least two points. A
                ' rubber-band segment then runs from the last vertex to the pointer.
                Dim pts = getVertexListAsPointF()

                If pts.Length > 1 Then

                    surf.DrawLines(drawPen, pts)
                End If
                Try
                    surf.DrawLine(drawPen, tempVertexList(tempVertexList.Count - 1).convert2screenPointF(), pointerVert.convert2screenPointF())
                Catch ex As Exception

                End Try

            Case sAccessoryType.sCommandTypePolygon

                Try
                    ' The preview circle is centred on the first vertex, with the distance to the
                    ' pointer as its radius.
                    Dim radius = tempVertexList(0).distanceToVertex(pointerVert)
                    surf.DrawEllipse(drawPen, New RectangleF(tempVertexList(0).x - radius, -tempVertexList(0).y - radius, 2 * radius, 2 * radius))
                Catch e As Exception

                End Try

            Case sAccessoryType.sCommandType_SetSurface

                Try
                    surf.DrawLines(drawPen, New PointF() {tempVertexList(0).convert2screenPointF(), pointerVert.convert2screenPointF()})
                    ' The marker circle size is not divided by the scale, so its on-screen size
                    ' changes with zoom.
                    surf.DrawEllipse(drawPen, New RectangleF(pointerVert.x - 2.5, -pointerVert.y - 2.5, 5, 5))
                Catch e As Exception

                End Try
        End Select
        drawPen.Dispose()

    End Sub

    Friend type As Long

    Friend tempVertexList As New List(Of sVertexType)
    ''' <summary>
    ''' Box size used by the circle preview.
    ''' </summary>
    Friend size As New sVertexType
    Friend offset As New sVertexType
    ''' <summary>
    ''' Counts the vertex additions that advance the command. isCompleted and the rectangle preview
    ''' key off this rather than the list length.
    ''' </summary>
    Friend cmdStep As Integer = 0

    Friend name As String

End Class

Public Class sPointerType
    Friend screenX As Integer
    Friend screenY As Integer
    Friend X As Double
    Friend Y As Double
    Private mouseArgs As MouseEventArgs
    Private transform As New sTransform
    ''' <summary>
    ''' Set by setSnapPoint. When True, clicks use snapX and snapY instead of the raw pointer
    ''' position.
    ''' </summary>
    Friend snapped As Boolean
    Friend snapX As Double
    Friend snapY As Double
    ''' <summary>
    ''' Holds an sSnapType value that selects the marker drawn at the snap point. pointerType holds
    ''' an sPointerWidget value.
    ''' </summary>
    Friend snapType As Integer
    Friend pointerType As Integer
    Structure sPointerWidget
        Const OFF = 0
        Const NORMAL = 1
        Const CROSS = 2
        Const PICKBOX = 3
    End Structure
    Structure sSnapType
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
    Friend mouseDown(2) As Boolean

    ''' <summary>
    ''' Converts pixels to world coordinates by removing the offset and dividing by the scale, with
    ''' y flipped so it increases upward. With dx 100, dy 200 and scale 2, pixel (150, 100) becomes
    ''' (25, 50). The transform is kept for sizing the widgets in draw.
    ''' </summary>
    Friend Sub setCoordsByMouse(e As MouseEventArgs, ByRef draw_transform As sTransform)
        mouseArgs = e
        screenX = e.X
        screenY = e.Y
        transform = draw_transform
        X = (screenX - draw_transform.dx) / draw_transform.scale
        Y = (-screenY + draw_transform.dy) / (draw_transform.scale)

    End Sub

    ''' <summary>
    ''' Passing Nothing clears the snap. Otherwise the point's coordinates become the snap target.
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

    ''' <summary>
    ''' Widget sizes are divided by the stored scale, so the cross arms and the pickbox keep a fixed
    ''' size relative to the zoom. Snap markers are drawn only while snapped, and OFF or unlisted
    ''' snap types draw nothing.
    ''' </summary>
    Friend Sub draw(surf As Graphics)
        Select Case pointerType
            Case sPointerWidget.CROSS
                Dim pn As Pen = New Pen(Brushes.Wheat, 0)
                Dim L = 50 / transform.scale
                surf.DrawLine(pn, New PointF(X - L, -Y), New PointF(X + L, -Y))
                surf.DrawLine(pn, New PointF(X, -Y - L), New PointF(X, -Y + L))
                pn.Dispose()
            Case sPointerWidget.PICKBOX
                Dim pn As Pen = New Pen(Brushes.Cyan, 1 / transform.scale)
                Dim L = 17 / transform.scale
                surf.DrawRectangles(pn, {New RectangleF(X - L / 2, -Y - L / 2, L, L)})
                pn.Dispose()
        End Select

        If snapped Then
            Select Case snapType
                Case sSnapType.OFF
                Case sSnapType.ENDPOINT
                    Dim pn As Pen = New Pen(Brushes.Blue, 2 / transform.scale)
                    Dim L = 15 / transform.scale
                    Try
                        surf.DrawRectangles(pn, {New RectangleF(snapX - L / 2, -snapY - L / 2, L, L)})
                    Catch ex As Exception

                    End Try
                    pn.Dispose()

                Case sSnapType.POINT
                    Dim pn As Pen = New Pen(Brushes.Blue, 2 / transform.scale)
                    Dim L = 5 / transform.scale
                    Try
                        surf.DrawEllipse(pn, New RectangleF(snapX - L, -snapY - L, 2 * L, 2 * L))
                    Catch ex As Exception

                    End Try
                    pn.Dispose()
                Case sSnapType.INCLINOMETER
                    Dim pn As Pen = New Pen(Brushes.Blue, 2 / transform.scale)

                    Dim L = 15 / transform.scale

                    Try
                        ' The inclinometer marker uses fixed sizes that are not divided by the
                        ' scale.
                        surf.DrawEllipse(pn, New RectangleF(snapX - 2, -snapY - 2, 4, 4))
                        surf.DrawEllipse(pn, New RectangleF(snapX - 2.5, -snapY - 2.5, 5, 5))

                    Catch ex As Exception

                    End Try
                    pn.Dispose()
                Case Else
            End Select
        End If

    End Sub
End Class

End Namespace
