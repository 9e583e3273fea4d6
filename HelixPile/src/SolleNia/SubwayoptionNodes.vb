' Generates candidate subway alignments that follow roads near a reference alignment, lets the
' user pick some, and adds the picked ones to the project. The reference is first rebuilt with arc
' points in place of paired Shape 1 corners. Up to three variants are then made: the reference and
' two copies shifted sideways. For each variant, paths run along the roads between the station
' options nearest its two ends, are trimmed to the stretches close to the reference, receive
' stations, are set to depth and are checked for curve radius before the selection form is shown.
' ManageExceptionsForAligment is a separate test of whether both ends of a road sit beside a
' segment of an alignment.
Imports HelixPile
Imports GMap.NET.WindowsForms.Markers
Imports HelixPile.MOD_SubwayAlignment.SubwayAlignment
Imports HelixPile.MOD_SubwayAlignment.SubwayOptionNodes
Imports Clipper2Lib
Imports MathNet.Numerics

Namespace Global.SolleNia
Partial Module MOD_SubwayAlignment

    Partial Public Class SubwayOptionNodes

        ''' <summary>
        ''' Because InputSubwayalignment is ByRef, the caller's variable ends up pointing at the
        ''' arc-expanded copy. Candidate lines are kept only if they start within minimumdistances
        ''' of a station option and end within the optimizer's maximum station spacing of the
        ''' far-end station. Newoptions, indexeddistancemultiline and subwayindex are always
        ''' appended together, so one index lines up each option with its error and its source
        ''' variant. Nothing is added to p3.SubwayLines if no variant has station candidates at both
        ''' ends.
        ''' </summary>
        Public Shared Sub CreateSubwayAlignmentsNearAligment2(ByRef InputSubwayalignment As SubwayAlignment, ByRef p3 As Project3D_Deep,
        Optional ByVal MindistanceFromAligment As Double = 0, Optional ByVal MaxdistanceFromAligment As Double = 100, Optional ByVal minimumdistances As Double = 200, Optional ByVal SmoothingRadius As Double = 200, Optional ByVal minimumTriangleDistanse As Double = 500, Optional ByVal maximumtriagledistance As Double = 1500,
            Optional ByVal isrecalculated As Boolean = False, Optional ByVal calculationcost As Double = -1, Optional ByVal CreatedAligmentCount As Integer = 0, Optional ByVal depth As Double = 30)

            'Also We will do 2 things here , First we will Remove wriggling points from the Reference points

            Dim WriggleFreeReferenceSubwayAlignment As SubwayAlignment

            ' The copy begins as a clone of the input with its point list emptied, then is
            ' refilled point by point below with every Shape set to 0.
            WriggleFreeReferenceSubwayAlignment = InputSubwayalignment.Clone(True)
            WriggleFreeReferenceSubwayAlignment.Points.Clear()
            Dim wrgkl As New List(Of AlignmentNode)

            For i As Integer = 0 To InputSubwayalignment.Points.Count - 1
                If InputSubwayalignment.Points(i).Shape = 1 Then

                    ' Arcs need a previous point and at least two points after this one. With 10
                    ' points, only i from 1 to 7 qualifies, so the last two points are always
                    ' copied as they are.
                    If i < InputSubwayalignment.Points.Count - 2 And i > 0 Then

                        If InputSubwayalignment.Points(i + 1).Shape = 1 Then

                            ' The arc is built from the previous point, the next point and this
                            ' corner. Every arc point except the last is added.
                            Dim tes As List(Of Node3D) = ArcPoints(InputSubwayalignment.Points(i - 1).Point, InputSubwayalignment.Points(i + 1).Point, InputSubwayalignment.Points(i).Point, 1, 20)

                            For j As Integer = 0 To tes.Count - 2
                                WriggleFreeReferenceSubwayAlignment.AddPoint(tes(j), 0)


                            Next
                            ' Visual Basic lets the For counter change, so this step plus Next
                            ' skips point i+1, whose position the arc already covers.
                            i += 1

                        Else

                            WriggleFreeReferenceSubwayAlignment.AddPoint(InputSubwayalignment.Points(i).Point, 0)


                        End If


                    Else

                        WriggleFreeReferenceSubwayAlignment.AddPoint(InputSubwayalignment.Points(i).Point, 0)
                    End If
                Else

                    WriggleFreeReferenceSubwayAlignment.AddPoint(InputSubwayalignment.Points(i).Point, 0)


                End If

            Next
            ' Later steps use only this rebuilt copy, never the original points.
            InputSubwayalignment = WriggleFreeReferenceSubwayAlignment.Clone(True)

            For j As Integer = 0 To p3.SubwayLines.Count - 1

                If p3.SubwayLines(j).Name = "GeneratedLine" Then



                End If


            Next
            Dim exceptions As New List(Of SubwayAlignment)
            Dim first As New Node3D
            Dim last As New Node3D
            Dim bb As New List(Of Integer)
            Dim subwyayjumpMax As Double = p3.SubwayOptimizer.MaxDistanceBetweenStations
            Dim subwyayjumpmin As Double = p3.SubwayOptimizer.MinDistanceBetweenStations
            Dim counterparts As New List(Of StationPositionCandidate)
            Dim tempcounterparts As New List(Of StationPositionCandidate)
            Dim tempcounterparts2 As New List(Of StationPositionCandidate)
            Dim tempstartpoints As New List(Of Node3D)
            Dim tempendpoints As New List(Of Node3D)
            Dim templistofdistancesstart As New List(Of List(Of Double))
            Dim templistofdistancesEND As New List(Of List(Of Double))


            tempstartpoints.Add(InputSubwayalignment.Points(0).Point)
            tempendpoints.Add(InputSubwayalignment.Points(InputSubwayalignment.Points.Count - 1).Point)
            exceptions.Add(InputSubwayalignment.Clone(True))


            ' Offsets are half the minimum station spacing. For example, a minimum of 400 puts the
            ' parallel points 200 from the line. The side variants are created only when exactly
            ' four points come back.
            Dim cdd As List(Of Node3D) = get_parallel_points(InputSubwayalignment.Points(0).Point, InputSubwayalignment.Points(InputSubwayalignment.Points.Count - 1).Point, subwyayjumpmin / 2)
            If cdd.Count = 4 Then
                tempstartpoints.Add(cdd(0))
                tempstartpoints.Add(cdd(1))
                tempendpoints.Add(cdd(2))
                tempendpoints.Add(cdd(3))

                exceptions.Add(InputSubwayalignment.Clone(True))
                exceptions.Add(InputSubwayalignment.Clone(True))
                Dim dsex As New List(Of Double)
                Dim dserest As New List(Of Double)

                ' Variant 1 is moved by the vector from the original start to cdd(0), and variant
                ' 2 by the vector to cdd(1). For example, a start at (0,0) and cdd(0) at (0,200)
                ' shift every point of variant 1 by +200 in Y.
                Dim ddx1 = cdd(0).X - tempstartpoints(0).X
                Dim ddy1 = cdd(0).Y - tempstartpoints(0).Y

                Dim ddx2 = cdd(1).X - tempstartpoints(0).X
                Dim ddy2 = cdd(1).Y - tempstartpoints(0).Y

                dsex.Add(ddx1)
                dsex.Add(ddx2)

                dserest.Add(ddy1)
                dserest.Add(ddy2)
                ' Index 0 is the unshifted reference, so the loop starts at 1 and variant i uses
                ' offset i-1.
                For i As Integer = 1 To exceptions.Count - 1
                    For j As Integer = 0 To exceptions(i).Points.Count - 1


                        exceptions(i).Points(j).Point.X += dsex(i - 1)
                        exceptions(i).Points(j).Point.Y += dserest(i - 1)
                    Next


                Next

            End If

            ' tempstartpoints always has as many entries as exceptions (1 or 3), so k indexes
            ' both. first and last are the ends of the shifted variant, not of the reference.
            For k As Integer = 0 To tempstartpoints.Count - 1

                first = exceptions(k).Points(0).Point
                last = exceptions(k).Points(exceptions(k).Points.Count - 1).Point


                Dim templist As New List(Of List(Of Double))
                Dim templistend As New List(Of List(Of Double))

                For i As Integer = 0 To p3.SubwayOptimizer.StationOptions.Count - 1


                    Dim ammount As Node3D = p3.SubwayOptimizer.StationOptions(i).ST(0).PointOfRef


                    ' The start and end tests are independent, so one station option can be a
                    ' candidate for both ends. Each entry is stored as [option index, distance] in
                    ' a Double list.
                    If Node_Distance(first, ammount) <= minimumdistances Then


                        Dim ewrh As Double = Node_Distance(first, ammount)

                        Dim ewrhlist As New List(Of Double)
                        ewrhlist.Add(i)
                        ewrhlist.Add(ewrh)
                        templist.Add(ewrhlist)

                    End If


                    If Node_Distance(last, ammount) <= minimumdistances Then


                        Dim ewrh As Double = Node_Distance(last, ammount)

                        Dim ewrhlist As New List(Of Double)
                        ewrhlist.Add(i)
                        ewrhlist.Add(ewrh)
                        templistend.Add(ewrhlist)

                    End If


                Next
                '..................
                'Filter for start
                '..................
                For i = 0 To templist.Count - 1
                    ' This exchange sort orders entries by distance, ascending. For example,
                    ' [[4,120],[2,80],[7,150]] becomes [[2,80],[4,120],[7,150]], so entry 0 is the
                    ' nearest option.
                    For j = i To templist.Count - 1

                        If templist(i)(1) > templist(j)(1) Then


                            Dim arz As New List(Of Double)
                            arz.Add(templist(i)(0))
                            arz.Add(templist(i)(1))


                            templist(i) = templist(j)

                            templist(j) = arz

                        End If


                    Next

                Next
                '..................
                'filter for end list
                '..................
                For i = 0 To templistend.Count - 1
                    ' This is the same ascending sort, applied to the end candidates.
                    For j = i To templistend.Count - 1

                        If templistend(i)(1) > templistend(j)(1) Then


                            Dim arz As New List(Of Double)
                            arz.Add(templistend(i)(0))
                            arz.Add(templistend(i)(1))


                            templistend(i) = templistend(j)

                            templistend(j) = arz

                        End If


                    Next

                Next
                ' A variant contributes only when candidates exist at both ends. Both distance
                ' lists, both counterpart lists and bb (the variant's index in exceptions) are
                ' always added to together, so they stay the same length.
                If templist.Count > 0 And templistend.Count > 0 Then
                    ' Only the nearest candidate at each end is used. Its index is stored as a
                    ' Double and turned back into an Integer with CInt.
                    templistofdistancesstart.Add(templist.Item(0))
                    templistofdistancesEND.Add(templistend.Item(0))

                    tempcounterparts.Add(p3.SubwayOptimizer.StationOptions.Item(CInt(templist.Item(0)(0))))
                    tempcounterparts2.Add(p3.SubwayOptimizer.StationOptions.Item(CInt(templistend.Item(0)(0))))
                    bb.Add(k)

                End If

            Next
            '................................................................................
            Dim subwayindex As New List(Of Integer)
            Dim indexeddistancemultiline As New List(Of Double)
            Dim Newoptions As New List(Of SubwayAlignment)

            ' Both counterpart lists grow together, so this holds whenever at least one variant
            ' found candidates at both ends.
            If tempcounterparts.Count >= 1 And tempcounterparts2.Count >= 1 Then

                For i As Integer = 0 To templistofdistancesstart.Count - 1

                    Dim Alignmentkindex As New List(Of SubwayAlignment)

                    Dim Aligmentkiodicies As New List(Of Integer)
                    Dim finishingIndex As Integer = 0
                    Dim stationindex As New List(Of Integer)
                    Dim onetrackdone As Boolean = True
                    Dim Atripback As Boolean = True
                    Dim temcount As Integer = 1


                    ' temcount starts at 1 and is raised before the test, so the body runs 29
                    ' times (temcount 2 to 30) before the loop stops.
                    While Atripback


                        temcount += 1

                        If temcount >= 30 Then

                            Atripback = False

                        End If
                        Dim jlk As New List(Of Integer)
                        Dim kll As New List(Of AlignmentNode)
                        Dim kll2 As New List(Of AlignmentNode)

                        Dim Kll3 As SubwayAlignment
                        ' Kll3 keeps the variant's other data while its points are replaced by the
                        ' traced path.
                        Kll3 = exceptions(bb(i)).Clone(True)
                        Kll3.Points.Clear()

                        Dim Aligmentendingstation As Node3D = tempcounterparts2(i).ST(0).PointOfRef

                        Dim multipartline As New List(Of Node3D)
                        Dim multipartlineindex As New List(Of Integer)
                        Dim ishalf As Boolean = False


                        ' Each traced path starts at the start station's reference point.
                        ' getnextpoint then extends multipartline toward the end station's point.
                        multipartline.Add(tempcounterparts(i).ST(0).PointOfRef)
                        ' stationindex, Aligmentkiodicies and finishingIndex are declared
                        ' outside the attempt loop and carry over between attempts. multipartline
                        ' and jlk start empty each time. After this first call, at most 200 more
                        ' follow.
                        onetrackdone = getnextpoint(p3.CadMapperRoads.Roads, multipartline, tempcounterparts2(i).ST(0).PointOfRef, jlk, stationindex, multipartlineindex, Aligmentkiodicies, finishingIndex, exceptions(bb(i)), onetrackdone, ishalf, minimumdistances, MaxdistanceFromAligment, True)
                        Dim countplz As Integer = 0

                        While onetrackdone

                            countplz += 1
                            onetrackdone = getnextpoint(p3.CadMapperRoads.Roads, multipartline, tempcounterparts2(i).ST(0).PointOfRef, jlk, stationindex, multipartlineindex, Aligmentkiodicies, finishingIndex, exceptions(bb(i)), onetrackdone, ishalf, minimumdistances, MaxdistanceFromAligment, True)

                            If countplz >= 200 Then
                                onetrackdone = False
                            End If

                        End While
                        ' finishingIndex is recorded once per attempt, after tracing stops.
                        Aligmentkiodicies.Add(finishingIndex)


                        ' A path needs more than two points and must stop within the maximum
                        ' station spacing of the end station. For example, with a maximum of 1500,
                        ' a path ending 1600 away is dropped.
                        If multipartline.Count > 2 And Node_Distance(multipartline(multipartline.Count - 1), tempcounterparts2(i).ST(0).PointOfRef) <= subwyayjumpMax Then

                            For j As Integer = 0 To multipartline.Count - 1

                                ' Only X and Y are copied. Z is set to -depth for every point
                                ' later on.
                                Dim asdn As New AlignmentNode
                                asdn.Point.X = multipartline(j).X
                                asdn.Point.Y = multipartline(j).Y
                                kll.Add(asdn)
                            Next

                            Kll3.Points = kll

                            ' ishalf is set by getnextpoint through its ByRef argument. Paths
                            ' flagged this way are never stored.
                            If Not ishalf Then

                                Dim isin As Boolean = False

                                ' isin turns true when, for some stored path at least as long as
                                ' kll, the X of kll's last point equals that path's X at the same
                                ' index. A match means the new path is not added.
                                For k As Integer = 0 To Alignmentkindex.Count - 1

                                    If kll.Count <= Alignmentkindex(k).Points.Count Then

                                        For j As Integer = 0 To kll.Count - 1

                                            If kll(j).Point.X = Alignmentkindex(k).Points(j).Point.X Then
                                                If j = kll.Count - 1 Then

                                                    isin = True

                                                End If

                                            End If


                                        Next
                                    End If


                                Next

                                If Not isin Then

                                    Alignmentkindex.Add(Kll3.Clone(True))

                                End If

                            End If

                        End If
                    End While

                    ' Candidates are compared with this variant's own line using a tolerance of a
                    ' sixth of MaxdistanceFromAligment, for example 100 / 6 ≈ 16.7.
                    Dim kerms As List(Of SubwayAlignment) = createeveryaligment(Alignmentkindex, exceptions(bb(i)), MaxdistanceFromAligment / 6)

                    If kerms IsNot Nothing Then

                        For k As Integer = 0 To kerms.Count - 1

                            ' The result also holds untrimmed clones and possibly empty trimmed
                            ' copies. This test removes lines with fewer than two points or whose
                            ' end is too far from the end station.
                            If kerms(k).Points.Count > 1 AndAlso Node_Distance(kerms(k).Points(kerms(k).Points.Count - 1).Point, tempcounterparts2(i).ST(0).PointOfRef) <= subwyayjumpMax Then

                                Dim Erro As Double = 0

                                ' The option index k is passed on. Erro is read after the call and
                                ' stored next to the option as its distance error.
                                Newoptions.Add(CreateSubwayAligmentStations(tempcounterparts(i), tempcounterparts2(i), templistofdistancesstart(i)(0), templistofdistancesEND(i)(0), kerms(k), p3, Erro, MindistanceFromAligment, MaxdistanceFromAligment / 6, minimumdistances, SmoothingRadius, minimumTriangleDistanse, maximumtriagledistance, True, k))

                                indexeddistancemultiline.Add(Erro)

                                subwayindex.Add(bb(i))


                            End If


                        Next

                    End If


                Next

                '..........................
                'Assigning Alignments
                '..........................
                Dim choosealignmentwindow As FRM_SubwayOptimizationGeneratedLines

                Dim truefalse As New List(Of Boolean)
                Dim points As New List(Of Integer)
                Dim names As New List(Of String)
                Dim namessubways As New List(Of SubwayAlignment)


                For t As Integer = 0 To Newoptions.Count - 1

                    For k As Integer = 0 To Newoptions(t).Points.Count - 1

                        ' With the default depth of 30, every point gets Z = -30.
                        Newoptions(t).Points(k).Point.Z = -depth

                    Next

                Next
                For t As Integer = 0 To Newoptions.Count - 1

                    Dim isok As Boolean = False

                    ' isok is set by optimizeSubwayLine's radius check and becomes the option's
                    ' flag in the form.
                    optimizeSubwayLine(Newoptions(t), isok, SmoothingRadius)
                    ' The clone is taken after optimizing, so the stored copy, its station count
                    ' and its name all reflect the optimized line.
                    namessubways.Add(Newoptions(t).Clone(True))
                    points.Add(Newoptions(t).Stations.Count)
                    names.Add(Newoptions(t).Name)

                    If isok Then

                        truefalse.Add(True)

                    Else

                        truefalse.Add(False)

                    End If


                Next

                ' The form gets four lists that share one index, and FRM_checked is read right
                ' after construction. Checked index i therefore maps to namessubways(i), names(i)
                ' and subwayindex(i).
                choosealignmentwindow = New FRM_SubwayOptimizationGeneratedLines(indexeddistancemultiline, points, names, truefalse)

                For i As Integer = 0 To choosealignmentwindow.FRM_checked.Count - 1

                    If choosealignmentwindow.FRM_checked(i) Then


                        p3.SubwayLines.Add(namessubways(i).Clone(True))

                        ' Colour depends on which variant produced the line: the reference gives
                        ' orange, the two shifted ones give yellow. Any other index keeps the
                        ' cloned colour.
                        Select Case subwayindex(i)

                            Case 0

                                p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.Orange
                            Case 1
                                p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.Yellow
                            Case 2
                                p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.Yellow

                        End Select


                        ' Name and TAG both get the option's name as recorded after optimizing.
                        p3.SubwayLines(p3.SubwayLines.Count - 1).Name = names.Item(i)
                        p3.SubwayLines(p3.SubwayLines.Count - 1).TAG = names.Item(i)

                    End If

                Next

                For i As Integer = 0 To p3.SubwayLines.Count - 1

                    If p3.SubwayLines(i).Name.Contains("Optimized") Then

                    End If


                Next
            End If


        End Sub

        ''' <summary>
        ''' Builds a thinned copy of the line in branch: the first and last points are always kept,
        ''' and interior points that are almost straight relative to the last kept point are
        ''' dropped. The radius calculation then runs on subwayline itself and reports through
        ''' issmoothed.
        ''' </summary>
        Public Shared Sub optimizeSubwayLine(ByRef subwayline As SubwayAlignment, ByRef issmoothed As Boolean, Optional ByVal SmoothingRadius As Double = 200)

            Dim Nodes As New List(Of AlignmentNode)

            Nodes.Add(subwayline.Points(0).Clone)

            Dim branch = subwayline.Clone(True)

            For i As Integer = 1 To subwayline.Points.Count - 2
                ' The angle is measured at point i between the last kept node and the next point,
                ' then reduced mod 2π. Because it uses the last kept node, a run of collinear
                ' points collapses to its ends.
                Dim angles = FindAngle_From3Points(subwayline.Points(i).Point, Nodes(Nodes.Count - 1).Point, subwayline.Points(i + 1).Point) Mod (2 * Math.PI)

                ' The bounds are π - 0.1 and π + 0.1. An angle of 3.1 rad counts as straight and
                ' the point is dropped, while 2.5 rad keeps it.
                If angles > 3.041592653589793 And angles < 3.241592653589793 Then

                Else
                    Nodes.Add(subwayline.Points(i).Clone)

                End If


            Next

            Nodes.Add(subwayline.Points(subwayline.Points.Count - 1).Clone)

            branch.Points = Nodes

            FRM_RadiusAnalysis.CalculateForInduvidualPoints(subwayline, SmoothingRadius, issmoothed, 80, 9.81)

        End Sub

        ''' <summary>
        ''' For each candidate alignment, finds which of its points lie close to the reference
        ''' subwayline. It then returns unmodified clones of all candidates, followed by one trimmed
        ''' copy per candidate whose gaps between close points stay small. The trimmed copy holds
        ''' only points in unbroken runs of close indices, and because it may be empty, callers
        ''' filter by point count.
        ''' </summary>
        Public Shared Function createeveryaligment(ByRef aligments As List(Of SubwayAlignment), ByRef subwayline As SubwayAlignment, Optional ByVal MinimumDistance As Double = 100)


            Dim Thelist As New List(Of SubwayAlignment)


            Dim listofpointindexes As New List(Of List(Of Integer))
            Dim listwithduplicateexceptions As New List(Of Integer())

            For i As Integer = 0 To aligments.Count - 1


                listofpointindexes.Add(New List(Of Integer))

                For j As Integer = 0 To aligments(i).Points.Count - 1


                    For k As Integer = 1 To subwayline.Points.Count - 1


                        ' A point counts as near a segment if it lies within MinimumDistance of
                        ' its projection on the segment's line or of either segment end. One hit
                        ' on any segment is enough.
                        Dim projectpoint = ProjectPointToLine(subwayline.Points(k - 1).Point, subwayline.Points(k).Point, aligments(i).Points(j).Point)

                        If Node_Distance(projectpoint, aligments(i).Points(j).Point) <= MinimumDistance Or Node_Distance(subwayline.Points(k - 1).Point, aligments(i).Points(j).Point) <= MinimumDistance Or Node_Distance(subwayline.Points(k).Point, aligments(i).Points(j).Point) <= MinimumDistance Then


                            Dim isthere As Boolean = True
                            ' Indices are checked for duplicates before being added. Because j
                            ' only rises, each list stays in ascending order.
                            For pjk As Integer = 0 To listofpointindexes(i).Count - 1

                                If listofpointindexes(i)(pjk) = j Then

                                    isthere = False

                                End If

                            Next
                            If isthere Then

                                listofpointindexes(i).Add(j)

                            End If
                        End If

                    Next

                Next
                ' The candidate's last index is appended when it is missing. It serves only as the
                ' "next" neighbour for the final test below and is never itself copied.
                If listofpointindexes.Count > 0 AndAlso listofpointindexes(i).Count > 0 AndAlso listofpointindexes(i)(listofpointindexes(i).Count - 1) <> aligments(i).Points.Count - 1 Then
                    listofpointindexes(i).Add(aligments(i).Points.Count - 1)


                End If


            Next

            For i As Integer = 0 To aligments.Count - 1
                Thelist.Add(aligments(i).Clone(True))
            Next


            For i As Integer = 0 To listofpointindexes.Count - 1

                Dim maxdifferenceinindicies As Integer = 0

                Dim listofpoints As New List(Of AlignmentNode)


                ' The loop stops before the final entry. Entry 0 is always kept, and a later entry
                ' is kept only if both neighbouring indices are exactly one away. For example,
                ' [0,1,2,5,6,9] keeps points 0 and 1, and the largest gap to a previous entry is
                ' 3.
                For j As Integer = 0 To listofpointindexes(i).Count - 2

                    If j > 0 Then

                        Dim differenceinindicies As Integer = Math.Abs(listofpointindexes(i)(j) - listofpointindexes(i)(j - 1))

                        Dim differenceinindiciesagain As Integer = Math.Abs(listofpointindexes(i)(j) - listofpointindexes(i)(j + 1))
                        If differenceinindicies >= maxdifferenceinindicies Then

                            maxdifferenceinindicies = differenceinindicies

                        End If


                        If differenceinindicies > 1 Or differenceinindiciesagain > 1 Then


                            Continue For

                        End If
                    End If
                    Dim tempnode As New AlignmentNode
                    Dim newpoint As New Node3D
                    newpoint = aligments(i).Points(listofpointindexes(i)(j)).Point.Clone

                    tempnode.Point = newpoint
                    listofpoints.Add(tempnode)


                Next


                ' Trimmed copies are added only when no gap to a previous entry reaches 15. A
                ' candidate with no close points still passes, because the loop does not run and
                ' the maximum stays 0, so it yields a copy with no points.
                If maxdifferenceinindicies < 15 Then

                    Dim tempc = aligments(i).Clone(True)
                    tempc.Points = listofpoints
                    Thelist.Add(tempc)

                End If
            Next


            Return Thelist





        End Function
        ''' <summary>
        ''' Returns True at the first segment that the road lies beside. That requires both road
        ''' ends to be closer to each segment end than the segment is long, and both to lie within
        ''' ErrorFromaligment of the segment's line. An alignment with fewer than two points returns
        ''' False.
        ''' </summary>
        Public Shared Function ManageExceptionsForAligment(ByRef road As MOD_CadMapperRoads.Road, ByRef subwayaligment As SubwayAlignment, Optional ByVal ErrorFromaligment As Double = 200)


            For i As Integer = 1 To subwayaligment.Points.Count - 1

                Dim walloint As New Node3D
                ' Only X and Y of the road's first and last points are copied, so Z does not
                ' affect the projections.
                walloint.X = road.RoadPoints(0).X
                walloint.Y = road.RoadPoints(0).Y
                Dim walloint2 As New Node3D
                walloint2.X = road.RoadPoints.Item(road.RoadPoints.Count - 1).X
                walloint2.Y = road.RoadPoints.Item(road.RoadPoints.Count - 1).Y


                Dim projector As Node3D = ProjectPointToLine(subwayaligment.Points(i - 1).Point, subwayaligment.Points(i).Point, walloint)
                Dim projector2 As Node3D = ProjectPointToLine(subwayaligment.Points(i - 1).Point, subwayaligment.Points(i).Point, walloint2)
                Dim distq As Double = Math.Abs(Node_Distance(walloint, projector))
                Dim distq2 As Double = Math.Abs(Node_Distance(walloint2, projector2))
                Dim difference As Double = Node_Distance(subwayaligment.Points(i).Point, walloint)
                Dim difference2 As Double = Node_Distance(subwayaligment.Points(i - 1).Point, walloint)
                Dim distbetween As Double = Node_Distance(subwayaligment.Points(i).Point, subwayaligment.Points(i - 1).Point)


                Dim difference5 As Double = Node_Distance(subwayaligment.Points(i).Point, walloint2)
                Dim difference22 As Double = Node_Distance(subwayaligment.Points(i - 1).Point, walloint2)


                ' All four end-to-end distances must be under the segment length, which keeps the
                ' road ends near this segment rather than somewhere else along its infinite line.
                If difference < distbetween And difference2 < distbetween And difference5 < distbetween And difference22 < distbetween Then
                    If distq <= ErrorFromaligment And distq2 <= ErrorFromaligment Then
                        Return True

                    End If

                End If


            Next


            Return False

        End Function

    End Class

End Module
End Namespace
