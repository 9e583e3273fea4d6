' Collects and derives pile and pile-cap results for footings. It builds a worst-case envelope of
' cap results over many footings. It assigns fixed and free lengths to piles from spacing and
' friction angle, flags missing soil inputs, and builds per-segment axial springs. It spreads wave
' and flow pressures over every stage, and computes stone-column geosynthetic checks and DCP-based
' shaft friction. It also provides IS 2911 bearing and adhesion factors and decides whether a pile
' tip can plug. The stage loops run from 0 to GetNumberOfStages() inclusive, so per-stage lists
' hold one more entry than that count. Several methods read shared module-level collections such
' as NonHelicalSections, HelicalAnchors, GeneralInfo and Project3D.
Option Explicit On
Imports System.Math
Imports MathNet
Imports MathNet.Numerics
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator

#Region "Pile Cap Summary Results"

        ''' <summary>
        ''' Builds an envelope by folding each footing's CapSummaryResults into one fresh
        ''' PileCapCriticalResults with Max/Min per field. The starting values of the new object
        ''' take part in every comparison, so the envelope never falls inside them. An empty list
        ''' returns that fresh object unchanged. For example, Dxmax values of 0.3 and 0.5 yield 0.5.
        ''' </summary>
        Public Shared Function GetPileCapCriticalSummary(ByRef FT As List(Of Footing)) As PileCapCriticalResults
            Dim MySummary As New PileCapCriticalResults
            For Each FTi As Footing In FT
                Dim MyIsummary As PileCapCriticalResults = FTi.RES.CapSummaryResults
                ' Total displacement is tracked only as a maximum; the other quantities below keep
                ' both a maximum and a minimum.
                MySummary.Dmax = Math.Max(MySummary.Dmax, MyIsummary.Dmax)
                MySummary.Dxmax = Math.Max(MySummary.Dxmax, MyIsummary.Dxmax)
                MySummary.Dxmin = Math.Min(MySummary.Dxmin, MyIsummary.Dxmin)

                MySummary.Dymax = Math.Max(MySummary.Dymax, MyIsummary.Dymax)
                MySummary.Dymin = Math.Min(MySummary.Dymin, MyIsummary.Dymin)

                MySummary.Dzmax = Math.Max(MySummary.Dzmax, MyIsummary.Dzmax)
                MySummary.Dzmin = Math.Min(MySummary.Dzmin, MyIsummary.Dzmin)

                MySummary.m11max = Math.Max(MySummary.m11max, MyIsummary.m11max)
                MySummary.m11min = Math.Min(MySummary.m11min, MyIsummary.m11min)

                MySummary.m22max = Math.Max(MySummary.m22max, MyIsummary.m22max)
                MySummary.m22min = Math.Min(MySummary.m22min, MyIsummary.m22min)

                MySummary.s11max = Math.Max(MySummary.s11max, MyIsummary.s11max)
                MySummary.s11min = Math.Min(MySummary.s11min, MyIsummary.s11min)

                MySummary.s22max = Math.Max(MySummary.s22max, MyIsummary.s22max)
                MySummary.s22min = Math.Min(MySummary.s22min, MyIsummary.s22min)

                MySummary.q1max = Math.Max(MySummary.q1max, MyIsummary.q1max)
                MySummary.q1min = Math.Min(MySummary.q1min, MyIsummary.q1min)

                MySummary.q2max = Math.Max(MySummary.q2max, MyIsummary.q2max)
                MySummary.q2min = Math.Min(MySummary.q2min, MyIsummary.q2min)

            Next
            GetPileCapCriticalSummary = MySummary
        End Function

