' Turns a pile's computed load–deflection curve into settlement-based capacities. Each acceptance
' criterion builds its own criterion curve, which is intersected with the pile response to give an
' ultimate load and deflection. A factor of safety then turns that into an allowable load and its
' deflection. Results for stage MyN go into HRES.PYcriteria(MyN), whose per-criterion arrays share
' the index of the acceptance array. The stone column routine runs these steps in order: nonlinear
' analysis, trimming to the maximum settlement, acceptance tests, and optionally choosing the
' governing criterion, whose PallGEO the stress-ratio routines read later.
Imports System.Collections.Generic
Imports System.Linq

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Cuts the curve at deflection valmax. When Find_VALatX reports a hit with load VAL at
        ''' index IND, both arrays shrink to IND + 2 points and the last point becomes (valmax,
        ''' VAL). If nothing is found, or IND is already the final index, the curve is left as it
        ''' was. For example, deflections 0, 5, 10, 20 with IND returned as 2 and valmax 12 become
        ''' 0, 5, 10, 12.
        ''' </summary>
        Public Shared Sub SettlementPYtrim(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef valmax As Double)

            Dim VAL As Double
            Dim IND As Integer
            If Mod_Math.Find_VALatX(PY.y, PY.P, valmax, VAL, IND) = True Then
                If IND < PY.y.GetUpperBound(0) Then
                    ' y and P are resized together so they keep equal lengths, and Preserve keeps
                    ' points 0 to IND.
                    ReDim Preserve PY.y(IND + 1)
                    ReDim Preserve PY.P(IND + 1)
                    PY.y(IND + 1) = valmax
                    PY.P(IND + 1) = VAL
                End If
            End If

        End Sub

        ''' <summary>
        ''' Performs the same trim as SettlementPYtrim, step for step, on the curve passed in.
        ''' </summary>
        Public Shared Sub SettlementPYtrimTension(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef valmax As Double)

            Dim VAL As Double
            Dim IND As Integer
            If Mod_Math.Find_VALatX(PY.y, PY.P, valmax, VAL, IND) = True Then
                If IND < PY.y.GetUpperBound(0) Then
                    ReDim Preserve PY.y(IND + 1)
                    ReDim Preserve PY.P(IND + 1)
                    PY.y(IND + 1) = valmax
                    PY.P(IND + 1) = VAL
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds one criterion curve per acceptance criterion for stage MyN. For criteria marked
        ''' as ultimate, it derives the ultimate and allowable loads. HasPult, Pult, yUlt, Pall and
        ''' yAll are written by criterion index but not resized here, so they must already hold as
        ''' many entries as PA.
        ''' </summary>
        Private Sub PerformAcceptanceTests(ByRef MyN As Integer, ByRef Pult As Double, ByRef H As MOD_Helical.Helical_Anchor, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef PA() As MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance,
                               ByRef HS As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef DS As MOD_DesignSection.DesignSection, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, ByRef HP As MOD_Helical.Helical_Pile,
                               OptPerformTension As Boolean)

            Dim BC As Integer = PA.GetUpperBound(0)
            ' ReDim without Preserve discards criterion curves from an earlier run of this stage.
            ' An empty PA has upper bound -1, which leaves the array empty and skips the loop.
            ReDim HRES.PYcriteria(MyN).PY(BC)
            Dim F_all As Double

            If OptPerformTension = False Then
                'performing compression loading settlement analysis
                Dim b As Integer
                For b = 0 To BC
                    PA(b).SetPYgraphPYresponse(HRES.PYcriteria(MyN).PY(b), Pult, MyI, HP, H, HS, MyN, HRES)
                    If PA(b).IsUltimateCriterion = True Then
                        HRES.PYcriteria(MyN).HasPult(b) = UltimateLoadFromAcceptanceCriteria(HRES.PYresponse(MyN), PA(b), HRES.PYcriteria(MyN).PY(b), HRES.PYcriteria(MyN).yUlt(b), HRES.PYcriteria(MyN).Pult(b))
                        If HRES.PYcriteria(MyN).HasPult(b) = True Then
                            ' This call's return value is discarded; the divisor for the ultimate
                            ' load is the bearing factor from the next line.
                            Call DS.Return_FS_ShaftHelical(MyN, DS, HP.ShaftIsGrouted, HS)
                            F_all = DS.Return_FS_BearingHelical(MyN, DS, HS)
                            ' Example: Pult 200 with F_all 2.5 gives Pall 80, and yAll is then the
                            ' deflection at which the pile's own response curve carries 80.
                            HRES.PYcriteria(MyN).Pall(b) = HRES.PYcriteria(MyN).Pult(b) / F_all
                            HRES.PYcriteria(MyN).yAll(b) = ReturnYatP(HRES.PYresponse(MyN), HRES.PYcriteria(MyN).Pall(b))
                        End If
                    End If
                Next
            Else
                'performing suction loading settlement analysis
                Dim b As Integer
                For b = 0 To BC
                    PA(b).SetPYgraphPYresponse(HRES.PYcriteria(MyN).PY(b), Pult, MyI, HP, H, HS, MyN, HRES)
                    ' In the suction case the criterion deflections change sign before the
                    ' intersection, while loads keep their sign.
                    Mod_Math.Array_Multiply(HRES.PYcriteria(MyN).PY(b).y, -1)
                    If PA(b).IsUltimateCriterion = True Then
                        HRES.PYcriteria(MyN).HasPult(b) = UltimateLoadFromAcceptanceCriteria(HRES.PYresponse(MyN), PA(b), HRES.PYcriteria(MyN).PY(b), HRES.PYcriteria(MyN).yUlt(b), HRES.PYcriteria(MyN).Pult(b))
                        If HRES.PYcriteria(MyN).HasPult(b) = True Then
                            Call DS.Return_FS_ShaftHelical(MyN, DS, HP.ShaftIsGrouted, HS)
                            F_all = DS.Return_FS_BearingHelical(MyN, DS, HS)
                            HRES.PYcriteria(MyN).Pall(b) = HRES.PYcriteria(MyN).Pult(b) / F_all
                            HRES.PYcriteria(MyN).yAll(b) = ReturnYatP(HRES.PYresponse(MyN), HRES.PYcriteria(MyN).Pall(b))
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Same flow as PerformAcceptanceTests, with three differences. It skips everything when PA
        ''' is Nothing. It passes a load-sign factor to the curve builder. It may replace the
        ''' bearing factor with a ratio taken from the geotechnical code results.
        ''' </summary>
        Private Sub PerformAcceptanceTestsNH(ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Pult As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef PA() As MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance,
                               ByRef HS As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef DS As MOD_DesignSection.DesignSection, ByRef HP As MOD_Helical.Helical_Pile, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults,
                               Optional PerformTension As Boolean = False)

            If PA Is Nothing = False Then
                Dim BC As Integer = PA.GetUpperBound(0)
                ReDim HRES.PYcriteria(MyN).PY(BC)
                Dim F_all As Double
                Dim NormalF As Integer
                Dim b As Integer
                For b = 0 To BC
                    NormalF = 1
                    ' NormalF is -1 only when Fx(MyN) is negative, and +1 for compression or zero.
                    ' It depends only on MyN, so every criterion gets the same value.
                    If HRES.Fx(MyN) < 0 Then NormalF = -1
                    PA(b).SetPYgraphPYresponseNH(HRES.PYcriteria(MyN).PY(b), Pult, MyI, HP, HS, MyN, NormalF, HRES, P3)
                    If PerformTension = True Then
                        'negative plate orientation, so negative all values in the PY table
                        Mod_Math.Array_Multiply(HRES.PYcriteria(MyN).PY(b).y, -1)
                    End If
                    If PA(b).IsUltimateCriterion = True Then
                        HRES.PYcriteria(MyN).HasPult(b) = UltimateLoadFromAcceptanceCriteria(HRES.PYresponse(MyN), PA(b), HRES.PYcriteria(MyN).PY(b), HRES.PYcriteria(MyN).yUlt(b), HRES.PYcriteria(MyN).Pult(b))
                        If HRES.PYcriteria(MyN).HasPult(b) = True Then
                            Call DS.Return_FS_ShaftHelical(MyN, DS, HP.ShaftIsGrouted, HS)
                            F_all = DS.Return_FS_BearingHelical(MyN, DS, HS)
                            'check if using geotechnical limits
                            If DS.Stages(MyN).SoilCode_Use = True Or DS.Stages(MyN).UseMultipleCodes = True Then
                                If HRES.Fx(MyN) >= 0 Then
                                    If HRES.PallGEO(MyN) > 0 Then F_all = HRES.PultGEO(MyN) / HRES.PallGEO(MyN)
                                Else
                                    'performing tension analysis
                                    If Math.Abs(HRES.PallGEOtension(MyN)) > 0 Then F_all = Math.Abs(HRES.PultGEOtension(MyN) / HRES.PallGEOtension(MyN))
                                End If
                            End If
                            HRES.PYcriteria(MyN).Pall(b) = HRES.PYcriteria(MyN).Pult(b) / F_all
                            HRES.PYcriteria(MyN).yAll(b) = ReturnYatP(HRES.PYresponse(MyN), HRES.PYcriteria(MyN).Pall(b))
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns True and sets yVAL (deflection) and Pval (load) at the point where the criterion
        ''' meets the pile response. The slope m of the criterion's first segment drives both modes,
        ''' so PYcriteria needs two leading points with different deflections. For example, (y, P)
        ''' points (0, 0) and (10, 50) give m = 5.
        ''' </summary>
        Private Function UltimateLoadFromAcceptanceCriteria(ByRef PYpile As MOD_HelicalPileResults.PYresponse, ByRef PC As MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance, ByRef PYcriteria As MOD_HelicalPileResults.PYresponse,
                                                               ByRef yVAL As Double, ByRef Pval As Double) As Boolean

            Dim m As Double = (PYcriteria.P(1) - PYcriteria.P(0)) / (PYcriteria.y(1) - PYcriteria.y(0))
            Dim x As Double
            Dim y As Double
            Dim FND As Boolean
            Dim YR As Double
            Dim XR As Double
            If PC.DefineFromSlope = False Then
                'the PC response is to be defined by the acceptance criteria
                'defined by deflection (y) and load (P)
                If Find_Line_SurfaceIntersection(PYcriteria.y(0), PYcriteria.P(0), m, x, y, PYpile.y, PYpile.P, True) = True Then
                    FND = True
                    Pval = y
                    yVAL = x
                End If
            Else
                'the PC response is to be defined by the acceptance criteria
                'defined by a slope
                'find the ultimate load meeting the slope criteria
                Dim ClayPtUse As Double
                Dim sloUse As Double
                ' ClayPtUse is fixed at 1, so sloUse always equals PC.mSlope.
                ClayPtUse = 1
                sloUse = PC.mSlope * ClayPtUse
                ' A non-negative m is handled as compression. A negative m is handled by mirroring
                ' the pile curve and restoring signs afterwards.
                If m >= 0 Then
                    'positive pileload
                    'find the intersection with the pile pyresponse curve
                    Call PC.FindPYatSlope(PYpile, sloUse, YR, XR)
                    ' In this mode x is load and y is deflection. The criterion ray through the
                    ' origin has slope 1/m. It is intersected with the line of slope mSlope
                    ' through the point (XR, YR) returned by FindPYatSlope. Example: m 5 gives y =
                    ' 0.2x; with XR 100, YR 30 and mSlope 0.5, the lines meet at x ≈ 66.7, y ≈
                    ' 13.3.
                    Call LinesInfiniteIntersect(0, 0, 1 / m, False, XR, YR, PC.mSlope, x, y)
                    ' If the intersection load reaches XR, the ray is rebuilt from the
                    ' first-segment stiffness of the pile curve and intersected again. That new
                    ' point overwrites criterion point 1.
                    If x >= XR Then
                        'the point is beyond the capacity of the pile
                        'user the full pile capacity
                        m = (PYpile.P(1) - PYpile.P(0)) / (PYpile.y(1) - PYpile.y(0))
                        Call LinesInfiniteIntersect(0, 0, 1 / m, False, XR, YR, PC.mSlope, x, y)
                        PYcriteria.P(1) = x
                        PYcriteria.y(1) = y
                    End If
                    Pval = x
                    yVAL = y
                    ' The criterion curve ends with exactly four points: index 2 is the ultimate
                    ' point and index 3 is (XR, YR). Any points past index 3 are dropped, and FND
                    ' is True in this mode whatever the geometry gave.
                    ReDim Preserve PYcriteria.P(3)
                    ReDim Preserve PYcriteria.y(3)
                    PYcriteria.P(2) = Pval
                    PYcriteria.y(2) = yVAL
                    PYcriteria.P(3) = XR
                    PYcriteria.y(3) = YR
                    FND = True
                Else
                    'minus pileload
                    'find the intersection with the pile pyresponse curve
                    m *= -1
                    Dim PYpileNEGATIVE As New MOD_HelicalPileResults.PYresponse
                    MOD_HelicalPileResults.CopyPYresponse(PYpile, PYpileNEGATIVE)
                    Mod_Math.Array_Multiply(PYpileNEGATIVE.y, -1)
                    Call PC.FindPYatSlope(PYpileNEGATIVE, sloUse, YR, XR)
                    Call LinesInfiniteIntersect(0, 0, 1 / m, False, XR, YR,
                    PC.mSlope, x, y)
                    If x >= XR Then
                        'the point is beyond the capacity of the pile
                        'user the full pile capacity
                        m = (PYpileNEGATIVE.P(1) - PYpile.P(0)) / (PYpileNEGATIVE.y(1) - PYpileNEGATIVE.y(0))
                        Call LinesInfiniteIntersect(0, 0, 1 / m, False, XR, YR, PC.mSlope, x, y)
                        PYcriteria.P(1) = x
                        PYcriteria.y(1) = -y
                    End If
                    Pval = x
                    yVAL = -y
                    ReDim Preserve PYcriteria.P(3)
                    ReDim Preserve PYcriteria.y(3)
                    PYcriteria.P(2) = Pval
                    PYcriteria.y(2) = yVAL
                    PYcriteria.P(3) = XR
                    PYcriteria.y(3) = -YR
                    FND = True
                End If
            End If

            Return FND

        End Function

        ''' <summary>
        ''' From criteria that are ultimate, active and produced an ultimate load, picks the one
        ''' with the smallest Pall and copies its four values into the stage's GEO fields.
        ''' Beforehand PallGEO and PultGEO are set to -1 and the deflections to 0, meaning "none
        ''' found". The stress-ratio routines skip any stage whose PallGEO is not positive.
        ''' </summary>
        Private Sub SetDesignLoads_PYresponseList(ByRef MyN As Integer, ByRef PA() As MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults)

            'Set for Listing (mHRES.PY best fit function)
            HRES.PYcriteria(MyN).PallGEO = -1
            HRES.PYcriteria(MyN).PultGEO = -1
            HRES.PYcriteria(MyN).yALLGEO = 0
            HRES.PYcriteria(MyN).yUltGEO = 0
            Dim FND As Boolean
            Dim c As Integer
            For c = 0 To PA.GetUpperBound(0)
                If PA(c).IsUltimateCriterion = True Then
                    If HRES.PYcriteria(MyN).HasPult(c) = True And PA(c).IsActive = True And PA(c).IsUltimateCriterion = True Then
                        ' FND marks that the first qualifying criterion is stored. Later ones
                        ' replace it only with a strictly smaller Pall, so ties keep the earlier
                        ' one; allowable loads 90, 70, 70 select the second.
                        If FND = False Then
                            HRES.PYcriteria(MyN).PallGEO = HRES.PYcriteria(MyN).Pall(c)
                            HRES.PYcriteria(MyN).PultGEO = HRES.PYcriteria(MyN).Pult(c)
                            HRES.PYcriteria(MyN).yALLGEO = HRES.PYcriteria(MyN).yAll(c)
                            HRES.PYcriteria(MyN).yUltGEO = HRES.PYcriteria(MyN).yUlt(c)
                            FND = True
                        Else
                            If HRES.PYcriteria(MyN).Pall(c) < HRES.PYcriteria(MyN).PallGEO Then
                                HRES.PYcriteria(MyN).PallGEO = HRES.PYcriteria(MyN).Pall(c)
                                HRES.PYcriteria(MyN).PultGEO = HRES.PYcriteria(MyN).Pult(c)
                                HRES.PYcriteria(MyN).yALLGEO = HRES.PYcriteria(MyN).yAll(c)
                                HRES.PYcriteria(MyN).yUltGEO = HRES.PYcriteria(MyN).yUlt(c)
                            End If
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' For each stage with positive PallGEO, compression load divided by PallGEO gives a
        ''' utilisation ratio. That ratio can only raise the three stress checks, never lower them.
        ''' Example: load 150 on PallGEO 100 gives 1.5, but a StressCheck already at 1.8 stays 1.8.
        ''' </summary>
        Public Sub SetStressRatios_PYresponseList(ByRef DS As MOD_DesignSection.DesignSection, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyAxLoads As MOD_LoadGroup.LoadGroup)

            If HRES.PYcriteria Is Nothing = False Then
                Dim a As Integer
                Dim b As Double
                For a = 0 To HRES.PYcriteria.GetUpperBound(0)
                    If HRES.PYcriteria(a).PallGEO > 0 Then
                        ' Clamping the load at 0 turns tension loads into a ratio of 0 instead of
                        ' a negative one.
                        b = System.Math.Max(MyAxLoads.TotalLoadZcomp(a), 0) / HRES.PYcriteria(a).PallGEO
                        HRES.StressCheckGEOcomp(a) = System.Math.Max(HRES.StressCheckGEOcomp(a), b)
                        HRES.StressCheckGEO(a) = System.Math.Max(HRES.StressCheckGEO(a), b)
                        HRES.StressCheck(a) = Math.Max(HRES.StressCheck(a), b)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns True when at least one stage has positive PallGEO and a positive compression
        ''' load, and sets VAL_PallGEO to the smallest PallGEO among those stages. b is never
        ''' assigned and stays 0, so the test is simply "ratio above zero". Example: loaded stages
        ''' with PallGEO 120 and 80 give 80. With no such stage the result is False.
        ''' </summary>
        Public Function PYresponseList_CriticalPallGEO(ByRef DS As MOD_DesignSection.DesignSection, ByRef VAL_PallGEO As Double, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyAxLoads As MOD_LoadGroup.LoadGroup) As Boolean

            Dim b As Double
            If HRES.PYcriteria Is Nothing = False Then
                ' Large start value for the running minimum; it stays there when no stage
                ' qualifies. When PYcriteria is Nothing, VAL_PallGEO is left untouched.
                VAL_PallGEO = 10000000000.0
                Dim a As Integer
                For a = 0 To HRES.PYcriteria.GetUpperBound(0)
                    If HRES.PYcriteria(a).PallGEO > 0 Then
                        If System.Math.Max(MyAxLoads.TotalLoadZcomp(a), 0) / HRES.PYcriteria(a).PallGEO > b Then
                            VAL_PallGEO = Math.Min(VAL_PallGEO, HRES.PYcriteria(a).PallGEO)
                            PYresponseList_CriticalPallGEO = True
                        End If
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Runs the settlement check for one stage. The plate ultimate load is picked by direction,
        ''' and the nonlinear analysis comes first because the trim and the Pult cap that follow
        ''' both read HRES.PYresponse(MyN). The cap uses the last load of the already-trimmed curve.
        ''' </summary>
        Public Sub PerformSettlementAnalysisStoneColumn(ByRef MyN As Integer, ByRef DS1 As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                    ByRef MySoils As System.Collections.Generic.List(Of MODsoils.Soil), ByVal optPerformTension As Boolean, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults,
                    ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef HP As MOD_Helical.Helical_Pile, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim VAL_PUlt As Double
            If optPerformTension = True Then
                'STEP B1 O2) DETERMINE THE INDIVIDUAL BEARING PLATE TENSION LOADS
                'STEP B2 O2) DETERMINE THE INDIVIDUAL BEARING PLATE COMPRESSION LOADS
                'defines the ultimate resistance of an individual plate
                VAL_PUlt = HRES.FXindividualPlateTension_ULT(MyN)
            Else
                VAL_PUlt = HRES.FXindividualPlate_ULT(MyN)
            End If
            Call PerformSettlementAnalysis_NonLinearPileSection(MyN, DS1, tempUserCode, MyB, MySoils, optPerformTension, HP, HA, HRES)
            'Trim the PY curve
            Call SettlementPYtrim(HRES.PYresponse(MyN), DS1.ProjectInfo, HA.Settlement_Ymax)
            'reset PULT and if this changes, the place in the subroutine calling perform
            'tension analysis needs to adjust the "factor of safety" value
            VAL_PUlt = System.Math.Min(VAL_PUlt, 1.25 * HRES.PYresponse(MyN).P(HRES.PYresponse(MyN).P.GetUpperBound(0)))
            ' Just above, VAL_PUlt was capped at 1.25 times the last load of the trimmed curve:
            ' plate ultimate 120 with last load 80 gives 100. The tension flag passed here is
            ' always False, so criterion deflections are not negated inside. The load sign reaches
            ' the curve builder only through Fx(MyN).
            Call PerformAcceptanceTestsNH(MyN, P3, VAL_PUlt, DS1.ProjectInfo, MOD_Helical.PileSettlementCriteria, HA, DS1, HP, HRES, False)
            'If Settlement Analysis is to be used to define the
            'design capacity, then set for reporting
            If HA.DefineCapFromSettlement = True Then
                ' The stage's GEO fields are reselected only when settlement defines capacity.
                Call SetDesignLoads_PYresponseList(MyN, MOD_Helical.PileSettlementCriteria, HRES)
            End If

        End Sub

        ''' <summary>
        ''' Builds one weight value per pile segment in HP.Li order, so WEIGHT(k) pairs with
        ''' HP.Li(k). These values are then integrated over the stress points of stage MyN. Concrete
        ''' and rebar material indexes below 0 are raised to 0 before GetWeight is called.
        ''' </summary>
        Public Shared Function PileWeight_NH(ByRef MyN As Integer, ByRef LoadType As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim WEIGHT As New List(Of Double)
            Dim q As Integer
            Dim C As Integer = HP.Li.Count
            Dim C1 As MOD_ConcreteSections.ConcreteSection
            For q = 1 To C
                C1 = MOD_3D_Project.NonHelicalSections(HP.Li(q - 1).NonHelicalIndex).getConcreteSection
                C1.ConcMatIndex = System.Math.Max(C1.ConcMatIndex, 0)
                C1.RebarMatIndex = System.Math.Max(C1.RebarMatIndex, 0)
                WEIGHT.Add(C1.GetWeight(MyI, P3.Concrete, P3.Timber, P3.Steel, P3.RebarSteel))
            Next
            Dim MyXML As MOD_XmlResults.MyXML_Result = Nothing
            PileWeight_NH = CalculatePileWeightOnStressPoints(HRES.StressPoints(MyN), WEIGHT, LoadType, MyI, MyXML,
                P3.Concrete, P3.Steel, P3.Timber, HP, P3)

        End Function

        ''' <summary>
        ''' Gives each stress point a weight from the first segment whose section matches its
        ''' NHsectionID, then sums them with the trapezoid rule. A point with no matching segment
        ''' keeps 0. So does a point on a tapered segment that is neither a helical plate nor a
        ''' concrete section. A single stress point gives a total of 0.
        ''' </summary>
        Public Shared Function CalculatePileWeightOnStressPoints(ByRef STRP As MOD_HelicalPileResults.StressPoint, capVal As List(Of Double), ByRef LoadType As Integer,
            ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MCONC() As MOD_Materials.StructuralMaterial,
                                                     ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MTIMB() As MOD_Materials.StructuralMaterial,
                                                     ByRef HP As MOD_Helical.Helical_Pile, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            CalculatePileWeightOnStressPoints = 0

            Dim PILEweight(STRP.X.GetUpperBound(0)) As Double
            Dim dx As Double
            For i As Integer = 1 To STRP.X.GetUpperBound(0) + 1
                'find the NON HELICAL
                Dim C As Integer = HP.Li.Count
                For j As Integer = 1 To C
                    If HP.Li(j - 1).NonHelicalIndex = STRP.NHsectionID(i - 1) Then
                        Dim M As New Integer
                        M = i - 1
                        ' d is the point's distance from the pile start minus the segment's Li,
                        ' divided by -dL. It selects where the bearing area is evaluated on a
                        ' tapered plate.
                        Dim d As Single = (StressPointDistanceFromStart(M, STRP) - HP.Li(j - 1).Li) / -HP.Li(j - 1).dL
                        If HP.Li(j - 1).IsTampered = True Then
                            'CHANGE THE BEARING AREA
                            If MOD_3D_Project.NonHelicalSections(HP.Li(j - 1).NonHelicalIndex).SectionType = MOD_3D_Project.Section3DTypes.HelicalPlate Then
                                'extract the properties associated with the helix plate
                                'note pass the values to function instead of CURRENT ELEMENT
                                'because the parameters may be a function of elevation
                                'this insures the properties at the location of the calculated NORMAL force
                                Dim aVAL As Double = MOD_3D_Project.NonHelicalSections(HP.Li(j - 1).NonHelicalIndex).getAbearing(HP.PileTipIsPlugged, 0, HP.Li(j - 1).PreviousSection, True)
                                Dim aCURRENT As Double = MOD_3D_Project.NonHelicalSections(HP.Li(j - 1).NonHelicalIndex).getAbearing(HP.PileTipIsPlugged, d, HP.Li(j - 1).PreviousSection, True)
                                ' Weight scales with the bearing-area ratio: a base of 10, with
                                ' area 2 at d = 0 and 3 at the point, gives 15.
                                PILEweight(i - 1) = capVal(j - 1) * aCURRENT / aVAL
                                Exit For
                            ElseIf MOD_3D_Project.NonHelicalSections(HP.Li(j - 1).NonHelicalIndex).SectionType = MOD_3D_Project.Section3DTypes.ConcreteSection Then
                                Dim CS As MOD_ConcreteSections.ConcreteSection = MOD_3D_Project.NonHelicalSections(HP.Li(j - 1).NonHelicalIndex).getConcreteSection
                                ' Tapered concrete sections use their own GetWeight result instead
                                ' of the capVal entry.
                                PILEweight(i - 1) = CS.GetWeight(MyI, MCONC, MTIMB, MSTL, P3.RebarSteel)
                            End If
                        Else
                            'NO CHANGE TO THE BEARING AREA
                            PILEweight(i - 1) = capVal(j - 1)
                        End If
                        Exit For
                    End If
                Next
            Next
            For w As Integer = 0 To STRP.X.GetUpperBound(0) - 1
                Dim j As Integer = w + 1
                dx = StressPointDistanceFromNodes(w, j, STRP)
                ' Trapezoid step: weights 2 and 4 over a spacing of 3 add 9.
                CalculatePileWeightOnStressPoints += (PILEweight(w) + PILEweight(w + 1)) / 2 * dx
            Next

        End Function

        ''' <summary>
        ''' Runs code-based structural capacity for every active stage of a helical pile. Stage j
        ''' writes into RES.MyXML(j).
        ''' </summary>
        Public Sub CalculateStructuralCapAllStages(ByRef SP As MOD_Helical.Helical_Pile, ByRef DS As MOD_DesignSection.DesignSection, ByRef H() As MOD_Helical.Helical_Anchor, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                                   ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings))

            Dim N As Integer = SP.IsActive.GetUpperBound(0)
            Dim j As Integer
            For j = 0 To N
                If SP.IsHelical = True Then
                    If SP.IsActive(j) = True Then
                        ' Stages beyond the end of HA reuse its last settings; with 3 entries,
                        ' stage 5 uses HA(2). HA must hold at least one entry.
                        Dim k As Integer = Math.Min(j, HA.Count - 1)
                        CalculateStructuralCapacityWithCodes(j, SP, DS, H, RES.MyXML(j), MyAxLoads, RES, HA(k))
                    End If
                End If
            Next

        End Sub

    End Class

End Module
