Option Strict Off
Option Explicit On

Imports GeometryLibNet
Imports HelixPile.ConcreteMethods
Imports HelixPile.ModBorings
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_SheetPileSections
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_ThreadSafeObjects
Imports HelixPile.MODsoils

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Check if design section has soft layers for demo mode decision
        ''' </summary>
        Public Shared Function HasSoftLayers(ByRef DS As DesignSection, ByVal MyN As Integer, ByRef P3 As Project3D_Deep) As Boolean
            Try
                ' This guard runs in both modes, so even a custom-line section needs a valid
                ' BoringIndex, or it is reported as having no soft layers.
                If DS.BoringIndex < 0 OrElse DS.BoringIndex >= P3.Borings.Count Then Return False

                ' Load thresholds for soft soil detection
                Dim StressResult As Double = 35 ' Default 35 kPa
                Dim softFactor As Double = 25.0 * Math.PI / 180.0 ' Convert 25 degrees to radians

                ' Convert unit system from solver to soil database if different
                If DS.ProjectInfo.UnitSystem <> 2 Then StressResult *= ModMain.DetermineUnitConvertorStress(2, DS.ProjectInfo.UnitSystem)

                ' Get section geometry for sampling
                Dim sectionLeft As Double = DS.ProjectInfo.Left - 5
                Dim sectionRight As Double = DS.ProjectInfo.Right + 5
                Dim sectionBottom As Double = DS.ProjectInfo.Bottom
                Dim sectionMidX As Double = (sectionLeft + sectionRight) / 2
                Dim sectionTopY As Double = Y_SurfaceGeneral(MyN, sectionMidX, DS, P3)
                Dim sectionHeight As Double = Math.Abs(sectionTopY - sectionBottom)

                ' Sample soil at multiple X positions across the section
                Dim nSamples As Integer = 5 ' Sample 5 positions: left, left-center, center, right-center, right
                ' The loops below run i from 0 to nSamples, so they test 6 positions including
                ' both ends. Example: Left 0 and Right 40 give a span of -5 to 45, a sampleWidth
                ' of 10, and X = -5, 5, 15, 25, 35, 45.
                Dim sampleWidth As Double = (sectionRight - sectionLeft) / nSamples

                ' Sample at multiple elevations to detect soft layers
                Dim tempUserCode As New General_SoilCode


                If Not DS.UseCustomLineMode Then

                    ' Check for at least one boring
                    Dim MyB As Boring = P3.Borings(DS.BoringIndex)
                    If MyB Is Nothing Then Return False

                    ' *** DIRECT APPROACH: Use actual boring layers from soft soils only ***
                    ' Get all layer elevations for the boring (both top and bottom boundaries)
                    Dim allLayerElevations As List(Of Double) = MyB.GenerateLayerAwareSearchElevations(sectionTopY, sectionHeight)
                    ' With no boundary elevations there is nothing to test.
                    If allLayerElevations.Count = 0 Then Return False

                    ' Check each sample position for soft layers
                    For i As Integer = 0 To nSamples
                        Dim sampleX As Double = sectionLeft + i * sampleWidth

                        ' Check each layer elevation for soft soil
                        For j As Integer = 0 To allLayerElevations.Count - 1
                            ' A failing soil lookup skips only this elevation, and the scan
                            ' continues.
                            Try
                                Dim testElevation As Double = allLayerElevations(j)

                                ' Skip elevations outside our sliding section depth range
                                ' This allows boundaries within range while excluding those outside
                                If testElevation < sectionBottom Then Continue For

                                ' Make sure the test point is actually at ground surface
                                Dim groundAtX As Double = Y_SurfaceGeneral(MyN, sampleX, DS, P3)
                                ' Only boundaries at least 2 below the ground at this X are
                                ' tested. The upper limit is taken per sample X, not from
                                ' sectionTopY.
                                If testElevation > groundAtX - 2.0 Then Continue For ' Allow small tolerance for boundaries

                                ' Calculate soil parameters at this exact boundary/elevation point
                                Dim sampleSoil As Soil = ModMain.SoilAt_XYZ_DS(MyN, sampleX, testElevation, DS, MyB, P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, Nothing, P3, 0)

                                If sampleSoil IsNot Nothing Then
                                    ' Convert units for comparison
                                    sampleSoil.c *= DS.ProjectInfo.ConvC

                                    ' Calculate soft soil detection factor for this boundary
                                    Dim softnessFactor As Double = CalculateSoftnessFactor(sampleSoil, StressResult, softFactor)

                                    ' If this actual boundary shows significant softness, proceed with demo
                                    If softnessFactor >= 0.3 Then ' Require at least 30% softness factor
                                        Return True
                                    End If
                                End If
                            Catch ex As Exception
                                ' Skip this boundary elevation if soil calculation fails
                            End Try
                        Next
                    Next

                Else

                    ' CUSTOM LINE FALLBACK: Use original interpolation method
                    For i As Integer = 0 To nSamples
                        Dim sampleX As Double = sectionLeft + i * sampleWidth

                        Dim sampleSection As DesignSection = DS
                        ' In custom-line mode a boring is picked for each sample X instead of the
                        ' section's single boring.
                        Dim MyB As Boring = DS.BoringAtX(sampleX, MyN, P3.Soils, P3.Borings, P3, True)

                        ' *** DIRECT APPROACH: Use actual boring layers from soft soils only ***
                        ' Get all layer elevations for the boring (both top and bottom boundaries)
                        Dim allLayerElevations As List(Of Double) = MyB.GenerateLayerAwareSearchElevations(sectionTopY, sectionHeight)
                        If allLayerElevations.Count = 0 Then Continue For

                        ' Check each layer elevation for soft soil
                        For j As Integer = 0 To allLayerElevations.Count - 1
                            Try
                                Dim testElevation As Double = allLayerElevations(j)

                                ' Skip elevations outside our sliding section depth range
                                ' This allows boundaries within range while excluding those outside
                                If testElevation < sectionBottom Then Continue For

                                ' Make sure the test point is actually at ground surface
                                Dim groundAtX As Double = Y_SurfaceGeneral(MyN, sampleX, DS, P3)
                                If testElevation > groundAtX - 2.0 Then Continue For ' Allow small tolerance for boundaries

                                ' Calculate soil parameters at this exact boundary/elevation point
                                Dim sampleSoil As Soil = ModMain.SoilAt_XYZ_DS(MyN, sampleX, testElevation, DS, MyB, P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, Nothing, P3, 0)

                                If sampleSoil IsNot Nothing Then
                                    ' Convert units for comparison
                                    sampleSoil.c *= DS.ProjectInfo.ConvC

                                    ' Calculate soft soil detection factor for this boundary
                                    Dim softnessFactor As Double = CalculateSoftnessFactor(sampleSoil, StressResult, softFactor)

                                    ' If this actual boundary shows significant softness, proceed with demo
                                    If softnessFactor >= 0.3 Then ' Require at least 30% softness factor
                                        Return True
                                    End If
                                End If
                            Catch ex As Exception
                                ' Skip this boundary elevation if soil calculation fails
                            End Try
                        Next
                    Next

                End If

                ' No significant soft soil layers found
                Return False

            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Enhanced soft layer detection that works with boring depth range and TC consideration
        ''' </summary>
        Public Shared Function HasSoftLayersAtBoring(ByRef boring As Boring, ByRef MyW As WallResults,
                                                   ByRef topNode As Integer, ByRef bottomNode As Integer,
                                                   ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            Try
                If boring Is Nothing Then Return False

                ' Soil softness thresholds
                Dim cohesionThreshold As Double = 35 ' kPa
                Dim frictionThreshold As Double = 25.0 * Math.PI / 180.0 ' radians

                ' Convert units if needed
                If DS.ProjectInfo.UnitSystem <> 2 Then
                    cohesionThreshold *= ModMain.DetermineUnitConvertorStress(2, DS.ProjectInfo.UnitSystem)
                End If

                ' Define sampling range within the section
                Dim sectionTopElevation As Double = MyW.RES.EL(topNode)
                Dim sectionBottomElevation As Double = MyW.RES.EL(bottomNode)
                Dim sectionHeight As Double = sectionTopElevation - sectionBottomElevation

                ' Sample at multiple elevations within the depth range
                Dim nSamples As Integer = Math.Min(15, Math.Max(5, CInt(sectionHeight / 3.0)))
                Dim sampleSpacing As Double = sectionHeight / nSamples

                Dim softIndicators As Integer = 0
                Dim validSamples As Integer = 0

                Dim tempSoilCode As New General_SoilCode()

                ' Sample at each elevation
                For i As Integer = 0 To nSamples
                    Try
                        Dim sampleElevation As Double = sectionBottomElevation + i * sampleSpacing

                        ' Skip if outside our section range
                        If sampleElevation < sectionBottomElevation Or sampleElevation > sectionTopElevation Then Continue For

                        ' Samples are taken at the boring's own X with MyN fixed at 0.
                        Dim sampleSoil As Soil = ModMain.SoilAt_XYZ_DS(0, boring.X, sampleElevation, DS, boring, P3.Soils, tempSoilCode, True, DS.UseCustomLineMode, False, False, Nothing, P3, 0)

                        If sampleSoil IsNot Nothing Then
                            sampleSoil.c *= DS.ProjectInfo.ConvC

                            Dim softnessFactor As Double = CalculateSoftnessFactor(sampleSoil, cohesionThreshold, frictionThreshold)

                            ' Count as soft indicator if factor >= 0.3
                            If softnessFactor >= 0.3 Then
                                softIndicators += 1
                            End If
                            ' Only lookups that return a soil count toward the ratio. Nothing and
                            ' failed lookups are left out.
                            validSamples += 1
                        End If
                    Catch
                        ' Continue with next sample if one fails
                    End Try
                Next

                ' Require at least 20% of samples to show soft characteristics
                If validSamples > 0 Then
                    ' Example: 8 valid samples with 2 soft ones give 0.25, which passes the 0.2
                    ' limit.
                    Dim softRatio As Double = softIndicators / validSamples
                    Return (softRatio >= 0.2)
                Else
                    ' No usable sample gives False, whereas an exception gives True.
                    Return False
                End If

            Catch
                Return True ' Default to trying generation if we can't determine
            End Try
        End Function

        ''' <summary>
        ''' Generate soft layer block surfaces for each distinct soft layer detected using actual soil profile from deepest boring
        ''' </summary>
        Public Shared Sub GenerateSoftLayerBlockSurfaces(ByRef SL As SlopeSearch, ByRef DS As DesignSection, ByVal MyN As Integer, _
                                                        ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), _
                                                        ByRef P3 As Project3D_Deep, ByRef explorationSurfaces As List(Of SurfaceLine), _
                                                        ByRef xgr() As Double, ByRef ygr() As Double)
            Try
                ' Identify actual soft soil depth ranges from the boring that has the deepest surface within our exploration zone
                Dim softSoilDepthRanges As New List(Of Double())

                ' Use ALL soils and borings from P3 for soil identification
                IdentifySoftDepthRangesDepthAware(MyB, P3, DS, MyN, tempUserCode, SL, MySoils, softSoilDepthRanges)

                ' Nothing is added when no soft range is found. explorationSurfaces is only
                ' appended to, never cleared.
                If softSoilDepthRanges.Count = 0 Then
                    Return
                End If
                ' Generate block surfaces for each identified soft layer depth range
                For Each depthRange As Double() In softSoilDepthRanges
                    Try
                        Dim layerTop As Double = depthRange(0)      ' Soft layer top elevation
                        Dim layerBottom As Double = depthRange(1)   ' Soft layer bottom elevation
                        Dim softnessFactor As Double = depthRange(2) ' Soft soil detection factor
                        Dim layerMid As Double = (layerTop + layerBottom) / 2.0

                        ' Generate multiple variants for this specific soft layer
                        GenerateBlockSurfaceVariantsForLayer(layerTop, layerBottom, layerMid, softnessFactor, _
                                                               SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, _
                                                               explorationSurfaces, xgr, ygr)
                    Catch ex As Exception
                        ' Continue with next soft layer if one fails
                    End Try
                Next

            Catch ex As Exception
                ' If anything fails, continue without soft layer block surfaces
            End Try
        End Sub

        ''' <summary>
        ''' Generate block surfaces for layers that have already been identified as soft
        ''' </summary>
        Public Shared Sub GenerateBlockSurfaceVariantsForLayer(ByVal softLayerTop As Double, ByVal softLayerBottom As Double, ByVal softLayerMid As Double, ByVal softnessFactor As Double,
                                                               ByRef SL As SlopeSearch, ByRef DS As DesignSection, ByVal MyN As Integer, _
                                                               ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), _
                                                               ByRef P3 As Project3D_Deep, ByRef explorationSurfaces As List(Of SurfaceLine), _
                                                               ByRef xgr() As Double, ByRef ygr() As Double)
            Try
                ' *** GENERATE 5-6 VARIANTS PER IDENTIFIED SOFT LAYER ***
                Dim variantsPerLayer As Integer = 6

                ' Variant is a reserved word in VB, hence the brackets.
                For [variant] As Integer = 0 To variantsPerLayer - 1
                    Try
                        ' Create variations in X positioning (left-right flexibility)
                        Dim xVariation As Double = [variant] / (variantsPerLayer - 1.0) ' 0 to 1

                        ' Generate block start/end X positions with variants in both X and Y
                        Dim blockXStart As Double = SL.AUTO_XLmin + xVariation * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                        Dim blockXEnd As Double = SL.AUTO_XRmin + (1.0 - xVariation) * (SL.AUTO_XRmax - SL.AUTO_XRmin)

                        ' Add some randomness for more variety
                        Dim xVariationRange As Double = (Rnd() - 0.5) * (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.1
                        blockXStart += xVariationRange
                        blockXEnd += (Rnd() - 0.5) * (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.1

                        ' Ensure X bounds are still within original limits
                        blockXStart = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, blockXStart))
                        ' Min and Max of the two right limits let this clamp hold whichever of
                        ' XRmin and XRmax is larger. The left clamp above always returns XLmin
                        ' when XLmin exceeds XLmax.
                        blockXEnd = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), blockXEnd))

                        ' *** Y LEVEL VARIANTS - This is what creates different layers! ***
                        ' Instead of using the same exact layer depths, vary the Y levels slightly for each variant
                        Dim yVariation As Double = (([variant] Mod 3) - 1) * (softLayerTop - softLayerBottom) * 0.3 ' -1, 0, +1 pattern
                        Dim variantLayerMid As Double = softLayerMid + yVariation ' Different Y levels for different variants

                        ' Generate block surface for this variant with different Y level
                        Dim S As New SurfaceLine()
                        ' S is passed ByRef and replaced inside the call, so the line added below
                        ' is the one just built. On False nothing is added.
                        If GenerateBlockSurfaceForSoftLayer(blockXStart, blockXEnd, variantLayerMid, softLayerTop, softLayerBottom,
                                                         MyN, DS, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3, S, xgr, ygr) Then

                            ' Validate angle again before adding (just to be safe)
                            If SlopeSurfaceMeetsAngleLimitCriteria(S, xgr, ygr, SL) Then

                                ' Add to exploration surfaces
                                explorationSurfaces.Add(S)
                            End If
                        End If

                    Catch ex As Exception
                        ' Continue with next variant if one fails
                    End Try
                Next
            Catch ex As Exception
                ' Continue if variants generation fails
            End Try
        End Sub

        ''' <summary>
        ''' Generate a single concave block surface targeted at a specific soft layer depth range
        ''' Creates steep lateral transitions and concave floor, similar to plane/curved surfaces
        ''' </summary>
        Public Shared Function GenerateBlockSurfaceForSoftLayer(ByVal XL As Double, ByVal XR As Double, ByVal targetDepth As Double,
                                                              ByVal softLayerTop As Double, ByVal softLayerBottom As Double,
                                                              ByVal MyN As Integer, ByRef DS As DesignSection, ByVal nP As Integer,
                                                              ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                              ByRef SL As SlopeSearch, ByRef P3 As Project3D_Deep, ByRef S As SurfaceLine,
                                                              ByRef xgr() As Double, ByRef ygr() As Double) As Boolean
            Dim xInt As Double = Nothing, yInt As Double = Nothing
            Try
                ' Create piecewise surface with IDENTICAL architecture to regular slide surface generation
                Dim xs(nP) As Double, ys(nP) As Double

                ' S is replaced before any work is done, so on a later False the caller holds an
                ' empty line rather than a previous one.
                S = New SurfaceLine

                ' *** STEP 1: Establish boundary conditions (IDENTICAL to regular generation) ***
                ' Ensure boundaries are exactly at ground surface level
                Dim leftBoundaryDepth As Double = Y_SurfaceGeneral(MyN, XL, DS, P3)
                Dim rightBoundaryDepth As Double = Y_SurfaceGeneral(MyN, XR, DS, P3)

                ' *** STEP 2: Generate initial surface points identical to regular method ***
                xs(0) = XL
                For i As Integer = 1 To nP - 1
                    xs(i) = XL + i * (XR - XL) / nP
                Next
                xs(nP) = XR

                ' Generate initial Y coordinates with same pattern as regular surfaces
                ' Left: sloping section
                ' Middle: horizontal section (for DR loading)
                ' Right: sloping section

                ' Define horizontal section boundaries (same as regular method)
                Dim horizontalStartIndex As Integer = Math.Max(1, CInt(nP * 0.25)) ' Start of horizontal section at 25% of points
                ' With nP = 20 this gives startHorizontal 5 and endHorizontal 15, so points 0-5
                ' form the left slope, 6-14 the floor and 15-20 the right slope. startHorizontal
                ' and rightSectionPoints are both at least 1, so the left and right slope factors
                ' never divide by zero. The middle branch is only reached when horizontalLength is
                ' 2 or more.
                Dim rightSectionPoints As Integer = Math.Max(1, CInt(nP * 0.25)) ' Right sloping section uses the last 25% of points
                Dim horizontalLength As Integer = nP - horizontalStartIndex - rightSectionPoints

                ' Index boundaries of the horizontal section
                Dim startHorizontal As Integer = horizontalStartIndex
                Dim endHorizontal As Integer = horizontalStartIndex + horizontalLength

                For i As Integer = 0 To nP

                    MOD_SVE.Y_SurfaceGeneral(MyN, (xs(i)), DS, P3)

                    ' i = startHorizontal falls in the left branch and i = endHorizontal in the
                    ' right branch, so both ends of the floor are computed as sloping points.
                    If i <= startHorizontal Then
                        ' LEFT SLOPING SECTION: Transition from ground surface to horizontal level
                        ' This creates the steep slope needed for concave curve validation
                        Dim leftSlopeFactor As Double = i / startHorizontal ' 0 to 1

                        ' Base left slope profile: from ground surface down to target horizontal level
                        ys(i) = leftBoundaryDepth + leftSlopeFactor * (targetDepth - leftBoundaryDepth)

                        ' Add slope randomness (same pattern as regular surfaces)
                        Dim slopeVariation As Double = Math.Abs(targetDepth - leftBoundaryDepth) * 0.05
                        Dim leftVariation As Double = (Rnd() - 0.5) * slopeVariation


                        ' Ensure monotonic increase (downward slope) - will be enforced later
                        If i > 0 AndAlso ys(i) + leftVariation > ys(i - 1) Then
                            leftVariation = Math.Min(leftVariation, ys(i - 1) - ys(i) - 0.5)
                        End If

                        ' Ensure transition to horizontal section
                        If i < startHorizontal AndAlso ys(i) + leftVariation < targetDepth Then
                            leftVariation = Math.Max(leftVariation, targetDepth - ys(i) + 0.5)
                        End If

                        ys(i) += leftVariation

                    ElseIf i >= endHorizontal Then
                        ' RIGHT SLOPING SECTION: Transition from horizontal level back to ground surface
                        ' This creates the steep slope needed for concave curve validation
                        Dim rightPointsFromEnd As Integer = nP - endHorizontal
                        ' rightPointsFromEnd equals rightSectionPoints, so it is at least 1. The
                        ' factor runs from 0 at endHorizontal to 1 at nP.
                        Dim rightSlopeFactor As Double = (i - endHorizontal) / rightPointsFromEnd ' 0 to 1

                        ' Base right slope profile: from horizontal level up to ground surface
                        ys(i) = targetDepth + rightSlopeFactor * (rightBoundaryDepth - targetDepth)

                        ' Add slope randomness (same pattern as regular surfaces)
                        Dim slopeVariation As Double = Math.Abs(rightBoundaryDepth - targetDepth) * 0.05
                        Dim rightVariation As Double = (Rnd() - 0.5) * slopeVariation

                        ' Ensure monotonic decrease (upward slope) - will be enforced later
                        Dim nextBase As Double = targetDepth + ((i + 1 - endHorizontal) / rightPointsFromEnd) * (rightBoundaryDepth - targetDepth)
                        If i < nP AndAlso ys(i) + rightVariation > nextBase Then
                            rightVariation = Math.Min(rightVariation, nextBase - ys(i) - 0.5)
                        End If

                        ' Ensure we maintain the transition to horizontal section
                        If i > endHorizontal AndAlso ys(i) + rightVariation < ys(i - 1) Then
                            rightVariation = Math.Max(rightVariation, ys(i - 1) - ys(i) + 0.5)
                        End If

                        ys(i) += rightVariation

                    Else
                        ' MIDDLE HORIZONTAL SECTION: target depth with small variations
                        Dim horizontalFactor As Double = (i - startHorizontal) / horizontalLength
                        Dim middleVariation As Double = If(Rnd() < 0.5, -1, 1) ' Random up or down

                        Dim horizontalAmplitude As Double = (softLayerTop - softLayerBottom) * 0.1
                        Dim horizontalVariation As Double = middleVariation * horizontalAmplitude * horizontalFactor
                        ys(i) = targetDepth + horizontalVariation

                        ' Small additional randomness for horizontal section
                        Dim miniVariation As Double = (Rnd() - 0.5) * (softLayerTop - softLayerBottom) * 0.03
                        ys(i) += miniVariation

                    End If
                Next

                ' *** STEP 3: Enforce monotonic behavior (UPDATED) ***
                EnforceMonotonicBehavior(xs, ys, nP, startHorizontal, endHorizontal)

                ' *** STEP 4: Ensure proper positioning relative to ground surface ***
                ' Validate that all points are within proper embedment range
                Dim requiredEmbedment As Double = 1.0 ' Minimum depth below ground surface

                ' Every point, endpoints included, ends at least 1 below the ground at its X, so
                ' the block never exits exactly at the surface. The Bottom clamp runs second and
                ' wins where the ground lies within 1 of Bottom, leaving that point at Bottom + 1.
                For i As Integer = 0 To nP
                    Dim groundDepth As Double = Y_SurfaceGeneral(MyN, xs(i), DS, P3)

                    ' Ensure point is below ground surface
                    If ys(i) >= groundDepth - requiredEmbedment Then
                        ys(i) = groundDepth - requiredEmbedment
                    End If

                    ' Ensure minimum depth constraint
                    If ys(i) < DS.ProjectInfo.Bottom Then
                        ys(i) = DS.ProjectInfo.Bottom + 1.0
                    End If
                Next

                ' Fix monotonic behavior after ground positioning adjustments (UPDATED)
                EnforceMonotonicBehavior(xs, ys, nP, startHorizontal, endHorizontal)


                ' *** STEP 5: Check for crossings with existing wall ***
                For i As Integer = 1 To nP
                    If Path_Segment_Intersect_Array(xgr, ygr, xs(i - 1), ys(i - 1), xs(i), ys(i), xInt, yInt) Then
                        ys(i - 1) -= 2 'Added 20200901. v19 -
                        ys(i) = Math.Min(ys(i) - 1, ys(i - 1) - 0.5)

                        ' Re-check bottom constraint after adjustment
                        If ys(i - 1) < DS.ProjectInfo.Bottom _
                            Or ys(i) < DS.ProjectInfo.Bottom Then
                            Return False
                        End If
                    End If
                Next

                ' *** STEP 6: Final validation of monotonic behavior (UPDATED) ***
                If Not ValidateMonotonicBehavior(ys, nP, startHorizontal, endHorizontal) Then
                    Return False ' Surface doesn't meet monotonic requirements
                End If

                ' *** STEP 7: Generate final surface ***
                TensionCrack_AdjustSurface(xs, ys, DS, tempUserCode, MyB, MyN, MySoils, SL, DR_Side, DS.UseCustomLineMode, False, P3)
                S.GenerateFromXYvalues(xs, ys, False, 0, 0)

                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Enforce monotonic behavior: increase before horizontal, constant in horizontal, decrease after horizontal
        ''' </summary>
        Public Shared Sub EnforceMonotonicBehavior(ByRef xs() As Double, ByRef ys() As Double, ByVal nP As Integer, ByVal startHorizontalIndex As Integer, ByVal endHorizontalIndex As Integer)
            Try
                ' LEFT SLOPING SECTION: Enforce monotonic increase down to horizontal section
                For i As Integer = 1 To startHorizontalIndex
                    ' On the left slope each point must be no higher than its left neighbour. A
                    ' higher one is set 0.5 below that neighbour.
                    If ys(i) > ys(i - 1) Then
                        ys(i) = ys(i - 1) - 0.5 ' Force monotonic increase
                    End If
                Next

                ' MIDDLE HORIZONTAL SECTION: Enforce reasonable constant depth
                If endHorizontalIndex > startHorizontalIndex Then
                    ' The floor is clamped to within 1 of the straight line from ys(start) to
                    ' ys(end). Example: ys(5) = 8 and ys(15) = 9 give 0.1 per step, so point 10 is
                    ' held within 7.5 to 9.5. The two end points themselves are not moved.
                    Dim horizontalDepth As Double = (ys(endHorizontalIndex) - ys(startHorizontalIndex))
                    Dim avgHorizontalDepth As Double = horizontalDepth / (endHorizontalIndex - startHorizontalIndex)

                    For i As Integer = startHorizontalIndex + 1 To endHorizontalIndex - 1
                        Dim expectedDepth As Double = ys(startHorizontalIndex) + avgHorizontalDepth * (i - startHorizontalIndex)
                        Dim maxHorizontalDeviation As Double = 1.0 ' Allow 1m max deviation from constant

                        ys(i) = Math.Max(expectedDepth - maxHorizontalDeviation, Math.Min(expectedDepth + maxHorizontalDeviation, ys(i)))

                        ' Double-check monotonic compliance after horizontal adjustment
                        If i > startHorizontalIndex AndAlso Math.Abs(ys(i) - ys(i - 1)) > 2.0 Then
                            ys(i) = ys(i - 1) + Math.Sign(ys(i) - ys(i - 1)) * 2.0
                        End If
                    Next
                End If

                ' RIGHT SLOPING SECTION: Enforce monotonic decrease up to ground surface
                For i As Integer = endHorizontalIndex + 1 To nP
                    If ys(i) < ys(i - 1) Then
                        ys(i) = ys(i - 1) + 0.5 ' Force monotonic decrease
                    End If
                Next
            Catch ex As Exception
                ' Continue with existing values if monotonic enforcement fails
            End Try
        End Sub

        ''' <summary>
        ''' Validate that surface meets monotonic behavior requirements for structural stability
        ''' </summary>
        Public Shared Function ValidateMonotonicBehavior(ByRef ys() As Double, ByVal nP As Integer, ByVal startHorizontalIndex As Integer, ByVal endHorizontalIndex As Integer) As Boolean
            Try
                ' LEFT SLOPING SECTION: Must be monotonically increasing (stronger constraint)
                For i As Integer = 1 To startHorizontalIndex
                    If ys(i) > ys(i - 1) Then ' Not monotonically increasing
                        Return False
                    End If
                Next

                ' MIDDLE HORIZONTAL SECTION: Must be reasonably constant (allow small variation)
                For i As Integer = startHorizontalIndex + 1 To endHorizontalIndex
                    If Math.Abs(ys(i) - ys(i - 1)) > 3.0 Then ' Too much horizontal variation
                        Return False
                    End If
                Next

                ' RIGHT SLOPING SECTION: Must be monotonically decreasing (stronger constraint)
                For i As Integer = endHorizontalIndex + 1 To nP
                    If ys(i) < ys(i - 1) Then ' Not monotonically decreasing
                        Return False
                    End If
                Next

                Return True ' Passed all monotonic behavior checks
            Catch ex As Exception
                ' Any exception counts as failure, so the surface is discarded.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Apply smooth transitions at block surface boundaries
        ''' Ensures artifact-free transitions like other Helix Pile surface types
        ''' </summary>
        Private Sub SmoothBlockSurfaceTransitions(ByRef xs() As Double, ByRef ys() As Double, ByVal nP As Integer,
                                                ByVal XL As Double, ByVal xStartHorizontal As Double,
                                                ByVal xEndHorizontal As Double, ByVal XR As Double)
            Try
                ' Apply smoothing to ensure artifact-free transitions at corners
                ' Reference X distance for smoothing (5% of total block width)
                Dim smoothingDistance As Double = (XR - XL) * 0.05

                ' Apply smoothing at left transition point (xStartHorizontal)
                For i As Integer = 0 To nP
                    Dim distanceFromTransition As Double = Math.Abs(xs(i) - xStartHorizontal)
                    If distanceFromTransition <= smoothingDistance Then
                        ' Smooth cosine transition for C0 continuity
                        Dim smoothingFactor As Double = 0.5 * (1.0 + Math.Cos(Math.PI * distanceFromTransition / smoothingDistance))
                        Dim neighborLeft As Integer = Math.Max(0, i - 1)
                        Dim neighborRight As Integer = Math.Min(nP, i + 1)
                        ' Neighbour indices are clamped at the ends. This check skips the case
                        ' where both clamp to the same index, which happens only when nP = 0.
                        If neighborLeft <> neighborRight Then
                            Dim neighborAvg As Double = (ys(neighborLeft) + ys(neighborRight)) / 2.0
                            ' Updates are made in place from left to right, so ys(i) uses the
                            ' already smoothed ys(i - 1).
                            ys(i) = ys(i) * (1.0 - smoothingFactor * 0.3) + neighborAvg * (smoothingFactor * 0.3)
                        End If
                    End If
                Next

                ' Apply smoothing at right transition point (xEndHorizontal)
                For i As Integer = 0 To nP
                    Dim distanceFromTransition As Double = Math.Abs(xs(i) - xEndHorizontal)
                    If distanceFromTransition <= smoothingDistance Then
                        ' Smooth cosine transition for C0 continuity
                        Dim smoothingFactor As Double = 0.5 * (1.0 + Math.Cos(Math.PI * distanceFromTransition / smoothingDistance))
                        Dim neighborLeft As Integer = Math.Max(0, i - 1)
                        Dim neighborRight As Integer = Math.Min(nP, i + 1)
                        If neighborLeft <> neighborRight Then
                            Dim neighborAvg As Double = (ys(neighborLeft) + ys(neighborRight)) / 2.0
                            ys(i) = ys(i) * (1.0 - smoothingFactor * 0.3) + neighborAvg * (smoothingFactor * 0.3)
                        End If
                    End If
                Next

            Catch ex As Exception
                ' Continue if smoothing fails
            End Try
        End Sub

        ''' <summary>
        ''' Generate enhanced exploration surfaces that target identified soft layer depths
        ''' This method enhances the existing GenerateSoftLayerExplorationSurfaces method
        ''' </summary>
        Public Shared Sub GenerateEnhancedSoftLayerExplorationSurfaces(ByRef SL As SlopeSearch, ByRef DS As DesignSection,
                                                                       ByVal MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode,
                                                                       ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep,
                                                                       ByVal NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine),
                                                                       ByRef xgr() As Double, ByRef ygr() As Double)
            Try
                ' First generate the original soft layer exploration surfaces
                GenerateSoftLayerExplorationSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, NumVertices, explorationSurfaces, xgr, ygr)

                ' Additionally generate block surfaces that are specifically designed to center on identified soft layers
                GenerateSoftLayerBlockSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, explorationSurfaces, xgr, ygr)
            Catch ex As Exception
                ' Continue with original exploration surfaces if enhancement fails
            End Try
        End Sub

        ''' <summary>
        ''' Check if the ground surface has vertical or steep sections within the sliding zone
        ''' </summary>
        ''' <param name="Xground">X coordinates of ground surface</param>
        ''' <param name="Zground">Z coordinates of ground surface</param>
        ''' <param name="xMin">Minimum X coordinate of sliding zone</param>
        ''' <param name="xMax">Maximum X coordinate of sliding zone</param>
        ''' <param name="maxSlopeAngle">Maximum slope angle in degrees (default 75 degrees)</param>
        ''' <returns>True if vertical or unreasonably steep slopes found in sliding zone</returns>
        Public Function HasVerticalOrSteepSurface(ByRef Xground() As Double, ByRef Zground() As Double, _
                                                   ByVal xMin As Double, ByVal xMax As Double, _
                                                   Optional ByVal maxSlopeAngle As Double = 75) As Boolean
            Dim hasProblematicSurface As Boolean = False

            ' Invalid input returns False, so it reads as "not steep" rather than raising an
            ' error.
            If Xground Is Nothing OrElse Zground Is Nothing Then Return False
            If Xground.Length <> Zground.Length Then Return False
            If Xground.Length < 2 Then Return False
            If xMax <= xMin Then Return False

            ' Convert max slope angle to tangent for comparison
            Dim tanMaxSlope As Double = Math.Tan(maxSlopeAngle * Math.PI / 180.0)

            ' Check each ground surface segment within the sliding zone
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x0 As Double = Xground(i - 1)
                Dim z0 As Double = Zground(i - 1)
                Dim x1 As Double = Xground(i)
                Dim z1 As Double = Zground(i)

                ' Check if segment overlaps with the sliding zone
                Dim segmentXMin As Double = Math.Min(x0, x1)
                Dim segmentXMax As Double = Math.Max(x0, x1)

                ' Segments that only touch the zone at xMin or xMax count as overlapping.
                If Not segmentXMax < xMin AndAlso Not segmentXMin > xMax Then
                    ' Check for vertical or nearly vertical segments
                    Dim dx As Double = Math.Abs(x1 - x0)
                    Dim dz As Double = Math.Abs(z1 - z0)

                    ' A horizontal run under 0.001 is treated as vertical, which also avoids
                    ' dividing by a near-zero dx.
                    If dx < 0.001 Then
                        ' Vertical segment - definitely problematic
                        hasProblematicSurface = True
                        Exit For
                    ElseIf Math.Abs(dz / dx) >= tanMaxSlope Then
                        ' Segment slope exceeds maximum - problematic
                        hasProblematicSurface = True
                        Exit For
                    End If
                End If
            Next

            Return hasProblematicSurface
        End Function

        ''' <summary>
        ''' Get the maximum slope angle within the sliding zone
        ''' </summary>
        Public Function GetMaxSlopeAngleInRange(ByRef Xground() As Double, ByRef Zground() As Double, _
                                                ByVal xMin As Double, ByVal xMax As Double) As Double
            Dim maxSlopeAngle As Double = 0.0

            ' 0 is also returned for invalid input, so that case cannot be told apart from flat
            ' ground.
            If Xground Is Nothing OrElse Zground Is Nothing Then Return 0.0
            If Xground.Length <> Zground.Length Then Return 0.0
            If Xground.Length < 2 Then Return 0.0
            If xMax <= xMin Then Return 0.0

            ' Check each ground surface segment within the sliding zone
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x0 As Double = Xground(i - 1)
                Dim z0 As Double = Zground(i - 1)
                Dim x1 As Double = Xground(i)
                Dim z1 As Double = Zground(i)

                ' Check if segment overlaps with the sliding zone
                Dim segmentXMin As Double = Math.Min(x0, x1)
                Dim segmentXMax As Double = Math.Max(x0, x1)

                If Not segmentXMax < xMin AndAlso Not segmentXMin > xMax Then
                    ' Calculate segment angle
                    Dim dx As Double = Math.Abs(x1 - x0)
                    Dim dz As Double = Math.Abs(z1 - z0)

                    Dim slopeAngle As Double
                    If dx < 0.001 Then
                        slopeAngle = 90.0 ' Vertical
                    Else
                        ' The result lies between 0 and 90 degrees. Example: dx 2 and dz 2 give
                        ' 45.
                        slopeAngle = Math.Atan(dz / dx) * 180.0 / Math.PI
                    End If

                    maxSlopeAngle = Math.Max(maxSlopeAngle, slopeAngle)
                End If
            Next

            Return maxSlopeAngle
        End Function

        ''' <summary>
        ''' Enhanced version of main demo surface generation that considers ground surface geometry
        ''' Use this to decide whether to use surface-following method in demo mode
        ''' </summary>
        Public Function ShouldUseSurfaceFollowingMethod(ByRef Xground() As Double, ByRef Zground() As Double, _
                                                         ByRef SL As SlopeSearch, _
                                                         Optional ByVal slopeThreshold As Double = 75) As Boolean
            ' Check if either side has problematic geometry in its sliding zone
            Dim leftProblematic As Boolean = False
            ' An empty or reversed zone is skipped and counts as not problematic.
            If SL.AUTO_XLmin < SL.AUTO_XLmax Then
                leftProblematic = HasVerticalOrSteepSurface(Xground, Zground, SL.AUTO_XLmin, SL.AUTO_XLmax, slopeThreshold)
            End If

            Dim rightProblematic As Boolean = False
            If SL.AUTO_XRmin < SL.AUTO_XRmax Then
                rightProblematic = HasVerticalOrSteepSurface(Xground, Zground, SL.AUTO_XRmin, SL.AUTO_XRmax, slopeThreshold)
            End If

            ' Use surface-following method if either side contains problematic geometry
            Return leftProblematic OrElse rightProblematic
        End Function


    End Class

End Module