#End Region

        ''' <summary>
        ''' Refreshes the reported lateral results of every pile in the footing. An exception from
        ''' one pile is caught and dropped, so the loop still reaches the remaining piles.
        ''' </summary>
        Public Sub SummarizeCriticalLateralPileResultsFooting(ByRef FT As Footing)
            For Each PL As FootingPile In FT.Piles
                Try
                    Dim RES As HelicalPileResults = PL.MyPile.MyRes
                    RES.UpdateAlllateralReported(Nothing, False)
                Catch ex As Exception

                End Try

            Next
        End Sub
        ''' <summary>
        ''' The first loop fills two lists in the same order as FT.Piles, and the second loop reads
        ''' them by that index, so the pile order must not change between the loops. PaxlSide is
        ''' indexed the same way. Internal piles get a fixed length from friction-angle geometry;
        ''' other piles become almost fully fixed.
        ''' </summary>
        Public Sub SetFreeLengthForInternalPilesAuto(ByRef MyN As Integer, ByRef FT As Footing, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef PaxlSide() As PYred, ByRef P3 As Project3D_Deep)
            Dim IsInternal As New List(Of Boolean)
            Dim SPacing As New List(Of Double)
            Dim TempCode As New General_SoilCode
            Reset_SoilCode(TempCode)
            ' PI starts at -1 and is incremented before use, so the first pile queries
            ' ClosestPileDistance(0).
            Dim PI As Integer = -1
            For Each PL As FootingPile In FT.Piles
                Dim ThePile As Helical_Pile = PL.MyPile.MyPile
                ' Di is the basic diameter scaled by 2.95. It serves as the offset in the
                ' within-footing test and, times 5.9, as the spacing cap.
                Dim Di As Double = ThePile.GetDiameterBasic(0, P3.GeneralInfo, P3.HelicalAnchors, P3.NonHelicalSections) * 2.95
                IsInternal.Add(FT.PointIsWithinOffset(PL.MyPile.X(), PL.MyPile.Y(), Di))
                PI = PI + 1
                ' Spacing is capped. With Di = 1.0 and a nearest pile 8.0 away, the stored spacing
                ' is Min(8.0, 5.9) = 5.9.
                SPacing.Add(Math.Min(FT.ClosestPileDistance(PI), 5.9 * Di))
            Next
            For i = 0 To IsInternal.Count - 1
                If IsInternal(i) = True Then
                    Dim TempSoil As New Soil(False)
                    Dim PT As FootingPile = FT.Piles(i)
                    Dim Zi As Double = PT.GetPileTipElevation()
                    ' The soil is sampled at the pile's X and its tip elevation in the stage's
                    ' boring, and its FR drives the length below.
                    TempSoil = SoilAt_XYZ(MyN, PT.MyPile.X(), Zi, DS, P3.Borings(DS.BoringIndex), MySoils, TempCode, True, DS.UseCustomLineMode, False, False, P3)
                    ' Half the spacing is divided by tan(π/4 − FR/2), with FR in radians. For
                    ' spacing 4 and FR = π/6: tan(π/6) = 0.577, so Lmin = 2 / 0.577 ≈ 3.46. FR =
                    ' π/2 gives a zero tangent and an infinite Lmin, which the Min with the pile
                    ' length then limits.
                    Dim Lmin As Double = SPacing(i) * 0.5 / Tan(Math.PI / 4 - TempSoil.FR / 2.0)
                    If PT.MyPile.MyPile.IsHelical = True Then
                        ' Helical piles are never fixed over less than their anchor's minimum
                        ' fixed length.
                        Lmin = Math.Max(Lmin, HelicalAnchors(PT.MyPile.MyPile.Index).Return_MinFixedLength())
                    End If
                    Dim LT As Double = PT.MyPile.MyPile.GetLength()
                    ' Capping at the total length keeps Lfree at zero or above.
                    Lmin = Math.Min(Lmin, LT)
                    PT.MyPile.MyPile.Lfix = Lmin
                    PT.MyPile.MyPile.Lfree = LT - Lmin
                    ' Only internal piles set their side reduction for this stage to 1.0; the
                    ' entries for other piles keep their previous value.
                    PaxlSide(i).Pred(MyN) = 1.0
                Else
                    Dim PT As FootingPile = FT.Piles(i)
                    Dim Li As Double = PT.MyPile.MyPile.GetLength()
                    Dim minL As Double = Math.Min(minL, Li)
                    ' A pile outside the offset is fixed over all but 0.1 of its length; a 30.0
                    ' pile gets Lfix 29.9 and Lfree 0.1.
                    PT.MyPile.MyPile.Lfix = Li - 0.1
                    PT.MyPile.MyPile.Lfree = 0.1
                End If
            Next

        End Sub


        ''' <summary>
        ''' Element 0 is skipped because the loop starts at index 1. Su and kReese are flagged only
        ''' when exactly zero, while e50 and Krm are flagged when zero or negative. Type 1 is
        ''' checked for Su and e50, type 5 for Krm, and every other type for kReese. An empty list
        ''' means no message was raised.
        ''' </summary>
        Public Shared Function ConsistencyChecks(ByRef MySoils As List(Of Soil)) As List(Of String)
            Dim MYOUT As New List(Of String)
            For i = 1 To MySoils.Count - 1
                Select Case MySoils(i).SoilType
                    Case 1
                        If MySoils(i).Su = 0 Then
                            MYOUT.Add("Soil type: " & MySoils(i).Name & ", " & "has undrained shear strength zero. Value must be greater than zero.")
                        End If
                        If MySoils(i).e50 <= 0 Then
                            MYOUT.Add("Soil type: " & MySoils(i).Name & ", " & "has e50 strain= zero. Value must be greater than zero, typical values 0.02 to 0.005.")
                        End If
                    Case 5
                        If MySoils(i).Krm <= 0 Then
                            MYOUT.Add("Rock type: " & MySoils(i).Name & ", " & "has kRm= zero. Value must be greater than zero, typical value 0.0005.")
                        End If
                    Case Else
                        If MySoils(i).kReese = 0 Then
                            MYOUT.Add("Soil type: " & MySoils(i).Name & ", " & "has lateral analysis Ksub=0. Value must be greater than 0, typical values 20 to 120 pci.")
                        End If
                End Select

            Next
            ConsistencyChecks = MYOUT
        End Function
        ''' <summary>
        ''' Returns one axial spring per segment between consecutive stress points. A Z upper bound
        ''' of 4 means 5 points and springs Kaxial(0..3). A zero-length segment leaves its spring at
        ''' 0.
        ''' </summary>
        Public Function SetStructuralKsprings(ByRef HRES As HelicalPileResults, ByRef MyN As Integer, ByRef HP As Helical_Pile, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double()
            Dim i As Integer = -1
            Dim d As Double
            Dim NdxPoint As Integer = 1
            Dim Kaxial(HRES.StressPoints(MyN).Z.GetUpperBound(0) - 1) As Double
            For j = 1 To HRES.StressPoints(MyN).Z.GetUpperBound(0)
                i = i + 1
                ' This is the 3D segment length; points (0,0,0) and (0,0,-2) give d = 2.
                d = Math.Sqrt((HRES.StressPoints(MyN).X(j) - HRES.StressPoints(MyN).X(j - 1)) ^ 2.0 + (HRES.StressPoints(MyN).Y(j) - HRES.StressPoints(MyN).Y(j - 1)) ^ 2.0 + (HRES.StressPoints(MyN).Z(j) - HRES.StressPoints(MyN).Z(j - 1)) ^ 2.0)
                If d > 0 Then
                    ' StressPointDistanceFromPileStart runs for point j-1 before that point's Lid,
                    ' NHsectionID and percentageL are read.
                    StressPointDistanceFromPileStart(HP, HRES.StressPoints(MyN), j - 1)
                    If HP.Li(HRES.StressPoints(MyN).Lid(j - 1)).IsTampered = True Then
                        ' On a tapered segment the spring is scaled by the section's diameter at
                        ' percentageL over its nominal diameter, so 0.3 over 0.4 gives 0.75.
                        ' NdxPoint stays 1 for every call.
                        Dim myFact = NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(j - 1)).getD(HRES.StressPoints(MyN).percentageL(j - 1), HP.Li(HRES.StressPoints(MyN).Lid(j - 1)).PreviousSection, True) / NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(j - 1)).getD()
                        Kaxial(i) = Kaxial_NH(NonHelicalSections()(HRES.StressPoints(MyN).NHsectionID(j - 1)), P3, d, MyI, NdxPoint, True, myFact)
                    Else
                        Kaxial(i) = Kaxial_NH(NonHelicalSections()(HRES.StressPoints(MyN).NHsectionID(j - 1)), P3, d, MyI, NdxPoint, False, 1.0F)
                    End If
                End If
            Next
            SetStructuralKsprings = Kaxial
        End Function
        ''' <summary>
        ''' The wave list is rebuilt from scratch and the flow-direction array is sized
        ''' GetNumberOfStages()+1. Each stage appends exactly one WaveResult, active or not, so
        ''' RES.WaveResults(i) lines up with stage i. Wave pressures need a design method above 0
        ''' and wave loads not ignored. Flow pressures run for every active stage.
        ''' </summary>
        Public Sub CalculateWaveAndFlowPressuresForAllStagesSingleFooting(ByRef DS As DesignSection, ByRef F As Footing, ByRef RES As PileCapResults, ByRef P3 As Project3D_Deep, ByVal IgnorePiles As Boolean)
            RES.WaveResults.Clear()
            F.FlowDirectionCalcRAD = New Double(DS.GetNumberOfStages()) {}
            Dim bEnd As Integer = DS.GetNumberOfStages()
            For iStage = 0 To bEnd
                Dim rWave As New WaveResult
                If F.IsActive(iStage) Then
                    Dim flangle As Double = 0.0
                    F.FlowDirectionCalcRAD(iStage) = WaveAnalysisSettings.GetFlowDirection(DS.Stages(iStage))
                    If DS.Stages(iStage).WaveSettings.DesignMethod > 0 Then
                        Dim HaveModePFromWaves As Boolean = False
                        Dim TempCode As New General_SoilCode
                        DS.Return_TempUserCode(iStage, TempCode)
                        Dim ModifyCpreLoadCapEstimate As Double = 1.0
                        Dim IsCapEstimate As Boolean = False
                        Dim FlB As Integer = DS.Stages(iStage).WaveSettings.Side
                        ' Side 2 turns the loading angle to π, and that angle is passed to both
                        ' the pile and the flow calculations.
                        If FlB = 2 Then flangle = Math.PI
                        If DS.Stages(iStage).HelicalSettings.LateralAssume.IgnoreWaveLoads = False Then
                            ' RES.MyXML is reset to the stage count when it is missing or empty,
                            ' so that RES.MyXML(iStage) can be indexed on the next line.
                            If RES.MyXML Is Nothing Then
                                RES.Reset(DS.GetNumberOfStages())
                            ElseIf RES.MyXML.Count = 0 Then
                                RES.Reset(DS.GetNumberOfStages())
                            End If
                            DS.Stages(iStage).WaveSettings.CalculateWavePressures(iStage, DS, F, RES.MyXML(iStage), rWave, HaveModePFromWaves, TempCode, IsCapEstimate, ModifyCpreLoadCapEstimate)
                            Dim zLower As Double = F.z
                            ' Wave results reach the piles only when IgnorePiles is False; the
                            ' footing side walls get wave loads either way.
                            If IgnorePiles = False Then
                                For Each PL As FootingPile In F.Piles
                                    PassWaveResultsToHelicalPileResultsStopAtVerticalStressGreaterThanZero(iStage, PL.MyPile.MyRes, rWave, flangle, True, zLower)
                                Next
                            End If
                            DeepCalculatorSimple.WaveCalculationsFootingSideWalls(iStage, F, DS, P3, TempCode, IsCapEstimate, ModifyCpreLoadCapEstimate)
                        End If
                    End If
                    CalculateFlowPressuresPileCapAllPiles(P3, iStage, DS, F, flangle, IgnorePiles)
                End If
                ' The add sits outside the IsActive test so that list indices keep matching stage
                ' numbers.
                RES.WaveResults.Add(rWave)
            Next

        End Sub
        ''' <summary>
        ''' Discards any previous cap mesh results and puts in one empty PileCapMeshResults for each
        ''' stage index 0..N. Indx plays no part in the result.
        ''' </summary>
        Public Shared Sub PassCapResultsFrom3DFEM(ByRef F As Footing, ByRef DS As DesignSection, ByRef Indx As Integer)
            F.CapMeshResults.Clear()
            For i = 0 To DS.GetNumberOfStages()
                Dim rRES As New PileCapMeshResults
                F.CapMeshResults.Add(rRES)
            Next

        End Sub
        ''' <summary>
        ''' Starts at point 1, so point 0 is never checked. Points with a radial curve and a
        ''' geosynthetic found by tag feed the checks. Fradial comes from ReturnYatP on the FRADIAL
        ''' curve with Paxial as input. The check ratio is Fradial over the strength times Rfactor;
        ''' a strength of 20 with Rfactor 0.5 gives 10, and Fradial 4 gives 0.4. Pall and Pult keep
        ''' the minimum over points, starting from 1e8.
        ''' </summary>
        Public Sub SetStoneColumnChecks(ByRef STRP As StressPoint, ByRef P3 As Project3D_Deep, ByRef ST As Stage, ByRef MyN As Integer, ByRef RES As HelicalPileResults)
            Dim mySTR As Integer = 0
            Dim PallSTR As Double = 100000000.0
            Dim PultSTR As Double = 100000000.0
            Dim HasSTR As Boolean = False
            Dim MyMaxSTR As Double = 0

            For j = 1 To STRP.Z.GetUpperBound(0)
                If STRP.FRADIAL(j).P IsNot Nothing Then
                    STRP.PYpileRES(j).Fradial = ReturnYatP(STRP.FRADIAL(j), STRP.PYpileRES(j).Paxial)
                    Dim SCol As StoneColumn = P3.StoneColumnSections(STRP.NHsectionID(j))
                    mySTR = SCol.GeosyntheticStrengthMode
                    Dim GTX As Geotextile = Geotextile.ReturnFromTag(SCol.GeosyntheticTag, P3.GeoTextiles)
                    If GTX IsNot Nothing Then
                        Dim GeosyntheticStrength As Double = GTX.ReturnStrength(mySTR)
                        HasSTR = True
                        Dim Rfactor As Double = ST.GeoTextileFS.ReturnRfactor()
                        ' PatY is taken before the strength is reduced, so PultSTR comes from the
                        ' full strength while PallSTR and Pcap come from the reduced one.
                        Dim PatY As Double = ReturnPatY(STRP.FRADIAL(j), GeosyntheticStrength)
                        GeosyntheticStrength = GeosyntheticStrength * Rfactor
                        STRP.PYpileRES(j).StressCheckP = STRP.PYpileRES(j).Fradial / GeosyntheticStrength
                        Dim MyPatY As Double = ReturnPatY(STRP.FRADIAL(j), GeosyntheticStrength)
                        STRP.PYpileRES(j).Pcap = MyPatY
                        PallSTR = Math.Min(PallSTR, MyPatY)
                        PultSTR = Math.Min(PultSTR, PatY)
                        MyMaxSTR = Math.Max(MyMaxSTR, STRP.PYpileRES(j).StressCheckP)
                    End If
                End If
            Next
            ' Results are written only when at least one point had a geosynthetic; otherwise this
            ' stage's values stay untouched.
            If HasSTR Then
                RES.PallSTR(MyN) = PallSTR
                RES.PultSTR(MyN) = PultSTR
                ' Stages with a geosynthetic get fixed tension values of 0.0 allowable and 0.1
                ' ultimate.
                RES.PallTension(MyN) = 0.0
                RES.PultGEOtension(MyN) = 0.1
                RES.StressCheckSTR(MyN) = MyMaxSTR
                RES.StressCheckMax = Math.Max(RES.StressCheckMax, MyMaxSTR)
                ' Math.Max returns NaN when either argument is NaN, so a NaN running maximum is
                ' replaced by this stage's value rather than kept.
                If Double.IsNaN(RES.StressCheckMaxSTR) = False Then
                    RES.StressCheckMaxSTR = Math.Max(RES.StressCheckMaxSTR, MyMaxSTR)
                Else
                    RES.StressCheckMaxSTR = MyMaxSTR
                End If
            End If
        End Sub
        ''' <summary>
        ''' Runs the stone-column checks for each active stage, passing the stage index as MyN so
        ''' the per-stage arrays in RES fill by stage. It uses the module-level Project3D.
        ''' </summary>
        Public Sub CalculateStoneColumnStressChecks(ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef RES As HelicalPileResults)
            Dim bEnd As Integer = DS.GetNumberOfStages()
            For iStage = 0 To bEnd
                If SP.IsActive(iStage) Then
                    Call SetStoneColumnChecks(RES.StressPoints(iStage), Project3D, DS.Stages(iStage), iStage, RES)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Two passes that run in a fixed order. The first replaces tf_shaft at each point with
        ''' positive effective stress, positive depth below the surface at the pile's X and a
        ''' positive N10. The same value is copied into the torque and cylinder friction. The second
        ''' pass then zeroes bearing and all friction terms within Lfree of the pile start, so it
        ''' overrides any DCP value there.
        ''' </summary>
        Public Sub SetStressPointDesignShearTRM_DIP(ByRef MyN As Integer, ByRef STRP As StressPoint, ByRef DS As DesignSection, ByRef HA As Helical_Analysis_Settings, ByRef tempECHO As String, ByRef HS As Helical_Anchor, ByRef MyXL As MyXML_Result, ByRef HP As Helical_Pile, ByRef SPT As DCP_Record)
            Dim MYi As Integer = MyN
            Dim MYX As Double = HP.X
            Dim Ysurface As Double = Y_SurfaceNoWalls(MYi, MYX, DS.Stages(MyN))
            MyXL.Add_SimpleText("TRM methods used for shaft resistance in conjunction with DCP test record")
            MyXL.Add_SimpleText("These will override previous calculations where an DCP N10 value can be obtained.")

            DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
            Dim bEnd As Integer = STRP.tf_shaft.GetUpperBound(0)
            Dim myMethod As New DCP_TRM_DuctileN10
            For j = 0 To bEnd
                If STRP.SVeff(j) > 0.0 Then
                    ' Depth is the surface minus the point's Z; a surface of 10 and Z of 7 give a
                    ' depth of 3, and points at or above the surface are skipped.
                    Dim MyD = Ysurface - STRP.Z(j)
                    If MyD > 0 Then
                        Dim Qn10 As Double = SPT.GetN10atDepth(MyD)
                        If Qn10 > 0 Then
                            STRP.tf_shaft(j) = myMethod.Returnfs(STRP.SL(j).SoilType, Qn10, DS.ProjectInfo, HA.CPT_fs_PercentToUpper, MyD, STRP.SVeff(j))
                            STRP.tf_shaftForTorque(j) = STRP.tf_shaft(j)
                            STRP.tf_cylinder(j) = STRP.tf_shaft(j)
                        End If
                    End If
                End If
            Next

            For j = 0 To bEnd
                ' With Lfree = 2, a point 1.5 from the pile start is zeroed and a point 2.5 away
                ' is kept.
                If StressPointDistanceFromPileStart(HP, STRP, j) < HP.Lfree Then
                    STRP.q(j) = 0.0
                    STRP.tf_shaft(j) = 0.0
                    STRP.tf_shaftForTorque(j) = 0.0
                    STRP.tf_cylinder(j) = 0.0
                    STRP.q(j) = 0
                End If
            Next
        End Sub

        ''' <summary>Returns the pile bearing factor Nq for the general type of the pile.</summary>
        ''' <remarks></remarks>
        Public Shared Function Nq_IS_2911_2010_FULL(ByRef SP As Helical_Pile, ByRef FR As Double, ByRef IsRAD As Boolean, ByRef MyXL As MyXML_Result) As Double
            ' Any GeneralType other than these three returns 0. IsRAD arrives as a Double, where
            ' True becomes -1 and False becomes 0, so True selects the degree conversion
            ' downstream. The driven and micro-pile branches pass the literal pile type 1.
            Select Case SP.GeneralType
                Case HelixPile.Type_HelicalPile_New.DrivenPile
                    Nq_IS_2911_2010_FULL = Nq_IS_2911_201(FR, IsRAD, (1), MyXL)
                Case HelixPile.Type_HelicalPile_New.DisplacementAugerScrew
                    Nq_IS_2911_2010_FULL = Nq_IS_2911_201(FR, IsRAD, SP.PileInstallMethod, MyXL)
                Case HelixPile.Type_HelicalPile_New.MicroPile
                    ' The micro-pile branch always passes -1, so FR is converted from radians
                    ' whatever IsRAD the caller gave.
                    Nq_IS_2911_2010_FULL = Nq_IS_2911_201(FR, -1, 1, MyXL)
            End Select
        End Function

        ''' <summary>Returns the pile bearing factor Nq,
        ''' pass IsRAD as zero if passing FR in degrees.</summary>
        ''' <remarks></remarks>
        Public Shared Function Nq_IS_2911_201(ByRef FR As Double, ByRef IsRAD As Double, ByRef MyPileType As Integer, ByRef MyXL As MyXML_Result) As Double
            Nq_IS_2911_201 = 0.0
            Dim FRdeg As Double = FR
            ' Any nonzero IsRAD, including -1 from a Boolean True, makes FR go through DEG before
            ' the curve is evaluated.
            If IsRAD <> 0.0 Then
                FRdeg = DEG(FRdeg)
            End If
            ' Only Type_Displacement.Driven uses the driven curve; every other pile type value
            ' falls through to the bored curve. The trace line is written only when MyXL is given.
            Select Case MyPileType
                Case HelixPile.Type_Displacement.Driven
                    Nq_IS_2911_201 = IS2911_GetNqDrivenPilesPiecewise(FRdeg)
                    If MyXL Is Nothing = False Then
                        MyXL.Add_SimpleEqual("N", "q", Math.Round(Nq_IS_2911_201, 3), " Fig. 1 Appendix C, IS 2911-1-1")
                    End If
                Case Else
                    Nq_IS_2911_201 = IS2911_GetNqBoredPilesPiecewise(FRdeg)
                    If MyXL Is Nothing = False Then
                        MyXL.Add_SimpleEqual("N", "q", Math.Round(Nq_IS_2911_201, 3), " Fig. 1 Appendix B, IS 2911-1-2")
                    End If
            End Select
        End Function

        ''' <summary>Adhesion factor, c is cohesion in the project's units, converted to pounds per square foot (psf).</summary>
        ''' <remarks></remarks>
        Public Shared Function IS2911_GetAdhesionFactorCurve(ByVal c As Double, ByRef MyI As ProjectInformation) As Double
            ' Below 40 psf, including zero or negative cohesion, the factor is 1.0. From 40 psf
            ' the factor is 0.25 + 0.75·e^(−0.015c), rounded to 3 places. At 40 psf it is 0.662,
            ' and at 100 psf it is 0.25 + 0.75·0.2231 = 0.417. It approaches 0.25 as c grows.
            Dim cPSF As Double = c
            If MyI.UnitSystem <> Enum_UnitSystem.Imperial Then
                cPSF = cPSF * DetermineUnitConvertorCohesion(MyI.UnitSystem, Enum_UnitSystem.Imperial)
            End If
            If cPSF <= 0.0 Then
                IS2911_GetAdhesionFactorCurve = 1.0 'assume worst case scenario

            ElseIf cPSF < 40.0 Then ' For c < 40 psf, assume worst case scenario, α = 1
                IS2911_GetAdhesionFactorCurve = 1.0
            Else
                Dim alphaF As Double = (0.25 + 0.75 * Exp(-0.015 * cPSF))
                If alphaF < 0.25 Then alphaF = 0.25

                IS2911_GetAdhesionFactorCurve = Math.Round(alphaF, 3)

            End If

        End Function

        ''' <summary>Nq for driven piles, phiDegrees internal friction angle of soil, degrees.</summary>
        ''' <remarks></remarks>
        Public Shared Function IS2911_GetNqDrivenPiles(ByVal phiDegrees As Double) As Double
            ' Nq = φ·e^(A + Bφ + Cφ²), rounded to 2 places, and 0 for φ ≤ 0. At φ = 30: −1.45 +
            ' 2.85 + 0.108 = 1.508, e^1.508 = 4.518, so Nq ≈ 135.53.
            Dim phi As Double = phiDegrees
            If phi <= 0.0 Then
                Return 0.0
            End If
            Dim A As Double = -1.45
            Dim B As Double = 0.095
            Dim C As Double = 0.00012
            Dim fAtx As Double = A + B * phi + C * phi * phi
            Dim Nq As Double = phi * Exp(fAtx)
            IS2911_GetNqDrivenPiles = Math.Round(Nq, 2)

        End Function

        ''' <summary>Nq for bored piles, phiDegrees internal friction angle of soil, degrees.</summary>
        ''' <remarks></remarks>
        Public Shared Function IS2911_GetNqBoredPiles(ByVal phiDegrees As Double) As Double
            ' This is the same form as the driven fit with smaller constants. At φ = 30: −1.55 +
            ' 2.76 + 0.135 = 1.345, e^1.345 = 3.838, so Nq ≈ 115.15.
            Dim phi As Double = phiDegrees
            If phi <= 0.0 Then
                Return 0.0
            End If
            Dim A As Double = -1.55
            Dim B As Double = 0.092
            Dim C As Double = 0.00015
            Dim fAtx As Double = A + B * phi + C * phi * phi
            Dim Nq As Double = phi * Exp(fAtx)
            IS2911_GetNqBoredPiles = Math.Round(Nq, 2)

        End Function

        ''' <summary>Piecewise approximation to Fig. 1 in IS 2911-1-1 phiDegrees is the user input friction angle in degrees.</summary>
        ''' <remarks></remarks>
        Public Shared Function IS2911_GetNqDrivenPilesPiecewise(ByVal phiDegrees As Double) As Double
            ' There are three bands: φ ≤ 25, 25 < φ ≤ 35, and above 35. The result is not rounded.
            ' At φ = 30: 30·0.085·e^2.25 = 2.55·9.488 ≈ 24.19. The bands do not join; φ = 25 gives
            ' about 8.31, while a value just above 25 gives about 12.23.
            Dim phi As Double = phiDegrees
            If phi <= 0.0 Then
                Return 0.0
            ElseIf phi <= 25 Then
                Return phi * (0.02 + 0.001 * phi) * Exp(0.08 * phi)
            ElseIf phi <= 35 Then
                Return phi * (0.025 + 0.002 * phi) * Exp(0.075 * phi)
            Else
                Return phi * (0.035 + 0.003 * phi) * Exp(0.07 * phi)
            End If
        End Function

        ''' <summary>Piecewise approximation to Fig. 1 in IS 2911-1-2 phiDegrees is the user input friction angle in degrees.</summary>
        ''' <remarks></remarks>
        Public Shared Function IS2911_GetNqBoredPilesPiecewise(ByVal phiDegrees As Double) As Double
            ' This uses the same banding as the driven piecewise fit, unrounded. At φ = 30:
            ' 30·(0.02 + 0.045)·e^2.19 = 1.95·8.935 ≈ 17.42.
            Dim phi As Double = phiDegrees
            If phi <= 0.0 Then
                Return 0.0
            ElseIf phi <= 25.0 Then
                Return phi * (0.016 + 0.0008 * phi) * Exp(0.078 * phi)
            ElseIf phi <= 35.0 Then
                Return phi * (0.02 + 0.0015 * phi) * Exp(0.073 * phi)
            Else
                Return phi * (0.028 + 0.0024 * phi) * Exp(0.068 * phi)
            End If
        End Function
        ''' <summary>
        ''' Uses the last Li entry, the tip section, so HP.Li must hold at least one entry. It
        ''' returns False when the scaled soil bearing area is zero or negative. Otherwise a
        ''' circular section qualifies only when its first steel member is a closed-end, open-end or
        ''' user circular pipe. Any structural rectangular section qualifies, and all other section
        ''' types do not.
        ''' </summary>
        Public Function PileCanBePlugged(ByRef HP As Helical_Pile) As Boolean
            Dim NhIndex As Integer = HP.Li(HP.Li.Count - 1).NonHelicalIndex
            Dim Ab1 As Double = NonHelicalSections(NhIndex).getAbearing(HP.PileTipIsPlugged()) * GeneralInfo.ConvDX ^ 2.0
            Dim Ab As Double = NonHelicalSections(NhIndex).getAbearingSoil(True) * GeneralInfo.ConvDX ^ 2.0
            If Ab <= 0.0 Then
                PileCanBePlugged = False
                Exit Function
            End If
            Dim MyC As ConcreteSection = NonHelicalSections(NhIndex).GetConcreteSection
            If MyC.Type = eConcreteSectionType.CircularPolygon Then
                If MyC.SteelBMS.Count = 0 Then
                    PileCanBePlugged = False
                Else
                    Select Case MyC.SteelBMS(0).BM.Type
                        Case eSteelBoreTypes.ClosedEndPipe, eSteelBoreTypes.UserDefinedCircular, eSteelBoreTypes.openEndPipe
                            PileCanBePlugged = True
                        Case Else
                            PileCanBePlugged = False
                    End Select
                End If
            ElseIf MyC.Type = eConcreteSectionType.StructuralRectangular Then
                PileCanBePlugged = True
            Else
                PileCanBePlugged = False
            End If

        End Function

    End Class

End Module
