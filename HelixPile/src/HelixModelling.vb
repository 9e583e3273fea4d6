''' <summary>
''' Plain data holders: two- and three-dimensional points with public fields, and a store of flat
''' vertex, colour, index and normal arrays for section and wire geometry.
''' </summary>
Public Class point2d
    Public x As Double
    Public y As Double
    ''' <summary>
    ''' Untyped parameters are Object and are converted to Double when assigned.
    ''' </summary>
    Public Sub New(x, y)
        Me.x = x
        Me.y = y
    End Sub
End Class
Public Class point3d
    Public x As Double
    Public y As Double
    Public z As Double
    Public L As Double

    ''' <summary>
    ''' L is optional and stays 0 when omitted.
    ''' </summary>
    Public Sub New(x, y, z, Optional L = 0)
        Me.x = x
        Me.y = y
        Me.z = z
        Me.L = L
    End Sub
End Class

Public Class SectionGraphicsStorage

    Public Sectionvertices() As Single
    Public Wirevertices() As Single
    Public Sectioncolors() As Single
    Public Sectionindices() As Integer
    Public SideIndices() As Integer
    Public Wirecolors() As Single
    Public Wireindices() As Integer
    Public WireSideIndices() As Integer
    Public Normals() As Single
    ''' <summary>
    ''' Starts at 0 until a caller sets it.
    ''' </summary>
    Public renderingstyle As Integer = 0

End Class
