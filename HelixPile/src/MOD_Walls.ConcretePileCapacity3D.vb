' Computes design-check ratios for concrete piles and diaphragm walls by comparing each result
' point's moment and axial demand with capacities read from interaction envelopes. Each check
' routine first builds one section per Diaphragm entry with Set_Dummy_ConcreteSectionsFromWall. It
' turns each section into a detailed section that generates the envelope, copies the envelope
' back, and reads the capacities at zero axial load. Each result point then finds its section
' through SlabIndex, re-reads the capacities at its own axial load, and writes StressCheckM,
' StressCheck, MultL and MultR at column MyN. When GFRP is used outside a serviceability run, a
' separate loop also checks the demand against the AASHTO cracking-based minimum moment. The last
' routine builds a rectangular section's user rebar layers from its top and bottom bar sets.
Imports System.Math
Imports MathNet
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MOD_RCsolver_Calculations
Imports HelixPile.MOD_GRPD_Design_Codes
Imports HelixPile.MODprojectInfo
Partial Module MOD_Walls

    ''' <summary>
    ''' Checks pile bending about two perpendicular axes (M and MYY) and their vector sum, plus
    ''' combined axial and bending where MyP(i) is nonzero. MyN selects the results column and FS
    ''' scales every ratio. Results are written into MyW.
    ''' </summary>
    Public Sub Concrete_Pile_Mcapacity3D(ByVal MyN As Integer,
                                        ByRef MyW As MOD_WallBeamResults.WallBeamResults,
                                        ByVal MyP() As Double,
                                        ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial,
                                        ByRef DS As MOD_DesignSection.DesignSection, ByRef CC As MOD_ConcreteCode.ConcreteCode,
                                        ByRef FS As Double, ByRef MyWsec As Wall, ByRef PHI_GFRP As Double, ByRef IsSLS As Boolean, ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim dblRL As Double
        Dim dblLL As Double
        Dim dblRT As Double
        Dim dblLT As Double
        Dim dblLR As Double
        Dim dblSumB As Double
        Dim AxialCap As Double
        Dim VertCap As Double
        Dim AxialGenCap As Double
        Dim VertGenCap As Double
        Dim AxialCapY As Double
        Dim VertCapY As Double
        Dim AxialGenCapY As Double
        Dim VertGenCapY As Double
        Dim VertCapY2 As Double

        ' Only the code selection and concrete code index are set on this solver before it is
        ' passed to the section builder.
        Dim RC As New RCSolver
        Dim i_Conc As Integer = DS.ConcCodeIndex
        Dim CCODE As Integer
        ' When none of the three flags match, or CC.IsCSA is true, CCODE keeps its default of 0.
        If CC.IsACI Then
            CCODE = 2 'RCSolver.RC_Solver.ACI_318_14
        ElseIf CC.IsEC2 Then
            CCODE = 0 'RCSolver.RC_Solver.EC2_2004_2014
        ElseIf CC.IsCSA Then
        End If

        RC.Code_Selected = CCODE
        RC.CurrentConcreteCode = i_Conc

        ' nop is the upper bound, so every per-section array below has nop+1 entries, one per
        ' Diaphragm entry.
        Dim nop As Integer = MyWsec.Diaphragm.GetUpperBound(0) '0 HD wall
        Dim Conc_left(nop) As ConcreteSection
        Dim Conc_right(nop) As ConcreteSection
        Dim Conc_leftD(nop) As ConcreteDetailedSection
        Dim Conc_rightD(nop) As ConcreteDetailedSection
        Dim M_left_Vert_cap(nop) As Double
        Dim M_right_Vert_cap(nop) As Double
        Dim M_left_Hor_cap(nop) As Double
        Dim M_right_Hor_cap(nop) As Double
        ' This integer selects the section layout passed to Set_Dummy_ConcreteSectionsFromWall.
        ' Every class index except 40 uses 4.
        Dim idum As Integer = 4
        If MyWsec.WallTypeClassIndex = 40 Then
            idum = 0 'straight Diaphragm
        End If

        ' The same sections are built twice. The left set is later processed at angle 0 and the
        ' right set at PI/2, so the right set gives the capacities paired with MYY.
        Set_Dummy_ConcreteSectionsFromWall(RC, MyWsec, Conc_left, i_Conc, False, idum, False, MyI)
        Set_Dummy_ConcreteSectionsFromWall(RC, MyWsec, Conc_right, i_Conc, False, idum, False, MyI)

        ' The order matters in each step: GenerateEnvelope must run before Menv and Nenv are
        ' copied into the plain section, because DetermineAllowableMomentsFromEnvelope reads the
        ' envelope from that section.
        For i = 0 To nop
            Conc_leftD(i) = New ConcreteDetailedSection
            Conc_leftD(i).SetFromConcreteSection(Conc_left(i), 0.0, True, True, True, 0, True, 1, MCONC, MREB, MyI)
            Conc_leftD(i).GenerateEnvelope(MREB, MCONC, Conc_left(i), MOD_Concrete.ConcreteCodes(i_Conc), PHI_GFRP, MyI, False, False, 0.0)
            Array_Copy(Conc_leftD(i).Menv, Conc_left(i).Menv, -1.0)
            Array_Copy(Conc_leftD(i).Nenv, Conc_left(i).Nenv, -1.0)

            ' Passing 0.0 as the axial load gives the pure-bending capacities, which are used for
            ' points that carry no axial load.
            Call DetermineAllowableMomentsFromEnvelope(Conc_left(i), M_left_Hor_cap(i), M_left_Vert_cap(i), 0.0, True) 'both vert and hor moment

            Conc_rightD(i) = New ConcreteDetailedSection
            Conc_rightD(i).SetFromConcreteSection(Conc_right(i), PI / 2, True, True, True, 0, True, 1, MCONC, MREB, MyI)
            Conc_rightD(i).GenerateEnvelope(MREB, MCONC, Conc_right(i), MOD_Concrete.ConcreteCodes(i_Conc), PHI_GFRP, MyI, False, False, 0.0)
            Array_Copy(Conc_rightD(i).Menv, Conc_right(i).Menv, -1.0)
            Array_Copy(Conc_rightD(i).Nenv, Conc_right(i).Nenv, -1.0)

            Call DetermineAllowableMomentsFromEnvelope(Conc_right(i), M_right_Hor_cap(i), M_right_Vert_cap(i), 0.0, True)
        Next i

        ' Each entry stays 0 unless the GFRP branch fills it, and only that branch reads it.
        Dim GFRP_MIN(nop) As Double

        ' Control leaves through one of two labelled loops. The non-GFRP loop ends with Exit Sub,
        ' so only one of the two loops ever runs.
        If MyWsec.UseGFRP And IsSLS = False Then
            For i = 0 To nop
                GFRP_MIN(i) = CDbl(GFRP_DesignCode.AASHTO_MinFactoredMoment_FromConcCracking(MCONC, Conc_left(i), DS.ProjectInfo, 0.0))
            Next i
            GoTo gotGFRP
        Else
            GoTo not_GFRP
        End If
not_GFRP:
        For i = 0 To MyW.Nd
            ' A Nothing DoNotUseBaseWall array means no point is excluded. Excluded points keep
            ' whatever check values they held before.
            If MyW.DoNotUseBaseWall Is Nothing OrElse MyW.DoNotUseBaseWall(i, MyN) = False Then

                ' SlabIndex maps result point i to the section whose capacities apply. It must
                ' stay within 0..nop.
                dblRL = M_left_Hor_cap(MyW.SlabIndex(i))
                dblLL = M_left_Vert_cap(MyW.SlabIndex(i))

                ' The first ratio uses the strong-axis moment M and the left-set capacities. The
                ' next two checks can only raise StressCheckM through Max.
                MyW.StressCheckM(i, MyN) = WALL_STR_CHECK(MyW.M(i, MyN), dblRL, dblLL, FS) 'right
                MyW.StressCheck(i, MyN) = MyW.StressCheckM(i, MyN)

                ' These default to the left-set capacities in case the total moment is zero. For a
                ' nonzero moment they are replaced by angle-weighted values.
                Dim dblRT2 As Double 'enveloping values
                Dim dblLT2 As Double 'enveloping values
                dblLT2 = dblRL
                dblRT2 = dblLL


                dblRT = M_right_Hor_cap(MyW.SlabIndex(i))
                dblLT = M_right_Vert_cap(MyW.SlabIndex(i))

                MyW.StressCheckM(i, MyN) = Max(WALL_STR_CHECK(MyW.MYY(i, MyN), dblRT, dblLT, FS), MyW.StressCheckM(i, MyN)) 'right
                MyW.StressCheck(i, MyN) = Max(MyW.StressCheckM(i, MyN), MyW.StressCheck(i, MyN)) 'right

                'Check for total biaxial
                Dim dblMT As Double
                ' Resultant of the two moment components. For example, M=30 and MYY=40 give
                ' dblMT=50.
                dblMT = Sqrt(MyW.M(i, MyN) ^ 2 + MyW.MYY(i, MyN) ^ 2)

                Dim dblAngle As Double = 0.0
                If dblMT <> 0.0 Then
                    dblAngle = FindAnglefromX(MyW.M(i, MyN), MyW.MYY(i, MyN), 0.0, 0.0)
                    ' Elliptical blend of the two axis capacities at the resultant angle. At 0 the
                    ' result is dblRL, and at 90 degrees it is dblRT. For RL=100, RT=60 and 45
                    ' degrees, the result is sqrt(5000+1800)≈82.5.
                    dblLT2 = Sqrt(dblRL ^ 2 * Abs(Cos(dblAngle)) ^ 2 + dblRT ^ 2 * Abs(Sin(dblAngle)) ^ 2)
                    dblRT2 = Sqrt(dblLL ^ 2 * Cos(dblAngle) ^ 2 + dblLT ^ 2 * Sin(dblAngle) ^ 2)
                    MyW.StressCheckM(i, MyN) = Max(WALL_STR_CHECK(dblMT, dblLT2, dblRT2, FS), MyW.StressCheckM(i, MyN)) 'right
                    MyW.StressCheck(i, MyN) = Max(MyW.StressCheckM(i, MyN), MyW.StressCheck(i, MyN)) 'right
                End If

                ' With axial load present, the capacities are re-read from the envelopes at
                ' MyP(i). These replace the zero-axial values in dblRL, dblLL, dblRT and dblLT,
                ' including for MultR and MultL below.
                If MyP(i) <> 0.0 Then

                    ' The capacity variables are passed again here so the call writes in the
                    ' values taken at axial load MyP(i).
                    DetermineAllowableMomentsFromEnvelope(Conc_left(MyW.SlabIndex(i)), dblRL, dblLL, MyP(i), True) 'CheckGENV, use envelope
                    DetermineAllowableMomentsFromEnvelope(Conc_right(MyW.SlabIndex(i)), dblRT, dblLT, MyP(i), True) 'CheckGENV, use envelope

                    'calculate moment capacity of total bending magnitude
                    If dblMT <> 0.0 Then
                        'Calculate adjusted dblLT2 and dblRT2
                        dblLT2 = Sqrt(dblRL ^ 2 * Abs(Cos(dblAngle)) ^ 2 + dblRT ^ 2 * Abs(Sin(dblAngle)) ^ 2)
                        dblRT2 = Sqrt(dblLL ^ 2 * Cos(dblAngle) ^ 2 + dblLT ^ 2 * Sin(dblAngle) ^ 2)
                        ' The weighted capacity of the biaxial resultant at this axial load
                        ' becomes StressCheckM. This replaces the earlier Max values rather than
                        ' combining with them.
                        dblLR = WALL_STR_CHECK(dblMT, dblLT2, dblLT2, FS)
                        MyW.StressCheckM(i, MyN) = dblLR 'This is compressive overal biaxially bent axial check
                        ' The outputs AxialCap and VertCap are the capacities along the load
                        ' vector (M, P) for the left set. The next call gives the same for (MYY,
                        ' P) on the right set.
                        Conc_left(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_left(MyW.SlabIndex(i)),
                                                                                        AxialCap, VertCap, AxialGenCap, VertGenCap,
                                                                                        MyW.M(i, MyN), MyP(i), False) 'Same for both and doesnt affect our results
                        Conc_right(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_right(MyW.SlabIndex(i)),
                                                                                        AxialCapY, VertCapY, AxialGenCapY, VertGenCapY,
                                                                                        MyW.MYY(i, MyN), MyP(i), False) 'Same for both and doesnt affect our results
                        'Now we have to adjust Vert capacities
                        VertCapY2 = Abs(VertCap * Cos(dblAngle)) + Abs(VertCapY * Sin(dblAngle))
                        Try
                            ' Ratio of the factored load-vector length to the capacity-vector
                            ' length. For example, dblMT=30, P=40, AxialCap=80, VertCapY2=60 and
                            ' FS=1.5 give 1.5×50/100=0.75.
                            dblSumB = FS * Sqrt(dblMT ^ 2 + MyP(i) ^ 2) / Sqrt(AxialCap ^ 2 + (VertCapY2) ^ 2)
                        Catch ex As Exception
                            dblSumB = 100.0
                        End Try
                    Else
                        ' With no bending at all, only the axial ratio matters. For example, P=40,
                        ' AxialCap=80 and FS=1.5 give 0.75.
                        MyW.StressCheckM(i, MyN) = 0.0
                        Conc_left(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_left(MyW.SlabIndex(i)),
                                                                                        AxialCap, VertCap, AxialGenCap, VertGenCap,
                                                                                        MyW.M(i, MyN), MyP(i), False) 'Same for both and doesnt affect our results
                        dblSumB = FS * Abs(MyP(i) / AxialCap)
                    End If
                    ' StressCheck keeps the larger of the bending ratio and the axial-bending
                    ' ratio.
                    MyW.StressCheck(i, MyN) = Max(MyW.StressCheckM(i, MyN), dblSumB)
                End If

                ' With user rebars, the two sides take separate capacities. Otherwise both take
                ' dblRL, so FS=1.5 and dblRL=150 give 100 for each.
                If Conc_left(MyW.SlabIndex(i)).UseUserRebars Then
                    MyW.MultR(i, MyN) = dblRL / FS 'S_MID top here
                    MyW.MultL(i, MyN) = dblLL / FS 'S_MID bottom here
                Else
                    MyW.MultR(i, MyN) = dblRL / FS 'S_MID  top here
                    MyW.MultL(i, MyN) = dblRL / FS 'S_MID  top here
                End If

            End If
        Next i
        Exit Sub
gotGFRP:
        ' The GFRP loop checks only the strong-axis moment M; MYY and the biaxial resultant are
        ' not used here.
        For i = 0 To MyW.Nd
            ' FS is copied per point into Fss, and the results divide by the copy. The axial ratio
            ' below uses FS directly.
            Dim Fss As Double = FS

            ' On this path DoNotUseBaseWall is indexed directly, so it must be allocated.
            If MyW.DoNotUseBaseWall(i, MyN) = False Then

                dblRL = M_left_Hor_cap(MyW.SlabIndex(i))
                dblLL = M_left_Vert_cap(MyW.SlabIndex(i))
                If Conc_left(MyW.SlabIndex(i)).UseUserRebars Then
                    MyW.StressCheckM(i, MyN) = WALL_STR_CHECK(MyW.M(i, MyN), dblRL, dblLL, Fss) 'right
                Else
                    ' Without user rebars, dblRL is used for both sides of the check.
                    MyW.StressCheckM(i, MyN) = WALL_STR_CHECK(MyW.M(i, MyN), dblRL, dblRL, Fss) 'right
                End If
                MyW.StressCheck(i, MyN) = MyW.StressCheckM(i, MyN)

                If MyP(i) <> 0.0 Then

                    DetermineAllowableMomentsFromEnvelope(Conc_left(MyW.SlabIndex(i)), dblRL, dblLL, MyP(i), True) 'CheckGENV, use envelope

                    MyW.StressCheckM(i, MyN) = WALL_STR_CHECK(MyW.M(i, MyN), dblRL, If(Conc_left(MyW.SlabIndex(i)).UseUserRebars, dblLL, dblRL), Fss)
                    Conc_left(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_left(MyW.SlabIndex(i)),
                                                                                    AxialCap, VertCap, AxialGenCap, VertGenCap,
                                                                                    MyW.M(i, MyN), MyP(i), False)
                    Try
                        ' Axial and bending ratios are combined as a vector sum. For example,
                        ' M=30, VertCap=60, P=40, AxialCap=80 and FS=1.5 give
                        ' 1.5×sqrt(0.25+0.25)≈1.06.
                        dblSumB = FS * Sqrt((MyW.M(i, MyN) / VertCap) ^ 2 + (MyP(i) / AxialCap) ^ 2)
                    Catch ex As Exception
                        dblSumB = 100.0
                    End Try
                    MyW.StressCheck(i, MyN) = Max(MyW.StressCheckM(i, MyN), dblSumB)
                End If
                'CONDITION FOR USER DEFINED REBAR RATIOS
                'Mcapacity here
                If Conc_left(MyW.SlabIndex(i)).UseUserRebars Then
                    MyW.MultR(i, MyN) = dblRL / Fss 'S_MID top here
                    MyW.MultL(i, MyN) = dblLL / Fss 'S_MID bottom here
                Else
                    MyW.MultR(i, MyN) = dblRL / Fss 'S_MID top here
                    MyW.MultL(i, MyN) = dblRL / Fss 'S_MID  top here
                End If
                ' MultL and MultR now hold the capacities of this point. The demand must exceed
                ' the smaller of the GFRP minimum and the
                ' stored capacity.
                If Abs(MyW.M(i, MyN)) > Min(GFRP_MIN(MyW.SlabIndex(i)), MyW.MultL(i, MyN)) Then
                    ' Demand divided by the lower limit. For example, M=90, GFRP_MIN=120 and
                    ' MultL=80 give 1.125. This ratio applies only when the demand exceeds that
                    ' limit.
                    Dim dblSCM As Double = Abs(MyW.M(i, MyN)) / Min(GFRP_MIN(MyW.SlabIndex(i)), MyW.MultL(i, MyN))
                    ' Math.Max would carry a NaN forward, so a NaN ratio is replaced by the large
                    ' value 100 before it is stored.
                    If Double.IsNaN(dblSCM) Then dblSCM = 100.0
                    MyW.StressCheck(i, MyN) = Max(MyW.StressCheck(i, MyN), dblSCM)
                    MyW.StressCheckM(i, MyN) = dblSCM
                End If

                ' If both side checks trigger, this one overwrites StressCheckM from the MultL
                ' check, while StressCheck keeps the larger of the two.
                If Abs(MyW.M(i, MyN)) > Min(GFRP_MIN(MyW.SlabIndex(i)), MyW.MultR(i, MyN)) Then
                    Dim dblSCM As Double = Abs(MyW.M(i, MyN)) / Min(GFRP_MIN(MyW.SlabIndex(i)), MyW.MultR(i, MyN))
                    If Double.IsNaN(dblSCM) Then dblSCM = 100.0
                    MyW.StressCheck(i, MyN) = Max(MyW.StressCheck(i, MyN), dblSCM)
                    MyW.StressCheckM(i, MyN) = dblSCM
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Single-axis version for diaphragm walls. Capacities come from the section set built for MyW,
    ''' and the results go into MyWres. The GFRP loop repeats the non-GFRP steps and adds the GFRP
    ''' minimum-moment checks.
    ''' </summary>
    Public Sub DiaphragmWall_Mcapacity(ByVal MyN As Integer,
                                       ByRef MyW As Wall,
                                       ByVal MyP() As Double,
                                       ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial,
                                       ByRef DS As MOD_DesignSection.DesignSection, ByRef CC As MOD_ConcreteCode.ConcreteCode,
                                       ByRef FS As Double, ByRef MyWres As MOD_WallBeamResults.WallBeamResults, ByRef PHI_GFRP As Double, ByRef isSLS As Boolean)

        Dim i As Integer

        Dim dblR As Double
        Dim dblL As Double
        Dim dblRL As Double
        Dim dblSumB As Double
        Dim AxialCap As Double
        Dim VertCap As Double
        Dim AxialGenCap As Double
        Dim VertGenCap As Double

        ' The code mapping matches the pile routine, but here CSA has no branch of its own and
        ' keeps the default of 0.
        Dim RC As New RCSolver
        Dim i_Conc As Integer = DS.ConcCodeIndex
        Dim CCODE As Integer
        If CC.IsACI Then
            CCODE = 2 'RCSolver.RC_Solver.ACI_318_14
        ElseIf CC.IsEC2 Then
            CCODE = 0 'RCSolver.RC_Solver.EC2_2004_2014
        End If

        RC.Code_Selected = CCODE
        RC.CurrentConcreteCode = i_Conc

        Dim nop As Integer = MyW.Diaphragm.GetUpperBound(0) '0 HD wall
        Dim Conc_left(nop) As ConcreteSection
        Dim Conc_leftD(nop) As ConcreteDetailedSection
        Dim M_left_Vert_cap(nop) As Double
        Dim M_left_Hor_cap(nop) As Double

        ' Only class indices 20, 29 and 30 fill Conc_left. The envelope loop below relies on those
        ' sections existing.
        Select Case MyW.WallTypeClassIndex
            Case 20 : Set_Dummy_ConcreteSectionsFromWall(RC, MyW, Conc_left, i_Conc, True, 0, True, DS.ProjectInfo)
            Case 29 : Set_Dummy_ConcreteSectionsFromWall(RC, MyW, Conc_left, i_Conc, True, 1, True, DS.ProjectInfo)
            Case 30 : Set_Dummy_ConcreteSectionsFromWall(RC, MyW, Conc_left, i_Conc, True, 2, True, DS.ProjectInfo)
        End Select

        For i = 0 To nop
            Conc_leftD(i) = New ConcreteDetailedSection
            Conc_leftD(i).SetFromConcreteSection(Conc_left(i), 0.0, True, True, False, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
            Conc_leftD(i).GenerateEnvelope(MREB, MCONC, Conc_left(i), MOD_Concrete.ConcreteCodes(i_Conc), PHI_GFRP, DS.ProjectInfo, False, False, 0.0)
            Array_Copy(Conc_leftD(i).Menv, Conc_left(i).Menv, -1.0)
            Array_Copy(Conc_leftD(i).Nenv, Conc_left(i).Nenv, -1.0)

            ' The outputs are in the reverse order from the pile routine. M_left_Vert_cap here
            ' receives what that routine stores as the horizontal capacity, and the reads below
            ' keep this order.
            Call DetermineAllowableMomentsFromEnvelope(Conc_left(i), M_left_Vert_cap(i), M_left_Hor_cap(i), 0.0, True) 'both vert and hor
        Next i
        Dim GFRP_MIN(nop) As Double
        If MyW.UseGFRP And isSLS = False Then
            For i = 0 To nop
                GFRP_MIN(i) = CDbl(GFRP_DesignCode.AASHTO_MinFactoredMoment_FromConcCracking(MCONC, Conc_left(i), DS.ProjectInfo, 0.0))
            Next i
            GoTo gotGFRP
        Else
            GoTo not_gfrp
        End If
not_gfrp:
        For i = 0 To MyWres.Nd
            If MyWres.DoNotUseBaseWall(i, MyN) = False Then
                ' Abs is applied only to the zero-axial capacities. The values re-read at 306 are
                ' used as returned.
                dblL = Abs(M_left_Vert_cap(MyWres.SlabIndex(i)))
                dblR = Abs(M_left_Hor_cap(MyWres.SlabIndex(i))) 'gfrp compatible
                MyWres.StressCheckM(i, MyN) = WALL_STR_CHECK(MyWres.M(i, MyN), dblR, dblL, FS) 'right
                MyWres.StressCheck(i, MyN) = MyWres.StressCheckM(i, MyN) 'right


                If MyP(i) <> 0.0 Then

                    ' The same output order as at 284 is kept, so dblL and dblR are refreshed at
                    ' axial load MyP(i).
                    DetermineAllowableMomentsFromEnvelope(Conc_left(MyWres.SlabIndex(i)), dblL, dblR, MyP(i), True) 'enveloping values, gfrp compatible
                    dblRL = WALL_STR_CHECK(MyWres.M(i, MyN), dblR, dblL, FS)
                    MyWres.StressCheckM(i, MyN) = dblRL 'This is compressive overal biaxially bent axial check

                    Conc_left(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_left(MyWres.SlabIndex(i)),
                                                                                    AxialCap, VertCap, AxialGenCap, VertGenCap,
                                                                                    MyWres.M(i, MyN), MyP(i), False) 'Same for both
                    Try
                        ' For example, M=30, P=40, AxialCap=80, VertCap=60 and FS=1.5 give
                        ' 1.5×50/100=0.75. This is the larger-of partner of StressCheckM on the
                        ' next line that writes StressCheck.
                        dblSumB = FS * Sqrt(MyWres.M(i, MyN) ^ 2 + MyP(i) ^ 2) / Sqrt(AxialCap ^ 2 + VertCap ^ 2)

                    Catch ex As Exception
                        dblSumB = 100.0
                    End Try

                    MyWres.StressCheck(i, MyN) = Max(MyWres.StressCheckM(i, MyN), dblSumB)
                End If

                'CONDITION FOR USER DEFINED REBAR RATIOS
                MyWres.MultL(i, MyN) = dblR / FS 'S_MID top here
                ' MultR takes the capacity read into dblL, and MultL the one in dblR. These are
                ' the axial-adjusted values when MyP(i) is nonzero.
                MyWres.MultR(i, MyN) = dblL / FS 'S_MID  top here
            End If
        Next i

        Exit Sub
gotGFRP:
        ' Every step down to the MultL and MultR assignments matches the non-GFRP loop. Only the
        ' two GFRP minimum checks are added.
        For i = 0 To MyWres.Nd

            If MyWres.DoNotUseBaseWall(i, MyN) = False Then

                dblL = Abs(M_left_Vert_cap(MyWres.SlabIndex(i)))
                dblR = Abs(M_left_Hor_cap(MyWres.SlabIndex(i))) 'gfrp compatible
                MyWres.StressCheckM(i, MyN) = WALL_STR_CHECK(MyWres.M(i, MyN), dblR, dblL, FS) 'right
                MyWres.StressCheck(i, MyN) = MyWres.StressCheckM(i, MyN) 'right

                If MyP(i) <> 0.0 Then

                    DetermineAllowableMomentsFromEnvelope(Conc_left(MyWres.SlabIndex(i)), dblL, dblR, MyP(i), True) 'enveloping values, gfrp compatible
                    dblRL = WALL_STR_CHECK(MyWres.M(i, MyN), dblR, dblL, FS)
                    MyWres.StressCheckM(i, MyN) = dblRL 'This is compressive overal biaxially bent axial check

                    Conc_left(nop).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(Conc_left(MyWres.SlabIndex(i)),
                                                                                    AxialCap, VertCap, AxialGenCap, VertGenCap,
                                                                                    MyWres.M(i, MyN), MyP(i), False) 'Same for both
                    Try
                        dblSumB = FS * Sqrt(MyWres.M(i, MyN) ^ 2 + MyP(i) ^ 2) / Sqrt(AxialCap ^ 2 + VertCap ^ 2)
                    Catch ex As Exception
                        dblSumB = 100.0
                    End Try

                    MyWres.StressCheck(i, MyN) = Max(MyWres.StressCheckM(i, MyN), dblSumB)
                End If
                MyWres.MultL(i, MyN) = dblR / FS 'S_MID top here
                MyWres.MultR(i, MyN) = dblL / FS 'S_MID  top here
                ' As in the pile routine, MultL and MultR here already hold the capacities of
                ' this point.
                If Abs(MyWres.M(i, MyN)) > Min(GFRP_MIN(MyWres.SlabIndex(i)), MyWres.MultL(i, MyN)) Then
                    Dim dblSCM As Double = Abs(MyWres.M(i, MyN)) / Min(GFRP_MIN(MyWres.SlabIndex(i)), MyWres.MultL(i, MyN))
                    If Double.IsNaN(dblSCM) Then dblSCM = 100.0
                    MyWres.StressCheck(i, MyN) = Max(MyWres.StressCheck(i, MyN), dblSCM)
                    MyWres.StressCheckM(i, MyN) = dblSCM
                End If

                If Abs(MyWres.M(i, MyN)) > Min(GFRP_MIN(MyWres.SlabIndex(i)), MyWres.MultR(i, MyN)) Then
                    Dim dblSCM As Double = Abs(MyWres.M(i, MyN)) / Min(GFRP_MIN(MyWres.SlabIndex(i)), MyWres.MultR(i, MyN))
                    If Double.IsNaN(dblSCM) Then dblSCM = 100.0
                    MyWres.StressCheck(i, MyN) = Max(MyWres.StressCheck(i, MyN), dblSCM)
                    MyWres.StressCheckM(i, MyN) = dblSCM
                End If

            End If
        Next i

    End Sub
    ''' <summary>
    ''' Rebuilds SL.UserRebars from scratch. Top layers come first, followed by bottom layers, so
    ''' list index i always equals the position of the layer just added.
    ''' </summary>
    Public Sub ConcreteRect_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)

        ' The upper bounds may be -1 for empty arrays, in which case the matching loop does not
        ' run.
        Dim nt As Integer = SL.RStop.GetUpperBound(0)
        Dim nb As Integer = SL.RSbot.GetUpperBound(0)

        SL.UserRebars.Clear()
        Dim i As Integer
        For i = 0 To nt
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(i).c = SL.RStop(i).C
            ' CInt rounds a fractional bar count to the nearest integer, with ties going to even.
            SL.UserRebars(i).nBars = CInt(SL.RStop(i).N)
            SL.UserRebars(i).R = SL.RStop(i).R
            ' Top layers sit C below the top face. For example, H=60 and C=5 give Y=25, and the
            ' bar line is horizontal because Y2=Y1.
            SL.UserRebars(i).Y1 = SL.H / 2 - SL.RStop(i).C
            SL.UserRebars(i).Y2 = SL.UserRebars(i).Y1
            ' Bars span the width inset by 1.0 on each side. For example, Bf=100 gives X from -49
            ' to 49.
            SL.UserRebars(i).X1 = -SL.Bf / 2 + 1.0
            SL.UserRebars(i).X2 = SL.Bf / 2 - 1.0
        Next i
        ' j counts from 0 through the bottom set while i continues after the last top index. This
        ' gives nb+1 bottom layers at indices nt+1 to nt+nb+1.
        Dim j As Integer = -1
        For i = nt + 1 To nb + nt + 1
            j = j + 1

            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(i).c = SL.RSbot(j).C
            SL.UserRebars(i).nBars = CInt(SL.RSbot(j).N)
            SL.UserRebars(i).R = SL.RSbot(j).R

            ' Bottom layers mirror the top ones. For example, H=60 and C=5 give Y=-25.
            SL.UserRebars(i).Y1 = -SL.H / 2 + SL.RSbot(j).C
            SL.UserRebars(i).Y2 = SL.UserRebars(i).Y1
            SL.UserRebars(i).X1 = -SL.Bf / 2 + 1.0
            SL.UserRebars(i).X2 = SL.Bf / 2 - 1.0

        Next i

    End Sub


End Module
