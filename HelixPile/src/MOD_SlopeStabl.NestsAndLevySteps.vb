' Generates, perturbs and ranks a population of candidate sliding surfaces ("nests") for an
' automatic slope search, along with the random step helpers this needs. New nests come from
' GenerateReasonableCustomSurfaceNew, then GenerateReasonableCustomSurface, and finally a jittered
' copy of a best nest, with entry and exit X drawn inside the SlopeSearch limits. Intensification
' routines rebuild part of the population from elite or best surfaces and move interior points
' through AUTO_MovePoints, restoring any point whose move is flagged out of bounds.
' GetSortedIndicesByFitness and IsEliteNest rank nests by fitness, and GenerateLevyStep with its
' Gamma helper produces heavy-tailed step lengths.
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface


        ' NEW METHOD: Generate deep search nest with severe depth constraints
        Private Sub GenerateDeepSearchNest(ByRef nest As ModBorings.SurfaceLine,
                                       ByRef bestNest As ModBorings.SurfaceLine,
                                       ByRef SL As SlopeSearch,
                                       ByRef DS As MOD_DesignSection.DesignSection,
                                       ByVal MyN As Integer,
                                       ByVal DR_Side As Integer,
                                       ByRef tempUserCode As General_SoilCode,
                                       ByRef MyB As Boring,
                                       ByRef MySoils As List(Of Soil),
                                       ByRef P3 As Project3D_Deep,
                                       ByRef Xground() As Double,
                                       ByRef Yground() As Double,
                                       ByVal deepSearchMode As Boolean)


            ' Generate surface with deep search constraints
            Dim Xleft As Double = SL.AUTO_XLmin + Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
            ' Xright is drawn uniformly between AUTO_XRmax and AUTO_XRmin, in the same way as
            ' Xleft is drawn between its own limits.
            Dim Xright As Double = SL.AUTO_XRmax + Rnd() * (SL.AUTO_XRmin - SL.AUTO_XRmax)

            ' Try the new generator first
            Dim nestCreated As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, Xleft, Xright, nest, SL.AUTO_nP, DR_Side, tempUserCode, MyB,
                                                                            MySoils, SL, P3)
            ' The older generator is tried only when the new one reports failure, and it receives
            ' the same entry and exit points.
            If Not nestCreated Then
                ' Fallback to standard generation but we will apply depth limiting later
                nestCreated = GenerateReasonableCustomSurface(MyN, DS, Xleft, Xright, nest, SL.AUTO_nP, DR_Side, tempUserCode, MyB,
                                                              MySoils, SL, P3)
            End If

            ' CRITICAL: Enforce severe depth constraint for deep search
            If nestCreated Then
                ' Depth scaling happens only in deep search mode; otherwise the generated surface
                ' is kept as it is.
                If deepSearchMode Then
                    ' nP is the last index, so the loop below changes only interior points and
                    ' leaves the entry and exit points at index 0 and nP where they are.
                    Dim nP As Integer = nest.PT.GetUpperBound(0)
                    For k = 1 To nP - 1
                        ' Get ground elevation at this X coordinate
                        Dim groundY As Double = InterpolateGroundElevation(nest.PT(k).X, Xground, Yground)

                        ' Scale the depth based on position along the surface
                        Dim relativePosition As Double = CDbl(k) / CDbl(nP)
                        ' The multiplier follows a sine arch, from 1.1 near the ends up to 1.4 at
                        ' the middle; for example, a midpoint 5 below ground becomes 7 below
                        ' ground.
                        Dim maxDepthMultiplier As Double = 1.1 + 0.3 * Math.Sin(Math.PI * relativePosition)
                        ' Depth is measured from the interpolated ground at the point's own X, so
                        ' the scaling follows the ground profile rather than a fixed datum.
                        Dim depth As Double = (groundY - nest.PT(k).Y) * maxDepthMultiplier

                        ' Apply the scaled depth, limited to 80 below ground
                        nest.PT(k).Y = groundY - depth
                        ' Whatever the multiplier gives, no point ends up more than 80 below the
                        ' ground elevation at its X.
                        If nest.PT(k).Y < groundY - 80 Then nest.PT(k).Y = groundY - 80
                    Next

                    ' Additional check to ensure we didn't create a steep surface
                    If Not SlopeSurfaceMeetsAngleLimitCriteria(nest, Xground, Yground, SL) Then
                        ' When the deepened surface fails the angle check, it is replaced by a
                        ' fresh standard surface, and the depth scaling is not applied again.
                        nestCreated = GenerateReasonableCustomSurface(MyN, DS, Xleft, Xright, nest, SL.AUTO_nP, DR_Side, tempUserCode, MyB,
                                                                      MySoils, SL, P3)
                    End If
                End If
            End If
            ' Final fallback
            If Not nestCreated Then
                ' Reached only when both generators have failed: the nest falls back on bestNest's
                ' shape, and its interior points are then jittered vertically with a normal delta
                ' of scale 2.
                bestNest.Copy(bestNest, nest)
                For k = 1 To nest.PT.GetUpperBound(0) - 1
                    nest.PT(k).Y += AUTO_ReturnNormalDelta(2)
                Next
            End If

        End Sub

        ' NEW METHOD: Check if nest is an elite performer
        Private Function IsEliteNest(ByVal nestIndex As Integer,
                             ByRef sortedIndices() As Integer,
                             ByVal eliteCount As Integer) As Boolean
            ' The upper bound is limited by both eliteCount and the array length, so only the top
            ' eliteCount ranked positions are scanned; an eliteCount of 0 or less scans nothing
            ' and returns False.
            For i = 0 To Math.Min(eliteCount - 1, sortedIndices.Length - 1)
                If sortedIndices(i) = nestIndex Then
                    Return True
                End If
            Next
            Return False
        End Function

        ' NEW METHOD: Enhanced intensification with elite crossover
        Private Sub ApplyEnhancedIntensification(ByRef bestSurface As ModBorings.SurfaceLine,
                                          ByRef eliteNests() As ModBorings.SurfaceLine,
                                          ByRef nests() As ModBorings.SurfaceLine,
                                          ByRef fitness() As Double,
                                          ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                          ByRef tempUserCode As General_SoilCode,
                                          ByVal DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                          ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Yground() As Double,
                                          ByRef Nx1() As Integer, ByRef Ny1() As Integer, ByRef P3 As Project3D_Deep,
                                          ByRef bestFS As Double, ByRef iterationsSinceImprovement As Integer,
                                          ByVal deepSearchMode As Boolean)

            ' With 20 nests halfPop is 10, so phase 1 rewrites nests from index 0 and phase 2
            ' works on indices 5 to 9; the second half of the population is left untouched.
            Dim halfPop As Integer = nests.Length \ 2

            ' Phase 1: Systematic local search around elite solutions
            For eliteIdx = 0 To Math.Min(halfPop \ 2, eliteNests.Length - 1)
                ' Each elite overwrites the nest at the same index before it is perturbed, so the
                ' elite itself stays unchanged in eliteNests.
                eliteNests(eliteIdx).Copy(eliteNests(eliteIdx), nests(eliteIdx))

                ' Apply systematic perturbations around each elite
                ApplySystematicPerturbation(nests(eliteIdx), DS, MyN, SL, Nx1, Ny1, P3, Xground,
                                      Yground, deepSearchMode)
            Next

            ' Phase 2: Elite crossover operations
            For j = halfPop \ 2 To halfPop - 1
                ' Crossover needs at least two elites; with fewer, the nests in this range are
                ' left as they are.
                If eliteNests.Length >= 2 Then
                    PerformEliteCrossover(nests(j), eliteNests, SL, DS, MyN, DR_Side,
                                    tempUserCode, MyB, MySoils, P3, Xground, Yground)
                End If
            Next

            ' The stagnation counter is reset on every call, whether or not the intensification
            ' improved anything.
            iterationsSinceImprovement = 0 ' Reset stagnation counter
        End Sub

        ' NEW METHOD: Systematic perturbation around good solutions
        Private Sub ApplySystematicPerturbation(ByRef surface As ModBorings.SurfaceLine,
                                         ByRef DS As MOD_DesignSection.DesignSection, ByVal MyN As Integer,
                                         ByRef SL As SlopeSearch, ByRef Nx1() As Integer,
                                         ByRef Ny1() As Integer, ByRef P3 As Project3D_Deep,
                                         ByRef Xground() As Double, ByRef Yground() As Double,
                                         ByVal deepSearchMode As Boolean)

            ' Apply small perturbations to middle points more aggressively
            Dim nP As Integer = surface.PT.GetUpperBound(0)
            ' VB evaluates * before \, so for nP = 20 this covers k = 5 to 15, the middle half of
            ' the points.
            For k = nP \ 4 To 3 * nP \ 4 ' Focus on middle section
                ' For small nP the range can include 0 or nP, and this guard keeps the entry and
                ' exit points fixed.
                If k <> 0 AndAlso k <> nP Then
                    Dim deltaX As Double = AUTO_ReturnNormalDelta(0.3)
                    ' Vertical moves are larger than horizontal ones; in deep search mode deltaY
                    ' is then shifted down by 40% of its size, so +1.0 becomes +0.6 and -1.0
                    ' becomes -1.4.
                    Dim deltaY As Double = AUTO_ReturnNormalDelta(0.8)

                    ' Bias the vertical move downward in deep search mode
                    If deepSearchMode Then deltaY -= Math.Abs(deltaY) * 0.4

                    ' The point is saved before the move so that it can be restored when
                    ' AUTO_MovePoints sets outOfBounds.
                    Dim originalPoint As Dpoint = surface.PT(k)
                    Dim outOfBounds As Boolean = False
                    ' The mode argument cycles from 1 to 8 with the point index, so neighbouring
                    ' points are moved with different options.
                    AUTO_MovePoints(surface, DS, MyN, k, deltaX, deltaY, SL, Nx1, Ny1, (k Mod 8) + 1,
                              outOfBounds, Xground, Yground, originalPoint, DS.ProjectInfo, P3)

                    If outOfBounds Then
                        surface.PT(k) = originalPoint ' Revert if out of bounds
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one replacement nest: 70% of the time it generates a new surface with fresh
        ''' random entry and exit points, and otherwise it jitters a copy of bestNest.
        ''' </summary>
        Private Sub GenerateConstrainedRandomNest(ByRef nest As ModBorings.SurfaceLine,
                                         ByRef bestNest As ModBorings.SurfaceLine,
                                         ByRef SL As SlopeSearch,
                                         ByRef DS As MOD_DesignSection.DesignSection,
                                         ByVal MyN As Integer,
                                         ByVal DR_Side As Integer,
                                         ByRef tempUserCode As General_SoilCode,
                                         ByRef MyB As Boring,
                                         ByRef MySoils As List(Of Soil),
                                         ByRef P3 As Project3D_Deep,
                                         ByRef Xground() As Double,
                                         ByRef Yground() As Double)


            ' Generate fresh surface from scratch with constraints
            If Rnd() < 0.7 Then ' 70% chance for new surface generation
                ' Pick random entry and exit points within the search limits
                Dim Xleft As Double = SL.AUTO_XLmin + Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                ' Xright is drawn between AUTO_XRmax and AUTO_XRmin, just as in
                ' GenerateDeepSearchNest.
                Dim Xright As Double = SL.AUTO_XRmax + Rnd() * (SL.AUTO_XRmin - SL.AUTO_XRmax)

                ' Generate surface with the new generator first
                Dim nestCreated As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, Xleft, Xright, nest,
                                                                         SL.AUTO_nP, DR_Side, tempUserCode, MyB,
                                                                         MySoils, SL, P3)
                If Not nestCreated Then
                    ' Fallback to standard generation
                    nestCreated = GenerateReasonableCustomSurface(MyN, DS, Xleft, Xright, nest,
                                                                         SL.AUTO_nP, DR_Side, tempUserCode, MyB,
                                                                         MySoils, SL, P3)
                End If

                ' If both generators fail, the fallback uses a wider jitter (scale 3) than the 30%
                ' perturbation branch below (scale 2).
                If Not nestCreated Then
                    ' Final fallback
                    bestNest.Copy(bestNest, nest)
                    For k = 1 To nest.PT.GetUpperBound(0) - 1
                        nest.PT(k).Y += AUTO_ReturnNormalDelta(3)
                    Next
                End If
            Else
                ' 30% chance: Apply constrained perturbation instead of full regeneration
                bestNest.Copy(bestNest, nest)
                ' Only interior points move, and only vertically, so the entry and exit points of
                ' bestNest are kept.
                For k = 1 To nest.PT.GetUpperBound(0) - 1
                    nest.PT(k).Y += AUTO_ReturnNormalDelta(2) ' Small constrained changes
                Next
            End If


        End Sub


        ''' <summary>
        ''' Resets the first half of the population to the best surface and gives every interior
        ''' point a small random move, which is undone if it goes out of bounds.
        ''' </summary>
        Private Sub ApplyConstrainedIntensification(ByRef bestSurface As ModBorings.SurfaceLine,
                                         ByRef nests() As ModBorings.SurfaceLine, ByRef fitness() As Double,
                                         ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef tempUserCode As General_SoilCode,
                                         ByVal DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                         ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Yground() As Double,
                                         ByRef Nx1() As Integer, ByRef Ny1() As Integer, ByRef P3 As Project3D_Deep,
                                         ByRef bestFS As Double, ByRef iterationsSinceImprovement As Integer)


            ' Restart the first half of the population from the best surface
            For j = 0 To nests.Length \ 2 - 1
                ' Each nest in the first half starts from the same best surface, so they differ
                ' only by their random moves; with 20 nests this is indices 0 to 9.
                bestSurface.Copy(bestSurface, nests(j))
                ' Try small perturbations
                For k = 1 To nests(j).PT.GetUpperBound(0) - 1
                    Dim deltaX As Double = AUTO_ReturnNormalDelta(0.5)
                    Dim deltaY As Double = AUTO_ReturnNormalDelta(0.5)

                    Dim originalPoint As Dpoint = nests(j).PT(k)
                    Dim outOfBounds As Boolean = False
                    ' In contrast to ApplySystematicPerturbation, the mode argument here is random
                    ' rather than tied to the point index.
                    AUTO_MovePoints(nests(j), DS, MyN, k, deltaX, deltaY, SL, Nx1, Ny1,
                              CInt(Rnd() * 8) + 1, outOfBounds, Xground, Yground, originalPoint, DS.ProjectInfo, P3)

                    ' Revert if moved points pushed the surface out of bounds
                    If outOfBounds Then
                        nests(j).PT(k) = originalPoint
                    End If
                Next
            Next
            ' As in the enhanced variant, the stagnation counter is cleared unconditionally.
            iterationsSinceImprovement = 0
        End Sub


        ' Levy flight step length
        Private Function GenerateLevyStep(ByVal beta As Double) As Double
            ' The scale of the numerator normal draw depends only on beta; for beta = 1.5 the
            ' Gamma values give sigma ≈ 0.697.
            Dim sigma As Double = Math.Pow(Gamma(1 + beta) * Math.Sin(Math.PI * beta / 2) /
                                  (Gamma((1 + beta) / 2) * beta * Math.Pow(2, (beta - 1) / 2)), 1 / beta)

            Dim u As Double = AUTO_ReturnNormalDelta(sigma)
            Dim v As Double = AUTO_ReturnNormalDelta(1)

            ' Dividing by |v|^(1/beta) makes the distribution heavy-tailed: most steps are small,
            ' but when |v| is near zero the step becomes very large.
            Return u / Math.Pow(Math.Abs(v), (1 / beta))
        End Function

        ' Gamma function approximation
        Private Function Gamma(ByVal z As Double) As Double
            ' Values below 0.5 are mapped through the reflection formula to 1 - z, which is at
            ' least 0.5, so the recursion goes at most one level deep.
            If z < 0.5 Then
                ' Use reflection formula: Γ(z) = π / (sin(πz) * Γ(1-z))
                Return Math.PI / (Math.Sin(Math.PI * z) * Gamma(1 - z))
            Else
                ' Use Lanczos approximation
                z -= 1
                ' These are Lanczos series coefficients; there are eight of them, so t below is z
                ' + 7.5.
                Dim c As Double() = New Double() {676.5203681218851, -1259.1392167224028,
                                           771.3234287776531, -176.6150291621406,
                                           12.507343278686905, -0.13857109526572012,
                                           0.0000099843695780195716, 0.00000015056327351493116}

                ' The series starts from its constant term and adds c(i)/(z + i + 1) for each
                ' coefficient; z has already been reduced by 1, so this evaluates Gamma at the
                ' original z.
                Dim gamma_x As Double = 0.99999999999980993
                For i = 0 To c.Length - 1
                    gamma_x += c(i) / (z + i + 1)
                Next

                Dim t As Double = z + c.Length - 0.5
                ' For the original z = 1 (z = 0 here) this returns close to 1, as Gamma(1) = 1
                ' requires.
                Return Math.Sqrt(2 * Math.PI) * Math.Pow(t, z + 0.5) * Math.Exp(-t) * gamma_x
            End If
        End Function


        ' Helper functions
        Private Function GetSortedIndicesByFitness(ByRef fitness() As Double) As Integer()
            ' The indices are sorted instead of fitness itself, so the callers' fitness array
            ' keeps its order; an empty fitness array gives an empty result.
            Dim indices(fitness.Length - 1) As Integer
            For i = 0 To fitness.Length - 1
                indices(i) = i
            Next

            ' Simple exchange sort (ascending order of fitness)
            For i = 0 To fitness.Length - 2
                For j = i + 1 To fitness.Length - 1
                    ' The sort is ascending, so index 0 holds the nest with the lowest fitness;
                    ' for fitness {1.8, 1.2, 1.5} the result is {1, 2, 0}.
                    If fitness(indices(i)) > fitness(indices(j)) Then
                        Dim temp As Integer = indices(i)
                        indices(i) = indices(j)
                        indices(j) = temp
                    End If
                Next
            Next

            ' The sort costs O(n²) comparisons, which is acceptable only because the population
            ' arrays are small.
            Return indices
        End Function

    End Class


End Module
