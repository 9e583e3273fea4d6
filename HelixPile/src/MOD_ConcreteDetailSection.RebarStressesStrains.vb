' Computes strains, stresses and forces for every part of a concrete cross-section (concrete
' slices, rebars, prestress strands and embedded steel-beam slices) under a linear strain field,
' then combines them into plastic axial and moment strengths. The strain field is given by two
' reference nodes, sCmax and sTmax, with their strains eCmax and eTmax, and an angle. Each
' element's strain is read from its position projected onto the line through those nodes.
' Section-wide routines run in a fixed order: slices first, then rebars, then steel beams. They
' write results back into shared element fields (e, s, F, ResultS, d), which the integration and
' colouring steps read afterwards.
Imports DeepEx
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Materials
Imports Microsoft.Office.Interop.Word

Partial Module MOD_ConcreteDetailSection
    Partial Public Class ConcreteDetailedSection



        ''' <summary>
        ''' Projects the rebar onto the line through S1 at angle ang and measures how far along it
        ''' the bar sits from S1. Find_VALinBetweenX then reads a strain from the pairs (0, e1) and
        ''' (dTot, e2). If the projection fails, the function returns the Double default of 0.
        ''' </summary>
        Public Function ReturnStrainAtRebar(ByRef R As RebarPositioned, ByRef S1 As sNodeCl, ByRef ang As Double, ByRef S2 As sNodeCl, ByRef e1 As Double, ByRef e2 As Double) As Double
            Dim sProj As New sNodeCl
            Dim pp As New sNodeCl
            Dim dTot As Double
            Dim dMe As Double
            pp.x = R.X
            pp.y = R.Y
            ' The rebar coordinates are copied into a node because the projection and distance
            ' helpers take sNodeCl arguments.
            If Snode_FindProjectionPointToLine(S1, ang, pp, sProj) Then
                dMe = DistanceBetweenNodes(sProj, S1)
                dTot = DistanceBetweenNodes(S1, S2)
                ReturnStrainAtRebar = Find_VALinBetweenX(dMe, 0.0#, e1, dTot, e2)

                ' Clamps the result to the range spanned by e1 and e2, so a bar lying beyond S1 or
                ' S2 gets no more than the end strain. Example: with e1 = -0.003 and e2 = 0.01, a
                ' raw value of 0.012 becomes 0.01.
                ReturnStrainAtRebar = Math.Min(ReturnStrainAtRebar, Math.Max(e1, e2))
                ReturnStrainAtRebar = Math.Max(ReturnStrainAtRebar, Math.Min(e1, e2))
            End If

        End Function
        ''' <summary>
        ''' Plastic variant. The projection is used only as a gate; the strain itself comes from
        ''' ReturnStrainAtNodePlastic, which receives the rebar point and the plastic reference node
        ''' nPLASTIC. A failed projection returns 0.
        ''' </summary>
        Public Function ReturnStrainAtRebarPlastic(ByRef R As RebarPositioned, ByRef S1 As sNodeCl, ByRef ang As Double, ByRef S2 As sNodeCl, ByRef e1 As Double, ByRef e2 As Double, ByRef nPLASTIC As sNodeCl) As Double
            Dim sProj As New sNodeCl
            Dim pp As New sNodeCl
            pp.x = R.X
            pp.y = R.Y
            If Snode_FindProjectionPointToLine(S1, ang, pp, sProj) Then
                ReturnStrainAtRebarPlastic = ReturnStrainAtNodePlastic(pp, S1, ang, S2, e1, e2, nPLASTIC)

            End If

        End Function

        ''' <summary>
        ''' Node-based variant used for steel-beam slice centroids. It takes raw coordinates instead
        ''' of a rebar, and dMe is the distance between the projected point and the node itself. The
        ''' result is clamped between e1 and e2 in the same way as for rebars.
        ''' </summary>
        Public Function ReturnStrainAtNode(ByVal x1 As Double, ByVal y1 As Double, ByRef S1 As sNodeCl, ByRef ang As Double, ByRef S2 As sNodeCl, ByRef e1 As Double, ByRef e2 As Double) As Double
            Dim sProj As New sNodeCl
            Dim pp As New sNodeCl
            Dim dTot As Double
            Dim dMe As Double
            pp.x = x1
            pp.y = y1
            If Snode_FindProjectionPointToLine(S1, ang, pp, sProj) Then
                dMe = DistanceBetweenNodes(sProj, pp)
                dTot = DistanceBetweenNodes(S1, S2)

                ReturnStrainAtNode = Find_VALinBetweenX(dMe, 0.0#, e1, dTot, e2)

                ReturnStrainAtNode = Math.Min(ReturnStrainAtNode, Math.Max(e1, e2))
                ReturnStrainAtNode = Math.Max(ReturnStrainAtNode, Math.Min(e1, e2))
            End If

        End Function
        ''' <summary>
        ''' Converts a slice's stored strain into concrete stress and force. Compression is the
        ''' negative strain sign here.
        ''' </summary>
        Public Sub CalculateConcreteStressOnSliceDueToStrain(ByRef SL As sPolygonCl, ByRef C As StructuralMaterial, ByRef CD As ConcreteCode, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef ECQ_TYPE As Integer, ByRef ecMax As Double)

            Dim CFY As Double = GeneralInfo.ConvFY
            ' Only negative (compressive) strains produce concrete stress. Zero or tensile strain
            ' leaves the slice with zero stress and zero force.
            If SL.ResultS.strain < 0 Then
                SL.ResultS.stress = -Concrete_SigmaC(SL.ResultS.strain, ECQ_TYPE, C, Beta1, alpha1, ecMax) / CD.gConc
            Else
                SL.ResultS.stress = 0
            End If

            ' Force is area times stress, scaled by ConvFY. It is computed even when the stress is
            ' zero, so the previous force is always overwritten.
            SL.ResultS.Force = SL.area * SL.ResultS.stress * CFY
        End Sub

        ''' <summary>
        ''' Elastic pass over all bars, using GeneralInfo for unit conversion. Because of On Error
        ''' Resume Next, a failure on one bar does not stop the loop, and that bar keeps whatever
        ''' values were set before the failure.
        ''' </summary>
        Public Sub CalculateAllRebarStressesAndStrains(ByRef RM As StructuralMaterial, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer)
            On Error Resume Next
            ' The strain helpers project along the normal to the given angle, so a quarter turn is
            ' added once here and passed down as angNormal.
            Dim InclyLine As Double = ang + Math.PI / 2
            If MyRB IsNot Nothing Then
                For i = 0 To MyRB.GetUpperBound(0)
                    CalculateRebarsStressesAndStrains(MyRB(i), RM, RC, CD, eCmax, eTmax, sCmax, sTmax, InclyLine, Beta1, alpha1, EQC_Type)
                Next
            End If
            If MyRBprestress IsNot Nothing Then
                For i = 0 To MyRBprestress.GetUpperBound(0)
                    Dim MyRMz As New StructuralMaterial
                    ' Each strand gets its own temporary material. Its strength is the strand
                    ' force Pu_strand divided by ConvFY and by the strand area, giving a stress
                    ' that Return_SteelStressAtStrain can use.
                    MyRMz.Fb = MyRBprestress(i).Pu_strand / GeneralInfo.ConvFY / MyRBprestress(i).RB.Ast
                    MyRMz.E = MyRBprestress(i).Euser
                    ' The ultimate strain is fixed at 0.1 for every strand, so strand stress drops
                    ' to zero only beyond that strain.
                    MyRMz.eru = 0.1
                    CalculateRebarsStressesAndStrainsPrestress(MyRBprestress(i), MyRMz, RC, CD, eCmax, eTmax, sCmax, sTmax, InclyLine, Beta1, alpha1, EQC_Type, GeneralInfo)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Same flow as the elastic version, but ordinary bars read their strain through the
        ''' plastic reference node nPLASTIC and unit conversion comes from MyI.
        ''' </summary>
        Public Sub CalculateAllRebarStressesAndStrainsPlastic(ByRef RM As StructuralMaterial, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer, ByRef MyI As ProjectInformation, ByRef nPLASTIC As sNodeCl)
            On Error Resume Next
            Dim InclyLine As Double = ang + Math.PI / 2
            If MyRB IsNot Nothing Then
                For i = 0 To MyRB.GetUpperBound(0)
                    CalculateRebarsStressesAndStrainsPlastic(MyRB(i), RM, RC, CD, eCmax, eTmax, sCmax, sTmax, InclyLine, Beta1, alpha1, EQC_Type, MyI, nPLASTIC)
                Next
            End If
            If MyRBprestress IsNot Nothing Then
                For i = 0 To MyRBprestress.GetUpperBound(0)
                    Dim MyRMz As New StructuralMaterial
                    MyRMz.Fb = MyRBprestress(i).Pu_strand / MyI.ConvFY / MyRBprestress(i).RB.Ast
                    MyRMz.E = MyRBprestress(i).Euser
                    MyRMz.eru = 0.1
                    ' Strands go through CalculateRebarsStressesAndStrainsPrestress here as well,
                    ' which reads strain with ReturnStrainAtRebar and does not use nPLASTIC.
                    CalculateRebarsStressesAndStrainsPrestress(MyRBprestress(i), MyRMz, RC, CD, eCmax, eTmax, sCmax, sTmax, InclyLine, Beta1, alpha1, EQC_Type, MyI)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Fills one bar's strain e, steel stress s, and net stress scalc, plus the forces F and
        ''' Fcalc. kYield = 1 makes the steel curve flat after yield.
        ''' </summary>
        Public Sub CalculateRebarsStressesAndStrains(ByRef R As RebarPositioned, ByRef RM As StructuralMaterial, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer)
            On Error Resume Next
            Dim kYield As Double = 1.0#
            ' All result fields are zeroed before computing. Under On Error Resume Next, a failing
            ' call then leaves zeros in place of stale values from an earlier iteration.
            R.e = 0.0#
            R.e = ReturnStrainAtRebar(R, sCmax, angNormal, sTmax, eCmax, eTmax)
            R.F = 0
            R.Fcalc = 0
            R.s = 0
            R.scalc = 0
            ' A strain of exactly 0 goes to the compression branch. The steel stress is then 0,
            ' and only the concrete term at zero strain is added.
            If R.e > 0 Then 'TENSILE
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                R.IsTensile = True
            Else
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                ' In compression, scalc adds the concrete stress at the same strain, divided by
                ' gConc. This is the same Concrete_SigmaC term slices use, but without the
                ' negation applied in CalculateConcreteStressOnSliceDueToStrain.
                R.scalc = R.scalc + Concrete_SigmaC(R.e, EQC_Type, RC, Beta1, alpha1, eCmax) / CD.gConc
                R.IsTensile = False
            End If
            ' F carries the pure steel force and Fcalc the force including the concrete term. Both
            ' are bar area times stress times ConvFY.
            R.F = R.RB.Ast * R.s * GeneralInfo.ConvFY
            R.Fcalc = R.RB.Ast * R.scalc * GeneralInfo.ConvFY
        End Sub
        ''' <summary>
        ''' Identical to CalculateRebarsStressesAndStrains except that strain comes from
        ''' ReturnStrainAtRebarPlastic and conversion uses MyI.ConvFY.
        ''' </summary>
        Public Sub CalculateRebarsStressesAndStrainsPlastic(ByRef R As RebarPositioned, ByRef RM As StructuralMaterial, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer, ByRef MyI As ProjectInformation, ByRef nPLASTIC As sNodeCl)
            On Error Resume Next
            Dim kYield As Double = 1.0#
            R.e = 0.0#
            R.e = ReturnStrainAtRebarPlastic(R, sCmax, angNormal, sTmax, eCmax, eTmax, nPLASTIC)
            R.F = 0
            R.Fcalc = 0
            R.s = 0
            R.scalc = 0
            If R.e > 0 Then 'TENSILE
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                R.IsTensile = True
            Else
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                R.scalc = R.scalc + Concrete_SigmaC(R.e, EQC_Type, RC, Beta1, alpha1, eCmax) / CD.gConc
                R.IsTensile = False
            End If
            R.F = R.RB.Ast * R.s * MyI.ConvFY
            R.Fcalc = R.RB.Ast * R.scalc * MyI.ConvFY
        End Sub
        ''' <summary>
        ''' Prestress strand version. The strain adds the strand's stored ep_f to the geometric
        ''' strain before choosing between tension and compression.
        ''' </summary>
        Public Sub CalculateRebarsStressesAndStrainsPrestress(ByRef R As RebarPositioned, ByRef RM As StructuralMaterial, ByRef RC As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef EQC_Type As Integer, ByRef MyI As ProjectInformation)
            On Error Resume Next
            Dim kYield As Double = 1.0#
            R.e = 0.0#
            ' Example: a geometric strain of -0.001 plus an ep_f of 0.005 gives 0.005 - 0.001 =
            ' 0.004. That is positive, so the strand is treated as tensile.
            R.e = ReturnStrainAtRebar(R, sCmax, angNormal, sTmax, eCmax, eTmax) + R.ep_f
            R.F = 0
            R.Fcalc = 0
            R.s = 0
            R.scalc = 0
            If R.e > 0 Then 'TENSILE
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                R.IsTensile = True
            Else
                R.s = Return_SteelStressAtStrain(R.e, CD.gSteel, RM, kYield)
                R.scalc = R.s
                R.scalc = R.scalc + Concrete_SigmaC(R.e, EQC_Type, RC, Beta1, alpha1, eCmax) / CD.gConc
                R.IsTensile = False
            End If
            R.F = R.RB.Ast * R.s * GeneralInfo.ConvFY
            R.Fcalc = R.RB.Ast * R.scalc * MyI.ConvFY
        End Sub

        ''' <summary>
        ''' Runs the slice routine over every sliced part of one steel-beam polygon, starting at
        ''' index 0. A polygon with no slices is skipped.
        ''' </summary>
        Public Sub CalculatePolySteelStressStrain(ByRef MyPOL As classPolygonSlice, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double)

            If MyPOL.slicedPolygons IsNot Nothing Then
                For i = 0 To MyPOL.slicedPolygons.Count - 1
                    CalculatePolySliceSteelStressStrain(MyPOL.slicedPolygons(i), RM, CD, eCmax, eTmax, sCmax, sTmax, angNormal)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Steel-beam slice: the strain is taken at the slice centroid. There is no concrete term
        ''' and no tension/compression flag.
        ''' </summary>
        Public Sub CalculatePolySliceSteelStressStrain(ByRef R As sPolygonCl, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double)
            On Error Resume Next
            Dim kYield As Double = 1.0#
            R.ResultS.strain = ReturnStrainAtNode(R.centroid.x, R.centroid.y, sCmax, angNormal, sTmax, eCmax, eTmax)
            R.ResultS.Force = 0
            R.ResultS.stress = 0
            ' At exactly zero strain, stress and force stay at the zeros written just above.
            If R.ResultS.strain <> 0 Then
                R.ResultS.stress = Return_SteelStressAtStrain(R.ResultS.strain, CD.gSteel, RM, kYield)
                R.ResultS.Force = R.area * R.ResultS.stress * GeneralInfo.ConvFY
            End If

        End Sub
        ''' <summary>
        ''' Elastic up to the yield strain ey, then a straight line up to the ultimate strain eru,
        ''' and zero beyond eru. Stress is built from the strain magnitude and given the strain's
        ''' sign at the end.
        ''' </summary>
        Public Function Return_SteelStressAtStrain(ByRef e As Double, ByRef gammaS As Double, ByRef RM As StructuralMaterial, ByRef kYield As Double) As Double
            Dim sigmay As Double
            Dim ey As Double
            ' The design yield strain includes the partial factor gammaS. Example: Fb = 500, E =
            ' 200000 and gammaS = 1.15 give ey = 500 / 230000 ≈ 0.002174.
            ey = RM.Fb / (RM.E * gammaS)
            sigmay = Math.Abs(e) * RM.E
            ' Both sides are rounded to 6 decimals, so a strain equal to ey within that precision
            ' stays on the elastic branch. With the example values, e = 0.001 gives 200.
            If Math.Abs(Math.Round(e, 6)) <= Math.Round(ey, 6) Then
                sigmay = Math.Abs(Math.Min(Math.Abs(e), ey)) * RM.E
            ElseIf Math.Abs(e) > RM.eru Then
                sigmay = 0
            Else
                ' Kzz is the post-yield slope. With kYield = 1, which every caller passes, Kzz = 0
                ' and the stress stays at Fb/gammaS. In the example, e = 0.01 gives 500 / 1.15 ≈
                ' 434.8.
                Dim Kzz = ((RM.Fb * (kYield - 1)) / (gammaS * (RM.eru - ey)))
                sigmay = RM.Fb / gammaS + (Math.Abs(e) - ey) * Kzz
            End If
            ' Restores the sign, so compressive strain returns negative stress. In the example, e
            ' = -0.001 gives -200.
            If e < 0 Then sigmay = sigmay * -1
            Return sigmay
        End Function

        ''' <summary>
        ''' Plastic counterpart of CalculatePolySteelStressStrain. It passes the plastic reference
        ''' node on to each slice.
        ''' </summary>
        Public Sub CalculatePolySteelStressStrainPlastic(ByRef MyPOL As classPolygonSlice, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef MyI As ProjectInformation, ByRef nPLASTICCenter As sNodeCl)

            If MyPOL.slicedPolygons IsNot Nothing Then
                For i = 0 To MyPOL.slicedPolygons.Count - 1
                    CalculatePolySliceSteelStressStrainPlastic(MyPOL.slicedPolygons(i), RM, CD, eCmax, eTmax, sCmax, sTmax, angNormal, MyI, nPLASTICCenter)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Reads the centroid strain through ReturnStrainAtNodePlastic and converts it with the
        ''' same steel curve and MyI.ConvFY.
        ''' </summary>
        Public Sub CalculatePolySliceSteelStressStrainPlastic(ByRef R As sPolygonCl, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double, ByRef MyI As ProjectInformation, ByRef nPLASTICCenter As sNodeCl)
            On Error Resume Next
            Dim kYield As Double = 1.0#
            R.ResultS.strain = ReturnStrainAtNodePlastic(R.centroid, sCmax, angNormal, sTmax, eCmax, eTmax, nPLASTICCenter)
            R.ResultS.Force = 0
            R.ResultS.stress = 0
            If R.ResultS.strain <> 0 Then
                R.ResultS.stress = Return_SteelStressAtStrain(R.ResultS.strain, CD.gSteel, RM, kYield)
                R.ResultS.Force = R.area * R.ResultS.stress * MyI.ConvFY
            End If

        End Sub


        ''' <summary>
        ''' Stores in each element's d field its signed perpendicular distance from the line through
        ''' S at angle ang, for later moment integration.
        ''' </summary>
        Public Sub PlaceMomentArmsToSlicesAndRebars(ByRef S As sNodeCl, ByRef ang As Double)
            Dim i As Integer
            ' Concrete slices start at index 1, and slices with zero or negative area keep their
            ' previous d. Steel-beam slices below start at index 0.
            For i = 1 To MyPoly.slicedPolygons.Count - 1
                If MyPoly.slicedPolygons(i).area > 0 Then
                    MyPoly.slicedPolygons(i).centroid.d = Return_MomentArmFromLine(MyPoly.slicedPolygons(i).centroid, S, ang)
                End If
            Next
            If MyRB IsNot Nothing Then
                Dim p1 As New sNodeCl
                For i = 0 To MyRB.GetUpperBound(0)
                    p1.x = MyRB(i).X
                    p1.y = MyRB(i).Y
                    MyRB(i).d = Return_MomentArmFromLine(p1, S, ang)
                Next
            End If
            If MyRBprestress IsNot Nothing Then
                Dim p1 As New sNodeCl
                For i = 0 To MyRBprestress.GetUpperBound(0)
                    p1.x = MyRBprestress(i).X
                    p1.y = MyRBprestress(i).Y
                    MyRBprestress(i).d = Return_MomentArmFromLine(p1, S, ang)
                Next
            End If
            ' Each steel-beam polygon is handled like the main section: only slices with positive
            ' area get a moment arm.
            If PolyBeams.Count > 0 Then
                For k = 0 To PolyBeams.Count - 1
                    For i = 0 To PolyBeams(k).slicedPolygons.Count - 1
                        If PolyBeams(k).slicedPolygons(i).area > 0 Then
                            PolyBeams(k).slicedPolygons(i).centroid.d = Return_MomentArmFromLine(PolyBeams(k).slicedPolygons(i).centroid, S, ang)
                        End If
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' Distance from M to its projection on the line. It is negative when M lies to the left of
        ''' the line, so elements on opposite sides give moments of opposite sign. A failed
        ''' projection returns 0.
        ''' </summary>
        Public Function Return_MomentArmFromLine(ByRef M As sNodeCl, ByRef S As sNodeCl, ByRef ang As Double) As Double
            Dim sProj As New sNodeCl

            Dim dist As Double
            If Snode_FindProjectionPointToLine(S, ang, M, sProj) Then
                dist = DistanceBetweenNodes(M, sProj)
                ' The sign test uses the same S and ang as the projection, so the sign convention
                ' matches every other call on this line.
                If Snode_IsLeftFromLine(S, ang, M) Then
                    dist = dist * -1
                End If
                Return dist
            End If

        End Function
        ''' <summary>
        ''' Chooses the strain limits for the section, runs ReturnPlasticMoment, which fills
        ''' MPLcapLeft and MPLcapRight by reference, and returns the smaller of their magnitudes.
        ''' Example: -120 and 95 return 95.
        ''' </summary>
        Public Function ReturnPlasticMomentStrengths(ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial, ByRef CS As ConcreteSection, ByRef CC As ConcreteCode, ByRef PHI_GFRP As Double, ByRef MyI As ProjectInformation, ByRef MPLcapLeft As Double, ByRef MPLcapRight As Double, Optional IgnoreConc As Boolean = False) As Double
            Dim eSmax As Double = RebarSteel(Me.RebarMatIndex).eru
            ' eTension is divided by 1000 before use, so a code value of 10 becomes a strain of
            ' 0.01. This replaces the rebar eru read on the line above.
            eSmax = CC.eTension / 1000.0#
            If eSmax = 0 Then eSmax = 0.0675


            Dim b_PutAxialLoadOnTheta0AndNAVertical As Boolean = False

            Dim eCmax = Concrete(Me.ConcMatIndex).eru
            ' The concrete limit falls back to 0.003 when the material has none. ACI always uses
            ' 0.003 and EC2 always uses 0.0035, whatever the material says.
            If eCmax = 0 Then eCmax = 0.003
            If CC.IsACI Then eCmax = 0.003
            If CC.IsEC2 Then eCmax = 0.0035

            ' With an external casing, the compression limit is -eSmax instead of -eCmax, so the
            ' compressed side may strain as far as the tension side.
            If CS.HasExternalCasing Then

                Me.ReturnPlasticMoment(Me.Incline, -eSmax, eSmax, Concrete(Me.ConcMatIndex), RebarSteel(Me.RebarMatIndex), CC, b_PutAxialLoadOnTheta0AndNAVertical, CS, Concrete, RebarSteel, MyI, MPLcapLeft, MPLcapRight)
            Else


                Me.ReturnPlasticMoment(Me.Incline, -eCmax, eSmax, Concrete(Me.ConcMatIndex), RebarSteel(Me.RebarMatIndex), CC, b_PutAxialLoadOnTheta0AndNAVertical, CS, Concrete, RebarSteel, MyI, MPLcapLeft, MPLcapRight)
            End If
            ' Both capacities are returned through the ByRef arguments as well, so callers can
            ' read each direction separately.
            Return Math.Min(Math.Abs(MPLcapLeft), Math.Abs(MPLcapRight))
        End Function
        ''' <summary>
        '''  RETURNS AXIAL PLASTIC FORCE F + Moment M and f
        ''' </summary>
        ''' <param name="eCmax">MATERIAL CONCRETE ULTIMATE COMPRESSION (negative)</param>
        ''' <param name="eSmax">MAX STEEL TENSILE STRAIN</param>
        ''' <param name="sCmax">STRAIN AT COMPRESSION (-)(MAX COMPRESSION EDGE LEFT STRAIN NODE OF SECTIONED POLYGON)</param>
        ''' <param name="sSmax">STRAIN AT TENSION  (+)</param>
        Public Function ReturnPlasticMomentStrengths(ByRef eCmax As Double, ByRef eSmax As Double, ByRef sCmax As sNodeCl, ByRef sSmax As sNodeCl, ByRef ec2 As Double, ByRef ec3 As Double, ByRef ecU As Double, ByRef ResultPos As sNodeCl, ByRef ResultAxial As Double, ByRef ResultMoment As Double, ByRef NAexists As Boolean, ByRef CC As ConcreteCode, ByRef IsSpiral As Boolean, ByRef MyPHI As Double, ByRef CS As ConcreteSection, ByRef MyConc As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef NA_plastic As sNodeCl) As Double
            ' MyPHI, NAexists and ResultAxial are reset first, so the caller sees defined values
            ' even if a later step sets none of them.
            Dim PHICalc As Double
            MyPHI = 1.0#
            NAexists = False
            ResultAxial = 0.0#
            ResultPos = PL.clone

            GenerateAllSectionStressStrainsPlastic(MyConc, RebarSteel(Me.RebarMatIndex), CC, eCmax, eSmax, sCmax, sSmax, Me.Incline, CS, MyI, NA_plastic)

            ' Locates the neutral axis between the two strain nodes. NAexists is false when
            ' Find_ZeroValFromNodes finds no zero crossing.
            NAexists = Find_ZeroValFromNodes(sCmax, sSmax, eCmax, eSmax, NA_plastic)
            ResultPos = PL.clone
            ResultAxial = IntegrateDetermineResultantForce(ResultPos)
            ResultMoment = IntegrateMoments(MyI)

            If Me.MyRB IsNot Nothing Then
                If Me.MyRB.GetUpperBound(0) >= 0 Then
                    ' When a tensile strain limit is given but no ordinary bar ended up in
                    ' tension, the moment is set to 0. This check reads the IsTensile flags
                    ' written by the rebar pass above.
                    If eSmax > 0 Then
                        Dim TENSEXISTS As Boolean = False
                        For i = 0 To Me.MyRB.GetUpperBound(0)
                            If Me.MyRB(i).IsTensile = True Then
                                TENSEXISTS = True
                                Exit For
                            End If
                        Next
                        If TENSEXISTS = False Then
                            ResultMoment = 0.0#
                        End If
                    End If

                End If
            End If

            ' Strength reduction factors are applied only for ACI. Other codes return the
            ' unfactored force and moment with MyPHI left at 1.
            If CC.IsACI Then
                If CS.PRS.PrestressType = PrestressType.NOT_PRESTRESSED Then
                    Dim fy = RebarSteel(Me.RebarMatIndex).Fb / RebarSteel(Me.RebarMatIndex).E
                    PHICalc = ACI_ReturnPHI(eSmax, fy, CC, IsSpiral)
                    MyPHI = PHICalc
                ElseIf CS.PRS.PrestressType = PrestressType.PRETENSIONED Then
                    PHICalc = LRFD_ReturnPHIprestress(CS.PRS.PrestressMatType, eSmax, eCmax)
                    MyPHI = PHICalc
                ElseIf CS.PRS.PrestressType = PrestressType.POSTTENSIONED Then
                    Dim fy = RebarSteel(Me.RebarMatIndex).Fb / RebarSteel(Me.RebarMatIndex).E
                    ' Post-tensioned sections take the smaller of the reinforced-concrete factor
                    ' and the prestress factor. Here fy holds Fb/E, a yield strain rather than a
                    ' stress.
                    PHICalc = Math.Min(ACI_ReturnPHI(eSmax, fy, CC, IsSpiral), LRFD_ReturnPHIprestress(CS.PRS.PrestressMatType, eSmax, eCmax))
                    MyPHI = PHICalc
                End If
                ' PHICalc stays 0 if the prestress type matches none of the three branches, and
                ' then both results become 0.
                ResultAxial = ResultAxial * PHICalc
                ResultMoment = ResultMoment * PHICalc

                ' Maximum axial compression capacity. When CSA is also flagged, the CSA value
                ' replaces it, which only happens inside this ACI branch.
                Dim REZPOS = ACI_ReturnMaxCompression(MyConc.Fc, RebarSteel(Me.RebarMatIndex).Fb, IsSpiral, CS)

                If CC.IsCSA Then
                    REZPOS = CSA_ReturnMaxCompression(MyConc.Fc, RebarSteel(Me.RebarMatIndex).Fb, IsSpiral, CS, MyI)
                End If

                ' Only prestressed sections get the cap. Compression is negative, so Math.Max
                ' limits its size. Example: an axial result of -5000 against a factored cap of
                ' 4000 becomes -4000.
                If CS.PRS.PrestressType <> PrestressType.NOT_PRESTRESSED Then
                    Dim PHIprestress As Double = LRFD_ReturnPHIprestress(Me.Type, -0.02, -0.02)
                    ResultAxial = Math.Max(ResultAxial, -PHIprestress * REZPOS)
                End If
            End If

            SetBackColorsToSlices()
            SetBackColorsToRebars()

            Return ResultMoment


        End Function
        ''' <summary>
        ''' Runs the full plastic strain pass: compression block parameters, then concrete slices,
        ''' then rebars and strands, then steel-beam slices. The later steps use Beta1, alpha1 and
        ''' ECQ_TYPE set here.
        ''' </summary>
        Public Sub GenerateAllSectionStressStrainsPlastic(ByRef RC As StructuralMaterial, ByRef RS As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef CS As ConcreteSection, ByRef MyI As ProjectInformation, ByRef nPLASTIC As sNodeCl)
            Dim Beta1 As Double
            Dim alpha1 As Double
            Dim ECQ_TYPE As Integer = 0
            ' Set_BlockStress_Parameters fills alpha1 and Beta1 by reference from the concrete
            ' strength, code, project and section type.
            Set_BlockStress_Parameters(alpha1, Beta1, RC.Fc, CD, MyI, CS.Type)
            If CD.IsACI Then ECQ_TYPE = 2
            ' This default is written into the caller's steel material by reference, so it stays
            ' set after this call.
            If RS.eru = 0 Then RS.eru = 0.0675

            GenerateAllSliceStressStrainsPlastic(RC, CD, eCmax, eTmax, sCmax, sTmax, ang, Beta1, alpha1, ECQ_TYPE, MyI, nPLASTIC)
            CalculateAllRebarStressesAndStrainsPlastic(RS, RC, CD, eCmax, eTmax, sCmax, sTmax, ang, Beta1, alpha1, ECQ_TYPE, MyI, nPLASTIC)
            ' One material object is reused for every beam. Its E, Fb and eru are overwritten
            ' before each call, pairing PolyBeams(i) with CS.SteelBMS(i) by index.
            If PolyBeams IsNot Nothing Then
                Dim RM As New StructuralMaterial
                For i = 0 To PolyBeams.Count - 1
                    RM.E = CS.SteelBMS(i).BM.E
                    RM.Fb = CS.SteelBMS(i).BM.Fy
                    RM.eru = 0.0675
                    CalculatePolySteelStressStrainPlastic(PolyBeams.Item(i), RM, CD, eCmax, eTmax, sCmax, sTmax, ang, MyI, nPLASTIC)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gives each concrete slice a plastic strain and then a stress and force, while summing
        ''' the total concrete force.
        ''' </summary>
        Public Sub GenerateAllSliceStressStrainsPlastic(ByRef RC As StructuralMaterial, ByRef RD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef ECQ_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef nPLASTIC As sNodeCl)
            Dim InclyLine As Double = ang + Math.PI / 2
            ' The total concrete force is kept on polygons(1) and is cleared first, so repeated
            ' calls do not add to an earlier result.
            MyPoly.polygons(1).ResultS.Force = 0
            For i = 1 To MyPoly.slicedPolygons.Count - 1
                If MyPoly.slicedPolygons(i).area > 0 Then
                    GenerateStrainAtConcreteSlicePlastic(MyPoly.slicedPolygons(i), eCmax, eTmax, sCmax, sTmax, InclyLine, nPLASTIC)
                    CalculateConcreteStressOnSliceDueToStrain(MyPoly.slicedPolygons(i), RC, RD, Beta1, alpha1, ECQ_TYPE, eCmax)
                    ' Only slices with positive area from index 1 upward contribute, the same
                    ' slices that received a moment arm in PlaceMomentArmsToSlicesAndRebars.
                    MyPoly.polygons(1).ResultS.Force += MyPoly.slicedPolygons(i).ResultS.Force
                End If
            Next
            Dim x(0 To MyPoly.slicedPolygons.Count - 1) As Single
            Dim y(0 To MyPoly.slicedPolygons.Count - 1) As Single
            Dim strain(0 To MyPoly.slicedPolygons.Count - 1) As Single
            Dim Stress(0 To MyPoly.slicedPolygons.Count - 1) As Single
            Dim Area(0 To MyPoly.slicedPolygons.Count - 1) As Single
            For j = 1 To MyPoly.slicedPolygons.Count - 1
                x(j) = MyPoly.slicedPolygons(j).centroid.x
                y(j) = MyPoly.slicedPolygons(j).centroid.y
                strain(j) = MyPoly.slicedPolygons(j).ResultS.strain
                Stress(j) = MyPoly.slicedPolygons(j).ResultS.stress
                Area(j) = MyPoly.slicedPolygons(j).area
            Next
        End Sub


    End Class
End Module
