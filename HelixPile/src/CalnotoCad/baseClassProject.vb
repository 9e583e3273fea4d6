' Holds one drawing's data (entities, block definitions, overlays and named viewports) and paints
' it onto a GDI+ Graphics in a fixed order: entities, then block references resolved against
' blockDefinitions, then overlays and viewport frames. Block definitions share the drawing's layer
' collection, so a layer change reaches every block. To make a viewport image, it transforms a
' Bitmap's Graphics so the viewport fills it, calls draw with overlays switched off, and can save
' the result as JPEG or PNG.
Imports System.Drawing


Namespace CalnotoCad
Public MustInherit Class baseClassProject
    Friend name As String = "project" 'si tiene nombre es un proyecto distinguible, hay muchos ... se trata de una deuda técnica
    ' agrupa todo los datos del proyecto (Archivo)
    Friend entities As New classEntitiesCollection
    ''' <summary>
    ''' Keyed by viewport name. Both constructors seed "exportViewport", and exportViewport and
    ''' resetViewports recreate it when it is absent.
    ''' </summary>
    Friend viewports As New Dictionary(Of String, sViewport)
    ''' <summary>
    ''' Keyed by block name. drawBlocks looks up each reference's blockName here, so a block must be
    ''' registered before a reference to it is drawn, because the dictionary indexer throws for an
    ''' unknown key.
    ''' </summary>
    Friend blockDefinitions As New Dictionary(Of String, classEntitiesCollection)
    Friend overlays As New List(Of classEntitiesCollection)
    Friend prState As New classDisplayState
    Friend flag As New _drawflags

    Public Sub New()
        addViewport(New sViewport("exportViewport"))
    End Sub
    Public Sub New(_name As String)
        name = _name
        addViewport(New sViewport("exportViewport"))
    End Sub

    ''' <summary>
    ''' The first definition under a name wins, and a later call with the same name is ignored.
    ''' Layers are merged before the block's collection is replaced by the drawing's one, or else
    ''' the block's own layer definitions would be lost.
    ''' </summary>
    Friend Sub addBlockDefinition(name As String, ByRef ent As classEntitiesCollection)
        If Not blockDefinitions.ContainsKey(name) Then
            blockDefinitions.Add(name, ent)
            mergeLayersFromBlock(ent) 'merge layer definitions for the whole drawing
            ent.layers = entities.layers 'the block def shares the layers with the whole drawing
        End If
    End Sub

    Friend Sub updateBlockDefinition(name As String, ByRef ent As classEntitiesCollection)
        ' Removing first makes addBlockDefinition accept the new collection instead of ignoring
        ' it.
        If blockDefinitions.ContainsKey(name) Then blockDefinitions.Remove(name)
        addBlockDefinition(name, ent)
    End Sub

    Friend Sub mergeLayersFromBlock(blck As classEntitiesCollection)
        For Each la As sLayerClass In blck.layers
            entities.addLayer(la)
        Next
    End Sub

    Friend Sub addViewport(vPort As sViewport)
        ' A name that is already present makes Add throw. The exception is swallowed, so the
        ' viewport already stored under that name is kept.
        Try
            viewports.Add(vPort.name, vPort)
        Catch ex As Exception

        End Try
    End Sub

    Public Function getDrawingBoundBox() As RectangleF
        Return entities.getBoundBox
    End Function

    Public Sub drawBlocks(ByRef surf As Graphics)
        Dim blk As sBlockReference
        For Each blk In entities.blockRefs
            If entities.shouldDraw(blk) Then
                blk.draw(surf, prState, blockDefinitions(blk.blockName))
            End If
        Next
    End Sub
    Public Sub drawOverlays(ByRef surf As Graphics)
        If flag.drawOverlays Then
            For Each ov In overlays
                ov.drawGDI(surf, prState)
            Next

            For Each vPort In viewports
                vPort.Value.draw(surf, entities, prState.textscale)
            Next
        End If
    End Sub

    Friend Function exportViewport() As sViewport
        Try
            Return viewports.Item("exportViewport")
        Catch ex As Exception
            Dim vPort As New sViewport("exportViewport")
            addViewport(vPort)
            Return vPort
        End Try
    End Function

    Friend Sub resetViewports()
        viewports.Clear()
        Dim vPort As New sViewport("exportViewport")
        addViewport(vPort)
    End Sub
    Friend Function getViewportByName(viewportName As String) As sViewport
        Try
            Return viewports.Item(viewportName)
        Catch ex As Exception
            ' An unknown name gives Nothing rather than an exception, and getViewportBitmap turns
            ' Nothing into an unpainted bitmap.
            Return Nothing
        End Try
    End Function

    Friend Function getCurrentViewport(drstate As classDrawingUI) As sViewport
        Dim vport As New sViewport("currentViewport")
        Dim p0 As PointF = drstate.translateScreenCoord(0, 0)
        Dim p1 As PointF = drstate.translateScreenCoord(drstate.w_width, drstate.w_height)
        ' x comes from the top-left corner and y from the bottom-right corner, because with Y
        ' flipped the bottom edge has the lower drawing Y. The origin is therefore the lower-left
        ' corner of the visible area.
        vport.origin.x = p0.X
        vport.width = Math.Abs(p1.X - p0.X)
        vport.height = Math.Abs(p1.Y - p0.Y)
        vport.origin.y = p1.Y
        Return vport
    End Function

    Friend Function getViewportBitmap(vport As sViewport, pixelWidth As Integer, pixelHeight As Integer) As Bitmap
        Dim bmMap As New Bitmap(pixelWidth, pixelHeight)
        Dim bmGraph As Drawing.Graphics = Graphics.FromImage(bmMap)
        ' Overlays and viewport frames are switched off so they stay out of the image. The saved
        ' setting is restored below even when drawing fails.
        Dim fla = flag.drawOverlays
        flag.drawOverlays = False
        If Not IsNothing(vport) Then
            Try
                Dim scale = vport.getScale(pixelWidth, pixelHeight)
                bmGraph.ScaleTransform(scale, scale)
                ' The offsets centre the viewport in the bitmap. With origin.x 100, width 50,
                ' pixelWidth 200 and scale 4, pixelWidth / scale is 50 and dx0 is -100, so drawing
                ' x 100 lands on pixel 0. Prepend applies this shift before the scale.
                Dim dx0 = -vport.origin.x - (vport.width - pixelWidth / scale) / 2
                Dim dy0 = vport.origin.y + pixelHeight / scale + (vport.height - pixelHeight / scale) / 2
                bmGraph.TranslateTransform(dx0, dy0, Drawing2D.MatrixOrder.Prepend)
                bmGraph.Clear(Color.White)
                draw(bmGraph)
            Catch ex As Exception
                'do nothing
            End Try

        End If
        flag.drawOverlays = fla
        bmGraph.Dispose()
        Return bmMap
    End Function

    Friend Function exportViewportAsBitmap(fname As String, vport As sViewport, pixelWidth As Integer, pixelHeight As Integer) As Boolean
        Dim bmMap As Bitmap = getViewportBitmap(vport, pixelWidth, pixelHeight)
        ' Only names ending in .jpg or .png, in any case, are written. Other names write nothing,
        ' and False is returned.
        Select Case Right(fname, 4).ToLower
            Case ".jpg" : bmMap.Save(fname, Imaging.ImageFormat.Jpeg)
            Case ".png" : bmMap.Save(fname, Imaging.ImageFormat.Png)
            Case Else : bmMap.Dispose() : Return False
        End Select
        bmMap.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' The call order sets the stacking: blocks paint over plain entities, and overlays paint over
    ''' both.
    ''' </summary>
    Public Overridable Sub draw(ByRef surf As Graphics)
        entities.drawGDI(surf, prState)
        drawBlocks(surf)
        drawOverlays(surf)
    End Sub

    Friend Sub initLayersFromFile(pr As classEntitiesCollection, filename As String)
        ' Layers are read into the collection passed in, not this project's entities. A Nothing
        ' result leaves pr unchanged.
        Dim ncol As Collection = pr.importLayersFromFileToCollection(filename)
        If Not ncol Is Nothing Then
            pr.importLayerCollection(ncol, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Only drawOverlays is read in this class, by drawOverlays and getViewportBitmap.
    ''' </summary>
    Friend Class _drawflags
        Friend drawDTM As Boolean = True
        Friend drawPoints As Boolean = True
        Friend drawPtNum As Boolean = True
        Friend drawPtHt As Boolean = True
        Friend drawStationHT As Boolean = True
        Friend drawPtCode As Boolean = True
        Friend exportPt3D As Boolean = False
        Friend drawIso As Boolean = True
        Friend drawLines As Boolean = True
        Friend drawPoly As Boolean = True
        Friend drawLabels As Boolean = True
        Friend drawBounds As Boolean = True
        Friend drawOverlays As Boolean = True
    End Class

End Class
End Namespace
'PROJECT GENERAL
