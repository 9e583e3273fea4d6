' Computes the response of a sliced concrete section, with its bars, prestress strands and steel
' shapes, to a straight strain profile set by two extreme strains across an inclined axis.
' ReturnPlasticMoment sets the order of work: it resets slices, places centroids and moment arms,
' finds the extreme fibers, prepares prestress strains, and then requests left and right
' capacities. LocateNeutralAxis calls GenerateAllSectionStressStrains to fill every slice and bar
' with strain and stress. It then reads those results through IntegrateDetermineResultantForce and
' IntegrateMoments, and applies ACI reduction factors. The extreme-node routines measure signed
' perpendicular offsets from a line using DistanceBetweenNodes and NodePositionFromLine.
Partial Module MOD_ConcreteDetailSection
    Partial Public Class ConcreteDetailedSection
#Region "NeutralLineCalculator"
        ''' <summary>
        ''' Finds the bars lying farthest on each side of the directed line through S at angle ang.
        ''' Each bar's perpendicular distance h is signed by NodePositionFromLine (+1 right, −1
        ''' left), so dst is positive on the right. Because dmin and dmax start at 0, only bars with
        ''' dst ≤ 0 can become the minimum and only bars with dst &gt; 0 can become the maximum. The
        ''' found flags are only ever set True here, so callers must clear them beforehand.
        ''' </summary>
        Public Sub ExtremeReinforcementNodesFromAxis(ByRef SF() As RebarPositioned, ByRef S As sNodeCl, ByRef ang As Double, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef SNmaxFound As Boolean, ByRef SNminFound As Boolean)
            Dim Snmax_temp, SNmin_temp, SL As New sNodeCl
            Dim i As Integer

            Dim dmin, dmax, dst As Double
            Dim h As Double
            Dim k As Integer
            Dim SFP As New sNodeCl
            Snmax_temp = S.clone
            SNmin_temp = S.clone
            dmax = 0
            dmin = 0
            For i = 0 To SF.GetUpperBound(0)
                If FindProjectionPointToLine(S.y, S.x, ang, SF(i).X, SF(i).Y, SL.x, SL.y) = True Then
                    SFP.x = SF(i).X
                    SFP.y = SF(i).Y
                    h = DistanceBetweenNodes(SL, SFP)
                    ' SL first holds the projection foot used for h. It is then overwritten with
                    ' the bar's coordinates, so the side test uses the bar itself and the stored
                    ' clone is the bar position.
                    SL.x = SF(i).X
                    SL.y = SF(i).Y
                    k = NodePositionFromLine(SL, S, ang)
                    dst = h * k
                    ' The test uses "<=", so a bar exactly on the line (dst = 0) still sets
                    ' SNminFound and leaves dmin at 0. On a tie the later bar wins.
                    If dst <= dmin Then
                        SNmin_temp = SL.clone
                        dmin = dst
                        SNminFound = True
                    End If
                    If dst > dmax Then
                        Snmax_temp = SL.clone
                        dmax = dst
                        SNmaxFound = True
                    End If
                End If
            Next
            ' The output is not the bar itself but the point on the normal through S at distance
            ' |dmax| on the right side (ang + 3π/2 = ang − π/2). Example: S=(0,0), ang=0 and a
            ' farthest bar at (3,−4) give dmax=4 and SNmax=(0,−4), up to rounding. The clone's
            ' other fields are kept.
            If SNmaxFound = True Then
                SNmax = Snmax_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2 + Math.PI
                SNmax.x = S.x + Math.Abs(dmax) * Math.Cos(angtemp)
                SNmax.y = S.y + Math.Abs(dmax) * Math.Sin(angtemp)
            End If
            ' This mirrors the maximum case: the minimum is placed on the left normal, at ang +
            ' π/2.
            If SNminFound = True Then
                SNmin = SNmin_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2
                SNmin.x = S.x + Math.Abs(dmin) * Math.Cos(angtemp)
                SNmin.y = S.y + Math.Abs(dmin) * Math.Sin(angtemp)
            End If
        End Sub

        ''' <summary>
        ''' Performs the same search over plain nodes, but the loop starts at index 1, so SF(0) is
        ''' never examined. Distance and side are taken from SF(i) directly. The results are again
        ''' placed on the normal through S rather than at the node.
        ''' </summary>
        Public Sub ExtremeNodesFromAxis(ByRef SF() As sNodeCl, ByRef S As sNodeCl, ByRef ang As Double, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef SNmaxFound As Boolean, ByRef SNminFound As Boolean)

            Dim SNmax_temp, SNmin_temp, SL As New sNodeCl
            Dim i As Integer
            Dim dmin, dmax, dst As Double
            Dim h As Double
            Dim k As Integer
            SNmax_temp = S.clone
            SNmin_temp = S.clone
            For i = 1 To SF.GetUpperBound(0)
                If FindProjectionPointToLine(S.y, S.x, ang, SF(i).x, SF(i).y, SL.x, SL.y) = True Then
                    h = DistanceBetweenNodes(SL, SF(i))
                    k = NodePositionFromLine(SF(i), S, ang)
                    dst = h * k
                    If dst <= dmin Then
                        SNmin_temp = SF(i).clone
                        dmin = dst
                        SNminFound = True
                    End If
                    If dst > dmax Then
                        SNmax_temp = SF(i).clone
                        dmax = dst
                        SNmaxFound = True
                    End If
                End If
            Next
            If SNmaxFound = True Then
                SNmax = SNmax_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2 + Math.PI
                SNmax.x = S.x + Math.Abs(dmax) * Math.Cos(angtemp)
                SNmax.y = S.y + Math.Abs(dmax) * Math.Sin(angtemp)
            End If
            If SNminFound = True Then
                SNmin = SNmin_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2
                SNmin.x = S.x + Math.Abs(dmin) * Math.Cos(angtemp)
                SNmin.y = S.y + Math.Abs(dmin) * Math.Sin(angtemp)
            End If
        End Sub
        ''' <summary>
        ''' This overload tests SminInit and SmaxInit before the array. A seed counts only on its
        ''' expected side (dst ≤ 0 for the minimum, dst &gt; 0 for the maximum). Array nodes then
        ''' replace a seed only if they are at least as far for the minimum, or strictly farther for
        ''' the maximum.
        ''' </summary>
        Public Sub ExtremeNodesFromAxis(ByRef SF() As sNodeCl, ByRef S As sNodeCl, ByRef ang As Double, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef SNmaxFound As Boolean, ByRef SNminFound As Boolean, ByRef SminInit As sNodeCl, ByRef SmaxInit As sNodeCl)

            Dim SNmax_temp, SNmin_temp, SL As New sNodeCl
            Dim i As Integer
            Dim dmin, dmax, dst As Double
            Dim h As Double
            Dim k As Integer
            ' The temporaries start as clones of the seeds. If a seed qualifies and no node beats
            ' it, the seed's clone supplies the output's non-coordinate fields.
            SNmax_temp = SmaxInit.clone
            SNmin_temp = SminInit.clone
            If FindProjectionPointToLine(S.y, S.x, ang, SNmin_temp.x, SNmin_temp.y, SL.x, SL.y) = True Then
                h = DistanceBetweenNodes(SL, SNmin_temp)
                k = NodePositionFromLine(SNmin_temp, S, ang)
                dst = h * k
                If dst <= dmin Then
                    dmin = dst
                    SNminFound = True
                End If
            End If
            If FindProjectionPointToLine(S.y, S.x, ang, SNmax_temp.x, SNmax_temp.y, SL.x, SL.y) Then
                h = DistanceBetweenNodes(SL, SNmax_temp)
                k = NodePositionFromLine(SNmax_temp, S, ang)
                dst = h * k
                If dst > dmax Then
                    dmax = dst
                    SNmaxFound = True
                End If
            End If
            ' The array scan starts at index 1, as in the other overload.
            For i = 1 To SF.GetUpperBound(0)
                If FindProjectionPointToLine(S.y, S.x, ang, SF(i).x, SF(i).y, SL.x, SL.y) = True Then
                    h = DistanceBetweenNodes(SL, SF(i))
                    k = NodePositionFromLine(SF(i), S, ang)
                    dst = h * k
                    If dst <= dmin Then
                        SNmin_temp = SF(i).clone
                        dmin = dst
                        SNminFound = True
                    End If
                    If dst > dmax Then
                        SNmax_temp = SF(i).clone
                        dmax = dst
                        SNmaxFound = True
                    End If
                End If
            Next i
            If SNmaxFound = True Then
                SNmax = SNmax_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2 + Math.PI
                SNmax.x = S.x + Math.Abs(dmax) * Math.Cos(angtemp)
                SNmax.y = S.y + Math.Abs(dmax) * Math.Sin(angtemp)
            End If
            If SNminFound = True Then
                SNmin = SNmin_temp.clone
                Dim angtemp As Double
                angtemp = ang + Math.PI / 2
                SNmin.x = S.x + Math.Abs(dmin) * Math.Cos(angtemp)
                SNmin.y = S.y + Math.Abs(dmin) * Math.Sin(angtemp)
            End If
        End Sub
        ''' <summary>
        ''' Returns the Euclidean distance over x, y and z.
        ''' </summary>
        Public Function DistanceBetweenNodes(ByRef S1 As sNodeCl, ByRef S2 As sNodeCl) As Double
            DistanceBetweenNodes = Math.Sqrt(((S2.x - S1.x) ^ 2 + (S2.y - S1.y) ^ 2 + (S2.z - S1.z) ^ 2))
        End Function
        ''' <summary>
        ''' Returns 1 when S lies right of the directed line through SL at angle ang, −1 when left,
        ''' and 0 when on it. S1 is one unit along the line. With a = S1 − SL and p = S − SL, A1 −
        ''' (A2+A3+A4) reduces to p.x·a.y − a.x·p.y, the negated 2D cross product. Example:
        ''' SL=(0,0), ang=0, S=(0.5,1) gives A1=0 and a sum of 0.5−0.5+1=1, so the result is −1.
        ''' </summary>
        Public Function NodePositionFromLine(ByRef S As sNodeCl, ByRef SL As sNodeCl, ByRef ang As Double) As Integer
            Dim S1 As New sNodeCl
            S1.x = SL.x + Math.Cos(ang)
            S1.y = SL.y + Math.Sin(ang)
            Dim A1 As Double = ((S1.x - SL.x) * (S1.y - SL.y))
            Dim A2 As Double = ((S.x - SL.x) * (S.y - SL.y))
            Dim A3 As Double = ((S1.x - S.x) * (S1.y - S.y))
            Dim A4 As Double = ((S1.x - S.x) * (S.y - SL.y)) * 2
            ' These are exact floating comparisons, so 0 is returned only when the values match
            ' exactly.
            If A1 = (A2 + A3 + A4) Then NodePositionFromLine = 0
            If A1 < (A2 + A3 + A4) Then NodePositionFromLine = -1
            If A1 > (A2 + A3 + A4) Then NodePositionFromLine = 1
        End Function

#End Region
#Region "Sections With Slices"
        ''' <summary>
        ''' For given extreme strains at sCmax and sSmax, this generates all stresses and returns
        ''' the zero-strain node. It writes the axial resultant, its position and the moment to the
        ''' ByRef outputs. Compression is negative throughout: the interpolation branch needs eCmax
        ''' &lt; 0 with eSmax ≥ 0, and the prestress cap below uses Math.Max.
        ''' </summary>
        Public Function LocateNeutralAxis(ByRef eCmax As Double, ByRef eSmax As Double, ByRef sCmax As sNodeCl, ByRef sSmax As sNodeCl, ByRef ec2 As Double, ByRef ec3 As Double, ByRef ecU As Double, ByRef ResultPos As sNodeCl, ByRef ResultAxial As Double, ByRef ResultMoment As Double, ByRef NAexists As Boolean, ByRef CC As ConcreteCode, ByRef IsSpiral As Boolean, ByRef MyPHI As Double, ByRef CS As ConcreteSection, ByRef MyConc As StructuralMaterial) As sNodeCl
            Dim PHI As Double
            Dim SNeutralAxis As New sNodeCl
            MyPHI = 1
            NAexists = False
            ResultAxial = 0
            ResultPos = PL.clone
            Dim Angle As Double = Me.Incline
            Dim PrevEi As Double
            ' Takes a first guess at the zero-strain point. When the strains straddle zero, it
            ' interpolates to strain 0 between the two fibers. In every other case it uses the
            ' midpoint of the two fibers.
            If eSmax >= 0 And eCmax < 0 Then
                PrevEi = 0
                Find_InterValPoint(PrevEi, sCmax.x, sCmax.y, eCmax, sSmax.x, sSmax.y, eSmax, SNeutralAxis.x, SNeutralAxis.y)
            ElseIf eSmax <= 0 And eCmax <= 0 Then
                SNeutralAxis.x = (sSmax.x + sCmax.x) / 2
                SNeutralAxis.y = (sSmax.y + sCmax.y) / 2
            Else
                SNeutralAxis.x = (sSmax.x + sCmax.x) / 2
                SNeutralAxis.y = (sSmax.y + sCmax.y) / 2
            End If
            GenerateAllSectionStressStrains(MyConc, RebarSteel(RebarMatIndex), CC, eCmax, eSmax, sCmax, sSmax, Angle, CS)
            ' SNeutralAxis is passed ByRef to Find_ZeroValFromNodes, whose Boolean result becomes
            ' NAexists.
            NAexists = Find_ZeroValFromNodes(sCmax, sSmax, eCmax, eSmax, SNeutralAxis)
            ' ResultPos is reset to PL before integrating. IntegrateDetermineResultantForce leaves
            ' it untouched when no force group is found, so PL then stands as the position.
            ResultPos = PL.clone
            ResultAxial = IntegrateDetermineResultantForce(ResultPos)
            ResultMoment = IntegrateMoments(GeneralInfo)
            ' When the steel fiber strain is tensile but no bar has IsTensile set, the moment is
            ' zeroed. The check is skipped when MyRB is Nothing or empty, or when eSmax ≤ 0.
            If Not MyRB Is Nothing Then
                If MyRB.GetUpperBound(0) >= 0 AndAlso eSmax > 0 Then
                    Dim IsTens As Boolean = False
                    For i As Integer = 0 To MyRB.GetUpperBound(0)
                        If MyRB(i).IsTensile = True Then
                            IsTens = True
                            Exit For
                        End If
                    Next
                    If IsTens = False Then
                        ResultMoment = 0
                    End If
                End If
            End If
            ' Reduction factors apply only to ACI codes; other codes return nominal values with
            ' MyPHI left at 1. Type 0 passes the yield strain Fb/E to ACI_ReturnPHI; for example,
            ' Fb=420 and E=200000 give 0.0021. Type 1 uses the prestress factor, and type 2 takes
            ' the smaller of the two.
            If CC.IsACI() Then
                If CS.PRS.PrestressType = 0 Then
                    Dim fb_Fe = RebarSteel(RebarMatIndex).Fb / RebarSteel(RebarMatIndex).E
                    PHI = ACI_ReturnPHI(eSmax, fb_Fe, CC, IsSpiral)
                    MyPHI = PHI
                ElseIf CS.PRS.PrestressType = 1 Then
                    PHI = LRFD_ReturnPHIprestress(CS.PRS.PrestressMatType, eSmax, eCmax, 5 / 1000)
                    MyPHI = PHI
                ElseIf CS.PRS.PrestressType = 2 Then
                    Dim fb_Fe = RebarSteel(RebarMatIndex).Fb / RebarSteel(RebarMatIndex).E
                    PHI = Math.Min(ACI_ReturnPHI(eSmax, fb_Fe, CC, IsSpiral), LRFD_ReturnPHIprestress(CS.PRS.PrestressMatType, eSmax, eCmax, 5 / 1000))
                    MyPHI = PHI
                End If
                ResultAxial = ResultAxial * PHI
                ResultMoment = ResultMoment * PHI
                ' For prestressed sections the factored axial force is capped. Since compression
                ' is negative, Math.Max keeps it no more compressive than −FiPrestress·NCo, where
                ' FiPrestress is evaluated at fixed strains of −0.02.
                Dim NCo = ACI_ReturnMaxCompression(MyConc.Fc, RebarSteel(RebarMatIndex).Fb, IsSpiral, CS)
                If CS.PRS.PrestressType <> 0 Then
                    Dim FiPrestress = LRFD_ReturnPHIprestress(Me.Type, -0.02, -0.02, 5 / 1000)
                    ResultAxial = Math.Max(ResultAxial, -FiPrestress * NCo)
                End If
            End If
            ' Recolors slices and bars from the results just generated.
            SetBackColorsToSlices()
            SetBackColorsToRebars()
            Return SNeutralAxis
        End Function
        ''' <summary>
        ''' Returns the net axial force and writes its point of action to ResultantPos. Concrete
        ''' slices all go into the compression group whatever their sign. Bars, strands and
        ''' steel-shape slices are split by sign: positive forces go to tension and the rest to
        ''' compression.
        ''' </summary>
        Function IntegrateDetermineResultantForce(ByRef ResultantPos As sNodeCl) As Double
            Dim Moment_YC As Double = 0
            Dim Moment_XC As Double = 0
            Dim FC As Double = 0

            Dim MomentTens_YC As Double = 0
            Dim MomentTens_XC As Double = 0
            Dim FResult As Double = 0
            Dim RebarFc As Double = 0
            Dim FTensResult As Double = 0
            Dim FBeam, FBeamTens, FBeamComp, FcompResult As Double
            ' Index 0 is skipped. Moment_YC accumulates F·x and Moment_XC accumulates F·y.
            For kk As Integer = 1 To MyPoly.slicedPolygons.Count - 1
                If MyPoly.slicedPolygons(kk).ResultS.Force <> 0 Then
                    FC += MyPoly.slicedPolygons(kk).ResultS.Force
                    Moment_YC += MyPoly.slicedPolygons(kk).ResultS.Force * MyPoly.slicedPolygons(kk).centroid.x
                    Moment_XC += MyPoly.slicedPolygons(kk).ResultS.Force * MyPoly.slicedPolygons(kk).centroid.y
                End If
            Next kk


            If Not MyRB Is Nothing Then
                For i As Integer = 0 To MyRB.GetUpperBound(0)
                    ' FResult collects every bar force, tension or compression, for the net total.
                    FResult += MyRB(i).Fcalc
                    If MyRB(i).Fcalc > 0 Then
                        MomentTens_YC += MyRB(i).Fcalc * MyRB(i).X
                        MomentTens_XC += MyRB(i).Fcalc * MyRB(i).Y
                        FTensResult += MyRB(i).Fcalc
                    Else
                        Moment_YC += MyRB(i).Fcalc * MyRB(i).X
                        Moment_XC += MyRB(i).Fcalc * MyRB(i).Y
                        RebarFc += MyRB(i).Fcalc
                    End If
                Next
            End If
            'prestress
            If Not MyRBprestress Is Nothing Then
                For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    FResult += MyRBprestress(i).Fcalc
                    If MyRBprestress(i).Fcalc > 0 Then
                        MomentTens_YC += MyRBprestress(i).Fcalc * MyRBprestress(i).X
                        MomentTens_XC += MyRBprestress(i).Fcalc * MyRBprestress(i).Y
                        FTensResult += MyRBprestress(i).Fcalc
                    Else
                        Moment_YC += MyRBprestress(i).Fcalc * MyRBprestress(i).X
                        Moment_XC += MyRBprestress(i).Fcalc * MyRBprestress(i).Y
                        RebarFc += MyRBprestress(i).Fcalc
                    End If
                Next
            End If
            ' Steel-shape slices also start at index 1. A zero force adds to neither group.
            If PolyBeams.Count > 0 Then
                For i As Integer = 0 To PolyBeams.Count - 1
                    For kk As Integer = 1 To PolyBeams(i).slicedPolygons.Count - 1
                        Dim F As Double = PolyBeams(i).slicedPolygons(kk).ResultS.Force
                        If F > 0 Then
                            FBeam += F
                            FBeamTens += F
                            MomentTens_YC += F * PolyBeams(i).slicedPolygons(kk).centroid.x
                            MomentTens_XC += F * PolyBeams(i).slicedPolygons(kk).centroid.y
                        ElseIf F <> 0 Then
                            FBeam += F
                            FBeamComp += F
                            Moment_YC += F * PolyBeams(i).slicedPolygons(kk).centroid.x
                            Moment_XC += F * PolyBeams(i).slicedPolygons(kk).centroid.y
                        End If
                    Next
                Next
            End If
            ' FcompResult is the net of every component: all bars and strands (FResult), concrete
            ' (FC) and steel shapes (FBeam).
            FcompResult = FResult + FC + FBeam

            Dim Node1, Node2 As New sNodeCl
            Dim HasN1, HasN2 As Boolean
            Dim d_c As Double

            ' d_c is the compression-group total, so Node2 is that group's force-weighted
            ' centroid.
            d_c = FC + RebarFc + FBeamComp
            If d_c <> 0 Then
                Node2.y = Moment_XC / d_c
                Node2.x = Moment_YC / d_c
                HasN2 = True
            End If
            ' Only positive forces enter the tension sums, so a total above 0 means at least one
            ' tensile member and a safe divisor for Node1.
            If FTensResult + FBeamTens > 0 Then
                Node1.y = MomentTens_XC / (FTensResult + FBeamTens)
                Node1.x = MomentTens_YC / (FTensResult + FBeamTens)
                HasN1 = True
            End If


            ' With both groups present and no net force, the position is midway between the two
            ' centroids. Otherwise it is the total first moment divided by the net force.
            If HasN1 = True And HasN2 = True And FcompResult = 0 Then
                ResultantPos.x = 0.5 * (Node1.x + Node2.x)
                ResultantPos.y = 0.5 * (Node1.y + Node2.y)
            ElseIf HasN1 = True Or HasN2 = True Then
                ResultantPos.x = (Moment_YC + MomentTens_YC) / (FcompResult)
                ResultantPos.y = (Moment_XC + MomentTens_XC) / (FcompResult)
            End If
            IntegrateDetermineResultantForce = FcompResult
        End Function
        ''' <summary>
        ''' Multiplies Fz by the plan distance from Mnode to its projection on the line through S at
        ''' angle ang, then divides by 1000. The projection's Boolean result is not checked. Any
        ''' runtime error jumps to the label, and the function then returns 0.
        ''' </summary>
        Function ReturnMomentFromNodeLine(ByRef Fz As Double, ByRef S As sNodeCl, ByRef Mnode As sNodeCl, ByRef ang As Double) As Double
            Dim xres, yres As Double
            Dim d As Double
            On Error GoTo ErrorHandle
            FindProjectionPointToLine(S.y, S.x, ang, Mnode.x, Mnode.y, xres, yres)
            d = Math.Sqrt(((Mnode.x - xres) ^ 2 + (Mnode.y - yres) ^ 2))
            ReturnMomentFromNodeLine = Fz * d / 1000
