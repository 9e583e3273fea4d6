' A polyline vertex is a plain vertex plus a bulge and optional start and end widths. toVertex
' turns it back into a plain vertex, and clone copies it.
Option Explicit On
Namespace CalnotoCad
Public Class sPolylineVertexType
    Inherits sVertexType
    Public Property bulge As Double = 0
    ' possible added width to the polyline
    Public Property startWidth As Double
    Public Property endWidth As Double

    Sub New()

    End Sub

    Sub New(ByVal pX As Double, ByVal pY As Double, Optional ByVal pZ As Double = 0)
        x = pX
        y = pY
        z = pZ
    End Sub

    Sub New(ByRef ver As sVertexType, Optional ByVal vBuldge As Double = 0)
        x = ver.x
        y = ver.y
        z = ver.z
        bulge = vBuldge
    End Sub

    Friend Function toVertex() As sVertexType
        Return New sVertexType(x, y, z)
    End Function

    ''' <summary>
    ''' The copy carries the coordinates and the bulge; startWidth and endWidth stay at their
    ''' defaults.
    ''' </summary>
    Friend Overloads Function clone() As sPolylineVertexType
        Dim v As New sPolylineVertexType(x, y, z)
        v.bulge = bulge
        Return v
    End Function

End Class
End Namespace
