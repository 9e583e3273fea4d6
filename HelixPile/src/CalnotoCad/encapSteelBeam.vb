' Draws a steel beam into CAD entity collections in two views: a side view with square or angled
' end cuts and an optional break mark, and a cross-section view. Both drawing methods read the
' wrapped beam's sizes (D, bf, tf, tw, tP), scale them through parentDS.convDXtoBig, and build
' every point by stepping from a start point with themA_deg, using angles in degrees. The beam's
' Type selects the profile geometry in each view. renderWithCuts only wraps renderWithCutsSimple:
' it creates a block on the given layer, fills it, and then appends it to the caller's collection.
Namespace CalnotoCad
    Friend Class encapSteelBeam
        ''' <summary>
        ''' Set once by the constructor; every drawing method reads its dimensions, Type and IsFlat
        ''' from this beam.
        ''' </summary>
        Friend thisBeam As MOD_SteelBeams.SteelBeam
        Dim supportBlock As New classEntitiesCollection


        Sub New(ByRef beam As MOD_SteelBeams.SteelBeam)
            Me.thisBeam = beam
        End Sub

        ''' <summary>
        ''' Builds a fresh sSimpleBlock on layerName with colour "ByLayer", lets
        ''' renderWithCutsSimple fill it, and only then adds it to blck.
        ''' </summary>
        Friend Function renderWithCuts(ByRef blck As classEntitiesCollection, ByRef parentDS As CalnotoCad.encapDesignSection, startX As Double, startZ As Double, rotation As Double, beamLength As Double, cutOffLength As Double, layerName As String, Optional startCutAngle As Double = 90, Optional endCutAngle As Double = 90)
            Dim SimpleBlock As New sSimpleBlock(layerName, "ByLayer")
            Me.renderWithCutsSimple(SimpleBlock, parentDS, startX, startZ, rotation, beamLength, cutOffLength, layerName, startCutAngle, endCutAngle)
            blck.addSimpleBlock(SimpleBlock)
        End Function
        ''' <summary>
        ''' Draws the beam's side view from (startX, startZ) along rotation: the outer edges, the
        ''' start end, then either a closing line or a break mark at the far end, and finally the
        ''' inner lines whose offset depends on Type.
        ''' </summary>
        Friend Function renderWithCutsSimple(ByRef simpleBlock As sSimpleBlock, ByRef parentDS As CalnotoCad.encapDesignSection, startX As Double, startZ As Double, rotation As Double, beamLength As Double, cutOffLength As Double, layerName As String, Optional startCutAngle As Double = 90, Optional endCutAngle As Double = 90)
            Dim toCut As Boolean
            Dim cutBeamLength As Double
            Dim lastCutAngle As Double
            ' A break is drawn only when cutOffLength is positive and shorter than beamLength
            ' times |sin(startCutAngle)|; for example, with beamLength 10 and a 30° start cut the
            ' limit is 5, so a cutOffLength of 4 cuts and 6 draws the full beam.
            If cutOffLength > 0 And cutOffLength < beamLength * System.Math.Abs(Math.Sin(Math.PI * startCutAngle / 180)) Then
                toCut = True
                cutBeamLength = cutOffLength
                lastCutAngle = endCutAngle

                If startCutAngle <> 90 Then
                    ' Turns the cut-off measure back into a length along the beam: 4 / sin 30° = 8
                    ' drawing units.
                    cutBeamLength /= System.Math.Abs(Math.Sin(Math.PI * startCutAngle / 180))
                End If

            Else
                toCut = False
                cutBeamLength = beamLength
                lastCutAngle = endCutAngle
            End If
            Dim startPoint = New sVertexType(startX, startZ, 0)
            Dim EndPoint = startPoint.themA_deg(rotation, cutBeamLength)
            Dim beamSection = parentDS.convDXtoBig(Me.thisBeam.D)
            ' Each cut ray is half the depth long and runs at its own cut angle, so a 90° cut
            ' against a 0° rotation gives a square end.
            Dim startCutRay = startPoint.themA_deg(startCutAngle, beamSection / 2)
            Dim endCutRay = EndPoint.themA_deg(lastCutAngle, beamSection / 2)
            ' Despite its name, beamAxis is the start cut line through the start point; every edge
            ' below is trimmed between it and beamCutLine.
            Dim beamAxis = New slineType(startPoint, startCutRay, "0", "ByLayer")
            Dim beamCutLine = New slineType(EndPoint, endCutRay, "0", "ByLayer")
            ' The outer edges sit half the depth either side of the centre line and run parallel
            ' to rotation for cutBeamLength.
            Dim startUpperPoint = startPoint.themA_deg(rotation + 90, beamSection / 2)
            Dim startLowPoint = startPoint.themA_deg(rotation - 90, beamSection / 2)
            Dim beamUpperLine = New slineType(startUpperPoint, startUpperPoint.themA_deg(rotation, cutBeamLength), "0", "ByLayer")
            Dim beamLowLine = New slineType(startLowPoint, startLowPoint.themA_deg(rotation, cutBeamLength), "0", "ByLayer")

            ' These four intersections are the outline's corners on the two cut lines and serve as
            ' the end points of the end lines and the break mark.
            Dim pointCutStartUp = beamUpperLine.calcIntersectionWithLine(beamAxis)
            Dim pointCutStartLow = beamLowLine.calcIntersectionWithLine(beamAxis)
            Dim pointCutEndUp = beamUpperLine.calcIntersectionWithLine(beamCutLine)
            Dim pointCutEndLow = beamLowLine.calcIntersectionWithLine(beamCutLine)

            Dim squaredFlangUp = New slineType(startUpperPoint, startUpperPoint.themA_deg(rotation, cutBeamLength), "0", "ByLayer")
            Dim squaredFlangLow = New slineType(startLowPoint, startLowPoint.themA_deg(rotation, cutBeamLength), "0", "ByLayer")


            ' Extending or trimming the edges to meet both cut lines keeps angled ends closed;
            ' each entity added here is moved onto layerName.
            Dim rotFlangeCutStartUp As sEntityGeneric = squaredFlangUp.calcExtendtoMeetLines(beamAxis, beamCutLine)
            simpleBlock.addEntity(rotFlangeCutStartUp, True).layer = layerName
            Dim rotFlangeCutStartLow As sEntityGeneric = squaredFlangLow.calcExtendtoMeetLines(beamAxis, beamCutLine)
            simpleBlock.addEntity(rotFlangeCutStartLow, True).layer = layerName
            simpleBlock.addEntity(New slineType(pointCutStartUp, pointCutStartLow, "0", "ByLayer"), True).layer = layerName
            Dim filletPoint As sVertexType

            ' If there is no break, a straight line closes the far end between the two edge
            ' corners.
            If Not toCut Then
                simpleBlock.addEntity(New slineType(pointCutEndUp, pointCutEndLow, "0", "ByLayer"), True).layer = layerName

            ElseIf Me.thisBeam.Type = 1 Then
                filletPoint = New slineType(pointCutEndUp, pointCutEndLow, "0", "ByLayer").getMidPoint
                Dim polyline = New sPolylineType(layerName, "ByLayer")
                Dim polybulge = 0.25
                Dim vUp = New sPolylineVertexType(pointCutEndUp, 0) With {.bulge = polybulge}
                Dim vFillet = New sPolylineVertexType(filletPoint, 0) With {.bulge = -polybulge}
                Dim vLow = New sPolylineVertexType(pointCutEndLow, 0) With {.bulge = -polybulge}
                Dim vend = New sPolylineVertexType(filletPoint, 0)
                polyline.addVertex(vUp)
                polyline.addVertex(vFillet)
                polyline.addVertex(vLow)
                polyline.addVertex(vend)
                simpleBlock.addEntity(polyline, True)
            Else
                ' Other types get a zig-zag break whose size is set by a third of the section
                ' depth.
                Dim rayDist = beamSection / 3
                Dim vUpEndVert As sVertexType
                Dim vLowEndVert As sVertexType
                ' For a positive end cut angle the zig-zag starts one step beyond the upper corner
                ' and ends beyond the lower one; for zero or negative angles the two corners swap
                ' roles.
                If lastCutAngle > 0 Then
                    vUpEndVert = pointCutEndUp.themA_deg(lastCutAngle, rayDist)
                    vLowEndVert = pointCutEndLow.themA_deg(lastCutAngle - 180, rayDist)
                Else
                    vUpEndVert = pointCutEndLow.themA_deg(lastCutAngle, rayDist)
                    vLowEndVert = pointCutEndUp.themA_deg(lastCutAngle - 180, rayDist)

                End If

                Dim polyline = New sPolylineType(layerName, "ByLayer")
                ' Each end steps back two thirds of the depth against the cut direction and then
                ' kinks by 0.66 of a step, at −120° on the upper side and +60° on the lower side,
                ' so the two kinks point in opposite directions.
                Dim vUp2 = vUpEndVert.themA_deg(lastCutAngle - 180, rayDist * 2)
                Dim vUp2b = vUp2.themA_deg(lastCutAngle - 120, rayDist * 0.66)
                Dim vLow2 = vLowEndVert.themA_deg(lastCutAngle, rayDist * 2)
                Dim vLow2b = vLow2.themA_deg(lastCutAngle + 60, rayDist * 0.66)
                polyline.addVertex(vUpEndVert)
                polyline.addVertex(vUp2)
                polyline.addVertex(vUp2b)
                polyline.addVertex(vLow2b)
                polyline.addVertex(vLow2)
                polyline.addVertex(vLowEndVert)
                simpleBlock.addEntity(polyline, True)
            End If

            ' Sets the inner-line offset from the centre line: half the web for flat Type 0
            ' (dashed), the inner flange faces for other Type 0 (continuous), and half the depth
            ' less tP for Type 1 or less tw for Type 2 (dashed); any other Type leaves it at 0.
            Dim ditancefromEdge As Double
            Dim lineType = "Dash"
            Select Case Me.thisBeam.Type
                Case 0
                    If Me.thisBeam.IsFlat Then
                        ditancefromEdge = parentDS.convDXtoBig(Me.thisBeam.tw) / 2
                    Else
                        ditancefromEdge = beamSection / 2 - parentDS.convDXtoBig(Me.thisBeam.tf)
                        lineType = "Continuous"
                    End If
                Case 1
                    ditancefromEdge = beamSection / 2 - parentDS.convDXtoBig(Me.thisBeam.tP)
                Case 2
                    ditancefromEdge = beamSection / 2 - parentDS.convDXtoBig(Me.thisBeam.tw)
            End Select


            ' Type 1 alone draws five extra line pairs, using the two tables index for index.
            Dim belleviAngle() As Integer = {10, 20, 35, 50, 75}
            Dim belleviRatio() As Double = {0.04, 0.057, 0.095, 0.125, 0.1}

            If Me.thisBeam.Type = 1 Then
                Dim beamAxis1 = New slineType(startPoint, EndPoint, layerName, "ByLayer")
                For i = 0 To belleviAngle.Length - 1
                    ' Each pair sits at offset times cos(angle) from the axis; with an offset of
                    ' 10 the 10° entry gives about 9.85 and the 75° entry about 2.59.
                    Dim alpha1 = ditancefromEdge * Math.Cos(Math.PI * belleviAngle(i) / 180)
                    Dim offset1 = beamAxis1.calcOffset(alpha1)
                    Dim offset2 = beamAxis1.calcOffset(-alpha1)

                    Dim squaredFlangUp1 = offset1.calcExtendtoMeetLines(beamAxis, beamCutLine)
                    Dim squaredFlangLow2 = offset2.calcExtendtoMeetLines(beamAxis, beamCutLine)
                    Dim distRatio1 = System.Math.Abs(Math.Sin(Math.PI * lastCutAngle / 180))
                    ' With a break, the second vertex of each line moves by ratio × offset /
                    ' |sin(lastCutAngle)| in the −rotation direction, with the opposite sign on
                    ' the lower line; for ratio 0.04, an offset of 10 and a 90° cut this is 0.4.
                    If toCut Then
                        squaredFlangUp1.vertex(1) = squaredFlangUp1.vertex(1).themA_deg(-rotation, belleviRatio(i) * ditancefromEdge / distRatio1)
                        squaredFlangLow2.vertex(1) = squaredFlangLow2.vertex(1).themA_deg(-rotation, -belleviRatio(i) * ditancefromEdge / distRatio1)
                    End If
                    simpleBlock.addEntity(squaredFlangUp1, True)
                    simpleBlock.addEntity(squaredFlangLow2, True)

                Next

            End If


            ' The two main inner lines sit at ditancefromEdge either side of the start point, are
            ' trimmed to both cut lines, and take layerName and the line type chosen above.
            Dim flangePointUp = startPoint.themA_deg(rotation + 90, ditancefromEdge)
            Dim flangePointLow = startPoint.themA_deg(rotation - 90, ditancefromEdge)

            Dim flangeLineUp = New slineType(flangePointUp, flangePointUp.themA_deg(rotation, cutBeamLength), "0", "ByLayer")
            Dim flangeLineLow = New slineType(flangePointLow, flangePointLow.themA_deg(rotation, cutBeamLength), "0", "ByLayer")

            Dim rotFlangeCutEndUp = simpleBlock.addEntity(flangeLineUp.calcExtendtoMeetLines(beamAxis, beamCutLine), True)
            rotFlangeCutEndUp.layer = layerName
            rotFlangeCutEndUp.lineType = lineType
            Dim rotFlangeCutEndLow = simpleBlock.addEntity(flangeLineLow.calcExtendtoMeetLines(beamAxis, beamCutLine), True)
            rotFlangeCutEndLow.layer = layerName
            rotFlangeCutEndLow.lineType = lineType
        End Function

        ''' <summary>
        ''' Draws the cross-section centred on (startX, startZ), with the depth running along
        ''' rotation and the flange width across it, straight into blck.
        ''' </summary>
        Friend Function renderSection(ByRef blck As classEntitiesCollection, ByRef parentDS As CalnotoCad.encapDesignSection, startX As Double, startZ As Double, rotation As Double, layerName As String)

            Dim beamSection = parentDS.convDXtoBig(Me.thisBeam.D)
            Dim flangWidth = parentDS.convDXtoBig(Me.thisBeam.bf)
            Dim tFlang = parentDS.convDXtoBig(Me.thisBeam.tf)
            Dim webThick = parentDS.convDXtoBig(Me.thisBeam.tw)
            Dim PlateThick = parentDS.convDXtoBig(Me.thisBeam.tP)

            Dim startPoint = New sVertexType(startX, startZ, 0)

            ' beamStart and beamEnd lie half the depth either side of the centre, and the two
            ' first vertices lie half the flange width either side of beamStart.
            Dim beamStart = startPoint.themA_deg(rotation, -beamSection / 2)
            Dim beamEnd = startPoint.themA_deg(rotation, beamSection / 2)

            Dim firstVertexLow = beamStart.themA_deg(rotation - 90, flangWidth / 2)
            Dim firstVertexUp = beamStart.themA_deg(rotation + 90, flangWidth / 2)

            Dim beamCenterLine = New slineType(beamStart, beamEnd, "0", "ByLayer") With {.layer = layerName}

            ' beamAxis is the outer face at beamStart; offsetting it by D gives the opposite face,
            ' and offsetting by tf or D − tf gives the inner flange faces.
            Dim beamAxis = New slineType(firstVertexUp, firstVertexLow, "0", "ByLayer") With {.layer = layerName}

            Dim line1, line2, line3, rayst1, rayst2, rayst3, rayst4 As slineType

            Select Case Me.thisBeam.Type
                ' Type 0 draws both outer faces, the web lines at ±tw/2 trimmed between the inner
                ' flange faces, each inner flange face trimmed from its tip to the web, and the
                ' tips cut to flange thickness.
                Case 0
                    line1 = beamAxis.calcOffset(beamSection)
                    line2 = beamAxis.calcOffset(beamSection - tFlang)
                    line3 = beamAxis.calcOffset(tFlang)

                    rayst1 = beamCenterLine.calcOffset(webThick / 2)
                    rayst2 = beamCenterLine.calcOffset(-webThick / 2)
                    rayst3 = beamCenterLine.calcOffset(flangWidth / 2)
                    rayst4 = beamCenterLine.calcOffset(-flangWidth / 2)

                    blck.addLine(beamAxis)
                    blck.addLine(line1)
                    blck.addLine(rayst1.calcExtendtoMeetLines(line2, line3))
                    blck.addLine(rayst2.calcExtendtoMeetLines(line2, line3))
                    blck.addLine(line2.calcExtendtoMeetLines(rayst4, rayst2))

                    blck.addLine(line2.calcExtendtoMeetLines(rayst3, rayst1))
                    blck.addLine(line3.calcExtendtoMeetLines(rayst4, rayst2))
                    blck.addLine(line3.calcExtendtoMeetLines(rayst3, rayst1))
                    blck.addLine(rayst4.calcExtendtoMeetLines(beamAxis, line3))
                    blck.addLine(rayst4.calcExtendtoMeetLines(line2, line1))
                    blck.addLine(rayst3.calcExtendtoMeetLines(beamAxis, line3))
                    blck.addLine(rayst3.calcExtendtoMeetLines(line2, line1))

                ' Type 1 is two concentric circles: the outer one of diameter D and the inner one
                ' with its radius reduced by tP.
                Case 1
                    Dim rcircle = New sCircleType(startPoint, beamSection / 2) With {.layer = layerName}
                    Dim rcircle2 = New sCircleType(startPoint, beamSection / 2 - PlateThick) With {.layer = layerName}
                    blck.addCircle(rcircle)
                    blck.addCircle(rcircle2)
                ' Type 2 draws the four outer faces untrimmed and an inner rectangle inset by tw
                ' on every side, with its corners made by trimming the inset lines against each
                ' other.
                Case 2
                    line1 = beamAxis.calcOffset(beamSection)
                    line2 = beamAxis.calcOffset(beamSection - webThick)
                    line3 = beamAxis.calcOffset(webThick)
                    rayst1 = beamCenterLine.calcOffset(flangWidth / 2)
                    rayst2 = beamCenterLine.calcOffset(-flangWidth / 2)

                    Dim ray21 = beamCenterLine.calcOffset(flangWidth / 2 - webThick)
                    Dim ray22 = beamCenterLine.calcOffset(-flangWidth / 2 + webThick)

                    blck.addLine(beamAxis)
                    blck.addLine(line1)
                    blck.addLine(rayst1)
                    blck.addLine(rayst2)

                    blck.addLine(ray21.calcExtendtoMeetLines(line2, line3))
                    blck.addLine(ray22.calcExtendtoMeetLines(line2, line3))
                    blck.addLine(line2.calcExtendtoMeetLines(ray22, ray21))
                    blck.addLine(line3.calcExtendtoMeetLines(ray22, ray21))

                ' Type 3 draws only the +bf/2 side of the centre line: a web between rayst5 and
                ' rayst6 that is tw thick, and flanges tf thick whose free ends lie on the centre
                ' line, since line7 sits at D − tf from the outer face.
                Case 3
                    Dim beamAxis2 = New slineType(firstVertexUp, beamStart, "0", "ByLayer") With {.layer = layerName}
                    Dim rayst5 = beamCenterLine.calcOffset(flangWidth / 2)
                    Dim rayst6 = rayst5.calcOffset(-webThick)
                    Dim line5 = beamAxis2.calcOffset(tFlang)
                    Dim line6 = beamAxis2.calcOffset(beamSection)
                    Dim line7 = line5.calcOffset(beamSection - 2 * tFlang)

                    blck.addLine(beamAxis2)
                    blck.addLine(rayst5)
                    blck.addLine(beamCenterLine.calcExtendtoMeetLines(line6, line7))
                    blck.addLine(beamCenterLine.calcExtendtoMeetLines(line5, beamAxis2))
                    blck.addLine(rayst6.calcExtendtoMeetLines(line5, line7))
                    blck.addLine(line5.calcExtendtoMeetLines(rayst6, beamCenterLine))

                    ' Any Type other than 0 to 3 matches no case, so nothing is added to blck.
                    blck.addLine(line6)

                    blck.addLine(line7.calcExtendtoMeetLines(rayst6, beamCenterLine))
            End Select

        End Function
    End Class
End Namespace
