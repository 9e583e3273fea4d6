' Base for drawing entities: it holds the layer, color, line type and weight attributes plus a
' cached bound box. draw, move and rotateDeg are empty here, for subclasses to override.
' drawBoundBox, isInBounds and the vertex move overload call these overridable members, so they
' act on each subclass's own geometry.
Option Explicit On
Namespace CalnotoCad
Public Class sEntityGeneric

    Public Property layer() As String = "0"
    Public Property color() As String = "ByLayer"
    Public Property vbsColor As Color
    Public Property lineType As String = "ByLayer"

    Public Property lineTypeScale As Double = 1  'default set to drawing ltscale
    Public Property lineWeight As Short = -1
    Public Property handle As Long
    Public Property deleted As Boolean = False
    Public Property exportToDXF As Boolean = True
    Friend cacheDirty As Boolean = True
    Protected boundBox As System.Drawing.RectangleF

    Public Sub New(Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
        Me.layer = _layer
        Me.color = _color
    End Sub

    ''' <summary>
    ''' Any failure while getting the box or the pen, or while drawing, is swallowed, so nothing is
    ''' drawn and no error reaches the caller.
    ''' </summary>
    Sub drawBoundBox(ByVal surf As System.Drawing.Graphics, ByVal caller As classEntitiesCollection, ByVal scale As Double)
        Try
            Dim rect As RectangleF = Me.getBoundBox()
            Dim nf = caller.getPenFromAttributes(Me, scale)
            surf.DrawRectangle(nf, rect.X, -rect.Y, rect.Width, rect.Height)
        Catch ex As Exception

        End Try
    End Sub

    Overridable Function getBoundBox() As RectangleF
        Return boundBox
    End Function

    Friend Overridable Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef baseScale As Double) As Boolean

    End Function

    ''' <summary>
    ''' Copies only the drawing attributes; handle, deleted and exportToDXF keep this entity's own
    ''' values.
    ''' </summary>
    Friend Function replicateCommonFrom(ByRef oldEntity As sEntityGeneric)
        Me.layer = oldEntity.layer
        Me.color = oldEntity.color
        Me.vbsColor = oldEntity.vbsColor
        Me.lineType = oldEntity.lineType
        Me.lineTypeScale = oldEntity.lineTypeScale
        Me.lineWeight = oldEntity.lineWeight
    End Function

    Friend Overridable Sub move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)

    End Sub

    ''' <summary>
    ''' Forwards to the overridable move, so a subclass override also runs through this overload.
    ''' </summary>
    Friend Sub move(ByRef deltaVertex As sVertexType)
        Me.move(deltaVertex.x, deltaVertex.y, deltaVertex.z)
    End Sub

    Friend Overridable Sub rotateDeg(ByVal angleDeg As Double)

    End Sub

    ''' <summary>
    ''' Delegates to RectangleF.Contains on getBoundBox, so the point must be in the same
    ''' coordinates the box was built in.
    ''' </summary>
    Function isInBounds(ByRef tx As Single, ty As Single)
        Dim rect As RectangleF = Me.getBoundBox()
        If rect.Contains(tx, ty) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