ErrorHandle:

        End Function


        ''' <summary>
        ''' Sums force times the stored arm d over concrete slices (from index 0 here), every bar
        ''' and strand, and every nonzero steel-shape slice. The total is scaled by MyI.ConvDX. Each
        ''' term keeps the sign of its force and arm; there is no tension/compression split as in
        ''' the force routine.
        ''' </summary>
        Function IntegrateMoments(ByRef MyI As ProjectInformation) As Double
            Dim MomentConcr, MomentRebartens, Ftotal As Double
            Dim MStlPoly As Double
            For kk As Integer = 0 To MyPoly.slicedPolygons.Count - 1
                If MyPoly.slicedPolygons(kk).ResultS.Force <> 0 Then
                    MomentConcr += MyPoly.slicedPolygons(kk).ResultS.Force * MyPoly.slicedPolygons(kk).centroid.d
                End If
            Next
            If Not MyRB Is Nothing Then
                For i As Integer = 0 To MyRB.GetUpperBound(0)
                    MomentRebartens += MyRB(i).Fcalc * MyRB(i).d
                Next
            End If
            If Not MyRBprestress Is Nothing Then
                For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    MomentRebartens += MyRBprestress(i).Fcalc * MyRBprestress(i).d
                Next
            End If
            Dim KKK As Integer = -1
            Dim FORCES() As Double
            Dim descr() As Double
            Dim yloc() As Double
            Dim ein() As Double
            Dim sigmaN() As Double
            If PolyBeams.Count > 0 Then
                For i As Integer = 0 To PolyBeams.Count - 1
                    For kk As Integer = 0 To PolyBeams(i).slicedPolygons.Count - 1
                        If PolyBeams(i).slicedPolygons(kk).ResultS.Force <> 0 Then
                            ' MStlPoly is one slice's moment, and Ftotal accumulates these moments
                            ' rather than forces.
                            MStlPoly = PolyBeams(i).slicedPolygons(kk).ResultS.Force * PolyBeams(i).slicedPolygons(kk).centroid.d
                            KKK += 1
                            ReDim Preserve FORCES(KKK)
                            ReDim Preserve descr(KKK)
                            ReDim Preserve sigmaN(KKK)
                            ReDim Preserve ein(KKK)
                            ReDim Preserve yloc(KKK)
                            Ftotal += MStlPoly
                            FORCES(KKK) = PolyBeams(i).slicedPolygons(kk).ResultS.Force
                            descr(KKK) = PolyBeams(i).slicedPolygons(kk).centroid.d
                            yloc(KKK) = PolyBeams(i).slicedPolygons(kk).centroid.y
                            ein(KKK) = PolyBeams(i).slicedPolygons(kk).ResultS.strain
                            sigmaN(KKK) = PolyBeams(i).slicedPolygons(kk).ResultS.stress
                        End If
                    Next
                Next
            End If
            Dim Tot As Double = MomentRebartens + MomentConcr + Ftotal
            Return Tot * MyI.ConvDX
        End Function
