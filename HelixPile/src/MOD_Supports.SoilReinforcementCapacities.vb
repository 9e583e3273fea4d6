' Works out the capacities and stress-check ratios of one soil reinforcement per stage, and builds
' up the vertical surcharge stress along the reinforcement line. SetSoilReinforcementCapacities
' picks the stage parameters and gets the structural capacity. It runs the skin-friction pass and
' takes the smaller of the geotechnical and structural values. It then forms the GEO and STR
' ratios from Fx, or from the FE anchoring force when DS.UseFE is set, and raises them with
' face-connection and strain checks. Everything is kept in per-support arrays indexed by MyN,
' together with the shared MSE_Connection* settings, which the two Return functions also read.
' SetSoilReinforcementSurchargeVal passes strip surcharges, line footings, buildings and train
' loads to helpers; the surcharge and footing helpers add into the node array Qy with += instead
' of overwriting it.
Partial Module MOD_Supports
    Partial Public Class Support

        Public Sub SetSoilReinforcementCapacities(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep, ByRef MyB As Boring, ByRef MyXML As MyXML_Result)
            ' The stage is taken for the current WallIndex and stage MyN, and its
            ' SoilReinforcementOpts.Mode chooses where the stage parameters LL come from.
            Dim ST As Stage = DS.Staging(WallIndex).S(MyN)

            Dim LL As SoilReinforcementStageParameters
            '11 October 2024
            Select Case ST.SoilReinforcementOpts.Mode
                ' Mode 0 takes the parameters stored on the stage itself (external worksheet);
                ' Mode 1 takes the per-stage parameters held in SoilReinfStageParam(MyN).
                Case 0 ' from external worksheet
                    LL = ST.SoilReinforcementOpts.Clone
                Case 1 'from support loads so the same function with user values
                    LL = SoilReinfStageParam(MyN).Clone
            End Select

            ' Structural allowable capacity for this stage; PultSTR(MyN) is passed in with it, and
            ' both PallSTR and PultSTR are read later by the capacity minima and the
            ' face-connection formulas.
            PallSTR(MyN) = CalculateSTR_OneStage_OneSoilReinf(MyN, DS, tempUserCode, P3, LL, PultSTR(MyN), MyXML)

            ' PoutCap_DES starts at -1 so that "no face connection" fails the > 0 test further
            ' down and skips the connection check.
            Dim PoutCap_DES As Double = -1, RR As Double, R_fx As Double,
            Linr As Double, Eps As Double,
            eStrain As Double, Rsls As Double

            'H. STRESS CHECK:
            If DS.UseFE = False Then
                ' Runs before the minima and the face check, so they see the state it leaves in
                ' SoilReinfResults(MyN), including the MobLE values read below.
                SetSoilReinfSkinFrictionsAtEachNode(MyN, DS, MyB, P3.Soils, tempUserCode, DS.UseCustomLineMode,
                                                    False, P3, SoilReinfResults(MyN), MyXML, 0)

                ' Governing capacity is the smaller of geotechnical and structural, e.g. PallGEO
                ' 40 and PallSTR 25 give Pall 25.
                Pall(MyN) = Math.Min(PallGEO(MyN), PallSTR(MyN))
                Pult(MyN) = Math.Min(PultGEO(MyN), PultSTR(MyN))

                'Stress check
                If PallGEO(MyN) > 0 Then
                    ' Demand over allowable, taken as an absolute value so the sign of Fx does not
                    ' matter: Fx -20 against PallGEO 40 gives 0.5. A capacity of zero or below
                    ' gives 100, which marks the element as failing and avoids dividing by zero.
                    StressCheckGEO(MyN) = Math.Abs(Fx(MyN) / PallGEO(MyN))
                Else
                    StressCheckGEO(MyN) = 100
                End If
                If PallSTR(MyN) > 0 Then
                    StressCheckSTR(MyN) = Math.Abs(Fx(MyN) / PallSTR(MyN))
                Else
                    StressCheckSTR(MyN) = 100
                End If

                'CODE LEVEL CHANGES: KEEP THIS HERE:
                PoutCap_DES = -1
                ' Type 1 takes a percentage of PallSTR (PallSTR 50 at 60% gives 30); type 2 scales
                ' the user strength; type 0 leaves -1.
                Select Case MSE_ConnectionStrengthType
                    Case 0
                        'no connection
                    Case 1
                        PoutCap_DES = PallSTR(MyN) * MSE_ConnectionPercent / 100
                        MyXML.Add_TwoParameterMultiply("Face connection strength R", "cap.face.DES", Math.Round(MSE_ConnectionPercent, 3) & "%", "", "P", "all.str", Math.Round(PoutCap_DES, 3),
                        P3.GeneralInfo.UnitF)
                    Case 2
                        ' Evaluated left to right: user strength 20, PallSTR 30, PultSTR 45, S 1.5
                        ' gives 20*30/45*1.5 = 20.
                        PoutCap_DES = MSE_ConnectionStrengthUser * PallSTR(MyN) / PultSTR(MyN) * S
                        'field 1a) 2 by SIMPLE:
                        MyXML.Add_FractionTwoByOne("Face connection strength R", "cap.face.DES", "S", "hor", "", "P", "all.STR", "", "P", "ult.STR", "", Math.Round(PoutCap_DES, 3),
                                                   P3.GeneralInfo.UnitF)
                End Select
                ' The connection is checked only when a positive design connection strength was
                ' found above.
                If PoutCap_DES > 0 Then
                    'CHECK SOIL REINFORCEMENT FACE CONNECTION:
                    'report:
                    Rsls = Math.Max(SoilReinfResults(MyN).MobLE(0), SoilReinfResults(MyN).MobLE(1))
                    If Rsls > 0 Then
                        MyXML.Add_SimpleEqual("Mobilized force at face F", "mob.0", Math.Round(Rsls, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " from LEM mobilization analysis")
                    Else
                        'set same as max force
                        Rsls = Fx(MyN)
                        MyXML.Add_SimpleEqual("Mobilized force at face F", "mob.0", Math.Round(Rsls, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " set same as max force")

                    End If

                    ' Mobilized force over connection strength, e.g. 12 over 20 gives 0.6. The STR
                    ' ratio keeps the larger value, so this check can only raise it.
                    RR = Rsls / PoutCap_DES
                    MyXML.Add_FractionSimple("RAT", "STR.FACE.CONNECTION", "F", "mob.0", "R", "cap.face.DES", Math.Round(RR, 3), " connection stress check")
                    StressCheckSTR(MyN) = Math.Max(StressCheckSTR(MyN), RR)
                    MyXML.Add_TwoParameterMaxComma("RAT", "STR", "RAT", "STR", "RAT", "STR.FACE.CONNECTION", StressCheckSTR(MyN), " ")

                End If
                ' Stored even when it is -1, so the result shows that no face connection was set.
                SoilReinfResults(MyN).ConnectionStrengthDES = PoutCap_DES
            Else
                'the structural limit state omits the "connecting rod", instead we check reinforcement "anchoring" in failure surface
                SetSoilReinfSkinFrictionsAtEachNode(MyN, DS, MyB, P3.Soils, tempUserCode, DS.UseCustomLineMode,
                                                     False, P3, SoilReinfResults(MyN), MyXML, 0)

                ' Same minima as in the non-FE branch, taken after this branch's own skin-friction
                ' pass.
                Pall(MyN) = Math.Min(PallGEO(MyN), PallSTR(MyN))
                Pult(MyN) = Math.Min(PultGEO(MyN), PultSTR(MyN))

                'in FE analysis the connecting rod is missing, so we need to add an additional check for pin capacity
                If Not (FEMres Is Nothing) Then
                    'new convention fE reports negative MAx anchoring force = -maxN
                    ' and negative anchoring force in soil reinforcements
                    Eps = -FEMres(MyN).Nmin
                    'finite element rod anchoring force:
                    Dim MaxI As Integer = 0
                    ' The FE results give anchoring force as a negative Nmin, so Eps is positive
                    ' for a rod in tension (Nmin -35 gives Eps 35); when Eps is not positive, MaxI
                    ' stays 0 and no intersection is worked out.
                    If Eps > 0 Then
                        ' MaxI is the Nt station returned by Array_FindMinPoint; its x and z are
                        ' used for the intersection below.
                        MaxI = Mod_Math.Array_FindMinPoint(FEMres(MyN).Nt)

                        ' Only TmaxFE is scaled by F_DriveEarth in global-multiplier mode; Eps
                        ' itself stays unscaled, so the ratios below use the unscaled force.
                        SoilReinfResults(MyN).TmaxFE = Eps

                        ''FE ACCUMULATOR FORCE... '' CAREFUL this affects SERVICEABILITY DUE TO UNFAVORABLE LOADS B2/K2
                        If tempUserCode.S(0).UseGlobalMultiplierInParatie Or tempUserCode.S(0).FEM_GlobalMultiplierMode > 0 Then
                            'FE solution is done with Eurocode 7 "unfavorable" set, no multiplierts for EAH (B2 DA1 for parabolic, K2 for Rankine earth pressures)
                            'global multiplier B2 or K2 from UserCode
                            SoilReinfResults(MyN).TmaxFE *= tempUserCode.S(0).F_DriveEarth
                        End If

                        'add intersection point between soil reinforcement and FEM rod force envelope
                        Dim i_intersect As Integer
                        Dim xint, zint As Double
                        ' Xr, the x of FE station MaxI, is looked up along the reinforcement's
                        ' Xi/sFu profile.
                        Dim Xr As Double = FEMres(MyN).x(MaxI)
                        If Find_VALatX(SoilReinfResults(MyN).Xi, SoilReinfResults(MyN).sFu, Xr, zint, i_intersect) Then
                            If SoilReinfResults(MyN).sFu(0) > 0 Then
                                ' Linteresect is the straight distance from the support point (X,
                                ' Z) to the FE station, e.g. station (3, 4) from (0, 0) gives 5.
                                ' Skin friction and the minima are then worked out again so that
                                ' Pall and Pult use this length.
                                SoilReinfResults(MyN).Linteresect = Math.Sqrt((FEMres(MyN).x(MaxI) - X) ^ 2 + (FEMres(MyN).z(MaxI) - Z) ^ 2)
                                SetSoilReinfSkinFrictionsAtEachNode(MyN, DS, MyB, P3.Soils, tempUserCode, DS.UseCustomLineMode,
                                                     False, P3, SoilReinfResults(MyN), MyXML, 0)


                                Pall(MyN) = Math.Min(PallGEO(MyN), PallSTR(MyN))
                                Pult(MyN) = Math.Min(PultGEO(MyN), PultSTR(MyN))
                            End If

                        End If
                    End If

                    'Stress check
                    If PallGEO(MyN) > 0 Then
                        ' The FE ratios use Eps in place of Fx. When FEMres is Nothing, neither
                        ' StressCheckGEO nor StressCheckSTR is set in this branch, so they keep
                        ' their earlier values.
                        StressCheckGEO(MyN) = Math.Abs(Eps / PallGEO(MyN))
                    Else
                        StressCheckGEO(MyN) = 100
                    End If
                    If PallSTR(MyN) > 0 Then
                        StressCheckSTR(MyN) = Math.Abs(Eps / PallSTR(MyN))
                    Else
                        StressCheckSTR(MyN) = 100
                    End If

                End If


                'STRESS CHECK LINES
                'simplified strain check, strain level at 2.5%:
                Dim MaxStrainSLSforStiffWall As Double = 0.025
                ' Strain check: at or above 2.5%, the ratio is eStrain/0.025, e.g. 0.03 gives 1.2,
                ' and it can only raise StressCheckSTR. It runs whether or not FEMres exists.
                eStrain = SoilReinfResults(MyN).eStrain
                Dim R_eps As Double
                If eStrain >= MaxStrainSLSforStiffWall Then
                    R_eps = eStrain / MaxStrainSLSforStiffWall
                    MyXML.Add_SimpleEqual("Strain exceeds 2.5% for stiff walls stress check adjusted " & GREEK_Epsilon, "strain.max.sls", Math.Round(eStrain * 100, 2), "%")
                    MyXML.Add_FractionSimple("rat", "e.sls", "", GREEK_Epsilon, "strain.max.sls", "", "", "2.5%", "", "", "", Math.Round(R_eps, 3), " ")
                    StressCheckSTR(MyN) = Math.Max(StressCheckSTR(MyN), R_eps)
                    MyXML.Add_TwoParameterMaxComma("RAT", "STR", "RAT", "STR", "rat", "e.sls", StressCheckSTR(MyN), " simplified check")

                End If

                'CHECK SOIL REINFORCEMENT FACE CONNECTION:
                Linr = -1
                ' Same connection formulas as in the non-FE branch and as
                ' ReturnMSEfaceConnectionStrength, here held in Linr.
                Select Case MSE_ConnectionStrengthType
                    Case 0
                        'no connection override
                    Case 1
                        Linr = PallSTR(MyN) * MSE_ConnectionPercent / 100
                        MyXML.Add_TwoParameterMultiply("Face connection strength R", "cap.face.DES", Math.Round(MSE_ConnectionPercent, 3) & "%", "", "P", "all.str", Math.Round(Linr, 3),
                        P3.GeneralInfo.UnitF)
                    Case 2
                        Linr = MSE_ConnectionStrengthUser * PallSTR(MyN) / PultSTR(MyN) * S
                        'field 1a) 2 by SIMPLE:
                        MyXML.Add_FractionTwoByOne("Face connection strength R", "cap.face.DES", "S", "hor", "", "P", "all.STR", "", "P", "ult.STR", "", Math.Round(Linr, 3),
                                                   P3.GeneralInfo.UnitF)
                End Select
                SoilReinfResults(MyN).ConnectionStrengthDES = Linr

                ' With a positive connection strength this reads FEMres(MyN), so it is skipped
                ' when FEMres is Nothing.
                If Linr > 0 AndAlso Not (FEMres Is Nothing) Then
                    PoutCap_DES = Linr
                    ' The face force is the larger of the first two FE rod stations with the sign
                    ' flipped, e.g. Nt(0) -10 and Nt(1) -14 give 14.
                    R_fx = Math.Max(-FEMres(MyN).Nt(0), -FEMres(MyN).Nt(1))
                    MyXML.Add_SimpleEqual("Mobilized force at face F", "mob.0", Math.Round(R_fx, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " from FEM analysis")


                    ' Ratio against the connection strength, e.g. 14 over 20 gives 0.7, kept only
                    ' if it is above the current STR ratio.
                    RR = R_fx / PoutCap_DES
                    MyXML.Add_FractionSimple("RAT", "STR.FACE.CONNECTION", "F", "mob.0", "R", "cap.face.DES", Math.Round(RR, 3), " connection stress check")
                    StressCheckSTR(MyN) = Math.Max(StressCheckSTR(MyN), RR)

                    MyXML.Add_TwoParameterMaxComma("RAT", "STR", "RAT", "STR", "RAT", "STR.FACE.CONNECTION", StressCheckSTR(MyN), " ")

                End If

            End If

            ' The overall ratio is whichever of GEO and STR governs, e.g. 0.5 and 1.2 give 1.2.
            StressCheck(MyN) = Math.Max(StressCheckGEO(MyN), StressCheckSTR(MyN))


        End Sub

        ''' <summary>
        ''' Design face connection strength using the same formulas as the capacity routine; it
        ''' returns -1 for type 0 or any type not listed.
        ''' </summary>
        Public Function ReturnMSEfaceConnectionStrength(ByRef MyN As Integer) As Double
            Dim MSEfaceConnectionSTRENGTH_DESIGN As Double = -1

            Select Case MSE_ConnectionStrengthType

                Case 1
                    MSEfaceConnectionSTRENGTH_DESIGN = PallSTR(MyN) * MSE_ConnectionPercent / 100
                Case 2
                    MSEfaceConnectionSTRENGTH_DESIGN = MSE_ConnectionStrengthUser * PallSTR(MyN) / PultSTR(MyN) * S

                Case 0
                    'no connection

            End Select

            Return MSEfaceConnectionSTRENGTH_DESIGN
        End Function

        ''' <summary>
        ''' Ultimate counterpart: type 1 uses PultSTR, and type 2 drops the PallSTR/PultSTR ratio,
        ''' so user 20 with S 1.5 gives 30, where the design value was 20 in the earlier example.
        ''' </summary>
        Public Function ReturnMSEfaceConnectionStrengthULT(ByRef MyN As Integer) As Double
            Dim MSEfaceConnectionSTRENGTH_ULTIMATE As Double = -1

            Select Case MSE_ConnectionStrengthType

                Case 1
                    MSEfaceConnectionSTRENGTH_ULTIMATE = PultSTR(MyN) * MSE_ConnectionPercent / 100
                Case 2
                    MSEfaceConnectionSTRENGTH_ULTIMATE = MSE_ConnectionStrengthUser * S

                Case 0
                    'no connection

            End Select

            Return MSEfaceConnectionSTRENGTH_ULTIMATE
        End Function


        ''' <summary>
        ''' Adds every active vertical load source into r.Qy in turn; the surcharge and footing
        ''' helpers add with +=, so their values pile up.
        ''' </summary>
        Public Shared Sub SetSoilReinforcementSurchargeVal(ByRef r As SoilReinforcementStageResult, ByRef MyN As Integer, ByRef ST As Stage, ByRef W As WallInstance, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef LF As Double, ByRef MyW As WallResults, ByVal Windex As Integer, ByRef GWT As GroundWaterStageData,
                                      ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                      ByVal UnfavorableIsDown As Boolean, ByRef DRside As Integer, OptIncludeField As Boolean)


            ' Active wall height, never below 1; the footing and building helpers receive it, and
            ' the footing helper uses it to size its step.
            Dim Hexc As Double = ST.WallTopActive - ST.WallBottomActive
            Hexc = Math.Max(Hexc, 1)

            If DS.Surcharges.Count > 0 Then
                MOD_Supports.Support.SoilReinf_PlaceQy_Surcharges(r, DS.Surcharges, MyN, ST, W, P3, tempUserCode, SoilCase1, DS, UnfavorableIsDown, UseStandardFactorB, StandardFactor, OptIncludeField)
            End If

            '17. december 2017:
            'added line footing surcharge
            Dim favorF As Boolean = True
            ' favorF is True unless unfavorable loads act downward; the footing helper then uses
            ' F_LPfavor instead of F_LP.
            If UnfavorableIsDown = True Then favorF = False

            If P3.Footings.Count > 0 Then
                MOD_Supports.Support.SoilReinf_LineFootingsSur(MyN, r,
                                         P3.Footings, MyW, W.X, W.Y, ST, DS.ProjectInfo.UnitSystem, MySoils, DS, tempUserCode, W, P3, Hexc, favorF)
            End If

            If P3.Buildings.Count > 0 Then
                MOD_Supports.Support.SoilReinf_BuildingsSur(MyN, P3.Buildings, r,
                                       MyW, W.X, W.Y, ST, DS.ProjectInfo.UnitSystem, MySoils, DS, tempUserCode, W, P3, Hexc, favorF)
            End If

            If DS.Trains.Count > 0 Then
                ' Each track adds two loads: first the embankment load, then the stage track loads
                ' along the reinforcement line.
                For Each tt As MOD_TrainLoads.TrainTrackLoad In DS.Trains
                    MOD_TrainLoadCalculator.TrainLoadCalculator.PlaceTrainEmbankmentLoadOnSoilReinf(tt, r, MyN, MyW, ST, Windex, DS, tempUserCode,
                                                                                           SoilCase1, DRside, UseStandardFactorB, StandardFactor,
                                                                                           False, Nothing, 0, MySoils, W, 1, Nothing, P3,
                                                                                           UnfavorableIsDown)

                    'distribute on stresses:
                    MOD_TrainLoadCalculator.TrainLoadCalculator.PlaceTrainTrackStageLoadsOnSoilReinfLine(tt, r, MyN, MyW, ST, Windex, DS, tempUserCode,
                                                                                                SoilCase1, DRside, UseStandardFactorB, StandardFactor,
                                        False, Nothing, 0, MySoils, W, 1, Nothing, P3,
                                        UnfavorableIsDown)

                Next
            End If

        End Sub

        ''' <summary>
        ''' Strip surcharges are turned into vertical stresses at the reinforcement nodes, segment
        ''' by segment, with each surcharge's load factor applied.
        ''' </summary>
        Public Shared Sub SoilReinf_PlaceQy_Surcharges(ByRef RL As SoilReinforcementStageResult, ByRef SUR As List(Of Surcharge), ByRef MyN As Integer,
                 ByRef ST As Stage, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep,
                 ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As DesignSection,
                 ByRef UnfavorableIsDown As Boolean, ByVal UseStandardFactorB As Boolean, StandardFactor As Double, OptIncludeField As Boolean)
            'SERVICE LIMIT STATE WITH K=1:
            'unfavorable load - use standard set B of partial factors / but applied in "LoadFactor_StripSurchargeVeriticalDirection"
            '11 October 2024, possible reinforcement in field with surcharges in field

            If SUR.Count = 0 Then Exit Sub

            ' GN is the last node index, so there are GN segments, J = 0 to GN-1.
            Dim GN As Integer = RL.Xi.GetUpperBound(0)

            Dim GAMMA_R As String = ""
            Dim QYia As Double, QYib As Double, aXi As Double, aZi As Double, bXi As Double, bZi As Double, aYwall As Double, bYwall As Double

            Dim L_as_SUR As Surcharge, LF As Double

            ' If the first and last x are equal, the line is treated as vertical and nothing is
            ' added; only these two end points are compared.
            If RL.Xi(0) = RL.Xi(GN) Then GoTo ErrOR_
            ' eID2 counts every surcharge, skipped ones included, so the index passed to the
            ' load-factor routine matches the surcharge's position in SUR.
            Dim eID2 As Integer = -1
            For Each L_as_SUR In SUR
                eID2 += 1
                'this function can be in the field if that is selected as such at interface / 24.2.2023
                If OptIncludeField = False Then
                    'do not include in FIELD:
                    If L_as_SUR.IsFieldSurcharge = True Then
                        ' With OptIncludeField off, a field surcharge is skipped unless it also
                        ' sits on the wall.
                        If L_as_SUR.IsOnWall = False Then
                            Continue For
                        End If
                    End If
                End If

                '14 October 2024, LF is not returned by reference in LoadFactor_StripSurchargeVerticalDirection, so switch it for a statement
                LF = LoadFactor_StripSurchargeVerticalDirection(MyN, L_as_SUR, eID2, DS, ST, tempUserCode, SoilCase1, GAMMA_R, UnfavorableIsDown, UseStandardFactorB, StandardFactor, vbTab, False, Nothing)

                ' Each segment gives stresses at both ends, using the ground surface y at each
                ' end's x. An inner node gets loads from two segments, as end b of segment J and
                ' end a of segment J+1.
                For J As Integer = 0 To GN - 1

                    aXi = RL.Xi(J)
                    aZi = RL.Zi(J)
                    bXi = RL.Xi(J + 1)
                    bZi = RL.Zi(J + 1)
                    aYwall = Y_Surface(MyN, aXi, ST, MyW, P3, False)
                    bYwall = Y_Surface(MyN, bXi, ST, MyW, P3, False)

                    QYia = 0 : QYib = 0
                    'CALCULATE STRIP LOAD STRESSES ON EACH SEGMENT
                    Qy_StripLoad(MyN, L_as_SUR, aXi, aZi, bXi, bZi, aYwall, bYwall, ST, MyW, QYia, QYib, LF, P3)
                    ' Negative strip-load stresses are cut to zero, so a surcharge can only add
                    ' load.
                    QYia = Math.Max(QYia, 0)
                    QYib = Math.Max(QYib, 0)
                    RL.Qy(J) += QYia
                    RL.Qy(J + 1) += QYib

                Next J


            Next


            Exit Sub
ErrOR_:
            'probably vertical line
        End Sub
        ''' <summary>
        ''' The step is half the active height, never below 1: Hexc 6 gives 3, and any Hexc under 2
        ''' gives 1. The Try wraps the whole loop, so an exception on one footing also skips every
        ''' footing after it.
        ''' </summary>
        Public Shared Sub SoilReinf_LineFootingsSur(ByRef MyN As Integer, ByRef R As SoilReinforcementStageResult, ByRef FT As List(Of Footing), ByRef MyW As WallResults,
                                                    ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage,
                                                    ByRef MyU As Integer, ByRef MySoils As List(Of Soil),
                                                    ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep, ByRef Hexc As Double, UseFavorableFactor As Boolean)
            If FT.Count = 0 Then Exit Sub

            Dim aStep As Double = Hexc * 0.5
            aStep = Math.Max(aStep, 1)

            Dim xStep As Double = aStep

            Dim I As Integer
            Try
                For I = 0 To FT.Count - 1
                    If FT(I).IsActive(MyN) = True Then
                        SoilReinf_Line_FootingSur(MyN, R, FT(I), MyW, Xwall, MyW.RES.y, ST, MyU, DS, tempUserCode, aStep, xStep, MyWi, P3, UseFavorableFactor)
                    End If
                Next
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Spreads one active line footing's load over the reinforcement segments, using a y-window
        ''' that widens with depth, and adds the result to RL.Qy.
        ''' </summary>
        Public Shared Sub SoilReinf_Line_FootingSur(ByRef MyN As Integer, ByRef RL As SoilReinforcementStageResult, ByRef FT As Footing, ByRef MyW As WallResults, ByRef Xwall As Double, ByRef Ywall As Double,
                                                     ByRef ST As Stage, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
                                                     ByVal Yplus As Double, ByVal Yminus As Double, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep, UseFavorableFactor As Boolean)
            Dim ANGLE_alpha As Double

            ANGLE_alpha = DS.AngleFromY * Math.PI / 180 'and convert to radians
            Dim Yminus2 As Double = MyW.RES.y - Yminus
            Dim Yplus2 As Double = MyW.RES.y + Yplus

            Try
                ' Footing load factor, with the favorable value used when requested.
                Dim Lp As Double = tempUserCode.S(0).F_LP
                If UseFavorableFactor = True Then
                    Lp = tempUserCode.S(0).F_LPfavor
                End If

                If FT.IsActive(MyN) Then
                    Dim L_inclusion As Double

                    'remember that footings are LOADS IN FIELD

                    Dim bL As Double = FT.Bx * Math.Sin(FT.THETA * Math.PI / 180) + FT.By * Math.Cos(FT.THETA * Math.PI / 180)

                    ' bL is the footing width projected by THETA (THETA 0 gives By, 90 gives Bx);
                    ' BX1 and BX2 are the footing's x extent.
                    Dim BX1 As Double = FT.X - FT.Bx / 2
                    Dim BX2 As Double = FT.X + FT.Bx / 2
                    Try
                        'place on wall
                        If (RL.Xi Is Nothing = False) Then
                            Dim GN As Integer = RL.Xi.GetUpperBound(0)
                            ' A line whose end points share the same x is left without footing
                            ' load.
                            If RL.Xi(0) <> RL.Xi(GN) Then

                                Dim j As Integer
                                Dim Zadd As Double, QYia As Double, QYib As Double
                                Dim Zi As Double, Zi1 As Double

                                For j = 0 To GN - 1
                                    Zadd = 0
                                    QYia = 0
                                    QYib = 0

                                    ' Zi and Zj hold the x of nodes j and j+1, while Zi1 and Zj1
                                    ' hold their z.
                                    Zi = RL.Xi(j)
                                    Zi1 = RL.Zi(j)

                                    Dim Zj As Double = RL.Xi(j + 1)
                                    Dim Zj1 As Double = RL.Zi(j + 1)

                                    'correct from wall to soil in Global coord
                                    Dim YP1 As Double = Y_Surface(MyN, Zi, ST, MyWi, P3, False)
                                    Dim YP2 As Double = Y_Surface(MyN, Zj, ST, MyWi, P3, False)

                                    ' The y-window is centred on the wall y with half-width (bL +
                                    ' FT.Z - node z)/2, so it widens with depth: bL 2, footing z
                                    ' 10 and node z 6 give a half-width of 3. It replaces the
                                    ' window set before the loop.
                                    Yminus2 = MyW.RES.y - ((bL + FT.Z - Zi1) * 0.5) '24. januar 2016, NEW LOAD WITHIN LOAD DISTANCE PARABOLIC
                                    Yplus2 = MyW.RES.y + ((bL + FT.Z - Zi1) * 0.5)

                                    L_inclusion = Math.Abs(bL + FT.Z - Zi1)
                                    'partial integration
                                    Zadd = 0
                                    ' The footing load inside the slice is scaled by Lp, divided
                                    ' by L_inclusion when that is positive, and then by the
                                    ' segment's horizontal length. For example, 12 over 6 gives 2,
                                    ' and over a length of 0.5 gives 4, which is added to both end
                                    ' nodes.
                                    Zadd = Lp * P_FootingWithinSlice(FT, MyN, Yminus2, Yplus2, Zi, Zj,
                                                                      DS, Zi1, Zj1, P3)

                                    If Zi >= BX1 And Zi <= BX2 Then
                                        Zadd = Zadd
                                    End If

                                    If L_inclusion > 0 Then Zadd /= L_inclusion

                                    ' Segments with no footing load are left unchanged.
                                    If Zadd <> 0 Then

                                        QYia = Zadd / Math.Abs(Zi - Zj)
                                        QYib = Zadd / Math.Abs(Zi - Zj)
                                        RL.Qy(j) += QYia
                                        RL.Qy(j + 1) += QYib

                                    End If

                                Next
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                End If

            Catch ex As Exception

            End Try
        End Sub


    End Class

End Module
