' Builds a section's axial–moment interaction envelope at a given neutral-axis angle by sweeping
' strain profiles across the section and recording each resulting (moment, axial) pair. Both
' routines first reset slice results, compute slice centroids and moment arms, and locate the
' extreme fibers TN, BN, TF and BF, then call LocateNeutralAxis with a compressive strain, a
' second strain and two pivot nodes. IterateStrains fills the shared arrays Menv, Nenv, eC, eT,
' sNA, NAexists and PHI in four sweeps: negative moments first, then positive moments, with
' zero-moment rows at the start, the end and where the moment changes sign. Prestress strands in
' MyRBprestress get their effective force and strain offset before any sweep runs.
' IterateStrainsOnePoint evaluates only one strain profile and clears Nenv and Menv.
Imports System.Math
Partial Module MOD_ConcreteDetailSection

    Partial Public Class ConcreteDetailedSection
        Public Sub IterateStrains(ByRef ang As Double, ByRef eCmax As Double, ByRef eSmax As Double, ByRef RC As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As MOD_ConcreteCode.ConcreteCode, ByRef IsSpiral As Boolean, ByRef CS As ConcreteSection, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            '///////////// checks
            If CS.PRS.PrestressType = ConcretePrestress.enumPrestressType.NonPrestress Then MyRBprestress = Nothing
            ' Only pre- and post-tensioned sections go through the prestress force, loss and
            ' strain-offset step below.
            Dim CalcPrestress As Boolean
            If CS.PRS.PrestressType = ConcretePrestress.enumPrestressType.PreTension Then
                CalcPrestress = True
            End If
            If CS.PRS.PrestressType = ConcretePrestress.enumPrestressType.PostTension Then
                CalcPrestress = True
            End If
            Dim TN As New sNodeCl
            Dim BN As New sNodeCl
            Dim TF As New sNodeCl
            Dim BF As New sNodeCl
            Dim cenP As New sNodeCl
            Dim ExtremeFlag1 As Boolean
            Dim ExtremeFlag2 As Boolean


            ' These four calls must run in this order: slice results are cleared, centroids and
            ' areas computed, moment arms placed for this angle, and then the extreme fibers
            ' found. Every later call to LocateNeutralAxis depends on the fibers found here.
            ResetAllSliceResults()
            CalculateSliceCentroidsAreas()
            PlaceMomentArmsToSlicesAndRebars(PL, ang)
            LocateExtremeFibers(ang, PL, TN, BN, TF, BF, ExtremeFlag1, ExtremeFlag2)

            Dim PaxMax As Double

            '/////////// prestress
            If CalcPrestress Then
                ' The effective force Pe is either the jacking percentage of Pu_strand, or a fixed
                ' fraction chosen by PrestressMatType. For example, type 1 with Pu_strand = 100
                ' gives Pe = 65. Any other type leaves Pe unchanged.
                If CS.PRS.jackAtStressLimit Then
                    For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        MyRBprestress(i).Pe = CS.PRS.jackPercentage * MyRBprestress(i).Pu_strand / 100
                    Next
                Else
                    For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        If CS.PRS.PrestressMatType = 0 Then
                            MyRBprestress(i).Pe = 0.75 * MyRBprestress(i).Pu_strand
                        ElseIf CS.PRS.PrestressMatType = 1 Then
                            MyRBprestress(i).Pe = 0.65 * MyRBprestress(i).Pu_strand
                        ElseIf CS.PRS.PrestressMatType = 2 Then
                            MyRBprestress(i).Pe = 0.7 * MyRBprestress(i).Pu_strand
                        End If
                    Next
                End If
                ' Losses are applied before the concrete prestrain is computed, so the strain
                ' offsets below use the reduced force.
                calculateLosesLFRD(RC, BN, TN, CS)
                Dim PrsStrainA As Double
                Dim PrsStrainB As Double
                ' The prestress strain in the concrete is returned as two values, PrsStrainA and
                ' PrsStrainB, over the depth from BN to TN. Each strand's ep_adapt is its ep_f
                ' minus the concrete strain at that strand's position.
                prestress_strain_Concrete_calc(RC, RM, PrsStrainA, PrsStrainB, BN, DistanceBetweenNodes(BN, TN), ang)
                For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    Dim RebarStrain As Double = ReturnStrainAtRebar(MyRBprestress(i), TN, ang + Math.PI / 2, BN, PrsStrainA, PrsStrainB)
                    MyRBprestress(i).ep_adapt = MyRBprestress(i).ep_f - RebarStrain
                Next
            End If

            '///////////

            PaxMax = PaxialMax(RC, RM, CD, CS, MyI)
            If CD.IsACI Then
                PaxMax = ACI_ReturnMaxCompression(Concrete(ConcMatIndex).Fc, RebarSteel(RebarMatIndex).Fb, IsSpiral, CS)
            End If
            'resert zero
            Dim CNA As New sNodeCl
            Dim StepCmp As Double
            Dim SubIncs As Integer
            ' ACI uses a finer sweep (200 steps against 100). The first tension strain is one
            ' sixth of eCmax.
            SubIncs = 100
            If CD.IsACI Then SubIncs = 200
            StepCmp = eCmax / 6
            Dim cenTop As New sNodeCl
            ' The envelope arrays are emptied here and then grown one row at a time with ReDim
            ' Preserve. Row 0 is the pure-compression point, with its moment left at 0.
            Nenv = Nothing
            Menv = Nothing
            eC = Nothing
            eT = Nothing
            sNA = Nothing
            NAexists = Nothing
            Dim ix As Integer = -1
            ix = ix + 1

            ReDim Preserve Menv(ix)
            ReDim Preserve Nenv(ix)
            ReDim Preserve eC(ix)
            ReDim Preserve eT(ix)
            ReDim Preserve sNA(ix)
            ReDim Preserve NAexists(ix)
            ReDim Preserve PHI(ix)
            Nenv(ix) = PaxMax
            '/////////////////////////Prestress
            If CS.PRS.PrestressType <> ConcretePrestress.enumPrestressType.NonPrestress Then
                ' For prestressed sections under ACI, the first row is scaled by the factor
                ' LRFD_ReturnPHIprestress returns for the fixed strain arguments.
                If CD.IsACI Then Nenv(ix) = PaxMax * LRFD_ReturnPHIprestress(Type, -0.02, -0.02, 0.005)
            End If


            '/////////////////////////////////
            'calculate
            Dim ln As Integer
            Dim Eps As Double
            Dim MyPP As sNodeCl
            Dim CenterCom As sNodeCl
            Dim D As Double
            Dim MyMom As Double
            Dim MyPHI As Double
            Dim Poss As Boolean
            ' First sweep: compression stays at eCmax while the other strain moves linearly from
            ' StepCmp to eSmax. Only negative moments are kept.
            For ln = 0 To SubIncs 'tension

                ' Example: eCmax = -0.003, eSmax = 0.01 and SubIncs = 100 give StepCmp = -0.0005.
                ' Then ln = 0 gives Eps = -0.0005, ln = 50 gives 0.00475, and ln = 100 gives 0.01.
                Eps = StepCmp + (eSmax - StepCmp) * ln / SubIncs

                ' While the second strain is still compressive, it pivots at BN; once it is
                ' tensile, it pivots at BF.
                If Eps <= 0 Then
                    MyPP = BN.clone
                Else
                    MyPP = BF.clone
                End If
                D = 0
                MyMom = 0
                Poss = False
                CNA = LocateNeutralAxis(eCmax, Eps, TN, MyPP, RC.ec2, RC.ec3, RC.eru, CenterCom, D, MyMom, Poss, CD, IsSpiral, MyPHI, CS, Concrete(ConcMatIndex))
                If MyMom < 0.0 Then
                    ix = ix + 1
                    ReDim Preserve Menv(ix)
                    ReDim Preserve Nenv(ix)
                    ReDim Preserve eC(ix)
                    ReDim Preserve eT(ix)
                    ReDim Preserve sNA(ix)
                    ReDim Preserve NAexists(ix)
                    ReDim Preserve PHI(ix)
                    Menv(ix) = MyMom
                    ' Min caps the stored axial at PaxMax. sNA and NAexists are filled only when
                    ' LocateNeutralAxis reports a neutral axis (Poss).
                    Nenv(ix) = Min(-D, PaxMax)
                    eC(ix) = eCmax
                    eT(ix) = Eps
                    PHI(ix) = MyPHI
                    If Poss = True Then
                        NAexists(ix) = True
                        sNA(ix) = CNA.clone
                    End If
                End If
            Next


            '////////////////////////////////////////////////////////////
            'in between sections
            Dim MaxSweep As Double = 0.00025
            ' The step count comes from converting the strain gap to Integer, and it is negative
            ' when eCmax < eSmax, which is why Abs is used. For example, (-0.003 - 0.01) / 0.00025
            ' = -52, giving 52 steps.
            Dim Incss As Integer = (eCmax - eSmax) / MaxSweep
            Dim cComp As Double
            ' Second sweep: tension stays at eSmax while compression eases from eCmax toward zero
            ' by 0.00025 per step. The sweep stops at the first moment that is not negative.
            For ln = 1 To Abs(Incss)
                Eps = eSmax
                cComp = eCmax + MaxSweep * ln
                MyPP = BF.clone
                D = 0
                MyMom = 0
                Poss = False
                MyPHI = 1 + 0
                CNA = LocateNeutralAxis(cComp, Eps, TN, MyPP, RC.ec2, RC.ec3, RC.eru, CenterCom, D, MyMom, Poss, CD, IsSpiral, MyPHI, CS, Concrete(ConcMatIndex))
                If MyMom < 0.0 Then
                    ix = ix + 1
                    If ln > 10 And MyMom = Menv(ix - 1) And Nenv(ix - 1) = -D Then
                        Exit For
                    End If
                    ReDim Preserve Menv(ix)
                    ReDim Preserve Nenv(ix)
                    ReDim Preserve eC(ix)
                    ReDim Preserve eT(ix)
                    ReDim Preserve sNA(ix)
                    ReDim Preserve NAexists(ix)
                    ReDim Preserve PHI(ix)
                    Menv(ix) = MyMom
                    Nenv(ix) = Min(-D, PaxMax)
                    eC(ix) = cComp
                    eT(ix) = Eps
                    PHI(ix) = MyPHI
                    If Poss = True Then 'check poss
                        NAexists(ix) = True
                        sNA(ix) = CNA.clone
                    End If
                Else
                    If MyMom >= 0 Then Exit For
                End If
            Next
            ' ix is re-read from the array bound because the early exit above can leave it one
            ' past the last row.
            ix = Menv.GetUpperBound(0)
            ' When the row before last has a nonzero axial, a row is appended with moment 0 and
            ' the last row's axial. Otherwise the last row is dropped.
            Dim appendRow As Boolean = (Nenv(ix - 1) <> 0)
            If Not appendRow Then
                ix = ix - 1
            Else
                ix = ix + 1
            End If

            ReDim Preserve Menv(ix)
            ReDim Preserve Nenv(ix)
            If appendRow Then Nenv(ix) = Nenv(ix - 1)
            ReDim Preserve eC(ix)
            ReDim Preserve eT(ix)
            ReDim Preserve NAexists(ix)
            ReDim Preserve sNA(ix)
            ReDim Preserve PHI(ix)

            '////////////////////////////////////////////////////////////
            'Compression
            Dim cMC As Double
            Dim BigIteration As Boolean
            Dim ComNul As Boolean


            ' Third sweep, on the opposite face: compression starts at min(eSmax, 0) and grows by
            ' 0.00025 per step, with BN and TF as the pivots. For example, with eSmax > 0 and
            ' eCmax = -0.003, steps 1 to 13 run from 0 to -0.003, and step 14 (-0.00325) exits.
            cMC = eSmax
            If cMC > 0 Then cMC = 0
            For ln = 1 To Abs(Incss)
                Eps = eSmax
                cComp = cMC - 0.00025 * (ln - 1)
                cComp = Min(cComp, 0)
                ' Once a point has been recorded (ComNul), a strain pair equal to the last stored
                ' row is skipped.
                If Not ComNul OrElse Not (cComp = eC(ix) And Eps = eT(ix)) Then
                    If cComp < eCmax Then
                        cComp = eCmax
                        Exit For
                    End If
                    MyPP = TF.clone
                    D = 0
                    MyMom = 0
                    Poss = False
                    CNA = LocateNeutralAxis(cComp, Eps, BN, MyPP, RC.ec2, RC.ec3, RC.eru, CenterCom, D, MyMom, Poss, CD, IsSpiral, MyPHI, CS, Concrete(ConcMatIndex))
                    If MyMom > 0.0 Then
                        ' Before the first positive moment is stored, an extra row is added with
                        ' moment 0 and the uncapped axial -D, so the envelope crosses the axial
                        ' axis there.
                        If Not BigIteration Then
                            ix = ix + 1
                            ReDim Preserve Menv(ix)
                            ReDim Preserve Nenv(ix)
                            ReDim Preserve eC(ix)
                            ReDim Preserve eT(ix)
                            ReDim Preserve sNA(ix)
                            ReDim Preserve NAexists(ix)
                            ReDim Preserve PHI(ix)
                            Nenv(ix) = -D
                            PHI(ix) = MyPHI
                            BigIteration = True
                        End If

                        ix = ix + 1
                        ReDim Preserve Menv(ix)
                        ReDim Preserve Nenv(ix)
                        ReDim Preserve eC(ix)
                        ReDim Preserve eT(ix)
                        ReDim Preserve sNA(ix)
                        ReDim Preserve NAexists(ix)
                        ReDim Preserve PHI(ix)
                        If Poss = True Then 'check poss
                            NAexists(ix) = True
                            sNA(ix) = CNA.clone
                        End If
                        Menv(ix) = MyMom
                        Nenv(ix) = Min(-D, PaxMax)
                        eC(ix) = cComp
                        eT(ix) = Eps
                        PHI(ix) = MyPHI
                        ComNul = True
                    End If
                End If
            Next

            '////////////////////////////////////////////////////////////
            'end zero sections
            For ln = 0 To SubIncs 'tension

                Eps = eSmax + (-eSmax + StepCmp) * ln / SubIncs

                If Eps <= 0 Then
                    MyPP = TN.clone
                Else
                    MyPP = TF.clone
                End If
                D = 0
                MyMom = 0
                Poss = False
                CNA = LocateNeutralAxis(eCmax, Eps, BN, MyPP, RC.ec2, RC.ec3, RC.eru, CenterCom, D, MyMom, Poss, CD, IsSpiral, MyPHI, CS, Concrete(ConcMatIndex))
                If MyMom > 0 Then 'pure tension fail
                    ix = ix + 1

                    ReDim Preserve Menv(ix)
                    ReDim Preserve Nenv(ix)
                    ReDim Preserve eC(ix)
                    ReDim Preserve eT(ix)
                    ReDim Preserve sNA(ix)
                    ReDim Preserve NAexists(ix)

                    ReDim Preserve PHI(ix)
                    If Poss = True Then 'check poss
                        NAexists(ix) = True
                        sNA(ix) = CNA.clone
                    End If

                    Menv(ix) = MyMom
                    Nenv(ix) = Min(-D, PaxMax)
                    eC(ix) = eCmax
                    eT(ix) = Eps
                    PHI(ix) = MyPHI
                End If
            Next

            ' The final row repeats row 0's axial with moment 0, closing the envelope back at pure
            ' compression.
            ix = ix + 1
            ReDim Preserve Menv(ix)
            ReDim Preserve Nenv(ix)
            ReDim Preserve eC(ix)
            ReDim Preserve eT(ix)
            ReDim Preserve sNA(ix)
            ReDim Preserve NAexists(ix)
            ReDim Preserve PHI(ix)

            Nenv(ix) = Nenv(0)

            ' Only GeneralType 3 post-processes the finished rows, using the same extreme fibers
            ' and flags.
            Select Case CD.GeneralType
                Case 3 'as ACI
                    AS3600_2018_AdjustForPHI(PL, TN, BN, TF, BF, ExtremeFlag1, ExtremeFlag2, RC, RM, CD, CS, MyI)
            End Select
        End Sub
        ''' <summary>
        ''' Computes one (moment, axial) pair for a given compressive strain eCmax and second strain
        ''' eT, with no prestress setup and no PaxMax cap. The eT parameter shadows the class array
        ''' eT, so that array is left untouched. On Error Resume Next lets any runtime error pass
        ''' silently, leaving ResultMoment and ResultAxial at whatever they last held, starting at
        ''' 0. Nenv and Menv are cleared, so an envelope from IterateStrains does not survive this
        ''' call. The pivot is BN for eT &lt;= 0 and BF otherwise, as in the first sweep. The axial
        ''' is returned as D itself, whereas the envelope stores -D, so the two have opposite signs.
        ''' </summary>
        Public Sub IterateStrainsOnePoint(ByRef ang As Double, ByRef eCmax As Double, ByRef eT As Double, ByRef RC As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef ResultMoment As Double, ByRef ResultAxial As Double, ByRef CD As MOD_ConcreteCode.ConcreteCode, ByRef IsSpiral As Boolean, ByRef MyPHI As Double, ByRef CS As ConcreteSection, ByRef MyConc As StructuralMaterial)
            On Error Resume Next
            '////////////
            Dim TN As New sNodeCl
            Dim BN As New sNodeCl
            Dim TF As New sNodeCl
            Dim BF As New sNodeCl
            Dim ExtremeFlag1 As Boolean
            Dim ExtremeFlag2 As Boolean


            ResetAllSliceResults()
            CalculateSliceCentroidsAreas()
            PlaceMomentArmsToSlicesAndRebars(PL, ang)
            LocateExtremeFibers(ang, PL, TN, BN, TF, BF, ExtremeFlag1, ExtremeFlag2)

            'resert zero
            Dim CNA As New sNodeCl
            Dim cen As New sNodeCl
            Dim cenTop As New sNodeCl
            Nenv = Nothing
            Menv = Nothing

            Dim cap As New sNodeCl
            ResultAxial = 0
            ResultMoment = 0

            Dim MyPP As sNodeCl
            If eT <= 0 Then MyPP = BN.clone Else MyPP = BF.clone

            Dim b As Boolean
            LocateNeutralAxis(eCmax, eT, TN, MyPP, RC.ec2, RC.ec3, RC.eru, cap, ResultAxial, ResultMoment, b, CD, IsSpiral, MyPHI, CS, MyConc)
        End Sub
    End Class

End Module
