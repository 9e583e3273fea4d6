''' <summary>
''' Represents a straight strut between a start point and an end point, with an activity flag per
''' stage and section stiffness fields. Its graphics come from the section object and span the two
''' endpoints, both shifted by one shared offset. The preprocessor view and the mesh view build and
''' draw the same object in the same way. Each render call needs the matching update call to have
''' run first, and an offset set through ModifyOffset shows only in graphics rebuilt after it.
''' </summary>
Public Class FEstrut3D
    Public tag As String 'strut tag
    Public startConnectionTag, endConnectionTag As String 'start node cone
    Public xs, ys, zs As Double 'start cone point coordinates
    Public xf, yf, zf As Double 'final plate point  coordinates
    Public offsetX, offsetY, offsetZ As Double 'node offset distance
    Public isActive() As Boolean
    Public E, G, A, Iy, Iz, J As Double
    Public Line As FEline3D 'wall plate geometry
    Public waleNodes As New List(Of FEnode3D) 'nodes which constitute the wall plate
    Public waleElements As New List(Of FEbeamEuler3D) 'elements which constitute the wall plate
    Private GraphicsSection As Graphics3DbeamSection

    Private graphicObjects3D_pre, graphicObjects3D_post As GraphicsObjectInt 'preprocesor and postprocessor graphic objects

    Public Sub New(ByRef tag As String, ByRef xs As Double, ByRef ys As Double, ByRef zs As Double, ByRef xf As Double, ByRef yf As Double, ByRef zf As Double, ByRef isactive() As Boolean, ByRef GraphicsSection As Graphics3DbeamSection)
        Me.tag = tag
        Me.xs = xs
        Me.ys = ys
        Me.zs = zs
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
        ' The geometric line uses the endpoints without the offset, which only shifts what is
        ' drawn.
        Me.Line = New FEline3D(xs, ys, zs, xf, yf, zf)
        Me.isActive = isactive
        Me.GraphicsSection = GraphicsSection
    End Sub


    ''' <summary>
    ''' The offset is only stored here and takes effect at the next updateGraphics_Pre or
    ''' updateGraphics_Mesh call.
    ''' </summary>
    Public Sub ModifyOffset(ByRef offsetX As Double, ByRef offsetY As Double, ByRef offsetZ As Double)
        Me.offsetX = offsetX
        Me.offsetY = offsetY
        Me.offsetZ = offsetZ
    End Sub

    Public Sub updateGraphics_Pre()
        Me.graphicObjects3D_pre = Me.GraphicsSection.createGraphics(xs + Me.offsetX, ys + Me.offsetY, zs + Me.offsetZ, xf + Me.offsetX, yf + Me.offsetY, zf + Me.offsetZ)
    End Sub
    Public Sub renderGraphics_Pre()
        Me.graphicObjects3D_pre.drawWire()
        Me.graphicObjects3D_pre.drawGraphicsLight()
    End Sub

    ''' <summary>
    ''' Overwrites graphicObjects3D_pre with the same shape the preprocessor update creates, so both
    ''' views draw identical geometry.
    ''' </summary>
    Public Sub updateGraphics_Mesh()
        Me.graphicObjects3D_pre = Me.GraphicsSection.createGraphics(xs + Me.offsetX, ys + Me.offsetY, zs + Me.offsetZ, xf + Me.offsetX, yf + Me.offsetY, zf + Me.offsetZ)
    End Sub

    Public Sub renderGraphics_Mesh()
        Me.graphicObjects3D_pre.drawWire()
        Me.graphicObjects3D_pre.drawGraphicsLight()
    End Sub

End Class
