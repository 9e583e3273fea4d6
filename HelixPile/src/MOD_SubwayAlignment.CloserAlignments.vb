' Adjusts which candidate station options a subway line uses and rebuilds its polyline around the
' chosen stations. GenerateStationsForGivenLine2, CreateCloserAligment and CreateCloserAligment2
' pick intermediate stations between a start and an end, using distance bands and heading checks.
' CalculateForStations tries swapping each interior station for nearby options. Each trial is
' rebuilt by recreateAligment and scored by FastcalculateCost, and a cheaper trial is kept. The
' methods share p3.SubwayOptimizer.StationOptions: column 0 of each MidList or AligmentMid row is
' an index into it, and distances use the reference point of each option's ST(0).
Imports HelixPile.MOD_TunnelAlignment
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_RC_Column
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_RC_Beam
Imports HelixPile.MOD_SubwayAlignmentOptimization


Partial Module MOD_SubwayAlignment

    Partial Public Class SubwayOptionNodes

        ''' <summary>
        ''' Greedily chains candidate stations from startStation toward endStation. Each round adds
        ''' the MidList station that is nearer the end than the last pick and whose gap from it
        ''' falls in [mindistance, maxdistance), preferring the gap nearest the middle of that band.
        ''' The result holds MidList row positions, not station option indices. It is filled only
        ''' when the last pick lands within the band of endStation. A dead end, 15 rounds without
        ''' arriving, or a start already within the band all return an empty list.
        ''' </summary>
        Public Shared Function GenerateStationsForGivenLine2(ByRef p3 As Project3D_Deep, ByRef MidList As List(Of List(Of Double)), ByRef startStation As Integer, ByRef endStation As Integer, ByRef mindistance As Double, ByRef maxdistance As Double) As List(Of Integer)
            Dim count As Integer = 0
            Dim Nodelist As New List(Of Integer)
            Dim tempMidList As New List(Of List(Of Double))
            Dim GoodIndex As New List(Of Integer)
            Dim temponeindex As New List(Of Integer)
            Dim Tenpstation As New List(Of Double)

            ' Tenpstation holds the round's best pick as [station option index, score, MidList
            ' row]. A -1 in slot 0 means nothing has been picked yet. Slot 1 starts as a ceiling
            ' that any in-band gap scores under, for positive distances.
            Tenpstation.Add(-1)
            Tenpstation.Add(maxdistance * 30 + 500)
            Tenpstation.Add(-1)


            temponeindex.Add(startStation)
            Nodelist.Add(startStation)
            Dim distancefromEndstation As Double
            ' Target gap between consecutive stations; e.g. mindistance 500 and maxdistance 1000
            ' give 750.
            Dim idealdistance As Double = (mindistance + maxdistance) / 2
            ' count doubles as the stop flag: setting it to -1 ends the loop, otherwise at most 15
            ' stations are added.
            While count >= 0 And count < 15
                count += 1
                For C = 0 To Nodelist.Count - 1
                    Dim i = Nodelist(C)
                Next
                distancefromEndstation = Node_Distance(p3.SubwayOptimizer.StationOptions(Nodelist(Nodelist.Count - 1)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(endStation).ST(0).PointOfRef)
                ' Arrival test: once the newest station is within the band of endStation, the
                ' chain is complete and its stored picks are copied out.
                If distancefromEndstation >= mindistance And distancefromEndstation < maxdistance Then
                    count = -1
                    For i2 = 0 To tempMidList.Count - 1
                        ' Slot 2 of each stored pick is the MidList row, so callers receive row
                        ' positions converted from Double to Integer.
                        GoodIndex.Add(tempMidList(i2)(2))
                    Next
                Else
                    For i = 0 To MidList.Count - 1
                        Dim tempdistancefromEndstation As Double = Node_Distance(p3.SubwayOptimizer.StationOptions(MidList(i)(0)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(endStation).ST(0).PointOfRef)
                        Dim distancefromlastNodelist = Node_Distance(p3.SubwayOptimizer.StationOptions(Nodelist(Nodelist.Count - 1)).ST(0).PointOfRef, p3.SubwayOptimizer.StationOptions(MidList(i)(0)).ST(0).PointOfRef)
                        ' Only candidates strictly closer to endStation than the current last
                        ' station qualify, so each pick moves nearer the end and no station can be
                        ' picked twice.
                        If distancefromEndstation > tempdistancefromEndstation Then
                            If distancefromlastNodelist >= mindistance And distancefromlastNodelist < maxdistance Then
                                ' Score is the gap's deviation from the ideal; with ideal 750, a
                                ' candidate 700 away scores 50 and beats one 900 away scoring 150.
                                ' Ties keep the earlier MidList row because the test is strict.
                                If Math.Abs(Math.Abs(distancefromlastNodelist) - System.Math.Abs(idealdistance)) < Tenpstation(1) Then
                                    Tenpstation(0) = MidList(i)(0)
                                    Tenpstation(1) = Math.Abs(Math.Abs(distancefromlastNodelist) - Math.Abs(idealdistance))
                                    Tenpstation(2) = i
                                End If
                            End If
                        End If
                    Next
                    ' No candidate passed every filter, so the chain is stuck and the loop ends
                    ' without filling GoodIndex.
                    If Tenpstation(0) = -1 Then
                        count = -1
                    Else
                        ' The pick is stored and appended to Nodelist, whose last entry is the
                        ' station the next round measures from.
                        Dim tempoonestation As New List(Of Double)
                        tempoonestation.Add(Tenpstation(0))
                        tempoonestation.Add(Tenpstation(1))
                        tempoonestation.Add(Tenpstation(2))
                        tempMidList.Add(tempoonestation)
                        Nodelist.Add(Tenpstation(0))
                        ' Reset for the next round; the new ceiling of maxdistance * 5 still
                        ' exceeds any in-band score for positive distances.
                        Tenpstation(0) = -1
                        Tenpstation(1) = maxdistance * 5
                        Tenpstation(2) = -1
                    End If
                End If
            End While
            Return GoodIndex
        End Function

        ''' <summary>
        ''' Compares two candidates by the distance between their ST(0) reference points. It returns
        ''' 0 when they are at least Distance apart. Otherwise it returns 1 when AngleDif1 has the
        ''' smaller magnitude, and 2 otherwise, ties included.
        ''' </summary>
        Public Shared Function ClearCloseStations(ByRef StationIndex1 As MOD_SubwayAlignmentOptimization.StationPositionCandidate, ByRef StationIndex2 As MOD_SubwayAlignmentOptimization.StationPositionCandidate, ByRef AngleDif1 As Double, ByRef AngleDif2 As Double, ByRef Distance As Double) As Integer
            If Math.Abs(Node_Distance(StationIndex1.ST(0).PointOfRef, StationIndex2.ST(0).PointOfRef)) < Distance Then
                If Math.Abs(AngleDif1) < Math.Abs(AngleDif2) Then
                    ClearCloseStations = 1
                Else
                    ClearCloseStations = 2
                End If
            Else
                ClearCloseStations = 0
            End If
        End Function

        ''' <summary>
        ''' Picks the next station from StartIndex toward EndIndex and returns a two-item code list.
        ''' It gives [EndIndex, 1] when the end lies strictly inside the distance band from the
        ''' start. It gives [station, 0] for the first AligmentMid row passing the distance and
        ''' heading tests below. It gives [StartIndex, 2] when no row passes.
        ''' </summary>
        Public Shared Function CreateCloserAligment(ByRef p3 As Project3D_Deep, ByRef StartIndex As Integer, ByRef EndIndex As Integer, ByRef AligmentMid As List(Of List(Of Double)), ByRef ExeptionList As List(Of Integer), Optional ByVal MindistanceFromStation As Double = 500, Optional ByVal MaxdistanceFromStation As Double = 1000)
            Dim StartLine As New SubwayAlignment
            Dim Oneitem As New AlignmentNode
            Dim deleted = False

            Dim startst = p3.SubwayOptimizer.StationOptions(StartIndex)
            Dim endst = p3.SubwayOptimizer.StationOptions(EndIndex)
            Dim startangle As New List(Of Double)
            ' One heading per entry of the start option, measured from its in point to its out
            ' point; a candidate must match at least one of them.
            For i = 0 To startst.ST.Count - 1
                startangle.Add(FindAnglefromX(startst.PT_IN(i), startst.PT_OUT(i)))
            Next


            Dim startsenddistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, endst.ST(0).PointOfRef))
            Dim TempGoodStationList As New List(Of Integer)
            ' Both bounds are strict, so with the defaults a gap of exactly 500 or 1000 is not a
            ' direct connection.
            If System.Math.Abs(startsenddistance) > MindistanceFromStation And System.Math.Abs(startsenddistance) < MaxdistanceFromStation Then
                'If we can the end point is valid, then we will finish with only start-end as a connection
                TempGoodStationList.Add(EndIndex)
                TempGoodStationList.Add(1)
                Return TempGoodStationList
            End If


            For i = 0 To AligmentMid.Count - 1
                If AligmentMid(i)(0) <> StartIndex Then
                    Dim station1 = p3.SubwayOptimizer.StationOptions(AligmentMid(i)(0))
                    Dim station2Startstationdistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, station1.ST(0).PointOfRef))
                    ' The candidate must lie in the same open band from the start and be nearer
                    ' the end than the start is, so each step makes progress.
                    If station2Startstationdistance > MindistanceFromStation And station2Startstationdistance < MaxdistanceFromStation Then
                        Dim startenddistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, endst.ST(0).PointOfRef))
                        Dim stay2enddistance As Double = System.Math.Abs(Node_Distance(station1.ST(0).PointOfRef, endst.ST(0).PointOfRef))
                        If stay2enddistance < startenddistance Then
                            Dim nextstation1 As New List(Of Double)
                            For i2 = 0 To station1.ST.Count - 1
                                nextstation1.Add(FindAnglefromX(station1.PT_IN(i2), station1.PT_OUT(i2)))
                            Next
                            For Each AD1 In startangle
                                For Each AD2 In nextstation1
                                    ' Two tests, each through AnglesWithinSelected with a PI/12
                                    ' (15 degree) tolerance. A candidate heading is compared with
                                    ' a start heading, and the bearing from start to candidate is
                                    ' compared with that same start heading.
                                    If AnglesWithinSelected(AD1, AD2, Math.PI / 12) = True Then
                                        ''This check will ensure that the first line will have the right direction ( parallel to the current line)
                                        Dim AngleofStation12 As Double = FindAnglefromX(startst.ST(0).PointOfRef, station1.ST(0).PointOfRef)
                                        If AnglesWithinSelected(AD1, AngleofStation12, Math.PI / 12) = True Then

                                            TempGoodStationList.Add(AligmentMid(i)(0))
                                            TempGoodStationList.Add(0)
                                            ' First match wins, so the order of AligmentMid sets
                                            ' the priority among candidates.
                                            Return TempGoodStationList
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            Next


            If deleted = True Then
                ''Else not create a new line
                TempGoodStationList.Add(StartIndex)
                TempGoodStationList.Add(3)

            End If
            ' Code 2 hands back StartIndex itself when no row passed.
            TempGoodStationList.Add(StartIndex)
            TempGoodStationList.Add(2)
            Return TempGoodStationList


        End Function
        ''' <summary>
        ''' Uses the same return codes and tests as CreateCloserAligment, but with a wider PI/8
        ''' (22.5 degree) tolerance. It scans every row instead of stopping at the first match. A
        ''' match replaces the result with [station, 0, distance from start rounded by CInt, column
        ''' 3 of the row], so matching rows need at least four columns.
        ''' </summary>
        Public Shared Function CreateCloserAligment2(ByRef p3 As Project3D_Deep, ByRef StartIndex As Integer, ByRef EndIndex As Integer, ByRef AligmentMid As List(Of List(Of Double)), ByRef ExeptionList As List(Of Integer), Optional ByVal MindistanceFromStation As Double = 500, Optional ByVal MaxdistanceFromStation As Double = 1000)
            Dim StartLine As New SubwayAlignment
            Dim Oneitem As New AlignmentNode
            ' FoundCloser gates which rows may match. It is open at the start and closed after
            ' each match. A later row whose column 3 is not above the stored value reopens it, and
            ' it then stays open for the following rows until the next match.
            Dim FoundCloser As Boolean = True
            Dim deleted = False

            Dim startst = p3.SubwayOptimizer.StationOptions(StartIndex)
            Dim endst = p3.SubwayOptimizer.StationOptions(EndIndex)
            Dim startangle As New List(Of Double)
            For i = 0 To startst.ST.Count - 1
                startangle.Add(FindAnglefromX(startst.PT_IN(i), startst.PT_OUT(i)))
            Next


            Dim startsenddistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, endst.ST(0).PointOfRef))
            Dim TempGoodStationList As New List(Of Integer)
            If System.Math.Abs(startsenddistance) > MindistanceFromStation And System.Math.Abs(startsenddistance) < MaxdistanceFromStation Then
                'If we can the end point is valid, then we will finish with only start-end as a connection
                TempGoodStationList.Add(EndIndex)
                TempGoodStationList.Add(1)
                Return TempGoodStationList
            End If


            For i = 0 To AligmentMid.Count - 1
                If AligmentMid(i)(0) <> StartIndex Then
                    Dim station1 = p3.SubwayOptimizer.StationOptions(AligmentMid(i)(0))
                    Dim station2Startstationdistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, station1.ST(0).PointOfRef))
                    If TempGoodStationList.Count > 0 Then
                        ' Index 3 exists here because the list is non-empty only after a match,
                        ' which always writes four items. The stored value is column 3 rounded to
                        ' Integer.
                        If AligmentMid(i)(3) <= TempGoodStationList(3) Then
                            FoundCloser = True
                        End If
                    End If
                    If station2Startstationdistance > MindistanceFromStation And station2Startstationdistance < MaxdistanceFromStation And FoundCloser = True Then
                        Dim startenddistance As Double = System.Math.Abs(Node_Distance(startst.ST(0).PointOfRef, endst.ST(0).PointOfRef))
                        Dim stay2enddistance As Double = System.Math.Abs(Node_Distance(station1.ST(0).PointOfRef, endst.ST(0).PointOfRef))
                        If stay2enddistance < startenddistance Then
                            Dim nextstation1 As New List(Of Double)
                            For i2 = 0 To station1.ST.Count - 1
                                nextstation1.Add(FindAnglefromX(station1.PT_IN(i2), station1.PT_OUT(i2)))
                            Next
                            For Each AD1 In startangle
                                For Each AD2 In nextstation1
                                    If AnglesWithinSelected(AD1, AD2, 0.125 * Math.PI) = True Then
                                        ''This check will ensure that the first line will have the right direction ( parallel to the current line)
                                        Dim AngleofStation12 As Double = FindAnglefromX(startst.ST(0).PointOfRef, station1.ST(0).PointOfRef)
                                        If AnglesWithinSelected(AD1, AngleofStation12, 0.125 * Math.PI) = True Then

                                            ' Clearing first keeps only the latest match. A
                                            ' station matched through several heading pairs just
                                            ' rewrites the same four values.
                                            TempGoodStationList.Clear()
                                            TempGoodStationList.Add(AligmentMid(i)(0))
                                            TempGoodStationList.Add(0)
                                            TempGoodStationList.Add(CInt(station2Startstationdistance))
                                            TempGoodStationList.Add(AligmentMid(i)(3))
                                            FoundCloser = False
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            Next


            ' Any match returns the four-item list; the two-item fallback below is reached only
            ' when no row matched.
            If TempGoodStationList.Count > 0 Then Return TempGoodStationList
            If deleted = True Then
                ''Else not create a new line
                TempGoodStationList.Add(StartIndex)
                TempGoodStationList.Add(3)

            End If
            TempGoodStationList.Add(StartIndex)
            TempGoodStationList.Add(2)
            Return TempGoodStationList


        End Function


        ''' <summary>
        ''' Local search over interior stations. For each station j, MidList options lying between
        ''' neighbours j-1 and j+1 are split into two lists by which neighbour they are nearer. Each
        ''' option is tried in place of station j on a rebuilt line, and any trial with a smaller
        ''' absolute cost replaces subwayaligment and cost, both passed back by reference. Accepted
        ''' swaps carry over, so later trials and later stations are tested against the improved
        ''' line.
        ''' </summary>
        Public Shared Sub CalculateForStations(ByRef Subwayopt As SubwayPositionOptimization, ByRef subwayaligment As MOD_SubwayAlignment.SubwayAlignment, ByRef MidList As List(Of List(Of Double)), ByRef p3 As Project3D_Deep, ByRef mindistance As Double, ByRef maxdistance As Double,
                                              ByRef cost As Double, ByRef basicSubwayLine As MOD_SubwayAlignment.SubwayAlignment, ByRef MaxWidthLength As Double)

            ' A zero starting cost stops the run with a message box before any trial.
            If cost = 0 Then
                MsgBox("The calculations can't proceed if you wont add the right options to your line")
                Exit Sub
            End If
            ' The first and last stations stay fixed; with fewer than three stations nothing is
            ' tried.
            For j As Integer = 1 To subwayaligment.Stations.Count - 2
                Dim LeftGoodStations As New List(Of List(Of Double))
                Dim RightGoodStations As New List(Of List(Of Double))
                Const consider As Integer = 1
                Dim StartStationNode = subwayaligment.Stations(j - consider).PointOfRef
                Dim EndStationNode = subwayaligment.Stations(j + consider).PointOfRef
                Dim startenddistance = Node_Distance(StartStationNode, EndStationNode)
                For i As Integer = 0 To MidList.Count - 1
                    Dim tempnode = p3.SubwayOptimizer.StationOptions(MidList(i)(0)).ST(0).PointOfRef.Clone
                    ' Options within 200 of the current station are skipped. A kept option must
                    ' also be nearer each neighbour than the neighbours are to each other.
                    If Node_Distance(tempnode, subwayaligment.Stations(j).PointOfRef) > 200 Then
                        Dim startmiddistance = Node_Distance(tempnode, StartStationNode)
                        Dim endmiddistance = Node_Distance(tempnode, EndStationNode)
                        If startmiddistance < startenddistance And endmiddistance < startenddistance Then
                            ' Example: neighbours 1000 apart, an option 700 from j-1 and 400 from
                            ' j+1, band 300 to 800. It is nearer the end, and 700 < 800 and 400 >
                            ' 300, so it joins LeftGoodStations with 400 in column 3.
                            If startmiddistance > endmiddistance Then
                                If startmiddistance < maxdistance And endmiddistance > mindistance Then
                                    ' Row layout for both lists: [option index, ST index inside
                                    ' that option (MidList column 2), station slot j, distance to
                                    ' nearer neighbour, distance to farther neighbour].
                                    Dim newstationlist As New List(Of Double)
                                    newstationlist.Add(MidList(i)(0))
                                    newstationlist.Add(MidList(i)(2))
                                    newstationlist.Add(j)
                                    newstationlist.Add(endmiddistance)
                                    newstationlist.Add(startmiddistance)
                                    LeftGoodStations.Add(newstationlist)
                                End If
                            Else
                                ' Equal distances fail both branches, so an option exactly midway
                                ' between the neighbours is dropped.
                                If endmiddistance > startmiddistance And endmiddistance < maxdistance And startmiddistance > mindistance Then
                                    Dim newstationlist As New List(Of Double)
                                    newstationlist.Add(MidList(i)(0))
                                    newstationlist.Add(MidList(i)(2))
                                    newstationlist.Add(j)
                                    newstationlist.Add(startmiddistance)
                                    newstationlist.Add(endmiddistance)
                                    RightGoodStations.Add(newstationlist)
                                End If
                            End If
                        End If
                        ' Exchange sort ascending by column 3, so options closest to a neighbour
                        ' are tried first. It reruns for each option past the 200 check, leaving
                        ' both lists sorted before use.
                        For t1 As Integer = 0 To RightGoodStations.Count - 1
                            For t2 As Integer = t1 To RightGoodStations.Count - 1
                                If RightGoodStations(t1)(3) > RightGoodStations(t2)(3) Then
                                    ' The row is copied before the swap so slot t2 receives the
                                    ' old t1 values.
                                    Dim templist As New List(Of Double)
                                    templist.Add(RightGoodStations(t1)(0))
                                    templist.Add(RightGoodStations(t1)(1))
                                    templist.Add(RightGoodStations(t1)(2))
                                    templist.Add(RightGoodStations(t1)(3))
                                    templist.Add(RightGoodStations(t1)(4))
                                    RightGoodStations(t1) = RightGoodStations(t2)
                                    RightGoodStations(t2) = templist
                                End If
                            Next
                        Next
                        For t1 As Integer = 0 To LeftGoodStations.Count - 1
                            For t2 As Integer = t1 To LeftGoodStations.Count - 1
                                If LeftGoodStations(t1)(3) > LeftGoodStations(t2)(3) Then
                                    Dim templist As New List(Of Double)
                                    templist.Add(LeftGoodStations(t1)(0))
                                    templist.Add(LeftGoodStations(t1)(1))
                                    templist.Add(LeftGoodStations(t1)(2))
                                    templist.Add(LeftGoodStations(t1)(3))
                                    templist.Add(LeftGoodStations(t1)(4))
                                    LeftGoodStations(t1) = LeftGoodStations(t2)
                                    LeftGoodStations(t2) = templist
                                End If
                            Next
                        Next
                    End If
                Next
                Dim LeftCostlist As New List(Of Double)
                Dim RightCostList As New List(Of Double)
                If LeftGoodStations.Count > 0 Then
                    For Each one In LeftGoodStations
                        ' The trial takes the current best stations but the points of
                        ' basicSubwayLine, so every rebuild starts from the base polyline rather
                        ' than from an earlier trial's geometry.
                        Dim Affected = subwayaligment.Clone(True)
                        Dim basict = basicSubwayLine.Clone(True)
                        Affected.Points = basict.Points
                        ' Station j becomes a copy of the chosen ST entry of the option; the
                        ' points are then rebuilt around all stations and the line is scored.
                        Affected.Stations(one(2)) = p3.SubwayOptimizer.StationOptions(one(0)).ST(one(1)).Clone
                        recreateAligment(p3, Affected, MaxWidthLength)
                        Dim tempcost = FastcalculateCost(Affected, Subwayopt, p3)
                        ' Costs are compared by magnitude; ties keep the current line.
                        If Math.Abs(tempcost) < Math.Abs(cost) Then
                            subwayaligment = Affected
                            cost = tempcost
                        End If
                    Next
                End If
                If RightGoodStations.Count > 0 Then
                    For Each one In RightGoodStations
                        Dim Affected = subwayaligment.Clone(True)
                        Dim basict = basicSubwayLine.Clone(True)
                        Affected.Points = basict.Points
                        Affected.Stations(one(2)) = p3.SubwayOptimizer.StationOptions(one(0)).ST(one(1)).Clone
                        recreateAligment(p3, Affected, MaxWidthLength)
                        Dim tempcost = FastcalculateCost(Affected, Subwayopt, p3)
                        If Math.Abs(tempcost) < Math.Abs(cost) Then
                            subwayaligment = Affected
                            cost = tempcost
                        End If
                    Next
                End If

            Next
        End Sub
        ''' <summary>
        ''' Collects into CustomList the BiggerMidList rows whose column 0 station index appears in
        ''' no MidList row; repeated rows in BiggerMidList are all kept.
        ''' </summary>
        Public Shared Function GetNewBranches(ByRef subwayaligment As SubwayAlignment, ByRef p3 As Project3D_Deep, ByRef MidList As List(Of List(Of Double)), ByRef BiggerMidList As List(Of List(Of Double)), ByRef middistance As Double)
            Dim CustomList As New List(Of List(Of Double))
            For i = 0 To BiggerMidList.Count - 1
                Dim ok = True
                For m = 0 To MidList.Count - 1
                    If BiggerMidList(i)(0) = MidList(m)(0) Then
                        ok = False
                    End If
                Next
                If ok = True Then CustomList.Add(BiggerMidList(i))
            Next


        End Function
        ''' <summary>
        ''' Smooths with the given radius (default 400) through
        ''' FRM_RadiusAnalysis.CalculateAllAnglesCalled, copying only the points back. When that
        ''' call returns Nothing, the caller's variable becomes Nothing, because the parameter is
        ''' ByRef.
        ''' </summary>
        Public Shared Sub smoothAligment(ByRef subwayaligment As SubwayAlignment, Optional ByVal Smoothingradius As Double = 4 * 100)

            Dim tempAligment As MOD_SubwayAlignment.SubwayAlignment = FRM_RadiusAnalysis.CalculateAllAnglesCalled(Smoothingradius, subwayaligment)
            If tempAligment IsNot Nothing Then
                subwayaligment.Points = tempAligment.Points
            Else
                subwayaligment = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Cost used by CalculateForStations, delegating to
        ''' SubwayOptimizeCalculator.ReturnWeightedCost with both trailing flags set to True.
        ''' </summary>
        Public Shared Function FastcalculateCost(ByRef subwayaligment As SubwayAlignment, ByRef Subwayopt As SubwayPositionOptimization, ByRef p3 As Project3D_Deep) As Double
            Return SubwayOptimizeCalculator.ReturnWeightedCost(Subwayopt, subwayaligment, p3, True, True)
        End Function

        ''' <summary>
        ''' Rebuilds subwayaligment.Points so the polyline passes through each station's in and out
        ''' points. The station points are ordered into a chain and inserted after the segments they
        ''' fall within. Existing points near a consecutive pair of station points are dropped, and
        ''' near-duplicates are merged. At least three station points are needed, since the first
        ''' ordering step reads PTLIST(2).
        ''' </summary>
        Public Shared Sub recreateAligment(ByRef p3 As Project3D_Deep, ByRef subwayaligment As SubwayAlignment, ByRef errorDist As Double)
            Dim PTLIST As New List(Of MOD_RC_Slab.Node3D)
            Dim AddedPoints As New List(Of Integer)
            Dim AddedNodesIndex As New List(Of Integer)
            Dim AddedNodes As New List(Of AlignmentNode)
            Dim OrderNodes As New List(Of Boolean)
            Dim AddedOrderNodes As New List(Of AlignmentNode)
            Dim tempsubway As SubwayAlignment = subwayaligment.Clone(True)
            tempsubway.Points.Clear()

            For Each i In subwayaligment.Stations

                ' ReturnPtIN_PTOUT fills PTLIST from each station's points; the ordering below
                ' treats them as consecutive pairs.
                ReturnPtIN_PTOUT(i.Points, PTLIST)
            Next
            Dim OrderPoints As New List(Of MOD_RC_Slab.Node3D)

            ' The first pair keeps its order when its own gap is shorter than the gap from its
            ' second point to the third point; otherwise it is reversed.
            If Node_Distance(PTLIST(0), PTLIST(1)) < Node_Distance(PTLIST(1), PTLIST(2)) Then
                OrderPoints.Add(PTLIST(0))
                OrderPoints.Add(PTLIST(1))
            Else
                OrderPoints.Add(PTLIST(1).Clone)
                OrderPoints.Add(PTLIST(0).Clone)
            End If
            ' Assigning i1 += 1 inside the For advances the counter, so the loop steps through
            ' pairs (2,3), (4,5) and so on. Each pair is ordered so the point nearer the last
            ' placed point comes first. The bound Count - 2 keeps i1 + 1 in range.
            For i1 = 2 To PTLIST.Count - 2
                If Node_Distance(OrderPoints(OrderPoints.Count - 1), PTLIST(i1)) < Node_Distance(OrderPoints(OrderPoints.Count - 1), PTLIST(i1 + 1)) Then

                    OrderPoints.Add(PTLIST(i1).Clone)
                    OrderPoints.Add(PTLIST(i1 + 1).Clone)
                    i1 += 1
                Else
                    OrderPoints.Add(PTLIST(i1 + 1).Clone)
                    OrderPoints.Add(PTLIST(i1).Clone)
                    i1 += 1
                End If

            Next
            PTLIST = OrderPoints

            ' A station point is matched to segment (i1-1, i1) when it is nearer both ends than
            ' their gap; e.g. ends 100 apart and a point 40 and 70 away qualifies. AddedPoints and
            ' AddedNodesIndex grow together, pairing the segment start with the station point.
            For i1 = 1 To subwayaligment.Points.Count - 1
                For i = 0 To PTLIST.Count - 1
                    Dim previousPoint As MOD_RC_Slab.Node3D = subwayaligment.Points(i1 - 1).Point
                    Dim currentPoint As MOD_RC_Slab.Node3D = subwayaligment.Points(i1).Point
                    Dim stationPoint As MOD_RC_Slab.Node3D = PTLIST(i)
                    If Node_Distance(stationPoint, previousPoint) < Node_Distance(currentPoint, previousPoint) And Node_Distance(stationPoint, currentPoint) < Node_Distance(currentPoint, previousPoint) Then
                        AddedPoints.Add(i1 - 1)
                        AddedNodesIndex.Add(i)
                    End If
                Next
            Next
            If AddedNodesIndex.Count < AddedPoints.Count Then
                AddedNodesIndex.Add(AddedPoints(AddedPoints.Count - 2))
                AddedNodesIndex.Add(AddedPoints(AddedPoints.Count - 1))
            End If
            ' An existing point is marked for removal when it is within errorDist of both points
            ' of any consecutive pair in the ordered station chain.
            For i1 = 0 To subwayaligment.Points.Count - 1
                OrderNodes.Add(True)
                For i As Integer = 1 To PTLIST.Count - 1
                    If Math.Abs(Node_Distance(subwayaligment.Points(i1).Point, PTLIST(i))) < errorDist And Math.Abs(Node_Distance(subwayaligment.Points(i1).Point, PTLIST(i - 1))) < errorDist Then
                        OrderNodes(OrderNodes.Count - 1) = False
                    End If
                Next
            Next

            ' Each kept point is followed by the station points matched to the segment it starts,
            ' in ascending chain order; inserted nodes get Shape 0.
            For i5 = 0 To subwayaligment.Points.Count - 1
                If OrderNodes(i5) = True Then

                    AddedNodes.Add(subwayaligment.Points(i5).Clone)
                End If
                For i3 = 0 To AddedPoints.Count - 1
                    If AddedPoints(i3) = i5 Then
                        Dim onea As New AlignmentNode
                        onea.Shape = 0
                        onea.Point = OrderPoints(AddedNodesIndex(i3))
                        AddedNodes.Add(onea.Clone)
                    End If
                Next
            Next
            ' A node is kept only if it lies at least 0.9 * errorDist from the nodes kept so far;
            ' with errorDist 10, anything closer than 9 counts as a duplicate. The kept node whose
            ' position equals i3 is not compared.
            For i3 = 0 To AddedNodes.Count - 1
                Dim thereisanothersame As Boolean = True
                For i4 = 0 To AddedOrderNodes.Count - 1
                    If i3 <> i4 Then
                        If Node_Distance(AddedNodes(i3).Point, AddedOrderNodes(i4).Point) < 9 * errorDist / 10 Then
                            thereisanothersame = False
                        End If
                    End If
                Next
                If thereisanothersame = True Then AddedOrderNodes.Add(AddedNodes(i3))
            Next
            ' The whole point list is replaced; the stations themselves are not changed here.
            subwayaligment.Points = AddedOrderNodes
        End Sub
    End Class

End Module
