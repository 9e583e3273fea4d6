Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.XtraCharts
Imports HelixPile.MOD_StructuralRunTime
Imports HelixPile.MODFEMClasses
Imports HelixPile.MOD_DigitsDetermination
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MOD_Materials
Imports TriangleNet.Meshing.Iterators
Imports System.Reflection.Emit
Imports HelixPile.MOD_GFRP_Material

Partial Module MOD_ConcreteDetailSection

    Partial Public Class ConcreteDetailedSection


        '
        ' MOD_Materials.StructuralMaterial is a Class, its values are referenced by reference,
        '   no need to send  a pointer
        ''' <summary>
        ''' Builds the envelope as a closed sequence. It starts at the pure-compression point with
        ''' zero moment, then traces the negative-moment half by raising the tensile strain and then
        ''' relaxing the concrete strain. After a zero-moment crossing point it traces the
        ''' positive-moment half by mirroring the same steps, and it ends back at the
        ''' pure-compression point.
        ''' </summary>
        Public Sub IterateStrainsGFRP(ByRef ang As Double,    'angle of NA in radians
                                    ByRef eCmax As Double,    'maximum strain of concrete in compression, calculated previously
                                    ByRef RC As MOD_Materials.StructuralMaterial, 'material of the super structure
                                    ByRef RM As GFRP_Material, 'material of the reinforcement
                                    ByRef CD As MOD_ConcreteCode.ConcreteCode,    'concrete code to calculate maximum moments
                                    ByRef IsSpiral As Boolean,    'specifies if reinforcement is made of spirals
                                    ByRef CS As MOD_ConcreteSections.ConcreteSection,
                                    ByRef PHI_MAT As Double)   'Used material
            Dim SsMax As New sNodeCl     'extreme concrete fiber on the maximum side of the axis
            Dim SsMin As New sNodeCl     'extreme concrete fiber on the minimum side of the axis
            Dim SrMax As New sNodeCl     'extreme reinforcement on the maximum side of the axis
            Dim SrMin As New sNodeCl     'extreme reinforcement on the minimum side of the axis
            Dim Ss2 As New sNodeCl       'second point of the strain profile
            Dim SN As New sNodeCl        'point on the NA
            '
            Dim MyAxial As Double
            Dim eSt As Double            'strain at the second point of the strain profile
            Dim eCmaxcU As Double
            Dim ecc As Double
            Dim ecT As Double
            Dim Incr As Double
            Dim iSteps As Integer        'number of increments
            '
            Dim i As Integer
            Dim Tmp As Integer
            Dim Found As Boolean 'returns true when the point of the stress is found

            Dim NewN As Double
            Dim FsmaxNew As sNodeCl 'point of the maximum reinforcement tensile stress
            Dim newM As Double
            '
            Dim IncrCompr As Double
            Dim SequenceBreaks As Boolean
            Dim PointRecorded As Boolean
            Dim MyPhimat As Double

            '
            '   reset results
            ResetAllSliceResults()
            '
            '   make sure that the calculation of slice areas and centroids
            '   is completed
            CalculateSliceCentroidsAreas()
            '
            '   place the Moment Arms
            '
            PlaceMomentArmsToSlicesAndRebars(PL, ang)

            '
            '   locate extreme fibers
            '
            Dim FndMax As Boolean
            Dim FndMin As Boolean
            Dim esmax As Double
            '
            MyAxial = PaxialMaxGFRP(RC, RM, CD, CS)
            LocateExtremeFibersGFRP(ang, PL, SsMax, SsMin, SrMax, SrMin, FndMax, FndMin, RM, esmax, PHI_MAT)

            ' The tensile strain limit is three times the largest design rupture strain among the
            ' extreme bars. For example, esmax 0.0088 gives ecT 0.0264, and eCmax -0.003 gives ecc
            ' -0.0005. If no bar is found, esmax stays 0 and ecT is 0.
            ecT = esmax * 3
            ecc = eCmax / 6
            '
            iSteps = 100
            If CD.IsACI Then
                iSteps = 200
            End If
            Incr = (ecT - ecc) / iSteps

            '
            '   reset envelopes
            '
            Nenv = Nothing
            Menv = Nothing
            eC = Nothing
            eT = Nothing
            sNA = Nothing
            NAexists = Nothing
            '
            Tmp = -1
            '
            Tmp += 1
            ReDim Preserve Menv(Tmp)
            ReDim Preserve Nenv(Tmp)
            ReDim Preserve eC(Tmp)
            ReDim Preserve eT(Tmp)
            ReDim Preserve sNA(Tmp)
            ReDim Preserve NAexists(Tmp)
            ReDim Preserve PHI(Tmp)
            ' The first point is axial only; its moment stays at the zero default.
            Nenv(Tmp) = MyAxial


            If CD.IsACI Then

                'this is for unconfined concrete therefore is should correspind to the value of Pmax, not only Pn
                'ACI 318 requires not to exceed Pn(max) = 0.85*Fc*{ Ag-Ast} + Fy'*Ast
                '
                MyAxial = ACI_ReturnMaxCompressionGFRP(Concrete(ConcMatIndex).Fc, IsSpiral, CS)

                ' Under ACI the capped compression replaces the nominal value. MyAxial also caps
                ' the axial force of every later point.
                Nenv(Tmp) = MyAxial
            End If

            '
            '   loop the strain of the second point from eCmax / 6 to ecT
            '
            For i = 0 To iSteps
                ' At i = 0 the strain is ecc and at i = iSteps it is ecT. While it is negative the
                ' whole section is compressed, so the second profile point is a concrete fiber
                ' rather than a bar.
                eSt = ecc + (ecT - ecc) * i / iSteps

                If eSt <= 0 Then
                    Ss2 = SsMin.clone
                Else
                    Ss2 = SrMin.clone
                End If

                '
                '   reset the strengths
                '
                NewN = 0
                newM = 0
                Found = False

                '
                '   locate the neutral axis using the specific combination of strains
                '
                SN = LocateNeutralAxisGFRP(eCmax, eSt, SsMax, Ss2, RC.ec2, RC.ec3, RC.eru, FsmaxNew, NewN, newM, Found, CD, IsSpiral, MyPhimat, CS, Concrete(ConcMatIndex), RM, PHI_MAT)

                '
                '   record outer layer of reinforcement in tension
                '   and rebar forces etc.
                '
                If newM < 0 Then

                    ' Only profiles with a negative moment belong to this half; any other profile
                    ' adds no point.
                    Tmp += 1

                    ReDim Preserve Menv(Tmp)
                    ReDim Preserve Nenv(Tmp)
                    ReDim Preserve eC(Tmp)
                    ReDim Preserve eT(Tmp)
                    ReDim Preserve sNA(Tmp)
                    ReDim Preserve NAexists(Tmp)
                    ReDim Preserve PHI(Tmp)


                    Menv(Tmp) = newM

                    ' Flipping the sign makes compression positive. The Min keeps every point at
                    ' or below the first point, so the envelope never exceeds the axial cap.
                    Nenv(Tmp) = Math.Min(-NewN, MyAxial)

                    eC(Tmp) = eCmax
                    eT(Tmp) = eSt
                    PHI(Tmp) = MyPhimat

                    If Found Then
                        NAexists(Tmp) = True
                        ' When no neutral axis is found, sNA stays Nothing and NAexists stays
                        ' False for this point.
                        sNA(Tmp) = SN.clone
                    End If

                End If

            Next
            '
            '
            '   in this increment the concrete strain is increased while the tensile strain is held at ecT
            '
            Dim Inc2 As Double = 0.00025

            ' This counts the 0.00025 steps between the concrete limit and ecT. For example,
            ' (-0.003 - 0.0264) / 0.00025 = -117.6, which CInt rounds to -118, giving 118 steps.
            ' The sign is discarded.
            Dim FRP_VERT_INC = CInt((eCmax - ecT) / Inc2)
            Dim iCount = Math.Abs(FRP_VERT_INC)
            For i = 1 To iCount

                eSt = ecT
                eCmaxcU = eCmax + Inc2 * i
                Ss2 = SrMin.clone
                '
                '   reset the strengths
                '
                NewN = 0
                newM = 0
                Found = False
                MyPhimat = 1
                '
                '   locate the neutral axis using the specific combination of strains
                '
                SN = LocateNeutralAxisGFRP(eCmaxcU, eSt, SsMax, Ss2, RC.ec2, RC.ec3, RC.eru, FsmaxNew, NewN, newM, Found, CD, IsSpiral, MyPhimat, CS, Concrete(ConcMatIndex), RM, PHI_MAT)

                '
                '   record outer layer of reinforcement in tension
                '   and rebar forces etc.
                '
                If newM < 0 Then

                    ' After the first ten steps, a point identical to the previous one means the
                    ' profile no longer changes the result, so the loop stops.
                    If i > 10 And newM = Menv(Tmp) And Nenv(Tmp) = -NewN Then
                        Exit For
                    End If
                    Tmp += 1
                    ReDim Preserve Menv(Tmp)
                    ReDim Preserve Nenv(Tmp)
                    ReDim Preserve eC(Tmp)
                    ReDim Preserve eT(Tmp)
                    ReDim Preserve sNA(Tmp)
                    ReDim Preserve NAexists(Tmp)
                    ReDim Preserve PHI(Tmp)


                    Menv(Tmp) = newM
                    Nenv(Tmp) = Math.Min(-NewN, MyAxial)
                    eC(Tmp) = eCmaxcU
                    eT(Tmp) = eSt
                    PHI(Tmp) = MyPhimat

                    If Found Then
                        NAexists(Tmp) = True
                        sNA(Tmp) = SN.clone
                    End If
                ElseIf newM >= 0 Then
                    ' The first non-negative moment ends this half; profiles after it belong to
                    ' the other side.
                    Exit For
                End If
            Next

            '
            '   add a point with the previous axial force
            '
            Tmp += 1
            ReDim Preserve Menv(Tmp)
            ReDim Preserve Nenv(Tmp)

            Nenv(Tmp) = Nenv(Tmp - 1)
            ReDim Preserve eC(Tmp)
            ReDim Preserve eT(Tmp)
            ReDim Preserve NAexists(Tmp)
            ReDim Preserve sNA(Tmp)
            ReDim Preserve PHI(Tmp)
            '
            '---------------------------------------------------------------------------------
            '   NOW SIGN CHANGES
            '---------------------------------------------------------------------------------
            IncrCompr = ecT

            ' The relaxed profile starts from a concrete strain of zero whenever ecT is tensile.
            If IncrCompr > 0 Then

                IncrCompr = 0
            End If
            Incr = eCmax / Math.Abs(FRP_VERT_INC)
            SequenceBreaks = False
            For i = 1 To Math.Abs(FRP_VERT_INC)
                eSt = ecT

                ' For i = 1 the strain is 0 and for i = 2 it is -0.00025. The Min keeps it from
                ' going tensile.
                eCmaxcU = IncrCompr - 0.00025 * (i - 1)
                eCmaxcU = Math.Min(eCmaxcU, 0)
                If PointRecorded Then
                    ' This skips a profile whose strains equal those of the last stored point, so
                    ' no duplicate is recorded.
                    If eCmaxcU = eC(Tmp) And eSt = eT(Tmp) Then
                        Continue For
                    End If
                End If
                ' The loop stops once the concrete strain passes the compression limit. With eCmax
                ' -0.003 the last profile used is -0.003.
                If eCmaxcU >= eCmax Then

                    Ss2 = SrMax.clone
                Else
                    eCmaxcU = eCmax

                    Exit For
                End If
                '
                '   Locate neutral axis for minimum strain in tension
                '
                '   reset the strengths
                '
                NewN = 0
                newM = 0
                Found = False
                SN = LocateNeutralAxisGFRP(eCmaxcU, eSt, SsMin, Ss2, RC.ec2, RC.ec3, RC.eru, FsmaxNew, NewN, newM, Found, CD, IsSpiral, MyPhimat, CS, Concrete(ConcMatIndex), RM, PHI_MAT)
                '
                '   record outer layer of reinforcement in tension
                '   and rebar forces etc.
                '
                If newM > 0 Then


                    ' Only before the first positive moment, this adds a point with zero moment
                    ' and the uncapped axial force, so the curve crosses the axis there. Its
                    ' strains stay zero.
                    If SequenceBreaks = False Then
                        Tmp += 1
                        ReDim Preserve Menv(Tmp)
                        ReDim Preserve Nenv(Tmp)
                        ReDim Preserve eC(Tmp)
                        ReDim Preserve eT(Tmp)
                        ReDim Preserve sNA(Tmp)
                        ReDim Preserve NAexists(Tmp)
                        ReDim Preserve PHI(Tmp)

                        Nenv(Tmp) = -NewN
                        PHI(Tmp) = MyPhimat
                        SequenceBreaks = True
                    End If
                    Tmp += 1
                    ReDim Preserve Menv(Tmp)
                    ReDim Preserve Nenv(Tmp)
                    ReDim Preserve eC(Tmp)
                    ReDim Preserve eT(Tmp)
                    ReDim Preserve sNA(Tmp)
                    ReDim Preserve NAexists(Tmp)
                    ReDim Preserve PHI(Tmp)

                    Menv(Tmp) = newM
                    Nenv(Tmp) = Math.Min(-NewN, MyAxial)
                    eC(Tmp) = eCmaxcU
                    eT(Tmp) = eSt
                    PHI(Tmp) = MyPhimat

                    If Found Then
                        NAexists(Tmp) = True
                        sNA(Tmp) = SN.clone
                    End If
                    PointRecorded = True
                End If
            Next
            For i = 0 To iSteps

                ' This mirrors the first loop in reverse, from ecT back to ecc, with SsMin as the
                ' compressed fiber, so the envelope returns toward full compression.
                eSt = ecT + (-ecT + ecc) * i / iSteps
                '
                If eSt <= 0 Then
                    Ss2 = SsMax.clone
                Else
                    Ss2 = SrMax.clone
                End If

                '
                '   reset the strengths
                '
                NewN = 0
                newM = 0
                Found = False
                SN = LocateNeutralAxisGFRP(eCmax, eSt, SsMin, Ss2, RC.ec2, RC.ec3, RC.eru, FsmaxNew, NewN, newM, Found, CD, IsSpiral, MyPhimat, CS, Concrete(ConcMatIndex), RM, PHI_MAT)

                '
                '   record outer layer of reinforcement in tension
                '   and rebar forces etc.
                '
                If newM > 0 Then
                    Tmp += 1
                    ReDim Preserve Menv(Tmp)
                    ReDim Preserve Nenv(Tmp)
                    ReDim Preserve eC(Tmp)
                    ReDim Preserve eT(Tmp)
                    ReDim Preserve sNA(Tmp)
                    ReDim Preserve NAexists(Tmp)
                    ReDim Preserve PHI(Tmp)
                    If Found Then
                        NAexists(Tmp) = True
                        sNA(Tmp) = SN.clone
                    End If
                    Menv(Tmp) = newM
                    Nenv(Tmp) = Math.Min(-NewN, MyAxial)
                    eC(Tmp) = eCmax
                    eT(Tmp) = eSt
                    PHI(Tmp) = MyPhimat
                End If
            Next
            Tmp += 1
            ReDim Preserve Menv(Tmp)
            ReDim Preserve Nenv(Tmp)
            ReDim Preserve eC(Tmp)
            ReDim Preserve eT(Tmp)
            ReDim Preserve sNA(Tmp)
            ReDim Preserve NAexists(Tmp)
            ReDim Preserve PHI(Tmp)
            ' The closing point repeats the first one, at MyAxial with zero moment.
            Nenv(Tmp) = MyAxial

        End Sub


        Public Sub LocateExtremeFibersGFRP(ByRef ang As Double, ByRef SL As sNodeCl, ByRef SNmax As sNodeCl,
                                    ByRef SNmin As sNodeCl, ByRef RBmax As sNodeCl, ByRef RBmin As sNodeCl, ByRef RBfoundMax As Boolean, ByRef RBfoundMin As Boolean, ByRef RM As GFRP_Material, ByRef eSmax As Double, PHI_DESIGN As Double)
            Dim MyNds() As sNodeCl
            '   figure out MaxMin
            '
            RBfoundMax = False
            RBfoundMin = False
            Dim FndMin As Boolean
            Dim FndMax As Boolean
            ' The concrete outline is taken from the polygon at index 1 of MyPoly.
            MyNds = MyPoly.polygons.Item(1).vertex.ToArray()
            ExtremeNodesFromAxis(MyNds, SL, ang, SNmax, SNmin, FndMin, FndMax)


            '
            '   reinforcement
            '
            If MyRB IsNot Nothing Then
                ExtremeReinforcementNodesFromAxisGFRP(MyRB, SL, ang, RBmax, RBmin, RBfoundMax, RBfoundMin, eSmax, PHI_DESIGN, RM)
            End If
            '
            '   steel section if not cocnrete
            '
            If PolyBeams.Count > 0 Then
                For p = 0 To PolyBeams.Count - 1
                    MyNds = PolyBeams.Item(p).polygons.Item(1).vertex.ToArray()
                    ExtremeNodesFromAxis(MyNds, SL, ang, RBmax, RBmin, RBfoundMax, RBfoundMin)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Finds the bars with the largest signed distance on each side of the axis through S. It
        ''' also returns the largest design rupture strain among the bars selected along the way.
        ''' The found flags are only ever set True here, so the caller must reset them.
        ''' </summary>
        Public Sub ExtremeReinforcementNodesFromAxisGFRP(ByRef SF() As RebarPositioned, ByRef S As sNodeCl, ByRef ang As Double, ByRef SNmax As sNodeCl, ByRef SNmin As sNodeCl, ByRef SNmaxFound As Boolean, ByRef SNminFound As Boolean, ByRef eSmax As Double, ByRef PHI_DESIGN As Double, ByRef RM As GFRP_Material)
            eSmax = 0
            Dim SMax As New sNodeCl
            Dim SMin As New sNodeCl
            Dim Lc As New sNodeCl
            Dim DisSign As Integer
            Dim i As Integer
            Dim Xmax As Double
            Dim Xmin As Double
            Dim Distance As Double
            Dim p As New sNodeCl

            '
            SMax = S.clone
            SMin = S.clone
            '
            '
            Xmax = 0
            Xmin = 0

            '
            For i = 0 To SF.GetUpperBound(0)
                '
                If Mod_Math.FindProjectionPointToLine(S.y, S.x, ang, SF(i).X, SF(i).Y, Lc.x, Lc.y) = True Then
                    '
                    '   measure vertical distance from line
                    '
                    p.x = SF(i).X
                    p.y = SF(i).Y
                    ' The distance uses the projection foot held in Lc before Lc is overwritten
                    ' with the bar position.
                    Distance = DistanceBetweenNodes(Lc, p)
                    '
                    '   determine position from origin
                    '
                    Lc.x = SF(i).X
                    Lc.y = SF(i).Y
                    DisSign = NodePositionFromLine(Lc, S, ang)
                    '
                    '   the signed distance of each bar from the assumed N.A. line
                    '   defines the extreme bars on either side of the line
                    '

                    '
                    '   minimum
                    '
                    If Distance * DisSign <= Xmin Then
                        SMin = Lc.clone
                        Xmin = Distance * DisSign

                        SNminFound = True

                        ' The design rupture strain is GetFy times PHI_DESIGN divided by E. For
                        ' example, 800 * 0.55 / 50000 = 0.0088. Only bars that become a new
                        ' extreme contribute.
                        Dim eStmp = RM.GetFy(SF(i).RB.D) * PHI_DESIGN
                        eSmax = Math.Max(eSmax, eStmp / RM.E)
                    End If
                    '
                    '   maximum
                    '
                    If Distance * DisSign > Xmax Then
                        SMax = Lc.clone
                        Xmax = Distance * DisSign
                        SNmaxFound = True

                        Dim eStmp = RM.GetFy(SF(i).RB.D) * PHI_DESIGN
                        eSmax = Math.Max(eSmax, eStmp / RM.E)
                    End If
                End If
            Next
            If SNmaxFound Then

                SNmax = SMax.clone
                '
                '   move the point perpendicular to the axis, on the side opposite to the minimum
                '   by Math.Abs(Xmax)
                '
                Dim angSs = ang + Math.PI / 2 + Math.PI
                SNmax.x = S.x + Math.Abs(Xmax) * Math.Cos(angSs)
                SNmax.y = S.y + Math.Abs(Xmax) * Math.Sin(angSs)
            End If

            '
            If SNminFound Then

                SNmin = SMin.clone
                SNmin.x = S.x + Math.Abs(Xmin) * Math.Cos(ang + Math.PI / 2)
                SNmin.y = S.y + Math.Abs(Xmin) * Math.Sin(ang + Math.PI / 2)
                '
            End If
        End Sub


        Public Function PaxialMaxGFRP(ByRef CM As MOD_Materials.StructuralMaterial, ByRef RM As GFRP_Material, ByRef CD As MOD_ConcreteCode.ConcreteCode, ByRef CSEC As MOD_ConcreteSections.ConcreteSection) As Double
            '
            '   Function determines the nominal compressive strength
            '   for zero eccentricities, as defined in the concrete code
            '
            Dim AG As Double
            Dim AST As Double
            Dim funcFC As Double
            Dim funcFY As Double
            Dim funcFA As Double

            AG = MyPoly.polygons.Item(1).area

            '
            '   compute reinforcement area
            '
            funcFC = CM.Fc / CD.gConc
            '
            '   compute reinforcement steel bar areas
            '
            If MyRB IsNot Nothing Then
                For f = 0 To MyRB.GetUpperBound(0)
                    AST += MyRB(f).RB.Ast
                Next
            End If

            '
            '   compute steel section areas if any
            '
            If CSEC.HasSteelBeams Then
                If CSEC.SteelBMS IsNot Nothing AndAlso CSEC.SteelBMS?.Count > 0 Then
                    For p = 0 To CSEC.SteelBMS.Count - 1
                        ' Steel shapes add A * Fy * ConvFY directly, without the gConc factor
                        ' applied to concrete.
                        funcFA += CSEC.SteelBMS(p).BM.A * CSEC.SteelBMS(p).BM.Fy * GeneralInfo.ConvFY
                    Next
                End If
            End If
            '
            '   compute Pmax = 0.85 * fc * (Ag- Ast) + Fy*Ast
            '
            PaxialMaxGFRP = ((AG - AST) * funcFC + AST * funcFY) * GeneralInfo.ConvFY + funcFA

        End Function

        Public Function ACI_ReturnMaxCompressionGFRP(ByRef fc As Double, ByRef isSpiral As Double, ByRef CS As MOD_ConcreteSections.ConcreteSection) As Double
            Dim AG As Double
            Dim AST As Double
            Dim ASteel As Double
            Dim ALj As Double

            AG = MyPoly.polygons.Item(1).calcArea

            '
            '   compute reinforcement steel bar areas
            '
            If MyRB IsNot Nothing Then
                For f = 0 To MyRB.GetUpperBound(0)
                    AST += MyRB(f).RB.Ast
                Next
            End If
            '
            '   compute steel section areas if any
            '
            If PolyBeams.Count > 0 Then
                For p = 0 To PolyBeams.Count - 1
                    ' CS.SteelBMS is indexed by the position in PolyBeams, so both lists must have
                    ' the same length and order.
                    If CS.SteelBMS(p).IsInternal = False Then
                        ASteel += CS.SteelBMS(p).BM.Fy * CS.SteelBMS(p).BM.A
                    Else
                        ' Internal shapes lie inside AG, so fc times their area is deducted to
                        ' avoid counting that concrete twice.
                        ASteel += (CS.SteelBMS(p).BM.Fy - fc) * CS.SteelBMS(p).BM.A
                    End If
                Next
            End If
            '
            '   ACI 318-2014 Article 10.3.6.1
            '   the maximum allowable nominal strength for compression shall be multplied by a factor
            '   0.65 for Tied Columns and 0.75 for Spirally reinforced columns
            '
            ALj = 0.65
            ' A Boolean True passed in as a Double becomes -1, which selects the spiral factor.
            If isSpiral = -1 Then ALj = 0.75


            ' The bars contribute 0 * AST. For example, with fc 30, AG 1000, AST 20 and a tied
            ' column: 0.65 * 0.85 * 30 * 980 = 16243.5, multiplied by ConvFY.
            ACI_ReturnMaxCompressionGFRP = ALj * (0.85 * fc * (AG - AST) + 0 * AST + ASteel) * GeneralInfo.ConvFY
        End Function

        ''' <summary>
        ''' Sets the stresses of every slice and bar for the profile eCmax at sCmax and eSmax at
        ''' sSmax. It returns the neutral-axis point and outputs the axial force and moment scaled
        ''' by PHI. The slice state and colours of the last call are left on the section.
        ''' </summary>
        Public Function LocateNeutralAxisGFRP(ByRef eCmax As Double, ByRef eSmax As Double, ByRef sCmax As sNodeCl, ByRef sSmax As sNodeCl,
                                       ByRef ec2 As Double, ByRef ec3 As Double, ByRef ecU As Double,
                                        ByRef ResultPos As sNodeCl, ByRef ResultAxial As Double, ByRef ResultMoment As Double, ByRef NAexists As Boolean,
                                       ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef IsSpiral As Boolean, ByRef MyPHI As Double, ByRef CS As MOD_ConcreteSections.ConcreteSection, ByRef RC As MOD_Materials.StructuralMaterial, ByRef RM As GFRP_Material, ByRef PHI_MAT As Double) As sNodeCl

            '
            '
            '   MODIFICATIONS
            '
            '       Implements Factor PHI -> refference :  ACI-318-08
            '
            Dim SF As New sNodeCl    'point on the NA for the PHI factor, ACI only
            Dim myECT As Double
            Dim eSSU As Double     'ultimate


            '   initialize value of PHI
            MyPHI = 1
            NAexists = False
            ResultAxial = 0

            ResultPos = PL.clone
            '
            '   use the inclination of the current enveloping axis
            '
            Dim Beta = Incline

            '
            '   locate the strain equal to zero along the slice of eC and eS
            '

            If ((eSmax >= 0 And eCmax < 0)) Then
                Dim bx As Double = 0
                Find_InterValPoint(bx, sCmax.x, sCmax.y, eCmax, sSmax.x, sSmax.y, eSmax, SF.x, SF.y)
            ElseIf eSmax <= 0 And eCmax <= 0 Then
                SF.x = (sSmax.x + sCmax.x) / 2
                SF.y = (sSmax.y + sCmax.y) / 2
            Else
                SF.x = (sSmax.x + sCmax.x) / 2
                SF.y = (sSmax.y + sCmax.y) / 2
            End If

            '
            '   generate the full stress distribution
            '

            GenerateAllSectionStressStrainsGFRP(RC, RM, CC, eCmax, eSmax, sCmax, sSmax, Beta, CS, PHI_MAT)
            '
            '   find neutral axis
            '
            NAexists = Find_ZeroValFromNodes(sCmax, sSmax, eCmax, eSmax, SF)

            '
            '   locate the actual loction and Resultant of all
            '   axial forces determined within the section
            '
            ResultPos = PL.clone
            ResultAxial = IntegrateDetermineResultantForce(ResultPos)
            'determine moment from axial forces
            ResultMoment = IntegrateMoments(GeneralInfo)

            ' With a tensile strain but no bar flagged IsTensile, the moment is set to zero. GoTo
            ' skips the zeroing as soon as one tensile bar is found.
            If MyRB IsNot Nothing Then
                If MyRB.GetUpperBound(0) >= 0 AndAlso eSmax > 0 Then
                    For r = 0 To MyRB.GetUpperBound(0)
                        If MyRB(r).IsTensile Then
                            GoTo found
                        End If

                    Next
                    ResultMoment = 0
                End If
            End If

found:
            '
            '   extract PHI factor based on the maximum tensile strain
            '
            myECT = eSmax
            ' PHI depends only on the tensile strain of the profile.
            MyPHI = ReturnPHI_GFRP(eSmax, myECT, CC)
            '   amplify values by MyPHI
            '
            ResultAxial = ResultAxial * MyPHI
            ResultMoment = ResultMoment * MyPHI


            eSSU = ACI_ReturnMaxCompressionGFRP(RC.Fc, IsSpiral, CS)


            ' Compression is negative here. Clamping at -eSSU applies the ACI compression cap for
            ' every code, not only when IsACI is set.
            ResultAxial = Math.Max(ResultAxial, -eSSU)
            '
            '   set color legends -> select backcolors
            '
            SetBackColorsToSlices()
            SetBackColorsToRebars()

            '   return the axis location
            LocateNeutralAxisGFRP = SF

        End Function


    End Class


End Module
