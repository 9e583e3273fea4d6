' Builds the result envelopes for a pile-cap footing and turns them into text tables.
' CalculatePileCapSummary walks every stage and every pile of a footing. It folds each pile's
' displacement, moment, shear and axial extremes into one summary per stage and one summary over
' all stages, then copies the cap slab's shell extremes into each stage entry. It ends by calling
' SetPileCapOverallAxialCapacity, which sums sine-weighted pile capacities and reactions per stage
' and keeps the governing values over active stages. The two Generate functions only format
' StageCapSummary into string grids, so its entries must already be filled.
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_LineLoading
Imports HelixPile.MOD_HelicalPileResults

Partial Module MOD_PileCapResults
    Partial Public Class PileCapResults
        ''' <summary>
        ''' Per-stage lateral results. Reset sizes this to nST+1 entries, indices 0 to nST.
        ''' </summary>
        Public RES() As LateralPileStagePYresults
        Public PileCapPileSummary As FootingPileSummary
        ''' <summary>
        ''' Envelope per stage, indexed like the footing's IsActive array. CalculatePileCapSummary
        ''' re-creates it on each run, so values from an earlier run are dropped.
        ''' </summary>
        Public StageCapSummary() As FootingPileSummary
        ''' <summary>
        ''' Governing group capacities and reactions over the active stages, filled by
        ''' SetPileCapOverallAxialCapacity through the footing's RES.
        ''' </summary>
        Public CapSummaryResults As New PileCapCriticalResults
        Public WaveResults As New List(Of WaveResult)
        Public MyXML As New List(Of MyXML_Result)
        ''' <summary>
        ''' Reset clears this list but does not refill it, so it stays empty until other code adds
        ''' loads.
        ''' </summary>
        Public WaveUpliftRunTime As New List(Of LinearLoad)

        ''' <summary>
        ''' Sizes the per-stage containers for stages 0 to nST. RES gets nST+1 slots, and
        ''' WaveResults and MyXML each receive nST+1 fresh entries, so with nST = 2 all three hold
        ''' three items. nST is passed ByRef but is not changed.
        ''' </summary>
        Sub Reset(ByRef nST As Integer)
            ReDim RES(nST)
            WaveResults.Clear()
            WaveUpliftRunTime.Clear()
            MyXML.Clear()
            ' The lists were cleared first, so their counts match RES exactly instead of growing
            ' with each call.
            For i = 0 To nST
                WaveResults.Add(New WaveResult)
                MyXML.Add(New MyXML_Result)
            Next
        End Sub
        ''' <summary>
        ''' For each pile, the pile's own Return routines report a pair of extremes through ByRef
        ''' arguments. The larger magnitude of the pair is folded into both the stage summary and
        ''' the overall summary with Math.Max, so signs are dropped. Every stage from F.IsActive is
        ''' processed, whether active or not. Because everything starts at zero, a stage with no
        ''' piles keeps zeros.
        ''' </summary>
        Sub CalculatePileCapSummary(ByRef F As MOD_Footings.Footing)
            ' The overall maxima start at zero, so they can only grow, and the magnitude-based
            ' ones always end non-negative.
            PileCapPileSummary.Vxmax = 0.0#
            PileCapPileSummary.Vymax = 0.0#
            PileCapPileSummary.Mxmax = 0.0#
            PileCapPileSummary.Mymax = 0.0#
            PileCapPileSummary.Mmax = 0.0#
            PileCapPileSummary.Dxmax = 0.0#
            PileCapPileSummary.Dymax = 0.0#
            PileCapPileSummary.Dzmax = 0.0#
            PileCapPileSummary.Dzmin = 0.0#
            PileCapPileSummary.Vmax = 0.0#
            PileCapPileSummary.Mmax = 0.0#
            PileCapPileSummary.Dmax = 0.0#
            PileCapPileSummary.Pmax = 0.0#
            PileCapPileSummary.Pmin = 0.0#
            PileCapPileSummary.MxMaxCap = 0.0#
            PileCapPileSummary.MyMaxCap = 0.0#

            Dim UB As Integer = F.IsActive.GetUpperBound(0)
            ' ReDim discards the previous stage entries, so each stage's running maxima and minima
            ' begin from default zeros.
            ReDim StageCapSummary(UB)
            For ns = 0 To UB
                For Each cP In F.Piles
                    Dim Mleft, Mright As Double
                    Dim Vleft, Vright As Double
                    Dim PL, PR As Double
                    Dim DxL, DxR As Double

                    ' DxL and DxR receive this pile's two extremes for the stage. For example,
                    ' -0.03 and 0.02 store 0.03.
                    cP.MyPile.ReturnMaxMinDX(ns, DxL, DxR,
                       cP.MyPile.MyRes.StressPoints(ns))
                    PileCapPileSummary.Dxmax = Math.Max(PileCapPileSummary.Dxmax, Math.Max(Math.Abs(DxL), Math.Abs(DxR)))
                    StageCapSummary(ns).Dxmax = Math.Max(StageCapSummary(ns).Dxmax, Math.Max(Math.Abs(DxL), Math.Abs(DxR)))

                    ' DxL and DxR are reused for the y direction, and this call overwrites their x
                    ' values.
                    cP.MyPile.ReturnMaxMinDy(ns, DxL, DxR,
                       cP.MyPile.MyRes.StressPoints(ns))
                    PileCapPileSummary.Dymax = Math.Max(PileCapPileSummary.Dymax, Math.Max(Math.Abs(DxL), Math.Abs(DxR)))
                    StageCapSummary(ns).Dymax = Math.Max(StageCapSummary(ns).Dymax, Math.Max(Math.Abs(DxL), Math.Abs(DxR)))

                    ' This routine is called here with False and again below with True. The False
                    ' result goes to Mxmax and the True result goes to MxMaxCap.
                    cP.MyPile.ReturnMaxMinMomentXXbase(ns, Mleft, Mright,
                       cP.MyPile.MyRes.StressPoints(ns), False)
                    PileCapPileSummary.Mxmax = Math.Max(PileCapPileSummary.Mxmax, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))
                    StageCapSummary(ns).Mxmax = Math.Max(StageCapSummary(ns).Mxmax, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))

                    Dim Mmax As Double
                    ' A single combined moment comes back here, and it is compared without
                    ' Math.Abs, unlike the paired values.
                    cP.MyPile.ReturnMaxMomentXXComb(ns, Mmax, cP.MyPile.MyRes.StressPoints(ns))
                    PileCapPileSummary.Mmax = Math.Max(PileCapPileSummary.Mmax, Mmax)
                    StageCapSummary(ns).Mmax = Math.Max(StageCapSummary(ns).Mmax, Mmax)

                    cP.MyPile.ReturnMaxMinMomentYY(ns, Mleft, Mright,
                       cP.MyPile.MyRes.StressPoints(ns), False)
                    PileCapPileSummary.Mymax = Math.Max(PileCapPileSummary.Mymax, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))
                    StageCapSummary(ns).Mymax = Math.Max(StageCapSummary(ns).Mymax, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))

                    ' Same routine as above with the flag set to True. The result is kept
                    ' separately as MxMaxCap.
                    cP.MyPile.ReturnMaxMinMomentXXbase(ns, Mleft, Mright,
                       cP.MyPile.MyRes.StressPoints(ns), True)
                    PileCapPileSummary.MxMaxCap = Math.Max(PileCapPileSummary.MxMaxCap, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))
                    StageCapSummary(ns).MxMaxCap = Math.Max(StageCapSummary(ns).MxMaxCap, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))

                    cP.MyPile.ReturnMaxMinMomentYY(ns, Mleft, Mright,
                       cP.MyPile.MyRes.StressPoints(ns), True)
                    PileCapPileSummary.MyMaxCap = Math.Max(PileCapPileSummary.MyMaxCap, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))
                    StageCapSummary(ns).MyMaxCap = Math.Max(StageCapSummary(ns).MyMaxCap, Math.Max(Math.Abs(Mleft), Math.Abs(Mright)))

                    cP.MyPile.ReturnMaxMinShear(ns, Vleft, Vright,
                       cP.MyPile.MyRes.StressPoints(ns), False)
                    PileCapPileSummary.Vxmax = Math.Max(PileCapPileSummary.Vxmax, Math.Max(Math.Abs(Vleft), Math.Abs(Vright)))
                    StageCapSummary(ns).Vxmax = Math.Max(StageCapSummary(ns).Vxmax, Math.Max(Math.Abs(Vleft), Math.Abs(Vright)))

                    cP.MyPile.ReturnMaxMinShearYY(ns, Vleft, Vright,
                       cP.MyPile.MyRes.StressPoints(ns))
                    PileCapPileSummary.Vymax = Math.Max(PileCapPileSummary.Vymax, Math.Max(Math.Abs(Vleft), Math.Abs(Vright)))
                    StageCapSummary(ns).Vymax = Math.Max(StageCapSummary(ns).Vymax, Math.Max(Math.Abs(Vleft), Math.Abs(Vright)))

                    ' PL and PR return the pair of axial extremes for this pile at this stage.
                    cP.MyPile.ReturnMaxMinP(ns, PL, PR,
                       cP.MyPile.MyRes.StressPoints(ns), False)
                    ' The overall Pmax uses magnitudes while the stage values keep their signs. PL
                    ' = -80 and PR = 30 give an overall 80, but a stage Pmax of 30 and a stage
                    ' Pmin of -80.
                    PileCapPileSummary.Pmax = Math.Max(PileCapPileSummary.Pmax, Math.Max(Math.Abs(PL), Math.Abs(PR)))
                    ' The stage Pmax and Pmin start at zero, so Pmax never falls below 0 and Pmin
                    ' never rises above 0. With PL = 20 and PR = 50, the stage shows Pmax 50 and
                    ' Pmin 0.
                    StageCapSummary(ns).Pmax = Math.Max(StageCapSummary(ns).Pmax, PR)
                    StageCapSummary(ns).Pmin = Math.Min(StageCapSummary(ns).Pmin, PL)

                    ' The vertical displacement is read from entry 0 of the pile's PY result
                    ' points for this stage, and it keeps its sign.
                    StageCapSummary(ns).Dzmin = Math.Min(StageCapSummary(ns).Dzmin, cP.MyPile.MyRes.StressPoints(ns).PYpileRES(0).DZ)
                    StageCapSummary(ns).Dzmax = Math.Max(StageCapSummary(ns).Dzmax, cP.MyPile.MyRes.StressPoints(ns).PYpileRES(0).DZ)

                    ' The overall Dz limits follow the stage values as each pile is added, so
                    ' after the last stage they span every stage.
                    PileCapPileSummary.Dzmax = Math.Max(PileCapPileSummary.Dzmax, StageCapSummary(ns).Dzmax)
                    PileCapPileSummary.Dzmin = Math.Min(PileCapPileSummary.Dzmin, StageCapSummary(ns).Dzmin)

                Next

                ' The cap slab extremes are copied straight from this stage's shell results. They
                ' are not compared across stages.
                StageCapSummary(ns).Cap_MmaxXX = F.SlabResults(ns).shellResults.m11max
                StageCapSummary(ns).Cap_MminXX = F.SlabResults(ns).shellResults.m11min
                StageCapSummary(ns).Cap_MmaxYY = F.SlabResults(ns).shellResults.m22max
                StageCapSummary(ns).Cap_MminYY = F.SlabResults(ns).shellResults.m22min

                StageCapSummary(ns).Cap_VmaxXX = F.SlabResults(ns).shellResults.q1max
                StageCapSummary(ns).Cap_VminXX = F.SlabResults(ns).shellResults.q1min
                StageCapSummary(ns).Cap_VmaxYY = F.SlabResults(ns).shellResults.q2max
                StageCapSummary(ns).Cap_VminYY = F.SlabResults(ns).shellResults.q2min

                ' Largest horizontal cap movement: the magnitudes of the two minima are weighed
                ' against the raw maxima. uxmin = -0.004, uymin = -0.001, uxMax = 0.002 and uymax
                ' = 0.003 give 0.004.
                StageCapSummary(ns).Cap_Dmax = Math.Max(Math.Max(Math.Abs(F.SlabResults(ns).shellResults.uxmin),
                                                             Math.Abs(F.SlabResults(ns).shellResults.uymin)),
                                                             Math.Max(F.SlabResults(ns).shellResults.uxMax, F.SlabResults(ns).shellResults.uymax))
                StageCapSummary(ns).Cap_DxMax = F.SlabResults(ns).shellResults.uxMax
                StageCapSummary(ns).Cap_DxMin = F.SlabResults(ns).shellResults.uxmin

                StageCapSummary(ns).Cap_DyMax = F.SlabResults(ns).shellResults.uymax
                StageCapSummary(ns).Cap_DyMin = F.SlabResults(ns).shellResults.uymin

                PileCapPileSummary.Dmax = Math.Max(PileCapPileSummary.Dmax, StageCapSummary(ns).Dmax)
            Next
            ' The combined envelopes take the larger directional value. Mmax also keeps the
            ' combined moment from ReturnMaxMomentXXComb when that is larger.
            PileCapPileSummary.Vmax = Math.Max(PileCapPileSummary.Vxmax, PileCapPileSummary.Vymax)
            PileCapPileSummary.Mmax = Math.Max(PileCapPileSummary.Mmax, Math.Max(PileCapPileSummary.Mxmax, PileCapPileSummary.Mymax))
            PileCapPileSummary.MmaxCAP = Math.Max(PileCapPileSummary.MxMaxCap, PileCapPileSummary.MyMaxCap)

            ' This replaces any Dmax gathered in the stage loop. The final Dmax is the larger pile
            ' horizontal displacement, so Dxmax 0.03 and Dymax 0.05 give 0.05.
            PileCapPileSummary.Dmax = Math.Max(PileCapPileSummary.Dxmax, PileCapPileSummary.Dymax)
            ' Pmax is floored at 1, so an all-zero axial result reports 1 rather than 0.
            PileCapPileSummary.Pmax = Math.Max(PileCapPileSummary.Pmax, 1)

            ' This must run last because it writes into FT.RES.StageCapSummary by stage index.
            ' When FT.RES is this object, the ReDim above has just reset those entries, so calling
            ' it earlier would lose its results.
            SetPileCapOverallAxialCapacity(F)
        End Sub
        ''' <summary>
        ''' Each stage's sine-weighted sums are rebuilt first, then only stages whose IsActive is
        ''' True take part. The first active stage seeds the totals, so the later Math.Min calls are
        ''' not pinned at the zero start. Capacities keep their lowest value, and reactions keep the
        ''' most compressive and the most tensile. With no active stage, everything stays 0.
        ''' </summary>
        Sub SetPileCapOverallAxialCapacity(ByRef FT As MOD_Footings.Footing)
            FT.RES.CapSummaryResults.Cap_RDES_COMP = 0.0#
            FT.RES.CapSummaryResults.Cap_RDES_TENS = 0.0#
            FT.RES.CapSummaryResults.Cap_RGEO_DES = 0.0#
            FT.RES.CapSummaryResults.Cap_RGEO_DES_TENS = 0.0#

            FT.RES.CapSummaryResults.CAP_RGEO_ULT = 0.0#
            FT.RES.CapSummaryResults.Cap_RGEO_ULT_TENS = 0.0#
            FT.RES.CapSummaryResults.Cap_RULT_COMP = 0.0#
            FT.RES.CapSummaryResults.Cap_RULT_TENS = 0.0#

            FT.RES.CapSummaryResults.FreactionCompMax = 0.0#
            FT.RES.CapSummaryResults.FreactionTensMax = 0.0#

            Dim UB As Integer = FT.IsActive.GetUpperBound(0)

            Dim start As Boolean
            For ns = 0 To UB
                ' Inactive stages still get their sums, so the stage tables list values for them
                ' too.
                SetPileCapOverallAxialCapacity(FT, ns, FT.RES)
                If FT.IsActive(ns) Then
                    If Not start Then
                        start = True
                        FT.RES.CapSummaryResults.Cap_RDES_COMP = FT.RES.StageCapSummary(ns).Cap_RDES_COMP
                        FT.RES.CapSummaryResults.Cap_RDES_TENS = FT.RES.StageCapSummary(ns).Cap_RDES_TENS
                        FT.RES.CapSummaryResults.Cap_RGEO_DES = FT.RES.StageCapSummary(ns).Cap_RGEO_DES
                        FT.RES.CapSummaryResults.Cap_RGEO_DES_TENS = FT.RES.StageCapSummary(ns).Cap_RGEO_DES_TENS
                        FT.RES.CapSummaryResults.CAP_RGEO_ULT = FT.RES.StageCapSummary(ns).CAP_RGEO_ULT
                        FT.RES.CapSummaryResults.Cap_RGEO_ULT_TENS = FT.RES.StageCapSummary(ns).Cap_RGEO_ULT_TENS
                        FT.RES.CapSummaryResults.Cap_RULT_COMP = FT.RES.StageCapSummary(ns).Cap_RULT_COMP
                        FT.RES.CapSummaryResults.Cap_RULT_TENS = FT.RES.StageCapSummary(ns).Cap_RULT_TENS
                        ' The seeds are clamped: compression starts at the larger of the reaction
                        ' and 0, and tension at the smaller. A first reaction of -40 seeds
                        ' compression at 0 and tension at -40.
                        FT.RES.CapSummaryResults.FreactionCompMax = Math.Max(FT.RES.StageCapSummary(ns).Freactions, 0.0#)
                        FT.RES.CapSummaryResults.FreactionTensMax = Math.Min(FT.RES.StageCapSummary(ns).Freactions, 0.0#)
                    End If

                    ' The lowest capacity governs, so stage values of 500 and then 450 leave 450.
                    ' On the seeding stage, these Min calls compare a value with itself.
                    FT.RES.CapSummaryResults.Cap_RDES_COMP = Math.Min(FT.RES.CapSummaryResults.Cap_RDES_COMP, FT.RES.StageCapSummary(ns).Cap_RDES_COMP)
                    FT.RES.CapSummaryResults.Cap_RDES_TENS = Math.Min(FT.RES.CapSummaryResults.Cap_RDES_TENS, FT.RES.StageCapSummary(ns).Cap_RDES_TENS)
                    FT.RES.CapSummaryResults.Cap_RGEO_DES = Math.Min(FT.RES.CapSummaryResults.Cap_RGEO_DES, FT.RES.StageCapSummary(ns).Cap_RGEO_DES)
                    FT.RES.CapSummaryResults.Cap_RGEO_DES_TENS = Math.Min(FT.RES.CapSummaryResults.Cap_RGEO_DES_TENS,
                                                                          FT.RES.StageCapSummary(ns).Cap_RGEO_DES_TENS)

                    FT.RES.CapSummaryResults.CAP_RGEO_ULT = Math.Min(FT.RES.CapSummaryResults.CAP_RGEO_ULT, FT.RES.StageCapSummary(ns).CAP_RGEO_ULT)
                    FT.RES.CapSummaryResults.Cap_RGEO_ULT_TENS = Math.Min(FT.RES.CapSummaryResults.Cap_RGEO_ULT_TENS, FT.RES.StageCapSummary(ns).Cap_RGEO_ULT_TENS)
                    FT.RES.CapSummaryResults.Cap_RULT_COMP = Math.Min(FT.RES.CapSummaryResults.Cap_RULT_COMP, FT.RES.StageCapSummary(ns).Cap_RULT_COMP)
                    FT.RES.CapSummaryResults.Cap_RULT_TENS = Math.Min(FT.RES.CapSummaryResults.Cap_RULT_TENS, FT.RES.StageCapSummary(ns).Cap_RULT_TENS)
                    ' Stage reactions of 120 and -40 end with FreactionCompMax 120 and
                    ' FreactionTensMax -40.
                    FT.RES.CapSummaryResults.FreactionCompMax = Math.Max(FT.RES.CapSummaryResults.FreactionCompMax, FT.RES.StageCapSummary(ns).Freactions)
                    FT.RES.CapSummaryResults.FreactionTensMax = Math.Min(FT.RES.CapSummaryResults.FreactionTensMax, FT.RES.StageCapSummary(ns).Freactions)

                End If

            Next
        End Sub
        ''' <summary>
        ''' Each pile's capacities and its reaction Fx are multiplied by Math.Sin of its Angle
        ''' passed through RAD, then added. A pile whose sine is 1 contributes its full value, and
        ''' one whose sine is 0.5 contributes half. Every pile's MyRes arrays must have an entry at
        ''' MyN. The results go into RES, not into Me.
        ''' </summary>
        Sub SetPileCapOverallAxialCapacity(ByRef FT As MOD_Footings.Footing, ByRef MyN As Integer, ByRef RES As PileCapResults)
            ' These are reset first so that repeated calls for the same stage do not accumulate.
            RES.StageCapSummary(MyN).Cap_RDES_COMP = 0.0#
            RES.StageCapSummary(MyN).Cap_RDES_TENS = 0.0#
            RES.StageCapSummary(MyN).Cap_RGEO_DES = 0.0#
            RES.StageCapSummary(MyN).Cap_RGEO_DES_TENS = 0.0#

            RES.StageCapSummary(MyN).CAP_RGEO_ULT = 0.0#
            RES.StageCapSummary(MyN).Cap_RGEO_ULT_TENS = 0.0#
            RES.StageCapSummary(MyN).Cap_RULT_COMP = 0.0#
            RES.StageCapSummary(MyN).Cap_RULT_TENS = 0.0#
            RES.StageCapSummary(MyN).Freactions = 0.0

            For Each cP In FT.Piles
                Dim Sin As Double
                ' The sine is computed once per pile and applied to all nine quantities below.
                Sin = Math.Sin(RAD(cP.MyPile.Angle))
                RES.StageCapSummary(MyN).Cap_RDES_COMP += cP.MyPile.MyRes.Pall(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RDES_TENS += cP.MyPile.MyRes.PallTension(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RGEO_DES += cP.MyPile.MyRes.PallGEO(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RGEO_DES_TENS += cP.MyPile.MyRes.PallGEOtension(MyN) * Sin


                RES.StageCapSummary(MyN).CAP_RGEO_ULT += cP.MyPile.MyRes.PultGEO(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RGEO_ULT_TENS += cP.MyPile.MyRes.PultGEOtension(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RULT_COMP += cP.MyPile.MyRes.Pult(MyN) * Sin
                RES.StageCapSummary(MyN).Cap_RULT_TENS += cP.MyPile.MyRes.PultTension(MyN) * Sin
                ' Freactions is the sine-weighted sum of pile Fx. It becomes the axial Load column
                ' of the group capacity table.
                RES.StageCapSummary(MyN).Freactions += cP.MyPile.MyRes.Fx(MyN) * Sin

            Next
        End Sub
        ''' <summary>
        ''' Builds an 18-column string grid, column index first and row index second, with one row
        ''' per StageCapSummary entry. With headers requested, the row upper bound is stage count +
        ''' 1, which leaves room for two header rows. For 3 stages, rows 0 to 4 are header rows 0
        ''' and 1 and data rows 2 to 4. With a single header row, or with no headers, the last row
        ''' stays Nothing.
        ''' </summary>
        Function GenerateStageSummary(OptAddHeaders As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
            OptUseTwoHeaderRows As Boolean) As String(,)
            Dim UB As Integer = StageCapSummary.Count - 1

            Dim nr As Integer = UB + 1
            If OptAddHeaders Then nr += 1
            Dim RTPILE(17, nr) As String
            ' k is the last filled row. Starting at -1 makes the first increment land on row 0.
            Dim k As Integer = -1
            If OptAddHeaders Then
                k += 1
                ' Two-row mode puts a Pile or Cap group label above the unit labels. The other
                ' mode merges both into one label row.
                If OptUseTwoHeaderRows Then

                    RTPILE(0, k) = "Stage"

                    RTPILE(1, k) = "Pile"
                    RTPILE(2, k) = "Pile"
                    RTPILE(3, k) = "Pile"
                    RTPILE(4, k) = "Pile"
                    RTPILE(5, k) = "Pile"
                    RTPILE(6, k) = "Pile"
                    RTPILE(7, k) = "Pile"
                    RTPILE(8, k) = "Pile"
                    RTPILE(9, k) = "Pile"
                    RTPILE(10, k) = "Pile"
                    RTPILE(11, k) = "Pile"

                    RTPILE(12, k) = "Cap"
                    RTPILE(13, k) = "Cap"
                    RTPILE(14, k) = "Cap"
                    RTPILE(15, k) = "Cap"
                    RTPILE(16, k) = "Cap"
                    RTPILE(17, k) = "Cap"
                    k += 1


                    RTPILE(0, k) = "Number"
                    RTPILE(1, k) = "Mmax (" + MyI.UnitM + ")"
                    RTPILE(2, k) = "Mmax.xx (" + MyI.UnitM + ")"
                    RTPILE(3, k) = "Mmax.yy (" + MyI.UnitM + ")"
                    RTPILE(4, k) = "Vmax.xx (" + MyI.UnitF + ")"
                    RTPILE(5, k) = "Vmax.yy (" + MyI.UnitF + ")"
                    RTPILE(6, k) = "Pmax (" + MyI.UnitF + ")"
                    RTPILE(7, k) = "Pmin (" + MyI.UnitF + ")"
                    RTPILE(8, k) = GREEK_DELTA + ".x (" + MyI.UnitD + ")"
                    RTPILE(9, k) = GREEK_DELTA + ".y (" + MyI.UnitD + ")"


                    RTPILE(10, k) = GREEK_DELTA + "max.z (" + MyI.UnitD + ")"
                    RTPILE(11, k) = GREEK_DELTA + "min.z (" + MyI.UnitD + ")"


                    RTPILE(12, k) = "Mmax.xx (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(13, k) = "Mmax.yy (" + MyI.UnitM + "/" + MyI.UnitL + ")"

                    RTPILE(14, k) = "Mmin.xx (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(15, k) = "Mmin.yy (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(16, k) = "Vmax.xx (" + MyI.UnitF + "/" + MyI.UnitL + ")"
                    RTPILE(17, k) = "Vmax.yy (" + MyI.UnitF + "/" + MyI.UnitL + ")"

                Else

                    RTPILE(0, k) = "Stage"

                    RTPILE(1, k) = "Pile Mmax (" + MyI.UnitM + ")"
                    RTPILE(2, k) = "Pile Mmax.xx (" + MyI.UnitM + ")"
                    RTPILE(3, k) = "Pile Mmax.yy (" + MyI.UnitM + ")"
                    RTPILE(4, k) = "Pile Vmax.xx (" + MyI.UnitF + ")"
                    RTPILE(5, k) = "Pile Vmax.yy (" + MyI.UnitF + ")"
                    RTPILE(6, k) = "Pile Pmax (" + MyI.UnitF + ")"
                    RTPILE(7, k) = "Pile Pmin (" + MyI.UnitF + ")"
                    RTPILE(8, k) = "Pile " + GREEK_DELTA + ".x (" + MyI.UnitD + ")"
                    RTPILE(9, k) = "Pile " + GREEK_DELTA + ".y (" + MyI.UnitD + ")"
                    RTPILE(10, k) = "Pile " + GREEK_DELTA + "max.z (" + MyI.UnitD + ")"
                    RTPILE(11, k) = "Pile " + GREEK_DELTA + "min.z (" + MyI.UnitD + ")"

                    RTPILE(12, k) = "Cap Mmax.xx (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(13, k) = "Cap Mmax.yy (" + MyI.UnitM + "/" + MyI.UnitL + ")"

                    RTPILE(14, k) = "Cap Mmin.xx (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(15, k) = "Cap Mmin.yy (" + MyI.UnitM + "/" + MyI.UnitL + ")"
                    RTPILE(16, k) = "Cap Vmax.xx (" + MyI.UnitF + "/" + MyI.UnitL + ")"
                    RTPILE(17, k) = "Cap Vmax.yy (" + MyI.UnitF + "/" + MyI.UnitL + ")"
                End If

            End If
            For ns = 0 To UB
                k += 1
                ' Numbers are converted implicitly into the String array. This column shows the
                ' stage index ns, not a stage name.
                RTPILE(0, k) = ns
                ' Pile moments round with RoundM, forces with RoundF and displacements with
                ' RoundDX.
                RTPILE(1, k) = Math.Round(StageCapSummary(ns).Mmax, MyI.RoundM)
                RTPILE(2, k) = Math.Round(StageCapSummary(ns).Mxmax, MyI.RoundM)
                RTPILE(3, k) = Math.Round(StageCapSummary(ns).Mymax, MyI.RoundM)
                RTPILE(4, k) = Math.Round(StageCapSummary(ns).Vxmax, MyI.RoundF)
                RTPILE(5, k) = Math.Round(StageCapSummary(ns).Vymax, MyI.RoundF)
                RTPILE(6, k) = Math.Round(StageCapSummary(ns).Pmax, MyI.RoundF)
                RTPILE(7, k) = Math.Round(StageCapSummary(ns).Pmin, MyI.RoundF)
                RTPILE(8, k) = Math.Round(StageCapSummary(ns).Dxmax, MyI.RoundDX)
                RTPILE(9, k) = Math.Round(StageCapSummary(ns).Dymax, MyI.RoundDX)
                RTPILE(10, k) = Math.Round(StageCapSummary(ns).Dzmax, MyI.RoundDX)
                RTPILE(11, k) = Math.Round(StageCapSummary(ns).Dzmin, MyI.RoundDX)

                ' All cap columns, the moments included, round with RoundF.
                RTPILE(12, k) = Math.Round(StageCapSummary(ns).Cap_MmaxXX, MyI.RoundF)
                RTPILE(13, k) = Math.Round(StageCapSummary(ns).Cap_MmaxYY, MyI.RoundF)
                RTPILE(14, k) = Math.Round(StageCapSummary(ns).Cap_MminXX, MyI.RoundF)
                RTPILE(15, k) = Math.Round(StageCapSummary(ns).Cap_MminYY, MyI.RoundF)
                RTPILE(16, k) = Math.Round(StageCapSummary(ns).Cap_VmaxXX, MyI.RoundF)
                RTPILE(17, k) = Math.Round(StageCapSummary(ns).Cap_VmaxYY, MyI.RoundF)

            Next
            Return RTPILE
        End Function
        ''' <summary>
        ''' Same grid layout with 10 columns: stage name, axial load, design compression and
        ''' tension, ultimate compression and tension, then the pile displacement envelopes. When
        ''' headers are requested, there are always two header rows, which fill the extra row
        ''' exactly. DS.Stages must have at least as many entries as StageCapSummary, because names
        ''' are looked up by the same index.
        ''' </summary>
        Function GenerateStageOveralGroupCapacity(OptAddHeaders As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
             ByRef DS As MOD_DesignSection.DesignSection) As String(,)
            Dim ub As Integer = StageCapSummary.Count - 1
            Dim nr As Integer = ub + 1
            If OptAddHeaders Then nr += 1
            Dim RTPILE(9, nr) As String
            Dim k As Integer = -1
            If OptAddHeaders Then
                k += 1
                RTPILE(0, k) = "Stage"
                RTPILE(1, k) = "Axial"
                RTPILE(2, k) = "Compression"
                RTPILE(3, k) = "Tension"
                RTPILE(4, k) = "Compression"
                RTPILE(5, k) = "Tension"
                RTPILE(6, k) = "Pile"
                RTPILE(7, k) = "Pile"
                RTPILE(8, k) = "Pile"
                RTPILE(9, k) = "Pile"

                k += 1
                RTPILE(0, k) = "Number"
                RTPILE(1, k) = "Load (" + MyI.UnitF + ")"

                RTPILE(2, k) = "P.des.C (" + MyI.UnitF + ")"
                RTPILE(3, k) = "P.des.T (" + MyI.UnitF + ")"

                RTPILE(4, k) = "P.ult.C (" + MyI.UnitF + ")"
                RTPILE(5, k) = "P.ult.T (" + MyI.UnitF + ")"

                RTPILE(6, k) = GREEK_DELTA + ".x (" + MyI.UnitD + ")"
                RTPILE(7, k) = GREEK_DELTA + ".y (" + MyI.UnitD + ")"
                RTPILE(8, k) = GREEK_DELTA + "max.z (" + MyI.UnitD + ")"
                RTPILE(9, k) = GREEK_DELTA + "min.z (" + MyI.UnitD + ")"
            End If

            For ns = 0 To ub
                k += 1
                ' The row label comes from the design section's stage name, unlike
                ' GenerateStageSummary, which shows the index.
                RTPILE(0, k) = DS.Stages(ns).Name
                RTPILE(1, k) = Math.Round(StageCapSummary(ns).Freactions, MyI.RoundF)
                ' These capacities are the sine-weighted per-stage sums written by the
                ' three-argument SetPileCapOverallAxialCapacity.
                RTPILE(2, k) = Math.Round(StageCapSummary(ns).Cap_RDES_COMP, MyI.RoundF)
                RTPILE(3, k) = Math.Round(StageCapSummary(ns).Cap_RDES_TENS, MyI.RoundF)
                RTPILE(4, k) = Math.Round(StageCapSummary(ns).Cap_RULT_COMP, MyI.RoundF)
                RTPILE(5, k) = Math.Round(StageCapSummary(ns).Cap_RULT_TENS, MyI.RoundF)
                RTPILE(6, k) = Math.Round(StageCapSummary(ns).Dxmax, MyI.RoundDX)
                RTPILE(7, k) = Math.Round(StageCapSummary(ns).Dymax, MyI.RoundDX)
                RTPILE(8, k) = Math.Round(StageCapSummary(ns).Dzmax, MyI.RoundDX)
                RTPILE(9, k) = Math.Round(StageCapSummary(ns).Dzmin, MyI.RoundDX)

            Next
            Return RTPILE
        End Function

    End Class

End Module
