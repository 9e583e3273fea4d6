' Handles recognised voice commands (reason codes in MyVC.MyReasonActs plus spoken numbers in
' MyVC.MyNumber) against a design model: it adds soil layers to a boring, adds a linked design
' section with another analysis type, and applies calculation-method settings to a range of
' stages. HandleCreateCommand routes to HandleCreateSoilLayer. That method estimates an SPT blow
' count, builds a Soil, reuses a matching entry in the shared soil list or appends it, then
' rewrites boring layers through InsertLayerWithTwoElevations or InsertLayerFromElevation. Spoken
' numbers are consumed in order through a running index, so an explicit N value is read before any
' elevations. HandleCalculationMethods sends each reason code through Apply_CalculationMethod,
' which dispatches code ranges to mode, driving, resisting, LEM and water setters.
Imports System.Math
Partial Module MOD_DeepCommandCenter
Partial Public Class DeepCommandCenters
    ''' <summary>
    ''' Code 501 is checked first, so when 501 and 899 are both present only the soil layer is
    ''' created. A 501 command with no soil-type item does nothing. The layer goes into the boring
    ''' that the current section points to through BoringIndex.
    ''' </summary>
    Public Sub HandleCreateCommand(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef DS() As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'semanoume oti einai entolh CREATE
        ' ftiaxe 1 layer sto boring.
        If MyVC.MyReasonActs.Contains(501) Then
            If MyVC.HasSoilTypeItem Then
                HandleCreateSoilLayer(MyVC, DS(DSindex), P3.Borings(DS(DSindex).BoringIndex), P3.Soils, P3.Slabs, P3)
                MODsoils.Soil.SetEmptyTags(P3.Soils)
            End If
            ' dwse oti sindeetai me to etairo
        ElseIf MyVC.MyReasonActs.Contains(899) Then
            HandleAddLinkedDesignSection(MyVC, DS, DSindex, MyN, P3)
        End If
    End Sub
    ''' <summary>
    ''' The target analysis index is 0 by default, 1 with code 901 and 2 with code 903; 903 wins
    ''' when both are present. Nothing happens when the current section already has the target type.
    ''' Otherwise an existing section linked to DSindex with that type is reused, and a new one is
    ''' created only when none exists. Example: the current type is 0 and the command has 903, so
    ''' the target is 2; if DS(3) links to DSindex and already has type 2, nothing is added.
    ''' </summary>
    Public Sub HandleAddLinkedDesignSection(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef DS() As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim analTypeId As Integer = 0
        analTypeId = DS(DSindex).GeneneralAnalysisTypeIndex()

        Dim newIndx As Integer = 0
        If MyVC.MyReasonActs.Contains(901) Then
            newIndx = 1
        End If
        If MyVC.MyReasonActs.Contains(903) Then
            newIndx = 2
        End If
        ' Holds the index of the linked section of the target type, whatever that type is; -1
        ' means none has been found yet.
        Dim FoundIsFem As Integer = -1
        Dim AnalTxt As String = ""
        ' The suffix is added to the new section's name only when the target index is above 0, so
        ' index 0 never needs one.
        Select Case newIndx
            Case 1
                AnalTxt = " NL"
            Case 2
                AnalTxt = " FEM"
            Case 0
        End Select

        If analTypeId <> newIndx Then
            For i = 0 To DS.GetUpperBound(0)
                ' The current section is skipped, so it can never count as its own linked copy.
                If i <> DSindex Then
                    If DS(i).LinkToDesignSection Then
                        If DS(i).LinkIndex = DSindex Then
                            If DS(i).GeneneralAnalysisTypeIndex() = newIndx Then
                                FoundIsFem = i
                                Exit For
                            End If
                        End If
                    End If

                End If
            Next

            If FoundIsFem < 0 Then
                ADD_DesignSection(DS, DSindex, True, True, P3)
                ' The new section is taken to be the last element of DS after ADD_DesignSection
                ' returns.
                FoundIsFem = DS.GetUpperBound(0)
                DS(FoundIsFem).LinkIndex = DSindex
                DS(FoundIsFem).LinkToDesignSection = True
                ' Both DoNotLink flags are set so the new section keeps its own analysis type and
                ' wall friction instead of following the section it links to.
                DS(FoundIsFem).DoNotLinkAnalysisType = True
                DS(FoundIsFem).DoNotLinkWallFriction = True
                DS(FoundIsFem).ApplyGeneralHigherOrderAnalysis(newIndx)
                ' For target index 0, wall friction is not reapplied and the name stays as
                ' ADD_DesignSection set it.
                If newIndx > 0 Then
                    DS(FoundIsFem).ApplyWallFrictionBasedOnAnalysisAndWAll(newIndx, P3)
                    DS(FoundIsFem).Name = DS(DSindex).Name & AnalTxt
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works in three stages: choose nSPT from a spoken number or from characterisation codes,
    ''' build the soil, then reuse or append it and write it into the boring. A soil is built and
    ''' inserted only when code -1000 is present, so a command without an elevation has no effect
    ''' even when nSPT was worked out.
    ''' </summary>
    Public Sub HandleCreateSoilLayer(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef DS As MOD_DesignSection.DesignSection, ByRef B As MOD_BoringClass.Boring,
                                     ByRef SL As List(Of MODsoils.Soil), ByRef Slabs() As MOD_ConcreteSections.ConcreteSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        If MyVC.HasSoilTypeItem Then
            Dim SoilType As Integer = MyVC.ReturnGeneralSoilType
            Dim nSPT As Integer = -1
            Dim IntRes As Integer = 0
            ' The rock defaults of 2 and -1 apply only to soil type 5 when the command carries no
            ' rock codes.
            Dim RockType As Integer = 2
            Dim RockExactType As Integer = -1
            Dim wasO As Boolean = False
            Dim wasF As Boolean = False
            Dim wasL As Boolean = False
            'first check for any explicit Number given
            Dim EstimateN As Boolean = True
            ' With 503, the first spoken number is N, and IntRes moves to 1 so that elevations
            ' read from the second number. If -999 is also present and exactly two numbers were
            ' spoken, both are treated as elevations: IntRes returns to 0 and N is estimated
            ' instead. Example: numbers {10, 4} with 503 only give N=10 and a top elevation of 4.
            ' With -999 as well, N is estimated, the top is 10 and the bottom is 4.
            If MyVC.MyReasonActs.Contains(503) Then 'N
                EstimateN = False
                If MyVC.MyNumber.Count > 0 Then
                    nSPT = MyVC.MyNumber(IntRes)
                    IntRes += 1
                    If MyVC.MyReasonActs.Contains(-999) Then ' we have two  nu,bers
                        If MyVC.MyNumber.Count = 2 Then
                            IntRes = 0
                            EstimateN = True
                        End If
                    End If
                End If
            End If
            ' if not predefined number check for characterization
            If EstimateN Then
                ' Rock never changes this value, so rock layers carry nSPT = 1.
                nSPT = 1
                If SoilType = 1 Then
                    If MyVC.HasClayTypeCharacterization Then
                        Dim DesInt As Integer = MyVC.GetClayCharacterization
                        ' The estimator returns a Double, but nSPT is an Integer, so VB rounds
                        ' half to even. A code of 2020 gives 0.5, which becomes 0, and only code
                        ' 1999 then lifts it to 1.
                        nSPT = EstimateSPTfromClayCharacterization(DesInt)
                        If nSPT = 0 And MyVC.MyReasonActs.Contains(1999) Then nSPT = 1
                    Else
                        ' Uncharacterised clay gets 4. With 1999 it gets 1 and is flagged organic,
                        ' which later makes the soil organic clay.
                        nSPT = 4
                        If MyVC.MyReasonActs.Contains(1999) Then
                            nSPT = 1
                            wasO = True
                        End If
                    End If
                ElseIf SoilType = 5 Then 'rock
                    If MyVC.HasRockTypeCharacterization Then
                        ' Rock codes are shifted by fixed offsets into the index values that
                        ' EstimateRockParameters and GetRockTypeName take.
                        RockType = MyVC.GetFirstRockType - 2050
                    End If
                    If MyVC.HasRockExactType Then
                        RockExactType = MyVC.GetFirstRockExactType - 3000
                    End If

                Else
                    ' Non-clay, non-rock types look at sand characterisation first, then clay
                    ' characterisation. Without either, type 2 gets 4 and other types get 8, or 5
                    ' with code 1998, which is flagged as wasF.
                    If MyVC.HasSandTypeCharacterization Then
                        Dim DesInt As Integer = MyVC.GetSandCharacterization
                        nSPT = EstimateSPTfromSandCharacterization(DesInt)
                        If MyVC.MyReasonActs.Contains(2006) Then
                            ' Halving goes through integer rounding, half to even: 19 gives 9.5
                            ' and becomes 10, 6 gives 3, and 1 gives 0.5 and becomes 0, which the
                            ' next check replaces with 4.
                            nSPT = nSPT * 0.5
                            wasL = True
                        End If
                        If nSPT = 0 Then nSPT = 4

                    ElseIf MyVC.HasClayTypeCharacterization Then
                        Dim DesInt As Integer = MyVC.GetClayCharacterization
                        nSPT = EstimateSPTfromClayCharacterization(DesInt)
                    Else
                        If SoilType = 2 Then
                            nSPT = 4
                        Else
                            nSPT = 8
                            If MyVC.MyReasonActs.Contains(1998) Then
                                nSPT = 5
                                wasF = True
                            End If
                        End If

                    End If
                End If
            End If

            Dim SoilEL2 As Double
            Dim WithEls As Boolean = False
            Dim elmin As Double
            Dim InsertEl As Double
            Dim InsertE2 As Double
            ' The next unread number is the top elevation. If too few numbers were spoken,
            ' InsertEl stays 0.
            If MyVC.MyReasonActs.Contains(-1000) Then 'EL
                If MyVC.MyNumber.Count >= IntRes + 1 Then
                    InsertEl = MyVC.MyNumber(IntRes)
                    SoilEL2 = InsertEl
                    IntRes += 1
                End If
                ' When -999 asks for a bottom elevation but no number is left, the method returns
                ' without creating anything.
                If MyVC.MyReasonActs.Contains(-999) Then ' aria elevations for top and bottom
                    If MyVC.MyNumber.Count >= IntRes + 1 Then
                        InsertE2 = MyVC.MyNumber(IntRes)
                        WithEls = True
                        IntRes += 1
                    Else
                        WithEls = False
                        Return
                    End If
                End If
                ' Properties are estimated at the midpoint of the layer, or 5 units below the top
                ' (1.5 when UnitSystem > 1). Example: top 10 and bottom 4 give 7; a single top of
                ' 10 in unit system 1 gives 5.
                If WithEls Then
                    SoilEL2 = (InsertEl + InsertE2) * 0.5
                Else
                    elmin = 5
                    If DS.ProjectInfo.UnitSystem > 1 Then elmin = 1.5
                    SoilEL2 = InsertEl - elmin
                End If
                Dim MySL As New MODsoils.Soil(False)
                SL(1).CopyTo(MySL, False, False)
                Dim eq As New MOD_Soil_Equations.Soil_Equations
                ' The SPT friction equation is 3 by default and 9 when code 2006 (the loess case)
                ' is present.
                eq.SoilFrictionSPT_Equation = 3
                If MyVC.MyReasonActs.Contains(2006) Then
                    eq.SoilFrictionSPT_Equation = 9
                End If
                eq.EstimateE_FromSPT = True
                eq.EstimateSu_FromSPT = True
                MySL.SoilType = SoilType
                If SoilType <> 5 Then
                    MySL = EstimateSoilFromSPT(DS, B, SoilType, eq, nSPT, SoilEL2, SL(1), SL, Slabs, P3)
                    If wasO Then
                        MySL.SetSoilToOrganicClay(P3.GeneralInfo)
                    Else
                        If MyVC.HasCohesiveCharacterization Then
                            ' The cohesive code minus 2100 indexes the four-entry table. Example:
                            ' 2102 gives index 2, so c = 200, or 4 multiplied by the cohesion
                            ' conversion factor in the other unit systems.
                            Dim indx As Integer = MyVC.GetCohesiveCharacterization - 2100
                            Dim SU() As Double = {50, 100, 200, 400}
                            If P3.GeneralInfo.UnitSystem > 1 Then
                                SU = {1, 2, 4, 8}
                                Dim k1 As Integer = 1
                                Dim fconvers As Double = DetermineUnitConvertorCohesion(k1, P3.GeneralInfo.UnitSystem)

                                MySL.c = SU(indx) * fconvers
                            Else
                                MySL.c = SU(indx)
                            End If

                        End If
                    End If
                    If wasL Then
                        MySL.Description = "Loess"
                    End If

                Else
                    MySL = Soil.EstimateRockParameters(RockExactType, RockType, P3.GeneralInfo, 0)
                    MySL.Name = Soil.GetRockTypeName(RockExactType)
                End If

                ' Clay is made undrained with Eu equal to E and m = 1. Other soils get the
                ' opposite coefficients and m = 0.4.
                If SoilType = 1 Then

                    MySL.IsUndrained = True
                    MySL.IsDrained = False
                    MySL.Coefh = 0
                    MySL.Coefv = 1
                    MySL.m = 1
                    MySL.Eu = MySL.E
                Else
                    MySL.Coefh = 1
                    MySL.Coefv = 0
                    MySL.m = 0.4
                End If
                ' indexS is the index the soil would get if appended, and it drives the default
                ' name and colour. Example: with 6 soils already in SL it becomes "soil 6". It is
                ' replaced later if the soil is reused or appended.
                Dim indexS As Integer = SL.Count - 1
                indexS += 1     ' SL.Add
                MySL.SetNextDBIDNegative()
                MySL.TAG = Soil.GetNextTag()
                If SoilType <> 5 Then
                    MySL.Name = "soil " & indexS
                    MySL.Description = " "
                Else
                    MySL.Name &= " " & indexS
                    MySL.Description = " "
                End If
                ' Codes 1999 and 1998 override the default name, and 1998 is checked last, so it
                ' wins when both are present.
                If MyVC.MyReasonActs.Contains(1999) Then
                    MySL.Name = "ORG " & indexS

                End If
                If MyVC.MyReasonActs.Contains(1998) Then
                    MySL.Name = "F " & indexS

                End If
                MySL.nSPT = nSPT
                MySL.SoilType = SoilType
                If SoilType = 1 Then
                    MySL.Color = GetSystemColor(indexS)
                    MySL.IsUndrained = True
                    MySL.IsDrained = False
                    MySL.Coefh = 0
                    MySL.Coefv = 1
                    MySL.nOCR = 0.8
                Else

                    MySL.Color = GetSystemColor(indexS)
                    MySL.Coefh = 1
                    MySL.Coefv = 0
                    MySL.nOCR = 0.5
                End If

                ' calculate bond stress
                If SoilType <> 5 Then
                    ' Bond is a factor multiplied by a bond value derived from a limit pressure,
                    ' which is itself estimated from nSPT. Clay switches both estimator options;
                    ' types 3 and 2 scale the bond by 1.45 and 0.7 and also set PYmodel; the loess
                    ' case forces the factor to 0.6.
                    Dim sptType As Integer = 1
                    Dim ITip As Integer = 1
                    Dim fbond As Double = 1
                    Select Case SoilType
                        Case 1    'clay
                            sptType = 3
                            ITip = 2
                        Case 3
                            fbond = 1.45
                            MySL.PYmodel = 1       'KONDNER
                        Case 2
                            fbond = 0.7
                            MySL.PYmodel = 2    'REESE
                    End Select
                    If wasL Then fbond = 0.6
                    Dim Pl As Double = EstimatePLfromSPT(nSPT, DS.ProjectInfo.UnitSystem, ITip)
                    MySL.Bond = fbond * Soil_EST_BondPL_Bustamante(Pl, DS.ProjectInfo.UnitSystem, sptType)
                    MySL.Kz = EstimatePermeability(MyVC, DS.ProjectInfo)
                    ' Horizontal permeability is taken as three times the vertical value and
                    ' rounded to 12 decimals, matching the rounding in EstimatePermeability.
                    MySL.Kx = System.Math.Round(3 * MySL.Kz, 12)
                Else
                    MySL.Color = MySL.GetRockTypeColor(MySL.RockExactType)
                End If
                If MyVC.MyReasonActs.Contains(505) Then
                    ' The first description starting with "set soil" (case-insensitive) is used,
                    ' falling back to the last description. Properties are applied only if the
                    ' chosen text really starts with "set soil".
                    Dim TexT As String = MyVC.MyDescribe.Item(MyVC.MyDescribe.Count - 1)
                    For j = 0 To MyVC.MyDescribe.Count - 1
                        If MyVC.MyDescribe(j).ToLower.StartsWith("set soil") Then
                            TexT = MyVC.MyDescribe(j)
                            Exit For
                        End If
                    Next
                    If TexT.ToLower.StartsWith("set soil") Then
                        Soil.SetSoilProperties(MySL, TexT)
                    End If
                ElseIf wasF Then
                    MySL.SetParametersFromKnownSoil(DS.ProjectInfo, 15)
                End If

                ' These fill-ins act only on values that are still zero, so settings coming from a
                ' "set soil" text are kept.
                Select Case MySL.SoilType
                    Case 1 ' clay
                        If MySL.e50 = 0 Then MySL.e50 = SoilStatistic.Estimate_e50_FromSu(MySL.Su, DS.ProjectInfo.UnitSystem)
                    Case 5 'ROCK
                        If MySL.Krm = 0 Then MySL.Krm = 0.0005
                    Case Else
                        MySL.kReese = Estimate_KreeseFromFrictionAngle(MySL.FR, 0.0, DS.ProjectInfo.UnitSystem)
                End Select
                ResetSoilsToRankine(MySL)


                ' If a soil from SL(1) onward matches, its index is used and the newly built soil,
                ' with its tag and DB id, is discarded. SL(0) is never compared.
                Dim Yes As Boolean = False
                For j = 1 To SL.Count - 1
                    If MySL.MatchesSoil(SL(j), True) Then
                        indexS = j
                        Yes = True
                        Exit For
                    End If
                Next
                ' On a name clash "_1" is appended. The check continues with the new name, so a
                ' later entry already named "soil 6_1" would turn it into "soil 6_1_1".
                If Yes = False Then
                    For j = 1 To SL.Count - 1
                        If MySL.Name = SL(j).Name Then
                            MySL.Name &= "_1"
                        End If
                    Next

                    SL.Add(MySL)

                    indexS = SL.Count - 1
                End If

                ' With two elevations the soil fills only the band between them; with one it runs
                ' from the top elevation to the end of the layer list.
                If WithEls Then
                    InsertLayerWithTwoElevations(InsertEl, InsertE2, B, SL(indexS), indexS, DS)
                Else
                    InsertLayerFromElevation(InsertEl, B, SL(indexS), indexS, DS)
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Loops until both EL1 and EL2 coincide with layer tops, compared to 3 decimals, and inserts a
    ''' layer at whichever does not. Layer indices are recomputed on every pass because each
    ''' insertion shifts them. EL1 must map to a lower layer index than EL2; otherwise the
    ''' assignment range is empty and only the boundaries are added.
    ''' </summary>
    Public Sub InsertLayerWithTwoElevations(ByRef EL1 As Double, ByRef EL2 As Double, ByRef B As MOD_BoringClass.Boring, ByRef MySL As MODsoils.Soil, ByRef iSL As Integer,
                                            ByRef DS As MOD_DesignSection.DesignSection)
        Dim Lindex2 As Integer = LayerIndexAtEL(B, EL2)
        ' The soil found at EL2 is captured before any change, so the boundary inserted at EL2
        ' keeps the original material below the new band.
        Dim soilIndexAtEL2 As Integer = B.MyLayers(Lindex2).LayerIndx

        While True
            Dim Lindex As Integer = LayerIndexAtEL(B, EL1)
            Lindex2 = LayerIndexAtEL(B, EL2)
            Dim styposoil1 As Integer = B.MyLayers(Lindex2).LayerIndx
            If Round(EL1, 3) = Round(B.MyLayers(Lindex).EL, 3) Then
                B.MyLayers(Lindex).LayerIndx = iSL
                ' OCR is floored at 1, and Ko is computed from the soil's OCR and friction angle.
                B.MyLayers(Lindex).OCR = Math.Max(1, MySL.OCR)
                B.MyLayers(Lindex).Ko = Ko_MayneKullhawy_1982_Sands(MySL.OCR, MySL.FR, False)
            Else
                ' After an insertion the loop restarts, so EL1 now matches and the indices at both
                ' elevations are read again.
                B.BoringInsertLayer(Lindex, EL1, iSL)
                Continue While
            End If
            If Round(EL2, 3) = Round(B.MyLayers(Lindex2).EL, 3) Then
                ' Every layer from the EL1 layer up to, but not including, the EL2 layer takes the
                ' new soil.
                For j = Lindex To Lindex2 - 1
                    B.MyLayers(j).LayerIndx = iSL
                    B.MyLayers(j).OCR = Math.Max(1, MySL.OCR)
                    B.MyLayers(j).Ko = Ko_MayneKullhawy_1982_Sands(MySL.OCR, MySL.FR, False)
                Next
                Exit While
            Else
                Dim istypos2 As Integer = B.MyLayers(Lindex2).LayerIndx
                ' The loop then makes another pass; both elevations now match, so it assigns the
                ' soil and exits.
                B.BoringInsertLayer(Lindex2, EL2, soilIndexAtEL2)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Splits a layer only when EL1 is below the EL of the layer returned for it. It then looks the
    ''' index up again and assigns the new soil, OCR (floored at 1) and Ko to that layer and every
    ''' layer after it in the list.
    ''' </summary>
    Public Sub InsertLayerFromElevation(ByRef EL1 As Double, ByRef B As MOD_BoringClass.Boring, ByRef MySL As MODsoils.Soil, ByRef iSL As Integer, ByRef DS As MOD_DesignSection.DesignSection)
        Dim Lindex As Integer = LayerIndexAtEL(B, EL1)
        If EL1 < B.MyLayers(Lindex).EL Then
            B.BoringInsertLayer(Lindex, EL1, iSL)
        End If
        Lindex = LayerIndexAtEL(B, EL1)
        For j = Lindex To B.MyLayers.Count - 1
            B.MyLayers(j).LayerIndx = iSL
            B.MyLayers(j).OCR = Math.Max(1, MySL.OCR)
            B.MyLayers(j).Ko = Ko_MayneKullhawy_1982_Sands(MySL.OCR, MySL.FR, False)
        Next
    End Sub
    ''' <summary>
    ''' Maps sand characterisation codes 2009 to 2013 to increasing blow counts. Any other code
    ''' returns 0, which the caller replaces with 4.
    ''' </summary>
    Public Function EstimateSPTfromSandCharacterization(ByRef DesInt As Integer) As Double
        EstimateSPTfromSandCharacterization = 0

        Select Case DesInt
            Case 2009
                EstimateSPTfromSandCharacterization = 1
            Case 2010
                EstimateSPTfromSandCharacterization = 6
            Case 2011
                EstimateSPTfromSandCharacterization = 19
            Case 2012
                EstimateSPTfromSandCharacterization = 40
            Case 2013
                EstimateSPTfromSandCharacterization = 60

        End Select


    End Function
    ''' <summary>
    ''' Returns 0 for codes outside 2020 to 2025. The 0.5 entry is rounded to 0 when callers store
    ''' it in an Integer.
    ''' </summary>
    Public Function EstimateSPTfromClayCharacterization(ByRef DesInt As Integer) As Double
        EstimateSPTfromClayCharacterization = 0
        Select Case DesInt
            Case 2020  ' extremely soft clay
                EstimateSPTfromClayCharacterization = 0.5
            Case 2021  ' very softclay
                EstimateSPTfromClayCharacterization = 2
            Case 2022  ' soft clay
                EstimateSPTfromClayCharacterization = 8
            Case 2023  ' med st clay
                EstimateSPTfromClayCharacterization = 20
            Case 2024  ' st clay
                EstimateSPTfromClayCharacterization = 30
            Case 2025  ' vst clay
                EstimateSPTfromClayCharacterization = 50
        End Select

    End Function
    ''' <summary>
    ''' The result is a base of 0.01 multiplied by a factor chosen from soil codes. The checks run
    ''' in a fixed order and each one overwrites the last, so the last matching code wins: 2002 and
    ''' 2003 together give 0.1. With no codes the value is 0.001 before any unit conversion.
    ''' </summary>
    Public Function EstimatePermeability(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        EstimatePermeability = 0.01
        Dim Multiplier As Double = 0.1
        If MyVC.MyReasonActs.Contains(2002) Then
            Multiplier = 0.00000001
        End If
        If MyVC.MyReasonActs.Contains(2000) Then
            Multiplier = 0.01
        End If
        If MyVC.MyReasonActs.Contains(2001) Then
            Multiplier = 0.00001
        End If
        If MyVC.MyReasonActs.Contains(2006) Then
            Multiplier = 0.0001
        End If
        If MyVC.MyReasonActs.Contains(2003) Then
            Multiplier = 0.1
        End If
        If MyVC.MyReasonActs.Contains(1999) Then
            Multiplier = 0.01
        End If
        If MyVC.MyReasonActs.Contains(2005) Then
            Multiplier = 0.00001
        End If
        If MyVC.MyReasonActs.Contains(2004) Then
            Multiplier = 0.00001
        End If
        If MyVC.MyReasonActs.Contains(1998) Then
            Multiplier = 0.01
        End If
        Multiplier = Multiplier * EstimatePermeability
        ' Outside unit system 2 the value is scaled by the ratio of the length factors of system 1
        ' and the project's system, then rounded to 12 decimals.
        If MyI.UnitSystem <> 2 Then
            Multiplier = Multiplier * UnitConvert(1).L / UnitConvert((MyI.UnitSystem - 1)).L
        End If
        Multiplier = System.Math.Round(Multiplier, 12)
        Return Multiplier
    End Function

    ''' <summary>
    ''' Collects supports, filtered by Type when SupportType &gt;= 0. When UseRightWall is set, it
    ''' keeps only supports whose WallIndex or WallIndexEnd equals Windx; otherwise Windx is
    ''' ignored. It returns their indices ordered by Z from highest to lowest. Example: Z values 2,
    ''' 8 and 5 give [1, 2, 0]. No supports gives an empty list.
    ''' </summary>
    Public Function GenerateOrderedSupportList(ByRef DS As MOD_DesignSection.DesignSection, ByRef Windx As Integer, Optional SupportType As Integer = -1) As List(Of Integer)
        Dim outList As New List(Of Integer)
        Dim I As Integer = DS.Supports.Count - 1
        Dim ORG_Elev_SP_Index As New List(Of Support_EL_Index)

        If DS.UseRightWall = False Then
            If SupportType < 0 Then
                For j = 0 To I
                    Dim ELindx As Support_EL_Index
                    ELindx.EL = DS.Supports(j).Z
                    ELindx.iSP = j
                    ORG_Elev_SP_Index.Add(ELindx)
                Next
            Else
                For j = 0 To I
                    If SupportType = DS.Supports(j).Type Then

                        Dim ELindx As Support_EL_Index
                        ELindx.EL = DS.Supports(j).Z
                        ELindx.iSP = j
                        ORG_Elev_SP_Index.Add(ELindx)

                    End If
                Next
            End If
        Else
            If SupportType < 0 Then
                For j = 0 To I
                    If DS.Supports(j).WallIndex = Windx Or DS.Supports(j).WallIndexEnd = Windx Then
                        Dim ELindx As Support_EL_Index
                        ELindx.EL = DS.Supports(j).Z
                        ELindx.iSP = j
                        ORG_Elev_SP_Index.Add(ELindx)

                    End If
                Next
            Else
                For j = 0 To I
                    If SupportType = DS.Supports(j).Type Then
                        If DS.Supports(j).WallIndex = Windx Or DS.Supports(j).WallIndexEnd = Windx Then
                            Dim ELindx As Support_EL_Index
                            ELindx.EL = DS.Supports(j).Z
                            ELindx.iSP = j
                            ORG_Elev_SP_Index.Add(ELindx)
                        End If
                    End If
                Next

            End If
        End If
        ' An exchange sort that swaps whenever a later entry is higher, which leaves the largest Z
        ' first.
        If ORG_Elev_SP_Index.Count > 1 Then
            For j = 0 To ORG_Elev_SP_Index.Count - 2
                For k = j + 1 To ORG_Elev_SP_Index.Count - 1
                    If ORG_Elev_SP_Index(k).EL > ORG_Elev_SP_Index(j).EL Then
                        Dim swK As Support_EL_Index = ORG_Elev_SP_Index(k)
                        ORG_Elev_SP_Index(k) = ORG_Elev_SP_Index(j)
                        ORG_Elev_SP_Index(j) = swK

                    End If
                Next
            Next
        End If

        I = ORG_Elev_SP_Index.Count - 1
        If I < 0 Then Return outList
        For j = 0 To I
            outList.Add(ORG_Elev_SP_Index(j).iSP)
        Next
        Return outList

    End Function
    ''' <summary>
    ''' The stage range is just stage MyN unless code -10 is present, which widens it to 0 through
    ''' GetNumberOfStages inclusive. Windex -1 tells the setters to act on every wall. Codes are
    ''' applied in list order, so a later code can overwrite an earlier one.
    ''' </summary>
    Public Sub HandleCalculationMethods(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef DS() As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer)
        If MyVC.MyReasonActs.Count = 0 Then Exit Sub
        Dim Windex As Integer = 0
        If DS(DSindex).UseRightWall Then
            Windex = -1
        End If
        Dim MyN1 As Integer = MyN
        Dim MyN2 As Integer = MyN

        If MyVC.MyReasonActs.Contains(-10) Then ' FASEIS
            ' to eimaste stis fasis
            MyN1 = 0
            MyN2 = DS(DSindex).GetNumberOfStages

        End If
        For j = 0 To MyVC.MyReasonActs.Count - 1
            Apply_CalculationMethod(MyVC.MyReasonActs(j), DS(DSindex), Windex, MyN1, MyN2)
        Next
    End Sub
    ''' <summary>
    ''' Codes outside these groups, such as -10, are ignored, and 1007 has no action. Codes 1504 and
    ''' 1505 each apply a preset made of several driving, resisting, LEM and limit settings in turn.
    ''' </summary>
    Public Sub Apply_CalculationMethod(ByRef MyChoice As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

        Select Case MyChoice
            Case 900, 901, 902
                Apply_AnalysisMode(DS, MyChoice)
            Case 1000, 1001, 1002, 1003, 1004, 1005, 1006, 1012, 1013, 1060, 1075, 1080, 1079, 1078, 1080, 1081, 1082, 1083
                Apply_DrivingPressureMethods(DS, MyChoice, MyN1, MyN2, Windex)
            Case 1008, 1009, 1010, 1011, 1061, 1062
                Apply_ResistingPressureMethods(DS, MyChoice, MyN1, MyN2, Windex)
            Case 1100, 1101, 1102, 1103   'LEM methods
                Apply_WallAnalysisLEMmethod(DS, MyChoice, MyN1, MyN2, Windex)
            Case 11, 12, 13
                ApplyWaterAnalysisMethod(DS, MyChoice, MyN1, MyN2)
            Case 1504 'coduto
                Apply_DrivingPressureMethods(DS, 1079, MyN1, MyN2, Windex)
                Apply_ResistingPressureMethods(DS, 1063, MyN1, MyN2, Windex)
                Apply_WallAnalysisLEMmethod(DS, 1104, MyN1, MyN2, Windex)   ' first estimate needed position of wall
                Apply_WallFrictionToZero(DS)
            Case 1505
                'banner methods
                Apply_DrivingPressureMethods(DS, 1081, MyN1, MyN2, Windex)
                Apply_WallAnalysisLEMmethod(DS, 1103, MyN1, MyN2, Windex)
                Apply_MinDrivingPressureMethod(DS, 7, MyN1, MyN2, -1)
                Apply_NegativeMomentPercent(DS, 20, MyN1, MyN2, -1)
                Apply_MaxPassiveDeltaPercent(DS, 25, MyN1, MyN2, -1)

                DS.OptUseDistributionSurchargeApproachLEM = 0
                Apply_mElastic(DS, 2)
            Case 1007 'line support
        End Select

    End Sub
    ''' <summary>
    ''' With no wall index given, wall 0 is updated, and wall 1 as well when the section uses a
    ''' right wall.
    ''' </summary>
    Public Sub Apply_CalculationMethod(ByRef MyChoice As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
        Apply_CalculationMethod(MyChoice, DS, 0, MyN1, MyN2)

        If DS.UseRightWall Then
            Apply_CalculationMethod(MyChoice, DS, 1, MyN1, MyN2)
        End If
    End Sub
    ''' <summary>
    ''' Applies the same mode to every section in the array.
    ''' </summary>
    Public Sub Apply_AnalysisMode(ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyChoice As Integer)
        For j = 0 To DS.GetUpperBound(0)
            Apply_AnalysisMode(DS(j), MyChoice)
        Next
    End Sub
    Public Sub Apply_AnalysisMode(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyChoice As Integer)
        ' Codes 900 and 902 set the same flags. Other codes leave all three flags unchanged.
        Select Case MyChoice
            Case 900
                DS.UseConventional = True
                DS.UseSprings = False
                DS.UseFEM_DeepEX = False
            Case 901
                DS.UseConventional = False
                DS.UseSprings = True
                DS.UseFEM_DeepEX = False
            Case 902
                DS.UseConventional = True
                DS.UseSprings = False
                DS.UseFEM_DeepEX = False

        End Select
    End Sub
    ''' <summary>
    ''' Windex -1 means every wall and 0 means the first staging. Index 1, or any higher index, is
    ''' touched only when UseRightWall is set.
    ''' </summary>
    Public Sub Apply_DrivingPressureMethods(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)
        If (Windex = 0 Or Windex = -1) Then
            For K = MyN1 To MyN2
                Apply_DrivingPressureMethods(DS.Staging(0).S(K), MyChoice)
            Next
        End If
        If DS.UseRightWall Then
            If (Windex = 1 Or Windex = -1) Then
                For K = MyN1 To MyN2
                    Apply_DrivingPressureMethods(DS.Staging(1).S(K), MyChoice)
                Next
            End If

            If Windex > 1 Then
                For K = MyN1 To MyN2
                    Apply_DrivingPressureMethods(DS.Staging(Windex).S(K), MyChoice)
                Next
            End If
        End If
        ' For these four codes, any stage with no supports on its wall is then switched to method
        ' 1000. When Windex is negative, walls 0 through GetNumberOfWalls inclusive are covered.
        If MyChoice = 1002 Or MyChoice = 1006 Or MyChoice = 1003 Or MyChoice = 1060 Then

            If Windex < 0 Then
                For I = 0 To DS.GetNumberOfWalls
                    For j = MyN1 To MyN2
                        If DS.ListOfSupportsAtWall(I, j, False, False).Count = 0 Then
                            Apply_DrivingPressureMethods(DS.Staging(I).S(j), 1000)
                        End If
                    Next
                Next

            Else
                For j = MyN1 To MyN2
                    If DS.ListOfSupportsAtWall(Windex, j, False, False).Count = 0 Then
                        Apply_DrivingPressureMethods(DS.Staging(Windex).S(j), 1000)
                    End If
                Next
            End If
        End If

    End Sub
End Class
End Module
