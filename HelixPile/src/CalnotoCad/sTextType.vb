' A single text string at an insertion point, with height, rotation in degrees and an alignment
' code. draw saves the Graphics transform and moves the origin to the insertion point with y
' negated. It rotates for a nonzero rotation, shifts the string by its measured width according to
' alignment, draws it, and then restores the transform. move and rotateDeg change the insertion
' point and rotation and clear the cached box.
Namespace CalnotoCad
    Public Class sTextType
        Inherits sEntityGeneric
        Friend text As String
        Friend insertP As sVertexType
        Friend rotation As Single 'in degrees
        Friend ht As Single
        Friend alignment As Integer

        ''' <summary>
        ''' Any other alignment value leaves dx at 0, so the text starts at the insertion point.
        ''' </summary>
        Friend Const ALIGN_BOTTOM_CENTER As Integer = 10
        Friend Const ALIGN_BOTTOM_RIGHT As Integer = 11

        Public Sub New()
            MyBase.New("0", "ByLayer")
            insertP = New sVertexType
            ht = 1
            text = "_text"
            rotation = 0
        End Sub
        Public Sub New(ByVal _text As String, ByVal _X As Double, ByVal _Y As Double, ByVal _ht As Single, ByVal _rotation As Single,
                                     Optional ByVal _layer As String = "0",
                         Optional _color As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            insertP = New sVertexType
            text = _text
            ht = _ht
            rotation = _rotation
            ' The base constructor's "0" and "ByLayer" are replaced here by the given layer and
            ' color.
            Me.layer = _layer
            Me.color = _color
            insertP.x = _X
            insertP.y = _Y

        End Sub

        Public Overrides Function getBoundBox() As System.Drawing.RectangleF

            If boundBox = Nothing Then boundBox = New RectangleF(insertP.x, insertP.y, 0, 0)
            Return boundBox

        End Function

        Friend Overrides Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean


            ' Only the insertion point is tested against the visible region, so text whose
            ' insertion point is off screen is skipped even if part of it would show.
            If surf.IsVisible(CSng(insertP.x), CSng(-insertP.y)) Then
                Dim oldtransform As System.Drawing.Drawing2D.Matrix = surf.Transform
                Dim brush1 As SolidBrush
                Dim font1 As Font = caller.getFont(ht * 1.0F)
                surf.TranslateTransform(insertP.x, -insertP.y)
                If rotation <> 0 Then
                    ' Rotation is counterclockwise in y-up units, while screen y runs downward, so
                    ' the angle is negated.
                    surf.RotateTransform(-Val(rotation))
                End If
                brush1 = caller.getBrushFromColor(color, layer, 255)

                Dim sz As SizeF = surf.MeasureString(text, font1, New PointF(0, 0), StringFormat.GenericTypographic)

                Dim dx As Single = 0
                If alignment = ALIGN_BOTTOM_CENTER Then
                    dx = -sz.Width / 2
                ElseIf alignment = ALIGN_BOTTOM_RIGHT Then
                    ' Shifts left by the full measured width plus a tenth of it, for a width of 20
                    ' this is -22.
                    dx = -sz.Width * 1.1
                End If

                Try
                    ' The y of -0.815 times the measured height lifts the string above the
                    ' translated origin.
                    surf.DrawString(text, font1, brush1, dx, -sz.Height * 0.815)
                Catch ex As Exception

                End Try
                ' Restoring the saved transform keeps the translation and rotation from affecting
                ' entities drawn afterwards.
                surf.Transform = oldtransform
            End If

        End Function
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            boundBox = Nothing
            insertP.x += dx
            insertP.y += dy
            insertP.z += dz
        End Sub

        Friend Overrides Sub rotateDeg(angleDeg As Double)
            boundBox = Nothing
            insertP.rotateDeg(angleDeg)
            ' Subtracting angleDeg from rotation matches the angle handling in rotateDeg of
            ' sArcType.
            rotation -= angleDeg
        End Sub

    End Class
End Namespace
