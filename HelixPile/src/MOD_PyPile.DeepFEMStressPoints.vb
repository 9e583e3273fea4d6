' Copies pile finite-element results onto stress-point records and builds the soil and end-bearing
' spring materials for the 3D pile model. Stress points and design pile nodes are placed on the
' analysis pile by their fractional straight-line distance from the first point. The translator
' methods turn that fraction into a position on the chain of pile segments. The segment containing
' the position then supplies forces, moments, displacements and rotations at its local distance
' from the segment start, and moment and shear pairs are rotated by planAngle into global axes.
' recordUniaxialMatsDeepFEM appends materials and uses the growing list count as material ids, so
' additions and connections must stay in the shown order.
Imports DeepEx
Imports MathNet.Numerics

Partial Module MOD_PyPile

    Partial Public Class PyPile


#Region "PYPILE PROPERTIES TO STRESS POINT RESULTS WITHIN DEEPFEM"

        ''' <summary>
        ''' Fills stress.PYpileRES for each stress point by mapping the point onto the pile segments
        ''' and sampling the segment that contains it. Results at index i belong to stress point i.
        ''' A point that falls in no segment keeps whatever PYpileRES(i) already held. MyI is not
        ''' read here.
        ''' </summary>
        Public Sub ParsePilePropertiesToStressPoint(ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef pile As FEpile3D, ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Half-width of the window around the point where the bottom and top moment and shear
            ' values are sampled.
            Dim margin As Double = 0.01

            For i = 0 To stress.X.Count - 1
                Dim durx, drury, durz As Double
                ' Uses the piecewise mapping, so the point is placed proportionally along each
                ' segment by its share of the total segment length.
                TranslatorDKgeometryToAnalysisGeometryStress(stress, durx, drury, durz, i, pile)
                ' 1-based index of the current segment, used to spot the first and last segments.
                Dim ct2 = 0
                'for each segment of the PIle compare the location
                For Each s In pile.pileSegments
                    ct2 = ct2 + 1

                    ' Distance runs from the mapped point to the segment start, as the segment test.
                    Dim distance = Math.Sqrt((durx - s.xs) ^ 2 + (drury - s.ys) ^ 2 + (durz - s.zs) ^ 2)

                    ' The first segment that contains the point wins because of the Exit For
                    ' below, so a point on a shared end belongs to the earlier segment.
                    If s.Line.isInLineSegment(durx, drury, durz) Then
                        ' Inner segment ends get no offset, so only the pile's outer ends sample
                        ' at ±margin. For example, with margin 0.01 in a middle segment, both BOT
                        ' and TOP are read at distance. In the first segment, TOP is read at
                        ' distance-0.01. In the last segment, BOT is read at distance+0.01. A
                        ' single segment gets both offsets.
                        Dim deltaOriginal As Double = 0
                        Dim deltaOriginal2 As Double = 0
                        If ct2 < pile.pileSegments.Count Then
                            deltaOriginal = margin
                        End If
                        If ct2 > 1 Then
                            deltaOriginal2 = margin
                        End If
                        ' Axial force is stored with the opposite sign of the segment's N. Top and
                        ' bottom share the same value because no offset is applied.
                        stress.PYpileRES(i).Paxial = -s.GetN(distance)
                        stress.PYpileRES(i).PaxialBot = -s.GetN(distance)
                        ' XX moments come from GetM1 but XX shears come from GetQ2, and the YY
                        ' values use GetM2 and GetQ1. Keep these pairings together when changing
                        ' them.
                        stress.PYpileRES(i).MBOT_XX = s.GetM1(distance + margin - deltaOriginal)
                        stress.PYpileRES(i).MTOP_XX = s.GetM1(distance - margin + deltaOriginal2)
                        stress.PYpileRES(i).VBOT_XX = s.GetQ2(distance + margin - deltaOriginal)
                        stress.PYpileRES(i).VTOP_XX = s.GetQ2(distance - margin + deltaOriginal2)

                        stress.PYpileRES(i).MBOT_YY = s.GetM2(distance + margin - deltaOriginal)
                        stress.PYpileRES(i).MTOP_YY = s.GetM2(distance - margin + deltaOriginal2)
                        stress.PYpileRES(i).VBOT_YY = s.GetQ1(distance + margin - deltaOriginal)
                        stress.PYpileRES(i).VTOP_YY = s.GetQ1(distance - margin + deltaOriginal2)


                        'CONVERTED BASED ON 3D ANALYSIS COORDINATE
                        Dim c As Double = Math.Cos((planAngle / 360) * 2 * Math.PI)
                        Dim sn As Double = Math.Sin((planAngle / 360) * 2 * Math.PI)
                        stress.PYpileRES(i).MBOT_XX_global = stress.PYpileRES(i).MBOT_XX * c - sn * stress.PYpileRES(i).MBOT_YY
                        stress.PYpileRES(i).MTOP_XX_global = stress.PYpileRES(i).MTOP_XX * c - sn * stress.PYpileRES(i).MTOP_YY
                        stress.PYpileRES(i).MBOT_YY_global = stress.PYpileRES(i).MBOT_XX * sn + c * stress.PYpileRES(i).MBOT_YY
                        stress.PYpileRES(i).MTOP_YY_global = stress.PYpileRES(i).MTOP_XX * sn + c * stress.PYpileRES(i).MTOP_YY

                        ' The shear pair uses the opposite rotation, by -planAngle: XX_global =
                        ' VXX·cos + VYY·sin. For planAngle 90 this gives XX_global = VYY.
                        Dim c1 As Double = Math.Cos(-(planAngle / 360) * 2 * Math.PI)
                        Dim sn1 As Double = Math.Sin(-(planAngle / 360) * 2 * Math.PI)

                        stress.PYpileRES(i).VBOT_XX_global = stress.PYpileRES(i).VBOT_XX * c1 - sn1 * stress.PYpileRES(i).VBOT_YY
                        stress.PYpileRES(i).VTOP_XX_global = stress.PYpileRES(i).VTOP_XX * c1 - sn1 * stress.PYpileRES(i).VTOP_YY

                        ' Together with the cosine, sin(-angle) gives YY_global = -VXX·sin +
                        ' VYY·cos. For planAngle 90 this gives YY_global = -VXX.
                        Dim c2 As Double = Math.Cos((planAngle / 360) * 2 * Math.PI)
                        Dim sn2 As Double = Math.Sin(-(planAngle / 360) * 2 * Math.PI)

                        stress.PYpileRES(i).VBOT_YY_global = stress.PYpileRES(i).VBOT_XX * sn2 + c2 * stress.PYpileRES(i).VBOT_YY
                        stress.PYpileRES(i).VTOP_YY_global = stress.PYpileRES(i).VTOP_XX * sn2 + c2 * stress.PYpileRES(i).VTOP_YY

                        ' Displacements and rotations are read at the exact point with no margin
                        ' offset.
                        stress.PYpileRES(i).DX = s.GetDX(distance)
                        stress.PYpileRES(i).DY = s.GetDY(distance)
                        stress.PYpileRES(i).DZ = s.GetDZ(distance) 'this variable now holds the "Y" soil displacement
                        stress.PYpileRES(i).RX = s.GetRX(distance) 'this variable now holds pile torsion
                        stress.PYpileRES(i).RY = s.GetRY(distance)
                        stress.PYpileRES(i).RZ = s.GetRZ(distance) 'this variable now holds the "Y" soil displacement

                        Exit For

                    End If
                Next
            Next
            ' Only the first segment's flag is checked, and it decides the swap for every point.
            ' The swap runs after the global values are computed, so local and global XX/YY values
            ' are exchanged together.
            If pile.pileSegments(0).IsInelastic Then
                For i = 0 To stress.X.Count - 1
                    swapValue(stress.PYpileRES(i).MBOT_XX, stress.PYpileRES(i).MBOT_YY)
                    swapValue(stress.PYpileRES(i).MTOP_XX, stress.PYpileRES(i).MTOP_YY)
                    swapValue(stress.PYpileRES(i).VBOT_XX, stress.PYpileRES(i).VBOT_YY)
                    swapValue(stress.PYpileRES(i).VTOP_XX, stress.PYpileRES(i).VTOP_YY)
                    swapValue(stress.PYpileRES(i).MBOT_XX_global, stress.PYpileRES(i).MBOT_YY_global)
                    swapValue(stress.PYpileRES(i).MTOP_XX_global, stress.PYpileRES(i).MTOP_YY_global)
                    swapValue(stress.PYpileRES(i).VBOT_XX_global, stress.PYpileRES(i).VBOT_YY_global)
                    swapValue(stress.PYpileRES(i).VTOP_XX_global, stress.PYpileRES(i).VTOP_YY_global)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Exchanges two Double variables in place through ByRef.
        ''' </summary>
        Public Sub swapValue(ByRef a As Double, ByRef b As Double)
            Dim temp As Double = a
            a = b
            b = temp
        End Sub
#End Region

#Region "PYPILE PROPERTIES TO STRESS POINT RESULTS WITHIN DEEPFEM DYNAMIC ANALYSIS"

        ''' <summary>
        ''' Dynamic-analysis version that writes into the caller's Ress array instead of
        ''' stress.PYpileRES, so Ress needs at least stress.X.Count entries. Unlike the static
        ''' version, it places points on the straight chord between the pile's ends, always samples
        ''' at ±margin, and never swaps XX/YY.
        ''' </summary>
        Public Sub ParsePilePropertiesToStressPointDyna(ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef Ress As MOD_HelicalPileResults.PYpileResult(), ByRef pile As FEpile3D, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim margin As Double = 0.01

            For i = 0 To stress.X.Count - 1
                ' The fraction is the straight-line distance from the first stress point divided
                ' by the first-to-last distance. If the first and last points coincide, the result
                ' is 0/0, which is NaN, and no segment will match.
                Dim distancedimensionless = Math.Sqrt((stress.X(i) - stress.X(0)) ^ 2 + (stress.Y(i) - stress.Y(0)) ^ 2 + (stress.Z(i) - stress.Z(0)) ^ 2) / Math.Sqrt((stress.X.Last() - stress.X(0)) ^ 2 + (stress.Y.Last() - stress.Y(0)) ^ 2 + (stress.Z.Last() - stress.Z(0)) ^ 2)

                Dim durx, drury, durz As Double
                ' Interpolates linearly from the first segment's start to the last segment's end.
                ' For a bent pile this chord can leave the segments, and then isInLineSegment
                ' finds no match.
                durx = pile.pileSegments(0).xs + distancedimensionless * (pile.pileSegments.Last.xf - pile.pileSegments(0).xs)
                drury = pile.pileSegments(0).ys + distancedimensionless * (pile.pileSegments.Last.yf - pile.pileSegments(0).ys)
                durz = pile.pileSegments(0).zs + distancedimensionless * (pile.pileSegments.Last.zf - pile.pileSegments(0).zs)

                'for each segment of the PIle compare the location
                For Each s In pile.pileSegments

                    Dim distance = Math.Sqrt((durx - s.xs) ^ 2 + (drury - s.ys) ^ 2 + (durz - s.zs) ^ 2)

                    ' The first containing segment is used, and the later ones are skipped by the
                    ' Exit For below.
                    If s.Line.isInLineSegment(durx, drury, durz) Then
                        Ress(i).Paxial = -s.GetN(distance)
                        Ress(i).PaxialBot = -s.GetN(distance)
                        ' Both offsets are always applied, even at inner segment ends.
                        Ress(i).MBOT_XX = s.GetM1(distance + margin)
                        Ress(i).MTOP_XX = s.GetM1(distance - margin)
                        Ress(i).VBOT_XX = s.GetQ2(distance + margin)
                        Ress(i).VTOP_XX = s.GetQ2(distance - margin)

                        Ress(i).MBOT_YY = s.GetM2(distance + margin)
                        Ress(i).MTOP_YY = s.GetM2(distance - margin)
                        Ress(i).VBOT_YY = s.GetQ1(distance + margin)
                        Ress(i).VTOP_YY = s.GetQ1(distance - margin)


                        'CONVERTED BASED ON 3D ANALYSIS COORDINATE
                        Dim c As Double = Math.Cos((planAngle / 360) * 2 * Math.PI)
                        Dim sn As Double = Math.Sin((planAngle / 360) * 2 * Math.PI)
                        Ress(i).MBOT_XX_global = Ress(i).MBOT_XX * c - sn * Ress(i).MBOT_YY
                        Ress(i).MTOP_XX_global = Ress(i).MTOP_XX * c - sn * Ress(i).MTOP_YY
                        Ress(i).MBOT_YY_global = Ress(i).MBOT_XX * sn + c * Ress(i).MBOT_YY
                        Ress(i).MTOP_YY_global = Ress(i).MTOP_XX * sn + c * Ress(i).MTOP_YY

                        Dim c1 As Double = Math.Cos(-(planAngle / 360) * 2 * Math.PI)
                        Dim sn1 As Double = Math.Sin(-(planAngle / 360) * 2 * Math.PI)

                        Ress(i).VBOT_XX_global = Ress(i).VBOT_XX * c1 - sn1 * Ress(i).VBOT_YY
                        Ress(i).VTOP_XX_global = Ress(i).VTOP_XX * c1 - sn1 * Ress(i).VTOP_YY

                        Dim c2 As Double = Math.Cos((planAngle / 360) * 2 * Math.PI)
                        Dim sn2 As Double = Math.Sin(-(planAngle / 360) * 2 * Math.PI)

                        Ress(i).VBOT_YY_global = Ress(i).VBOT_XX * sn2 + c2 * Ress(i).VBOT_YY
                        Ress(i).VTOP_YY_global = Ress(i).VTOP_XX * sn2 + c2 * Ress(i).VTOP_YY


                        Ress(i).DX = s.GetDX(distance)
                        Ress(i).DY = s.GetDY(distance)
                        Ress(i).DZ = s.GetDZ(distance) 'this variable now holds the "Y" soil displacement
                        Ress(i).RX = s.GetRX(distance) 'this variable now holds pile torsion
                        Ress(i).RY = s.GetRY(distance)
                        Ress(i).RZ = s.GetRZ(distance) 'this variable now holds the "Y" soil displacement

                        Exit For
                    End If
                Next
            Next
        End Sub

#End Region

#Region "STRUCTURE FOR DEEPFEM SINGULAR ELASTIC ELEMENTS"
        ''' <summary>
        ''' Builds the springs for every pile node at or below Depth0. Each node gets two lateral
        ''' p-y materials, one in each direction. Then each qualifying PZElements entry and each
        ''' PZPlateElements entry gets one axial material, and each material is connected to the
        ''' analysis pile at the mapped location. tolL and yc are not read here.
        ''' </summary>
        Public Sub recordUniaxialMatsDeepFEM(ByRef systematic3D As systematicFEMmodel3D, ByRef FEpile As FEpile3D, ByRef Pile As Helical_Pile, ByRef tolL As Integer, Optional ByRef yc As Double = 0)

            Dim listofyrests As System.Collections.Generic.List(Of Double) = New Generic.List(Of Double)
            ' PileNodes is indexed 0-based, while i runs 1-based and is passed to the recorders
            ' and translator as a 1-based node number.
            Dim NumberOfNodestSoil As Integer = PileNodes.Count
            ' Declared outside the loop, so a node that matches no soil layer reuses the previous
            ' node's curves. On the very first node they would still be Nothing.
            Dim Pym1f(), Pz1f(), Pym2f(), Pz2f() As Object
            For i = 1 To NumberOfNodestSoil

                ' Nodes with z above Depth0 get no lateral springs.
                If PileNodes(i - 1).z <= Depth0 Then
                    'recorded for two directions: 1 & 2
                    If UseSoilPropertiesFromStressPoints Then
                        ' Direction 1 uses the multipliers from lateralinfo with the node's Dx,
                        ' and direction 2 uses the multipliers from lateralinfoY with Dy. Without
                        ' multipliers, both factors are 1.
                        If lateralinfo.UsePYmultipliers Then
                            ' The radial distance used to look up the multipliers is built from
                            ' the z and x offsets between the node and Pile.
                            Dim radial As Double = Math.Sqrt((-PileNodes(i - 1).z + Pile.Z) ^ 2 + (-PileNodes(i - 1).x + Pile.X) ^ 2)
                            SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(Pym1f, Pz1f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(radial).P, lateralinfo.ReturnPYmultsAtDepth(radial).y)
                            SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(Pym2f, Pz2f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(radial).P, lateralinfoY.ReturnPYmultsAtDepth(radial).y)
                        Else
                            SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(Pym1f, Pz1f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                            SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(Pym2f, Pz2f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                        End If
                    Else
                        If lateralinfo.UsePYmultipliers Then
                            'find the layer in consideration
                            For config = 1 To SoilLayers.Count
                                ' Layers are matched on zi ≥ z > zf, so a node lying exactly on a
                                ' boundary zf belongs to the next layer down.
                                If SoilLayers(config - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(config - 1).zf Then
                                    Dim radial As Double = Math.Sqrt((-PileNodes(i - 1).z + Pile.Z) ^ 2 + (-PileNodes(i - 1).x + Pile.X) ^ 2)
                                    SoilLayers(config - 1).MaterialRecorderDeepFEM(Pym1f, Pz1f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(radial).P, lateralinfo.ReturnPYmultsAtDepth(radial).y)
                                    SoilLayers(config - 1).MaterialRecorderDeepFEM(Pym2f, Pz2f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(radial).P, lateralinfoY.ReturnPYmultsAtDepth(radial).y)
                                    Exit For
                                End If
                            Next
                        Else
                            For config = 1 To SoilLayers.Count
                                If SoilLayers(config - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(config - 1).zf Then
                                    SoilLayers(config - 1).MaterialRecorderDeepFEM(Pym1f, Pz1f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                                    SoilLayers(config - 1).MaterialRecorderDeepFEM(Pym2f, Pz2f, i, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Copies the Object arrays into Double arrays for the material constructor.
                    ' The loop length comes from Pym1f, so Pz1f must have at least as many
                    ' entries. The same holds for Pym2f and Pz2f.
                    Dim SpringTry(Pym1f.GetUpperBound(0)) As Double
                    Dim SpringTryY(Pz1f.GetUpperBound(0)) As Double
                    For ct2 = 0 To Pym1f.GetUpperBound(0)
                        SpringTry(ct2) = Pym1f(ct2)
                        SpringTryY(ct2) = Pz1f(ct2)
                    Next
                    Dim SpringTry2(Pym2f.GetUpperBound(0)) As Double
                    Dim SpringTryY2(Pz2f.GetUpperBound(0)) As Double
                    For ct2 = 0 To Pym2f.GetUpperBound(0)
                        SpringTry2(ct2) = Pym2f(ct2)
                        SpringTryY2(ct2) = Pz2f(ct2)
                    Next

                    ' Each new id is the list count plus 1, so ids are 1-based and sequential. The
                    ' y array is passed before the p array.
                    systematic3D.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(systematic3D.UniaxialMaterials.Count + 1, SpringTryY, SpringTry))
                    systematic3D.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(systematic3D.UniaxialMaterials.Count + 1, SpringTryY2, SpringTry2))

                    Dim XJ, YJ, ZJ As Double
                    TranslatorDKgeometryToAnalysisGeometry(XJ, YJ, ZJ, i, FEpile)

                    ' The first two DOFs get the two materials just added. For example, if the
                    ' list held 4 before, the connection is {5,6,1,1,1,1}. The other DOFs use
                    ' material 1.
                    FEpile.addbeamtospringConnection(XJ, YJ, ZJ, FEpile.isActive, {systematic3D.UniaxialMaterials.Count - 1, systematic3D.UniaxialMaterials.Count, 1, 1, 1, 1}) 'YDOF

                End If
            Next

            'recording pipe-plate elements
            NumberOfNodestSoil = PileNodes.Count
            ' Starts at the second node, so PZElements(0) is never recorded. An element adds a
            ' material only when its recorder returns True.
            For i = 2 To NumberOfNodestSoil
                Dim XD As Double(), YU As Double()
                If PZElements(i - 1).recordUniaxialMaterialsDeepFEM(XD, YU) Then
                    systematic3D.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(systematic3D.UniaxialMaterials.Count + 1, YU, XD))
                    Dim XJ, YJ, ZJ As Double
                    TranslatorDKgeometryToAnalysisGeometry(XJ, YJ, ZJ, i, FEpile)
                    ' The axial material goes on the third DOF, and every other DOF uses material
                    ' 1.
                    FEpile.addbeamtospringConnection(XJ, YJ, ZJ, FEpile.isActive, {1, 1, systematic3D.UniaxialMaterials.Count, 1, 1, 1}) 'YDOF
                End If
            Next

            ' Plate elements find their own node among PileNodes. getnodeidDEEPFEM must return a
            ' 1-based number, because the translator subtracts 1.
            For i = 1 To PZPlateElements.Count
                Dim XD As Double(), YU As Double()
                If PZPlateElements(i - 1).recordUniaxialMaterialsDeepFEM(XD, YU) Then
                    systematic3D.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(systematic3D.UniaxialMaterials.Count + 1, YU, XD))
                    Dim foundNode As FEnode3D = PZPlateElements(i - 1).getnodeDEEPFEM(PileNodes)
                    Dim NodeNumber As Integer = PZPlateElements(i - 1).getnodeidDEEPFEM(PileNodes)
                    Dim XJ, YJ, ZJ As Double
                    TranslatorDKgeometryToAnalysisGeometry(XJ, YJ, ZJ, NodeNumber, FEpile)
                    FEpile.addbeamtospringConnection(XJ, YJ, ZJ, FEpile.isActive, {1, 1, systematic3D.UniaxialMaterials.Count, 1, 1, 1}) 'YDOF
                End If
            Next

        End Sub

        ''' <summary>
        ''' Maps stress point i onto the analysis pile and writes the position to xa, ya and za. If
        ''' no segment matches, for example when the fraction exceeds 1 or is NaN, the outputs are
        ''' left unchanged.
        ''' </summary>
        Public Sub TranslatorDKgeometryToAnalysisGeometryStress(ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef xa As Double, ByRef ya As Double, ByRef za As Double, ByRef i As Integer, ByRef fepile As FEpile3D)


            ' The fraction is the straight-line distance from the first point to point i, divided
            ' by the first-to-last distance. It is not a cumulative path length.
            Dim distancedimensionless = Math.Sqrt((stress.X(i) - stress.X(0)) ^ 2 + (stress.Y(i) - stress.Y(0)) ^ 2 + (stress.Z(i) - stress.Z(0)) ^ 2) / _
                    Math.Sqrt((stress.X.Last() - stress.X(0)) ^ 2 + (stress.Y.Last() - stress.Y(0)) ^ 2 + (stress.Z.Last() - stress.Z(0)) ^ 2)

            Dim u As Double() = New Double(fepile.pileSegments.Count - 1) {}
            Dim normL As Double = 0
            For l = 0 To fepile.pileSegments.Count - 1
                normL = normL + fepile.pileSegments(l).L
            Next

            ' u(k) is the cumulative share of total length at the end of segment k. For segments
            ' of length 2 and 6, normL = 8 and u = [0.25, 1.0].
            For k = 0 To fepile.pileSegments.Count - 2
                If k = 0 Then
                    u(k) = fepile.pileSegments(k).L / normL
                Else
                    u(k) = u(k - 1) + fepile.pileSegments(k).L / normL
                End If
            Next
            ' Forcing the last entry to exactly 1 stops floating-point rounding from leaving a
            ' fraction of 1 unmatched.
            u(fepile.pileSegments.Count - 1) = 1.0
            For k = 0 To fepile.pileSegments.Count - 1
                ' Picks the first segment whose cumulative end reaches the fraction, and residue
                ' becomes the part of the fraction inside that segment.
                If (distancedimensionless <= u(k)) Then
                    Dim residue As Double = distancedimensionless
                    If k > 0 Then
                        residue = distancedimensionless - u(k - 1)
                    End If
                    ' Local position = residue ÷ segment share, capped at 1. With the example
                    ' above, a fraction of 0.5 gives k=1, residue 0.25 and local 0.25/0.75 = 1/3,
                    ' so the point lies one third along the second segment.
                    xa = fepile.pileSegments(k).xs + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).xf - fepile.pileSegments(k).xs)
                    ya = fepile.pileSegments(k).ys + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).yf - fepile.pileSegments(k).ys)
                    za = fepile.pileSegments(k).zs + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).zf - fepile.pileSegments(k).zs)
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same mapping as the stress version, but the source positions are PileNodes. Node i is
        ''' 1-based and measured against the first and last nodes. If those coincide, the fraction
        ''' is NaN and the outputs stay unchanged.
        ''' </summary>
        Public Sub TranslatorDKgeometryToAnalysisGeometry(ByRef xa As Double, ByRef ya As Double, ByRef za As Double, ByRef i As Integer, ByRef fepile As FEpile3D)
            Dim distancedimensionless = Math.Sqrt((PileNodes(i - 1).x - PileNodes(0).x) ^ 2 + (PileNodes(i - 1).y - PileNodes(0).y) ^ 2 + (PileNodes(i - 1).z - PileNodes(0).z) ^ 2) / _
                Math.Sqrt((PileNodes.Last().x - PileNodes(0).x) ^ 2 + (PileNodes.Last().y - PileNodes(0).y) ^ 2 + (PileNodes.Last().z - PileNodes(0).z) ^ 2)

            Dim u As Double() = New Double(fepile.pileSegments.Count - 1) {}
            Dim normL As Double = 0
            For l = 0 To fepile.pileSegments.Count - 1
                normL = normL + fepile.pileSegments(l).L
            Next

            For k = 0 To fepile.pileSegments.Count - 2
                If k = 0 Then
                    u(k) = fepile.pileSegments(k).L / normL
                Else
                    u(k) = u(k - 1) + fepile.pileSegments(k).L / normL
                End If
            Next
            u(fepile.pileSegments.Count - 1) = 1.0
            For k = 0 To fepile.pileSegments.Count - 1
                If (distancedimensionless <= u(k)) Then
                    Dim residue As Double = distancedimensionless
                    If k > 0 Then
                        residue = distancedimensionless - u(k - 1)
                    End If
                    xa = fepile.pileSegments(k).xs + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).xf - fepile.pileSegments(k).xs)
                    ya = fepile.pileSegments(k).ys + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).yf - fepile.pileSegments(k).ys)
                    za = fepile.pileSegments(k).zs + Math.Min(1, residue / (fepile.pileSegments(k).L / normL)) * (fepile.pileSegments(k).zf - fepile.pileSegments(k).zs)
                    Exit For
                End If
            Next

        End Sub

#End Region


    End Class

End Module
