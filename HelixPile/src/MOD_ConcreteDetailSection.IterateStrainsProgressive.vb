' Builds the axial force and moment interaction envelope of a detailed concrete section about one
' bending angle, storing each point as one row across the parallel arrays Menv, Nenv, eC, eT, sNA,
' NAexists and PHI. IterateStrainsProgressive first clears and re-measures the slices, places
' moment arms, finds the extreme concrete and steel nodes through LocateExtremeFibers, sets tendon
' prestrain for tensioned sections and takes the squash load from PaxialMax. It then sweeps strain
' profiles in four phases, two for each moment sign, calling LocateNeutralAxis for each and
' keeping only results of the wanted sign, then closes the loop back to the starting axial load.
' Slice geometry, reinforcement arrays and result arrays are shared class state, so the reset and
' area steps must run before any strain evaluation.
Partial Module MOD_ConcreteDetailSection

    Partial Class ConcreteDetailedSection


        'angulo principal


#Region "Methods"


        ''' <summary>
        ''' ang is a bending angle in radians, as the pi/2 offset below shows; eCmax is the limiting
        ''' concrete strain and eSmax the limiting steel strain. Every envelope array is rebuilt
        ''' from scratch on each call, so results for a previous angle are lost.
        ''' </summary>
        Public Sub IterateStrainsProgressive(ByRef ang As Double, ByRef eCmax As Double, ByRef eSmax As Double, ByRef RC As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef IsSpiral As Boolean, ByRef CS As ConcreteSection, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)


            ' Dropping the tendon array here makes the Nothing checks in PaxialMax and
            ' LocateExtremeFibers skip tendons entirely.
            If CS.PRS.PrestressType = ConcreteSection.enumPrestress.NONE Then
                MyRBprestress = Nothing
            End If
            ' Only the two tensioned types set hasPrestress, which gates the jacking and prestrain
            ' block below.
            Dim hasPrestress As Boolean
            If CS.PRS.PrestressType = ConcreteSection.enumPrestress.post_tensioned Then hasPrestress = True
            If CS.PRS.PrestressType = ConcreteSection.enumPrestress.pre_tensioned Then hasPrestress = True

            Dim PosFound As Boolean
            Dim NegFound As Boolean
            Dim CTOPMAX, CBOTMAX, CTOPMIN, CBOTMIN, SL, SNLmax As sNodeCl
            CTOPMAX = New sNodeCl
            CBOTMAX = New sNodeCl
            CTOPMIN = New sNodeCl
            CBOTMIN = New sNodeCl
            SNLmax = New sNodeCl

            Dim myN As Double
            Dim maxM As Double
            Dim internalerror As Double

            ResetAllSliceResults()
            CalculateSliceCentroidsAreas()

            PlaceMomentArmsToSlicesAndRebars(PL, ang)

            ' Concrete extremes come back in CTOPMAX and CBOTMAX, steel extremes (bars, tendons,
            ' steel-beam vertices) in CTOPMIN and CBOTMIN; these four nodes are the strain
            ' reference points for every sweep below.
            LocateExtremeFibers(ang, PL, CTOPMAX, CBOTMAX, CTOPMIN, CBOTMIN, PosFound, NegFound)


            If hasPrestress = True Then
                'stress due to jacking
                If CS.PRS.jackAtStressLimit = True Then
                    ' jackPercentage is a percentage of the strand ultimate force, e.g. 75 with
                    ' Pu_strand = 200 gives Pe = 150.
                    For J As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        MyRBprestress(J).Pe = (CS.PRS.jackPercentage * MyRBprestress(J).Pu_strand / 100)
                    Next
                Else


                    ' The default jacking fraction depends on the material type; a type outside
                    ' the three listed leaves Pe unchanged.
                    For J As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        If CS.PRS.PrestressMatType = ConcreteSection.enumPrestressMat.Strand Then
                            MyRBprestress(J).Pe = 0.75 * MyRBprestress(J).Pu_strand

                        ElseIf CS.PRS.PrestressMatType = ConcreteSection.enumPrestressMat.armonico Then
                            MyRBprestress(J).Pe = 0.65 * MyRBprestress(J).Pu_strand
                        ElseIf CS.PRS.PrestressMatType = ConcreteSection.enumPrestressMat.barra Then
                            MyRBprestress(J).Pe = 0.7 * MyRBprestress(J).Pu_strand
                        End If
                    Next
                End If
                calculateLosesLFRD(RC, CBOTMAX, CTOPMAX, CS)
                ' myN and maxM are handed to this prestress strain routine and then to
                ' ReturnStrainAtRebar for each tendon.
                prestress_strain_Concrete_calc(RC, RM, myN, maxM, CBOTMAX, DistanceBetweenNodes(CBOTMAX, CTOPMAX), ang)


                For J As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    ' The arc passed on is the bending angle turned a quarter turn.
                    Dim myARC As Double = ang + (Math.PI / 2)
                    Dim RBstrain As Double = ReturnStrainAtRebar(MyRBprestress(J), CTOPMAX, myARC, CBOTMAX, myN, maxM)
                    ' ep_adapt is ep_f minus the strain prestress produces at the tendon, e.g.
                    ' ep_f = 0.006 and RBstrain = -0.0004 give 0.0064.
                    MyRBprestress(J).ep_adapt = MyRBprestress(J).ep_f - RBstrain
                Next

            End If

            Dim Pmax As Double = PaxialMax(RC, RM, CD, CS, MyI)


            If CD.IsACI = True Then
                ' ACI sections replace the general squash load with the code compression limit,
                ' which also depends on whether the ties are spiral.
                Pmax = ACI_ReturnMaxCompression(Concrete(Me.ConcMatIndex).Fc, RebarSteel(Me.RebarMatIndex).Fb, IsSpiral, CS)
            End If


            Dim LOOPERS As Integer
            Dim looper As Integer
            Dim KI As Double

            Dim NAre, CSL As sNodeCl
            Dim IterL As Double
            Dim IterC, IterPHI As Double
            Dim IterEc, KIstart As Double
            Dim HHoriz As Double

            Dim MAXIT As Integer
            Dim BNC As Boolean
            Dim PosStarted, PointAdded As Boolean

            Dim IterationsTot As Integer

            NAre = New sNodeCl
            ' IterL, one sixth of eCmax, is the opposite-node strain where the two constant-eCmax
            ' sweeps start and end.
            IterL = eCmax / 6
            MAXIT = 100
            If CD.IsACI = True Then
                ' ACI doubles the sample count of each interpolated sweep, from 101 to 201 points.
                MAXIT = 200
            End If
            CSL = New sNodeCl
            ' Result arrays are cleared so rows are appended from index 0; CurrentLine tracks the
            ' last filled row.
            Nenv = Nothing
            Menv = Nothing
            eC = Nothing

            eT = Nothing

            sNA = Nothing
            NAexists = Nothing
            Dim CurrentLine As Integer = -1


            'Diccionario de interpolación equidistante.
            Dim myinterpolationEquispaceDic As Func(Of Integer, Integer, Double, Double, Double) =
    Function(index, totalDivisions, startStrain, endStrain)
        ' Cosine easing, blend = 0.5 * (1 - cos(pi * t)), clusters samples near both ends: with
        ' 100 divisions, index 25 gives t = 0.25 and blend of about 0.146, index 50 gives exactly
        ' the midpoint, and indices 0 and 100 return the start and end strains.
        Dim normalizedIndex As Double = index / totalDivisions
        ' Customize the blend factor (e.g., smooth step)
        Dim blendFactor As Double = 0.5 * (1 - Math.Cos(normalizedIndex * Math.PI))
        Return startStrain + (endStrain - startStrain) * blendFactor
    End Function


            CurrentLine += 1
            ReDim Preserve Menv(CurrentLine)
            ReDim Preserve Nenv(CurrentLine)
            ReDim Preserve eC(CurrentLine)
            ReDim Preserve eT(CurrentLine)
            ReDim Preserve sNA(CurrentLine)
            ReDim Preserve NAexists(CurrentLine)

            ReDim Preserve PHI(CurrentLine)
            ' Row 0 holds the squash load with Menv left at zero.
            Nenv(CurrentLine) = Pmax
            ' The opening row is scaled by the prestress factor only for prestressed ACI sections.
            ' The closing row below repeats this value.
            If CS.PRS.PrestressType <> ConcreteSection.enumPrestress.NONE Then
                If CD.IsACI = True Then
                    Nenv(CurrentLine) = Pmax * LRFD_ReturnPHIprestress(Type, -0.02, -0.02, 0.005)
                End If
            End If

            ' Phase 1 holds eCmax at CTOPMAX while the strain KI at the reference node eases from
            ' IterL to eSmax, tracing the negative-moment branch.
            For looper = 0 To MAXIT
                KI = myinterpolationEquispaceDic(looper, MAXIT, IterL, eSmax)

                ' Non-positive KI is referenced to the extreme concrete node CBOTMAX, positive KI
                ' to the extreme steel node CBOTMIN.
                If KI <= 0 Then
                    CSL = CBOTMAX.clone
                Else
                    CSL = CBOTMIN.clone
                End If

                BNC = False
                HHoriz = 0
                IterC = 0
                NAre = LocateNeutralAxis(eCmax, KI, CTOPMAX, CSL, RC.ec2, RC.ec3, RC.eru, SL, HHoriz, IterC, BNC, CD, IsSpiral, IterPHI, CS, Concrete(ConcMatIndex))

                ' Only negative moments are kept in this phase; any other result adds no row.
                If IterC < 0 Then

                    CurrentLine += 1
                    ReDim Preserve Menv(CurrentLine)
                    ReDim Preserve Nenv(CurrentLine)
                    ReDim Preserve eC(CurrentLine)
                    ReDim Preserve eT(CurrentLine)
                    ReDim Preserve sNA(CurrentLine)
                    ReDim Preserve NAexists(CurrentLine)

                    ReDim Preserve PHI(CurrentLine)
                    Menv(CurrentLine) = IterC

                    ' Axial force is the negated HHoriz, capped at Pmax so no point exceeds the
                    ' squash load.
                    Nenv(CurrentLine) = Math.Min(-HHoriz, Pmax)

                    eC(CurrentLine) = eCmax

                    eT(CurrentLine) = KI

                    PHI(CurrentLine) = IterPHI
                    ' sNA is filled only when a neutral axis was found; otherwise that entry stays
                    ' Nothing and NAexists stays False.
                    If BNC = True Then
                        NAexists(CurrentLine) = True
                        sNA(CurrentLine) = NAre.clone
                    End If

                End If


            Next

            Dim ITERNC As Double

            ITERNC = 0.00025
            ' DIVISIONS is the strain range in 0.00025 steps, rounded to Integer; e.g. eCmax =
            ' -0.003 and eSmax = 0.01 give -52, so LOOPERS = 52.
            Dim DIVISIONS As Integer = (eCmax - eSmax) / ITERNC
            LOOPERS = Math.Abs(DIVISIONS)

            ' Phase 2 holds steel strain at eSmax while the concrete strain moves away from eCmax
            ' by 0.00025 per pass, continuing the negative-moment branch.
            For looper = 1 To LOOPERS


                KI = eSmax

                IterEc = (eCmax) + ITERNC * looper

                CSL = CBOTMIN.clone
                BNC = False
                HHoriz = 0

                IterC = 0
                ' IterPHI is reset to 1 before each call only in this phase.
                IterPHI = 1
                NAre = LocateNeutralAxis(IterEc, KI, CTOPMAX, CSL, RC.ec2, RC.ec3, RC.eru, SL, HHoriz, IterC, BNC, CD, IsSpiral, IterPHI, CS, Concrete(ConcMatIndex))
                If IterC < 0 Then
                    CurrentLine += 1
                    ' After ten passes, a result equal to the previous row in moment and axial
                    ' force ends the sweep; the early CurrentLine increment does no harm because
                    ' CurrentLine is re-read from Menv after the loop.
                    If looper > 10 And IterC = Menv(CurrentLine - 1) And Nenv(CurrentLine - 1) = -HHoriz Then
                        Exit For
                    End If

                    ReDim Preserve Menv(CurrentLine)
                    ReDim Preserve Nenv(CurrentLine)
                    ReDim Preserve eC(CurrentLine)
                    ReDim Preserve eT(CurrentLine)
                    ReDim Preserve sNA(CurrentLine)
                    ReDim Preserve NAexists(CurrentLine)

                    ReDim Preserve PHI(CurrentLine)
                    Menv(CurrentLine) = IterC
                    Nenv(CurrentLine) = Math.Min(-HHoriz, Pmax)
                    eC(CurrentLine) = IterEc
                    eT(CurrentLine) = KI
                    PHI(CurrentLine) = IterPHI
                    If BNC = True Then
                        NAexists(CurrentLine) = True
                        sNA(CurrentLine) = NAre.clone
                    End If
                ElseIf IterC >= 0 Then
                    ' Once the moment reaches zero or turns positive this branch is finished.
                    Exit For
                End If

            Next

            ' Resynchronises CurrentLine with the arrays, discarding any increment left by an
            ' early exit.
            CurrentLine = Menv.GetUpperBound(0)

            ' Reads the second-to-last row, so at least two rows must exist here: a nonzero axial
            ' force there appends a row copying the last row's axial force with zero moment,
            ' otherwise the arrays shrink by one and the last row is dropped.
            Dim appendRow As Boolean = (Nenv(CurrentLine - 1) <> 0)
            If Not appendRow Then
                CurrentLine = CurrentLine - 1
            Else

                CurrentLine = CurrentLine + 1
            End If

            ReDim Preserve Menv(CurrentLine)
            ReDim Preserve Nenv(CurrentLine)


            If appendRow Then Nenv(CurrentLine) = Nenv(CurrentLine - 1)
            ReDim Preserve eC(CurrentLine)
            ReDim Preserve eT(CurrentLine)
            ReDim Preserve NAexists(CurrentLine)
            ReDim Preserve sNA(CurrentLine)


            ReDim Preserve PHI(CurrentLine)


            KIstart = eSmax
            ' KIstart is eSmax clamped to at most zero, so a positive eSmax starts the next sweep
            ' from zero strain.
            If KIstart > 0 Then KIstart = 0


            Dim steps As Double = (eCmax) / (Math.Abs(DIVISIONS))

            LOOPERS = Math.Abs(DIVISIONS)

            ' Phase 3 mirrors phase 2 for positive moment: KI stays eSmax at CTOPMIN while the
            ' strain at CBOTMAX steps down from KIstart by 0.00025, e.g. 0, -0.00025, -0.0005.
            For looper = 1 To LOOPERS
                KI = eSmax

                IterEc = KIstart - 0.00025 * (looper - 1)
                IterEc = Math.Min(IterEc, 0)
                ' Skips a strain pair equal to the row this phase just added, so no duplicate
                ' points are stored.
                If PointAdded = True Then
                    If IterEc = eC(CurrentLine) And KI = eT(CurrentLine) Then
                        Continue For
                    End If
                End If

                ' The phase ends as soon as the step passes eCmax, without evaluating that strain.
                If IterEc < eCmax Then
                    IterEc = eCmax
                    Exit For
                End If


                CSL = CTOPMIN.clone
                BNC = False
                HHoriz = 0

                IterC = 0

                NAre = LocateNeutralAxis(IterEc, KI, CBOTMAX, CSL, RC.ec2, RC.ec3, RC.eru, SL, HHoriz, IterC, BNC, CD, IsSpiral, IterPHI, CS, Concrete(ConcMatIndex))


                If IterC > 0 Then

                    ' The first positive point is preceded by a transition row at the same axial
                    ' force with zero moment and zero strains; that axial force is not capped by
                    ' Pmax.
                    If PosStarted = False Then
                        CurrentLine = CurrentLine + 1
                        ReDim Preserve Menv(CurrentLine)
                        ReDim Preserve Nenv(CurrentLine)
                        ReDim Preserve eC(CurrentLine)
                        ReDim Preserve eT(CurrentLine)
                        ReDim Preserve sNA(CurrentLine)
                        ReDim Preserve NAexists(CurrentLine)
                        ReDim Preserve PHI(CurrentLine)
                        Nenv(CurrentLine) = -HHoriz
                        PHI(CurrentLine) = IterPHI
                        PosStarted = True
                    End If

                    CurrentLine = CurrentLine + 1
                    ReDim Preserve Menv(CurrentLine)
                    ReDim Preserve Nenv(CurrentLine)
                    ReDim Preserve eC(CurrentLine)
                    ReDim Preserve eT(CurrentLine)
                    ReDim Preserve sNA(CurrentLine)
                    ReDim Preserve NAexists(CurrentLine)
                    ReDim Preserve PHI(CurrentLine)

                    If BNC = True Then
                        NAexists(CurrentLine) = True
                        sNA(CurrentLine) = NAre.clone
                    End If
                    Menv(CurrentLine) = IterC
                    Nenv(CurrentLine) = Math.Min(-HHoriz, Pmax)
                    eC(CurrentLine) = IterEc

                    eT(CurrentLine) = KI
                    PHI(CurrentLine) = IterPHI
                    PointAdded = True
                End If

            Next

            ' Phase 4 mirrors phase 1 with eCmax fixed at CBOTMAX and KI eased from eSmax back to
            ' IterL, completing the positive-moment branch.
            For looper = 0 To MAXIT
                KI = myinterpolationEquispaceDic(looper, MAXIT, eSmax, IterL)

                If KI <= 0 Then
                    ' Non-positive KI uses the concrete node CTOPMAX, positive KI the steel node
                    ' CTOPMIN.
                    CSL = CTOPMAX.clone
                Else
                    CSL = CTOPMIN.clone
                End If

                BNC = False
                HHoriz = 0

                IterC = 0
                NAre = LocateNeutralAxis(eCmax, KI, CBOTMAX, CSL, RC.ec2, RC.ec3, RC.eru, SL, HHoriz, IterC, BNC, CD, IsSpiral, IterPHI, CS, Concrete(ConcMatIndex))

                If IterC > 0 Then
                    CurrentLine = CurrentLine + 1
                    ReDim Preserve Menv(CurrentLine)
                    ReDim Preserve Nenv(CurrentLine)
                    ReDim Preserve eC(CurrentLine)
                    ReDim Preserve eT(CurrentLine)
                    ReDim Preserve sNA(CurrentLine)
                    ReDim Preserve NAexists(CurrentLine)
                    ReDim Preserve PHI(CurrentLine)
                    If BNC = True Then
                        NAexists(CurrentLine) = True
                        sNA(CurrentLine) = NAre.clone
                    End If
                    Menv(CurrentLine) = IterC
                    Nenv(CurrentLine) = Math.Min(-HHoriz, Pmax)
                    eC(CurrentLine) = eCmax

                    eT(CurrentLine) = KI
                    PHI(CurrentLine) = IterPHI


                End If
            Next
            CurrentLine = CurrentLine + 1
            ReDim Preserve Menv(CurrentLine)
            ReDim Preserve Nenv(CurrentLine)
            ReDim Preserve eC(CurrentLine)
            ReDim Preserve eT(CurrentLine)
            ReDim Preserve NAexists(CurrentLine)
            ReDim Preserve sNA(CurrentLine)
            ReDim Preserve PHI(CurrentLine)
            ' The closing row carries zero moment, so the envelope returns to its starting point
            ' and forms a closed loop.
            Nenv(CurrentLine) = Nenv(0)


            ' Only AS3600 sections get a PHI adjustment in this method.
            Select Case CD.GeneralType


                Case ConcreteCode.enumGeneralCodeType.AS3600

                    AS3600_2018_AdjustForPHI(PL, CTOPMAX, CBOTMAX, CTOPMIN, CBOTMIN, PosFound, NegFound, RC, RM, CD, CS, MyI)
            End Select

        End Sub


        ''' <summary>
        ''' Slice lists are walked from index 1, so slice 0 of the main polygon and of each
        ''' steel-beam polygon is not reset.
        ''' </summary>
        Public Sub ResetAllSliceResults()

            Dim i As Integer

            For i = 1 To MyPoly.slicedPolygons.Count - 1
                ResetSliceResults(MyPoly.slicedPolygons(i).ResultS)
            Next

            If PolyBeams.Count > 0 Then
                For i = 0 To PolyBeams.Count - 1
                    For j = 1 To PolyBeams(i).slicedPolygons.Count - 1
                        ResetSliceResults(PolyBeams(i).slicedPolygons(j).ResultS)
                    Next
                Next
            End If

        End Sub

        ''' <summary>
        ''' Zeroes force, strain and stress so the next strain evaluation starts from empty slices
        ''' instead of accumulating on old results.
        ''' </summary>
        Public Sub ResetSliceResults(ByRef S As SliceResults)

            'reset results
            S.Force = 0
            S.strain = 0
            S.stress = 0
        End Sub
        ''' <summary>
        ''' Recomputes each slice area with calcArea, walking from index 1 as ResetAllSliceResults
        ''' does; the centroid is touched only for positive areas.
        ''' </summary>
        Private Sub CalculateSliceCentroidsAreas()
            Dim i As Integer


            For i = 1 To MyPoly.slicedPolygons.Count - 1

                MyPoly.slicedPolygons(i).area = MyPoly.slicedPolygons(i).calcArea()
                If MyPoly.slicedPolygons(i).area > 0 Then
                    MyPoly.slicedPolygons(i).centroid = MyPoly.slicedPolygons(i).centroid
                End If

            Next

            If PolyBeams.Count > 0 Then
                For i = 0 To PolyBeams.Count - 1
                    For j = 1 To PolyBeams(i).slicedPolygons.Count - 1
                        PolyBeams(i).slicedPolygons(j).area = PolyBeams(i).slicedPolygons(j).calcArea()
                        If PolyBeams(i).slicedPolygons(j).area > 0 Then
                            PolyBeams(i).slicedPolygons(j).centroid = PolyBeams(i).slicedPolygons(j).centroid
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Squash load: concrete area net of bar and tendon area at Fc / gConc plus bars at Fb /
        ''' gSteel, all times ConvFY, plus steel-beam A * Fy * ConvFY, minus summed tendon Pe_f
        ''' times ConvFY. E.g. gross area 1000, bars 20, no tendons or beams, Fc 20, Fy 400 give 980
        ''' * 20 + 20 * 400 = 27600 before ConvFY.
        ''' </summary>
        Public Function PaxialMax(ByRef CM As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef CSEC As ConcreteSection, ByRef MyI As ProjectInformation) As Double

            'es el máximo esfuerzo axial
            'As = refuerzo en fluencia completa
            'Aconc gross Acond - As

            Dim GrossArea As Double = MyPoly.polygons(1).area
            Dim AsComp As Double
            Dim AsTens As Double
            Dim ApsComp As Double
            Dim loadP As Double

            Dim SteelLoad As Double
            Dim Fc As Double = CM.Fc / CD.gConc
            Dim Fy As Double = RM.Fb / CD.gSteel
            'tendon area
            If MyRB IsNot Nothing Then
                For I As Integer = 0 To MyRB.GetUpperBound(0)
                    AsComp += MyRB(I).RB.Ast
                Next
            End If
            If MyRBprestress IsNot Nothing Then
                For I As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    ApsComp += MyRBprestress(I).RB.Ast
                    loadP += MyRBprestress(I).Pe_f
                Next
            End If

            If CSEC.HasSteelBeams = True Then
                If CSEC.SteelBMS IsNot Nothing Then
                    If CSEC.SteelBMS.Count > 0 Then
                        For I As Integer = 0 To CSEC.SteelBMS.Count - 1
                            SteelLoad += CSEC.SteelBMS(I).BM.A * CSEC.SteelBMS(I).BM.Fy * MyI.ConvFY
                        Next
                    End If
                End If
            End If

            PaxialMax = (GrossArea - AsComp - ApsComp) * Fc + AsComp * Fy
            PaxialMax = PaxialMax * MyI.ConvFY

            PaxialMax = PaxialMax + SteelLoad - loadP * MyI.ConvFY

        End Function
        ''' <summary>
        ''' Tension limit: the concrete term is multiplied by zero, leaving bars at Fb without
        ''' gSteel times ConvFY, plus steel-beam load, minus tendon Pe_f without ConvFY.
        ''' </summary>
        Public Function PTensionMax(ByRef CM As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef CSEC As ConcreteSection, ByRef MyI As ProjectInformation) As Double

            'es el máximo esfuerzo axial
            'As = refuerzo en fluencia completa
            'Aconc gross Acond - As

            Dim steelArea As Double
            Dim GrossArea As Double
            Dim AsComp As Double
            Dim AsTens As Double
            Dim ApsComp As Double
            Dim loadP As Double
            Dim SteelLoad As Double
            Dim Fy As Double = RM.Fb
            'tendon area
            If MyRB IsNot Nothing Then
                For I As Integer = 0 To MyRB.GetUpperBound(0)
                    AsComp += MyRB(I).RB.Ast
                Next
            End If
            If MyRBprestress IsNot Nothing Then
                For I As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    ApsComp += MyRBprestress(I).RB.Ast
                    loadP += MyRBprestress(I).Pe_f
                Next
            End If

            If CSEC.HasSteelBeams = True Then
                If CSEC.SteelBMS IsNot Nothing Then
                    If CSEC.SteelBMS.Count > 0 Then
                        For I As Integer = 0 To CSEC.SteelBMS.Count - 1
                            SteelLoad += CSEC.SteelBMS(I).BM.A * CSEC.SteelBMS(I).BM.Fy * MyI.ConvFY

                        Next
                    End If
                End If
            End If

            PTensionMax = (GrossArea - AsComp - ApsComp) * 0 + AsComp * Fy
            PTensionMax = PTensionMax * MyI.ConvFY

            PTensionMax = PTensionMax + SteelLoad - loadP

        End Function
        ''' <summary>
        ''' Found flags are cleared first so they reflect only this call; concrete extremes come
        ''' from polygon 1 vertices, while bars, tendons and steel-beam vertices are all passed the
        ''' same RBmax, RBmin pair and flags.
        ''' </summary>
        Public Sub LocateExtremeFibers(ByRef ang As Double, ByRef SL As sNodeCl, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef RBmax As sNodeCl, ByRef RBmin As sNodeCl, ByRef RBfoundMax As Boolean, ByRef RBfoundMin As Boolean)
            Dim CH1, CH2 As Boolean


            RBfoundMax = False
            RBfoundMin = False

            Dim Conc() As sNodeCl = MyPoly.polygons(1).vertex.ToArray()
            ExtremeNodesFromAxis(Conc, SL, ang, SNmax, SNmin, CH1, CH2)

            If MyRB IsNot Nothing Then
                ExtremeReinforcementNodesFromAxis(MyRB, SL, ang, RBmax, RBmin, RBfoundMax, RBfoundMin)

            End If

            If MyRBprestress IsNot Nothing Then
                Dim sMinPrestress As New sNodeCl
                Dim sMaxPrestress As New sNodeCl
                ExtremeReinforcementNodesFromAxis(MyRBprestress, SL, ang, RBmax, RBmin, RBfoundMax, RBfoundMin)

            End If


            If PolyBeams.Count > 0 Then
                For J = 0 To PolyBeams.Count - 1
                    Conc = PolyBeams(J).polygons(1).vertex.ToArray()
                    ExtremeNodesFromAxis(Conc, SL, ang, RBmax, RBmin, RBfoundMax, RBfoundMin)
                Next
            End If

        End Sub

#End Region
    End Class

End Module
