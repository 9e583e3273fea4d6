''' <summary>
''' Turns each TrainTrackLoad into ground loads for a wall design section: line loads at the track
''' positions, ballast strips along the embankment base, or train forces spread down to the ground
''' surface as strips. The same build steps are repeated for several consumers: staged wall analysis
''' through Calculate_LineSurcharge and Calculate_StripSurcharge, FEM load lists, point results from
''' DeepCalculatorSimple, support and soil reinforcement lines, and plain returned lists. In the
''' wall path, CalculateTrainTrackLoads hands each load to CalculateTrainTrackLoad, which tests the
''' stage flag, picks factors and distribution options from the load types, then calls the track and
''' embankment builders. Each builder first gathers index-aligned lists of track x, elevation and
''' force.
''' </summary>
Module MOD_TrainLoadCalculator
    ''' <summary>
    ''' The class has no fields and every member is Shared, so each call depends only on its
    ''' arguments and on the routines it calls. Most arguments are ByRef and passed on unchanged,
    ''' which lets a callee replace the caller's object and not only change it.
    ''' </summary>
    Public Class TrainLoadCalculator

        ''' <summary>
        ''' Processes each track load in list order for stage MyN and wall Windex. An empty list
        ''' leaves every output untouched.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackLoads(ByRef T As List(Of TrainTrackLoad), MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            If T.Count = 0 Then
                Exit Sub
            End If
            ' Every load receives the same ByRef arguments, so whatever one call changes in MyW,
            ' MyST, EchoString and the rest is what the next load starts from.
            For i = 0 To T.Count - 1
                CalculateTrainTrackLoad(T(i), MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, OptRecordXML, MyXML, MyB, MySoils, MyWinst, MyWsec, MyScratch, P3)
            Next
        End Sub

        ''' <summary>
        ''' A track load can add two independent parts for one stage and wall: the train forces on
        ''' the tracks and the ballast weight of the embankment. Each part has its own wall test,
        ''' its own factor and its own distribution option, chosen from TrainLoadType and
        ''' EmbankmentLoadType.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackLoad(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' TrackIsAtWall starts False by the VB default for Boolean locals, so a load whose
            ' trains give no track position over the wall skips the track part entirely.
            Dim TrackIsAtWall As Boolean
            Dim MyTrainIsOverWall As Boolean
            ' A stage number past the end of IsActive reuses the last flag. Example: IsActive
            ' holds stages 0 to 2 and MyN = 5, so N = 2.
            Dim N As Integer = Math.Min(MyN, T.IsActive.Count - 1)
            ' When the load is off for this stage, neither the track part nor the embankment part
            ' is built.
            If Not T.IsActive(N) Then 'Iskljuceno opterecenje
                Exit Sub
            End If
            Dim trainType As Integer
            ' A track counts when any position of any train lies over this wall. The flag is only
            ' ever set to True, so one match is enough. Exit For leaves only the inner loop.
            For Each Tr In T.Trains
                ' Positions are requested with T.x as the reference, and every position of every
                ' train is tested against the wall, not only the first one.
                Dim L As List(Of Double) = Tr.GetListOfTrackPositions(T.x)
                For Each Xtrack In L
                    ' ListOfWallsAtX is asked with 0 as its second argument, here and everywhere
                    ' else in this module, and the test only asks whether Windex is among the
                    ' walls it returns.
                    If DS.ListOfWallsAtX(Xtrack, 0).Contains(Windex) Then
                        TrackIsAtWall = True
                        Exit For
                    End If
                Next
            Next
            ' The track part is built only when some track position lies over the wall; the
            ' embankment test below runs either way, whatever this result was.
            If TrackIsAtWall Then
                'razdvoji obzirom na tip treni
                Dim LFMAX As Double = 1.0
                trainType = 0
                ' LFMAX multiplies every track force Pz. Types 0 and 3 double it, and type 3 also
                ' scales it by LoadFactorArema. Types 1, 2 and any other value keep 1.0; types 2
                ' and other values only change the distribution option. Example: F = 100, type 3,
                ' LoadFactorArema = 1.2 gives Pz = 240.
                Select Case T.TrainLoadType
                    Case 0 'udarni koeficijent
                        LFMAX = 2.0
                    Case 1 'za google
                        LFMAX = 1.0
                    Case 2 'moving
                        trainType = 2
                    Case 3 'arema
                        LFMAX = 2.0 * T.LoadFactorArema
                    Case Else 'koristi sve iz Dsa za taj slucaj
                        trainType = DS.OptUseDistributionSurchargeApproachLEM
                End Select

                ' The track part always gets False for UseRigidityEquationsB, and LFMAX arrives in
                ' the LF_ADDITIONAL slot, so the factor chosen above is the one multiplied into
                ' every track force Pz.
                CalculateTrainTrackStageLoads(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, MyWsec, LFMAX, MyScratch, P3)
            End If

            'embankment load maybe
            If T.HasEmbankment Then
                ' The embankment is matched to the wall by the load's reference x T.x, not by the
                ' track positions tested above. It can therefore apply when no track lies over
                ' this wall, and the other way round.
                If DS.ListOfWallsAtX(T.x, 0).Contains(Windex) Then
                    ' This factor multiplies only the ballast weight of the embankment strips,
                    ' never the train forces, which were factored separately above.
                    Dim LF_ADDITIONAL As Double = 1.0
                    ' trainType still holds the track part's option at this point. Resetting it to
                    ' 0 keeps embankment types 2 and 3, which set no option of their own, from
                    ' inheriting the track value.
                    trainType = 0
                    ' Embankment types work as follows. Type 3 doubles the ballast weight. Types 0
                    ' and 1 select distribution options 2 and 3. Type 2 keeps factor 1.0 and
                    ' option 0. Any other value takes the option from the design section.
                    Select Case T.EmbankmentLoadType
                        Case 3
                            LF_ADDITIONAL = 2.0
                        Case 0
                            trainType = 2
                        Case 1
                            trainType = 3
                        Case 2

                        Case Else 'koristi sve iz Dsa za taj slucaj
                            trainType = DS.OptUseDistributionSurchargeApproachLEM
                    End Select
                    ' MyTrainIsOverWall is never assigned, so UseRigidityEquationsB always arrives
                    ' as False.
                    CalculateTrainEmbankmentLoad(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MyTrainIsOverWall, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, LF_ADDITIONAL, MyScratch, P3)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds one surface strip per segment of the embankment base for stage MyN, each loaded
        ''' by the ballast weight above its two ends. EmbankBasePT must have an entry at index MyN,
        ''' because no clamp like the one on IsActive is applied here.
        ''' </summary>
        Public Shared Sub CalculateTrainEmbankmentLoad(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            If Not T.HasEmbankment Then Exit Sub
            ' Nothing is checked before EmbankBasePT is indexed with MyN on the next line, so a
            ' load with no base data leaves quietly instead of failing on the index.
            If T.EmbankBasePT Is Nothing Then Exit Sub
            If T.EmbankBasePT(MyN).PT.Count = 0 Then Exit Sub
            Dim TopL, TopR, qL, qR As Double
            ' The ballast unit weight is converted once with ConvG and shared by all strips built
            ' in this call.
            Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG

            ' N base points give N - 1 strips. A single point gives none.
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                ' A new Surcharge per segment means each strip is its own object when handed to
                ' Calculate_StripSurcharge; none is reused for the next segment.
                Dim S As New Surcharge
                ' Embankment strips are Type 0, while strips made from spread train forces are
                ' Type 1; otherwise both go through AdjustSurfaceSurcharge and
                ' Calculate_StripSurcharge in the same way.
                S.Type = 0
                S.IsSurface = True
                ' The per-stage arrays are sized before Q(MyN) and SetActive(MyN) write into them.
                Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                ' Consecutive base points give the strip ends, point i as x1 and point i + 1 as
                ' x2, so the strips follow the order in which the base points are stored.
                S.x1 = T.EmbankBasePT(MyN).PT(i).X
                S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                'define the end loads
                TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                ' End pressure is unit weight times the embankment height above the base point,
                ' times the factor. It is floored at zero, so a top below the base adds no upward
                ' load. Example: gammaBallast = 20, top 3.5, base 1.5 and factor 2 give qL = 80.
                qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                ' Only stage MyN gets end loads and is switched on; the other stage entries of the
                ' strip keep whatever the sizing call left in them.
                S.Q(MyN).qz1 = qL
                S.Q(MyN).qz2 = qR
                S.SetActive(MyN, True)
                ' WallIndex and a one-entry WallIndexList tie the strip to this wall alone.
                S.WallIndex = Windex
                S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                ' The strip is adjusted only after both ends and both end loads are set, so the
                ' adjustment sees the finished strip.
                AdjustSurfaceSurcharge(S, DS)
                ' The segment index i is passed as the load index, both flags after StandardFactor
                ' are False, and the elastic loads of stage MyST go along with the strip.
                Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, False, UseRigidityEquationsB, OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, S, i, MyST.mElasticLoads, MyScratch, P3)

            Next
        End Sub

        ''' <summary>
        ''' Turns each track position into either a surface line load at the track or, when the
        ''' embankment spreads the load to its base, a strip on the ground surface below the track.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackStageLoads(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            Dim TopY As Double
            ' CoorX, TopCoor and PZ hold one entry per track position, in order of trains and then
            ' positions, and every later loop reads all three with the same index Ix.
            Dim TopCoor As New List(Of Double)
            Dim CoorX As New List(Of Double)
            Dim PZ As New List(Of Double)
            ' This flag chooses between line loads and spread strips below. It starts False and is
            ' set only for an embankment with EmbankTrain_DistributeToBase.
            Dim IsEmbankmenLoadElevated As Boolean
            ' With an embankment the tracks sit at the embankment top T.EL. Two elevations and two
            ' forces are added per train, so CoorX, TopCoor and PZ stay aligned by index only when
            ' GetListOfTrackPositions returns exactly two positions per train.
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                TopY = T.EL
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    TopCoor.Add(T.EL)
                    TopCoor.Add(T.EL)
                    PZ.Add(T.Trains(Itrain).F)
                    PZ.Add(T.Trains(Itrain).F)
                Next
            Else
                ' Without an embankment, each track position takes its own elevation from the
                ' ground surface of stage MyN.
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    For Iz = 0 To L.Count - 1
                        ' Each position reads the ground elevation at its own x for stage MyN, so
                        ' two tracks of one train can sit at different heights on sloping ground.
                        TopY = Y_SurfaceGeneral(MyN, L(Iz), DS, P3)
                        TopCoor.Add(TopY)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Next
            End If

            ' Only an embankment with EmbankTrain_DistributeToBase spreads the train load onto the
            ' ground. Every other case keeps it as a line load at the track.
            If Not IsEmbankmenLoadElevated Then
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    ' The per-stage arrays are sized with MyN before Z, IsActive and Pz are
                    ' written at index MyN.
                    RedimLineLoad(L, MyN)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    ' Only stage MyN is switched on, so each line load built here acts in that
                    ' stage alone.
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    ' The force is the train's F times the factor chosen by the caller. Example: F
                    ' = 80 with LF_ADDITIONAL = 2.0 gives Pz(MyN) = 160.
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    ' Ix counts across all trains of this load starting from 1, so two trains of
                    ' two positions each are named 1 to 4. The force is rounded to RoundF decimals
                    ' and followed by the unit label UnitWL.
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    L.CutOffAboveElevation = True
                    ' Each line load is handed over as soon as it is built, with Ix as its index.
                    ' This call takes MyWsec but no OptRecordXML, unlike the strip calls in this
                    ' module.
                    Calculate_LineSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, UseRigidityEquationsB, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, MyWsec, L, Ix, MyST.mElasticLoads, MyScratch, P3)
                Next
            Else
                Dim G_S_array As Double(), G_D_array As Double()
                ' The ground surface is built once for stage MyN and shared by every track in the
                ' loop.
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)
                For Ix = 0 To CoorX.Count - 1
                    ' This LineLoad is never passed on in this branch. It only carries the
                    ' factored force Pz(MyN) and a name, and it is sized with GetNumberOfStages
                    ' rather than MyN.
                    Dim L As New LineLoad
                    RedimLineLoad(L, DS.GetNumberOfStages)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    'dodaj distribuciju
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim QzL, QzR As Double
                    ' The two spread lines from the track point, given as 1.0 and -1.0, are cut
                    ' with the ground surface. An end that is not found falls back to the track
                    ' point itself.
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    ' The second search uses slope -1.0 from the same track point and writes its
                    ' result into P2. Both searches read the same ground arrays built once before
                    ' the loop.
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If

                    ' Q11 spreads the factored track force evenly over the width between the two
                    ' surface points. Example: Pz = 100 with P1.X = -2 and P2.X = 2 gives Q11 = 25
                    ' per unit length. The division here needs P1.X ≠ P2.X. A fallback end sits at
                    ' the track point, so its drop is zero and both ends then take Q11.
                    Dim Q11 As Double = L.Pz(MyN) / (P2.X - P1.X)
                    ' Yavg is the mean elevation of the two strip ends and is the reference for
                    ' the drop ratio used below.
                    Dim Yavg As Double = 0.5 * (P2.Y + P1.Y)
                    ' Each end value is Q11 scaled by the mean drop over that end's own drop.
                    ' Example: track at 10, P1 = (-1, 9), P2 = (3, 7) gives Q11 = 25, Yavg = 8,
                    ' QzL = 25·2/1 = 50 and QzR = 25·2/3 ≈ 16.67. On level ground both ends equal
                    ' Q11 and the strip carries exactly Pz.
                    If TopCoor(Ix) = P1.Y Or TopCoor(Ix) = P2.Y Then
                        QzL = Q11
                        QzR = Q11
                    Else
                        QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                        QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)
                    End If


                    ' The spread strip is Type 1, which sets it apart from the Type 0 embankment
                    ' strips.
                    Dim S As New Surcharge
                    S.Type = 1
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    ' x1 comes from the slope 1.0 search and x2 from the slope -1.0 search,
                    ' matching the order P2.X - P1.X used in Q11, so a positive width needs P2 at
                    ' the larger x.
                    S.x1 = P1.X : S.x2 = P2.X
                    S.Name = "Train load distributed from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                    'simple distribution
                    S.Q(MyN).qz1 = QzL
                    S.Q(MyN).qz2 = QzR
                    ' Only stage MyN of the strip gets end loads and is switched on.
                    S.SetActive(MyN, True)
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    ' Each spread strip is placed as soon as it is built, with the track index Ix
                    ' as its load index and the same two False flags that the embankment strips
                    ' get.
                    Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, False, UseRigidityEquationsB, OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, S, Ix, MyST.mElasticLoads, MyScratch, P3)

                Next
            End If
        End Sub

        ''' <summary>
        ''' FEM loads are built for all stages with factor 1.0. The load factors for the track part
        ''' come from tempUserCode inside CalculateTrainTrackStageLoadsFEM.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackLoadFEM(ByRef Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef tempUserCode As List(Of General_SoilCode))
            ' Track loads are appended to Loads before the embankment loads, and both calls add to
            ' the same caller's list.
            CalculateTrainTrackStageLoadsFEM(Loads, T, DS, 1.0, P3, tempUserCode)
            ' The embankment loads receive no factors from tempUserCode; the 1.0 passed here is
            ' the only multiplier on the ballast weight.
            CalculateTrainEmbankmentLoadFEM(Loads, T, DS, 1.0)

        End Sub
        ''' <summary>
        ''' For each active stage, builds one strip per base segment that is active in that stage
        ''' only. Each strip is tied to no wall (WallIndex -1, empty list) and is wrapped as a
        ''' DistributedLoadSoil.
        ''' </summary>
        Public Shared Sub CalculateTrainEmbankmentLoadFEM(ByRef Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection, ByRef LF_ADDITIONAL As Double)
            If Not T.HasEmbankment Then Exit Sub
            If T.EmbankBasePT Is Nothing Then Exit Sub
            ' Stages run from 0 to GetNumberOfStages inclusive, so IsActive and EmbankBasePT need
            ' one more entry than that count.
            For i = 0 To DS.GetNumberOfStages
                ' A stage whose IsActive flag is False produces no strip at all rather than an
                ' inactive one. IsActive is indexed by the stage number itself.
                If Not T.IsActive(i) Then Continue For
                Dim TopL, TopR, qL, qR As Double
                ' The converted ballast weight does not depend on the stage; it is simply
                ' recomputed on each pass.
                Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG

                ' An empty point list gives an upper bound of -2, so nothing is added for that
                ' stage.
                For j = 0 To T.EmbankBasePT(i).PT.Count - 2
                    ' A new strip is made for every segment in every active stage. Example: four
                    ' base points in each of two active stages give 3 × 2 = 6 loads.
                    Dim S As New Surcharge
                    S.Type = 0
                    S.IsSurface = False
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)

                    'activate current stage only
                    For K = 0 To DS.GetNumberOfStages
                        ' Example: with stages 0 to 3 and i = 2, the flags become off, off, on,
                        ' off.
                        If K <> i Then
                            S.SetActive(K, False)
                        Else
                            S.SetActive(K, True)
                        End If
                    Next

                    S.Type = 0
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    ' Ends come from base points j and j + 1 of stage i, so each stage uses its
                    ' own base geometry.
                    S.x1 = T.EmbankBasePT(i).PT(j).X
                    S.x2 = T.EmbankBasePT(i).PT(j + 1).X
                    S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                    'define the end loads
                    TopL = T.TopEmbankmentElevAtX(S.x(0), i)
                    TopR = T.TopEmbankmentElevAtX(S.x(1), i)
                    qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(i).PT(j).Y)) * LF_ADDITIONAL, 0.0)
                    qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(i).PT(j + 1).Y)) * LF_ADDITIONAL, 0.0)
                    S.Q(i).qz1 = qL
                    S.Q(i).qz2 = qR
                    ' Stage i is switched on again after the second sizing call, so the strip ends
                    ' up active for stage i whatever the flags held before.
                    S.SetActive(i, True)
                    S.WallIndex = -1
                    S.WallIndexList = New List(Of Integer)
                    AdjustSurfaceSurcharge(S, DS)
                    ' Each strip is wrapped and appended at once, so Loads grows in order of
                    ' stage, then segment.
                    Loads.Add(New DistributedLoadSoil(S))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Builds one LineLoad and one Surcharge per track and reuses them across all stages,
        ''' writing the per-stage values at index i. Loads is passed ByVal, but a List is a
        ''' reference type, so the additions reach the caller's list.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackStageLoadsFEM(ByVal Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection, ByRef LF_ADDITIONAL As Double, ByRef P3 As Project3D_Deep, ByRef tempUserCode As List(Of General_SoilCode))
            Dim TopY As Double
            ' Two slots per train. The fill loops below index these arrays by position in CoorX,
            ' so each train must give exactly two track positions.
            Dim TotCoorX(2 * T.Trains.Count - 1) As LineLoad
            Dim TrainSurch(2 * T.Trains.Count - 1) As Surcharge
            For Itrain = 0 To T.Trains.Count - 1
                ' Each slot gets its own LineLoad, sized for all stages, because one object per
                ' track collects the values of every stage in the loop below.
                TotCoorX(2 * Itrain) = New LineLoad
                TotCoorX(2 * Itrain + 1) = New LineLoad
                RedimLineLoad(TotCoorX(2 * Itrain), DS.GetNumberOfStages)
                RedimLineLoad(TotCoorX(2 * Itrain + 1), DS.GetNumberOfStages)

            Next

            For Itrain = 0 To T.Trains.Count - 1
                ' The surcharges mirror the line loads slot for slot: Type 1, on the surface,
                ' IsOnWall False and sized for all stages. Only one of the two arrays ends up in
                ' Loads.
                TrainSurch(2 * Itrain) = New Surcharge
                TrainSurch(2 * Itrain).Type = 1
                TrainSurch(2 * Itrain).IsSurface = True
                TrainSurch(2 * Itrain).IsOnWall = False
                Redim_SurchargeNstages(TrainSurch(2 * Itrain), DS.GetNumberOfStages)
                TrainSurch(2 * Itrain + 1) = New Surcharge
                TrainSurch(2 * Itrain + 1).Type = 1
                TrainSurch(2 * Itrain + 1).IsSurface = True
                TrainSurch(2 * Itrain + 1).IsOnWall = False
                Redim_SurchargeNstages(TrainSurch(2 * Itrain + 1), DS.GetNumberOfStages)
            Next

            ' Stages run from 0 to GetNumberOfStages inclusive, as in the embankment FEM routine,
            ' and T.IsActive must have an entry for each of them.
            For i = 0 To DS.GetNumberOfStages
                ' New lists are made for each stage, so positions gathered for one stage never
                ' carry into the next.
                Dim CoorX As New List(Of Double)
                Dim PZ As New List(Of Double)
                Dim TopCoor As New List(Of Double)


                ' Activation follows T.IsActive stage by stage. No stage is set active here unless
                ' T.IsActive(i) is True.
                If T.IsActive(i) Then
                    ' TotCoorX and TrainSurch have the same bounds, so one index switches on the
                    ' matching line load and surcharge together.
                    For it = 0 To TotCoorX.GetUpperBound(0)
                        TotCoorX(it).IsActive(i) = True
                        TrainSurch(it).SetActive(i, True)
                    Next
                End If

                ' Declared without an initializer inside the loop, this local keeps its value
                ' between passes in VB. That makes no difference here, because the flags that set
                ' it are the same for every stage.
                Dim IsEmbankmenLoadElevated As Boolean
                ' Coordinates are rebuilt for each stage because the ground elevation under a
                ' track is read with stage i.
                If T.HasEmbankment Then
                    If T.EmbankTrain_DistributeToBase = True Then
                        'iznaad suta
                        IsEmbankmenLoadElevated = True

                        TopY = T.EL

                        For Itrain = 0 To T.Trains.Count - 1

                            Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                            CoorX.AddRange(L)
                            ' Two elevations and two forces per train here too, matching the two
                            ' slots per train in TotCoorX and TrainSurch.
                            TopCoor.Add(T.EL)
                            TopCoor.Add(T.EL)
                            PZ.Add(T.Trains(Itrain).F)
                            PZ.Add(T.Trains(Itrain).F)
                        Next
                    Else
                        For Itrain = 0 To T.Trains.Count - 1
                            Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                            CoorX.AddRange(L)
                            For iL = 0 To L.Count - 1
                                TopY = Y_SurfaceGeneral(i, L(iL), DS, P3)
                                TopCoor.Add(TopY)
                                PZ.Add(T.Trains(Itrain).F)
                            Next
                        Next
                    End If
                Else
                    For Itrain = 0 To T.Trains.Count - 1
                        Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                        CoorX.AddRange(L)
                        For iL = 0 To L.Count - 1
                            TopY = Y_SurfaceGeneral(i, L(iL), DS, P3)
                            TopCoor.Add(TopY)
                            PZ.Add(T.Trains(Itrain).F)
                        Next
                    Next
                End If

                If Not IsEmbankmenLoadElevated Then
                    For Ix = 0 To CoorX.Count - 1
                        ' X and Name are single values, not per stage. Each stage pass overwrites
                        ' them, so after the loop they hold the last stage's values. Only Z(i) and
                        ' Pz(i) keep one value per stage.
                        TotCoorX(Ix).X = CoorX(Ix)
                        ' Z(i) and Pz(i) are written for every stage, including stages that
                        ' T.IsActive leaves off.
                        TotCoorX(Ix).Z(i) = TopCoor(Ix)
                        TotCoorX(Ix).IsSurface = True
                        ' Pz(i) is the train force times LF_ADDITIONAL, which is 1.0 when called
                        ' from CalculateTrainTrackLoadFEM, so the stored value is then F itself.
                        TotCoorX(Ix).Pz(i) = PZ(Ix) * LF_ADDITIONAL
                        TotCoorX(Ix).Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(TotCoorX(Ix).Pz(i), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    Next
                Else
                    Dim G_S_array As Double(), G_D_array As Double()
                    ' The ground surface is rebuilt for each stage, because the spread lines must
                    ' meet the stage-i surface.
                    SlidingSurface.SetGroundSurfaceArray(i, DS, G_S_array, G_D_array, True)

                    For Ix = 0 To CoorX.Count - 1
                        Dim PzSurf As Double = PZ(Ix) * LF_ADDITIONAL

                        'dodaj distribuciju
                        Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                        Dim Yavg, QzL, QzR As Double
                        ' Each stage searches the spread lines against that stage's surface, so
                        ' the strip ends can differ from stage to stage; Z1, Z2, qz1 and qz2 keep
                        ' each stage's own result.
                        Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                        If Not FoundL Then
                            P1.X = CoorX(Ix)
                            P1.Y = TopCoor(Ix)
                        End If
                        Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                        If Not FoundR Then
                            P2.X = CoorX(Ix)
                            P2.Y = TopCoor(Ix)
                        End If

                        ' Both end values here always come from the drop-ratio formula; there is
                        ' no level-ground branch as in the wall path.
                        Dim Q11 As Double = PzSurf / (P2.X - P1.X)
                        Yavg = 0.5 * (P2.Y + P1.Y)
                        QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                        QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)

                        ' x1, x2 and Name are likewise overwritten on every stage pass. Only Q(i)
                        ' keeps per-stage values.
                        TrainSurch(Ix).x1 = P1.X : TrainSurch(Ix).x2 = P2.X
                        TrainSurch(Ix).Name = "Train load distributed from x=" & Math.Round(TrainSurch(Ix).x(0), 3) & " to x=" & Math.Round(TrainSurch(Ix).x(1), 3)
                        'simple dist
                        TrainSurch(Ix).Q(i).Z1 = P1.Y
                        TrainSurch(Ix).Q(i).Z2 = P2.Y
                        TrainSurch(Ix).Q(i).qz1 = QzL
                        TrainSurch(Ix).Q(i).qz2 = QzR


                        ' The shared strip is adjusted once per stage, after that stage's ends and
                        ' loads are written.
                        AdjustSurfaceSurcharge(TrainSurch(Ix), DS)
                    Next

                End If
            Next

            ' Each user code adds two factors, F_LV then F_LP. When a global multiplier mode is
            ' on, both are divided by F_DriveEarth, so multiplying by that multiplier gives back
            ' the raw factor. Example: F_LV = 1.5 with F_DriveEarth = 1.35 gives about 1.111.
            Dim TotalLoad As New List(Of Double)
            ' TotalLoad gets two entries per user code, in code order: factors 0 and 1 from the
            ' first code, 2 and 3 from the second, and so on.
            For i = 0 To tempUserCode.Count - 1
                Dim LFLOAD As Double = 1.0

                ' Only the first entry S(0) of each user code is read. Either global multiplier
                ' setting is enough to divide by F_DriveEarth; otherwise the divisor stays 1.0.
                If tempUserCode(i).S(0).UseGlobalMultiplierInParatie Or tempUserCode(i).S(0).FEM_GlobalMultiplierMode > 0 Then
                    LFLOAD = tempUserCode(i).S(0).F_DriveEarth
                End If
                ' Example without a global mode: F_LV = 1.5 and F_LP = 1.3 are added unchanged as
                ' 1.5 and 1.3.
                TotalLoad.Add(tempUserCode(i).S(0).F_LV / LFLOAD)
                TotalLoad.Add(tempUserCode(i).S(0).F_LP / LFLOAD)
            Next

            ' This condition matches the one that set IsEmbankmenLoadElevated in the stage loop,
            ' so only loads spread there end up as strips.
            If T.HasEmbankment And T.EmbankTrain_DistributeToBase = True Then
                For it = 0 To TrainSurch.GetUpperBound(0)
                    For i = 0 To tempUserCode.Count - 1
                        'RACUNO S L/S0, d_d NE MOZE ULAZITI jer se svodi na neku pasivnu silu
                        TrainSurch(it).MultiplyLoads(TotalLoad(it))
                    Next
                    ' Each surcharge is wrapped once, after the multiplication, as a
                    ' DistributedLoadSoil.
                    Loads.Add(New DistributedLoadSoil(TrainSurch(it)))
                Next
                ' The distributed case returns here, so the line loads in TotCoorX are not added
                ' to Loads.
                Exit Sub
            End If

            ' Line loads are reached only when the distributed case did not return above; each
            ' carries per-stage Z and Pz for every stage.
            For it = 0 To TotCoorX.GetUpperBound(0)
                ' Every point load carries the whole TotalLoad list, two factors per user code.
                Loads.Add(New PointLoadSoil(TotCoorX(it), TotalLoad))
            Next
        End Sub

        ''' <summary>
        ''' Sums the point result over all track loads. An empty list gives 0.
        ''' </summary>
        Public Shared Function CalculateTrainTrackLoadsAtPoint(ByRef T As List(Of TrainTrackLoad), MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef IgnoreSide As Integer) As Double
            If T.Count = 0 Then
                Return 0.0
            End If
            Dim Ri As Double
            ' Example: two loads that give 3.0 and 1.5 at the point sum to 4.5.
            For i = 0 To T.Count - 1
                Ri = Ri + CalculateTrainTrackLoadAtPoint(T(i), MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, OptRecordXML, MyXML, MyB, MySoils, MyWinst, MyWsec, MyScratch, P3, x, y, z, v, IgnoreSide)
            Next
            Return Ri
        End Function

        ''' <summary>
        ''' Point result of one track load for stage MyN, adding the track part and the embankment
        ''' part, each with its own factor. Unlike CalculateTrainTrackLoad, the wall is matched by
        ''' T.x only.
        ''' </summary>
        Public Shared Function CalculateTrainTrackLoadAtPoint(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef IgnoreSide As Integer) As Double
            ' Left at its default False and passed as the rigidity flag of the embankment part.
            Dim MyTrainIsOverWall As Boolean

            Dim N As Integer = Math.Min(MyN, T.IsActive.Count - 1)
            If Not T.IsActive(N) Then 'Iskljuceno opterecenje
                Return 0.0
            End If
            ' Here both parts depend on T.x alone: if the wall is not found at T.x, neither the
            ' tracks nor the embankment add anything, even when a track position lies over the
            ' wall.
            If Not DS.ListOfWallsAtX(T.x, 0).Contains(Windex) Then
                Return 0.0
            End If
            'razdvoji obzirom na tip treni
            Dim LFMAX As Double = 1.0
            Dim trainType As Integer = 0
            Select Case T.TrainLoadType
                Case 0 'udarni koeficijent
                    LFMAX = 2.0
                Case 1 'za google
                    LFMAX = 1.0
                Case 2 'moving
                    trainType = 2
                Case 3 'arema
                    LFMAX = 2.0 * T.LoadFactorArema
                Case Else 'koristi sve iz Dsa za taj slucaj
                    trainType = DS.OptUseDistributionSurchargeApproachLEM
            End Select

            ' The track part is evaluated with rigidity False and LFMAX in the LF_ADDITIONAL slot,
            ' matching what CalculateTrainTrackLoad passes for placed loads.
            Dim Rez1 As Double = CalculateTrainTrackStageLoadsAtPoint(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, MyWsec, LFMAX, MyScratch, P3, x, y, z, v, IgnoreSide)

            ' The factor rules are the same as for the embankment strips: type 3 doubles the
            ' ballast weight.
            Dim LF_ADDITIONAL As Double = 1.0
            ' Reset so that embankment types 2 and 3 start from option 0 rather than the track
            ' part's option.
            trainType = 0
            Dim EmbankQ As Double = 0.0
            Select Case T.EmbankmentLoadType
                Case 3
                    LF_ADDITIONAL = 2.0
                Case 0
                    trainType = 2
                Case 1
                    trainType = 3
                Case 2

                Case Else 'koristi sve iz Dsa za taj slucaj
                    trainType = DS.OptUseDistributionSurchargeApproachLEM
            End Select
            ' The embankment part gets the factor and option chosen from EmbankmentLoadType, not
            ' those of the track part.
            EmbankQ = CalculateTrainEmbankmentLoadAtPoint(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MyTrainIsOverWall, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, LF_ADDITIONAL, MyScratch, P3, x, y, z, v, IgnoreSide)

            ' The point result is the plain sum of the two parts; either part may be 0.
            Return Rez1 + EmbankQ
        End Function

        ''' <summary>
        ''' Uses the same track layout and spread as CalculateTrainTrackStageLoads, but collects the
        ''' loads and evaluates them at (x, y, z) instead of placing them.
        ''' </summary>
        Public Shared Function CalculateTrainTrackStageLoadsAtPoint(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef IgnoreSide As Integer) As Double
            Dim TopY As Double
            Dim TopCoor As New List(Of Double)
            Dim CoorX As New List(Of Double)
            Dim PZ As New List(Of Double)
            Dim IsEmbankmenLoadElevated As Boolean
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                TopY = T.EL
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    TopCoor.Add(T.EL)
                    TopCoor.Add(T.EL)
                    PZ.Add(T.Trains(Itrain).F)
                    PZ.Add(T.Trains(Itrain).F)
                Next
            Else
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    For iL = 0 To L.Count - 1
                        TopY = Y_SurfaceGeneral(MyN, L(iL), DS, P3)
                        TopCoor.Add(TopY)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Next
            End If

            If Not IsEmbankmenLoadElevated Then

                ' All line loads of this load are collected first, so DeepCalculatorSimple
                ' evaluates them in a single call.
                Dim LL As New List(Of LineLoad)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    ' These line loads are sized with MyN, while the spread branch below sizes its
                    ' helper line loads with GetNumberOfStages.
                    RedimLineLoad(L, MyN)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    L.CutOffAboveElevation = True
                    LL.Add(L)
                Next
                ' LF_ADDITIONAL is multiplied into each Pz above and is also passed to
                ' Calculate_SH_LineLoads_AtPoint, together with the first code entry
                ' TempUserCode.S(0) and the side setting IgnoreSide.
                Return DeepCalculatorSimple.Calculate_SH_LineLoads_AtPoint(MyN, LL, x, y, z, v, MyST, MyW, DS, IgnoreSide, TempUserCode.S(0), LF_ADDITIONAL, P3)
            Else
                Dim G_S_array As Double(), G_D_array As Double()
                ' The ground surface for stage MyN is built once and shared by both searches of
                ' every track.
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)
                Dim SurfLoads As New List(Of Surcharge)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, DS.GetNumberOfStages)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    'dodaj distribuciju
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim Yavg, QzL, QzR As Double
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If

                    ' The end values use the drop-ratio formula directly here; the level-ground
                    ' branch of CalculateTrainTrackStageLoads is not repeated.
                    Dim Q11 As Double = L.Pz(MyN) / (P2.X - P1.X)
                    Yavg = 0.5 * (P2.Y + P1.Y)
                    QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                    QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)

                    ' Each strip is built like the spread strips of CalculateTrainTrackStageLoads:
                    ' Type 1, tied to one wall, loaded and active in stage MyN only.
                    Dim S As New Surcharge
                    S.Type = 1
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    S.x1 = P1.X : S.x2 = P2.X
                    S.Name = "Train load distributed from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)

                    S.Q(MyN).qz1 = QzL
                    S.Q(MyN).qz2 = QzR
                    S.SetActive(MyN, True)
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    ' Strips are only collected here; nothing is placed on the wall.
                    SurfLoads.Add(S)
                Next

                ' The rigidity flag passed in is False when called from
                ' CalculateTrainTrackLoadAtPoint.
                Return DeepCalculatorSimple.Calculate_SH_StripLoads_AtPoint(MyN, SurfLoads, x, y, z, v, MyST, MyW, DS, UseRigidityEquationsB, TempUserCode.S(0), P3, 0)
            End If
        End Function

        ''' <summary>
        ''' Builds the embankment strips as CalculateTrainEmbankmentLoad does and returns their
        ''' combined effect at the point. It returns 0 when there is no embankment or no base points
        ''' for MyN.
        ''' </summary>
        Public Shared Function CalculateTrainEmbankmentLoadAtPoint(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef IgnoreSide As Integer) As Double
            ' Any of these three checks returns 0 before strips are built, so the point result
            ' then comes from the track part alone.
            If Not T.HasEmbankment Then
                Return 0.0
            End If
            If T.EmbankBasePT Is Nothing Then
                Return 0.0
            End If
            If T.EmbankBasePT(MyN).PT.Count = 0 Then
                Return 0.0
            End If
            Dim TopL, TopR, qL, qR As Double
            Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG
            Dim SFL As New List(Of Surcharge)
            ' Strips are built exactly as in CalculateTrainEmbankmentLoad, but stored in SFL for
            ' one evaluation.
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                Dim S As New Surcharge
                S.Type = 0
                S.IsSurface = True
                Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                S.x1 = T.EmbankBasePT(MyN).PT(i).X
                S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                'define the end loads
                TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                S.Q(MyN).qz1 = qL
                S.Q(MyN).qz2 = qR
                S.SetActive(MyN, True)
                S.WallIndex = Windex
                S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                AdjustSurfaceSurcharge(S, DS)
                SFL.Add(S)

            Next
            ' All strips are evaluated in one call with the rigidity flag received from the
            ' caller; the last argument is 0 here and in the track strip call.
            Return DeepCalculatorSimple.Calculate_SH_StripLoads_AtPoint(MyN, SFL, x, y, z, v, MyST, MyW, DS, UseRigidityEquationsB, TempUserCode.S(0), P3, 0)
        End Function


        ''' <summary>
        ''' Places the embankment strips of stage MyN on a support line. UnfavorableIsDown is passed
        ''' on to the placement routine.
        ''' </summary>
        Public Shared Sub PlaceTrainEmbankmentLoadOnRTline(ByRef T As TrainTrackLoad, ByRef rline As RT_Line, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef UnfavorableIsDown As Boolean)
            ' These guards match the other embankment builders: no embankment, no base data or no
            ' base points for MyN places nothing on the line.
            If Not T.HasEmbankment Then Exit Sub
            If T.EmbankBasePT Is Nothing Then Exit Sub
            If T.EmbankBasePT(MyN).PT.Count = 0 Then Exit Sub
            Dim TopL, TopR, qL, qR As Double
            Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG


            Dim SFL As New List(Of Surcharge)
            ' Segments run between consecutive base points of stage MyN; N points give N - 1
            ' strips.
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                Dim S As New Surcharge
                S.Type = 0
                S.IsSurface = True
                Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                S.x1 = T.EmbankBasePT(MyN).PT(i).X
                S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                'define the end loads
                TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                ' End pressures follow the same rule as the wall path: ballast weight times height
                ' above the base point, times LF_ADDITIONAL, floored at zero.
                qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                S.Q(MyN).qz1 = qL
                S.Q(MyN).qz2 = qR
                S.SetActive(MyN, True)
                S.WallIndex = Windex
                S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                AdjustSurfaceSurcharge(S, DS)
                SFL.Add(S)

            Next
            ' All strips go to RT_Line_PlaceQy_Surcharges in one call, with UnfavorableIsDown
            ' passed on and True as the last argument.
            Call RT_Line_PlaceQy_Surcharges(rline, SFL, MyN, MyST, MyWinst, P3, TempUserCode, SoilCase1, DS, UnfavorableIsDown, UseStandardFactorB, StandardFactor, True)
        End Sub


        ''' <summary>
        ''' Places the track loads on a support line, either as factored line loads or as spread
        ''' strips built like those in CalculateTrainTrackStageLoads.
        ''' </summary>
        Public Shared Sub PlaceTrainTrackStageLoadsOnRTLine(ByRef T As TrainTrackLoad, ByRef rline As RT_Line, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef unfavorableIsDown As Boolean)
            Dim TopY As Double
            Dim TopCoor As New List(Of Double)
            Dim CoorX As New List(Of Double)
            Dim PZ As New List(Of Double)
            Dim IsEmbankmenLoadElevated As Boolean
            ' Track positions, elevations and forces are gathered exactly as in
            ' CalculateTrainTrackStageLoads, with stage MyN for ground elevations.
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                TopY = T.EL
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    TopCoor.Add(T.EL)
                    TopCoor.Add(T.EL)
                    PZ.Add(T.Trains(Itrain).F)
                    PZ.Add(T.Trains(Itrain).F)
                Next
            Else
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    For iL = 0 To L.Count - 1
                        TopY = Y_SurfaceGeneral(MyN, L(iL), DS, P3)
                        TopCoor.Add(TopY)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Next
            End If


            If Not IsEmbankmenLoadElevated Then


                ' Besides LF_ADDITIONAL already folded into Pz, each line load in this branch gets
                ' a separate soil code factor QqY when placed.
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, MyN)
                    Dim QY1 As Double
                    Dim QY2 As Double
                    ' The factors are read from L.Type right after construction, before any field
                    ' of L is set. QY1 applies when the unfavourable direction is down, QY2
                    ' otherwise.
                    SetSoilCaseLoadFactors(L.Type, TempUserCode.S(0), QY1, QY2, False, False)

                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    L.CutOffAboveElevation = True


                    ' Example: QY1 = 1.35 and QY2 = 1.0 give QqY = 1.35 when unfavorableIsDown is
                    ' True and 1.0 otherwise.
                    Dim QqY As Double = QY2
                    If unfavorableIsDown = True Then QqY = QY1
                    ' Each line load is placed on the line as soon as it is built, with the chosen
                    ' factor QqY.
                    Calc_RT_Line_QyLineLoad(rline, MyN, L, QqY)
                Next
            Else
                Dim G_S_array As Double(), G_D_array As Double()
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)
                Dim SurfLoads As New List(Of Surcharge)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, DS.GetNumberOfStages)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    'dodaj distribuciju
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim Yavg, QzL, QzR As Double
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If

                    ' The strips are built as in CalculateTrainTrackStageLoads, but without its
                    ' level-ground branch for the end values.
                    Dim Q11 As Double = L.Pz(MyN) / (P2.X - P1.X)
                    Yavg = 0.5 * (P2.Y + P1.Y)
                    QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                    QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)

                    Dim S As New Surcharge
                    S.Type = 1
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    S.x1 = P1.X : S.x2 = P2.X
                    S.Name = "Train load distributed from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)

                    S.Q(MyN).qz1 = QzL
                    S.Q(MyN).qz2 = QzR
                    S.SetActive(MyN, True)
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    SurfLoads.Add(S)
                Next

                ' Unlike the line-load branch, no factor is picked here; unfavorableIsDown and the
                ' code are passed to RT_Line_PlaceQy_Surcharges with all strips at once.
                Call RT_Line_PlaceQy_Surcharges(rline, SurfLoads, MyN, MyST, MyWinst, P3, TempUserCode, SoilCase1, DS, unfavorableIsDown, UseStandardFactorB, StandardFactor, True)
            End If
        End Sub

        ''' <summary>
        ''' Same strips as PlaceTrainEmbankmentLoadOnRTline, placed on a soil reinforcement result.
        ''' </summary>
        Public Shared Sub PlaceTrainEmbankmentLoadOnSoilReinf(ByRef T As TrainTrackLoad, ByRef rline As SoilReinforcementStageResult, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef UnfavorableIsDown As Boolean)
            If Not T.HasEmbankment Then Exit Sub
            If T.EmbankBasePT Is Nothing Then Exit Sub
            ' Same three guards as PlaceTrainEmbankmentLoadOnRTline; only the target type and the
            ' placing routine differ.
            If T.EmbankBasePT(MyN).PT.Count = 0 Then Exit Sub
            Dim TopL, TopR, qL, qR As Double
            Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG


            Dim SFL As New List(Of Surcharge)
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                Dim S As New Surcharge
                S.Type = 0
                S.IsSurface = True
                Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                S.x1 = T.EmbankBasePT(MyN).PT(i).X
                S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                'define the end loads
                TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                S.Q(MyN).qz1 = qL
                S.Q(MyN).qz2 = qR
                S.SetActive(MyN, True)
                S.WallIndex = Windex
                S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                AdjustSurfaceSurcharge(S, DS)
                SFL.Add(S)

            Next
            ' Support.SoilReinf_PlaceQy_Surcharges gets the same arguments that
            ' RT_Line_PlaceQy_Surcharges gets in the support line version.
            Call Support.SoilReinf_PlaceQy_Surcharges(rline, SFL, MyN, MyST, MyWinst, P3, TempUserCode, SoilCase1, DS, UnfavorableIsDown, UseStandardFactorB, StandardFactor, True)
        End Sub


        ''' <summary>
        ''' Same as PlaceTrainTrackStageLoadsOnRTLine, placed on a soil reinforcement line.
        ''' </summary>
        Public Shared Sub PlaceTrainTrackStageLoadsOnSoilReinfLine(ByRef T As TrainTrackLoad, ByRef rline As SoilReinforcementStageResult, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef unfavorableIsDown As Boolean)
            Dim TopY As Double
            Dim TopCoor As New List(Of Double)
            Dim CoorX As New List(Of Double)
            Dim PZ As New List(Of Double)
            Dim IsEmbankmenLoadElevated As Boolean
            ' Positions, elevations and forces are gathered as in the support line version, with
            ' stage MyN for ground elevations.
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                TopY = T.EL
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    TopCoor.Add(T.EL)
                    TopCoor.Add(T.EL)
                    PZ.Add(T.Trains(Itrain).F)
                    PZ.Add(T.Trains(Itrain).F)
                Next
            Else
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    For iL = 0 To L.Count - 1
                        TopY = Y_SurfaceGeneral(MyN, L(iL), DS, P3)
                        TopCoor.Add(TopY)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Next
            End If
            If Not IsEmbankmenLoadElevated Then


                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, MyN)
                    Dim QY1 As Double
                    Dim QY2 As Double
                    ' The factors are again read from L.Type before any field of L is set, as in
                    ' the support line version.
                    SetSoilCaseLoadFactors(L.Type, TempUserCode.S(0), QY1, QY2, False, False)

                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    L.CutOffAboveElevation = True


                    Dim QqY As Double = QY2
                    If unfavorableIsDown = True Then QqY = QY1
                    ' Each line load goes to Support.SoilReinf_Line_QyLineLoad as soon as it is
                    ' built, with the factor picked for unfavorableIsDown.
                    Call Support.SoilReinf_Line_QyLineLoad(rline, MyN, L, QqY)
                Next
            Else
                Dim G_S_array As Double(), G_D_array As Double()
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)
                Dim SurfLoads As New List(Of Surcharge)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, DS.GetNumberOfStages)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    'dodaj distribuciju
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim Yavg, QzL, QzR As Double
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If

                    Dim Q11 As Double = L.Pz(MyN) / (P2.X - P1.X)
                    Yavg = 0.5 * (P2.Y + P1.Y)
                    QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                    QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)

                    Dim S As New Surcharge
                    S.Type = 1
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    S.x1 = P1.X : S.x2 = P2.X
                    S.Name = "Train load distributed from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)

                    S.Q(MyN).qz1 = QzL
                    S.Q(MyN).qz2 = QzR
                    S.SetActive(MyN, True)
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    SurfLoads.Add(S)
                Next

                ' All spread strips are placed on the reinforcement line in one call.
                Call Support.SoilReinf_PlaceQy_Surcharges(rline, SurfLoads, MyN, MyST, MyWinst, P3, TempUserCode, SoilCase1, DS, unfavorableIsDown, UseStandardFactorB, StandardFactor, True)
            End If
        End Sub

        ''' <summary>
        ''' Collects the embankment strips of every load for stage MyN into one list. Loads without
        ''' an embankment or base points are skipped and the search goes on.
        ''' </summary>
        Public Shared Function ReturnSurchargeLoadsEmbankments(ByRef L As List(Of TrainTrackLoad), ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef LF_ADDITIONAL As Double) As List(Of Surcharge)
            ' One list collects strips from every load, so the result holds the strips of the
            ' first load, then those of the second, and so on.
            Dim SFL As New List(Of Surcharge)
            For Each T In L
                ' No IsActive or wall test is made here; any load with base points for MyN
                ' contributes.
                If Not T.HasEmbankment Then Continue For
                If T.EmbankBasePT Is Nothing Then Continue For
                ' Every embankment load must have an EmbankBasePT entry at MyN, since it is
                ' indexed without a bound check.
                If T.EmbankBasePT(MyN).PT.Count = 0 Then Continue For
                Dim TopL, TopR, qL, qR As Double
                Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG

                For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                    Dim S As New Surcharge
                    S.Type = 0
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    S.x1 = T.EmbankBasePT(MyN).PT(i).X
                    S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                    S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                    'define the end loads
                    TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                    TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                    ' Every load uses the same LF_ADDITIONAL, whatever its EmbankmentLoadType.
                    qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                    qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                    S.Q(MyN).qz1 = qL
                    S.Q(MyN).qz2 = qR
                    S.SetActive(MyN, True)
                    ' Every strip is tied to Windex, whatever wall lies under the load's reference
                    ' x.
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    SFL.Add(S)
                Next
            Next
            ' The list is empty when no load has an embankment with base points for MyN.
            Return SFL
        End Function

        ''' <summary>
        ''' Returns one Type 1 line load per track position for stage MyN, across all loads. Tracks
        ''' on an embankment stay line loads at T.EL even when EmbankTrain_DistributeToBase is set.
        ''' </summary>
        Public Shared Function ReturnLineLoadsForTracks(ByRef L As List(Of TrainTrackLoad), ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef LF_ADDITIONAL As Double, ByRef P3 As Project3D_Deep) As List(Of LineLoad)
            Dim TopY As Double
            Dim PT As New List(Of LineLoad)
            ' Every load in L contributes, with no IsActive or wall test for stage MyN.
            For Each TT In L
                ' The three lists are made new for each load, so positions of one load never mix
                ' with another's.
                Dim TopCoor As New List(Of Double)
                Dim CoorX As New List(Of Double)
                Dim PZ As New List(Of Double)
                If TT.HasEmbankment Then
                    Dim IsEmbankmenLoadElevated As Boolean
                    If TT.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                    TopY = TT.EL
                    For Itrain = 0 To TT.Trains.Count - 1
                        Dim LL As List(Of Double) = TT.Trains(Itrain).GetListOfTrackPositions(TT.x)
                        CoorX.AddRange(LL)
                        TopCoor.Add(TT.EL)
                        TopCoor.Add(TT.EL)
                        PZ.Add(TT.Trains(Itrain).F)
                        PZ.Add(TT.Trains(Itrain).F)
                    Next
                Else
                    For Itrain = 0 To TT.Trains.Count - 1
                        Dim LL As List(Of Double) = TT.Trains(Itrain).GetListOfTrackPositions(TT.x)
                        CoorX.AddRange(LL)
                        For iL = 0 To LL.Count - 1
                            TopY = Y_SurfaceGeneral(MyN, LL(iL), DS, P3)
                            TopCoor.Add(TopY)
                            PZ.Add(TT.Trains(Itrain).F)
                        Next
                    Next
                End If
                ' Ix restarts at 0 for each load, so names such as Track from left 1 repeat across
                ' loads.
                For Ix = 0 To CoorX.Count - 1
                    Dim LD As New LineLoad
                    RedimLineLoad(LD, MyN)
                    ' Type is set to 1 on every returned line load, before its other fields.
                    LD.Type = 1
                    LD.X = CoorX(Ix)
                    LD.Z(MyN) = TopCoor(Ix)
                    LD.IsSurface = True
                    LD.IsActive(MyN) = True

                    LD.WallIndex = Windex
                    ' One factor LF_ADDITIONAL applies to all loads in L, whatever their
                    ' TrainLoadType.
                    LD.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    LD.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(LD.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    LD.CutOffAboveElevation = True
                    PT.Add(LD)
                Next

            Next
            ' The list is empty when L is empty or no train gives a track position.
            Return PT
        End Function

        ''' <summary>
        ''' Returns one spread strip per track position for every load, including tracks not on an
        ''' embankment. The ground surface of stage MyN is used for all of them.
        ''' </summary>
        Public Shared Function returnSurchargeLoadsForTrainsOnly(ByRef L As List(Of TrainTrackLoad), ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef LF_ADDITIONAL As Double, ByRef P3 As Project3D_Deep) As List(Of Surcharge)
            'create surface segments for projection of train tracks on surface
            Dim G_S_array As Double(), G_D_array As Double()
            ' Built once for stage MyN before the loop, so every track of every load is spread
            ' onto the same surface.
            Call SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)


            Dim Slist1 As New List(Of Surcharge)
            Dim offset As Double = 1.0
            ' offset is the minimum strip width: 1.0, or 0.5 when UnitSystem > 1.
            If DS.ProjectInfo.UnitSystem > 1 Then offset = 0.5
            For Each T In L
                Dim TopCoor As New List(Of Double)
                Dim CoorX As New List(Of Double)
                Dim PZ As New List(Of Double)
                ' Tracks on an embankment start at T.EL and are spread from there whether or not
                ' EmbankTrain_DistributeToBase is set; other tracks start at the ground surface of
                ' stage MyN.
                If T.HasEmbankment Then
                    Dim IsEmbankmenLoadElevated As Boolean
                    If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                    Dim TopY As Double = T.EL
                    For Itrain = 0 To T.Trains.Count - 1
                        Dim LL As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                        CoorX.AddRange(LL)
                        TopCoor.Add(T.EL)
                        TopCoor.Add(T.EL)
                        PZ.Add(T.Trains(Itrain).F)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Else
                    Dim TopY As Double
                    For Itrain = 0 To T.Trains.Count - 1
                        Dim L1 As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                        CoorX.AddRange(L1)
                        For iL = 0 To L1.Count - 1
                            TopY = Y_SurfaceGeneral(MyN, L1(iL), DS, P3)
                            TopCoor.Add(TopY)
                            PZ.Add(T.Trains(Itrain).F)
                        Next
                    Next
                End If
                For Ix = 0 To CoorX.Count - 1
                    Dim LD As New LineLoad
                    ' This line load only carries the factored force and the name; it is not part
                    ' of the result.
                    RedimLineLoad(LD, DS.GetNumberOfStages)
                    LD.X = CoorX(Ix)
                    LD.Z(MyN) = TopCoor(Ix)
                    LD.IsSurface = True
                    LD.IsActive(MyN) = True

                    LD.WallIndex = Windex
                    LD.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    LD.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(LD.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    'find the span of train load on the surface
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim Yavg, QzL, QzR As Double
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If
                    ' Ends that match to three decimals are pushed apart by offset around their
                    ' shared x, so the width is never zero and Q11 stays finite. This happens, for
                    ' example, when neither spread line meets the surface. Example: both ends at
                    ' 4.0 with offset 1.0 become 3.5 and 4.5, and Q11 = Pz.
                    If Math.Round(P2.X, 3) = Math.Round(P1.X, 3) Then
                        P2.X += offset / 2
                        P1.X += -offset / 2
                    End If
                    Dim Q11 As Double = LD.Pz(MyN) / (P2.X - P1.X)
                    Yavg = 0.5 * (P2.Y + P1.Y)
                    If TopCoor(Ix) = P1.Y Or TopCoor(Ix) = P2.Y Then
                        QzL = Q11
                        QzR = Q11
                    Else
                        QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                        QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)
                    End If


                    Dim SLoad1 As New Surcharge
                    SLoad1.Type = 1
                    SLoad1.IsSurface = True
                    Redim_SurchargeNstages(SLoad1, DS.GetNumberOfStages)
                    SLoad1.x1 = P1.X : SLoad1.x2 = P2.X
                    SLoad1.Name = "Train load distributed from x=" & Math.Round(SLoad1.x(0), 3) & " to x=" & Math.Round(SLoad1.x(1), 3)

                    SLoad1.Q(MyN).qz1 = QzL
                    SLoad1.Q(MyN).qz2 = QzR
                    SLoad1.SetActive(MyN, True)
                    SLoad1.WallIndex = Windex
                    SLoad1.WallIndexList = New List(Of Integer) : SLoad1.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(SLoad1, DS)
                    ' Each strip is tied to Windex and appended in order of load, then track
                    ' position.
                    Slist1.Add(SLoad1)

                Next


            Next
            ' One strip per track position of every load; an empty L gives an empty list.
            Return Slist1
        End Function


        ''' <summary>
        ''' Sums the _Qz point result over all track loads. An empty list gives 0.
        ''' </summary>
        Public Shared Function CalculateTrainTrackLoadsAtPoint_Qz(ByRef T As List(Of TrainTrackLoad), MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double) As Double
            If T.Count = 0 Then
                Return 0.0
            End If
            Dim Ri As Double
            For i = 0 To T.Count - 1
                Ri = Ri + CalculateTrainTrackLoadAtPoint_Qz(T(i), MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, OptRecordXML, MyXML, MyB, MySoils, MyWinst, MyWsec, MyScratch, P3, x, y, z, v)
            Next
            Return Ri
        End Function

        ''' <summary>
        ''' Point result for the _Qz evaluators, with the same stage and wall tests as
        ''' CalculateTrainTrackLoadAtPoint and the same choice of distribution option. The track
        ''' part goes to CalculateTrainTrackStageLoadsAtPoint_Qz and the embankment part to
        ''' CalculateTrainEmbankmentLoadAtPoint_Qz, and the two results are added.
        ''' </summary>
        Public Shared Function CalculateTrainTrackLoadAtPoint_Qz(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double) As Double
            Dim MyTrainIsOverWall As Boolean

            Dim N As Integer = Math.Min(MyN, T.IsActive.Count - 1)
            If Not T.IsActive(N) Then 'Iskljuceno opterecenje
                Return 0.0
            End If
            If Not DS.ListOfWallsAtX(T.x, 0).Contains(Windex) Then
                Return 0.0
            End If
            'razdvoji obzirom na tip treni
            Dim LFMAX As Double = 1.0
            Dim trainType As Integer = 0
            ' In this path every factor stays 1.0. Types 0 and 3 do not double the track force
            ' here, and embankment type 3 below does not double the weight, unlike
            ' CalculateTrainTrackLoadAtPoint.
            Select Case T.TrainLoadType
                Case 0 'udarni koeficijent
                    LFMAX = 1.0
                Case 1 'za google
                    LFMAX = 1.0
                Case 2 'moving
                    trainType = 2
                Case 3 'arema
                    LFMAX = 1.0
                Case Else 'koristi sve iz Dsa za taj slucaj
                    trainType = DS.OptUseDistributionSurchargeApproachLEM
            End Select

            ' Although LFMAX stays 1.0, trainType still follows TrainLoadType and is passed on as
            ' the distribution option.
            Dim Rez1 As Double = CalculateTrainTrackStageLoadsAtPoint_Qz(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, MyWsec, LFMAX, MyScratch, P3, x, y, z, v)

            'embankment load maybe
            Dim LF_ADDITIONAL As Double = 1.0
            ' Reset as in the other point path, so embankment types 2 and 3 use option 0 rather
            ' than the track part's option.
            trainType = 0
            Dim EmbankQ As Double = 0.0
            Select Case T.EmbankmentLoadType
                Case 3
                    LF_ADDITIONAL = 1.0
                Case 0
                    trainType = 2
                Case 1
                    trainType = 3
                Case 2

                Case Else 'koristi sve iz Dsa za taj slucaj
                    trainType = DS.OptUseDistributionSurchargeApproachLEM
            End Select
            EmbankQ = CalculateTrainEmbankmentLoadAtPoint_Qz(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MyTrainIsOverWall, OptRecordXML, MyXML, trainType, MyB, MySoils, MyWinst, LF_ADDITIONAL, MyScratch, P3, x, y, z, v)

            ' As in CalculateTrainTrackLoadAtPoint, the result is the plain sum of the two parts.
            Return Rez1 + EmbankQ
        End Function


        ''' <summary>
        ''' Builds the same line loads or spread strips as CalculateTrainTrackStageLoadsAtPoint and
        ''' evaluates them with the SZ routines of DeepCalculatorSimple instead of the SH routines.
        ''' </summary>
        Public Shared Function CalculateTrainTrackStageLoadsAtPoint_Qz(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double) As Double
            Dim TopY As Double
            ' Rez is only handed to the SZ calls below; the function returns what those calls
            ' return.
            Dim Rez As Double
            Dim TopCoor As New List(Of Double)
            Dim CoorX As New List(Of Double)
            Dim PZ As New List(Of Double)
            Dim IsEmbankmenLoadElevated As Boolean
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then IsEmbankmenLoadElevated = True
                TopY = T.EL
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    TopCoor.Add(T.EL)
                    TopCoor.Add(T.EL)
                    PZ.Add(T.Trains(Itrain).F)
                    PZ.Add(T.Trains(Itrain).F)
                Next
            Else
                For Itrain = 0 To T.Trains.Count - 1
                    Dim L As List(Of Double) = T.Trains(Itrain).GetListOfTrackPositions(T.x)
                    CoorX.AddRange(L)
                    For iL = 0 To L.Count - 1
                        TopY = Y_SurfaceGeneral(MyN, L(iL), DS, P3)
                        TopCoor.Add(TopY)
                        PZ.Add(T.Trains(Itrain).F)
                    Next
                Next
            End If

            If Not IsEmbankmenLoadElevated Then

                Dim LL As New List(Of LineLoad)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, MyN)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    ' Type 1 is set on these line loads, which the SH point path does not do.
                    L.Type = 1
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    L.CutOffAboveElevation = True
                    LL.Add(L)
                Next
                ' The SZ line-load call takes no MyW, P3 or side setting, unlike
                ' Calculate_SH_LineLoads_AtPoint.
                Return DeepCalculatorSimple.Calculate_SZ_LineLoads_AtPoint(MyN, LL, x, y, z, v, MyST, DS, Rez, TempUserCode.S(0))
            Else
                Dim G_S_array As Double(), G_D_array As Double()
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, G_S_array, G_D_array, True)
                Dim SurfLoads As New List(Of Surcharge)
                For Ix = 0 To CoorX.Count - 1
                    Dim L As New LineLoad
                    RedimLineLoad(L, DS.GetNumberOfStages)
                    L.X = CoorX(Ix)
                    L.Z(MyN) = TopCoor(Ix)
                    L.IsSurface = True
                    L.IsActive(MyN) = True
                    L.WallIndex = Windex
                    L.Pz(MyN) = PZ(Ix) * LF_ADDITIONAL
                    L.Type = 1
                    L.Name = "Track from left " & Ix + 1 & ", Load= " & Math.Round(L.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL

                    'dodaj distribuciju
                    Dim P1, P2 As Dpoint : Dim Iwall1, Iwall2 As Integer
                    Dim Yavg, QzL, QzR As Double
                    Dim FoundL As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), 1.0, P1.X, P1.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundL Then
                        P1.X = CoorX(Ix)
                        P1.Y = TopCoor(Ix)
                    End If
                    Dim FoundR As Boolean = Find_Line_SurfaceIntersectionFromPoint(CoorX(Ix), TopCoor(Ix), -1.0, P2.X, P2.Y, G_S_array, G_D_array, True, Iwall1, Iwall2)
                    If Not FoundR Then
                        P2.X = CoorX(Ix)
                        P2.Y = TopCoor(Ix)
                    End If

                    Dim Q11 As Double = L.Pz(MyN) / (P2.X - P1.X)
                    Yavg = 0.5 * (P2.Y + P1.Y)
                    QzL = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P1.Y)
                    QzR = Q11 * (TopCoor(Ix) - Yavg) / (TopCoor(Ix) - P2.Y)

                    Dim S As New Surcharge
                    S.Type = 1
                    S.IsSurface = True
                    Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                    S.x1 = P1.X : S.x2 = P2.X
                    S.Name = "Train load distributed from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)

                    S.Q(MyN).qz1 = QzL
                    S.Q(MyN).qz2 = QzR
                    S.SetActive(MyN, True)
                    S.WallIndex = Windex
                    S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(S, DS)
                    SurfLoads.Add(S)
                Next

                ' The rigidity argument is the constant False here, whatever UseRigidityEquationsB
                ' holds.
                Return DeepCalculatorSimple.Calculate_SZ_StripLoads_AtPoint(MyN, SurfLoads, x, y, z, v, MyST, MyW, DS, Rez, False, TempUserCode.S(0), P3)
            End If
        End Function

        ''' <summary>
        ''' Same strips as CalculateTrainEmbankmentLoadAtPoint, evaluated with
        ''' Calculate_SZ_StripLoads_AtPoint.
        ''' </summary>
        Public Shared Function CalculateTrainEmbankmentLoadAtPoint_Qz(ByRef T As TrainTrackLoad, MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double) As Double
            ' Rez is only handed to the SZ call at the end.
            Dim TopL, TopR, qL, qR, Rez As Double
            If Not T.HasEmbankment Then
                Return 0.0
            End If
            If T.EmbankBasePT Is Nothing Then
                Return 0.0
            End If
            If T.EmbankBasePT(MyN).PT.Count = 0 Then
                Return 0.0
            End If
            Dim gammaBallast As Double = T.gammaBallast * DS.ProjectInfo.ConvG
            Dim SFL As New List(Of Surcharge)
            ' Strips are built exactly as in CalculateTrainEmbankmentLoadAtPoint; when called from
            ' CalculateTrainTrackLoadAtPoint_Qz, LF_ADDITIONAL is 1.0 for every embankment type.
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                Dim S As New Surcharge
                S.Type = 0
                S.IsSurface = True
                Redim_SurchargeNstages(S, DS.GetNumberOfStages)
                S.x1 = T.EmbankBasePT(MyN).PT(i).X
                S.x2 = T.EmbankBasePT(MyN).PT(i + 1).X
                S.Name = "Embankment load from x=" & Math.Round(S.x(0), 3) & " to x=" & Math.Round(S.x(1), 3)
                'define the end loads
                TopL = T.TopEmbankmentElevAtX(S.x(0), MyN)
                TopR = T.TopEmbankmentElevAtX(S.x(1), MyN)
                ' Heights and the zero floor follow the wall path; only the evaluation routine
                ' differs.
                qL = Math.Max((gammaBallast * (TopL - T.EmbankBasePT(MyN).PT(i).Y)) * LF_ADDITIONAL, 0.0)
                qR = Math.Max((gammaBallast * (TopR - T.EmbankBasePT(MyN).PT(i + 1).Y)) * LF_ADDITIONAL, 0.0)
                S.Q(MyN).qz1 = qL
                S.Q(MyN).qz2 = qR
                S.SetActive(MyN, True)
                S.WallIndex = Windex
                S.WallIndexList = New List(Of Integer) : S.WallIndexList.Add(Windex)
                AdjustSurfaceSurcharge(S, DS)
                SFL.Add(S)

            Next
            ' As in the track strip case, False is passed for rigidity rather than the
            ' UseRigidityEquationsB argument.
            Return DeepCalculatorSimple.Calculate_SZ_StripLoads_AtPoint(MyN, SFL, x, y, z, v, MyST, MyW, DS, Rez, False, TempUserCode.S(0), P3)
        End Function

    End Class

End Module
