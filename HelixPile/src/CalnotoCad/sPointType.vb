' A single-position point entity that draws as a small X and can be found through
' searchableByPosition. The bounding box is zero-sized at the position and is cached. move and
' rotateDeg reset it to Nothing so the next getBoundBox builds it again.
Namespace CalnotoCad
    Public Class sPointType
        Inherits sEntityGeneric
        Implements searchableByPosition
        Friend position As sVertexType

        Public Sub New()
            MyBase.New("0", "ByLayer")
            position = New sVertexType

        End Sub

        Public Overrides Function getBoundBox() As System.Drawing.RectangleF

            If boundBox = Nothing Then boundBox = New RectangleF(position.x, position.y, 0, 0)
            Return boundBox
        End Function

        Friend Overrides Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean

            Try
                ' Half-length of each arm of the X. It is a fixed offset from the position, not
                ' multiplied by scale, which only reaches the pen.
                Dim r1 As Double = 0.1
                Dim p1 As Pen = caller.getPenFromAttributes(Me, scale) 'pen=ปากกา

                ' One diagonal runs from offset (+0.1,+0.1) to (-0.1,-0.1), the other from
                ' (+0.1,-0.1) to (-0.1,+0.1).
                surf.DrawLine(p1, position.convert2offsetScreenPointF(r1, r1), position.convert2offsetScreenPointF(-r1, -r1))
                surf.DrawLine(p1, position.convert2offsetScreenPointF(r1, -r1), position.convert2offsetScreenPointF(-r1, r1))
                Return True
            Catch ex As Exception
                Return False

            End Try


        End Function

        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            position.x += dx
            position.y += dy
            position.z += dz
            ' Clearing the cache makes getBoundBox rebuild it at the new position.
            boundBox = Nothing
        End Sub

        Friend Overrides Sub rotateDeg(angleDeg As Double)
            position.rotateDeg(angleDeg)
            boundBox = Nothing
        End Sub

        Public Function getPosition() As sVertexType Implements searchableByPosition.getPosition
            Return position
        End Function

    End Class
End Namespace
