' Prices one construction stage's slabs and excavation against an earlier reference stage and
' writes the quantities and costs into a StageCost record. CostCalc_Slabs counts how many times
' each slab anchor is activated, then turns rebar weight and concrete volume into installation and
' material costs. Calc_Exc_COST gets cross-section areas from Calc_Exc_Quantities, which compares
' the two stages' ground surfaces and subtracts the rock areas found by A_Rock and A_SEGMENT. It
' then derives haul, contamination and compaction volumes and prices them through
' COST_ExcavationAddToStageCost. Running totals are the reference stage's stored totals plus this
' stage, so earlier stages must be costed first.
Imports HelixPile.MOD_SVE
Imports HelixPile.Mod_Math
Partial Module MOD_COST

    ''' <summary>
    ''' Fills the slab fields of STC for stages 0 to MyN. An empty support list returns at once and
    ''' leaves STC untouched. Any exception zeroes every slab quantity and cost instead of passing
    ''' the error on.
    ''' </summary>
    Public Sub CostCalc_Slabs(Minst As Double, Mmat As Double, ByRef SP As List(Of MOD_Supports.Support), ByRef STC As MOD_COST.StageCost, ByRef C As MOD_COST.COST,
                              ByRef MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If SP.Count = 0 Then Exit Sub
        Dim P_SLAB As Double = 7.85 'steel
        If MyI.UnitSystem = 1 Then P_SLAB = 0.245 'steel in lb/ft3

        Try
            ' n(j) will hold how many times slab j is switched on; supports that are not slab
            ' anchors keep 0 and add nothing below.
            Dim Nslabs As Integer = SP.Count - 1
            Dim n(Nslabs) As Integer
            Dim j, i As Integer
            ' The stage count is read from the first support's IsActive array and used for every
            ' slab, so each slab's array must reach index MyN.
            Dim IsInt As Integer = SP(0).IsActive.GetUpperBound(0)
            For j = 0 To Nslabs
                If SP(j).Type = PileTypes.SlabAnchor Then
                    If IsInt > 0 And MyN > 0 Then
                        If SP(j).IsActive(0) = True Then
                            n(j) = 1
                        End If
                        For i = 1 To MyN
                            ' Counts each off-to-on change. IsActive = F,T,T,F,T with MyN = 4
                            ' gives n = 2, and T,T,F,T gives 1 for stage 0 plus 1 for the later
                            ' change, also 2.
                            If SP(j).IsActive(i) = True And SP(j).IsActive(i - 1) = False Then
                                n(j) += 1
                            End If
                        Next i
                    Else
                        ' With a single stage or MyN = 0, only stage 0 is checked, so n is 0 or 1.
                        If SP(j).IsActive(0) = True Then n(j) = 1
                    End If
                Else
                    n(j) = 0
                End If
            Next j

            Dim REbarWeight(Nslabs) As Double
            Dim RebarPermL(Nslabs) As Double

            ' Density times ConvDX squared turns the slab's top plus bottom rebar area per unit
            ' length into weight once multiplied by Lfree and Mties.
            Dim P_SLAB2 As Double = P_SLAB * MyI.ConvDX ^ 2
            Dim QSLAB_rebar As Double = 0
            For j = 0 To Nslabs
                If n(j) > 0 Then
                    ' Only the first top and bottom reinforcement entries (index 0) of the 3D slab
                    ' are used.
                    RebarPermL(j) = P3.Slabs(SP(j).Index).RStop(0).Ast + P3.Slabs(SP(j).Index).RSbot(0).Ast
                    REbarWeight(j) = RebarPermL(j) * SP(j).Lfree * C.C_SLB.Mties * P_SLAB2
                    REbarWeight(j) *= n(j) 'Multiply by number of stages
                    QSLAB_rebar += REbarWeight(j)
                End If
            Next j
            Dim QSLAB(Nslabs) As Double
            Dim Mult As Double = 1
            If MyI.UnitSystem = 1 Then Mult = 27
            ' P_SLAB2 is reused as a volume factor: ConvDX divided by 1, or by 27 when UnitSystem
            ' is 1.
            P_SLAB2 = MyI.ConvDX / Mult
            Dim QSLAB_Conc As Double = 0
            For j = 0 To Nslabs
                If n(j) > 0 Then
                    ' Concrete volume is slab thickness H times free length, so a slab with n = 2
                    ' is charged twice its volume on the next line.
                    QSLAB(j) = P3.Slabs(SP(j).Index).H * SP(j).Lfree * P_SLAB2
                    QSLAB(j) *= n(j) 'Multiply by number of stages
                    QSLAB_Conc += QSLAB(j)
                End If
            Next j
            ' When Use_Length is set, both totals are scaled by Exc_Lsup; otherwise they stay per
            ' the section's own units.
            If C.Use_Length = True Then
                QSLAB_Conc *= C.Exc_Lsup
                QSLAB_rebar *= C.Exc_Lsup
            End If
            STC.Qslab_Vconc = QSLAB_Conc
            STC.Qslab_Wrebar = QSLAB_rebar
            ' Installation cost is quantity × unit rate × Minst, and material cost uses Mmat
            ' instead. With QSLAB_Conc = 10, C_INST = 50 and Minst = 1.2, the result is 600.
            STC.Cslab_INST_Conc = QSLAB_Conc * C.C_SLB.C_INST * Minst
            STC.Cslab_INST_Rebar = QSLAB_rebar * C.C_SLB.R_INST * Minst
            STC.Cslab_MAT_Conc = QSLAB_Conc * C.C_SLB.C_MAT * Mmat
            STC.Cslab_MAT_Rebar = QSLAB_rebar * C.C_SLB.R_MAT * Mmat

            ' The top-down branch replaces both installation costs with quantity × Mtop, dropping
            ' C_INST, R_INST and Minst. Material costs are kept.
            If C.C_SLB.Conventional = False Then 'DEEP CIP WALL - Top -down
                STC.Cslab_INST_Conc = QSLAB_Conc * C.C_SLB.Mtop
                STC.Cslab_INST_Rebar = QSLAB_rebar * C.C_SLB.Mtop
            End If
            STC.Cslab_INST = STC.Cslab_INST_Conc + STC.Cslab_INST_Rebar
            STC.Cslab_MAT = STC.Cslab_MAT_Conc + STC.Cslab_MAT_Rebar
            STC.Cslabs = STC.Cslab_MAT + STC.Cslab_INST
        Catch ex As Exception
            ' A failure anywhere above leaves the stage with zero slab quantity and cost rather
            ' than partial values.
            STC.Qslab_Vconc = 0
            STC.Qslab_Wrebar = 0
            STC.Cslab_INST_Conc = 0
            STC.Cslab_INST_Rebar = 0
            STC.Cslab_MAT_Conc = 0
            STC.Cslab_MAT_Rebar = 0
            If C.C_SLB.Conventional = False Then 'DEEP CIP WALL - Top -down
                STC.Cslab_INST_Conc = 0
                STC.Cslab_INST_Rebar = 0
            End If
            STC.Cslab_INST = 0
            STC.Cslab_MAT = 0
            STC.Cslabs = 0
        End Try

    End Sub

    ''' <summary>
    ''' Prices excavation for stage MyN relative to stage REF_N. Per-stage fields hold this step's
    ''' change, and the *T fields add it to ST(REF_N).Cost_S. Passing the same index for both gives
    ''' zero quantities, and MyN = 0 zeroes every excavation field.
    ''' </summary>
    Public Sub Calc_Exc_COST(Minst As Double, Mmat As Double, MyN As Integer, REF_N As Integer, ByRef STC As StageCost, ByRef C As COST,
                               ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallInstance, ByRef MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, IgnoreLeftSide As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim Q_SoilEXC As Double
        Dim Q_Back As Double
        Dim Q_Haul As Double
        Dim Q_Comp As Double
        Dim Q_Contam As Double
        Dim Q_Mcomp As Double

        If MyN = REF_N Then
            Q_SoilEXC = 0
            Q_Back = 0
            Q_Haul = 0
            Q_Comp = 0
            Q_Contam = 0
            Q_Mcomp = 0
        Else
            ' By argument position, Q_Comp receives the backfill area and Q_Back receives the rock
            ' area. Q_SoilEXC receives the excavated area with rock removed.
            Calc_Exc_Quantities(MyN, REF_N, ST, MyW, MyB, Q_SoilEXC, Q_Comp, Q_Back, MyI, IgnoreLeftSide, P3)
            ' Haul swells the excavated soil plus rock by VOL_EXP percent. For example, 40 with
            ' VOL_EXP = 25 gives 50. Backfill is not hauled.
            Q_Haul = (Q_SoilEXC + Q_Back) * (1 + C.C_EXC.VOL_EXP / 100)
            If C.C_EXC.Use_Mcompact = True Then Q_Mcomp = Q_Comp
            ' Contamination volume is 0, all excavated soil and rock, or CP percent of it. With CP
            ' = 25 and 40 excavated, it is 10. Any other enum value leaves it at 0.
            Select Case C.C_EXC.ContaminationType
                Case ContaminatorType.NONE
                    Q_Contam = 0
                Case ContaminatorType.V1_100
                    Q_Contam = Q_SoilEXC + Q_Back
                Case ContaminatorType.Percentage
                    Q_Contam = (Q_SoilEXC + Q_Back) * C.C_EXC.CP / 100
            End Select
            ' The section areas become volumes only when Use_Length is set, by multiplying by
            ' Exc_PER. Otherwise the stage is costed per unit length.
            If C.Use_Length = True Then
                Q_SoilEXC *= C.Exc_PER
                Q_Back *= C.Exc_PER
                Q_Haul *= C.Exc_PER
                Q_Comp *= C.Exc_PER
                Q_Mcomp *= C.Exc_PER
                Q_Contam *= C.Exc_PER
            End If
            If MyI.UnitSystem = 1 Then
                ' C1 equals 1/27, the same divisor the slab routine applies for UnitSystem 1. It
                ' scales every quantity, including the contamination volume read later as
                ' STC.Vexc_Cont.
                Dim C1 As Double = 0.037037037037037035
                Q_SoilEXC *= C1
                Q_Back *= C1
                Q_Haul *= C1
                Q_Comp *= C1
                Q_Mcomp *= C1
                Q_Contam *= C1
            End If
        End If

        ' Stage 0 gets zeros even when REF_N differs, so the first stage never carries excavation
        ' quantity.
        If MyN = 0 Then
            STC.Vexc_Back = 0
            STC.Vexc_Comp = 0
            STC.Vexc_Cont = 0
            STC.Vexc_Soil = 0
            STC.Vexc_Rock = 0
            STC.Vexc_Haul = 0
            STC.Vexc_BackT = 0
            STC.Vexc_CompT = 0
            STC.Vexc_ContT = 0
            STC.Vexc_SoilT = 0
            STC.Vexc_RockT = 0
            STC.Vexc_HaulT = 0
        Else
            STC.Vexc_Back = Q_Comp
            STC.Vexc_Comp = Q_Mcomp
            STC.Vexc_Cont = Q_Contam
            STC.Vexc_Soil = Q_SoilEXC
            STC.Vexc_Rock = Q_Back
            STC.Vexc_Haul = Q_Haul
            ' Totals are cumulative. ST(REF_N).Cost_S must already hold the reference stage's
            ' totals, or this stage's totals start from whatever that record contains.
            STC.Vexc_HaulT = ST(REF_N).Cost_S.Vexc_HaulT + Q_Haul
            STC.Vexc_BackT = ST(REF_N).Cost_S.Vexc_BackT + Q_Comp
            STC.Vexc_CompT = ST(REF_N).Cost_S.Vexc_CompT + Q_Mcomp
            STC.Vexc_ContT = ST(REF_N).Cost_S.Vexc_ContT + Q_Contam
            STC.Vexc_SoilT = ST(REF_N).Cost_S.Vexc_SoilT + Q_SoilEXC
            STC.Vexc_RockT = ST(REF_N).Cost_S.Vexc_RockT + Q_Back
            STC.Vexc_HaulT = ST(REF_N).Cost_S.Vexc_HaulT + Q_Haul
        End If

        Dim Excav_F As Double = 1
        If C.C_EXC.Use_Sizefactors = True Then
            Dim Exc_Depth As Double = ST(MyN).GetExcavationHeight()
            ' The size factor scales labour rates by excavation depth: f × (depth / ST_D)^m. With
            ' f = 1, depth 6, ST_D = 3 and m = 0.5, it is about 1.41. A zero or negative result
            ' falls back to 1.
            Excav_F = C.C_EXC.f * (Exc_Depth / C.C_EXC.ST_D) ^ C.C_EXC.m
            If Excav_F <= 0 Then Excav_F = 1
        End If
        If MyN = 0 Then
            STC.Cexc = 0
            STC.Cexc_Back = 0
            STC.Cexc_BackI = 0
            STC.Cexc_BackM = 0
            STC.Cexc_Comp = 0
            STC.Cexc_Cont = 0
            STC.Cexc_Soil = 0
            STC.Cexc_Rock = 0
            STC.Cexc_Haul = 0
            STC.CexcT = 0
            STC.Cexc_BackT = 0
            STC.Cexc_BackIT = 0
            STC.Cexc_BackMT = 0
            STC.Cexc_CompT = 0
            STC.Cexc_ContT = 0
            STC.Cexc_SoilT = 0
            STC.Cexc_RockT = 0
            STC.Cexc_HaulT = 0
        Else
            ' Backfill, compaction, soil and rock labour use the size factor. The contamination
            ' cost reads STC.Vexc_Cont, so it must be set above before this call.
            COST_ExcavationAddToStageCost(STC, Minst, Mmat, Excav_F, C, Q_Comp, Q_Mcomp, Q_SoilEXC, Q_Back, Q_Haul)
            STC.CexcT = ST(REF_N).Cost_S.CexcT + STC.Cexc
            STC.Cexc_BackT = ST(REF_N).Cost_S.Cexc_BackT + STC.Cexc_Back
            STC.Cexc_BackIT = ST(REF_N).Cost_S.Cexc_BackIT + STC.Cexc_BackI
            STC.Cexc_BackMT = ST(REF_N).Cost_S.Cexc_BackMT + STC.Cexc_BackM
            STC.Cexc_CompT = ST(REF_N).Cost_S.Cexc_CompT + STC.Cexc_Comp
            STC.Cexc_ContT = ST(REF_N).Cost_S.Cexc_ContT + STC.Cexc_Cont
            STC.Cexc_SoilT = ST(REF_N).Cost_S.Cexc_SoilT + STC.Cexc_Soil
            STC.Cexc_RockT = ST(REF_N).Cost_S.Cexc_RockT + STC.Cexc_Rock
            STC.Cexc_HaulT = ST(REF_N).Cost_S.Cexc_HaulT + STC.Cexc_Haul
        End If

    End Sub

    ''' <summary>
    ''' Writes the itemised excavation costs and their sum into STC. The ByRef arguments are only
    ''' read.
    ''' </summary>
    Public Sub COST_ExcavationAddToStageCost(ByRef STC As StageCost, ByRef Minst As Double, ByRef Mmat As Double, ByRef tempF As Double, ByRef C As COST, ByRef V_BackFill As Double, ByRef V_Compact As Double,
                                             ByRef V_ExcSoil As Double, ByRef V_ExcRock As Double, ByRef V_Haul As Double)
        ' Labour terms multiply Minst, the size factor and a unit rate. Backfill material uses
        ' Mmat and its rate with no size factor.
        STC.Cexc_BackI = Minst * tempF * C.C_EXC.B_L * V_BackFill
        STC.Cexc_BackM = Mmat * C.C_EXC.B_M * V_BackFill
        STC.Cexc_Back = STC.Cexc_BackI + STC.Cexc_BackM
        STC.Cexc_Comp = Minst * tempF * C.C_EXC.C_L * V_Compact
        STC.Cexc_Soil = Minst * tempF * C.C_EXC.S_L * V_ExcSoil
        STC.Cexc_Rock = Minst * tempF * C.C_EXC.R_L * V_ExcRock
        ' Contamination cost is the stored contamination volume times the selected multiplier
        ' minus one, floored at 0. A multiplier of 1.5 charges 0.5 per unit volume, and a
        ' multiplier at or below 1 charges nothing. Minst is not applied.
        STC.Cexc_Cont = STC.Vexc_Cont * Math.Max(C.C_EXC.MC(C.C_EXC.ContaminationM) - 1, 0)
        ' Haul cost uses Minst and the haul rate but not the size factor.
        STC.Cexc_Haul = Minst * C.C_EXC.H_E * V_Haul

        STC.Cexc = STC.Cexc_Back + STC.Cexc_Comp + STC.Cexc_Soil + STC.Cexc_Rock + STC.Cexc_Cont + STC.Cexc_Haul
    End Sub

    ''' <summary>
    ''' Finds the cross-section areas cut and filled between stage REF_N and stage MyN. For each
    ''' side, it merges both surfaces' vertex x values with the x of every crossing between their
    ''' segments, so that between neighbouring x values one surface stays above the other. Each
    ''' strip is then summed as a trapezoid. Rock area lost between the stages is subtracted from
    ''' the cut.
    ''' </summary>
    Public Sub Calc_Exc_Quantities(MyN As Integer, ByRef REF_N As Integer, ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallInstance, ByRef MyB As MOD_BoringClass.Boring, ByRef Q_SoilEXC As Double, ByRef Q_Back As Double, ByRef Q_Rock As Double, ByRef MyI As MODprojectInfo.ProjectInformation, IgnoreLeftSide As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim INT_list() As Double
        Dim xint, yint As Double
        Dim A_Exc As Double
        Dim A_Back As Double
        Dim XList() As Double
        Dim YList_R() As Double
        Dim YList_L() As Double
        Dim N1, N2, N_Int, N_LIST As Integer
        Dim i, j, JJ As Integer
        Dim X1_f1, Y1_f1, X2_f1, Y2_f1, m1, X1_f2, Y1_f2, X2_f2, Y2_f2 As Double
        Dim tmp As Double
        Dim A_seg As Double

        ' When IgnoreLeftSide is true, only the right-hand surfaces add to the areas.
        If IgnoreLeftSide = False Then
            N1 = ST(REF_N).SurfaceL.GetUpperBound(0)
            N2 = ST(MyN).SurfaceL.GetUpperBound(0)
            ' XList first holds the N1+1 vertex x values of the reference surface, then the N2+1
            ' values of the current one.
            ReDim XList(N1 + N2 + 1)
            ReDim YList_L(N1 + N2 + 1)

            For i = 0 To N1
                XList(i) = ST(REF_N).SurfaceL(i).X
            Next i
            For i = N1 + 1 To N1 + N2 + 1
                XList(i) = ST(MyN).SurfaceL(i - N1 - 1).X
            Next i

            N_Int = -1
            For i = 0 To N1 - 1
                X1_f1 = ST(REF_N).SurfaceL(i).X
                Y1_f1 = ST(REF_N).SurfaceL(i).Y
                X2_f1 = ST(REF_N).SurfaceL(i + 1).X
                Y2_f1 = ST(REF_N).SurfaceL(i + 1).Y
                m1 = (Y2_f1 - Y1_f1) / (X2_f1 - X1_f1)
                For j = 0 To N2 - 1
                    X1_f2 = ST(MyN).SurfaceL(j).X
                    Y1_f2 = ST(MyN).SurfaceL(j).Y
                    X2_f2 = ST(MyN).SurfaceL(j + 1).X
                    Y2_f2 = ST(MyN).SurfaceL(j + 1).Y
                    ' Segment pairs with equal slope are not tested for crossing, so parallel or
                    ' overlapping pieces add no intersection x.
                    If (Y2_f2 - Y1_f2) / (X2_f2 - X1_f2) <> m1 Then

                        If LineSegmentsIntesect(X1_f1, Y1_f1, X2_f1, Y2_f1, X1_f2, Y1_f2, X2_f2,
                                             Y2_f2, xint, yint) = True Then
                            N_Int += 1
                            ReDim Preserve INT_list(N_Int)
                            INT_list(N_Int) = xint
                        End If
                    End If
                Next j
            Next i

            If N_Int >= 0 Then
                ' Crossing x values are appended after the vertex x values before the list is
                ' sorted ascending.
                ReDim Preserve XList(N1 + N2 + 2 + N_Int)
                For i = N1 + N2 + 2 To N1 + N2 + 2 + N_Int
                    XList(i) = INT_list(i - N1 - N2 - 2)
                Next i
            End If
            N_LIST = XList.GetUpperBound(0)
            For i = 0 To N_LIST
                For j = i + 1 To N_LIST
                    If XList(j) < XList(i) Then
                        tmp = XList(i)
                        XList(i) = XList(j)
                        XList(j) = tmp
                    End If
                Next j
            Next i
70:         N_LIST = XList.GetUpperBound(0)
            ' When an equal pair is found, the later copy is shifted out, the array is shrunk, and
            ' the scan restarts from the label so the new upper bound is reread.
            For i = 0 To N_LIST - 1
                For j = j + 1 To N_LIST
                    If XList(i) = XList(j) Then
                        'remove
                        For JJ = j To N_LIST - 1
                            XList(JJ) = XList(JJ + 1)
                        Next JJ
                        ReDim Preserve XList(N_LIST - 1)
                        GoTo 70
                    End If
                Next j
            Next i

            N_LIST = XList.GetUpperBound(0)

            ' Despite the L and R names, YList_L holds the reference stage's surface and YList_R
            ' the current stage's, both sampled at each merged x.
            ReDim YList_L(N_LIST)
            ReDim YList_R(N_LIST)

            For i = 0 To N_LIST
                YList_L(i) = Y_Surface(REF_N, XList(i), ST(REF_N), MyW, P3, False)
                YList_R(i) = Y_Surface(MyN, XList(i), ST(MyN), MyW, P3, False)
            Next i
            For i = 0 To N_LIST - 1
                ' Trapezoid of the height difference over one strip. Differences of −1 and −3
                ' across a width of 2 give −4, which adds 4 to the cut area. A positive result,
                ' where the current surface is higher, counts as backfill.
                A_seg = ((YList_R(i + 1) - YList_L(i + 1)) + YList_R(i) - YList_L(i)) * (XList(i + 1) - XList(i)) / 2
                If A_seg <= 0 Then
                    A_Exc += Math.Abs(A_seg)
                Else
                    A_Back += Math.Abs(A_seg)
                End If
            Next i
        End If
        'RIGHT SIDE
        N1 = ST(REF_N).SurfaceR.GetUpperBound(0)
        ' The right side repeats the left-side steps with SurfaceR and adds into the same A_Exc
        ' and A_Back.
        N2 = ST(MyN).SurfaceR.GetUpperBound(0)
        ReDim XList(N1 + N2 + 1)
        ReDim YList_L(N1 + N2 + 1)

        For i = 0 To N1
            XList(i) = ST(REF_N).SurfaceR(i).X
        Next i
        For i = N1 + 1 To N1 + N2 + 1
            XList(i) = ST(MyN).SurfaceR(i - N1 - 1).X
        Next i

        N_Int = -1
        For i = 0 To N1 - 1
            X1_f1 = ST(REF_N).SurfaceR(i).X
            Y1_f1 = ST(REF_N).SurfaceR(i).Y
            X2_f1 = ST(REF_N).SurfaceR(i + 1).X
            Y2_f1 = ST(REF_N).SurfaceR(i + 1).Y
            m1 = (Y2_f1 - Y1_f1) / (X2_f1 - X1_f1)
            For j = 0 To N2 - 1
                X1_f2 = ST(MyN).SurfaceR(j).X
                Y1_f2 = ST(MyN).SurfaceR(j).Y
                X2_f2 = ST(MyN).SurfaceR(j + 1).X
                Y2_f2 = ST(MyN).SurfaceR(j + 1).Y
                If (Y2_f2 - Y1_f2) / (X2_f2 - X1_f2) <> m1 Then

                    If LineSegmentsIntesect(X1_f1, Y1_f1, X2_f1, Y2_f1, X1_f2, Y1_f2, X2_f2,
                                         Y2_f2, xint, yint) = True Then
                        N_Int += 1
                        ReDim Preserve INT_list(N_Int)
                        INT_list(N_Int) = xint
                    End If
                End If
            Next j
        Next i

        If N_Int >= 0 Then
            ReDim Preserve XList(N1 + N2 + 2 + N_Int)
            For i = N1 + N2 + 2 To N1 + N2 + 2 + N_Int
                XList(i) = INT_list(i - N1 - N2 - 2)
            Next i
        End If
        N_LIST = XList.GetUpperBound(0)
        For i = 0 To N_LIST
            For j = i + 1 To N_LIST
                If XList(j) < XList(i) Then
                    tmp = XList(i)
                    XList(i) = XList(j)
                    XList(j) = tmp
                End If
            Next j
        Next i
71:     N_LIST = XList.GetUpperBound(0)
        For i = 0 To N_LIST - 1
            For j = j + 1 To N_LIST
                If XList(i) = XList(j) Then
                    'remove
                    For JJ = j To N_LIST - 1
                        XList(JJ) = XList(JJ + 1)
                    Next JJ
                    ReDim Preserve XList(N_LIST - 1)
                    GoTo 71
                End If
            Next j
        Next i

        N_LIST = XList.GetUpperBound(0)

        ReDim YList_L(N_LIST)
        ReDim YList_R(N_LIST)

        For i = 0 To N_LIST
            YList_L(i) = Y_Surface(REF_N, XList(i), ST(REF_N), MyW, P3, False)
            YList_R(i) = Y_Surface(MyN, XList(i), ST(MyN), MyW, P3, False)
        Next i
        For i = 0 To N_LIST - 1
            A_seg = ((YList_R(i + 1) - YList_L(i + 1)) + YList_R(i) - YList_L(i)) * (XList(i + 1) - XList(i)) / 2
            If A_seg <= 0 Then
                A_Exc += Math.Abs(A_seg)
            Else
                A_Back += Math.Abs(A_seg)
            End If
        Next i

        'ROCK CALC
        Dim Rock1 As Double = A_Rock(ST(REF_N), MyB, MyI, P3)
        ' Each A_Rock value is the rock area lying under that stage's surfaces. The clipped drop
        ' from reference to current is the rock removed in this step, and it is never negative.
        Dim Rock2 As Double = A_Rock(ST(MyN), MyB, MyI, P3)

        A_seg = Rock1 - Rock2
        A_seg = Math.Max(A_seg, 0)
        Q_Rock = A_seg
        ' Rock is taken out of the total cut so that soil and rock are priced separately. Backfill
        ' is returned unchanged.
        Q_SoilEXC = A_Exc - Q_Rock
        Q_Back = A_Back

    End Sub

    ''' <summary>
    ''' Sums the rock area below a stage's left and right surfaces. Each rock layer of the boring
    ''' becomes a horizontal band, and A_SEGMENT measures how much of that band lies under each
    ''' surface segment.
    ''' </summary>
    Public Function A_Rock(ST As MOD_StageClass.Stage, MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim N As Integer = MyB.Nlayers()
        Dim N_Layers_R As Integer = -1
        Dim YT() As Double
        Dim YB() As Double
        Dim i, J As Integer
        ' Layers are read from index 1 to Nlayers. A layer's band runs from its own elevation EL
        ' down to the next layer's EL.
        For i = 1 To N
            If P3.Soils(MyB.MyLayers(i).LayerIndx).SoilType = SoilTypes.Rock Then
                N_Layers_R += 1
                ReDim Preserve YT(N_Layers_R)
                ReDim Preserve YB(N_Layers_R)
                If i < N Then
                    YT(N_Layers_R) = MyB.MyLayers(i).EL
                    YB(N_Layers_R) = MyB.MyLayers(i + 1).EL
                Else
                    YT(N_Layers_R) = MyB.MyLayers(i).EL
                    ' The last layer has no layer below it, so its bottom is the smaller of
                    ' MyI.Bottom and its own EL. If the bottom is not below EL, the band has no
                    ' height.
                    YB(N_Layers_R) = Math.Min(MyI.Bottom, MyB.MyLayers(i).EL)
                End If
            End If
        Next i
        Dim A_RockTotal As Double
        Dim N1 As Integer
        Dim N2 As Integer
        Dim A_RG As Double
        ' With no rock layer in the boring, the total stays 0.
        If N_Layers_R >= 0 Then
            N1 = ST.SurfaceL.GetUpperBound(0)
            N2 = ST.SurfaceR.GetUpperBound(0)
            For i = 0 To N_Layers_R
                For J = 0 To N1 - 1
                    A_RG = A_SEGMENT(ST.SurfaceL(J).X, ST.SurfaceL(J).Y, ST.SurfaceL(J + 1).X,
                                                   ST.SurfaceL(J + 1).Y, YT(i), YB(i))
                    A_RockTotal += A_RG
                Next J
                For J = 0 To N2 - 1
                    A_RG = A_SEGMENT(ST.SurfaceR(J).X, ST.SurfaceR(J).Y, ST.SurfaceR(J + 1).X,
                                                   ST.SurfaceR(J + 1).Y, YT(i), YB(i))
                    A_RockTotal += A_RG
                Next J
            Next i
        End If

        Return A_RockTotal
    End Function

    ''' <summary>
    ''' Returns the part of the band between YB and YT that lies below the straight segment from
    ''' (x1,y1) to (x2,y2), within the segment's x range, floored at 0.
    ''' </summary>
    Public Function A_SEGMENT(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef YT As Double,
                              ByRef YB As Double) As Double

        Dim A As Double = 0
        ' A vertical segment has no width and so no area; returning here also avoids the slope
        ' division.
        If x2 = x1 Then Return A
        Dim m As Double = (y2 - y1) / (x2 - x1)
        ' If the band is wholly above the segment it adds nothing. If it is wholly below the lower
        ' end, the full band is added: width × (YT − YB).
        If YB >= Math.Max(y1, y2) Then
            A = 0
        ElseIf YT <= Math.Min(y1, y2) Then
            A = (x2 - x1) * (YT - YB)
        Else
            Dim xA, xB As Double
            Try
                ' For a rising segment, the part under the line at height y runs from the line's x
                ' to x2. Each branch adds full-width slices below y1 and tapered slices where the
                ' band crosses the line.
                If y2 >= y1 Then
                    If YT <= y2 And YT > y1 And YB <= y1 Then
                        ' Example: segment (0,0) to (4,4) with YT = 2 and YB = −1. Here xA = 2,
                        ' giving A = 4×1 + (4+2)×2/2 = 10.
                        xA = (YT - y1) / m + x1
                        A = (x2 - x1) * (y1 - YB) + ((x2 - x1) + (x2 - xA)) * (YT - y1) / 2
                        Exit Try
                    ElseIf YT <= y2 And YT >= YB And YB <= y2 And YB >= y1 Then
                        xA = (YB - y1) / m + x1
                        xB = (YT - y1) / m + x1
                        A = (YT - YB) * ((x2 - xB) + (x2 - xA)) / 2
                        Exit Try
                    ElseIf YT > y2 And YB <= y1 Then
                        A = (x2 - x1) * ((y2 - YB) + (y1 - YB)) / 2
                        Exit Try
                    ElseIf YT > y2 And YB < y2 And YB >= y1 Then
                        xA = (YB - y1) / m + x1
                        A = (x2 - xA) * (y2 - YB) / 2
                        Exit Try
                    End If
                End If

                ' For a falling segment, the part under the line runs from x1 to the line's x,
                ' which mirrors the rising cases.
                If y1 > y2 Then
                    If YB <= y2 And YT <= y1 And YT >= y2 Then
                        xA = (YT - y1) / m + x1
                        A = ((xA - x1) + (x2 - x1)) * (YT - y2) / 2 + (x2 - x1) * ((y2 - YB))
                        Exit Try
                    ElseIf YT <= y1 And YT >= y2 And YB <= y1 And YB >= y2 Then
                        xA = (YB - y1) / m + x1
                        xB = (YT - y1) / m + x1
                        A = ((xA - x1) + (xB - x1)) * (YT - YB) / 2
                        Exit Try
                    ElseIf YT >= y1 And YB < y1 And YB >= y2 Then
                        xA = (YB - y1) / m + x1
                        A = (xA - x1) * (y1 - YB) / 2
                        Exit Try
                    ElseIf YT >= y1 And YB <= y2 Then
                        A = (x2 - x1) * ((y2 - YB) + (y1 - YB)) / 2
                        Exit Try
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        ' Band positions that match no branch, and exceptions caught above, return whatever A
        ' holds at that point.
        Return Math.Max(A, 0)
    End Function

End Module
