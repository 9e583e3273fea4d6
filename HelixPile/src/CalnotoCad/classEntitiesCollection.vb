' Holds a drawing's entities in one list per kind, its layer table keyed by name, and its
' interactive reactors, and renders them all onto a GDI+ Graphics surface. Every add method
' registers the entity's layer name before storing it, so the later layer lookups behind
' visibility, colour, weight and linetype find a layer. drawGDI fixes the paint order, and each
' per-kind draw method filters by layer visibility before handing itself to the entity's own draw,
' which calls back into getPenFromAttributes, getBrushFromColor or getFont. moveAll, rotateAll and
' getBoundBox walk the same lists. checkReactors turns pointer state into entered, exited and
' clicked events.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO
Imports HelixPile.CalnotoCad

Namespace CalnotoCad
Public Class classEntitiesCollection
    ''' <summary>
    ''' When True, pen and brush colours and layer line weights resolve from blockLayer instead of
    ''' each entity's own layer.
    ''' </summary>
    Friend isBlock As Boolean = False
    Friend blockLayer As String = "0"
    Friend entities As New List(Of sEntityGeneric)
    Friend reactors As New List(Of sReactor)
    Friend topoPoints As New List(Of sTopoPointType)
    Friend points As New List(Of sPointType)
    Friend lines As New List(Of slineType)
    Friend polylines As New List(Of sPolylineType)
    Friend hatches As New List(Of sHatchType)
    Friend labels As New List(Of sTextType)
    Friend arcs As New List(Of sArcType)
    Friend blockRefs As New List(Of sBlockReference)
    Friend circles As New List(Of sCircleType)
    Friend linearDimensions As New List(Of sLinearDimension)
    Friend angularDimensions As New List(Of sAngularDimension)
    Friend tables As New List(Of sTable)
    Friend simpleBlocks As New List(Of sSimpleBlock)

    Friend Property settingDimensionTextInline = True
    Friend Property settingVertTextAutoRotate = True
    Friend Property settingVertTextAlwaysHorizontal = False
    Friend Property defaultFontFamily As String = "Arial"

    ''' <summary>
    ''' VB Collection of sLayerClass keyed by layer name, so lookups ignore letter case and a second
    ''' Add with the same name throws; the add and get methods check Contains first.
    ''' </summary>
    Friend layers As New Collection
    Friend privateFonts As New System.Drawing.Text.PrivateFontCollection
    ''' <summary>
    ''' Set only after AddFontFile succeeds, and from then on getFont uses the first private family
    ''' instead of defaultFontFamily.
    ''' </summary>
    Private usePrivateFonts As Boolean = False

    Friend f_drawBoundBoxes As Boolean = False

    Friend f_drawReactors As Boolean = True
    Friend f_useReactors As Boolean = True

    ''' <summary>
    ''' A failing font file is ignored silently, which leaves usePrivateFonts and any fonts loaded
    ''' earlier unchanged.
    ''' </summary>
    Friend Sub addPrivateFont(path As String)
        Try
            privateFonts.AddFontFile(path)
            usePrivateFonts = True
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns a new Font that the caller must dispose, using regular style at size ht.
    ''' </summary>
    Friend Function getFont(ht) As System.Drawing.Font
        Dim font As System.Drawing.Font

        If usePrivateFonts Then
            font = New System.Drawing.Font(privateFonts.Families(0), ht, FontStyle.Regular)
        Else
            font = New System.Drawing.Font(defaultFontFamily, ht, FontStyle.Regular)
        End If

        Return font
    End Function

    ''' <summary>
    ''' Seeds the layer table with layer "0" in colour 8 so the default layer name used across the
    ''' class always resolves.
    ''' </summary>
    Public Sub New()
        'Adds "0" layer
        Dim defLayers() As String = {"0"}
        Dim defColors() As Integer = {8}
        For j = 0 To defLayers.Length - 1
            Dim temp As New sLayerClass
            temp.name = defLayers(j)
            temp.acadColor = defColors(j)
            Me.layers.Add(temp, temp.name)
        Next
    End Sub

    ''' <summary>
    ''' Weight -1 takes the layer's weight, weights above 25 are used directly, and anything else
    ''' leaves the width at 0, which GDI+ draws as a one-pixel line. For example, layer weight 50 at
    ''' baseScale 2 gives 50 / 15 / 2 ≈ 1.67 drawing units.
    ''' </summary>
    Public Function getPenFromAttributes(ent As sEntityGeneric, baseScale As Double) As System.Drawing.Pen

        Dim ph As Single = 15.0
        Dim lw As Single = 0

        Dim col As String = ent.color
        Dim cA = Val(ent.color)
        Dim cK As Integer = cA
        If ent.lineWeight = -1 Then
            'sort by layer
            Dim layer As sLayerClass
            If Me.isBlock = False Then
                layer = Me.getLayer(ent.layer, True)
            Else
                layer = Me.getLayer(Me.blockLayer, True)
            End If

            ' getLayer is called with add_if_missing True, so this lookup cannot return Nothing
            ' and it creates the layer if it is missing.
            lw = layer.lineWeight / ph / baseScale

        ElseIf ent.lineWeight > 25 Then
            lw = ent.lineWeight / ph / baseScale
        End If

        Dim drPen As System.Drawing.Pen
        ' An empty colour, "256" or "ByLayer" all mean the colour comes from the layer, and any
        ' other value goes through getDXFcolor.
        If col = "" Or col = "256" Or col = "ByLayer" Then
            'sort by layer
            Dim layer As sLayerClass
            If Me.isBlock = False Then
                layer = Me.getLayer(ent.layer, True)
            Else
                layer = Me.getLayer(Me.blockLayer, True)
            End If

            drPen = New System.Drawing.Pen(layer.getColor, lw)
        Else
            drPen = New System.Drawing.Pen(getDXFcolor(col), lw)
        End If

        ' Runs after the width is set, because the custom dash lengths are scaled by the pen
        ' width.
        Me.applyDashPattern(drPen, ent)

        Return drPen
    End Function

    ''' <summary>
    ''' Returns True only when a dash pattern was applied. A "ByLayer" linetype defers to the
    ''' entity's layer, and a layer flagged as using its default linetype leaves the pen solid.
    ''' </summary>
    Public Function applyDashPattern(drPen As System.Drawing.Pen, ent As sEntityGeneric) As Boolean
        Dim linetype As String
        If ent.lineType = "ByLayer" Then
            'sort by layer

            If CBool(Me.getLayer(ent.layer, True).flagDefaultLinetype) Then
                Return False
            Else
                linetype = Me.getLayer(ent.layer, True).linetype
            End If

        Else
            linetype = ent.lineType
        End If

        If linetype = "Continuous" Then
            Return False
        Else
            'overwrite with default for now
            drPen.DashPattern = New Single() {0.3F, 0.2F}
            drPen.DashStyle = DashStyle.Custom
            Return True
        End If

    End Function

    ''' <summary>
    ''' Unlike getPenFromAttributes, this reads the layer with Item directly, so the layer name must
    ''' already be in the table. Alpha is applied on top of the resolved colour.
    ''' </summary>
    Public Function getBrushFromColor(col As String, lyr As String, Optional alpha As Integer = 255) As System.Drawing.Brush
        If col = "" Or col = "256" Or col = "ByLayer" Then
            'sort by layer
            Dim layer As sLayerClass
            If Me.isBlock = False Then
                layer = Me.layers.Item(lyr)
            Else
                layer = Me.layers.Item(Me.blockLayer)
            End If

            getBrushFromColor = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(alpha, layer.getColor))
        Else
            getBrushFromColor = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(alpha, getDXFcolor(col)))
        End If
    End Function

    ''' <summary>
    ''' The tile drawn by getTextureFromName is wrapped in a texture brush, and the bitmap and pen
    ''' are disposed once the brush exists. With fixedScale, textureScale 2 at baseScale 4 scales
    ''' the tile by 0.5, so the pattern keeps one size however the view is scaled.
    ''' </summary>
    Public Function getTextureBrushFromAttributes(ent As sHatchType, Optional baseScale As Double = 1.0) As System.Drawing.TextureBrush
        Dim drPen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(ent.fillAlpha, getDXFcolor(ent.fillColor)))

        Dim texture As Bitmap = Me.getTextureFromName(ent.pattern, drPen)
        Dim retBrush As New System.Drawing.TextureBrush(texture)
        texture.Dispose()
        drPen.Dispose()

        Dim ent_scale As Double
        If ent.fixedScale Then
            ent_scale = ent.textureScale / baseScale
        Else
            ent_scale = ent.textureScale
        End If

        'rescale relative to base, then to variable
        retBrush.ScaleTransform(ent_scale, ent_scale)

        Return retBrush
    End Function

    ''' <summary>
    ''' Draws a 20 by 20 pixel tile. "ANSI31" is a single corner-to-corner diagonal, "AR-CONC" is a
    ''' small triangle plus a short stroke, and any other name falls back to an X cross.
    ''' </summary>
    Public Function getTextureFromName(name As String, drPen As System.Drawing.Pen) As Bitmap
        Dim Bmp As New Bitmap(20, 20)
        Dim surf As Graphics
        surf = Graphics.FromImage(Bmp)

        Select Case name
            Case "ANSI31"
                surf.DrawLine(drPen, 20, 20, 0, 0)
            Case "AR-CONC"
                surf.DrawPolygon(drPen, New Point() {New Point(13, 3), New Point(16, 4), New Point(14, 6)})
                surf.DrawLine(drPen, New Point(3, 13), New Point(4, 15))
            Case Else
                surf.DrawLine(drPen, 5, 5, 15, 15)
                surf.DrawLine(drPen, 15, 5, 5, 15)
        End Select

        surf.Dispose()
        Return Bmp
    End Function

    ''' <summary>
    ''' Unions the bounds of lines, polylines, hatches, topo points, circles, simple blocks and
    ''' generic entities; only these seven lists feed the box.
    ''' </summary>
    Friend Function getBoundBox() As RectangleF
        Dim T As Boolean = False

        Dim dim_minX As Double
        Dim dim_minY As Double
        Dim dim_maxX As Double
        Dim dim_maxY As Double
        ' Starting sentinels: any real bound within ±10^7 replaces them on the first union.
        Dim BIG As Integer = 10 ^ 7

        dim_minX = BIG
        dim_minY = BIG
        dim_maxX = -BIG
        dim_maxY = -BIG

        For Each l In lines
            Dim tempbound As RectangleF
            tempbound = l.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        For Each po In polylines
            Dim tempbound As RectangleF
            tempbound = po.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        For Each ht In hatches
            Dim tempbound As RectangleF
            tempbound = ht.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        For Each p In topoPoints
            Dim tempbound As RectangleF
            tempbound = p.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        For Each c In circles
            Dim tempbound As RectangleF
            tempbound = c.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        For Each sb In simpleBlocks
            Dim tempbound As RectangleF
            tempbound = sb.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next


        For Each ent In entities
            Dim tempbound As RectangleF
            tempbound = ent.getBoundBox
            recalcBound(dim_minX, dim_maxX, dim_minY, dim_maxY, tempbound)
            T = True
        Next

        ' T records whether any list had an item; with nothing to measure a fixed 1000 by 1000 box
        ' at (-50, -50) is returned instead of the inverted sentinel box.
        If T = True Then
            Return New RectangleF(dim_minX, dim_minY, dim_maxX - dim_minX, dim_maxY - dim_minY)
        Else
            Return New RectangleF(-50, -50, 1000, 1000)
        End If
    End Function

    ''' <summary>
    ''' Widens the running extents to cover tempbound. For example, extents 0..10 with a rect at X =
    ''' 8, Width = 5 become 0..13.
    ''' </summary>
    Private Sub recalcBound(ByRef minX As Double, ByRef maxX As Double, ByRef minY As Double, ByRef maxY As Double, tempbound As RectangleF)
        minX = Math.Min(minX, tempbound.X)
        maxX = Math.Max(maxX, tempbound.X + tempbound.Width)
        minY = Math.Min(minY, tempbound.Y)
        maxY = Math.Max(maxY, tempbound.Y + tempbound.Height)
    End Sub

    ''' <summary>
    ''' Returns False for Nothing and for entities on a layer that is off or frozen. The layer is
    ''' created if missing, so drawing can add layers to the table.
    ''' </summary>
    Public Function shouldDraw(ent As sEntityGeneric) As Boolean
        Dim retval As Boolean = False
        If Not IsNothing(ent) Then
            Dim layer As sLayerClass = Me.getLayer(ent.layer, True)
            If layer.isLayerON And Not layer.isLayerFrozen Then
                Return True
            End If
        End If
        Return retval
    End Function


    ''' <summary>
    ''' Shifts every list by the same offset so relative positions are kept; the reactors list is
    ''' not touched here.
    ''' </summary>
    Friend Sub moveAll(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        For Each l In lines
            l.move(dx, dy, dz)
        Next
        For Each l In polylines
            l.move(dx, dy, dz)
        Next
        For Each br In Me.blockRefs
            br.move(dx, dy, dz)
        Next
        For Each l In labels
            l.move(dx, dy, dz)
        Next
        For Each p In Me.points
            p.move(dx, dy, dz)
        Next
        For Each v In arcs
            v.move(dx, dy, dz)
        Next
        For Each c In circles
            c.move(dx, dy, dz)
        Next
        For Each p In topoPoints
            p.move(dx, dy, dz)
        Next
        For Each p In hatches
            p.move(dx, dy, dz)
        Next

        For Each p In simpleBlocks
            p.move(dx, dy, dz)
            ' Each simple block gets both its own move and its moveAll with the same offset.
            p.moveAll(dx, dy, dz)
        Next

        For Each ld In linearDimensions
            ld.move(dx, dy, dz)
        Next
        For Each ad In angularDimensions
            ad.move(dx, dy, dz)
        Next
        For Each t In tables
            t.move(dx, dy, dz)
        Next

        For Each ent In Me.entities
            ent.move(dx, dy, dz)
        Next
    End Sub

    ''' <summary>
    ''' Convenience overload that forwards the vertex's three components.
    ''' </summary>
    Friend Sub moveAll(ByRef deltaVertex As sVertexType)
        Me.moveAll(deltaVertex.x, deltaVertex.y, deltaVertex.z)
    End Sub

    Friend Sub rotateAll(ByVal angleDeg As Double)
        For Each p In lines
            p.rotateDeg(angleDeg)
        Next
        For Each p In polylines
            p.rotateDeg(angleDeg)
        Next

        For Each br In Me.blockRefs
            br.rotateDeg(angleDeg)
        Next

        For Each t In labels
            t.rotateDeg(angleDeg)
        Next

        For Each p In points
            p.rotateDeg(angleDeg)
        Next

        For Each v In arcs
            v.rotateDeg(angleDeg)
        Next

        For Each c In circles
            c.rotateDeg(angleDeg)
        Next

        For Each p In topoPoints
            p.rotateDeg(angleDeg)
        Next

        For Each p In hatches
            p.rotateDeg(angleDeg)
        Next

        For Each p In simpleBlocks
            p.rotateDeg(angleDeg)
            ' Simple blocks are rotated through both rotateDeg and rotateAll, matching the pairing
            ' in moveAll.
            p.rotateAll(angleDeg)
        Next


        For Each p In linearDimensions
            p.rotateDeg(angleDeg)
        Next

        For Each p In angularDimensions
            p.rotateDeg(angleDeg)
        Next

        For Each p In tables
            p.rotateDeg(angleDeg)
        Next

        For Each u In Me.entities
            u.rotateDeg(angleDeg)
        Next

    End Sub

    ''' <summary>
    ''' Painter's order: hatches go first so every outline and label paints over fills, and reactors
    ''' go last so they sit on top.
    ''' </summary>
    Public Sub drawGDI(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        drawHatches(surf, state)
        drawPolylines(surf, state)
        If state.flagDrawTopoPoints = True Then
            ' Topo points here always show names and never show codes; heights follow
            ' flagDrawTopoPointsHT.
            drawTopoPoints(surf, state.textscale, True, state.flagDrawTopoPointsHT, False)
        End If
        drawLines(surf, state)
        drawArcs(surf, state)
        drawPoints(surf, state)
        drawCircles(surf, state)
        drawLinearDimensions(surf, state)
        drawAngularDimensions(surf, state)
        drawTables(surf, state)
        drawSimpleBlocks(surf, state)
        ' Layer-filtered labels are skipped while panning, so text reappears on the first redraw
        ' after the pan ends.
        If Not state.flag_onPan Then
            drawText(surf, state.textscale)
        End If
        drawEntities(surf, state)
        If f_drawReactors Then
            drawReactors(surf, state)
        End If
    End Sub

    ''' <summary>
    ''' Generic entities are not filtered by shouldDraw, and one try covers the whole loop, so an
    ''' exception skips every entity after the one that failed.
    ''' </summary>
    Public Sub drawEntities(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        Try
            For Each ent In entities
                ent.draw(surf, Me, state.textscale)
            Next
        Catch
            Console.WriteLine("Entity failed to draw")
        End Try
    End Sub


    ''' <summary>
    ''' Each reactor has its own try, so a reactor that fails only skips itself; reactors are not
    ''' filtered by layer.
    ''' </summary>
    Public Sub drawReactors(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In reactors
            Try
                el.draw(surf, Me, state.textscale)
            Catch
                Console.WriteLine("Reactor failed to draw")
            End Try
        Next
    End Sub

    Public Sub drawPoints(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In Me.points
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Topo points are not filtered by layer. Stations draw in red with name and height only; other
    ''' points add their code when f_drawPtCode is set.
    ''' </summary>
    Public Sub drawTopoPoints(ByRef surf As System.Drawing.Graphics, Optional textscale As Double = 1, Optional f_drawPtNum As Boolean = True, Optional f_drawPtHt As Boolean = True, Optional f_drawPtCode As Boolean = True)
        ' Text height shrinks as textscale grows. At textscale 6, ht = 1.5 and the full labels are
        ' drawn; at textscale 2, ht = 4.5 and only short ticks are drawn.
        If f_drawPtNum Then
            Dim ht As Single = Math.Max(0.005, 9 / textscale)
            Dim symbolSize As Double = 0.1
            If ht < 3.0 Then
                Dim pen As New Pen(Color.Yellow, 0)

                Dim f As Font = New Font("Arial", ht, FontStyle.Regular)
                For Each n In topoPoints
                    ' Y is negated throughout because the surface is drawn with y pointing down;
                    ' points outside the visible clip get no labels.
                    If surf.IsVisible(CSng(n.position.x), CSng(-n.position.y)) Then
                        If n.is_Station Then
                            ' Name sits 12/textscale above the point and height at the point;
                            ' codes go 12/textscale below.
                            surf.DrawString(n.name, f, Brushes.Red, n.position.x, -n.position.y - 12 / textscale)
                            surf.DrawString(n.position.z.ToString, f, Brushes.Red, n.position.x, -n.position.y)
                        Else
                            surf.DrawString(n.name, f, Brushes.GreenYellow, n.position.x, -n.position.y - 12 / textscale)
                            If f_drawPtHt Then
                                surf.DrawString(n.position.z.ToString, f, Brushes.Orange, n.position.x, -n.position.y)
                            End If
                            If f_drawPtCode Then
                                surf.DrawString(n.pcode, f, Brushes.Blue, n.position.x, -n.position.y + 12 / textscale)
                            End If
                        End If
                        ' Two diagonals ±symbolSize around the position draw a small X marker with
                        ' a zero-width, one-pixel pen.
                        surf.DrawLine(pen, n.position.convert2offsetScreenPointF(symbolSize, symbolSize), n.position.convert2offsetScreenPointF(-symbolSize, -symbolSize))
                        surf.DrawLine(pen, n.position.convert2offsetScreenPointF(symbolSize, -symbolSize), n.position.convert2offsetScreenPointF(-symbolSize, symbolSize))
                    End If
                Next
                pen.Dispose()
                f.Dispose()

            Else
                ' Coarse mode: every point gets a 5-unit horizontal tick, with no visibility test
                ' and no text.
                For i = 0 To topoPoints.Count - 1
                    Dim p1 As PointF = topoPoints(i).position.convert2screenPointF
                    Dim p2 As PointF = p1
                    p2.X += 5
                    If topoPoints(i).is_Station Then
                        surf.DrawLine(Pens.Red, p1, p2)
                    Else
                        surf.DrawLine(Pens.GreenYellow, p1, p2)
                    End If
                Next
            End If
        End If
    End Sub

    Public Sub drawLines(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In lines
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawLinearDimensions(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In linearDimensions
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawAngularDimensions(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In angularDimensions
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawTables(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In tables
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawSimpleBlocks(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In simpleBlocks
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Bounding boxes are drawn only for polylines that passed the layer filter, and only when
    ''' f_drawBoundBoxes is set.
    ''' </summary>
    Public Sub drawPolylines(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In polylines
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
                If Me.f_drawBoundBoxes = True Then
                    el.drawBoundBox(surf, Me, state.textscale)
                End If

            End If
        Next
    End Sub

    Public Sub drawHatches(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In hatches
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawArcs(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In arcs
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawCircles(ByRef surf As System.Drawing.Graphics, ByRef state As classDisplayState)
        For Each el In circles
            If shouldDraw(el) Then
                el.draw(surf, Me, state.textscale)
            End If
        Next
    End Sub

    Public Sub drawText(ByRef surf As System.Drawing.Graphics, Optional textscale As Double = 1)
        ' The hint stays on the surface after this returns, so anything drawn later in drawGDI
        ' also renders text with it.
        surf.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
        For Each el In labels
            If shouldDraw(el) Then
                el.draw(surf, Me, textscale)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every add method follows this pattern: ensure the layer exists, append, and return the same
    ''' instance for chaining.
    ''' </summary>
    Friend Function addEntity(ByRef ent As sEntityGeneric) As sEntityGeneric
        addLayer(ent.layer)
        entities.Add(ent)
        Return ent
    End Function

    Friend Function addReactor(ByRef ent As sReactor) As sReactor
        ' A reactor's layer comes from its internal hatch rather than from the reactor itself.
        addLayer(ent.GetInternalHatch.layer)
        reactors.Add(ent)
        Return ent
    End Function

    Public Function addArc(ByRef ent As sArcType) As sArcType
        addLayer(ent.layer)
        arcs.Add(ent)
        Return ent
    End Function

    Public Function addBlockRef(ByRef ent As sBlockReference) As sBlockReference
        addLayer(ent.layer)
        blockRefs.Add(ent)
        Return ent
    End Function

    Public Function addCircle(ByRef ent As sCircleType) As sCircleType
        addLayer(ent.layer)
        circles.Add(ent)
        Return ent
    End Function

    Public Function addLine(ByRef ent As slineType) As slineType
        addLayer(ent.layer)
        lines.Add(ent)
        Return ent
    End Function

    Public Function addPolyline(ByRef ent As sPolylineType) As sPolylineType
        addLayer(ent.layer)
        polylines.Add(ent)
        Return ent
    End Function

    Public Function addLinearDimension(ByRef ent As sLinearDimension) As sLinearDimension
        addLayer(ent.layer)
        linearDimensions.Add(ent)
        Return ent
    End Function

    Public Function addAngularDimension(ByRef ent As sAngularDimension) As sAngularDimension
        addLayer(ent.layer)
        angularDimensions.Add(ent)
        Return ent
    End Function

    Public Function addTable(ByRef ent As sTable) As sTable
        addLayer(ent.layer)
        tables.Add(ent)
        Return ent
    End Function

    Public Function addSimpleBlock(ByRef ent As sSimpleBlock) As sSimpleBlock
        addLayer(ent.layer)
        simpleBlocks.Add(ent)
        Return ent
    End Function


    ''' <summary>
    ''' Nothing entries are skipped and a Nothing list is allowed; the input list is returned
    ''' unchanged.
    ''' </summary>
    Public Function importSimpleblocksFromList(ByRef sbList As List(Of sSimpleBlock)) As List(Of sSimpleBlock)
        If Not sbList Is Nothing Then
            For Each el In sbList
                If Not el Is Nothing Then
                    addSimpleBlock(el)
                End If
            Next
        End If
        Return sbList
    End Function


    Public Function addHatch(ByRef ent As sHatchType) As sHatchType
        addLayer(ent.layer)
        hatches.Add(ent)
        Return ent
    End Function

    Public Function addLabel(ByRef ent As sTextType) As sTextType
        addLayer(ent.layer)
        labels.Add(ent)
        Return ent
    End Function

    Public Function addTopoPoint(ByRef ent As sTopoPointType) As sTopoPointType
        addLayer(ent.layer)
        topoPoints.Add(ent)
        Return ent
    End Function

    Public Function addPoint(ByRef ent As sPointType) As sPointType
        addLayer(ent.layer)
        points.Add(ent)
        Return ent
    End Function


    ''' <summary>
    ''' For x = 0, y = 0, width 10, height 5, the vertices are (0,0), (10,0), (10,5), (0,5), and
    ''' closed joins the last back to the first.
    ''' </summary>
    Public Function addRectangle(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, Optional layerName As String = "0") As sPolylineType
        'created clockwise from lower left

        Dim EE As New sPolylineType(layerName)
        EE.addVertex(New sVertexType(x, y, 0))
        EE.addVertex(New sVertexType(x + width, y, 0))
        EE.addVertex(New sVertexType(x + width, y + height, 0))
        EE.addVertex(New sVertexType(x, y + height, 0))

        EE.closed = True
        addLayer(EE.layer)
        polylines.Add(EE)
        Return EE
    End Function

    ''' <summary>
    ''' Same corners as addRectangle, but stored as a hatch so the area is filled and drawn in the
    ''' hatch pass.
    ''' </summary>
    Public Function addFilledRectangle(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, Optional layerName As String = "0") As sPolylineType
        'created clockwise from lower left

        Dim EE As New sHatchType(layerName)
        EE.addVertex(New sVertexType(x, y, 0))
        EE.addVertex(New sVertexType(x + width, y, 0))
        EE.addVertex(New sVertexType(x + width, y + height, 0))
        EE.addVertex(New sVertexType(x, y + height, 0))

        EE.closed = True
        addLayer(EE.layer)
        hatches.Add(EE)
        Return EE
    End Function

    ''' <summary>
    ''' An existing layer with the same name wins and the argument is discarded; the caller always
    ''' gets the stored instance.
    ''' </summary>
    Public Function addLayer(ByRef lay As sLayerClass) As sLayerClass
        If Not layers.Contains(lay.name) Then
            layers.Add(lay, lay.name)
        End If
        Return layers.Item(lay.name)
    End Function

    Public Function addLayer(ByVal name As String) As sLayerClass
        If Not layers.Contains(name) Then
            ' Layers created implicitly get colour 7 and the "Continuous" linetype.
            layers.Add(New sLayerClass(name, 7, "Continuous"), name)
        End If
        Return layers.Item(name)
    End Function

    ''' <summary>
    ''' Returns the first reactor with a matching tag, or Nothing.
    ''' </summary>
    Friend Function findReactorByTag(tag As String) As sReactor
        For Each el In reactors
            If el.Tag = tag Then Return el

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Removes only the first reactor carrying the tag.
    ''' </summary>
    Friend Function removeReactorByTag(tag As String) As Boolean
        Dim reactor = findReactorByTag(tag)
        If Not reactor Is Nothing Then
            Me.reactors.Remove(reactor)
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Flattens any layer collection into a list in insertion order; the list holds the same layer
    ''' objects, not clones.
    ''' </summary>
    Friend Function getLayersList(ByRef layerCollection As Collection) As List(Of sLayerClass)
        Dim nl As New List(Of sLayerClass)

        For Each lyr As sLayerClass In layerCollection
            nl.Add(lyr)
        Next
        Return nl
    End Function

    'returns the layer if it exists, adds it first if not if add_if_missing = True
    Friend Function getLayer(name As String, add_if_missing As Boolean) As sLayerClass
        If layers.Contains(name) Then
            Return layers.Item(name)
        ElseIf add_if_missing Then
            Return Me.addLayer(name)
        End If
        Return Nothing
    End Function

    Friend Function cloneLayerCollection() As Collection
        Dim nl As New Collection

        ' Each layer goes through its clone method, so edits to the returned collection leave this
        ' table's layer objects alone.
        For Each lyr As sLayerClass In layers
            nl.Add(lyr.clone, lyr.name)
        Next
        Return nl
    End Function

    ''' <summary>
    ''' Clones into a keyed Collection first; a duplicate name in importLayers makes the keyed Add
    ''' throw.
    ''' </summary>
    Friend Function importLayersList(ByRef importLayers As List(Of sLayerClass), replaceAll As Boolean, updateExisting As Boolean) As Collection
        Dim nl As New Collection

        For Each lyr In importLayers
            nl.Add(lyr.clone, lyr.name)
        Next

        Return Me.importLayerCollection(nl, replaceAll, updateExisting)

    End Function

    Friend Function importLayerCollection(ByRef importLayers As Collection, replaceAll As Boolean, updateExisting As Boolean) As Collection
        ' Clearing also removes layer "0" unless the imported set brings it back.
        If replaceAll Then
            layers.Clear()
        End If

        For Each lyr As sLayerClass In importLayers
            If Not getLayer(lyr.name, False) Is Nothing Then
                If updateExisting = True Then
                    ' Replacement is remove then add, so an updated layer moves to the end of the
                    ' collection's iteration order.
                    layers.Remove(lyr.name)
                    Me.addLayer(lyr.clone)
                End If
            Else
                Me.addLayer(lyr.clone)
            End If
        Next
        ' Returns the live layer table, not a copy.
        Return layers
    End Function

    ''' <summary>
    ''' Expects one layer per line as tag, name, colour, linetype, on/off state and line weight,
    ''' split by commas or, if no comma is found, by tabs. Lines starting with "#" are skipped.
    ''' </summary>
    Friend Function importLayersFromFileToCollection(filename As String) As Collection
        Dim txtLine As StreamReader = Nothing
        Try
            Dim s As String
            Dim retc As New Collection
            txtLine = New StreamReader(filename)
            Dim temp(4) As String
            While txtLine.EndOfStream = False

                s = txtLine.ReadLine
                If Microsoft.VisualBasic.Strings.Left(s, 1) <> "#" Then
                    Dim m = s.Split(",")
                    If m.Length = 1 Then
                        m = s.Split(vbTab)
                    End If
                    For i = 0 To m.Length - 1
                        m(i) = m(i).Trim
                    Next

                    ' A non-comment line with fewer than six fields, an empty line included,
                    ' throws here or below, and the catch makes the whole import return Nothing.
                    Dim lay As New sLayerClass(m(1), Val(m(2)), m(3))
                    lay.tag = m(0)
                    ' Any state other than "ON", in any case, turns the layer off.
                    If m(4).ToUpper <> "ON" Then lay.isLayerON = False
                    Dim newLw As Integer = Val(m(5))
                    ' A weight of 0, or text that Val reads as 0, keeps the layer's default
                    ' weight.
                    If newLw > 0 Then
                        lay.lineWeight = newLw
                    End If

                    ' With duplicate names in the file, the first line wins.
                    If Not retc.Contains(lay.name) Then
                        retc.Add(lay, lay.name)
                    End If
                End If
            End While
            txtLine.Close()
            Return retc
        Catch ex As Exception
            If txtLine IsNot Nothing Then txtLine.Close()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Without a break point this is one straight line; with one it is a start-break-end polyline.
    ''' Either way the arrowhead is built from the final segment ending at endPnt.
    ''' </summary>
    Friend Function renderLeaderLine(ByRef startPnt As sVertexType, ByRef endPnt As sVertexType, ByRef breakPnt As sVertexType, scale As Double, style As Integer, layerName As String) As sSimpleBlock
        Dim sb As New sSimpleBlock(layerName)

        Dim line As slineType
        If breakPnt Is Nothing Then
            'draw a single line with a title
            line = New slineType(startPnt, endPnt, layerName)
            sb.addEntity(line, False)
        Else
            'only style 0 is this which draws a line with a break
            Dim milin As New sPolylineType(layerName)
            milin.addVertex(startPnt)
            milin.addVertex(breakPnt)
            milin.addVertex(endPnt)

            sb.addEntity(milin, False)

            line = New slineType(breakPnt, endPnt, layerName)
        End If
        sb.addEntity(line.getArrowHead(scale, 30, False), False)
        Return sb
    End Function

    ''' <summary>
    ''' Only topo points are candidates. min_distance shrinks to each closer hit, so the nearest
    ''' point strictly inside the starting radius wins. With radius 1 and points at 0.8 and 0.3, the
    ''' one at 0.3 is returned; with no hit the result is Nothing.
    ''' </summary>
    Public Function snap_to_point(sX As Double, sY As Double, min_distance As Double, snapMode As Integer) As sVertexType
        Dim pointer As New sVertexType(sX, sY, 0)

        Dim snappedVertex As New sVertexType(sX, sY, 0)

        Dim snapFlag As Boolean = False

        For Each pt In topoPoints
            Dim distanceToPoint As Double = pointer.distanceToVertex(pt.position)
            If distanceToPoint < min_distance Then
                snappedVertex.x = pt.position.x
                snappedVertex.y = pt.position.y
                min_distance = distanceToPoint
                snapFlag = True
            End If
        Next

        If snapFlag Then
            Return snappedVertex
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns True if any reactor reports Item2 for this pointer position; with f_useReactors off,
    ''' no events are raised and the result is False.
    ''' </summary>
    Public Function checkReactors(ByRef pointer As sPointerType) As Boolean
        Dim p = New sVertexType(pointer.X, pointer.Y, 0)
        ' Only the first mouse-button state is used to tell a click from a hover.
        Dim clicked = pointer.mouseDown(0)
        Dim flag_overReactor = False

        If f_useReactors Then
            For Each reactor In Me.reactors

                Dim flags = reactor.ManageHighlight(p, clicked)

                ' Item2 gates any event. Item1 then chooses between clicked or entered, decided by
                ' the button state, and exited.
                If flags.Item2 = True Then
                    flag_overReactor = True
                    If flags.Item1 = True Then
                        If clicked Then
                            Dim e As New EventArgsReactor With {
                            .ReactorTag = reactor.Tag,
                            .ReactorType = reactor.ReactorType,
                            .message = "CLICKED"
                        }
                            RaiseEvent ReactorPointerClicked(Me, e)
                        Else
                            Dim e As New EventArgsReactor With {
                            .ReactorTag = reactor.Tag,
                            .ReactorType = reactor.ReactorType,
                            .message = "POINTER_ENTERED"
                        }
                            RaiseEvent ReactorPointerEntered(Me, e)
                        End If
                    Else
                        Dim e As New EventArgsReactor With {
                        .ReactorTag = reactor.Tag,
                        .ReactorType = reactor.ReactorType,
                        .message = "POINTER_EXITED"
                    }
                        RaiseEvent ReactorPointerExited(Me, e)
                    End If
                End If

            Next
        End If

        Return flag_overReactor
    End Function

    ''' <summary>
    ''' Carries the reactor's tag and type plus one of "CLICKED", "POINTER_ENTERED" or
    ''' "POINTER_EXITED".
    ''' </summary>
    Public Class EventArgsReactor
        Inherits EventArgs
        Public Property ReactorTag As String
        Public Property ReactorType As String
        Public Property message As String
    End Class

    ''' <summary>
    ''' Declared as plain EventHandler, so handlers receive EventArgs and must cast to
    ''' EventArgsReactor to read the tag.
    ''' </summary>
    Public Event ReactorPointerEntered As EventHandler
    Public Event ReactorPointerExited As EventHandler
    Public Event ReactorPointerClicked As EventHandler


End Class
End Namespace
