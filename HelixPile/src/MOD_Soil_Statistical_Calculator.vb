''' <summary>
''' Builds per-soil statistical sets of estimated soil parameters from borings, SPT records and
''' GeoBase tests. For each estimation set, the equation codes first decide which result groups
''' exist. Then each applicable boring's test depths are turned into located points for friction
''' angle, unit weight, relative density, undrained strength, modulus, strain, k, OCR and bond
''' resistance. AnalyzeBasedOnCriteria clears the set, builds the groups and merges the boring list.
''' It then calls the Perform*Checks passes in a fixed order, because the strain and k passes and
''' the DR-based unit-weight branch read groups filled by earlier passes. Each pass loops over
''' equations and borings and calls a Generate* method, which walks test depths, finds the layer and
''' soil there, calls an Estimate* correlation and keeps only positive results.
''' SetDistributionGroups then turns every group into per-soil distribution sets, which the plan
''' view and graph read.
''' </summary>
Module MOD_Soil_Statistical_Calculator
    Public Enable_SoilEst As Boolean = True

    ''' <summary>
    ''' Holds no state of its own. Every method reads the lists passed in and writes into the
    ''' SoilEstimationSet's RES and DistributionSets collections. Those collections belong to the
    ''' caller and are mutated in place, not replaced. Most Perform* passes look up their target
    ''' group with the pattern "first group of the wanted TypeParameter, else a fresh unattached
    ''' group". When the set has no such group, computed points therefore land in a group that is
    ''' never added to RES and are discarded.
    ''' </summary>
    Public Class SoilStatistic
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Runs AnalyzeBasedOnCriteria for every estimation set in SSET, then refreshes the plan
        ''' view from the currently selected set. The same design sections, borings, SPT records,
        ''' soils and GeoBase project are shared by all sets. Each set only changes its own RES and
        ''' DistributionSets, so the order of sets does not change any individual result.
        ''' </summary>
        Public Sub AnalyzeBasedOnCriteriaAll(ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef MySoils As List(Of Soil), ByRef SSET As List(Of SoilEstimationSet), ByRef GBASE As GeoBaseProject, ByRef MyI As ProjectInformation)

            Try
                ' The graph is handed the whole set list before analysis. The empty Catch discards
                ' any failure here, so a graph problem never stops the per-set analysis that
                ' follows.
                SoilStatisticalDrawGraph.SetDSETS(SSET)
            Catch ex As Exception

            End Try


            ' Each call clears the set's own RES and DistributionSets before filling them.
            ' Rerunning this method therefore replaces earlier results rather than appending to
            ' them.
            For Each myset In SSET
                AnalyzeBasedOnCriteria(DS, B, MySPT, MySoils, myset, GBASE, MyI)
            Next

            ' Keeps the remembered plan-view index inside the list after sets have been removed.
            ' For example, index 4 with only 3 sets becomes 2, and that set is the one regenerated
            ' on the next line.
            SoilStatPlanView.SetIndex = Math.Min(SoilStatPlanView.SetIndex, SSET.Count - 1)
            SoilStatPlanView.GenerateFromSet(SSET(SoilStatPlanView.SetIndex), B, MyI)

        End Sub

        ''' <summary>
        ''' Computes all estimate groups for one set. Steps: reset outputs, create one result group
        ''' per selected parameter family, collect borings from both data sources, run every
        ''' parameter pass, then build distribution sets. The set's ListEq of equation codes drives
        ''' everything. Each pass only reacts to codes in its own thousand band.
        ''' </summary>
        Public Sub AnalyzeBasedOnCriteria(ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef MySoils As List(Of Soil), ByRef SSET As SoilEstimationSet, ByRef GBASE As GeoBaseProject, ByRef MyI As ProjectInformation)

            ' Both outputs are cleared before the two early returns below. A set with no
            ' equations, or with no applicable borings, therefore ends with empty results instead
            ' of stale ones from an earlier run.
            SSET.RES.Clear()
            SSET.DistributionSets.Clear()

            ' With no equation codes there are no groups to fill, so nothing else runs and the set
            ' stays empty.
            If SSET.ListEq.Count = 0 Then Return

            ' Groups must exist before the passes run, since each pass finds its target group in
            ' RES by TypeParameter.
            Call SetResultGroups(SSET)


            'get a list of borings
            Dim BLIST As New List(Of Integer)


            ' The list from ReturnListOfApplicableBoringsForSPT holds indices into B, as the later
            ' B(iBoring) lookups show. The GeoBase list is appended to it and used the same way,
            ' so its entries must index B too.
            BLIST = SSET.ReturnListOfApplicableBoringsForSPT(DS, B)
            Dim GBASE_BLIST As New List(Of Integer)
            GBASE_BLIST = GBASE.ReturnListOfApplicableBorings()
            BLIST.AddRange(GBASE_BLIST)
            ' Removes repeats so that a boring returned by both sources is processed once. Without
            ' this, its points would be added twice and would weigh double in every distribution.
            ListRemoveDuplicates(BLIST)


            ' No borings means no points at all. Groups created above stay in RES but empty, and
            ' SetDistributionGroups is not reached.
            If BLIST.Count = 0 Then Return

            ' Order matters. Relative density (group 5) must be filled before
            ' PerformDensityChecks, which converts DR points when that group exists, and before
            ' PerformKreeseChecks. Friction (group 0) must precede PerformKreeseChecks, and Su
            ' (group 1) must precede PerformE50Checks, because those later passes only copy and
            ' transform points already present.
            Call PerformRelativeDensityChecks(BLIST, DS, B, MySPT, SSET, MySoils)
            Call PerformDensityChecks(BLIST, DS, B, MySPT, SSET, MySoils, MyI)
            Call PerformFrictionChecks(BLIST, DS, B, MySPT, SSET, MySoils, GBASE)
            Call PerformSuChecks(BLIST, DS, B, MySPT, SSET, MySoils, GBASE)
            Call PerformEChecks(BLIST, DS, B, MySPT, SSET, MySoils)
            Call PerformE50Checks(BLIST, DS, SSET, MySoils)
            Call PerformKreeseChecks(BLIST, DS, SSET, MySoils, B)
            Call PerformOCRChecks(BLIST, DS, B, MySPT, SSET, MySoils)
            Call PerformSoilBondChecks(BLIST, DS, B, MySPT, SSET, MySoils)

            ' DS(0).ProjectInfo supplies the units and settings for distribution building. It is
            ' also the ProjectInformation passed to every Generate call above, so DS must hold at
            ' least one design section.
            Call SetDistributionGroups(SSET, DS(0).ProjectInfo, MySoils)
        End Sub

        ''' <summary>
        ''' Maps each equation code to a result-group type by its band: 0–999 to 0, 1000–1999 to 1,
        ''' 2000–2999 to 2, 3000–3999 to 9, 4000–4999 to 4, 5000–5998 to 5, 6000 to 6, 6001–6002 to
        ''' 7, and 7000–7499 to 8. Codes outside these bands, such as 7600, create no group. Each
        ''' type gets at most one group, however many codes fall in its band.
        ''' </summary>
        Public Sub SetResultGroups(ByRef SSET As SoilEstimationSet)
            ' Clearing here as well lets this method run on its own without leaving duplicate
            ' groups from an earlier call.
            SSET.RES.Clear()

            ' TList keeps group types in order of first appearance and without repeats. For
            ' example, ListEq {2001, 0, 2005, 1000} gives {2, 0, 1}, and the groups are added to
            ' RES in that order.
            Dim TList As New List(Of Integer)
            For Each eq In SSET.ListEq
                If eq >= 2000 And eq <= 2999 Then
                    If TList.Contains(2) = False Then TList.Add(2)
                ElseIf eq >= 0 And eq <= 999 Then
                    If TList.Contains(0) = False Then TList.Add(0)
                ElseIf eq >= 1000 And eq <= 1999 Then
                    If TList.Contains(1) = False Then TList.Add(1)
                ElseIf eq >= 3000 And eq <= 3999 Then
                    If TList.Contains(9) = False Then TList.Add(9)
                ElseIf eq >= 4000 And eq <= 4999 Then
                    If TList.Contains(4) = False Then TList.Add(4)
                ElseIf eq >= 5000 And eq < 5999 Then
                    If TList.Contains(5) = False Then TList.Add(5)
                ElseIf eq = 6000 Then
                    If TList.Contains(6) = False Then TList.Add(6)
                ElseIf eq >= 6001 And eq <= 6002 Then
                    If TList.Contains(7) = False Then TList.Add(7)
                ElseIf eq >= 7000 And eq <= 7499 Then
                    If TList.Contains(8) = False Then TList.Add(8)
                End If
            Next

            ' Group 6 is only ever filled from Su points by PerformE50Checks, so it is dropped
            ' when no 1000-band code was selected. For example, ListEq {6000, 2000} yields only
            ' group 2, and PerformE50Checks then returns without work.
            If TList.Contains(6) = True And TList.Contains(1) = False Then
                TList.Remove(6)
            End If

            If TList.Count > 0 Then
                For I = 0 To TList.Count - 1
                    Dim SR As New SoilEstimateResultsGroup
                    SR.TypeParameter = TList(I)
                    SR.Name = SR.ReturnDescription & " estimate"
                    SSET.RES.Add(SR)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Turns every result group into one distribution set per soil. Each set is labelled with a
        ''' parameter prefix plus the soil name. TNUm copies TypeParameter for the nine known types;
        ''' any other type keeps -1 and is skipped. Each distribution set records SoilIndex and
        ''' ItemType, so later readers can match it to a soil and a parameter.
        ''' </summary>
        Public Sub SetDistributionGroups(ByRef SSET As SoilEstimationSet, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil))

            ' UB is the last soil index. The loop below starts at 1, so MySoils(0) never gets a
            ' distribution set.
            Dim UB As Integer = MySoils.Count - 1
            For Each SRES In SSET.RES
                Dim mytext As String = ""
                Dim TNUm As Integer = -1
                Select Case SRES.TypeParameter
                    Case 0
                        mytext = GREEK_PHI & " estimate soil "
                        TNUm = 0
                    Case 2
                        mytext = GREEK_GAMMA & " estimate soil "
                        TNUm = 2
                    Case 5
                        mytext = "DR estimate soil "
                        TNUm = 5
                    Case 4
                        mytext = "E estimate soil "
                        TNUm = 4
                    Case 1
                        mytext = "Su estimate soil "
                        TNUm = 1
                    Case 6
                        mytext = GREEK_Epsilon & "50 clays"
                        TNUm = 6
                    Case 7
                        mytext = "k.Reese estimate soil "
                        TNUm = 7
                    Case 8
                        mytext = "OCR estimates"
                        TNUm = 8
                    Case 9
                        mytext = "qBond estimates"
                        TNUm = 9
                End Select

                ' Groups with no points produce nothing. For the rest,
                ' ReturnStandardDistributionSets receives the soil index, the type, two -1
                ' arguments, the project info and the set's RANGE_PERCENT, all passed through
                ' unchanged.
                If SRES.v.Count > 0 And TNUm >= 0 Then
                    For MyIndx = 1 To UB 'index= 1 is a soil not an index.  SKIP FILL
                        Dim myStatSet As StatisticalDistributionSet = SRES.ReturnStandardDistributionSets(MyIndx, TNUm, -1, -1, MyI, SSET.RANGE_PERCENT)
                        myStatSet.SoilIndex = MyIndx
                        myStatSet.Name = mytext & MySoils(MyIndx).Name
                        myStatSet.ItemType = TNUm
                        ' A soil with no samples in this group gets no distribution set.
                        ' DistributionSets can therefore be shorter than the soil list and must be
                        ' matched by SoilIndex, not by position.
                        If myStatSet.SampleCount > 0 Then SSET.DistributionSets.Add(myStatSet)
                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Shared helper that gathers every ItemType found in the distribution sets of all given
        ''' estimation sets, then removes repeats with ListRemoveDuplicates. Sets with no
        ''' distribution sets contribute nothing, and an empty input list gives an empty result.
        ''' </summary>
        Public Shared Function ReturnListOfItemTypes(ByRef S As List(Of SoilEstimationSet)) As List(Of Integer)
            Dim Out As New List(Of Integer)
            For Each SSET In S
                For Each DSET In SSET.DistributionSets
                    Out.Add(DSET.ItemType)
                Next
            Next

            ListRemoveDuplicates(Out)


            Return Out
        End Function

        ''' <summary>
        ''' Fills the unit-weight group (type 2). When any relative-density group exists, every DR
        ''' point is converted into a unit-weight point with the DR supplied. Otherwise unit weight
        ''' is estimated straight from each boring's SPT blow counts, with DR computed along the
        ''' way. Every 2000-band code repeats the chosen branch in full. Two such codes therefore
        ''' add each point twice, tagged 2000 in the SPT branch and with the code itself in the DR
        ''' branch.
        ''' </summary>
        Public Sub PerformDensityChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil), ByRef MyI As ProjectInformation)
            Dim TypeResultPhi As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 2 Then
                    TypeResultPhi = r
                    Exit For
                End If
            Next

            ' OCR_Results collects every group whose TypeParameter is 5, meaning relative density,
            ' despite the variable's name. SetResultGroups creates at most one such group, but the
            ' loop below handles any number.
            Dim OCR_Results As New List(Of SoilEstimateResultsGroup)
            For Each OCR In SSET.RES
                If OCR.TypeParameter = 5 Then OCR_Results.Add(OCR)
            Next

            ' The SPT branch runs only when no DR group exists at all. An empty DR group still
            ' counts as existing, takes the else branch and produces no unit-weight points.
            If OCR_Results.Count = 0 Then
                For N = 0 To SSET.ListEq.Count - 1
                    If SSET.ListEq(N) >= 2000 And SSET.ListEq(N) < 2999 Then
                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)
                            ' A negative SPT index means the boring has no linked SPT record, and
                            ' the boring is skipped.
                            Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)
                            If iSPT >= 0 Then
                                ' With no soil-type filter, every layer is accepted in a single
                                ' call. With a filter, GenerateDensitySPT runs once per listed
                                ' soil index, and each run returns only points in layers of that
                                ' soil.
                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    myPoints = GenerateDensitySPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring)
                                    If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        myPoints = GenerateDensitySPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                For N = 0 To SSET.ListEq.Count - 1
                    If SSET.ListEq(N) >= 2000 And SSET.ListEq(N) < 2999 Then
                        ' Each DR point is cloned with CloneBasic and re-tagged as type 2 with the
                        ' current equation code. The DR value and the point's SPT input then feed
                        ' the unit-weight correlation for the soil stored on the point.
                        For Each DR In OCR_Results
                            For Each ST In DR.v
                                Dim pOut As New SoilStatPoint
                                pOut = ST.CloneBasic
                                pOut.ItemType = 2
                                pOut.EquationReference = SSET.ListEq(N)

                                Dim DR_val As Double = ST.VAL
                                Dim SPTiv As SoilInputVal = ST.ReturnInputValByType(SoilInputVal.InputType.SPT)
                                ' ReturnInputValByType signals a missing SPT input through a
                                ' negative Type. Such a point is still converted, but without an
                                ' SPT entry in its inputs.
                                If SPTiv.Type >= 0 Then pOut.InputVals.Add(SPTiv)
                                ' DR points hold percent, so dividing by 100 passes a fraction:
                                ' for example, 65 becomes 0.65. True tells the correlation that DR
                                ' is given rather than to be computed.
                                Dim iv As Double = EstimateSoilGTfromSPT(MySoils(ST.SoilTypeIndex).SoilType, SPTiv.val, pOut.MyXML, DR_val / 100.0, True, MyI.UnitSystem, MyI)
                                If iv > 0 Then
                                    Dim ivinput As SoilInputVal
                                    ' Setting the structure to Nothing resets all its fields
                                    ' before val and Type are filled, so no leftover value is
                                    ' carried into the input list.
                                    ivinput = Nothing
                                    ivinput.val = ST.VAL
                                    ivinput.Type = SoilInputVal.InputType.DR_Percent

                                    pOut.InputVals.Add(ivinput)

                                    pOut.VAL = iv
                                    TypeResultPhi.v.Add(pOut)
                                End If
                            Next
                        Next

                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Walks every depth of one SPT record and converts depth to elevation. It finds the layer
        ''' at that elevation and estimates unit weight for the layer's soil. Each point records the
        ''' SPT value and the DR the correlation computed, stored as percent. A LayerIndx of 0 or
        ''' more returns an empty list at once, so only the default -1 produces points.
        ''' </summary>
        Public Function GenerateDensitySPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, Optional LayerIndx As Integer = -1, Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)

            If LayerIndx >= 0 Then
                GoTo EXITSUB
            End If
            For I = 0 To SPT.DP.GetUpperBound(0)
                ' Depth is measured down from the elevation of MyLayers(1), so index 1 is the
                ' boring's first layer. For example, a top at 100 and a depth of 7.5 give an
                ' elevation of 92.5.
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                ' A layer index below 1 means the elevation lies outside the boring's layers, and
                ' that depth produces no point.
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    ' Both filters apply only when positive, so 0 and -1 mean no filter. A
                    ' filtered soil index must match the layer's LayerIndx, which is also the
                    ' index into MySoils.
                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    If IsOkay = False Then
                        'don't do anything
                    Else
                        Dim Pout As New SoilStatPoint
                        ' DR is filled by the correlation because DR_IS_DEFINED is False here. It
                        ' is stored as DR × 100, so for example 0.42 becomes 42 and matches the
                        ' percent convention of DR points.
                        Dim DR As Double

                        Dim MyPhi As Double = EstimateSoilGTfromSPT(MySoils(B.MyLayers(iLayer).LayerIndx).SoilType, SPT.DP(I).SPT, Pout.MyXML, DR, False, MyI.UnitSystem, MyI)

                        If MyPhi > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MyPhi
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 2
                            Pout.EquationReference = 2000
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT
                            Dim IV_dr As SoilInputVal
                            IV_dr.val = DR * 100
                            IV_dr.Type = SoilInputVal.InputType.DR_Percent

                            Pout.InputVals.Add(IV)
                            Pout.InputVals.Add(IV_dr)
                            Out.Add(Pout)

                        End If

                    End If
                End If
            Next
