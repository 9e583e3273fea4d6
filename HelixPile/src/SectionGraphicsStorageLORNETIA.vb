Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
''' <summary>
''' Flat arrays for section drawing. The Short index arrays can address at most 32768 vertices, 0 to
''' 32767.
''' </summary>
Public Class SectionGraphicsStorageLORNETIA
    'this class contains flatted application-wide graphics variables for performing sections nRTIS operations
#Region "Section Representation section, works just like the opengl renderers out there, at the beguining they were the same rutine just that here everything is transparent"
    'section representation section, works just like the opengl renderers out there, at the beguining they were the same rutine just that here everything is transparent
    'These objects are defined transparent as they make easier programming
    'indexes are Int16 as it seems easier to work woth, but that required change in indices value, they should be Int32, but it seems that no significant advantage is directly obtained

    'these variables are intended for gridlines
    Public Sectionvertices() As Single
    Public Sectioncolors() As Single
    Public Sectionindices() As Short

    Public SideIndices() As Short

    Public Wirecolors() As Single
    Public Wireindices() As Short
    Public WireSideIndices() As Short

    ''' <summary>
    ''' 0 is the value the graphics objects use for quad rendering.
    ''' </summary>
    Public renderingstyle As Integer = 0
    ''' <summary>
    ''' All arrays stay Nothing here, so callers must allocate them before drawing.
    ''' </summary>
    Public Sub New()
        'constructor for the graphics object

    End Sub

#End Region


End Class
