' Defines the dimension, table and block entities of a drawing, each built from simpler line,
' polyline, arc and text entities that it generates itself. The linear and angular dimensions and
' the table follow one cycle. Editing calls such as move or rotateDeg set cacheDirty. On the next
' draw, render rebuilds the cached child entities from the stored points and settings, and every
' child is then drawn. The drawing collection passed to draw and render supplies the settings that
' change the layout, such as inline dimension text. sSimpleBlock keeps no cache: it draws its
' entities directly and builds its bounding box as the union of theirs.
Imports System.Drawing.Drawing2D
Imports GeometryLibrary
Imports HelixPile.CalnotoCad
Namespace CalnotoCad
    ''' <summary>
    ''' A dimension measured between two points. Its lines, arrows and label are regenerated into
    ''' entities by render whenever cacheDirty is set.
    ''' </summary>
    Public Class sLinearDimension
        Inherits sEntityGeneric
        ''' <summary>
        ''' End-style codes compared against arrowStyle. Only LD_endType_ARROW produces geometry in
        ''' render; the other codes add no end marks.
        ''' </summary>
        Friend Const LD_endType_NONE As Integer = 0, LD_endType_ARROW As Integer = 1, LD_endType_TICK As Integer = 2, LD_endType_CIRCLE As Integer = 3
        ''' <summary>
        ''' Orientation codes. The constructor resets any value outside 0 to 2 to aligned.
        ''' </summary>
        Friend Const LD_orientation_ALLIGNED As Integer = 0, LD_orientation_VERTICAL As Integer = 1, LD_orientation_HORIZONTAL As Integer = 2


        ''' <summary>
        ''' Two measured points. The constructor orders them so that vertex(0) has the smaller y.
        ''' </summary>
        Friend vertex(1) As sVertexType
        Friend dimOffset As Double = 1
        Friend textHeight As Double = 0.5
        ''' <summary>
        ''' When set, this text replaces the measured length in the label.
        ''' </summary>
        Friend textOverride As String
        Friend textRotation As Double = 0
        Friend textAlligned As Boolean = True
        Friend textDecimals As Integer = 2
        Friend unit As Integer = 0
        Friend orientation As Integer = 0
        Friend arrowStyle As Integer = 1
        Friend arrowSize As Double = 0.5
        Friend useJagLine As Boolean = False
        Friend useExtLines As Boolean = True

        ''' <summary>
        ''' Cache of generated child entities. It is cleared and refilled by every render call and
        ''' drawn as a whole by draw.
        ''' </summary>
        Friend entities As New List(Of sEntityGeneric)
        ''' <summary>
        ''' The four jog points of the most recent jagged render, kept apart from the polyline that
        ''' render adds to entities.
        ''' </summary>
        Friend jagLine As sPolylineType


        ''' <summary>
        ''' The base constructor always receives layer "0" and "ByLayer", so lay and col are applied
        ''' afterwards. arrowSize is derived from the text height, for example 0.5 * 0.7 = 0.35.
        ''' </summary>
        Public Sub New(ver1 As sVertexType, ver2 As sVertexType, orient As Integer, offset As Double, txtHeight As Double, Optional lay As String = "0", Optional col As String = "ByLayer")
            MyBase.New("0", "ByLayer")

            ' Stores clones, so later edits to the caller's vertices don't move the dimension. For
            ' example, (5,8) and (2,3) are stored as vertex(0) = (2,3) and vertex(1) = (5,8).
            If ver1.y < ver2.y Then
                vertex(0) = ver1.clone
                vertex(1) = ver2.clone
            Else
                vertex(0) = ver2.clone
                vertex(1) = ver1.clone
            End If
            Layer = lay
            Color = col
            If orient > 2 Or orient < 0 Then
                orient = 0
            End If
            orientation = orient
            dimOffset = offset
            textHeight = txtHeight
            arrowSize = txtHeight * 0.7
        End Sub

        ''' <summary>
        ''' Returns the box of the offset dimension line only, built the same way as in render. The
        ''' result is cached in boundBox until move or rotateDeg clears it.
        ''' </summary>
        Public Overrides Function getBoundBox() As RectangleF
            Dim ltpX As Double = vertex(0).x
            Dim ltpY As Double = vertex(0).y
            Dim lbpX As Double = vertex(1).x
            Dim lbpY As Double = vertex(1).y
            Dim pta As New sVertexType
            Dim ptb As New sVertexType
            Dim Ptext As sVertexType = getMidPoint()
            Dim offLine As slineType
            ' Vertical places both reference points on the midpoint's x, and horizontal places
            ' them on the midpoint's y. The offset line is therefore parallel to the chosen axis.
            Select Case orientation
                Case LD_orientation_ALLIGNED
                    pta.x = ltpX
                    pta.y = ltpY
                    ptb.x = lbpX
                    ptb.y = lbpY
                Case LD_orientation_VERTICAL
                    Dim tempX As Double = Ptext.x
                    pta.x = tempX
                    pta.y = ltpY
                    ptb.x = tempX
                    ptb.y = lbpY
                Case LD_orientation_HORIZONTAL
                    Dim tempY As Double = Ptext.y
                    pta.x = ltpX
                    pta.y = tempY
                    ptb.x = lbpX
                    ptb.y = tempY
            End Select
            Dim temp As New slineType(ltpX, ltpY, lbpX, lbpY, Layer, "ByLayer")
            Dim templw As New slineType(pta, ptb, Layer, "ByLayer")
            offLine = templw.calcOffset(dimOffset)
            Dim tempBound As RectangleF = Nothing
            ' The box is computed only when none is cached, so a change to dimOffset alone leaves
            ' the old box in place.
            If boundBox = Nothing Then
                tempBound.X = Math.Min(offLine.vertex(0).x, offLine.vertex(1).x)
                tempBound.Y = Math.Min(offLine.vertex(0).y, offLine.vertex(1).y)
                tempBound.Width = Math.Abs(offLine.vertex(0).x - offLine.vertex(1).x)
                tempBound.Height = Math.Abs(offLine.vertex(0).y - offLine.vertex(1).y)
                boundBox = tempBound
            End If
            Return boundBox
        End Function

        Public Function length() As Double
            Return vertex(0).distanceToVertex(vertex(1))
        End Function
        ''' <summary>
        ''' Midpoint of the two measured points with z forced to 0. For example, (2,3) and (6,9)
        ''' give (4,6,0).
        ''' </summary>
        Public Function getMidPoint() As sVertexType
            Return New sVertexType(vertex(0).x + (vertex(1).x - vertex(0).x) / 2, vertex(0).y + (vertex(1).y - vertex(0).y) / 2, 0)
        End Function


        ''' <summary>
        ''' The vertices are reference objects and are moved in place. Clearing boundBox and setting
        ''' cacheDirty makes the next getBoundBox and draw rebuild from the new positions.
        ''' </summary>
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            For Each ver In vertex
                ver.move(dx, dy, dz)
            Next
            boundBox = Nothing
            cacheDirty = True
        End Sub
        Friend Overrides Sub rotateDeg(angleDeg As Double)
            For Each ver In vertex
                ver.rotateDeg(angleDeg)
            Next
            boundBox = Nothing
            cacheDirty = True
        End Sub

        ''' <summary>
        ''' Sets dimOffset so that the dimension line passes through the given point, shifted by
        ''' extraOffset. Vertical example: midpoint x = 10, point x = 4, extra = 1 gives 10 - 4 - 1
        ''' = 5. Horizontal example: point y = 12, midpoint y = 5, extra = 1 gives 8. Aligned leaves
        ''' the local at 0, so dimOffset becomes 0.
        ''' </summary>
        Public Function setOffsetFromThroughPoint(ByRef throughVertex As sVertexType, extraOffset As Double) As Double
            Dim throughVertex_offset As Double
            Dim textInsertionP As sVertexType = getMidPoint()
            Select Case orientation
                Case LD_orientation_VERTICAL
                    throughVertex_offset = (textInsertionP.x - throughVertex.x) - extraOffset
                Case LD_orientation_HORIZONTAL
                    throughVertex_offset = (throughVertex.y - textInsertionP.y) + extraOffset
                Case LD_orientation_ALLIGNED
            End Select
            dimOffset = throughVertex_offset
            Return throughVertex_offset
        End Function

        ''' <summary>
        ''' Rebuilds the children only when cacheDirty is set, then draws each cached child. If
        ''' anything throws, the children are rebuilt but not drawn during this call.
        ''' </summary>
        Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
            Try
                If cacheDirty Then
                    render(caller)
                End If
                For Each ent In entities
                    ent.draw(surf, caller, scale)
                Next
            Catch ex As Exception
                render(caller)
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds every child entity from the two vertices and the current settings, then clears
        ''' cacheDirty. Several results depend on the caller's settings: inline text, vertical text
        ''' auto-rotation, and always-horizontal vertical text.
        ''' </summary>
        Friend Sub render(ByRef caller As classEntitiesCollection)
            Dim Ltpx As Double = vertex(0).x
            Dim Ltpy As Double = vertex(0).y
            Dim Lbpx As Double = vertex(1).x
            Dim Lbpy As Double = vertex(1).y
            Dim pta As New sVertexType
            Dim ptb As New sVertexType

            ' Cleared first so that repeated renders don't pile up duplicate children.
            entities.Clear()

            Dim Ptext As sVertexType = getMidPoint()

            Select Case orientation
                Case LD_orientation_ALLIGNED
                    pta.x = Ltpx
                    pta.y = Ltpy
                    ptb.x = Lbpx
                    ptb.y = Lbpy
                Case LD_orientation_VERTICAL
                    Dim tempX As Double = Ptext.x
                    pta.x = tempX
                    pta.y = Ltpy
                    ptb.x = tempX
                    ptb.y = Lbpy
                Case LD_orientation_HORIZONTAL
                    Dim tempY As Double = Ptext.y
                    pta.x = Ltpx
                    pta.y = tempY
                    ptb.x = Lbpx
                    ptb.y = tempY
            End Select
            Dim temp As New slineType(Ltpx, Ltpy, Lbpx, Lbpy, Layer, "ByLayer") ' From border points
            Dim tempLw As New slineType(pta, ptb, Layer, "ByLayer") ' from ref points
            ' offLine is the reference line moved by dimOffset. Its two ends anchor the dimension
            ' line, extension lines, ticks and arrows. lineAngle is the angle from its first to
            ' its second reference point.
            Dim offLine As slineType = tempLw.calcOffset(dimOffset)
            Dim polarTemp As sPolar = tempLw.vertex(0).ThemBproper(tempLw.vertex(1))
            Dim lineAngle As Double = polarTemp.getAngleDeg()

            Dim text As String
            If textOverride IsNot Nothing Then
                text = textOverride
            Else
                ' The value is rounded to textDecimals and then formatted with the fixed
                ' two-decimal pattern.
                text = String.Format("{0:0.00}", Math.Round(tempLw.length, textDecimals))
            End If
            ' Text width is estimated as height * characters * 0.7. For example, "10.00" at height
            ' 0.5 gives 1.75. On an offLine of length 10, spaceEither = (10 - 1.75) / 2 = 4.125,
            ' which is the gap left on each side of the label.
            Dim TextWidth As Double = textHeight * text.Length * 0.7
            Dim spaceEither As Double = (offLine.length - TextWidth) / 2
            ' When the label is wider than the line, spaceEither is negative and no dimension line
            ' segments are built here. The label is then placed off the line further down.
            If Not (spaceEither < 0) Then
                ' line1 runs from the first end toward the middle, and line2 runs from the second
                ' end back toward it, each spaceEither long. Between them they leave a gap the
                ' width of the text.
                Dim line1 As New slineType(offLine.vertex(0), offLine.vertex(0).themA_deg(lineAngle, spaceEither), Layer, "ByLayer")
                Dim line2 As New slineType(offLine.vertex(1), offLine.vertex(1).themA_deg(lineAngle + 180, spaceEither), Layer, "ByLayer")


                ' With inline text the line is split around the label. line2 is added here, and
                ' line1 is added by the jagged or plain branch below.
                If caller.settingDimensionTextInline Then
                    entities.Add(line2)
                End If
                ' The jagged line is a polyline on layer "DIMENSIONS" through four jog points
                ' built from line1's midpoint at lineAngle + 90 and related angles. Its last
                ' vertex closes the gap only when the text is not inline.
                If useJagLine Then
                    Dim tempMidpt As sVertexType = line1.getMidPoint
                    Dim tempAngle As Double = lineAngle + 90
                    Dim jogSize As Double = textHeight * 0.8
                    Dim jog1 As sVertexType = tempMidpt.themA_deg(tempAngle + 90, jogSize)
                    Dim jog2 As sVertexType = jog1.themA_deg(tempAngle - 30, jogSize * 0.66)
                    Dim jog4 As sVertexType = tempMidpt.themA_deg(tempAngle - 90, jogSize)
                    Dim jog3 As sVertexType = jog4.themA_deg(tempAngle + 150, jogSize * 0.66)

                    Dim tempLine As New sPolylineType("DIMENSIONS", "ByLayer")
                    tempLine.addVertex(line1.vertex(0))
                    tempLine.addVertex(jog1)
                    tempLine.addVertex(jog2)
                    tempLine.addVertex(jog3)
                    tempLine.addVertex(jog4)
                    If caller.settingDimensionTextInline Then
                        tempLine.addVertex(line1.vertex(1))
                    Else
                        tempLine.addVertex(line2.vertex(0))
                    End If

                    ' Only the four jog points are kept in jagLine; the start and end vertices are
                    ' left out.
                    Dim tempLineJag As New sPolylineType(Layer, "ByLayer")
                    tempLineJag.addVertex(jog1)
                    tempLineJag.addVertex(jog2)
                    tempLineJag.addVertex(jog3)
                    tempLineJag.addVertex(jog4)
                    jagLine = tempLineJag
                    entities.Add(tempLine)
                Else
                    If caller.settingDimensionTextInline Then
                        entities.Add(line1)
                    Else
                        ' Without inline text, one unbroken line joins the two ends of offLine,
                        ' because line2 starts at offLine's second end.
                        entities.Add(New slineType(line1.vertex(0), line2.vertex(0), line1.Layer, "ByLayer"))
                    End If
                End If
            End If

            ' Dashed extension lines join each measured point to the matching end of offLine.
            ' Without them, a cross tick is drawn at each end of offLine instead, 1.5 * arrowSize
            ' to each side.
            If useExtLines Then
                Dim ext1 As New slineType(temp.vertex(0), offLine.vertex(0), "0", "ByLayer") With {.lineType = "DASH", .Layer = Layer} 'Extension line 1
                Dim ext2 As New slineType(temp.vertex(1), offLine.vertex(1), "0", "ByLayer") With {.lineType = "DASH", .Layer = Layer} 'Extension line 2
                entities.Add(ext1)
                entities.Add(ext2)
            Else
                Dim tick1P1 As sVertexType = offLine.vertex(0)
                Dim tick2P1 As sVertexType = offLine.vertex(1)
                Dim tick1 As New slineType(tick1P1.themA_deg(lineAngle - 90, arrowSize * 1.5), tick1P1.themA_deg(lineAngle + 90, arrowSize * 1.5), Layer, "ByLayer")
                Dim tick2 As New slineType(tick2P1.themA_deg(lineAngle - 90, arrowSize * 1.5), tick2P1.themA_deg(lineAngle + 90, arrowSize * 1.5), Layer, "ByLayer")
                entities.Add(tick1)
                entities.Add(tick2)
            End If

            ' Arrowheads are two strokes at ±30° from the line direction at each end of offLine.
            ' Each stroke is arrowSize long, and the second end uses lineAngle + 180 so its head
            ' points the other way.
            Dim arrowSizeUsed As Double = arrowSize
            Select Case arrowStyle
                Case LD_endType_ARROW
                    Dim arrowLeft1P1 As sVertexType = offLine.vertex(0)
                    Dim arrowRight1P1 As sVertexType = offLine.vertex(1)
                    Dim arrowLeft1 As New slineType(arrowLeft1P1, arrowLeft1P1.themA_deg(lineAngle + 30, arrowSizeUsed), Layer, "ByLayer")
                    Dim arrowRight1 As New slineType(arrowLeft1P1, arrowLeft1P1.themA_deg(lineAngle - 30, arrowSizeUsed), Layer, "ByLayer")
                    entities.Add(arrowLeft1)
                    entities.Add(arrowRight1)

                    Dim arrowLeft2 As New slineType(arrowRight1P1, arrowRight1P1.themA_deg(lineAngle + 180 + 30, arrowSizeUsed), Layer, "ByLayer")
                    Dim arrowRight2 As New slineType(arrowRight1P1, arrowRight1P1.themA_deg(lineAngle + 180 - 30, arrowSizeUsed), Layer, "ByLayer")
                    entities.Add(arrowLeft2)
                    entities.Add(arrowRight2)

            End Select

            Dim textIPt As New sVertexType
            Dim textOffsetedLine As slineType
            ' When the text doesn't fit or isn't inline, it sits beside the line. The offset is
            ' -textHeight / 4 when lineAngle is below 270 and textHeight * 1.2 otherwise. Inline
            ' text is offset by half its height.
            If spaceEither < 0 Or Not caller.settingDimensionTextInline Then
                If lineAngle - 90 < 180 Then 'up'
                    textOffsetedLine = offLine.calcOffset(-textHeight / 4)
                Else
                    textOffsetedLine = offLine.calcOffset(textHeight * 1.2)
                End If
            Else
                textOffsetedLine = offLine.calcOffset(textHeight / 2)
            End If
            textIPt = textOffsetedLine.getMidPoint
            Dim angleDeg As Double
            ' Aligned text follows the line at 90 minus its angle; otherwise the stored
            ' textRotation is used.
            If textAlligned = True Then
                angleDeg = 90 - polarTemp.getAngleDeg()
            Else
                angleDeg = textRotation
            End If

            ' Angles beyond ±180 are brought back by 180° so the text doesn't read upside down,
            ' and supp drops the insertion point by one text height to compensate. For example,
            ' 190 becomes 10.
            Dim supp As Double = 0
            If angleDeg > 180 Then
                angleDeg = angleDeg - 180
                supp = textHeight
            ElseIf angleDeg < -180 Then
                angleDeg = angleDeg + 180
                supp = textHeight
            End If
            ' Alignment code 10 is used for centred text, and 1 for text placed beside the line.
            Dim textAlignment As Integer = 10 ' center, center
            Dim extraOffset As Double = 0

            Select Case orientation
                Case LD_orientation_VERTICAL
                    ' For vertical dimensions whose label is longer than the measured span: with
                    ' auto-rotate the text turns horizontal and is nudged by half a text height,
                    ' and in every case the full dimension line is added again.
                    If TextWidth > tempLw.length Then
                        If caller.settingVertTextAutoRotate Then
                            angleDeg = 0
                            textAlignment = 1 'top to left'
                            extraOffset = textHeight / 2
                            supp = textHeight / 2
                        End If
                        entities.Add(New slineType(offLine.vertex(0), offLine.vertex(1), Layer, "ByLayer")) ' If text won't fit in the available space, we draw the line again below the text
                    End If
                    ' Without auto-rotate, vertical text is either always horizontal or always
                    ' turned to 90°. When it is horizontal and not inline, it is aligned beside
                    ' the line like the auto-rotated case.
                    If Not caller.settingVertTextAutoRotate Then
                        If caller.settingVertTextAlwaysHorizontal Then
                            angleDeg = 0
                            If Not caller.settingDimensionTextInline Then
                                textAlignment = 1
                                extraOffset = textHeight / 2
                            End If
                        Else
                            angleDeg = 90
                        End If
                    End If


            End Select
            ' extraOffset shifts the text in x and supp lowers it in y from the midpoint of the
            ' offset text line.
            Dim text1 As New sTextType(text, textIPt.x + extraOffset, textIPt.y - supp, textHeight, angleDeg, layer, "ByLayer")
            text1.alignment = textAlignment
            entities.Add(text1)


            cacheDirty = False
        End Sub

    End Class

    ''' <summary>
    ''' An angle dimension defined by a vertex and one point on each ray. It draws an arc of radius
    ''' dimOffset, marks on both rays and an angle label, all cached until cacheDirty is set.
    ''' </summary>
    Public Class sAngularDimension
        Inherits sEntityGeneric
        Friend Const LD_endType_NONE As Integer = 0, LD_endType_ARROW As Integer = 1, LD_endType_TICK As Integer = 2, LD_endType_CIRCLE As Integer = 3
        ''' <summary>
        ''' Orientation codes. The constructor resets any value outside 0 to 1 to 0.
        ''' </summary>
        Friend Const AD_orientation_CLOCKWISE As Integer = 0, AD_orientation_COUNTERCLOCKWISE As Integer = 1

        Friend angleVertex As sVertexType
        Friend ray1Vertex As sVertexType
        Friend ray2Vertex As sVertexType

        Friend dimOffset As Double = 1
        Friend textHeight As Double = 0.5
        Friend textOverride As String
        Friend textRotation As Double = 0
        Friend textAlligned As Boolean = True
        Friend textDecimals As Integer = 2
        Friend unit As Integer = 0
        Friend orientation As Integer = 0
        Friend arrowStyle As Integer = 1
        Friend arrowSize As Double = 0.5
        Friend useExtLines As Boolean = True

        Friend lines As New List(Of slineType)
        Friend arcs As New List(Of sArcType)
        Friend textEnt As sTextType

        ''' <summary>
        ''' Unlike the linear dimension, the given vertex objects are stored themselves rather than
        ''' cloned. Moving them elsewhere therefore moves this dimension, and move here moves them
        ''' for any other holder.
        ''' </summary>
        Public Sub New(angleVert As sVertexType, startRayPt As sVertexType, endRayPt As sVertexType, orient As Integer, offset As Double, Optional lay As String = "0", Optional col As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            angleVertex = angleVert
            ray1Vertex = startRayPt
            ray2Vertex = endRayPt
            Layer = lay
            Color = col
            If orient > 1 Or orient < 0 Then
                orient = 0
            End If
            orientation = orient
            dimOffset = offset
        End Sub

        ''' <summary>
        ''' Rebuilds when cacheDirty is set, then draws lines, arcs and finally the label. textEnt
        ''' exists only after a render, so the first draw relies on cacheDirty being set.
        ''' </summary>
        Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
            Try
                If cacheDirty Then
                    render()
                End If
                For Each line In lines
                    line.draw(surf, caller, scale)
                Next
                For Each arc In arcs
                    arc.draw(surf, caller, scale)
                Next
                textEnt.draw(surf, caller, scale)
            Catch ex As Exception
                render()
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the arc, the ray marks and the label from the three points, then clears
        ''' cacheDirty.
        ''' </summary>
        Private Sub render()
            lines.Clear()
            arcs.Clear()
            Dim dimensionArc As New sArcType With {.color = color, .layer = layer}
            dimensionArc.definebyCenterAndPoints(angleVertex, dimOffset, ray1Vertex, ray2Vertex, True)
            arcs.Add(dimensionArc)
            ' The sweep is wrapped into 0 to 360. For example, an arc from 300° to 270° gives -30
            ' + 360 = 330.
            Dim arcAngle As Double = (dimensionArc.endAngle - dimensionArc.startAngle)
            If arcAngle < 0 Then arcAngle = arcAngle + 360
            Dim text As String
            If textOverride IsNot Nothing Then
                text = textOverride
            Else
                ' Default label with one decimal and a degree sign, for example "45.0°".
                text = String.Format("{0:0.0}°", Math.Round(arcAngle, textDecimals))
            End If

            Dim arcMid As sVertexType
            Dim middleAngle As Double
            If dimensionArc.startAngle < dimensionArc.endAngle Then
                middleAngle = (90 + dimensionArc.startAngle + arcAngle) Mod 360
            Else
                middleAngle = (90 + dimensionArc.startAngle + arcAngle / 2) Mod 360
            End If
            ' This first label position is replaced below by one computed from the ray angles.
            arcMid = angleVertex.themA_deg(middleAngle, dimOffset + textHeight)

            Dim ray1Angle As Double = angleVertex.ThemBproper(ray1Vertex).getAngleDeg()
            Dim ray2Angle As Double = angleVertex.ThemBproper(ray2Vertex).getAngleDeg()

            ' The label direction halves the clockwise sweep from ray 1 to ray 2 (the angles are
            ' azimuths, clockwise from +y). Rays at 0° and 90° give 45°, and a text rotation of
            ' 360 - 45 = 315.
            Dim raySweep As Double = ((ray2Angle - ray1Angle) Mod 360 + 360) Mod 360
            Dim lineAngle As Double = ((ray1Angle + raySweep / 2) Mod 360 + 360) Mod 360
            Dim textRotation As Double = 360 - lineAngle
            ' The label sits just outside the arc, at dimOffset plus 0.3 text heights. For a
            ' bisector between 90 and 270 the text is flipped by 180° and pushed out one more text
            ' height. For example, a bisector of 200 gives a rotation of 160 - 180 = -20.
            Dim supp As Double = dimOffset + 0.3 * textHeight
            If (lineAngle > 90 And lineAngle < 270) Then
                textRotation = textRotation - 180
                supp = supp + textHeight
            End If

            arcMid = angleVertex.themA_deg(lineAngle, supp)

            ' The points where each ray crosses the arc. Marks 3 * textHeight long are centred on
            ' them, and shorter crosses one textHeight long are centred on the vertex.
            Dim ray1OffsetP As sVertexType = angleVertex.themA_deg(ray1Angle, dimOffset)
            Dim ray2OffsetP As sVertexType = angleVertex.themA_deg(ray2Angle, dimOffset)
            Dim extensionLen As Double = textHeight
            Dim line1a As New slineType(ray1OffsetP.themA_deg(ray1Angle - 180, extensionLen * 1.5), ray1OffsetP.themA_deg(ray1Angle, extensionLen * 1.5), "DIMENSIONS", "ByLayer")

            Dim line2a As New slineType(ray2OffsetP.themA_deg(ray2Angle - 180, extensionLen * 1.5), ray2OffsetP.themA_deg(ray2Angle, extensionLen * 1.5), "DIMENSIONS", "ByLayer")

            lines.Add(line1a)
            lines.Add(line2a)

            Dim line1b As New slineType(angleVertex.themA_deg(ray1Angle - 180, extensionLen / 2), angleVertex.themA_deg(ray1Angle, extensionLen / 2), "DIMENSIONS", "ByLayer")
            Dim line2b As New slineType(angleVertex.themA_deg(ray2Angle - 180, extensionLen / 2), angleVertex.themA_deg(ray2Angle, extensionLen / 2), "DIMENSIONS", "ByLayer")
            lines.Add(line1b)
            lines.Add(line2b)
            ' The chord between the two ray points is used as the room available for the label,
            ' compared with the same 0.7-per-character width estimate as the linear dimension.
            Dim textWidthLine As New slineType(ray1OffsetP, ray2OffsetP, "0", "ByLayer")
            Dim wFactor As Double = 45
            Dim align As Integer = 10
            Dim supp2 As Double = 0
            Dim supp3 As Double = 0
            ' When the label doesn't fit, it turns horizontal with alignment 1 and is lowered by
            ' half a text height. It is shifted left by its own estimated width when the bisector
            ' is past 180. wFactor also changes sign, which turns the small marks at the arc ends
            ' the other way.
            If textWidthLine.length < text.Length * textHeight * 0.7 Then
                align = 1
                supp2 = textHeight / 2
                If lineAngle > 180 Then
                    supp3 = text.Length * textHeight * 0.7
                End If
                textRotation = 0
                wFactor = -wFactor
            End If
            textEnt = New sTextType(text, arcMid.x - supp3, arcMid.y - supp2, textHeight, textRotation, layer, color) With {
                .alignment = align
            }

            ' Two short strokes at each ray point, angled ±wFactor (45°) from the ray direction,
            ' mark the ends of the arc.
            Dim line1Inc As New slineType(ray1OffsetP, ray1OffsetP.themA_deg(ray1Angle - 180 - wFactor, extensionLen), "DIMENSIONS", "ByLayer")
            Dim line2Inc As New slineType(ray1OffsetP, ray1OffsetP.themA_deg(ray1Angle + wFactor, extensionLen), "DIMENSIONS", "ByLayer")
            lines.Add(line1Inc)
            lines.Add(line2Inc)

            Dim line1Inc2 As New slineType(ray2OffsetP, ray2OffsetP.themA_deg(ray2Angle - 180 + wFactor, extensionLen), "DIMENSIONS", "ByLayer")
            Dim line2Inc2 As New slineType(ray2OffsetP, ray2OffsetP.themA_deg(ray2Angle - wFactor, extensionLen), "DIMENSIONS", "ByLayer")
            lines.Add(line1Inc2)
            lines.Add(line2Inc2)
            cacheDirty = False
        End Sub

        ''' <summary>
        ''' Moves the three stored vertices and marks the cache for rebuilding.
        ''' </summary>
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            ray1Vertex.move(dx, dy, dz)
            ray2Vertex.move(dx, dy, dz)
            angleVertex.move(dx, dy, dz)
            cacheDirty = True
        End Sub
        Friend Overrides Sub rotateDeg(angleDeg As Double)
            ray1Vertex.rotateDeg(angleDeg)
            ray2Vertex.rotateDeg(angleDeg)
            angleVertex.rotateDeg(angleDeg)
            cacheDirty = True
        End Sub

    End Class


    ''' <summary>
    ''' A grid of text cells with an optional header row and a translucent background. The lines and
    ''' texts are generated by render from tableContents and the size settings.
    ''' </summary>
    Public Class sTable
        Inherits sEntityGeneric

        Friend lines As New List(Of slineType)
        Friend texts As New List(Of sTextType)
        Friend insertionPt As New sVertexType
        Friend textHt As Double = 0.5
        ''' <summary>
        ''' Row height, set by the constructor to 1.5 * textHt, for example 0.75 for a text height
        ''' of 0.5.
        ''' </summary>
        Friend rowHt As Double
        Friend width As Double = 40
        Friend columnCount As Integer = 2
        Friend rowCount As Integer = 1
        Friend scale As Double = 1
        Friend headerText As String
        Friend clearBack As Boolean = True
        Friend backColor As Integer = 7
        Friend backAlpha As Integer = 50
        Friend alignCenter As Boolean = True
        Friend drawLines As Boolean = True

        ''' <summary>
        ''' One string array per row, in the order addRow was called. Rows may have different
        ''' lengths.
        ''' </summary>
        Friend tableContents As New List(Of String())

        Public Sub New(insertionPoint As sVertexType, textHeight As Double, totalWidth As Double, columns As Integer, Optional header As String = Nothing,
                       Optional lay As String = "0", Optional col As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            insertionPt = insertionPoint
            textHt = textHeight
            rowHt = textHt * 1.5
            width = totalWidth
            columnCount = columns
            If header IsNot Nothing Then
                headerText = header
            End If
            layer = lay
            color = col
        End Sub

        ''' <summary>
        ''' Adds the given cells as one row. The cache is not marked dirty, so the row shows up on
        ''' the next render.
        ''' </summary>
        Friend Sub addRow(ParamArray stringArray As String())
            tableContents.Add(stringArray)
        End Sub
        ''' <summary>
        ''' Height is the number of rows times rowHt, plus 1.2 * rowHt for a header. For example,
        ''' three rows at 0.75 with a header give 2.25 + 0.9 = 3.15.
        ''' </summary>
        Friend Function getHeight() As Double
            Dim totalHeight As Double = tableContents.Count * rowHt
            If headerText IsNot Nothing Then totalHeight += rowHt * 1.2
            Return totalHeight
        End Function

        ''' <summary>
        ''' The background is filled first, then the lines, then the texts, so text stays on top.
        ''' The rectangle uses insertionPt.x and the negated insertionPt.y with the table width and
        ''' getHeight.
        ''' </summary>
        Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
            Try
                If cacheDirty Then
                    render()
                End If
                If clearBack Then
                    Dim totalHeight As Double = getHeight()
                    surf.FillRectangle(caller.getBrushFromColor(CStr(backColor), "0", backAlpha), New RectangleF(insertionPt.x, -insertionPt.y, width, totalHeight))
                End If
                If drawLines Then
                    For Each line In lines
                        line.draw(surf, caller, scale)
                    Next
                End If
                For Each text As sTextType In texts
                    text.draw(surf, caller, scale)
                Next

            Catch ex As Exception
                render()
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the grid at customOrigin when one is given, otherwise at insertionPt. Only
        ''' renderToBlock passes a custom origin.
        ''' </summary>
        Private Sub render(Optional customOrigin As sVertexType = Nothing)
            Dim origin As sVertexType
            If customOrigin IsNot Nothing Then
                origin = customOrigin
            Else : origin = insertionPt
            End If

            lines.Clear()
            texts.Clear()


            Dim rowColOffset As Double = rowHt

            ' Relative column edges, evenly spaced. For example, a width of 40 over 2 columns
            ' gives 0, 20 and 40.
            Dim colX_values(columnCount + 1) As Object
            Dim colWidth As Double = width / columnCount
            For n As Integer = 0 To columnCount
                colX_values(n) = colWidth * n
            Next
            Dim p0 As New sVertexType(origin.x, origin.y, 0)
            ' A header adds a top border and a centred title 1.2 times larger, and moves the start
            ' of the body p0 down by 1.2 * rowHt.
            If headerText IsNot Nothing Then
                lines.Add(New slineType(origin.x, origin.y, origin.x + width, origin.y, layer, color))
                p0 = New sVertexType(origin.x, origin.y - rowHt * 1.2, 0)
                Dim headerTxt As New sTextType(headerText, origin.x + width / 2, origin.y - textHt * 1.4, textHt * 1.2, 0, layer, color) With {.alignment = 10}
                texts.Add(headerTxt)
            End If

            Dim pf As New sVertexType(p0.x, p0.y - tableContents.Count * rowHt, 0)
            Dim tableHor_low As New slineType(p0.x, p0.y, p0.x + width, p0.y, layer, color)
            Dim tableVert_right As New slineType(origin, pf, layer, color)
            lines.Add(tableHor_low)
            lines.Add(tableVert_right)

            ' One horizontal line per row, each offset by a further rowHt from the line at p0.
            For n As Integer = 1 To tableContents.Count
                lines.Add(tableHor_low.calcOffset(rowHt * n))
            Next
            ' Column dividers are offsets of the line from origin down to pf. Inner dividers have
            ' their top moved to p0.y so they don't cross the header, and only the last one runs
            ' the full height.
            For n As Integer = 1 To columnCount
                Dim line As slineType = tableVert_right.calcOffset(-colX_values(n))
                If n <> columnCount Then line.vertex(0).y = p0.y
                lines.Add(line)
            Next
            Dim text As sTextType
            Dim content As String()
            For i = 0 To tableContents.Count - 1
                content = tableContents(i)
                For j = 0 To tableContents(i).GetLength(0) - 1
                    ' Cells start left-aligned at the column edge plus one row height, and rowHt *
                    ' i lower per row. With alignCenter they are moved to the column centre, for
                    ' example 20 + (40 - 20) / 2 = 30 across a 40-wide, two-column table.
                    text = New sTextType(content(j), p0.x + colX_values(j) + rowColOffset, p0.y - rowHt * i - textHt * 1.2, textHt, 0, layer, color)
                    Try
                        If alignCenter Then
                            text.insertP.x = p0.x + colX_values(j) + (colX_values(j + 1) - colX_values(j)) / 2
                            text.alignment = 10
                        End If

                    Catch ex As Exception : End Try
                    texts.Add(text)
                Next
            Next
            cacheDirty = False
        End Sub

        ''' <summary>
        ''' Renders at the given origin and copies the generated lines and texts into block. Setting
        ''' cacheDirty afterwards makes the next draw rebuild at insertionPt.
        ''' </summary>
        Friend Function renderToBlock(ByRef block As classEntitiesCollection, origin As sVertexType) As classEntitiesCollection
            render(origin)
            cacheDirty = True

            For Each line In lines
                block.addLine(line)
            Next
            For Each text As sTextType In texts
                block.addLabel(text)
            Next
            Return block
        End Function

        ''' <summary>
        ''' Only the insertion point moves; render rebuilds the grid there on the next draw.
        ''' </summary>
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            insertionPt.move(dx, dy, dz)
            cacheDirty = True
        End Sub
    End Class

    ''' <summary>
    ''' A named group of entities drawn together. Its bounding box is the union of its members'
    ''' boxes.
    ''' </summary>
    Public Class sSimpleBlock
        Inherits sEntityGeneric

        Friend Const SB_type_LEVEL_INTICATOR As Integer = 5
        Friend blockName As String
        Friend position As New sVertexType(0, 0, 0)
        Friend scale As New sVertexType(1, 1, 1)
        Friend rotation As Double = 0
        Friend entities As New List(Of sEntityGeneric)
        Friend insertionPt As New sVertexType

        Public Sub New(Optional lay As String = "0", Optional col As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            layer = lay
            color = col
        End Sub

        ''' <summary>
        ''' Unless keepLayer is set, the entity is moved onto this block's layer before it is
        ''' stored. The same object is stored, so the caller's reference sees the change.
        ''' </summary>
        Friend Function addEntity(ByRef ent As sEntityGeneric, Optional keepLayer As Boolean = False) As sEntityGeneric
            If Not keepLayer Then
                ent.Layer = layer
            End If
            entities.Add(ent)
            Return ent
        End Function
        ''' <summary>
        ''' Adds the same entity objects that blck holds, so both blocks share them. Relayering here
        ''' also changes them inside blck.
        ''' </summary>
        Friend Function importFromSimpleBlock(ByRef blck As sSimpleBlock, Optional keepLayer As Boolean = False) As sSimpleBlock
            For Each ent In blck.entities
                If Not keepLayer Then
                    ent.Layer = layer
                End If
                entities.Add(ent)
            Next
            Return Me
        End Function

        ''' <summary>
        ''' Draws members in insertion order. The first exception stops the remaining members from
        ''' drawing in this call.
        ''' </summary>
        Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef entScale As Double) As Boolean
            Try
                For Each ent In entities
                    ent.draw(surf, caller, entScale)
                Next
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Corners go counter-clockwise from (x, y) and the polyline is closed. It is added through
        ''' addEntity with keepLayer False, so it ends up on the block's layer whatever layerName
        ''' is.
        ''' </summary>
        Public Function addRectangle(x As Double, y As Double, width As Double, height As Double, Optional layerName As String = "0") As sPolylineType
            Dim ret As New sPolylineType(layerName, "ByLayer")
            ret.addVertex(New sVertexType(x, y, 0))
            ret.addVertex(New sVertexType(x + width, y, 0))
            ret.addVertex(New sVertexType(x + width, y + height, 0))
            ret.addVertex(New sVertexType(x, y + height, 0))
            ret.closed = True
            addEntity(ret)
            Return ret
        End Function

        ''' <summary>
        ''' Starts from ±10,000,000 and widens to each member's box. With no members it falls back
        ''' to the base class box.
        ''' </summary>
        Public Overrides Function getBoundBox() As RectangleF
            Dim ret As RectangleF
            Dim flag As Boolean = False
            Dim minX, maxX, minY, maxY As Double
            Dim maxRange As Integer = 10000000
            minX = maxRange
            minY = maxRange
            maxX = -maxRange
            maxY = -maxRange
            For Each ent In entities
                Dim tempbound As RectangleF = ent.getBoundBox
                recalcBound(minX, maxX, minY, maxY, tempbound)
                flag = True
            Next
            If flag Then
                boundBox = New RectangleF(minX, minY, maxX - minX, maxY - minY)
                ret = boundBox
            Else
                ret = MyBase.getBoundBox()
            End If
            Return ret
        End Function
        Private Sub recalcBound(ByRef minX As Double, ByRef maxX As Double, ByRef minY As Double, ByRef maxY As Double, tempbound As RectangleF)
            minX = Math.Min(minX, tempbound.X)
            maxX = Math.Max(maxX, tempbound.X + tempbound.Width)
            minY = Math.Min(minY, tempbound.Y)
            maxY = Math.Max(maxY, tempbound.Y + tempbound.Height)

        End Sub


        ''' <summary>
        ''' Moves only position. The member entities stay where they are unless moveAll is called.
        ''' </summary>
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            position.move(dx, dy, dz)
        End Sub
        Friend Sub moveAll(dx As Double, dy As Double, dz As Double)
            For Each ent In entities
                ent.move(dx, dy, dz)
            Next
        End Sub
        Friend Sub rotateAll(angleDeg As Double)
            For Each ent In entities
                ent.rotateDeg(angleDeg)
            Next
        End Sub
    End Class
End Namespace