EXITSUB:
            Return Out
        End Function

        ''' <summary>
        ''' Chooses one of three correlation tables by soil type and passes it to Soil_EST_GT_Nspt.
        ''' Sand-gravel, gravels and IGMs share the gravel table, silty sands use the sand table and
        ''' clays use the clay table. Any other soil type, organics included, returns -1, which
        ''' every caller rejects with its positive-value check. DR travels ByRef, so the same call
        ''' either reads a given DR or returns a computed one, depending on DR_IS_DEFINED.
        ''' </summary>
        Public Function EstimateSoilGTfromSPT(ByRef SOILTYPE As Integer, ByRef nSPT As Double, ByRef MyXML As MyXML_Result, ByRef DR As Double, DR_IS_DEFINED As Boolean, ByRef UnitSystem As Integer, ByRef MyI As ProjectInformation) As Double
            Dim out As Double = -1
            Dim iUnits As Integer = UnitSystem

            Select Case SOILTYPE
                Case GeologicEngineeringSoils.cSandGravel
                    'estimate gravel friction based on correlation to friction
                    out = Soil_EST_GT_Nspt(nSPT, Soil_EST_GT_Nspt_Gravels, iUnits, DR, MyXML, DR_IS_DEFINED, MyI)

                Case Is = GeologicEngineeringSoils.cGravels, GeologicEngineeringSoils.IGMs
                    out = Soil_EST_GT_Nspt(nSPT, Soil_EST_GT_Nspt_Gravels, iUnits, DR, MyXML, DR_IS_DEFINED, MyI)

                Case GeologicEngineeringSoils.cSandSiltilty
                    out = Soil_EST_GT_Nspt(nSPT, Soil_EST_GT_Nspt_Sands, iUnits, DR, MyXML, DR_IS_DEFINED, MyI)

                Case Is = GeologicEngineeringSoils.cClays
                    out = Soil_EST_GT_Nspt(nSPT, Soil_EST_GT_Nspt_clays, iUnits, DR, MyXML, DR_IS_DEFINED, MyI)

            End Select
            Return out

        End Function

        ''' <summary>
        ''' Fills the friction-angle group (type 0) for every code from 0 to 998. The first test
        ''' type reported for the code chooses the data source: the boring's SPT record, or the
        ''' boring's Atterberg-limit tests from the GeoBase project. Any other test type adds
        ''' nothing. All points are produced in degrees, since every call passes False for IsRad.
        ''' </summary>
        Public Sub PerformFrictionChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil), ByRef GBASE As GeoBaseProject)
            Dim TypeResultPhi As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 0 Then
                    TypeResultPhi = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 0 And SSET.ListEq(N) < 999 Then

                    ' Only the first entry of the test-type list for this code is consulted. A
                    ' code tied to several test types is handled by its first one alone.
                    Dim iTEST_TYPE As Integer = SoilEquationReferenceList.EquationUsesTestType(SSET.ListEq(N))(0)
                    If iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_SPT Then

                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)
                            Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)
                            If iSPT >= 0 Then
                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    ' The design section is chosen per boring. The water elevation
                                    ' at the boring's X in that section feeds the effective-stress
                                    ' calculation inside GenerateFrictionSPT.
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateFrictionSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                    If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                        myPoints = GenerateFrictionSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next
                    ElseIf iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_ATTERBERG Then
                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)
                            Dim myTListfull As New List(Of GeotechTest)
                            ' Atterberg tests are selected with the boring index as the only
                            ' criterion that is not -1. A boring without such tests adds nothing
                            ' for this code.
                            myTListfull = GeotechTest.ReturnListBasedOnCriteria(GBASE.AtterbergLimits, -1, iBoring, -1)
                            If myTListfull.Count > 0 Then

                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    myPoints = GenerateFrictionAtterbergLimits(myTListfull, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), False)
                                    If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        myPoints = GenerateFrictionAtterbergLimits(myTListfull, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultPhi.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next


                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' For each SPT depth that falls in an accepted layer, this computes pore pressure and
        ''' vertical effective stress at that elevation, then the friction angle by the selected
        ''' equation. The SPT value, N60, the optional N1_60 and the stress are recorded as inputs
        ''' so a point can be traced back. Only angles above 0 become points.
        ''' </summary>
        Public Function GenerateFrictionSPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                            Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            For I = 0 To SPT.DP.GetUpperBound(0)
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    If IsOkay = False Then
                        'don't do anything
                    Else
                        Dim Pout As New SoilStatPoint

                        Dim HoldV As Double
                        Dim HoldN60 As Double
                        Dim HoldN1_60 As Double = -1

                        ' Pore pressure and stress use stage 0 of the design section and its water
                        ' unit weight. A stress of 0 or less makes EstimateFrictionAngleFromSPT
                        ' skip its stress-dependent equations and return the soil's stored FR.
                        Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                        Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)

                        Dim MyPhi As Double = EstimateFrictionAngleFromSPT(SPT.DP(I).SPT, SPT.nEfficiency, SPT.DP(I).Z, MySoils(B.MyLayers(iLayer).LayerIndx), HoldSVE, SELECTED_EQUATION, IsRad, DS.ProjectInfo, Pout.MyXML, HoldV, HoldN60, HoldN1_60)

                        If MyPhi > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MyPhi
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 0
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT
                            Dim IV_sve As SoilInputVal
                            Dim IV_n60 As SoilInputVal
                            IV_n60.val = HoldN60
                            ' N60 is stored under the literal input type 9 rather than a named
                            ' InputType. The depth-corrected N1_60 is stored under InputType.N60,
                            ' and only when the equation produced one; HoldN1_60 otherwise stays
                            ' at -1.
                            IV_n60.Type = 9
                            IV_sve.val = HoldSVE
                            IV_sve.Type = SoilInputVal.InputType.VES

                            Pout.InputVals.Add(IV)
                            Pout.InputVals.Add(IV_n60)
                            If HoldN1_60 > 0 Then
                                Dim IV_n160 As SoilInputVal
                                IV_n160.val = HoldN1_60
                                IV_n160.Type = SoilInputVal.InputType.N60
                                Pout.InputVals.Add(IV_n160)
                            End If
                            Pout.InputVals.Add(IV_sve)

                            Out.Add(Pout)
                        End If
                    End If
                End If
            Next

            Return Out

        End Function
        ''' <summary>
        ''' Returns a friction angle for one SPT reading. The result starts as the soil's stored FR,
        ''' and that value is returned unchanged for clays and organics, for unlisted codes, and
        ''' whenever the effective stress is 0 or less. Codes 1 and 7 use energy-corrected N60
        ''' without depth correction. Codes 3, 5 and 8 first derive N1_60 from stress and
        ''' efficiency. Codes 2, 4 and 9 use the blow count directly. NsptUsed, N60_NoDepthCorr and
        ''' N1_60 are returned ByRef for the caller's input record.
        ''' </summary>
        Public Function EstimateFrictionAngleFromSPT(ByRef nSPT As Integer, ByRef nEfficiency As Double, ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef MySVE As Double, ByRef EQ_TYPE As Integer, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef NsptUsed As Double, ByRef N60_NoDepthCorr As Double, ByRef N1_60 As Double) As Double
            'Bowles
            Dim SoilEpPhiErr As Double = MySL.FR
            Dim tnSPT As Double = nSPT

            'we cannot have SPT =0 use a value which is non zero
            tnSPT = Math.Max(tnSPT, 0.1)

            ' The floored value is what the caller sees. For example, a count of 0 or a negative
            ' count becomes 0.1, while 12 passes unchanged.
            NsptUsed = tnSPT
            N1_60 = -1
            ' Energy correction to 60 percent: for example, N 20 with nEfficiency 75 gives 20 × 75
            ' / 60 = 25. This is set before the clay check, so it is reported even when the method
            ' returns FR early.
            N60_NoDepthCorr = tnSPT * nEfficiency / 60

            ' Clay and organic layers skip all equations and return FR. A clay layer therefore
            ' still yields a friction point whenever its stored FR is positive.
            If MySL.SoilType = GeologicEngineeringSoils.cClays Or MySL.SoilType = GeologicEngineeringSoils.cOrganics Then
                Return SoilEpPhiErr
            End If
            MyXL.Add_SimpleEqual("N", "SPT", Math.Round(tnSPT, 3), " at depth " & Math.Round(MyDepth1, 3) & MyI.UnitL)

            ' Only stress-dependent and stress-free codes alike run inside this branch. With no
            ' positive stress, a non-clay soil returns FR whatever code was chosen.
            If MySVE > 0 Then
                Select Case EQ_TYPE
                    Case 1
                        Dim tLI As Double = 100.0   'large increment

                        If MyI.UnitSystem <> 2 Then
                            tLI = tLI * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                        End If

                        SoilEpPhiErr = EstimateFrictionFromSPT(N60_NoDepthCorr, MySVE, MyI, IsRad, MyXL)

                    Case 2
                        SoilEpPhiErr = EstimateFrictionFromSPT_Ftc(tnSPT, MySVE, MyI, IsRad, MyXL)
                    Case 3
                        Dim tN1_60 As Double
                        Dim tLI As Double = 100.0   'large increment
                        tN1_60 = Soil_EST_N60_LiaoWhitman(tnSPT, MySVE, nEfficiency, MyI.UnitSystem, tLI, MyXL)
                        N1_60 = tN1_60
                        SoilEpPhiErr = EstimateFrictionFromSPT_KullhawyChen_2007(tN1_60, IsRad, MyXL)
                    Case 4
                        SoilEpPhiErr = Soil_EST_FR_Sand_Nspt(tnSPT)
                        ' Silty sands get 85 percent of the sand correlation's angle; for example,
                        ' 34° becomes 28.9°. The degree-to-radian step comes after this factor, so
                        ' the factor applies in degrees.
                        If MySL.SoilType = GeologicEngineeringSoils.cSandSiltilty Then SoilEpPhiErr *= 0.85
                        If IsRad = True Then
                            SoilEpPhiErr *= Math.PI / 180
                        End If
                    Case 9
                        SoilEpPhiErr = Soil_EST_FR_Peck1974_Nspt(tnSPT)
                        If IsRad = True Then
                            SoilEpPhiErr *= Math.PI / 180
                        End If
                    Case 5
                        Dim tFR1 As Double
                        tFR1 = Soil_EST_FR_Sand_Nspt(tnSPT)
                        If MySL.SoilType = GeologicEngineeringSoils.cSandSiltilty Then tFR1 *= 0.85
                        If IsRad = True Then
                            tFR1 *= Math.PI / 180
                        End If
                        Dim tN1_60 As Double
                        Dim tLI As Double = 100.0   'large increment
                        tN1_60 = Soil_EST_N60_LiaoWhitman(tnSPT, MySVE, nEfficiency, MyI.UnitSystem, tLI, MyXL)
                        N1_60 = tN1_60
                        Dim tFR2 As Double = EstimateFrictionFromSPT_KullhawyChen_2007(tN1_60, IsRad, MyXL)
                        Dim WTL As Double = 0.4
                        ' Blends the two estimates 40 percent of the way from the smaller toward
                        ' the larger. For example, 30° and 36° give 30 + 0.4 × 6 = 32.4°. tFR1 is
                        ' converted only when IsRad is True, the same flag handed to the second
                        ' correlation.
                        SoilEpPhiErr = Math.Min(tFR2, tFR1) + WTL * Math.Abs(tFR2 - tFR1)
                    Case 7
                        Dim tMAX_UNIT_CONV As Double = 100.0   'large increment
                        Dim tMAX_UNIT_CONV_FACTOR As Double = 1
                        ' Outside unit system 2, the cap handed to the correlation is scaled by
                        ' UnitConvert(1).S / UnitConvert(UnitSystem − 1).S. This is the same
                        ' stress ratio used by the modulus helpers further down.
                        If MyI.UnitSystem <> 2 Then
                            tMAX_UNIT_CONV_FACTOR = UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                            tMAX_UNIT_CONV *= tMAX_UNIT_CONV_FACTOR
                        End If
                        SoilEpPhiErr = EstimateFrictionFromSPT_Kullhawy_Mayne_1990(N60_NoDepthCorr, IsRad, MySVE, MyXL, tMAX_UNIT_CONV)
                    Case 8
                        Dim tN1_60 As Double
                        Dim tMAX_UNIT_CONV As Double = 100.0   'large increment
                        Dim tMAX_UNIT_CONV_FACTOR As Double = 1
                        If MyI.UnitSystem <> 2 Then
                            tMAX_UNIT_CONV_FACTOR = UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                            tMAX_UNIT_CONV *= tMAX_UNIT_CONV_FACTOR
                        End If
                        tN1_60 = Soil_EST_N60_LiaoWhitman(tnSPT, MySVE, nEfficiency, MyI.UnitSystem, tMAX_UNIT_CONV, MyXL)
                        N1_60 = tN1_60
                        SoilEpPhiErr = EstimateFrictionFromSPT_Sabatini_2002(tN1_60, IsRad, MySVE, MyXL, tMAX_UNIT_CONV)

                End Select
            Else
                'here, no vertical stress is given, just use the sppt conventions
                If MySL.SoilType = GeologicEngineeringSoils.cClays Then
                    Select Case EQ_TYPE
                        Case 6
                            Dim tN60 As Double
                            Dim tLI As Double = 100.0   'large increment
                            tN60 = Soil_EST_N60_LiaoWhitman(tnSPT, MySVE, nEfficiency, MyI.UnitSystem, tLI, MyXL)
                            SoilEpPhiErr = EstimateFrictionFromSPT_Clays_Perry_1977(tN60, MySVE, MyI, IsRad, MyXL)
                    End Select
                End If
            End If

            Return SoilEpPhiErr
        End Function
        ''' <summary>
        ''' Turns plasticity-index tests into friction-angle points, using each test's own depth and
        ''' only clay layers. A PI of 0 or less, a non-clay layer, or a failed filter yields no
        ''' point. A PI above 100 is also dropped, because the curve function returns -1 for it.
        ''' </summary>
        Public Function GenerateFrictionAtterbergLimits(ByRef T As List(Of GeotechTest), ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                            Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)

            For I = 0 To T.Count - 1
                Dim SPTEL As Double = B.MyLayers(1).EL - T(I).Position.Depth

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    ' PI is read before the checks below. A test without a PI value gives 0 here
                    ' and fails the later PI > 0 test.
                    Dim TPI As Double = T(I).GetValByType(GeotechTest.TestValueType.PlasticityIndex_7)

                    ' MySoils is indexed by the layer's LayerIndx, which is the same index saved
                    ' as SoilTypeIndex on the point.
                    If MySoils(B.MyLayers(iLayer).LayerIndx).SoilType <> GeologicEngineeringSoils.cClays Then
                        IsOkay = False
                    End If
                    If IsOkay = True And TPI > 0 Then
                        Dim Pout As New SoilStatPoint
                        Dim FOut As Double = EstimateFRcvFromPIgeneral(SELECTED_EQUATION, TPI)
                        If FOut > 0 Then

                            If IsRad Then
                                ' Radians are applied only when IsRad is True. The pass above
                                ' always passes False, so stored angles are degrees.
                                FOut = RAD(FOut)
                            End If

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = FOut
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = T(I).Position.Depth
                            Pout.ItemType = 0
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = TPI
                            IV.Type = SoilInputVal.InputType.PI_7

                            Pout.InputVals.Add(IV)

                            Out.Add(Pout)
                        End If
                    End If
                End If
            Next

            Return Out

        End Function

        ''' <summary>
        ''' Codes 500, 501 and 502 select curve 0, 1 or 2. Any other code returns -1, which
        ''' GenerateFrictionAtterbergLimits drops through its FOut &gt; 0 test.
        ''' </summary>
        Public Function EstimateFRcvFromPIgeneral(ByRef EQUATION As Integer, ByRef PLINDEX As Double) As Double
            Dim out As Double = -1
            Select Case EQUATION
                Case 500
                    out = EstimateFRcvFromPI(PLINDEX, 0)
                Case 501
                    out = EstimateFRcvFromPI(PLINDEX, 1)
                Case 502
                    out = EstimateFRcvFromPI(PLINDEX, 2)
            End Select

            Return out
        End Function
        'Numeric representation of PHI friction angle (as degree value) as function of Plasticity Index using 7% Clay Equivalent Sand

        'https://stated.dk/publications-papers/Da-14_%284100%29_Friction_cover_effective.pdf   page 4 equation 2 and 3

        Function EstimateFRcvFromPI(ByRef PlasticityIndex As Double, ByRef CurveNumber As Integer) As Double
            ' Evaluates quadratic fits of angle against PI. Curve 2 is the mean of curves 0 and 1.
            ' For example, PI 20 gives 28.596 on curve 0, 33.533 on curve 1 and 31.064 on curve 2.
            ' An unknown curve number returns 0 from the unassigned OutAngle.
            Dim OutAngle As Double
            If PlasticityIndex > 100 Then Return -1
            Select Case CurveNumber
                Case 0
                    OutAngle = 0.001224 * PlasticityIndex ^ 2 - 0.273287 * PlasticityIndex + 33.572028
                Case 1
                    OutAngle = 0.001265 * PlasticityIndex ^ 2 - 0.276911 * PlasticityIndex + 38.565035
                Case 2
                    Dim A1 As Double = 0.001224 * PlasticityIndex ^ 2 - 0.273287 * PlasticityIndex + 33.572028
                    Dim A2 As Double = 0.001265 * PlasticityIndex ^ 2 - 0.276911 * PlasticityIndex + 38.565035
                    OutAngle = 0.5 * (A1 + A2)
            End Select
            Return OutAngle

        End Function

        ''' <summary>
        ''' Fills the Su group (type 1) for codes from 1000 to 1998. The code's first test type
        ''' chooses the source: the boring's SPT record, its OCR profiles alone, or its Atterberg PI
        ''' tests combined with its OCR profiles. All Su values end up divided by ConvC inside the
        ''' estimate functions, so points from different sources share units.
        ''' </summary>
        Public Sub PerformSuChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil), ByRef GBASE As GeoBaseProject)
            Dim TypeResultSu As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 1 Then
                    TypeResultSu = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 1000 And SSET.ListEq(N) < 1999 Then
                    ' As in the friction pass, only the first test type listed for a code is used.
                    Dim iTEST_TYPE As Integer = SoilEquationReferenceList.EquationUsesTestType(SSET.ListEq(N))(0)
                    If iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_SPT Then
                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)
                            Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)


                            If iSPT >= 0 Then
                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateSuSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                    If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                        myPoints = GenerateSuSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next
                    ElseIf iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_OCR Then



                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)

                            Dim myTListfull As New List(Of GeotechTest)
                            myTListfull = GeotechTest.ReturnListBasedOnCriteria(GBASE.OCRprofiles, -1, iBoring, -1)
                            If myTListfull.Count > 0 Then

                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateSuFromOCR(myTListfull, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                    If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                        myPoints = GenerateSuFromOCR(myTListfull, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next
                    ElseIf iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_ATTERBERG Then

                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)

                            Dim myTListfull As New List(Of GeotechTest)
                            myTListfull = GeotechTest.ReturnListBasedOnCriteria(GBASE.AtterbergLimits, -1, iBoring, -1)
                            Dim TListOCR As New List(Of GeotechTest)
                            TListOCR = GeotechTest.ReturnListBasedOnCriteria(GBASE.OCRprofiles, -1, iBoring, -1)

                            ' The boring's OCR profiles are sorted by depth and then passed
                            ' through RemoveHigherDuplicatesOnSameDepth. Only after that are they
                            ' searched by depth in GenerateSuFromPI_OCR.
                            TListOCR = GeotechTest.SortOnDepth(TListOCR)
                            TListOCR = GeotechTest.RemoveHigherDuplicatesOnSameDepth(TListOCR, 14)

                            ' Only the PI list decides whether a boring is processed. An empty OCR
                            ' list still allows points, with OCR then taken from the layer.
                            If myTListfull.Count > 0 Then

                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateSuFromPI_OCR(myTListfull, TListOCR, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                    If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                        myPoints = GenerateSuFromPI_OCR(myTListfull, TListOCR, B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultSu.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next

                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Converts SPT depths in clay layers into Su points, recording only the SPT value as
        ''' input. Non-clay layers are rejected here and again inside EstimateSuSPT, and a Su of 0
        ''' or less adds no point.
        ''' </summary>
        Public Function GenerateSuSPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                           Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            For I = 0 To SPT.DP.GetUpperBound(0)
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If
                    ' The clay test applies whatever filter was requested. A filtered non-clay
                    ' soil index therefore never produces Su points.
                    If MySoils(B.MyLayers(iLayer).LayerIndx).SoilType <> GeologicEngineeringSoils.cClays Then
                        IsOkay = False
                    End If
                    If IsOkay = True Then
                        Dim Pout As New SoilStatPoint
                        Dim MySu As Double = EstimateSuSPT(SPT.DP(I).SPT, SPT.nEfficiency, SPT.DP(I).Z, MySoils(B.MyLayers(iLayer).LayerIndx), SELECTED_EQUATION, MyI, Pout.MyXML)

                        If MySu > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MySu
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 1
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT

                            Pout.InputVals.Add(IV)

                            Out.Add(Pout)
                        End If
                    End If
                End If
            Next

            Return Out

        End Function
        Public Function EstimateSuSPT(ByRef nSPT As Integer, ByRef nEfficiency As Double, ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef EQ_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            ' Only codes 1000 and 1001 produce a value. Both divide the helper's result by
            ' MyI.ConvC. Non-clay soils and any other code return 0, which the caller's MySu > 0
            ' test rejects.
            If MySL.SoilType <> GeologicEngineeringSoils.cClays Then Return 0
            Select Case EQ_TYPE
                Case 1000
                    MyXL.Add_SimpleText("Estimate undrained shear strenght according to 1990 Manual of Estimating Soil Parameters, pg. 453")
                    Return Soil_EST_Su_Nspt_KSF(nSPT, MyI.UnitSystem, MyXL, MyI) / MyI.ConvC  'unit conversion!!!
                Case 1001
                    Dim su As Double = Soil_EST_Su_Nspt_KSF_Extended(nSPT, MyI, MyXL, 0.065)
                    MyXL.Add_SimpleText("Estimate undrained shear strenght according to Terzaghi-Peck, 1967")
                    Return su / MyI.ConvC  'unit conversion!!!
            End Select

            Return 0
        End Function

        ''' <summary>
        ''' For each OCR test in an accepted clay layer with OCR of at least 1, this computes
        ''' effective stress at the test's elevation. It then estimates Su from stress and OCR,
        ''' keyed by the layer soil's KnownSoilType. Points record the OCR value as their only
        ''' input.
        ''' </summary>
        Public Function GenerateSuFromOCR(ByRef TL As List(Of GeotechTest), ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                           Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            'get the Ocr profile
            For Each sti In TL
                Dim SPTEL As Double = B.MyLayers(1).EL - sti.Position.Depth

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If
                    If MySoils(B.MyLayers(iLayer).LayerIndx).SoilType <> GeologicEngineeringSoils.cClays Then
                        IsOkay = False
                    End If

                    Dim iOCR As Double = sti.GetValByType(GeotechTest.TestValueType.OCR_14)

                    ' OCR below 1, including a missing value read as 0, produces no point.
                    If IsOkay = True And iOCR >= 1 Then
                        Dim Pout As New SoilStatPoint

                        Dim MySu As Double
                        Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                        Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)
                        ' The omitted argument leaves the PI at its default of -1. Code 1002
                        ' ignores PI, while code 1003 would use that -1.
                        MySu = EstimateSuFromOCR_PI(SELECTED_EQUATION, HoldSVE, iOCR, MySoils(B.MyLayers(iLayer).LayerIndx).KnownSoilType, MyI, , Pout.MyXML)

                        If MySu > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MySu
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = sti.Position.Depth
                            Pout.ItemType = 1
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = iOCR
                            IV.Type = SoilInputVal.InputType.OCR


                            Pout.InputVals.Add(IV)


                            Out.Add(Pout)
                        End If
                    End If
                End If
            Next

            Return Out

        End Function
        ''' <summary>
        ''' Makes one Su point per PI test in an accepted clay layer with PI of at least 1. OCR
        ''' defaults to the layer's OCR and is replaced by the profile value at the same depth when
        ''' that value is at least 1. For example, a layer OCR of 1.5 and a profile value of 2.2
        ''' give 2.2, and a profile value below 1 keeps 1.5.
        ''' </summary>
        Public Function GenerateSuFromPI_OCR(ByRef TL_PI As List(Of GeotechTest), ByRef TL_OCR As List(Of GeotechTest), ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                           Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            'get the Ocr profile
            For Each sti In TL_PI
                Dim SPTEL As Double = B.MyLayers(1).EL - sti.Position.Depth

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If
                    If MySoils(B.MyLayers(iLayer).LayerIndx).SoilType <> GeologicEngineeringSoils.cClays Then
                        IsOkay = False
                    End If

                    Dim iPI As Double = sti.GetValByType(GeotechTest.TestValueType.PlasticityIndex_7)
                    ' The layer's OCR is the fallback used when the OCR profiles give no usable
                    ' value at this depth.
                    Dim iOCR As Double = B.MyLayers(iLayer).OCR

                    ' ReturnValAtDepth searches the depth-sorted OCR list for this test's depth.
                    ' Any result below 1 is treated as unusable.
                    Dim tOCR As Double = GeotechTest.ReturnValAtDepth(TL_OCR, GeotechTest.TestValueType.OCR_14, sti.Position.Depth)
                    If tOCR >= 1 Then
                        iOCR = tOCR
                    End If

                    If IsOkay = True And iPI >= 1 Then
                        Dim Pout As New SoilStatPoint

                        Dim MySu As Double
                        Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                        Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)
                        MySu = EstimateSuFromOCR_PI(SELECTED_EQUATION, HoldSVE, iOCR, MySoils(B.MyLayers(iLayer).LayerIndx).KnownSoilType, MyI, iPI, Pout.MyXML)

                        If MySu > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MySu
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = sti.Position.Depth
                            Pout.ItemType = 1
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = iPI
                            IV.Type = SoilInputVal.InputType.PI_7
                            Pout.InputVals.Add(IV)

                            Dim IV2 As SoilInputVal
                            IV2.val = iOCR
                            IV2.Type = SoilInputVal.InputType.OCR
                            Pout.InputVals.Add(IV2)

                            Out.Add(Pout)
                        End If
                    End If
                End If
            Next

            Return Out

        End Function
        ''' <summary>
        ''' Codes 1002 and 1003 select the correlation, and any other code returns -1. The optional
        ''' XML result defaults to Nothing, so a caller omitting it must use code 1002, which does
        ''' not write to it.
        ''' </summary>
        Public Function EstimateSuFromOCR_PI(ByRef EQ As Integer, ByRef sve As Double, ByRef OCR As Double, ByRef KnownSoilTypeNumber As Integer, ByRef MyI As ProjectInformation, Optional ByRef MyPI As Double = -1, Optional ByRef MyXL As MyXML_Result = Nothing) As Double
            Dim OUT As Double = -1

            Select Case EQ
                Case 1002
                    OUT = EstimateSu_OCR_sv_Ladd_1977(sve, OCR, KnownSoilTypeNumber)
                Case 1003
                    OUT = Estimate_Su_PI_OCR_Koutsoftas_Ladd_1985(OCR, sve, MyPI, MyXL, MyI)
            End Select

            ' Positive results are divided by ConvC, matching the SPT-based Su path so that every
            ' Su point shares units.
            If OUT > 0 Then OUT *= 1 / MyI.ConvC
            Return OUT
        End Function
        ''' <summary>
        ''' Su = m × σ've × OCR^b, with m and b chosen by known soil type and defaults of 0.23 and
        ''' 0.8. For example, the defaults with σ've 1000 and OCR 2 give 0.23 × 1000 × 1.741 ≈
        ''' 400.5. The result is in the same units as sve.
        ''' </summary>
        Public Function EstimateSu_OCR_sv_Ladd_1977(ByRef sve As Double, ByRef OCR As Double, ByRef KnownSoilTypeNumber As Integer) As Double
            Dim m As Double = 0.23
            Dim b As Double = 0.8
            Select Case KnownSoilTypeNumber
                Case GeologicEngineeringSoils.SP_CH
                    m = 0.27
                    b = 0.8
                Case GeologicEngineeringSoils.SP_CL
                    m = 0.26
                    b = 0.7465
                Case GeologicEngineeringSoils.SP_MH
                    m = 0.235
                    b = 0.778
                Case GeologicEngineeringSoils.SP_ML
                    m = 0.2
                    b = 0.8
                Case GeologicEngineeringSoils.PTK_PTKS
                    m = 0.16
                    b = 0.764
            End Select
            Return m * sve * (OCR ^ b)
        End Function

        Public Function Estimate_Su_PI_OCR_Koutsoftas_Ladd_1985(ByRef OCR As Double, ByRef SVE As Double, ByRef PIindex As Double, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            'https://stated.dk/publications-papers/Da-14_%284100%29_Friction_cover_effective.pdf page 14 equations 9 and 10
            Try
                ' For example, PI 20, OCR 1 and σ've 100 give (0.11 + 0.074) × 1 × 100 = 18.4. The
                ' function-name variable holds the value so that the XML line can show it rounded.
                Estimate_Su_PI_OCR_Koutsoftas_Ladd_1985 = (0.11 + 0.0037 * PIindex) * (OCR ^ 0.8) * SVE
                MyXL.Add_ThreeParameterMerge("S", "u", Mod_Math.GREEK_Sigma, "ve", , , , "(0.11 + 0.0037 PI)", , , , "OCR", , "0.8", , Math.Round(Estimate_Su_PI_OCR_Koutsoftas_Ladd_1985, MyI.RoundF + 2), MyI.UnitS & ", Koutsoftas-Ladd 1985")
            Catch ex As Exception
                Return 0
            End Try

            ' Any exception above returns 0. A negative product, which needs PI below about −29.7,
            ' is clipped to 0 here.
            Return Math.Max(Estimate_Su_PI_OCR_Koutsoftas_Ladd_1985, 0)
        End Function
        ''' <summary>
        ''' Fills the modulus group (type 4) for codes from 4000 to 4998, from SPT data only. The
        ''' OCR test-type branch is empty, so codes tied to OCR add no points.
        ''' </summary>
        Public Sub PerformEChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil))
            Dim TypeResultE As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 4 Then
                    TypeResultE = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 4000 And SSET.ListEq(N) < 4999 Then
                    Dim iTEST_TYPE As Integer = SoilEquationReferenceList.EquationUsesTestType(SSET.ListEq(N))(0)
                    If iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_SPT Then
                        For I = 0 To BLIST.Count - 1
                            Dim iBoring As Integer = BLIST(I)
                            Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)
                            If iSPT >= 0 Then
                                If SSET.ListOfSoilTypes.Count = 0 Then
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateE_SPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                    If myPoints.Count > 0 Then TypeResultE.v.AddRange(myPoints)
                                Else
                                    For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                        Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                        Dim myPoints As New List(Of SoilStatPoint)
                                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                        myPoints = GenerateE_SPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                        If myPoints.Count > 0 Then TypeResultE.v.AddRange(myPoints)
                                    Next
                                End If
                            End If
                        Next
                    ElseIf iTEST_TYPE = SoilEquationReferenceList.TEST_TYPE_OCR Then

                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' For each SPT depth in an accepted layer, this computes effective stress and then the
        ''' modulus by the selected code. It records the SPT value and, when the estimate produced
        ''' one, N1_60. Only moduli above 0 become points.
        ''' </summary>
        Public Function GenerateE_SPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                    Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            For I = 0 To SPT.DP.GetUpperBound(0)
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    If IsOkay = False Then
                        'don't do anything
                    Else
                        Dim Pout As New SoilStatPoint
                        Dim MyE As Double
                        ' HoldVal starts at -1 and is only overwritten by code 4006. For all other
                        ' codes the point records the SPT value alone.
                        Dim HoldVal As Double = -1
                        Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                        Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)
                        MyE = EstimateESPT(SPT.DP(I).SPT, SPT.nEfficiency, SPT.DP(I).Z, MySoils(B.MyLayers(iLayer).LayerIndx), SELECTED_EQUATION, MyI, Pout.MyXML, HoldSVE, HoldVal)

                        If MyE > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = MyE
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 4
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT

                            Pout.InputVals.Add(IV)
                            If HoldVal >= 0 Then
                                Dim IV_n60 As SoilInputVal
                                IV_n60.val = HoldVal
                                IV_n60.Type = SoilInputVal.InputType.N60
                                Pout.InputVals.Add(IV_n60)
                            End If
                            Out.Add(Pout)

                        End If

                    End If
                End If
            Next
            Return Out

        End Function
        ''' <summary>
        ''' Picks the modulus correlation by code and soil type. Combinations not listed leave -1;
        ''' for example, code 4001 on a gravel layer adds no point. Only code 4006 uses effective
        ''' stress and efficiency, converting the blow count to N1_60 first.
        ''' </summary>
        Public Function EstimateESPT(ByRef nSPT As Integer, ByRef nEfficiency As Double, ByRef MyDepth1 As Double, ByRef MySL As Soil, ByRef EQ_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef MySVE As Double, ByRef N1_60 As Double) As Double
            Dim outval As Double = -1
            'estimate with not changing N60 with depth
            Select Case EQ_TYPE
                Case 4000
                    MyXL.Add_SimpleText("Estimate undrained shear strength according to 1990 Manual of Estimating Soil Parameters, pg. 453")
                    outval = SetElasticityFromSPT_DEEPEX(MySL.SoilType, nSPT, MyI, MyXL)
                Case 4003 'from SPT
                    If MySL.SoilType = GeologicEngineeringSoils.cSandGravel Or MySL.SoilType = GeologicEngineeringSoils.cGravels Or MySL.SoilType = GeologicEngineeringSoils.IGMs Then
                        outval = Soil_EST_E_BowlesSandGravel1(nSPT, MyI, MyXL)
                    End If
                Case 4004
                    If MySL.SoilType = GeologicEngineeringSoils.cSandGravel Or MySL.SoilType = GeologicEngineeringSoils.cGravels Or MySL.SoilType = GeologicEngineeringSoils.IGMs Then
                        outval = Soil_EST_E_BowlesSandGravel2(nSPT, MyI, MyXL)
                    End If
                Case 4001 'from NSPT
                    If MySL.SoilType = GeologicEngineeringSoils.cSandGravel Then
                        outval = Soil_EST_E_RandolphNSPT(nSPT, 0.35, MyI, MyXL)
                    End If
                Case 4002
                    If MySL.SoilType = GeologicEngineeringSoils.cSandGravel Then
                        outval = Soil_EST_E_RandolphNSPT(nSPT, 0.35, MyI, MyXL)
                    End If
                Case 4005 'from SPT
                    If MySL.SoilType = GeologicEngineeringSoils.cSandSiltilty Then
                        outval = Soil_EST_E_BowlesSiltySand(nSPT, MyI, MyXL)
                    End If
                Case 4006
                    ' N1_60 is written back through the ByRef parameter, so GenerateE_SPT can
                    ' record it as an input.
                    N1_60 = N1_60_AASHTO(nSPT, MySVE, MyI, nEfficiency, MyXL)
                    outval = SetElasticityFromSPT_AASHTO_LRFD8(MySL.SoilType, N1_60, MyI, MyXL, MySL.SandCharacter)
            End Select

            Return outval
        End Function
        ''' <summary>
        ''' Picks one modulus helper per soil type. Sand-gravel takes the smaller of two
        ''' correlations: in unit system 2, N 10 gives min(27000, 25500) = 25500. IGMs reuse the
        ''' first sand-gravel helper, and clays use the Poisson-based helper with 0.4. Organics and
        ''' unlisted types return 0.
        ''' </summary>
        Function SetElasticityFromSPT_DEEPEX(ByRef MySoilType As Integer, ByRef Nvalue As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim tNVal As Double = Nvalue
            Dim iENSPT As Double
            Select Case MySoilType
                Case GeologicEngineeringSoils.cSandGravel
                    MyXL.Add_SimpleText("Estimate E from SPT for a sand soil type:")
                    Dim eA, eB As Double
                    eA = Soil_EST_E_RandolphNSPT(tNVal, 0.35, MyI, MyXL)
                    eB = Soil_EST_E_DApollonia1970(tNVal, MyI, MyXL)
                    ' Taking the minimum keeps the lower of the two estimates. Both must be in the
                    ' same units, which holds because both helpers apply the same unit ratio.
                    iENSPT = Math.Min(eA, eB)
                    MyXL.Add_TwoParameterMinComma("E", , "E", "Randolph", "E", "Dapollonia", Math.Round(iENSPT, MyI.RoundF), " set from minimum value.")
                    Return iENSPT
                Case GeologicEngineeringSoils.cGravels
                    MyXL.Add_SimpleText("Estimate E from SPT for a gravel or sandy gravel soil type:")
                    iENSPT = Soil_EST_E_BowlesSandGravel2(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cSandSiltilty
                    MyXL.Add_SimpleText("Estimate E from SPT for a silt/ silty sand soil type:")
                    iENSPT = Soil_EST_E_BowlesSiltySand(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.IGMs
                    MyXL.Add_SimpleText("Estimate E from IGM soil type using gravel equation (approximate)")
                    iENSPT = Soil_EST_E_BowlesSandGravel1(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cClays
                    MyXL.Add_SimpleText("Very rough estimation for clay soil type")
                    iENSPT = Soil_EST_E_RandolphNSPT(tNVal, 0.4, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cOrganics

            End Select

            Return 0

        End Function

        ''' <summary>
        ''' Uses the same soil-type choices, constants and helpers as SetElasticityFromSPT_DEEPEX.
        ''' Organics and unlisted soil types return 0.
        ''' </summary>
        Function SetElasticityFromSPT_Equation(ByRef MySoilType As Integer, ByRef Nvalue As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim tNVal As Double = Nvalue
            Dim iENSPT As Double
            Select Case MySoilType
                Case GeologicEngineeringSoils.cSandGravel
                    MyXL.Add_SimpleText("Estimate E from SPT for a sand soil type:")
                    Dim eA, eB As Double
                    eA = Soil_EST_E_RandolphNSPT(tNVal, 0.35, MyI, MyXL)
                    eB = Soil_EST_E_DApollonia1970(tNVal, MyI, MyXL)
                    iENSPT = Math.Min(eA, eB)
                    MyXL.Add_TwoParameterMinComma("E", , "E", "Randolph", "E", "Dapollonia", Math.Round(iENSPT, MyI.RoundF), " set from minimum value.")
                    Return iENSPT
                Case GeologicEngineeringSoils.cGravels
                    MyXL.Add_SimpleText("Estimate E from SPT for a gravel or sandy gravel soil type:")
                    iENSPT = Soil_EST_E_BowlesSandGravel2(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cSandSiltilty
                    MyXL.Add_SimpleText("Estimate E from SPT for a silt/ silty sand soil type:")
                    iENSPT = Soil_EST_E_BowlesSiltySand(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.IGMs
                    MyXL.Add_SimpleText("Estimate E from IGM soil type using gravel equation (approximate)")
                    iENSPT = Soil_EST_E_BowlesSandGravel1(tNVal, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cClays
                    MyXL.Add_SimpleText("Very rough estimation for clay soil type")
                    iENSPT = Soil_EST_E_RandolphNSPT(tNVal, 0.4, MyI, MyXL)
                    Return iENSPT
                Case GeologicEngineeringSoils.cOrganics

            End Select

            Return 0

        End Function
        ''' <summary>
        ''' Chooses a linear N1_60 helper by soil type. Sands are further split by SandCharacter.
        ''' Gravels and IGMs share one helper, and silty sands use the silt helper. Clays, organics
        ''' and unlisted types return 0, so no modulus point is made for them under code 4006.
        ''' </summary>
        Function SetElasticityFromSPT_AASHTO_LRFD8(ByRef MySoilType As Integer, ByRef N1_60 As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, ByRef SoilCharacter As Integer) As Double
            Dim iENSPT As Double
            Select Case MySoilType
                Case GeologicEngineeringSoils.cSandGravel   'sands
                    MyXL.Add_SimpleText("Estimate E from SPT for a sand soil type:")
                    Select Case SoilCharacter
                        Case Is = FineCoarseSandType.CLEAN_FINE_SAND_TO_MEDIUM_SANDS, FineCoarseSandType.SLIGHTLY_SILTY_SANDS
                            iENSPT = Soil_EST_E_AASHTO8_CLEAN_FINE_SAND(N1_60, MyI, MyXL) 'this is E from SPT
                            Return iENSPT
                        Case Is = FineCoarseSandType.FINE_SANDS_WITH_LITTLE_GRAVEL, FineCoarseSandType.COARSE_SANDS, FineCoarseSandType.SANDS_WITH_LITTLE_SILT
                            iENSPT = Soil_EST_E_AASHTO8_COARSE_SANDS_SANDS_LITTLE_GRAVEL(N1_60, MyI, MyXL) 'this is E from SPT
                            Return iENSPT
                    End Select
                    ' Reached when the sand character matches neither list. iENSPT is still 0, so
                    ' the point is dropped.
                    Return iENSPT


                Case GeologicEngineeringSoils.cGravels
                    MyXL.Add_SimpleText("Estimate E from SPT for a gravel or sandy gravel soil type:")
                    iENSPT = Soil_EST_E_AASHTO8_COARSE_SANDY_GRAVEL_GRAVELS(N1_60, MyI, MyXL) 'this is E from SPT
                    Return iENSPT
                Case GeologicEngineeringSoils.cSandSiltilty
                    MyXL.Add_SimpleText("Estimate E from SPT for a silt/ silty sand soil type:")
                    iENSPT = Soil_EST_E_AASHTO8_SILTS(N1_60, MyI, MyXL) 'this is E from SPT
                    Return iENSPT
                Case GeologicEngineeringSoils.IGMs
                    MyXL.Add_SimpleText("Estimate E from IGM soil type using gravel equation (approximate)")
                    iENSPT = Soil_EST_E_AASHTO8_COARSE_SANDY_GRAVEL_GRAVELS(N1_60, MyI, MyXL) 'this is E from SPT
                    Return iENSPT
                Case GeologicEngineeringSoils.cOrganics

            End Select

            Return 0

        End Function


        Public Function EstimateEuFromOCR_PI(ByRef EQ As Integer, ByRef sve As Double, ByRef OCR As Double, ByRef MyPI As Double, ByRef KnownSoilTypeNumber As Integer, ByRef MyI As ProjectInformation) As Double
            Dim OUT As Double = -1


            If OUT > 0 Then OUT *= 1 / MyI.ConvC
            Return OUT
        End Function
        ''' <summary>
        ''' E = 2 N (1 + v) × 1000. For example, N 10 and v 0.35 give 27000 in unit system 2. Other
        ''' systems are scaled by UnitConvert(1).S / UnitConvert(UnitSystem − 1).S, and the
        ''' converted value is added to the XML.
        ''' </summary>
        Public Function Soil_EST_E_RandolphNSPT(ByRef Nspt As Double, ByRef v As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = Nspt * (2 * (1 + v)) * 1000
            MyXL.Add_TwoParameterMultiply("E (MPa)", , "2 N", "SPT", "(1+v)", , Math.Round(outVAl, 3), "kPa from Randolph 1981")
            MyXL.Add_SimpleEqual("N", "SPT", Nspt, " bpf (or bp30cm)")
            MyXL.Add_SimpleEqual("v", , Math.Round(v, 3), " poisson's ratio")
            If MyI.UnitSystem <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return outVAl
        End Function
        ''' <summary>
        ''' E = (18 + 0.75 N) × 1000. For example, N 10 gives 25500 in unit system 2, with the same
        ''' unit scaling as the helper above.
        ''' </summary>
        Public Function Soil_EST_E_DApollonia1970(ByRef Nspt As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = (18 + 0.75 * Nspt) * 1000
            MyXL.Add_TwoParameterAdd("E (MPa)", , "18", , "0.75 N", "SPT", Math.Round(outVAl, 3), "kPa from D'Apollonia 1970")
            MyXL.Add_SimpleEqual("N", "SPT", Nspt, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return outVAl
        End Function
        ''' <summary>
        ''' E = 1.2 (N + 6) × 1000. For example, N 10 gives 19200 in unit system 2.
        ''' </summary>
        Public Function Soil_EST_E_BowlesSandGravel1(ByRef Nspt As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = 1.2 * (Nspt + 6) * 1000
            MyXL.Add_TwoParameterAdd("E (MPa)", , "1.2 (N", "SPT", "6)", , Math.Round(outVAl, 3), "kPa from Bowles 1981")
            MyXL.Add_SimpleEqual("N", "SPT", Nspt, " bpf (or bp30cm)")

            If MyI.UnitSystem <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return outVAl
        End Function
        ''' <summary>
        ''' Uses 0.6 (N + 6) below N 15 and adds 2 from N 15 up. N 10 gives 9600 and N 20 gives
        ''' 17600. The step means N 14.99 gives about 12594 while N 15 gives 14600.
        ''' </summary>
        Public Function Soil_EST_E_BowlesSandGravel2(ByRef Nspt As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double
            If Nspt < 15 Then
                outVAl = 0.6 * (Nspt + 6) * 1000
                MyXL.Add_TwoParameterAdd("E (MPa)", , "0.6 (N", "SPT", "6)", , Math.Round(outVAl, 3), "kPa, sand and gravel, from Bowles 1981, N smaller than 15")
            Else
                outVAl = (0.6 * (Nspt + 6) + 2) * 1000
                MyXL.Add_TwoParameterAdd("E (MPa)", , "2 + 0.6 (N", "SPT", "6)", , Math.Round(outVAl, 3), "kPa, sand and gravel, from Bowles 1981, N 15 or greater")
            End If
            MyXL.Add_SimpleEqual("N", "SPT", Nspt, " bpf (or bp30cm)")

            If MyI.UnitSystem <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return outVAl
        End Function
        ''' <summary>
        ''' E = 0.3 (N + 6) × 1000, rounded to one decimal after unit scaling. For example, N 10
        ''' gives 4800 in unit system 2.
        ''' </summary>
        Public Function Soil_EST_E_BowlesSiltySand(ByRef Nspt As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = 0.3 * (Nspt + 6) * 1000
            MyXL.Add_TwoParameterAdd("E (MPa)", , "0.3 (N", "SPT", "6)", , Math.Round(outVAl, 3), "kPa, silt and silty sand, from Bowles 1981)")
            MyXL.Add_SimpleEqual("N", "SPT", Nspt, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' E = 2.5 N × 1000, scaled outside unit system 2 and rounded to one decimal. For example,
        ''' N 10 gives 25000.
        ''' </summary>
        Public Function Soil_EST_E_25NSPT(ByRef Nspt As Double, ByRef MyU As Integer) As Double

            Dim outVAl As Double = Nspt * 2.5 * 1000
            If MyU <> 2 Then
                outVAl *= UnitConvert(1).S / UnitConvert(MyU - 1).S
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' E = 8.064 × N1_60; for example, N1_60 10 gives 80.64. Unlike the helpers above, unit
        ''' system 1 is the base here. Other systems scale by UnitConvert(0).S /
        ''' UnitConvert(UnitSystem − 1).S before rounding to one decimal.
        ''' </summary>
        Public Function Soil_EST_E_AASHTO8_SILTS(ByRef N1_60 As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = 8.064 * N1_60
            MyXL.Add_TwoParameterMultiply("E (ksi)", , "0.056", , "N1", "60", Math.Round(outVAl, 3), " ksf, silt, sandy silts, slightly cohesive mix, AASHTO LRFD 8th")
            MyXL.Add_SimpleEqual("N1", "60", N1_60, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 1 Then
                outVAl *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' E = 13.968 × N1_60 in unit system 1; for example, N1_60 10 gives 139.68. Scaling and
        ''' rounding follow the silt helper.
        ''' </summary>
        Public Function Soil_EST_E_AASHTO8_CLEAN_FINE_SAND(ByRef N1_60 As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = 13.968 * N1_60
            MyXL.Add_TwoParameterMultiply("E (ksi)", , "0.097", , "N1", "60", Math.Round(outVAl, 3), " ksf, clean fine to medium sand, slightly silty sands, AASHTO LRFD 8th")
            MyXL.Add_SimpleEqual("N1", "60", N1_60, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 1 Then
                outVAl *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' E = 20.016 × N1_60 in unit system 1; for example, N1_60 10 gives 200.16. Scaling and
        ''' rounding follow the silt helper.
        ''' </summary>
        Public Function Soil_EST_E_AASHTO8_COARSE_SANDS_SANDS_LITTLE_GRAVEL(ByRef N1_60 As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim outVAl As Double = 20.016 * N1_60
            MyXL.Add_TwoParameterMultiply("E (ksi)", , "0.139", , "N1", "60", Math.Round(outVAl, 3), " ksf, coarse sands, sands with little gravel, AASHTO LRFD 8th")
            MyXL.Add_SimpleEqual("N1", "60", N1_60, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 1 Then
                outVAl *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' E = 24.048 × N1_60 in unit system 1; for example, N1_60 10 gives 240.48. This helper
        ''' serves both gravels and IGMs.
        ''' </summary>
        Public Function Soil_EST_E_AASHTO8_COARSE_SANDY_GRAVEL_GRAVELS(ByRef N1_60 As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double

            Dim outVAl As Double = 24.048 * N1_60
            MyXL.Add_TwoParameterMultiply("E (ksi)", , "0.167", , "N1", "60", Math.Round(outVAl, 3), " ksf, sandy gravels and gravels, AASHTO LRFD 8th")
            MyXL.Add_SimpleEqual("N1", "60", N1_60, " bpf (or bp30cm)")
            If MyI.UnitSystem <> 1 Then
                outVAl *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
                MyXL.Add_SimpleEqual("E", , Math.Round(outVAl, 3), MyI.UnitS)
            End If
            Return Math.Round(outVAl, 1)
        End Function
        ''' <summary>
        ''' Converts a raw blow count to N1_60 in three steps: energy correction to N60, an
        ''' overburden factor from stress, and their product. For example, N 20 at efficiency 60
        ''' with σ've 1 in unit system 1 gives N60 20, C = 0.77 log10 40 ≈ 1.234 and N1_60 ≈ 24.67.
        ''' </summary>
        Public Function N1_60_AASHTO(ByRef NSPT As Integer, ByRef MySVE As Double, ByRef MyI As ProjectInformation, ByRef nEfficiency As Double, ByRef MyXL As MyXML_Result) As Double
            'Step 1   N60
            Dim N60 As Double = NSPT * nEfficiency / 60
            ' The N60 formula and result are written to the XML before the stress factor is
            ' computed.
            MyXL.Add_FractionTwoByOne("N", "60", "N", "SPT", , "EFF", , , "60", , , Math.Round(N60, 3), " AASHTO 8, Eq. 10.4.6.2.4-2")

            'Step 2  N1:   C= 0.77 LOG(40/sigmave)

            Dim MySVE_TSF As Double
            Dim C As Double

            MySVE_TSF = MySVE
            ' The log needs stress in unit-system-1 terms, so other systems are scaled by
            ' UnitConvert(UnitSystem − 1).S / UnitConvert(0).S. That ratio is the reverse of the
            ' one the modulus helpers use for their outputs.
            If MyI.UnitSystem > 1 Then
                MySVE_TSF = MySVE * UnitConvert(MyI.UnitSystem - 1).S / UnitConvert(0).S
            End If
            C = 0.77 * Math.Log10(40 / MySVE_TSF)

            MyXL.Add_OneParameterMergeTwoParameterFraction("C", "N", "0.77 Log", "10", , "40", , GREEK_Sigma, "ve.ksf", Math.Round(C, 3), " AASHTO 8, Eq. 10.4.6.2.4-1")
            ' Low stresses raise C, so it is capped at 2. For example, σ've 0.1 gives 0.77 × log10
            ' 400 ≈ 2.004, which becomes 2.
            C = Math.Min(C, 2)
            MyXL.Add_TwoParameterMinComma("C", "N", "C", "N", "2", , Math.Round(C, 3))

            Dim N1_60 As Double
            N1_60 = N60 * C
            MyXL.Add_TwoParameterMultiply("N1", "60", "C", "N", "N", "60", Math.Round(N1_60, 3), " AASHTO 8, Eq. 10.4.6.2.4-1")
            Return N1_60

        End Function
        ''' <summary>
        ''' Derives strain points (type 6) from every Su point. Each new point starts from
        ''' CloneBasic of the Su point and has its VAL replaced by the strain for that Su. This must
        ''' run after PerformSuChecks, and it returns at once when the set has no Su group.
        ''' </summary>
        Public Sub PerformE50Checks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil))

            Dim TypeResultE50 As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 6 Then
                    TypeResultE50 = r
                    Exit For
                End If
            Next

            Dim TypeResultSu As SoilEstimateResultsGroup = Nothing
            For Each r In SSET.RES
                If r.TypeParameter = 1 Then
                    TypeResultSu = r
                    Exit For
                End If
            Next


            ' A missing Su group means there is nothing to derive. A present but empty group
            ' simply adds no points.
            If TypeResultSu Is Nothing Then Return

            For N = 0 To SSET.ListEq.Count - 1
                ' Every code accepted for general type 6 adds a full copy of the derived points.
                ' Two such codes therefore double each point.
                If SoilEstimationSet.ContainsGeneralTypeEquation(6, SSET.ListEq(N)) = True Then
                    For Each SPsu In TypeResultSu.v
                        Dim NewPt As New SoilStatPoint
                        NewPt = SPsu.CloneBasic
                        NewPt.VAL = Estimate_e50_FromSu(SPsu.VAL, DS(0).ProjectInfo.UnitSystem)
                        TypeResultE50.v.Add(NewPt)
                    Next
                End If
            Next

        End Sub
        ''' <summary>
        ''' Converts Su into unit system 1 with the .c factors when MyU is above 1. It then reads
        ''' strain from the breakpoints Su 0, 200, 500, 800, 1250, 3000 and 7250, whose values fall
        ''' from 0.03 to 0.004, through Find_VALatX. When the lookup reports failure, 0.03 is
        ''' returned.
        ''' </summary>
        Public Shared Function Estimate_e50_FromSu(ByRef Su As Double, ByRef MyU As Integer) As Double
            'Su must be in Lb/ft2
            Dim OUT As Double
            ' Unit systems 0 and 1 are used as given. Only systems above 1 are converted.
            Dim conv As Double = Su
            If MyU > 1 Then
                conv = conv * UnitConvert(0).c / UnitConvert(MyU - 1).c
            End If
            'conv=psf
            Dim Arer(7), Brer(7) As Double
            Arer(0) = 0.0
            Brer(0) = 0.03

            Arer(1) = 200
            Brer(1) = 0.03

            Arer(2) = 500
            Brer(2) = 0.02

            Arer(3) = 800
            Brer(3) = 0.01

            Arer(4) = 1250
            Brer(4) = 0.007

            Arer(5) = 3000
            Brer(5) = 0.005

            Arer(6) = 7250
            Brer(6) = 0.004

            Arer(7) = 725000000000.0#
            Brer(7) = 0.004
            Dim ISV As Integer = 0
            ' The last breakpoint is set far above the others and also holds 0.004, which extends
            ' the table's range for very high Su values.
            If Find_VALatX(Arer, Brer, conv, OUT, ISV) = False Then
                OUT = 0.03
            End If
            Return OUT
        End Function

        ''' <summary>
        ''' Fills the k group (type 7) from two independent sources, each used only when its group
        ''' exists. Friction points feed code 6001, and DR points feed code 6002 with the water
        ''' table taken into account. Only sand-gravel, silty sand, gravels and IGMs produce points,
        ''' so clay friction or DR points are ignored.
        ''' </summary>
        Public Sub PerformKreeseChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil), ByRef B As List(Of Boring))

            Dim TypeResultKR As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 7 Then
                    TypeResultKR = r
                    Exit For
                End If
            Next

            Dim TypeResultPhi As SoilEstimateResultsGroup = Nothing
            For Each r In SSET.RES
                If r.TypeParameter = 0 Then
                    TypeResultPhi = r
                    Exit For
                End If
            Next

            If TypeResultPhi IsNot Nothing Then
                For N = 0 To SSET.ListEq.Count - 1
                    If SoilEstimationSet.ContainsGeneralTypeEquation(7, SSET.ListEq(N)) = True Then
                        For Each SPphi In TypeResultPhi.v
                            ' Points with a negative soil index cannot be matched to MySoils and
                            ' are skipped.
                            If SPphi.SoilTypeIndex >= 0 Then
                                Select Case SSET.ListEq(N)
                                    Case 6001
                                        Dim NewPt As New SoilStatPoint
                                        NewPt = SPphi.CloneBasic
                                        NewPt.EquationReference = SSET.ListEq(N)
                                        ' The soil type decides whether a point qualifies. A clay
                                        ' layer's friction angle, even when positive, yields no k
                                        ' value.
                                        Select Case MySoils(SPphi.SoilTypeIndex).SoilType
                                            Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cSandSiltilty, GeologicEngineeringSoils.cGravels, GeologicEngineeringSoils.IGMs
                                                NewPt.VAL = Estimate_KreeseFromFrictionAngle(SPphi.VAL, False, DS(0).ProjectInfo, NewPt.MyXML)
                                                NewPt.ItemType = 7
                                                Dim TV As SoilInputVal
                                                TV = Nothing
                                                TV.val = SPphi.VAL
                                                TV.Type = SoilInputVal.InputType.Phi_Efvve


                                                NewPt.InputVals.Add(TV)
                                                TypeResultKR.v.Add(NewPt)
                                        End Select
                                End Select


                            End If
                        Next
                    End If
                Next
            End If

            Dim TypeResultDR As SoilEstimateResultsGroup = Nothing
            For Each r In SSET.RES
                If r.TypeParameter = 5 Then
                    TypeResultDR = r
                    Exit For
                End If
            Next

            'k from relative density
            If TypeResultDR IsNot Nothing Then
                For N = 0 To SSET.ListEq.Count - 1
                    If SoilEstimationSet.ContainsGeneralTypeEquation(7, SSET.ListEq(N)) = True Then
                        For Each SPdr In TypeResultDR.v
                            ' DR points also need a BoringIndex above 0 so the water level can be
                            ' found. Points from boring 0 are therefore skipped here.
                            If SPdr.SoilTypeIndex >= 0 And SPdr.BoringIndex > 0 Then
                                'estimate kc for cohesionless soils
                                Select Case SSET.ListEq(N)
                                    Case 6002

                                        Dim NewPt As New SoilStatPoint
                                        NewPt = SPdr.CloneBasic
                                        Dim iSPTindex As Integer = SSET.ReturnDSindex(SPdr.BoringIndex, DS, True)
                                        Dim ELW As Double = Water_EL(0, B(SPdr.BoringIndex).X, DS(iSPTindex), 0, Nothing)

                                        Dim BelowGWT As Boolean
                                        ' BelowGWT stays False when the point's elevation is at or
                                        ' above the water elevation. Its negation is passed as
                                        ' IsAboveGWT, so a point exactly at the water level uses
                                        ' the above-water fit.
                                        If NewPt.z < ELW Then
                                            BelowGWT = True
                                        End If


                                        Select Case MySoils(SPdr.SoilTypeIndex).SoilType
                                            Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cSandSiltilty, GeologicEngineeringSoils.cGravels, GeologicEngineeringSoils.IGMs
                                                NewPt.VAL = Estimate_KreeseRelativeDensity(SPdr.VAL, DS(0).ProjectInfo, NewPt.MyXML, Not BelowGWT)
                                                NewPt.ItemType = 7
                                                NewPt.EquationReference = SSET.ListEq(N)
                                                Dim TV As SoilInputVal
                                                TV = Nothing
                                                TV.val = SPdr.VAL
                                                TV.Type = SoilInputVal.InputType.DR_Percent
                                                NewPt.InputVals.Add(TV)
                                                TypeResultKR.v.Add(NewPt)
                                        End Select
                                End Select
                            End If
                        Next
                    End If
                Next

            End If
            Return

        End Sub

        ''' <summary>
        ''' k = 320 tan φ − 152.38, floored at 10 before unit scaling. For example, 30° gives 320 ×
        ''' 0.5774 − 152.38 ≈ 32.37, while 25° gives about −3.16 and is raised to 10. Unit systems 0
        ''' and 1 are left as computed; higher ones use the Fsub ratio.
        ''' </summary>
        Public Shared Function Estimate_KreeseFromFrictionAngle(FR As Double, ByRef IsRAD As Boolean, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result) As Double
            Dim OUT As Double
            Dim iFR As Double = FR
            If Not IsRAD Then iFR *= Math.PI / 180
            OUT = 320 * Math.Tan(iFR) - 152.38
            MyXL.Add_TwoParameterSubtract("k", "Reese", "320 tan" & GREEK_PHI, , "152.38", , Math.Round(OUT, 3), " pci backfitted to Reese 1974")
            ' The floor is applied before the minimum-value note, so exactly 10 also triggers that
            ' note.
            OUT = Math.Max(OUT, 10)
            If OUT = 10 Then MyXL.Add_SimpleEqual("k", "Reese", "10", "pci minimum value set")
            If MyI.UnitSystem > 1 Then
                OUT = OUT * UnitConvert(0).Fsub / UnitConvert(MyI.UnitSystem - 1).Fsub
                MyXL.Add_SimpleEqual("k", "Reese", Math.Round(OUT, 3), MyI.UnitFSUB)
            End If
            Return OUT
        End Function
        ''' <summary>
        ''' A quartic in DR, with one set of coefficients above the water table and another below.
        ''' T1–T4 only build the displayed formula. Results below 1 are raised to 1: for example, DR
        ''' 1 gives −0.3825 above and about −0.112 below, and both return 1 before unit scaling.
        ''' </summary>
        Public Function Estimate_KreeseRelativeDensity(DR As Double, ByRef MyI As ProjectInformation, ByRef MyXL As MyXML_Result, IsAboveGWT As Boolean) As Double
            Dim OUT As Double
            Dim iDR As Double = DR

            Dim T1(3), T2(3), T3(3), T4(3) As String
            If IsAboveGWT = True Then
                'k = -0.1683 DR4 + 2.7917 DR3 + 0.8177 DR2 - 3.8236 DR (psi)
                'here, above GWT
                T3(0) = "-"
                T1(0) = "0.1683 DR"
                T4(0) = "4"

                T1(1) = "2.7917 DR"
                T4(1) = "3"
                T3(1) = "+"

                T1(2) = "0.8177 DR"
                T4(2) = "2"
                T3(2) = "+"

                T1(3) = "3.8236 DR"
                T3(3) = "-"
                OUT = -0.1683 * (iDR ^ 4) + 2.7917 * (iDR ^ 3) + 0.8177 * (iDR ^ 2) - 3.8236 * iDR
                MyXL.Add_MergeGeneric("k", "Reese", T3, T1, T2, T4, Math.Round(OUT, 2), " psi, above GWT, backfitted to Reese")
            Else
                OUT = (-0.0004648 * (iDR ^ 4) + 0.06494 * (iDR ^ 3) + 6.4315 * (iDR ^ 2) - 6.6076 * iDR)
                T3(0) = "-"
                T1(0) = "0.004648 DR"
                T4(0) = "4"

                T1(1) = "0.06494 DR"
                T4(1) = "3"
                T3(1) = "+"

                T1(2) = "6.4315 DR"
                T4(2) = "2"
                T3(2) = "+"

                T1(3) = "6.6076 DR"
                T3(3) = "-"
                MyXL.Add_MergeGeneric("k", "Reese", T3, T1, T2, T4, Math.Round(OUT, 2), " psi, below GWT, backfitted to Reese")
            End If
            ' Flooring after both branches means the XML shows the unfloored value first and then
            ' the minimum-value note.
            OUT = Math.Max(OUT, 1)
            If OUT = 1 Then MyXL.Add_SimpleEqual("k", "Reese", "1", "pci minimum value set")
            If MyI.UnitSystem > 1 Then
                OUT = OUT * UnitConvert(0).Fsub / UnitConvert(MyI.UnitSystem - 1).Fsub
                MyXL.Add_SimpleEqual("k", "Reese", Math.Round(OUT, 3), MyI.UnitFSUB)
            End If
            Return OUT
        End Function

        ''' <summary>
        ''' Fills the DR group (type 5) for codes from 5000 to 5998. A boring contributes only when
        ''' both its SPT index and its design-section index are non-negative. With a soil-type
        ''' filter, one call runs per listed soil index.
        ''' </summary>
        Public Sub PerformRelativeDensityChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil))
            Dim TypeResultDR As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 5 Then
                    TypeResultDR = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 5000 And SSET.ListEq(N) < 5999 Then
                    For I = 0 To BLIST.Count - 1
                        Dim iBoring As Integer = BLIST(I)
                        Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)
                        Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                        Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)

                        ' Both indices are required here, while the other passes check only the
                        ' SPT index.
                        If iDS >= 0 And iSPT >= 0 Then
                            If SSET.ListOfSoilTypes.Count = 0 Then
                                Dim myPoints As New List(Of SoilStatPoint)
                                myPoints = GenerateRelativeDensitySPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, SSET.ListEq(N), iBoring, ELW, DS(iDS))
                                If myPoints.Count > 0 Then TypeResultDR.v.AddRange(myPoints)
                            Else
                                For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                    Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                    Dim myPoints As New List(Of SoilStatPoint)

                                    ' The empty argument keeps LayerIndx at -1, which
                                    ' GenerateRelativeDensitySPT needs in order to produce any
                                    ' points.
                                    myPoints = GenerateRelativeDensitySPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, SSET.ListEq(N), iBoring, ELW, DS(iDS), , iSoilTypeIndex)
                                    If myPoints.Count > 0 Then TypeResultDR.v.AddRange(myPoints)
                                Next
                            End If
                        End If
                    Next
                End If
            Next

        End Sub
        ''' <summary>
        ''' Only a negative LayerIndx produces points, and DR is stored as percent. Code 5000
        ''' computes N60 from effective stress and reads DR from a soil table. Code 5001 uses the
        ''' raw blow count for sand-gravel, silty sand and gravels only. Other codes leave myDr at
        ''' -1, so no point is made.
        ''' </summary>
        Public Function GenerateRelativeDensitySPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef EQ As Integer, ByRef Bindex As Integer, ByRef ELW As Double, ByRef DS As DesignSection, Optional LayerIndx As Integer = -1, Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)

            If LayerIndx < 0 Then

                For I = 0 To SPT.DP.GetUpperBound(0)
                    Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                    Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                    Dim IsOkay As Boolean = True
                    If iLayer >= 1 Then
                        If LayerIndx > 0 Then
                            If LayerIndx <> iLayer Then IsOkay = False
                        End If

                        If SoilTypIndx > 0 Then
                            If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                        End If

                        If IsOkay = False Then
                            'don't do anything
                        Else
                            Dim Pout As New SoilStatPoint
                            Dim myDr As Double = -1
                            Dim tn60 As Double = -1

                            Select Case EQ

                                Case 5000
                                    Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                                    Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)

                                    ' tmax_val is passed at its default of 0, unlike the 100 used
                                    ' in the OCR pass.
                                    Dim tmax_val As Double
                                    tn60 = Soil_EST_N60_LiaoWhitman(SPT.DP(I).SPT, HoldSVE, SPT.nEfficiency, MyI.UnitSystem, tmax_val, Pout.MyXML)
                                    myDr = EST_RelativeDensity_DeepEX(MyI.UnitSystem, tn60, MySoils(B.MyLayers(iLayer).LayerIndx).SoilType, MySoils(B.MyLayers(iLayer).LayerIndx).SandCharacter)
                                    ' The table gives a fraction, so for example 0.584 becomes
                                    ' 58.4. A failed lookup of -1 becomes −100 and is dropped by
                                    ' the > 0 test.
                                    myDr *= 100
                                    Pout.EquationReference = 5000
                                Case 5001
                                    If MySoils(B.MyLayers(iLayer).LayerIndx).SoilType = GeologicEngineeringSoils.cSandGravel Or MySoils(B.MyLayers(iLayer).LayerIndx).SoilType = GeologicEngineeringSoils.cSandSiltilty Or MySoils(B.MyLayers(iLayer).LayerIndx).SoilType = GeologicEngineeringSoils.cGravels Then
                                        myDr = Soil_EST_DR_Sand_Nspt(SPT.DP(I).SPT, Pout.MyXML)
                                        Pout.EquationReference = 5001
                                    End If
                            End Select
                            If myDr > 0 Then
                                Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                                Pout.VAL = myDr
                                Pout.x = B.X
                                Pout.y = B.Y
                                Pout.z = SPTEL
                                Pout.depth = SPT.DP(I).Z
                                Pout.ItemType = 5
                                Pout.BoringIndex = Bindex

                                Dim IV As SoilInputVal
                                IV.val = SPT.DP(I).SPT
                                IV.Type = SoilInputVal.InputType.SPT
                                Pout.InputVals.Add(IV)
                                ' tn60 stays -1 for code 5001, so only code 5000 records an N60
                                ' input.
                                If tn60 >= 0 Then
                                    Dim IV_n60 As SoilInputVal
                                    IV_n60.val = tn60
                                    IV_n60.Type = SoilInputVal.InputType.N60
                                    Pout.InputVals.Add(IV_n60)
                                End If
                                Out.Add(Pout)
                            End If
                        End If
                    End If
                Next
            Else

            End If

            Return Out

        End Function
        ''' <summary>
        ''' Chooses one of four N60-to-DR tables by soil type and sand character. Gravels use table
        ''' 1. Sand-gravel uses table 2, 3 or 4 for fine sands with little gravel, coarse sands, and
        ''' sands with little silt. Silty sands use table 4. Every other case, including clays and
        ''' clean fine-to-medium sand, keeps TTAB at -1 and returns -1.
        ''' </summary>
        Public Function EST_RelativeDensity_DeepEX(MyU As Integer, ByVal MyNSPT As Double, ByRef SoilTYpe As Integer, ByRef Soil_Character As Integer) As Double
            'use DeepEX table

            Dim TTAB As Integer = -1
            Select Case SoilTYpe
                Case GeologicEngineeringSoils.cGravels
                    TTAB = 1    'use gravels
                Case GeologicEngineeringSoils.cSandGravel
                    Select Case Soil_Character
                        Case Is = FineCoarseSandType.FINE_SANDS_WITH_LITTLE_GRAVEL
                            TTAB = 2
                        Case Is = FineCoarseSandType.COARSE_SANDS
                            TTAB = 3
                        Case Is = FineCoarseSandType.SANDS_WITH_LITTLE_SILT
                            TTAB = 4
                    End Select
                Case GeologicEngineeringSoils.cSandSiltilty
                    TTAB = 4
            End Select

            'construct n60 table
            Try
                ' Each case pairs an N60 grid XI with DR fractions YI of equal length and asks
                ' Find_VALatX for the value at MyNSPT. When the lookup reports failure, or any
                ' exception is caught, the method ends at -1.
                Select Case TTAB
                    Case 1
                        Dim XI() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5, 85, 87.5, 90}
                        Dim YI() As Double = {0, 0.16221752, 0.229410217, 0.280968986, 0.32443504, 0.362729401, 0.397350151, 0.429187216, 0.458820433, 0.486652559, 0.512976839, 0.538014648, 0.561937972, 0.584883585, 0.606962381, 0.628265753, 0.648870079, 0.668839968, 0.68823065, 0.707089776, 0.725458803, 0.743374063, 0.760867611, 0.777967895, 0.794700302, 0.811087599, 0.827150299, 0.842906958, 0.858374431, 0.873568079, 0.888501948, 0.903188926, 0.917640866, 0.931868705, 0.945882554, 0.959691789, 0.973305119}

                        Dim ISV As Integer = 0
                        Dim RESV As Double
                        If Find_VALatX(XI, YI, MyNSPT, RESV, ISV) = True Then
                            Return RESV
                        End If

                    Case 2
                        Dim XI() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5}
                        Dim YI() As Double = {0, 0.189409526, 0.26786552, 0.328066922, 0.378819051, 0.423532575, 0.46395669, 0.5011305, 0.53573104, 0.568228577, 0.598965511, 0.628200328, 0.656133843, 0.682925756, 0.70870555, 0.733579938, 0.757638102, 0.78095548, 0.803596559, 0.825616981, 0.847065149, 0.867983488, 0.888409424, 0.908376173, 0.92791338, 0.947047628, 0.965802867, 0.984200765, 1, 1, 1, 1, 1, 1}

                        Dim ISV As Integer = 0
                        Dim RESV As Double
                        If Find_VALatX(XI, YI, MyNSPT, RESV, ISV) = True Then
                            Return RESV
                        End If

                    Case 3
                        Dim XI() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5, 85, 87.5, 90}
                        Dim YI() As Double = {0, 0.231560675, 0.327476247, 0.401074854, 0.46312135, 0.51778541, 0.567205498, 0.612651959, 0.654952494, 0.694682025, 0.732259149, 0.767999875, 0.802149708, 0.834903887, 0.86642071, 0.896830638, 0.9262427, 0.954749121, 0.982428741, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}

                        Dim ISV As Integer = 0
                        Dim RESV As Double
                        If Find_VALatX(XI, YI, MyNSPT, RESV, ISV) = True Then
                            Return RESV
                        End If
                    Case 4
                        Dim XI() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 40, 50, 60, 70, 80}
                        Dim YI() As Double = {0, 0.292397229, 0.413512128, 0.506446857, 0.584794459, 0.653820082, 0.716224014, 0.773610353, 0.827024255, 0.877191688, 0.924641227, 0.9697719, 1, 1, 1, 1, 1, 1, 1, 1}

                        Dim ISV As Integer = 0
                        Dim RESV As Double
                        If Find_VALatX(XI, YI, MyNSPT, RESV, ISV) = True Then
                            Return RESV
                        End If
                End Select
            Catch ex As Exception

            End Try

            Return -1
        End Function

        ''' <summary>
        ''' Returns the positions of every design section that is not linked to another section and
        ''' whose SPTindex equals iSPT. No match gives an empty list.
        ''' </summary>
        Public Shared Function DS_SPTindex(ByRef iSPT As Integer, ByRef DS() As DesignSection) As List(Of Integer)
            Dim OUT As New List(Of Integer)
            For I = 0 To DS.GetUpperBound(0)
                If DS(I).LinkToDesignSection = False Then
                    If DS(I).SPTindex = iSPT Then
                        OUT.Add(I)
                    End If
                End If
            Next

            Return OUT

        End Function
        ''' <summary>
        ''' Fills the OCR group (type 8) for codes from 7000 to 7498, from SPT data only. With a
        ''' soil-type filter, one call runs per listed soil index.
        ''' </summary>
        Public Sub PerformOCRChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil))
            Dim TypeResultOCR As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 8 Then
                    TypeResultOCR = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 7000 And SSET.ListEq(N) < 7499 Then
                    For I = 0 To BLIST.Count - 1
                        Dim iBoring As Integer = BLIST(I)
                        Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)

                        If iSPT >= 0 Then
                            If SSET.ListOfSoilTypes.Count = 0 Then
                                Dim myPoints As New List(Of SoilStatPoint)
                                Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                myPoints = GenerateOCR_SPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                If myPoints.Count > 0 Then TypeResultOCR.v.AddRange(myPoints)
                            Else
                                For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                    Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                    myPoints = GenerateOCR_SPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)
                                    If myPoints.Count > 0 Then TypeResultOCR.v.AddRange(myPoints)
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' For each SPT depth in an accepted layer, this computes effective stress and then N60
        ''' from that stress, and then OCR. It records the SPT value, N60 and stress. No soil-type
        ''' exclusion applies here, so every layer type is attempted.
        ''' </summary>
        Public Function GenerateOCR_SPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                            Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            For I = 0 To SPT.DP.GetUpperBound(0)
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    If IsOkay = False Then
                        'don't do anything
                    Else
                        Dim Pout As New SoilStatPoint
                        Dim myOCR As Double

                        Dim myn60 As Double = -1

                        ' The cap argument for the N60 helper is fixed at 100 here.
                        Dim tmax_val As Double = 100
                        Dim uw As Double = Water_UatXYZ(0, DS, B.X, SPTEL, B.Y, DS.ProjectInfo)
                        Dim HoldSVE As Double = SVE_BASE_BORING(SPTEL, ELW, uw, B, True, MySoils, MyI, DS.Staging(0).Water.g)
                        myn60 = Soil_EST_N60_LiaoWhitman(SPT.DP(I).SPT, HoldSVE, SPT.nEfficiency, MyI.UnitSystem, tmax_val, Pout.MyXML)

                        ' For clays and organics the past pressure comes back as 0, so the ratio
                        ' is raised to 1. Those layers therefore still produce OCR 1 points.
                        myOCR = Estimate_OCR_FrictionalSoils(myn60, MySoils(B.MyLayers(iLayer).LayerIndx).SoilType, HoldSVE, Pout.MyXML, MyI, SELECTED_EQUATION, MySoils(B.MyLayers(iLayer).LayerIndx).SandCharacter)
                        If myOCR > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = myOCR
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 8
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT
                            Dim IV2 As SoilInputVal
                            IV2.val = myn60
                            IV2.Type = SoilInputVal.InputType.N60

                            Dim IV3 As SoilInputVal
                            IV3.val = HoldSVE
                            IV3.Type = SoilInputVal.InputType.VES

                            Pout.InputVals.Add(IV)
                            Pout.InputVals.Add(IV2)
                            Pout.InputVals.Add(IV3)

                            Out.Add(Pout)

                        End If

                    End If
                End If
            Next
            Return Out

        End Function
        ''' <summary>
        ''' Only code 7000 is handled. Any other code returns the default 0, so GenerateOCR_SPT adds
        ''' no point.
        ''' </summary>
        Public Function Estimate_OCR_FrictionalSoils(ByRef N160 As Double, ByRef SOILTYPE As Integer, ByRef SVeff1 As Double, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation, ByRef EQUATION As Integer, ByRef SOILCHARACTER As Integer) As Double
            Select Case EQUATION
                Case 7000
                    'use Mayne
                    Return Estimate_OCR_FrictionalSoils_Mayne_SPT(N160, SOILTYPE, SVeff1, MyXL, MyI, SOILCHARACTER)
            End Select

        End Function
        ''' <summary>
        ''' OCR = σ'p / σ've, floored at 1. When the stress is not positive, OCR stays at its
        ''' initial 1. For example, σ'p 5.25 and σ've 2 give 2.62.
        ''' </summary>
        Public Function Estimate_OCR_FrictionalSoils_Mayne_SPT(ByRef N160 As Double, ByRef SOILTYPE As Integer, ByRef SVeff1 As Double, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation, ByRef SOILCHARACTER As Integer) As Double
            Dim OCR As Double = 1


            Dim Sp As Double
            Sp = Estimate_SigmaPast_FromSPT(N160, SOILTYPE, SOILCHARACTER, MyXL, MyI)
            ' Skipping the division when stress is 0 or less avoids dividing by zero and returns
            ' 1.
            If SVeff1 > 0 Then
                OCR = Sp / SVeff1

                OCR = Math.Max(OCR, 1)
            End If

            Return OCR

        End Function
        ''' <summary>
        ''' Picks the exponent m (0.8 for silty sand, 0.6 otherwise) and the constant a, which is
        ''' scaled out of unit system 1. Gravels and IGMs use the linear helper, and sand-gravel and
        ''' silty sand use the power helper. Any other type returns the default 0.
        ''' </summary>
        Shared Function Estimate_SigmaPast_FromSPT(ByRef N160 As Double, ByRef SOILTYPE As Integer, ByRef SOIL_CHARACTER As Integer, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim a As Double = 2.1162
            If MyI.UnitSystem <> 1 Then
                a = a * UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
            End If

            Dim m As Double = 0.6
            If SOILTYPE = GeologicEngineeringSoils.cSandSiltilty Then
                'sand silty gets a change in pressure
                m = 0.8
            End If
            ' This branch assigns the same 0.6 that m already holds, so the result does not
            ' change.
            If SOILTYPE = GeologicEngineeringSoils.cSandGravel AndAlso SOIL_CHARACTER = FineCoarseSandType.CLEAN_FINE_SAND_TO_MEDIUM_SANDS Then
                m = 0.6
            End If
            If SOILTYPE = GeologicEngineeringSoils.cGravels Or SOILTYPE = GeologicEngineeringSoils.IGMs Then
                Return Estimate_SigmaPast_FromSPT_Gravel(N160, a, MyXL, MyI)
            ElseIf SOILTYPE = GeologicEngineeringSoils.cSandGravel Or SOILTYPE = GeologicEngineeringSoils.cSandSiltilty Then
                ' This call resolves to the overload whose second and third parameters are Double,
                ' passing m and a. It is not a recursive call to this method.
                Return Estimate_SigmaPast_FromSPT(N160, m, a, MyXL, MyI)
            End If
        End Function
        ''' <summary>
        ''' σ'p = 0.47 × Patm × N1_60^m. For example, Patm 2.1162, N1_60 16 and m 0.6 give 0.4700 ×
        ''' 2.1162 × 5.278 ≈ 5.25, in the stress units of MyI.
        ''' </summary>
        Shared Function Estimate_SigmaPast_FromSPT(ByRef N160 As Double, ByRef m As Double, ByRef Patm As Double, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            MyXL.Add_SimpleText("Estimate past pressure FHWA - GEC 10 LRFD, Eq 13-11")
            Estimate_SigmaPast_FromSPT = 0.47 * Patm * N160 ^ m
            MyXL.Add_ThreeParameterMerge(GREEK_Sigma, "past", "0.47", , , , , "P", "a", , , "N1", "60", Math.Round(m, 3), , Math.Round(Estimate_SigmaPast_FromSPT, 3), " " & MyI.UnitS)
        End Function
        ''' <summary>
        ''' σ'p = 0.15 × Patm × N1_60. For example, Patm 2.1162 and N1_60 16 give about 5.08.
        ''' </summary>
        Shared Function Estimate_SigmaPast_FromSPT_Gravel(ByRef N160 As Double, ByRef Patm As Double, ByRef MyXL As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Estimate_SigmaPast_FromSPT_Gravel = 0.15 * Patm * N160
            MyXL.Add_SimpleText("Estimate past pressure FHWA - GEC 10 LRFD, Eq 13-12")
            MyXL.Add_TwoParameterMultiply(GREEK_Sigma, "past", "0.15 P", "a", "N1", "60", Math.Round(Estimate_SigmaPast_FromSPT_Gravel, 3), " " & MyI.UnitS)
        End Function
        ''' <summary>
        ''' Fills the bond group (type 9) for codes from 3000 to 3998, from SPT data only. With a
        ''' soil-type filter, one call runs per listed soil index.
        ''' </summary>
        Public Sub PerformSoilBondChecks(ByRef BLIST As List(Of Integer), ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef MySPT As List(Of SPT_Record), ByRef SSET As SoilEstimationSet, ByRef MySoils As List(Of Soil))
            Dim TypeResultQbond As New SoilEstimateResultsGroup
            For Each r In SSET.RES
                If r.TypeParameter = 9 Then
                    TypeResultQbond = r
                    Exit For
                End If
            Next

            For N = 0 To SSET.ListEq.Count - 1
                If SSET.ListEq(N) >= 3000 And SSET.ListEq(N) < 3999 Then
                    For I = 0 To BLIST.Count - 1
                        Dim iBoring As Integer = BLIST(I)
                        Dim iSPT As Integer = SSET.GetSPTindexFromBoring(B(iBoring), iBoring, DS)
                        If iSPT >= 0 Then
                            If SSET.ListOfSoilTypes.Count = 0 Then
                                Dim myPoints As New List(Of SoilStatPoint)
                                Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)
                                myPoints = GenerateQbondSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False)
                                If myPoints.Count > 0 Then TypeResultQbond.v.AddRange(myPoints)
                            Else
                                For SI = 0 To SSET.ListOfSoilTypes.Count - 1
                                    Dim iSoilTypeIndex As Integer = SSET.ListOfSoilTypes(SI)
                                    Dim myPoints As New List(Of SoilStatPoint)
                                    Dim iDS As Integer = SSET.ReturnDSindex(iBoring, DS, True)
                                    Dim ELW As Double = Water_EL(0, B(iBoring).X, DS(iDS), 0, Nothing)

                                    myPoints = GenerateQbondSPT(MySPT(iSPT), B(iBoring), DS(0).ProjectInfo, MySoils, iBoring, SSET.ListEq(N), ELW, DS(iDS), False, -1, iSoilTypeIndex)

                                    If myPoints.Count > 0 Then TypeResultQbond.v.AddRange(myPoints)
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Estimates PL from the blow count by soil type, then the bond resistance from PL with the
        ''' selected code. The SPT value and PL are recorded, with PL stored under InputType.Qc. A
        ''' point needs both PL and resistance above 0.
        ''' </summary>
        Public Function GenerateQbondSPT(ByRef SPT As SPT_Record, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef MySoils As List(Of Soil), ByRef Bindex As Integer, ByRef SELECTED_EQUATION As Integer, ByRef ELW As Double, ByRef DS As DesignSection, IsRad As Boolean, Optional LayerIndx As Integer = -1,
                                        Optional SoilTypIndx As Integer = -1) As List(Of SoilStatPoint)
            Dim Out As New List(Of SoilStatPoint)
            For I = 0 To SPT.DP.GetUpperBound(0)
                Dim SPTEL As Double = B.MyLayers(1).EL - SPT.DP(I).Z

                Dim iLayer As Integer = B.LayerIndexAtEL(SPTEL)
                Dim IsOkay As Boolean = True
                If iLayer >= 1 Then
                    If LayerIndx > 0 Then
                        If LayerIndx <> iLayer Then IsOkay = False
                    End If

                    If SoilTypIndx > 0 Then
                        If SoilTypIndx <> B.MyLayers(iLayer).LayerIndx Then IsOkay = False
                    End If

                    If IsOkay = False Then
                        'don't do anything
                    Else
                        Dim Pout As New SoilStatPoint
                        Dim HoldVal As Double
                        Dim PL As Double = EstimatePLfromSPT(SPT.DP(I).SPT, MyI.UnitSystem, MySoils(B.MyLayers(iLayer).LayerIndx).SoilType)
                        ' HoldVal is only computed for a positive PL. Otherwise it keeps its
                        ' default 0 and the check below rejects the depth.
                        If PL > 0 Then
                            HoldVal = EstimateBondResistanceFromEQ(SELECTED_EQUATION, MySoils(B.MyLayers(iLayer).LayerIndx).SoilType, MySoils(B.MyLayers(iLayer).LayerIndx).SandCharacter, PL, MyI)
                        End If

                        If HoldVal > 0 And PL > 0 Then

                            Pout.SoilTypeIndex = B.MyLayers(iLayer).LayerIndx
                            Pout.VAL = HoldVal
                            Pout.x = B.X
                            Pout.y = B.Y
                            Pout.z = SPTEL
                            Pout.depth = SPT.DP(I).Z
                            Pout.ItemType = 9
                            Pout.EquationReference = SELECTED_EQUATION
                            Pout.BoringIndex = Bindex

                            Dim IV As SoilInputVal
                            IV.val = SPT.DP(I).SPT
                            IV.Type = SoilInputVal.InputType.SPT
                            Dim IV2 As SoilInputVal
                            IV2.val = PL
                            IV2.Type = SoilInputVal.InputType.Qc

                            Pout.InputVals.Add(IV)
                            Pout.InputVals.Add(IV2)
                            Out.Add(Pout)
                        End If

                    End If
                End If
            Next
            Return Out

        End Function
        ''' <summary>
        ''' PL = N / 20 for sand-gravel, gravels and IGMs, and N / 15 for silty sand and clays.
        ''' Organics and unlisted types give 0. For example, N 30 gives 1.5 or 2 in unit system 2,
        ''' and other systems are scaled by the fc ratio.
        ''' </summary>
        Public Function EstimatePLfromSPT(ByRef Nspt As Double, ByRef MyU As Integer, SoilType As Integer) As Double
            Dim PLSQFT As Double
            Select Case SoilType
                Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cGravels
                    PLSQFT = Nspt / 20

                Case GeologicEngineeringSoils.cSandSiltilty, GeologicEngineeringSoils.cClays
                    PLSQFT = Nspt / 15
                Case GeologicEngineeringSoils.IGMs
                    PLSQFT = Nspt / 20
                Case GeologicEngineeringSoils.cOrganics

            End Select
            Dim iUNCONV As Double = 1
            If MyU <> 2 Then
                iUNCONV = UnitConvert(1).fc / UnitConvert(MyU - 1).fc
                PLSQFT = PLSQFT * iUNCONV
            End If

            Return PLSQFT
        End Function
        ''' <summary>
        ''' Maps the code and soil type to a graph number for one of four PL-based helpers. Codes
        ''' 3000 to 3006 are handled. Any other code, and any code whose mapping leaves the graph
        ''' number unset, returns 0.
        ''' </summary>
        Public Function EstimateBondResistanceFromEQ(ByRef EQTYPE As Integer, ByRef SOILTYPE As Integer, ByRef SOILCHARACTER As Integer, ByRef PL As Double, ByRef MyI As ProjectInformation) As Double
            ' Assigning Nothing to a Double gives 0. That is the value returned when no branch
            ' assigns or returns a result.
            EstimateBondResistanceFromEQ = Nothing

            Select Case EQTYPE
                Case 3000
                    'FHWA-LRFD 2003
                    If SOILTYPE <> GeologicEngineeringSoils.cOrganics Then
                        Return Soil_EST_BondPL_FHWA2003(PL, MyI.UnitSystem)
                    End If
                Case 3001
                    Dim gnumber As Integer = -1
                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cGravels
                            gnumber = 2
                        Case GeologicEngineeringSoils.cClays, GeologicEngineeringSoils.cSandSiltilty
                            gnumber = 4
                        Case GeologicEngineeringSoils.IGMs
                            gnumber = 6
                        Case GeologicEngineeringSoils.cOrganics
                            gnumber = 8
                    End Select
                    If gnumber >= 0 Then
                        EstimateBondResistanceFromEQ = Soil_EST_BondPL_Bustamante(PL, MyI.UnitSystem, gnumber)
                    End If
                Case 3002

                    Dim gnumber As Integer = -1
                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cGravels
                            gnumber = 1
                        Case GeologicEngineeringSoils.cClays, GeologicEngineeringSoils.cSandSiltilty
                            gnumber = 3
                        Case GeologicEngineeringSoils.IGMs
                            gnumber = 5
                        Case GeologicEngineeringSoils.cOrganics
                            gnumber = 7
                    End Select
                    If gnumber >= 0 Then
                        EstimateBondResistanceFromEQ = Soil_EST_BondPL_Bustamante(PL, MyI.UnitSystem, gnumber)
                    End If
                Case 3003
                    Dim gnumber As Integer = -1
                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandGravel
                            gnumber = 4
                        Case GeologicEngineeringSoils.cGravels
                            gnumber = 3
                        Case GeologicEngineeringSoils.cClays, GeologicEngineeringSoils.cSandSiltilty
                            gnumber = 4
                        Case GeologicEngineeringSoils.IGMs
                            gnumber = 3
                        Case GeologicEngineeringSoils.cOrganics
                            gnumber = 2
                    End Select
                    If gnumber >= 0 Then
                        EstimateBondResistanceFromEQ = Soil_EST_BondPL_Xp_P_94_240(PL, MyI.UnitSystem, gnumber)
                    End If
                Case 3004
                    Dim gnumber As Integer = -1
                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandGravel
                            gnumber = 4
                        Case GeologicEngineeringSoils.cGravels
                            gnumber = 1
                        Case GeologicEngineeringSoils.cClays, GeologicEngineeringSoils.cSandSiltilty
                            gnumber = 4
                        Case GeologicEngineeringSoils.IGMs
                            gnumber = 3
                        Case GeologicEngineeringSoils.cOrganics
                            gnumber = 2
                    End Select
                    If gnumber >= 0 Then
                        EstimateBondResistanceFromEQ = Soil_EST_BondPL_Xp_P_94_240(PL, MyI.UnitSystem, gnumber)
                    End If

                Case 3005
                    Dim GTYPE As Integer = -1
                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandSiltilty
                            GTYPE = 1
                        Case GeologicEngineeringSoils.cClays
                            GTYPE = 2
                        Case GeologicEngineeringSoils.cSandGravel, GeologicEngineeringSoils.cGravels
                            GTYPE = 3
                        Case GeologicEngineeringSoils.IGMs
                            GTYPE = 4
                        Case GeologicEngineeringSoils.cOrganics

                    End Select
                    ' Organics leave GTYPE at -1 under code 3005 and return 0. Code 3006 maps
                    ' organics to graph 7.
                    If GTYPE > 0 Then
                        Return Soil_EST_BondPL_FranceProject62(PL, MyI.UnitSystem, GTYPE)
                    End If

                Case 3006
                    Dim GTYPE As Integer = -1

                    Select Case SOILTYPE
                        Case GeologicEngineeringSoils.cSandSiltilty
                            GTYPE = 4
                        Case GeologicEngineeringSoils.cClays
                            GTYPE = 5
                        Case GeologicEngineeringSoils.cSandGravel
                            GTYPE = 5
                        Case GeologicEngineeringSoils.cGravels
                            GTYPE = 6
                        Case GeologicEngineeringSoils.IGMs
                            GTYPE = 5
                        Case GeologicEngineeringSoils.cOrganics
                            GTYPE = 7
                    End Select
                    If GTYPE > 0 Then
                        Return Soil_EST_BondPL_FranceProject62(PL, MyI.UnitSystem, GTYPE)
                    End If
            End Select

        End Function
        ''' <summary>
        ''' Converts PL into unit system 2, the reverse of the scaling in EstimatePLfromSPT. It then
        ''' computes qu = 14 PL (6 − PL), floored at 0. For example, PL 2 gives 14 × 2 × 4 = 112,
        ''' and PL 7 gives 0. The result is scaled out of system 2 and rounded to that system's rS
        ''' digits.
        ''' </summary>
        Public Function Soil_EST_BondPL_FHWA2003(ByRef PL As Double, MyU As Integer) As Double
            Dim PLSQFT As Double
            Dim qu As Double
            Try
                PLSQFT = PL
                If MyU <> 2 Then
                    PLSQFT = PLSQFT * UnitConvert(MyU - 1).fc / UnitConvert(1).fc
                End If
                qu = 14 * PLSQFT * (6 - PLSQFT)
                qu = Math.Max(qu, 0)


                ' Systems above 2 use the S ratio, and system 5 gets an extra 0.0001 factor.
                ' System 1 gets the S ratio, then × 1000 and ÷ 144. Any exception leaves qu at its
                ' value so far.
                If MyU > 2 Then
                    qu *= UnitConvert(1).S / UnitConvert(MyU - 1).S
                    If MyU = 5 Then qu *= 0.0001
                ElseIf MyU = 1 Then
                    qu *= UnitConvert(1).S / UnitConvert(MyU - 1).S
                    qu *= 1000
                    qu *= 1 / 12 / 12
                End If

            Catch ex As Exception

            End Try

            Return Math.Round(qu, UnitConvert(MyU - 1).rS)
        End Function
        ''' <summary>
        ''' Graphs 1 to 4 rise parabolically to quH = 0.04 × graph at PL = 1 + 0.5 × graph and stay
        ''' flat beyond. For example, graph 2 with PL 1 gives 0.08 × 0.5 × 1.5 = 0.06, which becomes
        ''' 60 after × 1000. Graph numbers outside 1 to 7 leave qu at 0.
        ''' </summary>
        Public Function Soil_EST_BondPL_FranceProject62(ByRef PL As Double, MyU As Integer, GraphNumber As Integer) As Double
            Dim PLSQFT As Double
            Dim qu As Double
            Try
                PLSQFT = PL
                If MyU <> 2 Then
                    PLSQFT = PLSQFT * UnitConvert(MyU - 1).fc / UnitConvert(1).fc
                End If
                If GraphNumber >= 1 And GraphNumber <= 4 Then
                    Dim quH As Double = GraphNumber * 0.04
                    Dim PLSQFTH As Double = 1 + 0.5 * GraphNumber
                    If PLSQFT / PLSQFTH < 1 Then
                        qu = quH * (PLSQFT / PLSQFTH) * (2 - (PLSQFT / PLSQFTH))
                    Else
                        qu = quH
                    End If
                ElseIf GraphNumber = 5 Then
                    ' Graphs 5 and 6 floor PL and then take the smaller of two lines. For example,
                    ' graph 5 with PL 2 gives min(0.2, 0.1656), which becomes 165.6 after × 1000.
                    ' Graph 7 is a single line floored at 0.
                    PLSQFT = Math.Max(0.2, PLSQFT)
                    qu = Math.Min((PLSQFT - 0.2) / 9, (PLSQFT + 3.3) / 32)
                ElseIf GraphNumber = 6 Then
                    PLSQFT = Math.Max(1, PLSQFT)
                    qu = Math.Min((PLSQFT + 0.4) / 9, (PLSQFT + 4) / 32)
                ElseIf GraphNumber = 7 Then
                    qu = Math.Max((PLSQFT + 0.4) / 10, 0)
                End If
                qu *= 1000


                ' After × 1000, systems above 2 use the PR ratio. System 1 divides by 1000 and
                ' then applies the fc ratio × 1000. System 2 is left as computed.
                If MyU > 2 Then
                    qu *= UnitConvert(1).PR / UnitConvert(MyU - 1).PR
                ElseIf MyU = 1 Then
                    qu *= 1 / 1000
                    qu *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000

                End If

            Catch ex As Exception

            End Try

            Return Math.Round(qu, UnitConvert(MyU - 1).rS)
        End Function
        ''' <summary>
        ''' Graphs 1, 2 and 5 to 8 are straight lines in PL, and graphs 3 and 4 are quartics. For
        ''' example, graph 2 with PL 2 gives 0.2, so 200. Graph 3 with PL 1 gives about 0.1758, so
        ''' about 175.8. Unknown graph numbers give 0, and PL is first converted into unit system 2.
        ''' </summary>
        Public Function Soil_EST_BondPL_Bustamante(ByRef PL As Double, MyU As Integer, GraphNumber As Integer) As Double
            Dim PLSQFT As Double
            Dim qu As Double
            Try
                PLSQFT = PL
                If MyU <> 2 Then
                    PLSQFT = PLSQFT * UnitConvert(MyU - 1).fc / UnitConvert(1).fc
                End If
                Select Case GraphNumber
                    Case 1
                        qu = 0.1 * PLSQFT + 0.05
                    Case 2
                        qu = 0.1 * PLSQFT
                    Case 3
                        qu = -0.014617 * PLSQFT ^ 4 + 0.094583 * PLSQFT ^ 3 - 0.223903 * PLSQFT ^ 2 + 0.319505 * PLSQFT + 0.000231
                    Case 4
                        qu = -0.0025 * PLSQFT ^ 4 + 0.021574 * PLSQFT ^ 3 - 0.068403 * PLSQFT ^ 2 + 0.149239 * PLSQFT - 0.00001
                    Case 5
                        qu = 0.0821 * PLSQFT + 0.1179
                    Case 6
                        qu = 0.0471 * PLSQFT + 0.1029
                    Case 7
                        qu = 0.119 * PLSQFT + 0.081
                    Case 8
                        qu = 0.0974 * PLSQFT + 0.0626
                End Select
                qu *= 1000


                ' Output scaling matches the project-62 helper: PR ratio above system 2, and the
                ' fc-based factor for system 1.
                If MyU > 2 Then
                    qu *= UnitConvert(1).PR / UnitConvert(MyU - 1).PR
                ElseIf MyU = 1 Then
                    qu *= 1 / 1000
                    qu *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000

                End If

            Catch ex As Exception

            End Try

            Return Math.Round(qu, UnitConvert(MyU - 1).rS)
        End Function
        ''' <summary>
        ''' Each graph caps PL before a quadratic. For example, graph 1 with PL 5 is capped at 3.6,
        ''' giving −0.0168 × 12.96 + 0.2384 × 3.6 ≈ 0.6405, so about 640.5. Graph numbers outside 1
        ''' to 6 give 0.
        ''' </summary>
        Public Function Soil_EST_BondPL_Xp_P_94_240(ByRef PL As Double, MyU As Integer, GraphNumber As Integer) As Double
            Dim PLSQFT As Double
            Dim qu As Double
            Try
                PLSQFT = PL
                If MyU <> 2 Then
                    PLSQFT = PLSQFT * UnitConvert(MyU - 1).fc / UnitConvert(1).fc
                End If
                Select Case GraphNumber
                    Case 1
                        PLSQFT = Math.Min(PLSQFT, 3.6)
                        qu = -0.0168 * PLSQFT ^ 2 + 0.2384 * PLSQFT
                    Case 2
                        PLSQFT = Math.Min(PLSQFT, 5)
                        qu = -0.0032 * PLSQFT ^ 2 + 0.1127 * PLSQFT
                    Case 3
                        PLSQFT = Math.Min(PLSQFT, 4)
                        qu = -0.0134 * PLSQFT ^ 2 + 0.108 * PLSQFT
                    Case 4
                        PLSQFT = Math.Min(PLSQFT, 3)
                        qu = -0.016 * PLSQFT ^ 2 + 0.0915 * PLSQFT
                    Case 5
                        PLSQFT = Math.Min(PLSQFT, 3)
                        qu = -0.0082 * PLSQFT ^ 2 + 0.0598 * PLSQFT
                    Case 6
                        PLSQFT = Math.Min(PLSQFT, 4)
                        qu = -0.0029 * PLSQFT ^ 2 + 0.0267 * PLSQFT
                End Select
                qu *= 1000


                If MyU > 2 Then
                    qu *= UnitConvert(1).PR / UnitConvert(MyU - 1).PR
                ElseIf MyU = 1 Then
                    qu *= 1 / 1000
                    qu *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000

                End If

            Catch ex As Exception

            End Try
            ' Rounding uses the rS digit count of the project's unit system. An exception inside
            ' the Try still reaches this line with the partial qu.
            Return Math.Round(qu, UnitConvert(MyU - 1).rS)
        End Function

    End Class

End Module
