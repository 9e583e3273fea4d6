' Holds geometry for drawing: pointLornetia stores one 3D point with an optional L value, and
' polygon stores an ordered list of 2D points with the largest x and y. A polygon built from
' coordinate lists gets its maxima when it is built, and updateUnits rescales the points and
' maxima together.
Imports netDxf
Imports netDxf.Tables
Imports netDxf.Entities
Imports netDxf.Blocks
Imports System.Numerics
Imports DeepEx.conicSection

Public Class pointLornetia
    Public x, y, z, L, rx, ry, rz As Double

    ''' <summary>
    ''' L is 0 when omitted; rx, ry and rz stay 0 here.
    ''' </summary>
    Sub New(ByVal x, ByVal y, ByVal z, Optional ByVal L = 0)
        Me.x = x
        Me.y = y
        Me.z = z
        Me.L = L
    End Sub
End Class
Class polygon
    Public points2d As New List(Of point2d)
    Public InOut As Integer
    Public EtoEratio As Double = 1
    Public xmax, ymax As Double
    Sub New(ByVal InOut)
        Me.InOut = InOut
    End Sub
    Public Sub addPoint(ByVal point As point2d)
        points2d.Add(point)
    End Sub
    ''' <summary>
    ''' Scales in place, so convL = 1000 turns the point (0.5, 2) into (500, 2000).
    ''' </summary>
    Public Sub updateUnits(ByRef convL As Double)
        For i = 0 To points2d.Count - 1
            points2d(i).x *= convL
            points2d(i).y *= convL
        Next
        xmax *= convL
        ymax *= convL
    End Sub
    ''' <summary>
    ''' y needs at least as many items as x, since it is read at every index of x. With empty lists
    ''' both maxima stay at -1.0E+08, and for x = {1, 4, 2} xmax ends at 4.
    ''' </summary>
    Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double))
        points2d = New List(Of point2d)
        xmax = -1.0E+08
        ymax = -1.0E+08
        For i = 0 To x.Count - 1
            points2d.Add(New point2d(x(i), y(i)))
            xmax = Math.Max(xmax, x(i))
            ymax = Math.Max(ymax, y(i))
        Next
    End Sub
    Function x(ByRef i As Integer) As Double
        Return points2d(i).x
    End Function
    ''' <summary>
    ''' Builds a new list of the x values on each call.
    ''' </summary>
    Function x() As List(Of Double)
        Dim res As New List(Of Double)
        For Each p In points2d
            res.Add(p.x)
        Next
        Return res
    End Function
    Function y(ByRef i As Integer) As Double
        Return points2d(i).y
    End Function
    Function y() As List(Of Double)
        Dim res As New List(Of Double)
        For Each p In points2d
            res.Add(p.y)
        Next
        Return res
    End Function
End Class
