Imports Clipper2Lib.Clipper
Imports ZedGraph
Imports System.Collections.Generic
Imports System.Linq
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

#Region "Weak Layer Search"
        ''' <summary>
        ''' Results are only appended to explorationSurfaces, never cleared. Every failure is
        ''' swallowed, so the caller sees no exception and may get fewer or no surfaces.
        ''' </summary>
        Public Shared Sub GenerateSoftLayerExplorationSurfaces(ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine), ByRef xgr() As Double, ByRef ygr() As Double)
            Try
                'Now, I want to scan the boring and identify zones which are maybe 'soft' or 'poorer' than the rest. I might be able to approximate their location and give
                'them a priority in my search.
                '====================================================================================================
                '24/05/2022: I restore this Identify soft layer procedure because I consider it important in finding sliding surfaces of weak zones which are very likely to
                'happen for natural slopes. The most accurate location for soft zones will be done by evaluating the bearing capacity of point in front of each batter but since
                'I lack the ability to calculate the baring capacity of each zone randomly selected in the search algorithm and the Boring classification system does not still
                'carry the concept of designating spatialy 1 3 dimensional points as of or not of certain types of soil, I can consider this a good temporary way.
                '================================================================================================================= 
                'This procedure will create an array dividing the boring 1-D depth space into a set number of depth steps. Then it will check each soil along it and find the
                'soils whose properties are less than a certain specified value. Then it will find the average weak-value (maybe named weakness-value) along the chosen interval
                'and using a weighted average of those it will find the best interval which is considered best candidate for the location of weak layers.
                Dim explorationDepthRanges As New List(Of Double())
                ' Ranges come back as [top, bottom, average softness], sorted softest first.
                IdentifySoftDepthRangesDepthAware(MyB, P3, DS, MyN, tempUserCode, SL, MySoils, explorationDepthRanges)

                ' With no soft ranges, explorationSurfaces is left unchanged.
                If explorationDepthRanges.Count = 0 Then Exit Sub

                ' Find global boundaries
                Dim globalMinX As Double = xgr(0)
                Dim globalMaxX As Double = xgr(xgr.GetUpperBound(0))
                Dim maxGroundY As Double = GetMaxGroundElevation(xgr, ygr)

                ' Generate multiple surfaces for each detected soft depth range
                For Each depthRange In explorationDepthRanges
                    ' A failing range keeps whatever surfaces it already added, and the remaining
                    ' ranges still run.
                    Try
                        Dim topElevation As Double = depthRange(0)
                        Dim bottomElevation As Double = depthRange(1)
                        Dim softnessFactor As Double = depthRange(2)  ' Higher value = softer layer

                        ' Calculate center of the soft range
                        Dim centerDepth As Double = (topElevation + bottomElevation) / 2

                        ' Generate surfaces with different tangent points within this depth range
                        GenerateSurfacesTargetingDepthRange(topElevation, bottomElevation, centerDepth, softnessFactor, SL, DS, MyN, DR_Side,
                                                           tempUserCode, MyB, MySoils, P3, NumVertices, explorationSurfaces,
                                                           globalMinX, globalMaxX, maxGroundY, xgr, ygr)

                    Catch ex As Exception
                        ' If one range fails, continue with others
                    End Try
                Next

                ' If multiple soft ranges, also generate connected multi-layer surfaces
                If explorationDepthRanges.Count > 1 Then
                    ' Connected surfaces need at least two ranges to pair.
                    Try
                        GenerateMultiDepthRangeSurfaces(explorationDepthRanges, SL, DS, MyN, DR_Side,
                                                       tempUserCode, MyB, MySoils, P3, NumVertices, explorationSurfaces,
                                                       globalMinX, globalMaxX, maxGroundY, xgr, ygr)
                    Catch ex As Exception
                        ' Continue if multi-range generation fails
                    End Try
                End If

            Catch ex As Exception
                ' Exploration surfaces are optional, don't fail main processing
            End Try
        End Sub
        ''' <summary>
        ''' The output list is cleared first. Each elevation's softness is averaged over 11 x
        ''' positions, and contiguous runs at or above 0.3 that are at least 1 unit thick become
        ''' ranges.
        ''' </summary>
        Public Shared Sub IdentifySoftDepthRangesDepthAware(ByRef MyB As Boring, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef SL As SlopeSearch, ByRef MySoils As List(Of Soil), ByRef softDepthRanges As List(Of Double()))

            Try
                softDepthRanges.Clear()
                Dim cohesionThreshold As Double = 35.0F ' Adjust based on your data (kPa)
                '25/05/2022: Here we have not taken the friciton of all soils into account. We need to add anogher variable for uncertainity of friction of a soil.
                'For clays since we do not know if they are drained well they can be ignited without knowing the water content. Because they vary largely, let us say that
                'in the worst case their friction angle is 25 degrees. We know that actual values are a result of experiments and that this part of the software should not generate any result but only help me in more easy generation of weak points
                'A value of 25 degree is equivalent with m=0.4363
                'To be on the safer side if the soil is clay let us use a value of 25 degree for it.
                Dim frictionCoefficientThreshold As Double = 0.4363323129985824 ' Adjust based on your data in radians or fraction of tangent

                'Convert the input thresholds to current units
                If DS.ProjectInfo.UnitSystem <> 2 Then
                    ' The cohesion threshold is defined in unit system 2 and converted to the
                    ' project's system here. The friction threshold needs no conversion.
                    cohesionThreshold *= DetermineUnitConvertorStress(2, DS.ProjectInfo.UnitSystem)
                End If

                ' The band is widened by 5 model units beyond both automatic search limits, with
                ' no unit conversion.
                Dim searchXL As Double = Math.Min(SL.AUTO_XLmin, SL.AUTO_XRmin) - 5.0 ' Extend search range
                Dim searchXR As Double = Math.Max(SL.AUTO_XLmax, SL.AUTO_XRmax) + 5.0
                ' globalTop takes the model bottom and globalBottom takes the ground elevation at
                ' the mid-point of the band. totalDepth is their absolute difference, so it does
                ' not depend on which one is higher.
                Dim globalTop As Double = DS.ProjectInfo.Bottom
                Dim globalBottom As Double = Y_SurfaceGeneral(MyN, (searchXL + searchXR) / 2, DS, P3)
                Dim totalDepth As Double = Math.Abs(globalTop - globalBottom)

                ' Use depth-aware elevation generation
                Dim searchElevations As List(Of Double) = MyB.GenerateLayerAwareSearchElevations(globalBottom, totalDepth)

                If searchElevations.Count = 0 Then Exit Sub
                ' Store average softness for each elevation
                Dim MySampleCount As Integer = 10
                ' MySampleCount intervals give MySampleCount + 1 positions, because xp runs 0..10
                ' inclusive. For a band from 0 to 50, xsp = 5 and the samples fall at 0, 5, ...,
                ' 50. The divisor used later has to stay MySampleCount + 1.
                Dim xsp As Double = (searchXR - searchXL) / MySampleCount
                ' Each accumulator is index-aligned with searchElevations.
                Dim elevationSoftness() As Double = New Double(searchElevations.Count - 1) {}
                For xp = 0 To MySampleCount ' Sample different X positions for each elevation
                    Dim x_coord As Double = searchXL + xp * xsp

                    For i = 0 To searchElevations.Count - 1
                        Try
                            Dim elevation As Double = searchElevations(i)

                            ' Skip if elevation is below the model bottom or too close to the surface
                            If elevation < globalTop Then Continue For
                            Dim surfY As Double = Y_SurfaceGeneral(MyN, x_coord, DS, P3)
                            'This check does not apply to GFlower Like models which the user can construct on the upper parts of the batters. 21/09/2024
                            'This check in fact does not matter and I can very well take the weak points on the batter surfaces into account which should be given a lot of weight because of their more probabality to fail though I should ignte a faint hope.
                            If elevation > surfY - 2.0 Then Continue For  ' Keep some margin above

                            ' Get soil at this specific location
                            Dim currentSoil As soil = Nothing
                            currentSoil = SoilAt_XYZ_DS(MyN, x_coord, elevation, DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                            If Not currentSoil Is Nothing Then
                                ' Convert C to current units for comparison
                                currentSoil.c *= DS.ProjectInfo.ConvC
                                Dim softnessFactor As Double = CalculateSoftnessFactor(currentSoil, cohesionThreshold, frictionCoefficientThreshold)

                                elevationSoftness(i) += softnessFactor
                            End If

                        Catch ex As Exception
                            ' Continue with next elevation
                        End Try
                    Next
                Next
                For i = 0 To searchElevations.Count - 1
                    ' Positions skipped above still count in the divisor of 11 and add zero. For
                    ' example, a factor of 0.6 at 6 of the 11 positions averages 3.6 / 11 = 0.33,
                    ' which passes the 0.3 threshold.
                    elevationSoftness(i) /= (MySampleCount + 1)
                Next
                ' Find contiguous soft ranges
                Dim softnessThreshold As Double = 0.3 ' Adjust based on desired sensitivity, i.e. elevations with at least 30% of their samples determined as soft.
                Dim inSoftRange As Boolean = False
                Dim rangeStart As Integer = -1
                ' Thickness is the distance between the first and last soft elevation samples. A
                ' run of one sample has zero thickness and is dropped.
                Dim minRangeThickness As Double = 1

                For i = 0 To searchElevations.Count - 1
                    ' The test is on the averaged softness factor, not on a count of soft samples.
                    ' If all 11 positions score 0.2, the average is 0.2 and the elevation is not
                    ' soft.
                    Dim hasoft As Boolean = elevationSoftness(i) >= softnessThreshold

                    If hasoft Then
                        If Not inSoftRange Then
                            inSoftRange = True
                            rangeStart = i
                        End If
                    Else
                        If inSoftRange Then
                            inSoftRange = False
                            Dim topElev As Double = searchElevations(rangeStart)
                            Dim bottomElev As Double = searchElevations(i - 1)
                            Dim thickness As Double = Math.Abs(topElev - bottomElev)

                            If thickness >= minRangeThickness Then
                                ' Calculate average softness for this range
                                Dim avgSoftness As Double = 0.0
                                For j = rangeStart To i - 1
                                    avgSoftness += elevationSoftness(j)
                                Next
                                ' The divisor is the number of elevations in the run. For example,
                                ' rangeStart = 3 and i = 7 cover indices 3..6, so four values.
                                avgSoftness /= (i - rangeStart)

                                ' Add this soft depth range
                                Dim softDepthRange(2) As Double ' [top elevation, bottom elevation, softness factor]
                                softDepthRange(0) = topElev
                                softDepthRange(1) = bottomElev
                                softDepthRange(2) = avgSoftness
                                softDepthRanges.Add(softDepthRange)
                            End If
                        End If
                    End If
                Next

                ' Don't forget the last range if we end while in a soft range
                If inSoftRange Then
                    Dim topElev As Double = searchElevations(rangeStart)
                    Dim bottomElev As Double = searchElevations(searchElevations.Count - 1)
                    Dim thickness As Double = Math.Abs(topElev - bottomElev)

                    If thickness >= minRangeThickness Then
                        Dim avgSoftness As Double = 0.0
                        For i = rangeStart To searchElevations.Count - 1
                            avgSoftness += elevationSoftness(i)
                        Next
                        ' A run reaching the end of the list covers indices rangeStart..Count − 1.
                        avgSoftness /= (searchElevations.Count - rangeStart)

                        Dim softDepthRange(2) As Double
                        softDepthRange(0) = topElev
                        softDepthRange(1) = bottomElev
                        softDepthRange(2) = avgSoftness
                        softDepthRanges.Add(softDepthRange)
                    End If
                End If

                ' Sort by softness (softest first) - so most significant weak layer is processed first
                softDepthRanges.Sort(Function(a, b) b(2).CompareTo(a(2)))

            Catch ex As Exception
                ' After a failure the caller gets no ranges rather than a partial list.
                softDepthRanges.Clear()
            End Try

        End Sub
        ''' <summary>
        ''' The result lies in 0..1, where higher means softer. It returns 0 on any exception.
        ''' </summary>
        Private Shared Function CalculateSoftnessFactor(ByRef testSoil As Soil, cohesionThreshold As Double, frictionThreshold As Double) As Double
            Try
                Dim softness As Double = 0.0

                ' For cohesive soils (soiltype = 1)
                If testSoil.SoilType = 1 Then
                    ' A cohesive soil with FR = 0 is judged by cohesion only. Any soil with a
                    ' nonzero FR is judged by friction only. For example, c = 14 against a
                    ' threshold of 35 gives (35 − 14) / 35 = 0.6. FR = 0.2618 rad (15°) gives
                    ' (0.4363 − 0.2618) / 0.4363 = 0.4.
                    If testSoil.FR = 0 Then
                        If testSoil.c < cohesionThreshold Then
                            softness += (cohesionThreshold - testSoil.c) / cohesionThreshold * 1.0
                        End If
                    Else
                        If testSoil.FR < frictionThreshold Then
                            softness += (frictionThreshold - testSoil.FR) / frictionThreshold * 1.0
                        End If
                    End If
                Else
                    If testSoil.FR < frictionThreshold Then
                        softness += (frictionThreshold - testSoil.FR) / frictionThreshold * 1.0
                    End If
                End If

                ' Additional considerations for soil descriptions containing specific words
                Dim name As String = testSoil.Name.ToLower()

                ' The 0.2 bonus is added at most once. Description is read only when Name has no
                ' keyword. If Name or Description is Nothing, ToLower throws and the Catch returns
                ' 0, which also drops the strength-based part.
                If name.Contains("soft") Or name.Contains("loose") Or name.Contains("organic") Or name.Contains("peat") Then
                    softness += 0.2
                Else
                    Dim softDesc As String = testSoil.Description.ToLower()
                    If softDesc.Contains("soft") Or softDesc.Contains("loose") Or softDesc.Contains("organic") Or softDesc.Contains("peat") Then
                        softness += 0.2
                    End If
                End If

                ' Each term is added only when below its threshold, so softness is never negative.
                ' The cap keeps it at 1 or less; for example, 0.9 + 0.2 = 1.1 becomes 1.0.
                Return Math.Min(1.0, softness)
            Catch ex As Exception
                Return 0
            End Try
        End Function
        Public Shared Sub GenerateSurfacesTargetingDepthRange(topElevation As Double, bottomElevation As Double, centerDepth As Double, softnessFactor As Double, ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine), minGroundX As Double, maxGroundX As Double, maxGroundY As Double, ByRef xgr() As Double, ByRef ygr() As Double)

            Try
                ' Number of surfaces to generate per depth range
                Dim numSurfaces As Integer = 3

                ' Calculate depth range thickness
                Dim rangeThickness As Double = topElevation - bottomElevation

                ' Distribute surfaces within the soft depth range
                For i = 0 To numSurfaces - 1
                    Try
                        ' Calculate target depth within the range
                        Dim depthOffset As Double = ((CDbl(i) / CDbl(numSurfaces)) - 0.5) * rangeThickness * 0.8
                        Dim targetDepth As Double = centerDepth + depthOffset

                        ' Enhanced tangent point distribution that considers horizontal spacing
                        Dim xlOffset As Double = (SL.AUTO_XLmax - SL.AUTO_XLmin) * (i * 0.3)
                        Dim xrOffset As Double = (SL.AUTO_XRmax - SL.AUTO_XRmin) * (i * 0.3)

                        Dim enhancedXL As Double = SL.AUTO_XLmin + xlOffset
                        Dim enhancedXR As Double = SL.AUTO_XRmin + xrOffset

                        ' Ensure tangent points don't exceed search limits
                        enhancedXL = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, enhancedXL))
                        ' This clamp accepts AUTO_XRmin and AUTO_XRmax in either order. The XL
                        ' clamp above assumes AUTO_XLmin ≤ AUTO_XLmax.
                        enhancedXR = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), enhancedXR))

                        ' Generate surface targeting this depth range
                        Dim surface As New SurfaceLine
                        ' A new SurfaceLine is made per attempt and kept only when generation
                        ' succeeds.
                        Dim success As Boolean = GenerateDepthTargetedSurface(enhancedXL, enhancedXR, targetDepth, topElevation, bottomElevation, MyN, DS, NumVertices, DR_Side, tempUserCode, MyB, MySoils, SL, P3, surface, xgr, ygr)

                        If success Then
                            explorationSurfaces.Add(surface)
                        End If

                    Catch ex As Exception
                        ' Continue with other surfaces
                    End Try
                Next

            Catch ex As Exception
                ' Continue processing
            End Try
        End Sub
        ''' <summary>
        ''' This builds nP + 1 points from XL to XR on a circle through both ground ends and (mid-x,
        ''' targetDepth). It returns False on an exception or when a crossing cannot be cleared
        ''' above the model bottom.
        ''' </summary>
        Public Shared Function GenerateDepthTargetedSurface(XL As Double, XR As Double, targetDepth As Double, softLayerTop As Double, softLayerBottom As Double, MyN As Integer, ByRef DS As DesignSection, nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef P3 As Project3D_Deep, ByRef S As SurfaceLine, ByRef xgr() As Double, ByRef ygr() As Double) As Boolean
            Try
                '13/06/2016 - This Function generates a possible slip surface through the target depth.
                'nP: Number of divisions of the slip surface small lines
                Dim Xsa(nP), Ysa(nP) As Double
                ' S is replaced before any check, so the caller's object is a new, possibly
                ' unfilled, SurfaceLine whenever False is returned.
                S = New SurfaceLine

                'Generate sliding surface in approximately circular shape but no force on the sliding surfaces will be calculated by deduction procedure.
                'Make a selection of up to nP points on the slip surface

                'Create x-b vector
                Xsa(0) = XL
                For i = 1 To nP - 1
                    ' The points are equally spaced. For example, XL = 10, XR = 30 and nP = 4 give
                    ' 10, 15, 20, 25, 30.
                    Xsa(i) = XL + i * (XR - XL) / nP
                Next i
                Xsa(nP) = XR

                'Distinguish Right or Left positions
                Dim y_up(nP) As Double
                For i = 0 To nP
                    y_up(i) = Y_SurfaceGeneral(MyN, Xsa(i), DS, P3)
                Next

                ' Pinning both ends to the ground elevation makes the surface start and end on the
                ' ground line.
                Ysa(0) = y_up(0)
                Ysa(nP) = y_up(nP)

                Dim SupLe, SupRi As Double
                SupRi = y_up(nP)
                SupLe = y_up(0)

                'Find the Canter and radius of the sliding circle
                Dim Rad, Cent_u, Cent_v As Double
                'Calculate the radius and center position of the ideal circular sliding surface
                '22/10/2016: More consideration on how to find the circle
                '1- Find the circle which satisfies XL,YL, XR,YR and the point in the middle between them with a targetDepth
                Dim midX As Double = (XL + XR) / 2
                Dim midY As Double = targetDepth
                ' This fails when the target point lies on the chord between the two ground ends,
                ' for example when targetDepth equals the chord's mid elevation.
                If Not (CalculateThreePointCircle(XL, Ysa(0), XR, Ysa(nP), midX, midY, Cent_u, Cent_v, Rad)) Then
                    'In case of failure to find such a circle use a center above the middle point and pass the circle through the left end point
                    Cent_u = (XL + XR) / 2
                    ' For example, XL = 0, XR = 20, targetDepth = 5 and Ysa(0) = 10 give a centre
                    ' of (10, 11) and R = √(100 + 1) = 10.05. The curve then only meets the right
                    ' end if that end is at the same height.
                    Cent_v = targetDepth + Math.Abs(XR - XL) * 0.3  'center position is placed above the targetDepth
                    Rad = Math.Sqrt((Cent_u - XL) ^ 2 + (Cent_v - Ysa(0)) ^ 2)
                End If
                'Then create the whole sliding surface
                Dim Dx, Delta, Dy As Double
                For i = 1 To nP - 1
                    Try
                        Dx = Xsa(i) - Cent_u
                        Delta = Rad ^ 2 - Dx ^ 2
                        ' Delta is negative when Xsa(i) is farther than Rad from the centre
                        ' horizontally. Such points fall back to the straight chord between the
                        ' two ground ends.
                        If Delta >= 0 Then
                            Dy = Math.Sqrt(Delta)
                            ' The lower branch of the circle is taken, so the surface runs below
                            ' the centre.
                            Ysa(i) = Cent_v - Dy  'This surface target different "centerDepth" 
                        Else
                            'If no suitable point then follow the main surface line
                            Ysa(i) = Ysa(0) + (Ysa(nP) - Ysa(0)) * i / nP
                        End If
                    Catch ex As Exception
                        Ysa(i) = Ysa(0) + (Ysa(nP) - Ysa(0)) * i / nP
                    End Try
                Next

                'Check if the created surface lies above the ground surface, then move it down
                Dim MoveDwn As Double = 1.0F
                For i = 1 To nP - 1
                    'Adjusted the condition to be more flexible.
                    If Ysa(i) >= y_up(i) - MoveDwn Then
                        'Keep the point MoveDwn beneath the upper point
                        Ysa(i) = y_up(i) - MoveDwn
                    End If
                    ' The bottom clamp runs after the ground clearance, so it wins where ground
                    ' and model bottom are less than 2 units apart.
                    If Ysa(i) < DS.ProjectInfo.Bottom Then
                        'Keep the point above the model bottom
                        Ysa(i) = DS.ProjectInfo.Bottom + 1.0F
                    End If
                Next

                ' Check if any segment of the surface intersects the ground line and then adjust it (if not possible disregard it)
                Dim checkAX, checkAY As Double

                ' Starting at 2 leaves the first and last segments unchecked. Only internal points
                ' are lowered, so the ground end points never move. Each segment is checked once,
                ' left to right, and an earlier segment is not rechecked after a later one lowers
                ' its shared point.
                For i = 2 To nP - 1
                    ' Check If the sliding line intersects Path_Segment
                    If (Path_Segment_Intersect_Array(xgr, ygr, Xsa(i - 1), Ysa(i - 1), Xsa(i), Ysa(i), checkAX, checkAY)) Then
                        'Adjust only internal points between the sliding line start and end points 
                        Ysa(i - 1) = Ysa(i - 1) - 2
                        ' Lowering by 2 can push a point under the model bottom. The whole surface
                        ' is then rejected rather than clamped.
                        If (Ysa(i - 1) < DS.ProjectInfo.Bottom) Then
                            Return False
                        End If
                    End If
                Next

                'Return the main surface profile left and right side points
                y_up(0) = SupLe
                y_up(nP) = SupRi

                'Further internal checks
                TensionCrack_AdjustSurface(Xsa, Ysa, DS, tempUserCode, MyB, MyN, MySoils, SL, DR_Side, DS.UseCustomLineMode, False, P3) 'Here the code adjust the tension crack dimension

                ' S is built after the tension crack step, so any change that step makes to Xsa or
                ' Ysa ends up in S.
                S.GenerateFromXYvalues(Xsa, Ysa, False, 0, 0)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Shared Function CalculateThreePointCircle(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, ByRef xCenter As Double, ByRef yCenter As Double, ByRef radius As Double) As Boolean
            'This function calculates the center and radius of a circle that passes through three given points.
            'Inputs: x1, y1, x2, y2, x3, y3: Coordinates of the three points
            'Outputs: xCenter, yCenter, radius: Center and radius of the circle
            'Returns: True if a unique circle exists, False otherwise (e.g., for collinear points)

            Try
                ' Check if points are collinear or too close
                If 0.5 * Math.Abs(x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)) < 0.001 Then
                    Return False
                End If

                ' Calculate intermediate values
                Dim d1 As Double = x1 ^ 2 + y1 ^ 2
                Dim d2 As Double = x2 ^ 2 + y2 ^ 2
                Dim d3 As Double = x3 ^ 2 + y3 ^ 2

                ' Calculate denominator
                Dim e As Double = 2 * (x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2))

                ' Ensure denominator is not too close to zero
                If Math.Abs(e) < 0.0001 Then
                    Return False
                End If

                ' Calculate circle center
                xCenter = (d1 * (y2 - y3) + d2 * (y3 - y1) + d3 * (y1 - y2)) / e
                yCenter = (d1 * (x3 - x2) + d2 * (x1 - x3) + d3 * (x2 - x1)) / e

                ' Calculate radius
                radius = Math.Sqrt((xCenter - x1) ^ 2 + (yCenter - y1) ^ 2)

                ' Verify that all points are at the same distance (within tolerance)
                Dim dist1 As Double = Math.Sqrt((xCenter - x2) ^ 2 + (yCenter - y2) ^ 2)
                Dim dist2 As Double = Math.Sqrt((xCenter - x3) ^ 2 + (yCenter - y3) ^ 2)

                ' This is an absolute tolerance of 0.1 in model length units, regardless of how
                ' large the circle is.
                If Math.Abs(radius - dist1) > 0.1 Or Math.Abs(radius - dist2) > 0.1 Then
                    Return False
                End If

                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' This adds up to two surfaces bridging pairs of soft ranges. Failed pairs are skipped
        ''' silently.
        ''' </summary>
        Public Shared Sub GenerateMultiDepthRangeSurfaces(ByRef softDepthRanges As List(Of Double()), ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine), minGroundX As Double, maxGroundX As Double, maxGroundY As Double, ByRef xgr() As Double, ByRef ygr() As Double)
            Try
                ' Generate surfaces that touch multiple soft depth ranges

                ' For each pair of adjacent or nearby soft ranges
                For i = 0 To Math.Min(2, softDepthRanges.Count - 1) - 1
                    ' j only ever equals i + 1, so the pairs are at most (0,1) and (1,2), giving
                    ' no more than two surfaces. The list is sorted softest first, so these are
                    ' the softest ranges, not depth neighbours.
                    For j = i + 1 To Math.Min(i + 1, softDepthRanges.Count - 1)
                        Try
                            Dim range1() As Double = softDepthRanges(i)
                            Dim range2() As Double = softDepthRanges(j)

                            ' Calculate center depth that bridges both ranges
                            Dim centerDepth As Double = ((range1(0) + range1(1)) / 2 + (range2(0) + range2(1)) / 2) / 2

                            ' Distribute tangent points to encourage horizontal spread
                            Dim enhancedXL_multi As Double = SL.AUTO_XLmin + (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.2  ' Start from 20% of search range
                            Dim enhancedXR_multi As Double = SL.AUTO_XRmin + (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.8  ' End at 80% of search range

                            ' Generate surface that spans multiple depth ranges
                            Dim surface As New SurfaceLine
                            ' range1(0) and range2(1) are passed as the soft-layer bounds, so the
                            ' span runs from the first range's top to the second range's bottom.
                            Dim success As Boolean = GenerateDepthTargetedSurface(enhancedXL_multi, enhancedXR_multi, centerDepth, range1(0), range2(1), MyN, DS, NumVertices, DR_Side, tempUserCode, MyB, MySoils, SL, P3, surface, xgr, ygr)

                            If success Then
                                explorationSurfaces.Add(surface)
                            End If

                        Catch ex As Exception
                            ' Continue
                        End Try
                    Next
                Next

            Catch ex As Exception
                ' Continue
            End Try
        End Sub
#End Region

#Region "Yes/No Request"
        ''' <summary>
        ''' It returns True only when the flag is set, soft layers are found and the user answers
        ''' Yes.
        ''' </summary>
        Public Shared Function AskForWeakLayerSearch(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Boolean
            'Checks for weak layers in the data and asks the user whether to review the search settings for the Weak Layer Exploration Search algorithm.
            'If user denies or there are no weak layers the function will return False.
            If ExamineForWeakLayersOnClick = False Then Return False
            'STEP 1 Identify WeakLayer setting on current assumption
            If Not HasSoftLayers(DS, MyN, P3) Then
                Return False
            End If
            'STEP 2: Ask the user whether to arrange the needed search setting
            Dim sl As SlopeSearch = DS.ReturnSlopeSearchAssumptionsOnStage(MyN)
            ' Automatic search off, multi-surface on, and per-algorithm advice are checked in this
            ' order, and only the first match shows a message.
            If sl.AUTO_Use = False Then
                Return (MsgBox("Weak soil layers have been detected in your design section." & vbNewLine & vbNewLine &
                               "For optimal slope stability analysis with weak layers, automatic search should be enabled." & vbNewLine & vbNewLine &
                               "Would you like to open the search settings to enable automatic search?",
                               MsgBoxStyle.YesNo + MsgBoxStyle.Question, MyProgName & ": Weak Layer Detection") = MsgBoxResult.Yes)
            ElseIf sl.AUTO_MultiSurface = True Then
                If sl.AUTO_MultiThread = True Then
                    Return (MsgBox("Weak soil layers detected. Your current search settings (Multi-Surface with Multi-Threading) are well-suited for analyzing slopes with weak layers." & vbNewLine & vbNewLine &
                                   "Would you like to review or adjust the search settings?",
                                   MsgBoxStyle.YesNo + MsgBoxStyle.Information, MyProgName & ": Weak Layer Detection") = MsgBoxResult.Yes)
                Else
                    Return (MsgBox("Weak soil layers detected. Your Multi-Surface search is good for weak layers." & vbNewLine & vbNewLine &
                                   "Consider enabling Multi-Threading for more thorough analysis." & vbNewLine & vbNewLine &
                                   "Would you like to open search settings to enable Multi-Threading?",
                                   MsgBoxStyle.YesNo + MsgBoxStyle.Question, MyProgName & ": Weak Layer Detection") = MsgBoxResult.Yes)
                End If
            Else
                'Provide specific recommendations based on algorithm
                Dim recommendType As String = ""
                Dim algorithmSuggestion As String = ""

                ' Codes 0–4 match the algorithm names given in the messages. Any other value gets
                ' the generic advice.
                Select Case sl.AutoSearchAlgorithm
                    Case 0 ' Automatic Evolution
                        recommendType = "Your current algorithm (Automatic Evolution) may have limitations with weak layers when Multi-Surface search is disabled."
                        algorithmSuggestion = "• Enable Multi-Surface search, OR" & vbNewLine &
                                              "• Switch to Simulated Annealing (Algorithm 3) or Particle Swarm (Algorithm 4)"
                    Case 1 ' Genetic Evolution
                        recommendType = "Genetic Evolution can work with weak layers but may miss critical failure surfaces."
                        algorithmSuggestion = "• Enable Multi-Surface search for better coverage, OR" & vbNewLine &
                                              "• Consider Simulated Annealing (Algorithm 3) for more thorough exploration"
                    Case 2 ' Cuckoo Search
                        recommendType = "Cuckoo Search is good but may benefit from additional search strategies with weak layers."
                        algorithmSuggestion = "• Enable Multi-Surface search, OR" & vbNewLine &
                                              "• Consider combining with Soft Layer Exploration"
                    Case 3 ' Simulated Annealing
                        recommendType = "Simulated Annealing is well-suited for weak layer analysis."
                        algorithmSuggestion = "• Consider enabling Multi-Surface search for even better coverage" & vbNewLine &
                                              "• Enable Soft Layer Exploration if available"
                    Case 4 ' Particle Swarm
                        recommendType = "Particle Swarm Optimization works well with weak layers."
                        algorithmSuggestion = "• Consider enabling Multi-Surface search for comprehensive analysis" & vbNewLine &
                                              "• Enable Soft Layer Exploration if available"
                    Case Else
                        recommendType = "Unknown search algorithm detected."
                        algorithmSuggestion = "• Recommend Simulated Annealing (Algorithm 3) or Multi-Surface search"
                End Select

                Dim explorationSuggestion As String = ""
                ' This line is added whenever exploration is off, even when the algorithm text
                ' already mentions it.
                If Not sl.UseSoftLayerExploration Then
                    explorationSuggestion = vbNewLine & "Additionally, Soft Layer Exploration should be enabled for weak layer analysis."
                End If

                Return (MsgBox("WEAK SOIL LAYERS DETECTED" & vbNewLine & vbNewLine &
                               recommendType & vbNewLine & vbNewLine &
                               "Recommended improvements:" & vbNewLine &
                               algorithmSuggestion & explorationSuggestion & vbNewLine & vbNewLine &
                               "Would you like to open the search settings to optimize for weak layer analysis?",
                               MsgBoxStyle.YesNo + MsgBoxStyle.Critical, MyProgName & ": Weak Layer Analysis Recommendations") = MsgBoxResult.Yes)
            End If
        End Function

#End Region
    End Class

End Module
