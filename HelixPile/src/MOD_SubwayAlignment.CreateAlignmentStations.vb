' Places stations along an existing subway alignment and prices the result. It first takes the
' station options nearest the alignment's first and last points as the start and end stations. It
' then trims or extends the input alignment so it stops at the end station, and scans every
' segment for nearby options whose in/out orientation runs almost opposite to the segment
' direction. The candidates are filtered pairwise and sorted, spaced by
' GenerateStationsForGivenLine2, and copied into a cloned optimizer that ReturnWeightedCost
' scores. Option colours in the shared project are rewritten along the way (red, gold, olive) as a
' visible trace of each stage.
Imports DeepEx

Imports System.Math
Imports System.Drawing.Drawing2D
Imports Newtonsoft
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports GMap.NET


Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayOptionNodes

#Region "Remove Duplicate Code"
        ''' <summary>
        ''' Works on the caller's objects directly. The input alignment is truncated or extended in
        ''' place and also returned. The start and end stations, their indices into StationOptions
        ''' and calculationcost are written back through ByRef. Colours, and possibly station
        ''' objects, inside p3.SubwayOptimizer.StationOptions are changed. Of the optional values,
        ''' the code below reads MindistanceFromAligment, MaxdistanceFromAligment, minimumdistances
        ''' and CreatedAligmentCount.
        ''' </summary>
        Public Shared Function CreateSubwayAligmentStations(ByRef startstation As StationPositionCandidate, ByRef endstation As StationPositionCandidate, ByRef StartingStationIndex As Integer, ByRef EndStationIndex As Integer, ByRef InputSubwayalignment As SubwayAlignment, ByRef p3 As Project3D_Deep, ByRef calculationcost As Double, Optional ByVal MindistanceFromAligment As Double = 0, Optional MaxdistanceFromAligment As Double = 50, Optional minimumdistances As Double = 200, Optional SmoothingRadius As Double = 200, Optional minimumTriangleDistanse As Double = 500, Optional maximumtriagledistance As Double = 1500, Optional isrecalculated As Boolean = False, Optional CreatedAligmentCount As Integer = 0)

            For h = 0 To p3.SubwayLines.Count - 1
                If p3.SubwayLines(h).Name = "GeneratedLine" Then

                End If
            Next
            Dim startpoint As New Node3D
            Dim endpoint As New Node3D
            Dim possiblestations As New List(Of Integer)
            Dim possiblestation_Criteria2 As New List(Of StationPositionCandidate)
            Dim ClosestStationstoStartPoint As New List(Of StationPositionCandidate)
            Dim ClosestStationstoEndpoint As New List(Of StationPositionCandidate)
            Dim newstationalignment As SubwayAlignment = InputSubwayalignment.Clone(True)
            newstationalignment.Points.Clear()
            newstationalignment.Stations.Clear()
            ' The alignment's first and last points anchor the search for the start and end
            ' stations.
            startpoint = InputSubwayalignment.Points(0).Point
            endpoint = InputSubwayalignment.Points(InputSubwayalignment.Points.Count - 1).Point
            Dim reviewpositionsstartOption As New List(Of List(Of Double))
            Dim posstationstartoption2 As New List(Of List(Of Double))
            Dim indextodiststart As New List(Of List(Of Double))
            Dim indextodistend As New List(Of List(Of Double))
            ' Each option is located by the reference point of its first orientation ST(0).
            ' Options within minimumdistances of an end are recorded as [index, distance] pairs,
            ' and one option can land in both lists when the two ends are close together.
            For i = 0 To p3.SubwayOptimizer.StationOptions.Count - 1
                Dim point As Node3D = p3.SubwayOptimizer.StationOptions(i).ST(0).PointOfRef
                If Node_Distance(startpoint, point) <= minimumdistances Then
                    Dim dist As Double = Node_Distance(startpoint, point)
                    Dim listdd As New List(Of Double)
                    listdd.Add(i)
                    listdd.Add(dist)
                    indextodiststart.Add(listdd)
                End If
                If Node_Distance(endpoint, point) <= minimumdistances Then
                    Dim dist As Double = Node_Distance(endpoint, point)
                    Dim listdd As New List(Of Double)
                    listdd.Add(i)
                    listdd.Add(dist)
                    indextodistend.Add(listdd)
                End If


            Next
            ' Exchange sort into ascending distance: after pass i, slot i holds the smallest
            ' remaining value, and a fresh copy of element i is made before the swap. Example:
            ' 120, 40, 90 becomes 40, 120, 90 after pass 0, then 40, 90, 120 after pass 1.
            For i = 0 To indextodiststart.Count - 1
                For j = i To indextodiststart.Count - 1
                    If indextodiststart(i)(1) > indextodiststart(j)(1) Then

                        Dim listdd As New List(Of Double)
                        listdd.Add(indextodiststart(i)(0))
                        listdd.Add(indextodiststart(i)(1))
                        indextodiststart(i) = indextodiststart(j)
                        indextodiststart(j) = listdd
                    End If
                Next
            Next
            ' Same ascending sort for the end-point candidates.
            For i = 0 To indextodistend.Count - 1
                For j = i To indextodistend.Count - 1
                    If indextodistend(i)(1) > indextodistend(j)(1) Then
                        Dim listdd As New List(Of Double)
                        listdd.Add(indextodistend(i)(0))
                        listdd.Add(indextodistend(i)(1))
                        indextodistend(i) = indextodistend(j)
                        indextodistend(j) = listdd
                    End If
                Next
            Next
            ' Every orientation of every option is reset to red, so colours left by an earlier run
            ' do not mix with the gold and olive marks set below.
            For i = 0 To p3.SubwayOptimizer.StationOptions.Count - 1
                For j = 0 To p3.SubwayOptimizer.StationOptions(i).ST.Count - 1
                    p3.SubwayOptimizer.StationOptions(i).ST(j).MyColor = Color.Red
                Next
            Next



            ' Candidate lists follow the sorted order, so element 0 is the nearest option; the
            ' Double indices are narrowed to Integer implicitly.
            For i = 0 To indextodiststart.Count - 1
                ClosestStationstoStartPoint.Add(p3.SubwayOptimizer.StationOptions(indextodiststart(i)(0)))
            Next
            For i = 0 To indextodistend.Count - 1
                ClosestStationstoEndpoint.Add(p3.SubwayOptimizer.StationOptions(indextodistend(i)(0)))
            Next
            ' At least one option must lie within minimumdistances of each end of the alignment;
            ' with an empty list, reading element 0 raises ArgumentOutOfRangeException.
            EndStationIndex = indextodistend(0)(0)
            StartingStationIndex = indextodiststart(0)(0)
            startstation = ClosestStationstoStartPoint(0)
            endstation = ClosestStationstoEndpoint(0)
            Dim closestindex As Integer = -1
            ' First guess for where the alignment should stop: the last point whose X and Y
            ' exactly equal the end station's reference point, with Z not compared.
            For i = 0 To InputSubwayalignment.Points.Count - 1
                If endstation.ST(0).PointOfRef.X = InputSubwayalignment.Points(i).Point.X And endstation.ST(0).PointOfRef.Y = InputSubwayalignment.Points(i).Point.Y Then
                    closestindex = i
                End If
            Next
            'find the closest point
            For i = 1 To InputSubwayalignment.Points.Count - 1
                Dim projectionpoint As Node3D = ProjectPointToLine(InputSubwayalignment.Points(i).Point, InputSubwayalignment.Points(i - 1).Point, endstation.ST(0).PointOfRef)
                Dim dist1 As Double = Node_Distance(projectionpoint, endstation.ST(0).PointOfRef)
                Dim dist2 As Double = Node_Distance(InputSubwayalignment.Points(i).Point, endstation.ST(0).PointOfRef)
                Dim dist3 As Double = Node_Distance(InputSubwayalignment.Points(i - 1).Point, endstation.ST(0).PointOfRef)
                Dim dist4 As Double = Node_Distance(InputSubwayalignment.Points(i - 1).Point, InputSubwayalignment.Points(i).Point)
                If dist4 > dist2 And dist4 > dist3 And (dist1 < endstation.ST(0).Length Or dist1 < endstation.ST(0).width) Then
                    closestindex = i
                End If
            Next
            ' With no match, the end station's X and Y are appended as a new final point.
            ' Otherwise the alignment is cut back to points 0 through closestindex, keeping the
            ' segment end just past the station, while a deep clone holds the old points during
            ' the rebuild.
            If closestindex = -1 Then

                Dim pointaddd As New Node3D
                pointaddd.X = endstation.ST(0).PointOfRef.X
                pointaddd.Y = endstation.ST(0).PointOfRef.Y
                Dim newnodee As New AlignmentNode
                newnodee.Point = pointaddd
                InputSubwayalignment.Points.Add(newnodee)
            Else
                Dim backupinput As SubwayAlignment = InputSubwayalignment.Clone(True)
                InputSubwayalignment.Points.Clear()
                For i = 0 To closestindex
                    InputSubwayalignment.Points.Add(backupinput.Points(i))
                Next
            End If

            'create the stations for the new built points
            For i = 1 To InputSubwayalignment.Points.Count - 1
                Dim bpoint As Node3D = InputSubwayalignment.Points(i - 1).Point
                Dim cpoint As Node3D = InputSubwayalignment.Points(i).Point
                Dim mindistanceFromAligment2 As Double = 0
                For j = 0 To p3.SubwayOptimizer.StationOptions.Count - 1


                    mindistanceFromAligment2 = MindistanceFromAligment
                    Dim candidatepointsavailable As Boolean = True
                    Dim isA2ndStation As Boolean = True
                    For Each index In possiblestations
                        If index = j Then
                            isA2ndStation = False
                        End If
                    Next

                    If isA2ndStation = True Then

                        Dim this_station_point As Node3D = p3.SubwayOptimizer.StationOptions(j).ST(0).PointOfRef
                        Dim distdifff As Double = Abs(Node_Distance(this_station_point, bpoint))
                        Dim disddffy As Double = Abs(Node_Distance(this_station_point, cpoint))
                        Dim calculatedprojectionPoint As Node3D = ProjectPointToLine(bpoint, cpoint, this_station_point)
                        Dim distdifffProject As Double = Abs(Node_Distance(this_station_point, calculatedprojectionPoint))
                        ' An option qualifies if its reference point is within
                        ' MindistanceFromAligment of either segment end, or if
                        ' GetAligmentsNearAligment accepts it with the minimum and maximum
                        ' offsets. With the default minimum of 0, the endpoint tests pass only on
                        ' an exact hit.
                        If distdifff <= mindistanceFromAligment2 Or disddffy <= mindistanceFromAligment2 Or GetAligmentsNearAligment(p3, bpoint, cpoint, this_station_point, MindistanceFromAligment, MaxdistanceFromAligment, 0) Then
                            candidatepointsavailable = True

                        Else
                            candidatepointsavailable = False
                        End If
                        If candidatepointsavailable = True Then

                            Dim anglesdifList As New List(Of Double)
                            Dim anglesdifsinglepoint As Double
                            ' For each orientation k, the PT_OUT-to-PT_IN direction is compared
                            ' with the bpoint-to-cpoint segment direction through FindAnglefromX
                            ' and AnglesDif.
                            For k = 0 To p3.SubwayOptimizer.StationOptions(j).ST.Count - 1
                                Dim angle As Double
                                Dim pointOutCurrent As Node3D = p3.SubwayOptimizer.StationOptions(j).PT_OUT(k)
                                Dim pointInCurrent As Node3D = p3.SubwayOptimizer.StationOptions(j).PT_IN(k)
                                angle = FindAnglefromX(pointOutCurrent, pointInCurrent)
                                p3.SubwayOptimizer.StationOptions(j).PT_IN(k) = pointInCurrent
                                p3.SubwayOptimizer.StationOptions(j).PT_OUT(k) = pointOutCurrent
                                anglesdifsinglepoint = angle
                                Dim anglefAligment As Double = FindAnglefromX(bpoint, cpoint)
                                anglesdifList.Add(AnglesDif(anglesdifsinglepoint, anglefAligment))
                            Next
                            Dim minimumAngledif As Double = 200
                            Dim minimumangleindex As Integer = -1
                            For k = 0 To anglesdifList.Count - 1

                                ' Only orientations whose absolute angle difference is at least
                                ' 5π/6 (about 2.618 rad) are kept and marked gold. Each becomes a
                                ' record [option index, distance to projection point, orientation
                                ' index, angle difference], and one option can yield several
                                ' records.
                                If Math.Abs(anglesdifList(k)) >= PI / 6 * 5 Then
                                    p3.SubwayOptimizer.StationOptions(j).ST(k).MyColor = Color.Gold
                                    minimumangleindex = k
                                    minimumAngledif = anglesdifList(k)
                                    Dim listd As New List(Of Double)
                                    listd.Add(j)
                                    listd.Add(distdifffProject)
                                    listd.Add(minimumangleindex)
                                    listd.Add(minimumAngledif)
                                    posstationstartoption2.Add(listd)
                                    possiblestation_Criteria2.Add(p3.SubwayOptimizer.StationOptions(j))
                                End If

                            Next

                            possiblestations.Add(j)

                        End If
                    End If


                Next

            Next

            'clear station points that might have been generated from different lines
            For i = 0 To posstationstartoption2.Count - 1
                Dim iscapdidate As Boolean = True
                For j = 0 To posstationstartoption2.Count - 1
                    If i <> j Then
                        If posstationstartoption2(i)(3) > 0.3 Then
                            iscapdidate = False
                            Exit For
                        ElseIf Not posstationstartoption2(j)(3) > 0.3 Then
                            Dim stationstartPoints As StationPositionCandidate = p3.SubwayOptimizer.StationOptions(posstationstartoption2(i)(0))
                            Dim stationEndpoints As StationPositionCandidate = p3.SubwayOptimizer.StationOptions(posstationstartoption2(j)(0))
                            Dim anglestart As Double = posstationstartoption2(i)(3)
                            Dim angleend As Double = posstationstartoption2(j)(3)
                            Dim False_if_invader_True_if_Closest As Integer = ClearCloseStations(stationstartPoints, stationEndpoints, anglestart, angleend, 50)
                            posstationstartoption2(j)(3) = angleend
                            posstationstartoption2(i)(3) = anglestart
                            p3.SubwayOptimizer.StationOptions(posstationstartoption2(j)(0)) = stationEndpoints
                            p3.SubwayOptimizer.StationOptions(posstationstartoption2(i)(0)) = stationstartPoints

                            If False_if_invader_True_if_Closest = 2 Then
                                iscapdidate = False
                                Exit For
                            End If
                        End If

                    End If
                Next
                If iscapdidate Then
                    reviewpositionsstartOption.Add(posstationstartoption2(i))
                End If
            Next
            ' Survivors are sorted by ascending distance to their segment's projection point,
            ' using the same exchange sort with all four fields copied.
            For i = 0 To reviewpositionsstartOption.Count - 1
                For j = i To reviewpositionsstartOption.Count - 1
                    If reviewpositionsstartOption(i)(1) > reviewpositionsstartOption(j)(1) Then
                        Dim listd As New List(Of Double)
                        listd.Add(reviewpositionsstartOption(i)(0))
                        listd.Add(reviewpositionsstartOption(i)(1))
                        listd.Add(reviewpositionsstartOption(i)(2))
                        listd.Add(reviewpositionsstartOption(i)(3))
                        reviewpositionsstartOption(i) = reviewpositionsstartOption(j)
                        reviewpositionsstartOption(j) = listd
                    End If
                Next


            Next
            ' Olive marks the chosen orientation of each surviving record, over the earlier gold.
            For i = 0 To reviewpositionsstartOption.Count - 1
                p3.SubwayOptimizer.StationOptions(reviewpositionsstartOption(i)(0)).ST(reviewpositionsstartOption(i)(2)).MyColor = Color.Olive
            Next
            Dim minsationdistances As Double = p3.SubwayOptimizer.MinDistanceBetweenStations
            Dim stationsradius As Double
            If p3.SubwayOptimizer.StationWidth > p3.SubwayOptimizer.StationLength Then
                stationsradius = p3.SubwayOptimizer.StationWidth
            Else
                stationsradius = p3.SubwayOptimizer.StationLength
            End If
            Dim smoothingradious As Double = 8000 / (2 * 16)
            SmoothingRadius = 500


            ' Index 0 of the sorted start and end lists, the nearest options, fixes both ends of
            ' the station sequence.
            Dim cAlignedIndex As Integer = 0
            Dim cAlignedEndIndex = 0
            Dim createdPointsindexesstart As New List(Of Integer)
            Dim createdPointsindexesend As New List(Of Integer)
            If InputSubwayalignment.Points.Count > 0 Then
                Dim mindistancebetweenstations As Double = p3.SubwayOptimizer.MinDistanceBetweenStations
                Dim maxdistancebetweenstations As Double = p3.SubwayOptimizer.MaxDistanceBetweenStations
                ' GenerateStationsForGivenLine2 receives posstationstartoption2, the record list
                ' from the angle test, and its results index into that list. If it returns
                ' nothing, it is retried once with a wider spacing window; for example, a minimum
                ' of 800 and a maximum of 1500 become 400 and 3000.
                Dim positionstobeadded As List(Of Integer) = GenerateStationsForGivenLine2(p3, posstationstartoption2, indextodiststart(cAlignedIndex)(0), indextodistend(cAlignedEndIndex)(0), mindistancebetweenstations, maxdistancebetweenstations)
                If positionstobeadded.Count = 0 Then
                    positionstobeadded = GenerateStationsForGivenLine2(p3, posstationstartoption2, indextodiststart(cAlignedIndex)(0), indextodistend(cAlignedEndIndex)(0), mindistancebetweenstations / 2, 2 * maxdistancebetweenstations)
                End If

                Dim possibleStationaligned As New List(Of StationPositionCandidate)
                If positionstobeadded.Count <> 0 Then
                    For i = 0 To positionstobeadded.Count - 1
                        ' Negative entries are skipped. Each valid entry becomes a
                        ' single-orientation candidate built from its record's option and
                        ' orientation index. ST, PT_IN and PT_OUT are taken through Clone, while
                        ' RoadRef is added directly.
                        If positionstobeadded(i) > -1 Then
                            Dim stationaligned As New StationPositionCandidate
                            stationaligned.ST.Add(p3.SubwayOptimizer.StationOptions(posstationstartoption2(positionstobeadded(i))(0)).ST(posstationstartoption2(positionstobeadded(i))(2)).Clone)
                            stationaligned.RoadRef.Add(p3.SubwayOptimizer.StationOptions(posstationstartoption2(positionstobeadded(i))(0)).RoadRef(posstationstartoption2(positionstobeadded(i))(2)))
                            stationaligned.PT_IN.Add(p3.SubwayOptimizer.StationOptions(posstationstartoption2(positionstobeadded(i))(0)).PT_IN(posstationstartoption2(positionstobeadded(i))(2)).Clone)
                            stationaligned.PT_OUT.Add(p3.SubwayOptimizer.StationOptions(posstationstartoption2(positionstobeadded(i))(0)).PT_OUT(posstationstartoption2(positionstobeadded(i))(2)).Clone)
                            possibleStationaligned.Add(stationaligned)
                        End If
                    Next

                End If
                ' Scoring uses a clone of the project's optimizer, with the chosen candidates as
                ' its StationOptions and the start and end stations appended.
                ' generatestationsforaligment is called first with the same alignment, stations
                ' and candidates.
                Dim newsposoptim As SubwayPositionOptimization = p3.SubwayOptimizer.Clone
                generatestationsforaligment(InputSubwayalignment, startstation, endstation, possibleStationaligned)
                newsposoptim.EndStations.Add(endstation)
                newsposoptim.StartStations.Add(startstation)
                newsposoptim.StationOptions = possibleStationaligned
                Dim thisCalculationcost As Double = SubwayOptimizeCalculator.ReturnWeightedCost(newsposoptim, InputSubwayalignment, p3, True, True)
                InputSubwayalignment.MyColor = Color.Orange
                InputSubwayalignment.Name = "Optimized Line " & CStr(CreatedAligmentCount)
                InputSubwayalignment.TAG = "Optimized Line " & CStr(CreatedAligmentCount)
                calculationcost = thisCalculationcost

            End If
            ' The returned object is the same alignment the caller passed in, already modified in
            ' place.
            Return InputSubwayalignment

        End Function
#End Region

    End Class
End Module