#End Region
        ''' <summary>
        ''' Computes bending capacities about angle ang in both directions. Slices are reset, and
        ''' areas and centroids recomputed. Arms are then placed from PL, extreme fibers are
        ''' located, prestress strains are prepared, and PaxialMax runs. Last come two
        ''' ReturnPlasticMomentStrengths calls with the tension-side fibers swapped.
        ''' </summary>
        Public Sub ReturnPlasticMoment(ByRef ang As Double, ByRef eCmax As Double, ByRef eSmax As Double, ByRef RC As StructuralMaterial, ByRef RM As StructuralMaterial, ByRef CD As ConcreteCode, ByRef IsSpiral As Boolean, ByRef CS As ConcreteSection, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef MomentCapLeft As Double, ByRef MomentCapRight As Double)
            If CS.PRS.PrestressType = 0 Then
                MyRBprestress = Nothing
            End If

            Dim PrestressMax As Boolean
            ' Types 1 and 2 are both prestressed. The loops below then index MyRBprestress, so it
            ' must be non-null with at least one element.
            If CS.PRS.PrestressType = 1 Then
                PrestressMax = True
            End If
            If CS.PRS.PrestressType = 2 Then
                PrestressMax = True
            End If

            Dim ScpRight, ScpLeft, SctRight, SctLeft As New sNodeCl
            Dim RES_Sc As New sNodeCl
            ResetAllSliceResults()
            CalculateSliceCentroidsAreas()
            PlaceMomentArmsToSlicesAndRebars(PL, ang)

            Dim FoundCC, FoundCT As Boolean
            LocateExtremeFibers(ang, PL, ScpLeft, ScpRight, SctLeft, SctRight, FoundCC, FoundCT)
            Dim bedc_com, bedc_ten As Double
            If PrestressMax = True Then
                ' Sets each strand's effective force. With jackAtStressLimit it is jackPercentage
                ' percent of Pu_strand, so 75 on 200 gives 150. Otherwise it is a fixed fraction
                ' for material type 0, 1 or 2, and any other type leaves Pe unchanged.
                If CS.PRS.jackAtStressLimit = True Then
                    For kt As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        MyRBprestress(kt).Pe = (CS.PRS.jackPercentage * MyRBprestress(kt).Pu_strand) / 100
                    Next
                Else
                    For kt As Integer = 0 To MyRBprestress.GetUpperBound(0)
                        If CS.PRS.PrestressMatType = 0 Then
                            MyRBprestress(kt).Pe = (0.75) * MyRBprestress(kt).Pu_strand
                        ElseIf CS.PRS.PrestressMatType = 1 Then
                            MyRBprestress(kt).Pe = (0.65) * MyRBprestress(kt).Pu_strand
                        ElseIf CS.PRS.PrestressMatType = 2 Then
                            MyRBprestress(kt).Pe = (0.7) * MyRBprestress(kt).Pu_strand
                        End If
                    Next
                End If
                ' Losses come first, then the concrete strains bedc_com and bedc_ten. Each
                ' strand's ep_adapt is then ep_f minus the concrete strain at the strand, taken
                ' along the normal ang + π/2 between ScpLeft and ScpRight.
                calculateLosesLFRD(RC, ScpRight, ScpLeft, CS, Concrete, MyI)
                prestress_strain_Concrete_calc(RC, RM, bedc_com, bedc_ten, ScpRight, DistanceBetweenNodes(ScpRight, ScpLeft), ang)
                For ktemp As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    Dim ecalc = ReturnStrainAtRebar(MyRBprestress(ktemp), ScpLeft, ang + (Math.PI / 2), ScpRight, bedc_com, bedc_ten)
                    MyRBprestress(ktemp).ep_adapt = MyRBprestress(ktemp).ep_f - ecalc
                Next
            End If
            PaxialMax(RC, RM, CD, CS, MyI)

            If CD.IsACI() Then
                Dim CompForce As Double = ACI_ReturnMaxCompression(Concrete(ConcMatIndex).Fc, RebarSteel(RebarMatIndex).Fb, IsSpiral, CS)
            End If
            If CD.IsCSA() Then
                Dim CompForce As Double = CSA_ReturnMaxCompression(Concrete(ConcMatIndex).Fc, RebarSteel(RebarMatIndex).Fb, IsSpiral, CS, MyI)
            End If
            Dim RES_Center As New sNodeCl
            Dim RES_Center2 As New sNodeCl
            Dim IsFullyPlastRIGHT As Boolean
            IsFullyPlastRIGHT = False
            Dim resPHI_L, RES_Axial, RES_PHI_R As Double
            ' The left call passes SctLeft first and the right call swaps the pair. Both share
            ' RES_Center, resPHI_L, RES_Axial, IsFullyPlastRIGHT and RES_PHI_R, so the second call
            ' overwrites whatever the first left in them. Only the two magnitudes are kept
            ' afterwards.
            MomentCapLeft = ReturnPlasticMomentStrengths(eCmax, eSmax, SctLeft, SctRight, RC.ec2, RC.ec3, RC.eru, RES_Center, resPHI_L, RES_Axial, IsFullyPlastRIGHT, CD, IsSpiral, RES_PHI_R, CS, Concrete(ConcMatIndex), RebarSteel, MyI, PL)

            MomentCapRight = ReturnPlasticMomentStrengths(eCmax, eSmax, SctRight, SctLeft, RC.ec2, RC.ec3, RC.eru, RES_Center, resPHI_L, RES_Axial, IsFullyPlastRIGHT, CD, IsSpiral, RES_PHI_R, CS, Concrete(ConcMatIndex), RebarSteel, MyI, PL)
            MomentCapLeft = Math.Abs(MomentCapLeft)
            MomentCapRight = Math.Abs(MomentCapRight)
            Dim Factored_section As Integer = CD.GeneralType
        End Sub

        ''' <summary>
        ''' Fills strain and stress for concrete slices, bars and steel shapes from a straight
        ''' strain profile. The profile is eCmax at sCmax and eTmax at sTmax, measured along the
        ''' normal to ang.
        ''' </summary>
        Public Sub GenerateAllSectionStressStrains(ByRef RC As StructuralMaterial, ByRef RS As StructuralMaterial, ByRef CD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef CS As ConcreteSection)
            Dim alpha1, beta1 As Double
            Dim ECQ_TYPE As Integer = 0
            ' The arguments are in reverse order to the Sub's (alpha1, beta1) parameters. Local
            ' beta1 therefore receives the block intensity and local alpha1 the depth factor.
            ' GenerateAllSliceStressStrains also declares (Beta1, alpha1), so the slice routine's
            ' alpha1 ends up with the intensity; for ACI that is 0.85.
            Set_BlockStress_Parameters(beta1, alpha1, RC.Fc, CD, GeneralInfo, CS.Type)
            ' ECQ_TYPE is 2 for ACI and 0 otherwise. The same value goes to both the slice and bar
            ' routines.
            If CD.IsACI() Then ECQ_TYPE = 2
            ' A zero eru is replaced by a default. RS is ByRef, so the caller's material also
            ' receives it.
            If RS.eru = 0 Then RS.eru = 0.0675
            GenerateAllSliceStressStrains(RC, CD, eCmax, eTmax, sCmax, sTmax, ang, alpha1, beta1, ECQ_TYPE)

            CalculateAllRebarStressesAndStrains(RS, RC, CD, eCmax, eTmax, sCmax, sTmax, ang, alpha1, beta1, ECQ_TYPE)
            Dim SteelSteel As StructuralMaterial
            ' Each steel shape i gets a material built from CS.SteelBMS(i). PolyBeams and
            ' CS.SteelBMS must therefore share indices, with SteelBMS at least as long.
            If Not PolyBeams Is Nothing Then
                For i As Integer = 0 To PolyBeams.Count - 1
                    SteelSteel.E = CS.SteelBMS(i).BM.E
                    SteelSteel.Fb = CS.SteelBMS(i).BM.Fy
                    SteelSteel.eru = 0.0675
                    CalculatePolySteelStressStrain(PolyBeams(i), SteelSteel, CD, eCmax, eTmax, sCmax, sTmax, ang)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Strains are measured along angRADPl, the normal to the axis. polygons(1).ResultS.Force
        ''' is zeroed and then collects the force of every slice with positive area. Slices from
        ''' index 1 are processed, and slices with non-positive area are not updated here.
        ''' </summary>
        Public Sub GenerateAllSliceStressStrains(ByRef RC As StructuralMaterial, ByRef RD As ConcreteCode, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef ang As Double, ByRef Beta1 As Double, ByRef alpha1 As Double, ByRef ECQ_TYPE As Integer)
            Dim angRADPl As Double
            angRADPl = ang + Math.PI / 2

            MyPoly.polygons(1).ResultS.Force = 0
            For kk As Integer = 1 To MyPoly.slicedPolygons.Count - 1
                If MyPoly.slicedPolygons(kk).area > 0 Then
                    GenerateStrainAtConcreteSlice(MyPoly.slicedPolygons(kk), eCmax, eTmax, sCmax, sTmax, angRADPl)
                    CalculateConcreteStressOnSliceDueToStrain(MyPoly.slicedPolygons(kk), RC, RD, Beta1, alpha1, ECQ_TYPE, eCmax)
                    MyPoly.polygons(1).ResultS.Force += MyPoly.slicedPolygons(kk).ResultS.Force
                End If
            Next
            Dim XC(), YC(), EPS(), SigmaC(), AreaC() As Single
            ReDim XC(MyPoly.slicedPolygons.Count - 1)
            ReDim YC(MyPoly.slicedPolygons.Count - 1)
            ReDim EPS(MyPoly.slicedPolygons.Count - 1)
            ReDim SigmaC(MyPoly.slicedPolygons.Count - 1)
            ReDim AreaC(MyPoly.slicedPolygons.Count - 1)
            For ii As Integer = 1 To MyPoly.slicedPolygons.Count - 1
                XC(ii) = MyPoly.slicedPolygons(ii).centroid.x
                YC(ii) = MyPoly.slicedPolygons(ii).centroid.y
                EPS(ii) = MyPoly.slicedPolygons(ii).ResultS.strain
                SigmaC(ii) = MyPoly.slicedPolygons(ii).ResultS.stress
                AreaC(ii) = MyPoly.slicedPolygons(ii).area
            Next
        End Sub

        ''' <summary>
        ''' beta1 defaults to 1, but alpha1 has no default, so a code matching no branch leaves the
        ''' caller's alpha1 unchanged. ACI fixes alpha1 at 0.85, and AS3600-2018 uses 0.9 times its
        ''' alpha2.
        ''' </summary>
        Sub Set_BlockStress_Parameters(ByRef alpha1 As Double, ByRef beta1 As Double, ByRef fc As Double, ByRef C As ConcreteCode, ByRef MyI As ProjectInformation, ByRef ShapeType As Integer)
            beta1 = 1
            If C.IsEC2() Then
                beta1 = EC2_ReturnBlockLamda(fc, MyI)
                alpha1 = EC2_ReturnBlock_n(fc, MyI)
            ElseIf C.IsACI() = True Then
                beta1 = ACI_ReturnB1(fc, MyI)
                alpha1 = 0.85
            ElseIf C.IsAS3600_2018() Then
                beta1 = AS3600_2018_gamma(fc, MyI)
                alpha1 = 0.9 * AS3600_2018_Alpha2(fc, MyI, ShapeType)
            ElseIf C.IsCSA() Then
                beta1 = CSA_ReturnB1(fc, MyI)
                alpha1 = CSA_ReturnA1(fc, MyI)
            End If
        End Sub
        ''' <summary>
        ''' On Error Resume Next means a failing call leaves strain at the 0 set first. A NaN result
        ''' is also forced to 0, and slices with non-positive area stay at 0.
        ''' </summary>
        Public Sub GenerateStrainAtConcreteSlice(ByRef SL As sPolygonCl, ByRef eCmax As Double, ByRef eTmax As Double, ByRef sCmax As sNodeCl, ByRef sTmax As sNodeCl, ByRef angNormal As Double)
            On Error Resume Next
            SL.ResultS.strain = 0
            If SL.area > 0 Then
                SL.ResultS.strain = ReturnStrainAtNode(SL.centroid, sCmax, angNormal, sTmax, eCmax, eTmax)
                If Double.IsNaN(SL.ResultS.strain) = True Then SL.ResultS.strain = 0
            End If
        End Sub
        ''' <summary>
        ''' Projects SL onto the line through S1 at angle ang, and dd is the distance from S1 to the
        ''' foot. DC is the distance from S1 to S2. Find_VALinBetweenX receives dd with the pairs
        ''' (0, e1) and (DC, e2). dd is unsigned, and if the projection fails the function returns
        ''' its default of 0.
        ''' </summary>
        Public Function ReturnStrainAtNode(ByRef SL As sNodeCl, ByRef S1 As sNodeCl, ByRef ang As Double, ByRef S2 As sNodeCl, ByRef e1 As Double, ByRef e2 As Double) As Double
            Dim q As Boolean
            Dim SL1 As New sNodeCl
            q = Snode_FindProjectionPointToLine(S1, ang, SL, SL1)
            If q = True Then
                Dim dd, DB As Double
                dd = DistanceBetweenNodes(SL1, S1)
                Dim DC As Double = DistanceBetweenNodes(S1, S2)
                DB = 0
                ReturnStrainAtNode = Find_VALinBetweenX(dd, DB, e1, DC, e2)
            End If
        End Function
    End Class
End Module
