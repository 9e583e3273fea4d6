' Builds candidate subway alignments that chain station options lying near an input alignment,
' running from a station option near its first point to one near its last point. The main sub
' gathers and sorts the options around both endpoints and along every input segment, then filters
' them by angle and closeness. It calls CreateCloserAligment2 repeatedly to extend a chain of
' stations, widening the search and switching start or end candidates when a chain fails. A
' finished chain becomes a generated line in p3.SubwayLines, receives stations from
' GenerateStationsForGivenLine2 and generatestationsforaligment, and is costed through
' ReturnWeightedCost. A top-level call then repeats the whole run on two diagonally shifted copies
' of the input.
Imports Microsoft.Office.Interop.Word
Imports Newtonsoft.Json
Imports OpenTK.Graphics
Imports System.IO

Partial Module MOD_SubwayAlignment
    Partial Class SubwayOptionNodes


        ''' <summary>
        ''' MindistanceFromAligment and MaxdistanceFromAligment form the band passed to
        ''' GetAligmentsNearAligment for each segment. minimumdistances is also the offset used to
        ''' shift the two copies at the end. isrecalculated marks a nested call, which neither
        ''' retries nor spawns shifted runs. CreatedAligmentCount selects the generated line's name
        ''' and colour.
        ''' </summary>
        Public Shared Sub CreateSubwayAlignmentsNearAligment(ByRef InputSubwayalignment As SubwayAlignment,
                                                             ByRef p3 As Project3D_Deep,
                                                             Optional MindistanceFromAligment As Double = 0,
                                                             Optional MaxdistanceFromAligment As Double = 100,
                                                             Optional minimumdistances As Double = 200,
                                                             Optional SmoothingRadius As Double = 200,
                                                             Optional minimumTriangleDistanse As Double = 500,
                                                             Optional maximumtriagledistance As Double = 1500,
                                                             Optional isrecalculated As Boolean = False,
                                                             Optional calculationcost As Double = -1,
                                                             Optional CreatedAligmentCount As Integer = 0)

            For i = 0 To p3.SubwayLines.Count - 1
                If p3.SubwayLines(i).Name = "GeneratedLine" Then
                End If
            Next

            'the minimumdistances is the radious of search of nodes on the initial aligment

            Dim First_Aligment_Point As New Node3D
            Dim Last_Aligment_Point As New Node3D
            Dim PrincipalNodes As New List(Of Integer)
            Dim PrincipalStart_Stations As New List(Of StationPositionCandidate)
            Dim PrincipalEnd_Stations As New List(Of StationPositionCandidate)
            Dim Principalstations As New List(Of StationPositionCandidate)
            ' Points and Stations are emptied so the generated line is built only from chosen
            ' station reference points while keeping the rest of the clone.
            Dim GeneratedSubwayAligment As SubwayAlignment = InputSubwayalignment.Clone(True)
            GeneratedSubwayAligment.Points.Clear()
            GeneratedSubwayAligment.Stations.Clear()
            ' The input must have at least one point; with a single point, First and Last are the
            ' same node and there are no segments to scan below.
            First_Aligment_Point = InputSubwayalignment.Points(0).Point
            Last_Aligment_Point = InputSubwayalignment.Points(InputSubwayalignment.Points.Count - 1).Point

            ' Each row is a List(Of Double). The endpoint lists hold [option index, distance].
            ' NodesInFirstNodeRange_List holds [option index, distance to segment line,
            ' orientation index, angle difference]. The "2" list keeps the rows that pass the
            ' filter.
            Dim NodesInFirstNodeRange2_List As New List(Of List(Of Double))
            Dim NodesInFirstNodeRange_List As New List(Of List(Of Double))
            Dim GetNodesInFirstNodeRange_List As New List(Of List(Of Double))
            Dim GetNodesInLastNodeRange_List As New List(Of List(Of Double))

            For niegi = 0 To p3.SubwayOptimizer.StationOptions.Count - 1

                ' The centre of an option is the reference point of its first template, so every
                ' option is assumed to have at least one ST entry.
                Dim StationCenter As Node3D = p3.SubwayOptimizer.StationOptions(niegi).ST(0).PointOfRef


                ' The two tests are independent, so an option within the radius of both endpoints
                ' lands in both lists, which can happen on a short alignment.
                If Node_Distance(First_Aligment_Point, StationCenter) <= minimumdistances Then

                    Dim actuadistane As Double = Node_Distance(First_Aligment_Point, StationCenter)
                    Dim NodeInRange As New List(Of Double)
                    NodeInRange.Add(niegi)
                    NodeInRange.Add(actuadistane)
                    GetNodesInFirstNodeRange_List.Add(NodeInRange)

                End If

                If Node_Distance(Last_Aligment_Point, StationCenter) <= minimumdistances Then
                    Dim actuadistane As Double = Node_Distance(Last_Aligment_Point, StationCenter)
                    Dim NodeInRange As New List(Of Double)
                    NodeInRange.Add(niegi)
                    NodeInRange.Add(actuadistane)
                    GetNodesInLastNodeRange_List.Add(NodeInRange)
                End If


            Next


            ' Exchange sort ascending by distance (field 1). Example: distances [120, 40, 90]
            ' become [40, 120, 90] after gin1 = 0, then [40, 90, 120] after gin1 = 1. The nearest
            ' option ends up at index 0, which is where neoscon starts.
            For gin1 = 0 To GetNodesInFirstNodeRange_List.Count - 1

                For giin = gin1 To GetNodesInFirstNodeRange_List.Count - 1

                    If GetNodesInFirstNodeRange_List(gin1)(1) > GetNodesInFirstNodeRange_List(giin)(1) Then

                        Dim Einai As New List(Of Double)
                        Einai.Add(GetNodesInFirstNodeRange_List(gin1)(0))
                        Einai.Add(GetNodesInFirstNodeRange_List(gin1)(1))
                        GetNodesInFirstNodeRange_List(gin1) = GetNodesInFirstNodeRange_List(giin)
                        GetNodesInFirstNodeRange_List(giin) = Einai

                    End If
                Next

            Next

            ' Same ascending sort for the options around the last point, so neoscon1 = 0 is the
            ' nearest end candidate.
            For gin1 = 0 To GetNodesInLastNodeRange_List.Count - 1

                For giin = gin1 To GetNodesInLastNodeRange_List.Count - 1

                    If GetNodesInLastNodeRange_List(gin1)(1) > GetNodesInLastNodeRange_List(giin)(1) Then

                        Dim Einai As New List(Of Double)
                        Einai.Add(GetNodesInLastNodeRange_List(gin1)(0))
                        Einai.Add(GetNodesInLastNodeRange_List(gin1)(1))
                        GetNodesInLastNodeRange_List(gin1) = GetNodesInLastNodeRange_List(giin)
                        GetNodesInLastNodeRange_List(giin) = Einai

                    End If
                Next

            Next

            ' Built after sorting so that PrincipalStart_Stations(k) matches row k of the sorted
            ' list; the later lookups with neoscon and neoscon1 depend on this alignment. The
            ' Double index is converted to Integer.
            For i1 = 0 To GetNodesInFirstNodeRange_List.Count - 1

                PrincipalStart_Stations.Add(p3.SubwayOptimizer.StationOptions(GetNodesInFirstNodeRange_List(i1)(0)))

            Next

            For i1 = 0 To GetNodesInLastNodeRange_List.Count - 1

                PrincipalEnd_Stations.Add(p3.SubwayOptimizer.StationOptions(GetNodesInLastNodeRange_List(i1)(0)))

            Next

            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================
            '========================================================================


            For i = 1 To InputSubwayalignment.Points.Count - 1

                ' Each consecutive pair of input points is one segment, tested against every
                ' station option.
                Dim sgm1 As Node3D = InputSubwayalignment.Points(i - 1).Point
                Dim sgm2 As Node3D = InputSubwayalignment.Points(i).Point

                For inStationOptions = 0 To p3.SubwayOptimizer.StationOptions.Count - 1

                    Dim Minimum_Access_Distance As Double
                    Dim MinimumStationDimension As Double

                    If p3.SubwayOptimizer.StationOptions(inStationOptions).ST(0).width >= p3.SubwayOptimizer.StationOptions(inStationOptions).ST(0).Length Then
                        MinimumStationDimension = p3.SubwayOptimizer.StationOptions(inStationOptions).ST(0).width
                    Else
                        MinimumStationDimension = p3.SubwayOptimizer.StationOptions(inStationOptions).ST(0).Length
                    End If

                    ' PrincipalNodes holds options already accepted, so an option near several
                    ' segments is added once, with the data of the first segment that accepted it.
                    Dim addstationornot As Boolean = True
                    For kkd = 0 To PrincipalNodes.Count - 1
                        If PrincipalNodes(kkd) = inStationOptions Then
                            addstationornot = False
                        End If
                    Next

                    If addstationornot Then

                        Dim Node1 As Node3D = p3.SubwayOptimizer.StationOptions(inStationOptions).ST(0).PointOfRef


                        ' Whether the option's centre lies in the band around this segment is
                        ' decided by GetAligmentsNearAligment; only accepted options are measured
                        ' and stored.
                        If GetAligmentsNearAligment(p3, sgm1, sgm2, Node1, MindistanceFromAligment, MaxdistanceFromAligment, 0) Then


                            ' The perpendicular distance from the centre to its projection on the
                            ' segment's line later serves as the sort key for the kept options.
                            Dim ProjectedNode As Node3D = ProjectPointToLine(sgm1, sgm2, Node1)
                            Dim distancefromAligmentNode = System.Math.Abs(Node_Distance(Node1, ProjectedNode))

                            Dim AnglesofEnterExit As New List(Of Double)

                            ' Each template of the option is one orientation. Its PT_IN to PT_OUT
                            ' direction is compared with the segment direction through AnglesDif,
                            ' so PT_IN and PT_OUT need at least as many entries as ST.
                            For irr As Integer = 0 To p3.SubwayOptimizer.StationOptions(inStationOptions).ST.Count - 1


                                Dim EntryExitAngle As Double = FindAnglefromX(p3.SubwayOptimizer.StationOptions(inStationOptions).PT_OUT(irr), p3.SubwayOptimizer.StationOptions(inStationOptions).PT_IN(irr))
                                Dim AligmentAngle As Double = FindAnglefromX(sgm1, sgm2)

                                AnglesofEnterExit.Add(AnglesDif(EntryExitAngle, AligmentAngle))
                            Next

                            ' 200 is only a starting value larger than the differences compared.
                            ' The loop keeps the signed difference with the smallest magnitude.
                            ' Example: [0.8, -0.1, 0.4] gives index 1 and Minangledif -0.1. With
                            ' no templates, the index stays -1.
                            Dim Minangledif As Double = 200
                            Dim minangledifindex As Integer = -1

                            For meee = 0 To AnglesofEnterExit.Count - 1
                                If Math.Abs(AnglesofEnterExit(meee)) < Math.Abs(Minangledif) Then
                                    minangledifindex = meee
                                    Minangledif = AnglesofEnterExit(meee)
                                End If
                            Next

                            ' Row layout: option index, perpendicular distance, index of the
                            ' best-matching orientation, and its angle difference. The filter and
                            ' the station builder below read these positions.
                            Dim nodedata As New List(Of Double)
                            nodedata.Add(inStationOptions)
                            nodedata.Add(distancefromAligmentNode)
                            nodedata.Add(minangledifindex)
                            nodedata.Add(Minangledif)

                            Dim ExitAngle As Double


                            NodesInFirstNodeRange_List.Add(nodedata)
                            Principalstations.Add(p3.SubwayOptimizer.StationOptions(inStationOptions))
                            PrincipalNodes.Add(inStationOptions)
                        End If
                    End If

                Next


            Next


            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            '=================================================================


            For allagi = 0 To NodesInFirstNodeRange_List.Count - 1

                Dim IsClose As Boolean = True
                Dim DistanceBetweenStationAndLine = NodesInFirstNodeRange_List(allagi)(0)

                ' A row is kept only if its own difference is at most 0.3, compared as a signed
                ' value, and ClearCloseStations returns something other than 2 against every other
                ' row at or under 0.3. When there is just one row the loop tests nothing, so that
                ' row is kept whatever its angle.
                For kkd = 0 To NodesInFirstNodeRange_List.Count - 1

                    If allagi <> kkd Then
                        If NodesInFirstNodeRange_List(allagi)(3) > 0.3 Then
                            IsClose = False
                            Exit For
                        Else
                            If (NodesInFirstNodeRange_List(kkd)(3) <= 0.3) Then

                                ' 50 is passed to ClearCloseStations as its distance argument;
                                ' only a result of 2 drops the current row, and either station may
                                ' be the one it reports.
                                Dim mindistanceBetweensTATIONS As Double = 50
                                Dim clearcloseStationsresult As Integer = ClearCloseStations(p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange_List(allagi)(0)), p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange_List(kkd)(0)), NodesInFirstNodeRange_List(allagi)(3), NodesInFirstNodeRange_List(kkd)(3), mindistanceBetweensTATIONS)

                                If clearcloseStationsresult = 2 Then

                                    IsClose = False
                                    Exit For

                                End If

                            End If


                        End If
                    End If


                Next

                If IsClose Then
                    NodesInFirstNodeRange2_List.Add(NodesInFirstNodeRange_List(allagi))
                End If

            Next


            ' Same exchange sort on the four-field rows, ascending by perpendicular distance, so
            ' the swap entry copies all four fields.
            For n = 0 To NodesInFirstNodeRange2_List.Count - 1
                For n1 = n To NodesInFirstNodeRange2_List.Count - 1


                    If NodesInFirstNodeRange2_List(n)(1) > NodesInFirstNodeRange2_List(n1)(1) Then
                        Dim swapEntry As New List(Of Double)
                        swapEntry.Add(NodesInFirstNodeRange2_List(n)(0))
                        swapEntry.Add(NodesInFirstNodeRange2_List(n)(1))
                        swapEntry.Add(NodesInFirstNodeRange2_List(n)(2))
                        swapEntry.Add(NodesInFirstNodeRange2_List(n)(3))
                        NodesInFirstNodeRange2_List(n) = NodesInFirstNodeRange2_List(n1)
                        NodesInFirstNodeRange2_List(n1) = swapEntry
                    End If
                Next
            Next


            ' Colours the chosen orientation (field 2) of every kept option so the retained
            ' candidates are visible.
            For n = 0 To NodesInFirstNodeRange2_List.Count - 1

                p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange2_List(n)(0)).ST(NodesInFirstNodeRange2_List(n)(2)).MyColor = Color.Olive

            Next


            '==============================================================================================================================================
            '==============================================================================================================================================
            '==============================================================================================================================================
            '                               starting to search for a path

            Dim minimumdistancestation As Double = p3.SubwayOptimizer.MinDistanceBetweenStations

            Dim search_radious As Double

            If p3.SubwayOptimizer.StationWidth > p3.SubwayOptimizer.StationLength Then
                search_radious = p3.SubwayOptimizer.StationWidth
            Else
                search_radious = p3.SubwayOptimizer.StationLength
            End If

            ' The chain search starts at 8000 / 32 = 250 and doubles on each failure: 250, 500,
            ' 1000, 2000, 4000, 8000. Because 250 × 32 is exactly 8000, the equality test below
            ' stops the doubling.
            Dim maxsearchdistance As Double = 8000  '8000 m
            Dim minimumdistancesearch As Double = maxsearchdistance / 32

            Dim CreateCloserAligment_Result As Integer = 0

            ' The radius is forced to 500 whatever the caller passed, and this value is what the
            ' nested calls receive.
            SmoothingRadius = 500

            ' neoscon indexes the current start candidate and neoscon1 the current end candidate
            ' in the sorted endpoint lists.
            Dim neoscon As Integer = 0
            Dim neoscon1 As Integer = 0
            Dim nsicletoprint As Integer = 0

            ' middlestationForNewAligment holds the chain of option indices built so far.
            ' LastAdded is handed to CreateCloserAligment2 on every call.
            Dim LastAdded As New List(Of Integer)
            Dim middlestationForNewAligment As New List(Of Integer)


            'ALL THE ALGORITHM FOR CREATING POSSIBLE LINES  ¶
            '![Main Looping]

            While ((GetNodesInFirstNodeRange_List.Count > 0) And (GetNodesInLastNodeRange_List.Count > 0))

                ' The loop body runs only when both endpoint lists are non-empty. Otherwise no
                ' points are added and the station and cost block below is skipped.
                Dim BeginStationIndex As Integer = GetNodesInFirstNodeRange_List(neoscon)(0)
                Dim EndStationIndex As Integer = GetNodesInLastNodeRange_List(neoscon1)(0)

                ' Each attempt starts the chain at the begin station; the lists are cleared before
                ' a retry, so the station is not added twice.
                middlestationForNewAligment.Add(BeginStationIndex)

                ' CreateCloserAligment2 returns [next option index, status]. A status below 1
                ' keeps extending; the code below treats 1 as a finished chain and 2 as a failure.
                While (CreateCloserAligment_Result < 1)

                    'the possible routes between two stations are tracked

                    Dim dddd As List(Of Integer) = CreateCloserAligment2(p3, middlestationForNewAligment(middlestationForNewAligment.Count - 1), EndStationIndex, NodesInFirstNodeRange2_List, LastAdded, 0, minimumdistancesearch)

                    CreateCloserAligment_Result = dddd(1)
                    ' The returned index is appended even on the step that ends the search; on
                    ' failure the whole chain is cleared before the next attempt.
                    middlestationForNewAligment.Add(dddd(0))


                End While
                ' Retry order: first double the search distance up to 8000, then move to the next
                ' end candidate with the distance reset to 250, then to the next start candidate
                ' with neoscon1 back to 0. Example: with 2 start and 3 end candidates, up to 6
                ' pairs × 6 distances = 36 attempts are made.
                If (CreateCloserAligment_Result = 2) And (Not minimumdistancesearch = maxsearchdistance) Then
                    CreateCloserAligment_Result = 0
                    minimumdistancesearch *= 2
                    middlestationForNewAligment.Clear()
                ElseIf (CreateCloserAligment_Result = 2) And (Not neoscon1 = GetNodesInLastNodeRange_List.Count - 1) Then
                    CreateCloserAligment_Result = 0
                    neoscon1 += 1
                    minimumdistancesearch = maxsearchdistance / 32

                    middlestationForNewAligment.Clear()

                ElseIf (CreateCloserAligment_Result = 2) And (Not neoscon = GetNodesInFirstNodeRange_List.Count - 1) Then
                    CreateCloserAligment_Result = 0
                    neoscon1 = 0
                    neoscon += 1
                    minimumdistancesearch = maxsearchdistance / 32

                    middlestationForNewAligment.Clear()

                Else

                    ' On success, each index in the chain, the begin station included, becomes an
                    ' alignment node at that option's ST(0) reference point.
                    If CreateCloserAligment_Result = 1 Then

                        For i = 0 To middlestationForNewAligment.Count - 1

                            Dim newaligmentnode As New AlignmentNode
                            Dim NewStationNode As Node3D = p3.SubwayOptimizer.StationOptions(middlestationForNewAligment(i)).ST(0).PointOfRef
                            newaligmentnode.Point = NewStationNode.Clone
                            GeneratedSubwayAligment.Points.Add(newaligmentnode)

                        Next


                        Dim LinesCount As Integer = CreatedAligmentCount

                        GeneratedSubwayAligment.Name.Contains("Generated Line " & CStr(CreatedAligmentCount))

                        ' Only counts 0 to 2 get a colour here; the later assignments replace it
                        ' anyway.
                        Select Case LinesCount

                            Case 0

                                GeneratedSubwayAligment.MyColor = Color.SpringGreen

                            Case 1

                                GeneratedSubwayAligment.MyColor = Color.LightGoldenrodYellow

                            Case 2

                                GeneratedSubwayAligment.MyColor = Color.IndianRed

                        End Select


                        Dim SmoothedAligment As SubwayAlignment = FRM_RadiusAnalysis.CalculateAllAnglesCalled(SmoothingRadius, GeneratedSubwayAligment)

                        If Not GeneratedSubwayAligment Is Nothing Then


                            GeneratedSubwayAligment.Name.Contains("Generated Line " & CStr(CreatedAligmentCount))

                            GeneratedSubwayAligment.MyColor = Color.DarkBlue

                            Dim removei_list As New List(Of Boolean)
                            For rs = 0 To p3.SubwayLines.Count - 1

                                If p3.SubwayLines(rs).Name.Contains("Generated Line " & CStr(CreatedAligmentCount)) Then
                                    removei_list.Add(True)
                                Else
                                    removei_list.Add(False)
                                End If

                            Next
                            For k = removei_list.Count - 1 To 0 Step -1
                                If removei_list(k) Then
                                    p3.SubwayLines.Remove(p3.SubwayLines(k))
                                End If
                            Next

                            ' The new line is appended last, and the code after the loop addresses
                            ' it as p3.SubwayLines(Count - 1).
                            p3.SubwayLines.Add(GeneratedSubwayAligment)

                        End If

                        '============================================================================
                        '=================================================================================
                        '!_____________________________________________________________________________________

                    ElseIf Not isrecalculated Then
                        ' On a failure in a top-level call, the whole run is retried once with the
                        ' band maximum doubled (100 becomes 200 by default) and isrecalculated
                        ' True. A failure in that nested call then shows the message instead of
                        ' recursing again.
                        CreateSubwayAlignmentsNearAligment(InputSubwayalignment, p3, MindistanceFromAligment, MaxdistanceFromAligment * 2,
                                                            minimumdistances, SmoothingRadius, minimumTriangleDistanse, maximumtriagledistance,
                                                            True)
                    Else

                        MsgBox("The subway line is not close enough to the roads, in order, to find the correct stations", MsgBoxStyle.Question)

                    End If

                    ' Any outcome other than a retry ends the search: success, the one retry, or
                    ' the message.
                    Exit While
                End If


            End While

            '![Main Looping]

            Dim StartingLinelayerCost As Double = 0

            ' Points exist only after a successful chain, so stations and cost are computed only
            ' then; neoscon and neoscon1 still point at the pair that succeeded.
            If GeneratedSubwayAligment.Points.Count > 0 Then
                Dim MindistanceBetweenStations As Double = p3.SubwayOptimizer.MinDistanceBetweenStations
                Dim MaxDistanceBetweenStations As Double = p3.SubwayOptimizer.MaxDistanceBetweenStations
                ' The returned values are indices into NodesInFirstNodeRange2_List, not into
                ' StationOptions; entries of -1 are skipped below.
                Dim GeneratedStationIndex As List(Of Integer) = GenerateStationsForGivenLine2(p3, NodesInFirstNodeRange2_List, GetNodesInFirstNodeRange_List(neoscon)(0), GetNodesInLastNodeRange_List(neoscon1)(0), MindistanceBetweenStations, MaxDistanceBetweenStations)
                Dim BEGIN_NODE As Node3D
                Dim END_NODE As Node3D
                Dim StationOptionsOnStationIndex As New List(Of StationPositionCandidate)
                Dim KeepLastStationCol As Boolean


                ' With no indices the message is shown, StationOptionsOnStationIndex stays empty,
                ' and only the start and end stations are placed.
                If GeneratedStationIndex.Count = 0 Then
                    MsgBox("Please make sure that you have inputed the correct minimum maximum distance", MsgBoxStyle.Question)
                Else

                    For o = 0 To GeneratedStationIndex.Count - 1

                        If (GeneratedStationIndex(o) > -1) Then
                            Dim newStationCandidate As New StationPositionCandidate
                            ' Builds a single-orientation candidate from the template, road
                            ' reference, and entry and exit points at the orientation index stored
                            ' in field 2, so its ST(0) is the orientation chosen earlier.
                            newStationCandidate.ST.Add(p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(0)).ST(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(2)).Clone)
                            newStationCandidate.RoadRef.Add(p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(0)).RoadRef(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(2)))
                            newStationCandidate.PT_IN.Add(p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(0)).PT_IN(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(2)).Clone)
                            newStationCandidate.PT_OUT.Add(p3.SubwayOptimizer.StationOptions(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(0)).PT_OUT(NodesInFirstNodeRange2_List(GeneratedStationIndex(o))(2)).Clone)
                            StationOptionsOnStationIndex.Add(newStationCandidate)


                        End If


                    Next


                End If

                ' The temporary optimizer gets only this line's start candidates, end candidates
                ' and chosen mid stations, so the weighted cost reflects this line.
                Dim tempsubwayOptimizer As SubwayPositionOptimization = p3.SubwayOptimizer.Clone
                ' Start and end use the candidates at the successful neoscon and neoscon1
                ' positions; stations go onto the line appended above.
                generatestationsforaligment(p3.SubwayLines(p3.SubwayLines.Count - 1), PrincipalStart_Stations(neoscon), PrincipalEnd_Stations(neoscon1), StationOptionsOnStationIndex)

                p3.SubwayLines(p3.SubwayLines.Count - 1).Clone(True)
                tempsubwayOptimizer.EndStations = PrincipalEnd_Stations
                tempsubwayOptimizer.StartStations = PrincipalStart_Stations
                tempsubwayOptimizer.StationOptions = StationOptionsOnStationIndex

                ' The cost is shown as its absolute value formatted as currency; it is computed
                ' again after the line is renamed and recoloured.
                Dim newloinglayercost As Double = SubwayOptimizeCalculator.ReturnWeightedCost(tempsubwayOptimizer, p3.SubwayLines(p3.SubwayLines.Count - 1), p3, True, True)
                MsgBox("Constraction Cost:  " & FormatCurrency(Math.Abs(newloinglayercost), 2))

                ' The name and TAG use the same "Generated Line N" text that the removal step
                ' matches, so a later run with the same count replaces this line.
                p3.SubwayLines(p3.SubwayLines.Count - 1).Name = "Generated Line " & CreatedAligmentCount
                p3.SubwayLines(p3.SubwayLines.Count - 1).TAG = "Generated Line " & CreatedAligmentCount


                ' Counts 0 to 10 each get their own colour; any other count keeps the DarkBlue set
                ' earlier.
                Select Case CreatedAligmentCount

                    Case 0

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.SpringGreen

                    Case 1

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.LightGoldenrodYellow

                    Case 2

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.IndianRed

                    Case 3

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.Yellow

                    Case 4

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.Red

                    Case 5

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkCyan

                    Case 6

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkBlue

                    Case 7

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkGray

                    Case 8

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkGreen

                    Case 9

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkKhaki

                    Case 10

                        p3.SubwayLines(p3.SubwayLines.Count - 1).MyColor = Color.DarkOrange

                End Select

                newloinglayercost = SubwayOptimizeCalculator.ReturnWeightedCost(tempsubwayOptimizer, p3.SubwayLines(p3.SubwayLines.Count - 1), p3, True, True)

                ' Only the top-level call keeps the cost, and it is handed to the two shifted runs
                ' as calculationcost.
                If (isrecalculated = False) Then
                    StartingLinelayerCost = newloinglayercost
                End If

            End If

            ' Two copies of the input are moved diagonally by twice the endpoint radius. Example:
            ' with 200, the point (1000, 500) becomes (1400, 900) in triangles_more and (600, 100)
            ' in triangles_less.
            Dim triangles_more As SubwayAlignment = InputSubwayalignment.Clone(True)
            Dim triangles_less As SubwayAlignment = InputSubwayalignment.Clone(True)

            For i = 0 To triangles_more.Points.Count - 1

                triangles_more.Points(i).Point.X = triangles_more.Points(i).Point.X + minimumdistances * 2
                triangles_more.Points(i).Point.Y = triangles_more.Points(i).Point.Y + minimumdistances * 2

            Next
            For i = 0 To triangles_less.Points.Count - 1

                triangles_less.Points(i).Point.X = triangles_less.Points(i).Point.X - minimumdistances * 2
                triangles_less.Points(i).Point.Y = triangles_less.Points(i).Point.Y - minimumdistances * 2

            Next

            ' Only the top-level call spawns the shifted runs. They get isrecalculated True, so
            ' they spawn nothing further, and counts 1 and 2 give them their own names and
            ' colours.
            If (isrecalculated = False) Then
                CreateSubwayAlignmentsNearAligment(triangles_less, p3, MindistanceFromAligment, MaxdistanceFromAligment, minimumdistances, SmoothingRadius, minimumTriangleDistanse, maximumtriagledistance, True, StartingLinelayerCost, 1)

                CreateSubwayAlignmentsNearAligment(triangles_more, p3, MindistanceFromAligment, MaxdistanceFromAligment, minimumdistances, SmoothingRadius, minimumTriangleDistanse, maximumtriagledistance, True, StartingLinelayerCost, 2)

            End If
            '=======================================================================================
            '=======================================================================================
        End Sub

        '===================================================================================================================
        '===================================================================================================================
        '===================================================================================================================
        Public Shared Function GenerateStationsForGivenLine(ByRef p3 As Project3D_Deep,
                                                            ByRef MidList As List(Of List(Of Double)),
                                                            ByRef startStation As Integer,
                                                            ByRef endStation As Integer,
                                                            ByRef mindistance As Double,
                                                            ByRef maxdistance As Double
                                                            ) As List(Of List(Of Integer))
            '[Generate some stations]=> [Maybet work on a withnew method that contains way stations with reccursion]=> [Old one might not be so promising]

            Dim pew As Integer = 0
            ' Paths are lists of option indices that begin at startStation. A path is closed by
            ' appending endStation followed by -1 as a marker, and only closed paths are returned,
            ' without the marker.
            Dim LastAdded As New List(Of List(Of Integer))
            Dim MidStationsforAligment As New List(Of List(Of Integer))
            Dim generatedAligment As New List(Of Integer)
            generatedAligment.Add(startStation)
            LastAdded.Add(generatedAligment)


            ' pew counts rounds. The loop runs at most 10 rounds and stops early when pew is set
            ' to -1 because no open path remains.
            While ((pew >= 0) And (pew < 10))

                pew += 1
                Dim CanContinueSeach As Boolean = False

                ' A path is open while its last element is not the -1 marker.
                For m0 = 0 To LastAdded.Count - 1

                    If LastAdded(m0)(LastAdded(m0).Count - 1) <> -1 Then
                        CanContinueSeach = True
                    End If

                Next

                If CanContinueSeach Then
                    For m0 = 0 To LastAdded.Count - 1

                        ' A path closes once its last station is strictly between mindistance and
                        ' maxdistance from the end. Example: with 500 and 1500, a last station
                        ' 1200 away closes the path, while one 1600 away leaves it open for
                        ' extension.
                        If LastAdded(m0)(LastAdded(m0).Count - 1) <> -1 Then
                            Dim DistanceBetweenStartandEnd As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(LastAdded(m0)(LastAdded(m0).Count - 1)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(endStation).ST(0).PointOfRef)
                            If ((DistanceBetweenStartandEnd > mindistance) And (DistanceBetweenStartandEnd < maxdistance)) Then
                                LastAdded(m0).Add(endStation)
                                LastAdded(m0).Add(-1)
                            End If
                        End If

                    Next


                    ' Only paths whose length equals pew are extended, so each round adds one
                    ' station to the paths grown in the previous round. The For bound is evaluated
                    ' once, so paths added during this round wait for the next one.
                    For m0 = 0 To LastAdded.Count - 1

                        If LastAdded(m0)(LastAdded(m0).Count - 1) >= 0 Then

                            Dim distancffromendnode As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(LastAdded(m0)(LastAdded(m0).Count - 1)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(endStation).ST(0).PointOfRef)

                            For mm0 = 0 To MidList.Count - 1

                                Dim nodeDIstancefromEND As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(MidList(mm0)(0)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(endStation).ST(0).PointOfRef)

                                ' A candidate must be closer to the end than the path's last
                                ' station and strictly between mindistance and maxdistance from
                                ' it. Example: last station 3000 from the end, candidate 2000 from
                                ' the end and 800 from the last station, with bounds 500 to 1500:
                                ' a new path is added.
                                If ((LastAdded(m0).Count = pew) And (distancffromendnode > nodeDIstancefromEND)) Then

                                    Dim dist1 As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(MidList(mm0)(0)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(LastAdded(m0)(LastAdded(m0).Count - 1)).ST(0).PointOfRef)

                                    If (dist1 > mindistance And (dist1 < maxdistance)) Then

                                        Dim d2nd5 As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(MidList(mm0)(0)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(LastAdded(m0)(LastAdded(m0).Count - 1)).ST(0).PointOfRef)
                                        Dim NewNodeList As New List(Of Integer)

                                        ' The longer path is a copy, so the original stays in
                                        ' LastAdded and can branch to other candidates.
                                        For mmm0 = 0 To LastAdded(m0).Count - 1
                                            NewNodeList.Add(LastAdded(m0)(mmm0))
                                        Next
                                        NewNodeList.Add(MidList(mm0)(0))
                                        Dim CheckForCopies As Boolean = False
                                        ' Compares the new path with existing paths of the same
                                        ' length. The GoTo leaves the scan at the first
                                        ' mismatching element with CheckForCopies False, so the
                                        ' path is skipped only if every same-length path reached
                                        ' matches it.
                                        For mmm3 = 0 To LastAdded.Count - 1

                                            If NewNodeList.Count - 1 = LastAdded(mmm3).Count - 1 Then

                                                CheckForCopies = True
                                                For mmm0 = 0 To NewNodeList.Count - 1

                                                    If NewNodeList(mmm0) <> LastAdded(mmm3)(mmm0) Then
                                                        CheckForCopies = False
                                                        GoTo enter_line7
                                                    End If

                                                Next


                                            End If
                                        Next

enter_line7:
                                        If Not CheckForCopies Then

                                            LastAdded.Add(NewNodeList)
                                        End If

                                    End If

                                End If

                            Next

                        End If

                    Next

                Else
                    ' No open path remains, so -1 ends the While condition on the next check.
                    pew = -1

                End If

            End While

            ' Closed paths end with -1; copying all but the last element returns, for example, [4,
            ' 9, 12, -1] as [4, 9, 12].
            For m5 = 0 To LastAdded.Count - 1

                If LastAdded(m5)(LastAdded(m5).Count - 1) = -1 Then
                    Dim NewNodeList As New List(Of Integer)
                    For m6 = 0 To LastAdded(m5).Count - 2
                        NewNodeList.Add(LastAdded(m5)(m6))
                    Next
                    MidStationsforAligment.Add(NewNodeList)
                End If
            Next

            ' The result is empty when no path closes within the 10 rounds.
            Return MidStationsforAligment
        End Function
        '===================================================================================================================
        '===================================================================================================================
        '===================================================================================================================


        Public Shared Sub generatestationsforaligment(ByRef Aligment As SubwayAlignment,
                                                      ByRef StartStation As StationPositionCandidate,
                                                      ByRef EndStation As StationPositionCandidate,
                                                      ByRef MidStations As List(Of StationPositionCandidate))
            ' Stations are appended in route order: the start in the default red, the mid stations
            ' in cyan, then the end in red.
            AddStationToAligment(Aligment, StartStation)
            For i = 0 To MidStations.Count - 1

                AddStationToAligment(Aligment, MidStations(i), Color.Cyan)

            Next
            AddStationToAligment(Aligment, EndStation)
        End Sub
        Public Shared Sub AddStationToAligment(ByRef Aligment As SubwayAlignment, ByRef Station As StationPositionCandidate, Optional c As Color = Nothing)

            ' An omitted colour arrives as the default Color value and becomes red; a caller
            ' passing that default explicitly also gets red.
            If c = Nothing Then
                c = Color.Red
            End If

            ' Only the candidate's first template is added. For candidates built from the filtered
            ' rows, that template is the orientation chosen by angle.
            Dim newstation As New StationTemplate
            newstation = Station.ST(0).Clone
            newstation.MyColor = c
            Aligment.Stations.Add(newstation)


        End Sub
    End Class

End Module
