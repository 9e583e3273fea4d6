' Checks whether the concrete between two primary piles of a secant pile wall can carry the net
' lateral pressure as a curved arch. The check writes each step to the optional scratch writer and
' stores span, shear, moment, thrust, fibre stresses and ratios per stage in the wall results. The
' arch geometry comes from the pile intersection angle (adjusted through
' SecantWall_MultiplePilesOffset when several unreinforced piles sit between primaries), a clear
' span, a circle through three points and a limited outer radius. Curved-beam stresses then use
' each stage's maximum net stress from FindMaxTotalLateralStress. SecantWall_Area separately gives
' the plan area of one repeating group of overlapping piles.
Imports HelixPile.MOD_Math
Imports DeepEx

Partial Module MOD_Walls

    ''' <summary>
    ''' Results go into the MyWres.RES arrays at the stage index, and only for stages whose
    ''' BaseWallIsActive flag is set. Windex selects the staging record used for the elevation
    ''' limit. Every message is skipped when MyScratch is Nothing.
    ''' </summary>
    Public Sub SecantPile_Wall_CheckArching(ByRef MyW As Wall, ByRef DS As DesignSection, ByRef MyWres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
        Dim LAG As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, R As Double, Xc As Double, Yc As Double, i As Integer
        Dim Area As Double, ROp As Double, RiP As Double, Ro As Double, Ri As Double, h As Double, rC As Double, rNA As Double, e As Double, Ci As Double, Co As Double
        Dim ni As Integer, TH1 As Double, TH2 As Double, FcTen As Double, FcCom As Double, Temp As Double, dV As Double, Lv As Double, Isleeve As Double, Rsleeve As Double
        Dim InterRo As Double, Rop1 As Double, Rinter1 As Double, Rop2 As Double, Rinter2 As Double, Rmax1 As Double, Rmax2 As Double, InterRi As Double, dtheta As Double
        Dim SHi As Double, V As Double, M As Double, Pdes As Double

        Dim Text As String
        Text = vbCrLf & "*******************************************************************************************" & vbCrLf
        Text = Text & "* Start calculations for secant pile wall: determine internal arching stresses on unreinforced pile" & " with simplified method." & vbCrLf

        LAG = MyW.S
        ' Default intersection angle from spacing and diameter: W=1, S=1.5 gives acos(0.75), about
        ' 41.4 deg. Math.Acos returns NaN when S exceeds 2W.
        TH1 = Math.Acos(MyW.S * 0.5 / MyW.W)
        'Check if multiple piles are empty:
        If MyW.Secant_MultipleEmptyPiles = True And MyW.Secant_NemptyPiles > 1 Then
            Dim tempCOVER As Double
            ' Only the cover written back through tempCOVER is used here; the returned offset is
            ' discarded. Counts other than 2 or 3 leave the cover at 0, which takes the
            ' non-intersecting branch below.
            SecantWall_MultiplePilesOffset(MyW, MyW.S, tempCOVER)
            Text = Text & "   wall has " & MyW.Secant_NemptyPiles & " unreinf. piles" & vbCrLf
            Text = Text & " cover pile to pile = " & Math.Round(tempCOVER, 3) & DS.ProjectInfo.UnitL & vbCrLf
            If tempCOVER > 0 Then
                ' Example: W=1 and cover 0.5 give acos(0.5) = 60 deg.
                TH1 = Math.Acos((MyW.W - tempCOVER) / MyW.W)
                Text = Text & "   multiple piles intersection angle a= acos((D-Cover)/D) = " & Math.Round(TH1 * 180 / Math.PI, 2) & " deg"
            Else
                ' With TH1 = 0 the shear depth Dvc below becomes 0, and so does Vcap.
                TH1 = 0 'Secant piles do not intersect
                Text = Text & "   secant piles do not intersect"
            End If
        Else
            Text = Text & "   pile intersection angle a= acos(0.5 x wall spacing/ pile diameter) = " & Math.Round(TH1 * 180 / Math.PI, 2) & " deg"
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        ' The clear span s1 (LAG) is the spacing minus what the primary pile occupies. That is the
        ' beam flange width (ConvDX converts D units to L units), flange plus channel offset for
        ' double channels, or the full diameter for reinforced piles. Example: S=2, bf=12,
        ' ConvDX=1/12 gives s1=1.
        If MyW.UseReinforcement = False Then
            If MyW.UseDoubleChannel = False Then
                LAG = LAG - MyW.Beam.bf * DS.ProjectInfo.ConvDX
                Text = "   Primary pile uses a single beam, clear spacing s1= Wall spacing - beam flange = "
                Text = Text & Math.Round(MyW.S, 3) & " - " & Math.Round(MyW.Beam.bf, 3) & DS.ProjectInfo.UnitD & " x " & Math.Round(DS.ProjectInfo.ConvDX, 5) & " = " & Math.Round(LAG, 3) & DS.ProjectInfo.UnitL
            Else
                LAG = LAG - (MyW.Beam.bf + MyW.ChannelOffset) * DS.ProjectInfo.ConvDX
                Text = "   Primary pile uses a double channel beam, clear spacing s1= Wall spacing - " & " ( beam flange + channel offset) = "
                Text = Text & Math.Round(MyW.S, 3) & " -(" & Math.Round(MyW.Beam.bf, 3) & "+" & Math.Round(MyW.ChannelOffset, 3) & ")" & DS.ProjectInfo.UnitD & " x " & Math.Round(DS.ProjectInfo.ConvDX, 5) & " = "
                Text = Text & Math.Round(LAG, 3) & DS.ProjectInfo.UnitL
            End If
        Else
            Text = "   Pile uses a reinforced concrete, clear spacing s1= Wall spacing - pile diameter = "
            LAG = LAG - MyW.W
            Text = Text & Math.Round(MyW.S, 3) & " - " & Math.Round(MyW.W, 3) & " = " & Math.Round(LAG, 3) & DS.ProjectInfo.UnitL
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        'determine points for arching
        x1 = -LAG / 2 : x2 = 0 : x3 = LAG / 2
        ' Stored once before the stage loop; shear and moment below reuse LAG.
        MyWres.RES.LagSpan = LAG
        If MyW.UseReinforcement = False Then
            ' The supports sit at the inner beam face, half the beam depth below the axis, and the
            ' crown point is at half that depth. Example: Beam.D=24 with ConvDX=1/12 gives
            ' y1=y3=-1 and y2=-0.5.
            y2 = -MyW.Beam.D / 2 * DS.ProjectInfo.ConvDX
            y1 = y2 : y3 = y2 : y2 = y2 / 2
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Determine point locations: x1, y1 left inside flange, x2,y2 at center of arch inside radius, x3, y3, right inside flange")
            Text = "    x1 = - s1/2 = " & Math.Round(x1, 3) & DS.ProjectInfo.UnitL & ", y1= - Beam.D/2 = " & Math.Round(y1, 3) & DS.ProjectInfo.UnitL & vbCrLf
            Text = Text & "    x2 = 0      = " & Math.Round(x2, 3) & DS.ProjectInfo.UnitL & ", y2=   y1/2 = " & Math.Round(y2, 3) & DS.ProjectInfo.UnitL & vbCrLf
            Text = Text & "    x3 = + s1/2 = " & Math.Round(x3, 3) & DS.ProjectInfo.UnitL & ", y3= - Beam.D/2 = " & Math.Round(y3, 3) & DS.ProjectInfo.UnitL
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)
        Else
            ' Reinforced piles put the supports at the pile intersection depth W/2·sin(TH1) below
            ' the axis, with the crown again at half that depth.
            y2 = -MyW.W * 0.5 * Math.Sin(TH1)
            y1 = y2 : y3 = y2 : y2 = y2 / 2
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Determine point locations: x1, y1 left inside flange, x2,y2 at center of arch inside radius, x3, y3, right inside flange")
            Text = "    x1 = - s1/2 = " & Math.Round(x1, 3) & DS.ProjectInfo.UnitL & ", y1= - radius sin(alpha) = " & Math.Round(y1, 3) & DS.ProjectInfo.UnitL & vbCrLf
            Text = Text & "    x2 = 0      = " & Math.Round(x2, 3) & DS.ProjectInfo.UnitL & ", y2=   y1/2 = " & Math.Round(y2, 3) & DS.ProjectInfo.UnitL & vbCrLf
            Text = Text & "    x3 = + s1/2 = " & Math.Round(x3, 3) & DS.ProjectInfo.UnitL & ", y3= y1 = " & Math.Round(y3, 3) & DS.ProjectInfo.UnitL
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)
        End If


        ' The three-point circle returns the inner arch radius R and the centre through its
        ' by-reference arguments.
        Mod_Math.Circle_FindRadiusAndCenterFrom3Points(x1, y1, x2, y2, x3, y3, R, Xc, Yc)
        ' The three points are symmetric about x = 0, so the centre is pinned exactly on that axis
        ' for the distances below.
        Xc = 0
        Text = "   Center of circle, determined from points 1, 2, 3: Xc = 0, Yc= " & Math.Round(Yc, 3) & DS.ProjectInfo.UnitL & ", radius Ri= " & Math.Round(R, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        'Determine radius outside:
        '1. Outside radius Ro.1
        If MyW.UseReinforcement = True Then
            Temp = Math.Sin(TH1)
            Area = MyW.W
            ' Ro.1 is measured from the centre to the support x at the mirrored beam face y =
            ' +Beam.D/2. The reinforced branch uses this same beam-depth formula.
            ROp = Math.Sqrt((x1 - Xc) ^ 2 + (MyW.Beam.D / 2 * DS.ProjectInfo.ConvDX - Yc) ^ 2)
            Text = "   Outside arch radius Ro.1 = ((x1 - Xc) ^ 2 + (Yinter - Yc) ^ 2)^1/2 = " & Math.Round(ROp, 3) & DS.ProjectInfo.UnitL
        Else
            ROp = Math.Sqrt((x1 - Xc) ^ 2 + (MyW.Beam.D / 2 * DS.ProjectInfo.ConvDX - Yc) ^ 2)
            Text = "   Outside arch radius Ro.1 = ((x1 - Xc) ^ 2 + (MyW.Beam.D / 2 - Yc) ^ 2)^1/2 = " & Math.Round(ROp, 3) & DS.ProjectInfo.UnitL
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)


        '2. Outside radius from RC Pile Intersection Point Ro.2
        Dim Xinter As Double, Yinter As Double
        ' Ro.2 runs from the arch centre to the upper intersection point of adjacent piles
        ' (W/2·cos TH1, W/2·sin TH1). The smaller of Ro.1 and Ro.2 becomes the outer radius, so
        ' the thinner candidate arch is checked.
        Xinter = MyW.W * 0.5 * Math.Cos(TH1)
        Yinter = MyW.W * 0.5 * Math.Sin(TH1)
        RiP = Math.Sqrt((Xinter - Xc) ^ 2 + (Yinter - Yc) ^ 2)
        Text = Text & "   Outside arch radius from pile intersects Ro.2 = ((D cos(a) - Xc) ^ 2 + (D sin(a) - Yc) ^ 2)^1/2 = " & Math.Round(RiP, 3) & DS.ProjectInfo.UnitL
        'Modify Outer Radius:
        ROp = Math.Min(RiP, ROp)
        Text = Text & "   Outside radius determined as Ro = Min(Ro.1, Ro.2) = " & Math.Round(ROp, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        ' These are curved-beam section properties per unit length, with rNA = h/ln(Ro/Ri) for a
        ' rectangular section; this needs Ro > Ri > 0, since Ro = Ri gives 0/0. Example: Ro=2,
        ' Ri=1 give h=1, rC=1.5, rNA≈1.443, e≈0.057, Co≈0.557, Ci≈0.443.
        h = ROp - R
        rC = (ROp + R) / 2
        rNA = h / Math.Log(ROp / R)
        e = rC - rNA
        Lv = h
        '2. Calculate angles used for evaluations:
        Dim exppi As Double
        exppi = Math.Exp(1)
        Co = ROp - rNA
        Ci = rNA - R
        Text = "   Equivalent arch height:                 h= Ro - Ri = " & Math.Round(h, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "   Radius to center of arch:          rC= 0.5 (Ro+Ri) = " & Math.Round(rC, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "   Radius distance to neutral axis: rNA = h/ln(Ro/Ri) = " & Math.Round(rNA, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "   Eccentricity center radius to neutral e= rC - rNA  = " & Math.Round(e, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "   Distance from neutral axis to outer fiber Co=Ro-rNA= " & Math.Round(Co, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "   Distance from neutral axis to inner fiber Ci=rNA-Ri= " & Math.Round(Ci, 3) & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        '3. Calculate stresses on pile:
        Dim TH2Arc As Double, Fc As Double, FT As Double, CapT As Double, CapC As Double
        ' Angle of the arch end (x3, y3) about the centre, from the helper. It later resolves the
        ' end reaction into the arch thrust.
        TH2Arc = Mod_Math.FindAnglefromX(x3, y3, Xc, Yc)
        ' FcTP is a percentage of Fc. Example: Fa=0.9, Fc=4, FcTP=10 give CapT=0.36 and CapC=3.6.
        ' Both use the project material at ConcMatIndex.
        CapT = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc * P3.Concrete(MyW.ConcMatIndex).FcTP / 100
        CapC = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc
        Text = "   Concrete material design capacity in compression:   CapC = Mat.Fc x Reduction factor by code = " & Math.Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3) & " x " & Math.Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3) & "= " & Math.Round(CapC, 3) & DS.ProjectInfo.UnitFy & vbCrLf
        Text = Text & "   Concrete material design capacity in tension (approx):   CapT = Mat.Fc x Reduction factor by code x Tension reduction factor = " & Math.Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3) & " x " & Math.Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3) & " x" & Math.Round(P3.Concrete(MyW.ConcMatIndex).FcTP, 3) & "% = " & Math.Round(CapT, 3) & DS.ProjectInfo.UnitFy & vbCrLf
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        'Determine ultimate shear on pile:
        Dim FVcult As Double, VCAP As Double, RatioV As Double, Dvc As Double
        ' The shear stress capacity comes from the ACI 318 helper with phi 0.75 and uses the
        ' wall's own Fc, not the project material behind CapC and CapT.
        FVcult = MOD_Concrete.VFrFvc_ACI318(0, MyW.Fc, 0.75, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, True, True)
        Text = "   Ultimate design shear strength stress for plain concrete According to ACI 318, PHI=0.75: FVc.ult = " & Math.Round(FVcult, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitD & "2"
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        ' Dvc reduces to W·sin(TH1), the full chord across the overlap of two piles. Example: W=1
        ' and TH1=60 deg give 0.866.
        Dvc = 0.5 * MyW.W * Math.Sin(TH1) * 2
        Dim ShearArea As Double
        ShearArea = Dvc
        'One shear, determined at the pile intersection:
        VCAP = 2 * ShearArea * DS.ProjectInfo.ConvLD * FVcult * DS.ProjectInfo.ConvLD
        Text = "   Depth of pile subjected to shear: Dvc= 0.5 Pile.D x sin(a) x 2 = " & Math.Round(Dvc, 3) & DS.ProjectInfo.UnitL & vbCrLf
        Text = Text & "        (this depth is determined at the intersection of the two piles)" & vbCrLf
        Text = Text & "   Shear capacity Vcap = 2 sides x Dvc x FVc.ult x (" & DS.ProjectInfo.UnitL & " to " & DS.ProjectInfo.UnitD & " unit conversion factor^2) = "
        Text = Text & "   Vcap = " & Math.Round(Dvc, 3) & " x " & Math.Round(FVcult, 4) & " x " & Math.Round(DS.ProjectInfo.ConvLD, 7) & "^2 = " & Math.Round(VCAP, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

        ' The upper bound is inclusive, so stages 0 through GetNumberOfStages are visited.
        For i = 0 To DS.GetNumberOfStages Step 1
            If MyWres.BaseWallIsActive(i) = True Then
                Text = "   Calculate arch stress checks for secant pile and stage " & i & vbCrLf
                ' FcTen comes from the stage's structural factor selection and multiplies both the
                ' shear ratio and the stress ratio below.
                FcTen = DS.SPTCarchingStructuralFS(DS.ReturnWallFS_STR(i), i)
                ' SHi is the largest |left − right| stress for this stage. When
                ' LimitSPTClaggingCheckElevation is set, only points at or above the stage's limit
                ' elevation count.
                SHi = FindMaxTotalLateralStress(MyWres, i, DS.LimitSPTClaggingCheckElevation, DS.LimitSPTClaggingCheckReturnElevation(DS.Staging(Windex).S(i)))

                'Document check
                MyWres.RES.LagPressure(i) = SHi
                ' Each support shear equals the whole span load s1·sh.net; for example s1=1 and
                ' sh=500 give V=500. Because this is Double division, a Vcap of 0 gives Infinity
                ' or NaN instead of an error.
                MyWres.RES.LagV(i) = LAG * SHi
                MyWres.RES.LagVcap(i) = VCAP
                MyWres.RES.LagFSv(i) = MyWres.RES.LagV(i) / MyWres.RES.LagVcap(i) * FcTen
                Text = Text & "       Max. net lateral stress:     sh.net = " & Math.Round(SHi, 3) & DS.ProjectInfo.UnitS & vbCrLf
                Text = Text & "       shear on arch:  V.crit= s1 x sh.net = " & Math.Round(LAG, 3) & DS.ProjectInfo.UnitL & " x " & Math.Round(SHi, 3) & DS.ProjectInfo.UnitS & " = " & Math.Round(MyWres.RES.LagV(i), 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
                Text = Text & "       Shear check ratio:      V.crit/Vcap = " & Math.Round(MyWres.RES.LagV(i), 3) & "/" & Math.Round(MyWres.RES.LagVcap(i), 3) & " = " & Math.Round(MyWres.RES.LagFSv(i), 3) & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)


                ' The moment is the simple-span wL²/8, and the thrust is half the span load
                ' divided by cos(TH2Arc). Example: sh=500, s1=1 give M=62.5 and, at TH2Arc=0,
                ' P=250.
                M = SHi * LAG ^ 2 / 8
                Pdes = SHi * LAG * 0.5 / Math.Cos(TH2Arc)
                MyWres.RES.LagM(i) = M
                MyWres.RES.LagP(i) = Pdes
                Text = "       Design moment for arch: Mdes = sh.net x s1^2/8 = " & Math.Round(SHi, 3) & " x " & Math.Round(LAG, 3) & "^2/8= " & Math.Round(MyWres.RES.LagM(i), 3) & DS.ProjectInfo.UnitM & "/" & DS.ProjectInfo.UnitL & vbCrLf
                Text = Text & "       Design axial load on arch: Pdes = 0.5 x sh.net x s1 x cos(TH1) = 0.5 x " & Math.Round(SHi, 3) & " x " & Math.Round(LAG, 3) & "x cos(" & Math.Round(TH2Arc * 180 / Math.PI, 2) & ") = " & Math.Round(MyWres.RES.LagP(i), 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)

                'Find stresses at extremities:
                Dim SigmaoR As Double, SigmaoR2 As Double, SigmaiR As Double, SigmaiR2 As Double
                ' Curved-beam stress is M·c/(A·e·r) with A = h per unit length, plus a uniform
                ' P/h. A positive moment lowers the outer fibre and raises the inner one, and
                ' positive values are treated as compression below.
                SigmaoR = -M * Co / (h * e * ROp) + Pdes / h
                SigmaiR = M * Ci / (h * e * R) + Pdes / h
                ' Dividing by the unit-conversion product puts both fibre stresses in the same Fy
                ' units as CapC and CapT.
                SigmaiR = SigmaiR * (1 / ((DS.ProjectInfo.ConvLD ^ 2) * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE))
                SigmaoR = SigmaoR * (1 / ((DS.ProjectInfo.ConvLD ^ 2) * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE))
                Text = "       Stress on outer fiber: SigmaRo = -Mdes x Co/(h x e x Ro) + Pdes /h = " & Math.Round(SigmaoR, 5) & DS.ProjectInfo.UnitFy & vbCrLf
                Text = Text & "       Stress on inner fiber: SigmaRi = Mdes x Ci/(h x e x Ro) + Pdes /h = " & Math.Round(SigmaiR, 5) & DS.ProjectInfo.UnitFy & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)
                MyWres.RES.Secant_StressRi(i) = SigmaiR
                MyWres.RES.Secant_StressRo(i) = SigmaoR
                ' A zero or positive outer stress is compared with CapC and a negative one with
                ' CapT. The inner fibre always uses CapC with its signed value, so a tensile inner
                ' stress yields a negative ratio that cannot win the Max.
                If MyWres.RES.Secant_StressRo(i) >= 0 Then
                    MyWres.RES.Secant_QuCapT(i) = CapC : Text = "       Outer stress is compressive, design capacity Cap.Ro=  outer determined from CapC = " & Math.Round(CapC, 3) & vbCrLf
                Else
                    MyWres.RES.Secant_QuCapT(i) = CapT : Text = "       Outer stress is tensile, design capacity Cap.Ro= outer determined from CapT = " & Math.Round(CapT, 3) & vbCrLf
                End If
                MyWres.RES.Secant_QuCap(i) = CapC
                ' Example: SigmaiR=1.0 with CapC=3.6 gives 0.278, and SigmaoR=-0.18 with CapT=0.36
                ' gives 0.5, so LagFSm = 0.5·FcTen.
                MyWres.RES.LagFSm(i) = Math.Max(SigmaiR / MyWres.RES.Secant_QuCap(i), Math.Abs(SigmaoR) / MyWres.RES.Secant_QuCapT(i)) * FcTen
                Text = Text & "       Critical stress ratio = Max(SigmaRi/CapC, SigmaRo/Cap.Ro) = " & Math.Round(MyWres.RES.LagFSm(i), 3) & vbCrLf
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)
            End If
        Next
        Text = "* End calculations for secant pile wall: determine internal arching stresses on unreinforced pile" & vbCrLf
        Text = Text & "*******************************************************************************************" & vbCrLf
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Text)
    End Sub

    ''' <summary>
    ''' For 2 or 3 unreinforced piles between primaries, this splits the span so every overlap gets
    ''' the same cover. It returns the empty-pile offset and writes the cover to tempCOVER; any
    ''' other count leaves both at their default of 0.
    ''' </summary>
    Public Function SecantWall_MultiplePilesOffset(ByRef MyW As Wall, ByRef tempSP As Double, ByRef tempCOVER As Double) As Double
        Dim Cover As Double, EmptyPile_Offset As Double

        Select Case MyW.Secant_NemptyPiles
            Case 2
                If MyW.Secant_EmptyPile_Different = True Then
                    ' Two empty piles of size De plus one primary pile fill tempSP with three
                    ' overlaps: 2De + W − 3·cover = tempSP.
                    Cover = (2 * MyW.Secant_EmptyPile_Size + MyW.W - tempSP) / 3
                    EmptyPile_Offset = MyW.Secant_EmptyPile_Size / 2 - Cover / 2
                Else
                    ' Equal sizes use MyW.S rather than tempSP. Example: W=1, S=1.5 give cover 0.5
                    ' and offset 0.25.
                    Cover = (MyW.W * 3 - MyW.S) / 3
                    EmptyPile_Offset = MyW.S / 6
                End If
            Case 3
                If MyW.Secant_EmptyPile_Different = True Then
                    ' Three empty piles and one primary make four overlaps: 3De + W − 4·cover =
                    ' tempSP.
                    Cover = (3 * MyW.Secant_EmptyPile_Size + MyW.W - tempSP) / 4
                    EmptyPile_Offset = MyW.Secant_EmptyPile_Size - Cover
                Else
                    ' Equal sizes: 4W − 4·cover = S. Example: W=1, S=3 give cover 0.25 and offset
                    ' 0.75.
                    Cover = (4 * MyW.W - MyW.S) / 4
                    EmptyPile_Offset = MyW.S / 4
                End If
        End Select
        tempCOVER = Cover

        SecantWall_MultiplePilesOffset = EmptyPile_Offset
    End Function


    ''' <summary>
    ''' Returns the plan area of one D1 pile plus nPILES D2 piles repeating every S. The sum of
    ''' circle areas is reduced by the overlap lenses.
    ''' </summary>
    Public Function SecantWall_Area(ByRef D1 As Double, ByRef D2 As Double, ByRef S As Double, ByRef nPILES As Integer) As Double
        Dim Area As Double
        ' Piles overlap when their diameters together reach S. At equality the offset is 0 and
        ' neighbouring piles just touch.
        If S - D1 <= D2 * nPILES Then
            'Piles overlap:
            Area = Math.PI * D1 ^ 2 / 4 + nPILES * Math.PI * D2 ^ 2 / 4
            Dim offset As Double, Temp As Double
            ' Each repeat has n+1 joints: two D1–D2 joints and n−1 D2–D2 joints. These share the
            ' excess length equally. Example: D1=D2=1, n=1, S=1.5 give offset 0.25.
            offset = (D1 + nPILES * D2 - S) / (nPILES + 1)
            ' The centre distance is the sum of the radii minus the per-joint overlap; in the
            ' example that is 1 − 0.25 = 0.75, subtracted for both D1 neighbours.
            Area = Area - 2 * Area_InteresectionCircles(D1, D2, 0.5 * (D1 + D2) - offset)
            ' With nPILES = 1 this term is zero, because only D1–D2 joints exist.
            Area = Area - (nPILES - 1) * (Area_InteresectionCircles(D2, D2, D2 - offset))
        Else
            'Piles do not overlap:
            Area = Math.PI * D1 ^ 2 / 4 + nPILES * Math.PI * D2 ^ 2 / 4
        End If
        Return Area

    End Function


    ''' <summary>
    ''' Takes the maximum over every stage index of BaseWallIsActive with no elevation limit. The
    ''' result starts at 0 and inactive stages return 0, so it is never negative.
    ''' </summary>
    Public Function FindMaxTotalLateralStress(ByRef MyW As WallResults) As Double

        Dim i As Integer, Temp As Double

        ' Each stage's value comes from the per-stage overload below, which returns an absolute
        ' difference.
        For i = 0 To MyW.BaseWallIsActive.GetUpperBound(0)
            Temp = FindMaxTotalLateralStress(MyW, i, False, 0)
            FindMaxTotalLateralStress = Math.Max(FindMaxTotalLateralStress, Temp)
        Next


    End Function

    ''' <summary>
    ''' Net stress at each point is |left − right|, and the maximum is taken over points with ELlim
    ''' ≤ EL ≤ Top for stage MyN.
    ''' </summary>
    Public Function FindMaxTotalLateralStress(ByRef MyW As WallResults, ByRef MyN As Integer, ByVal LimitElevation As Boolean, ByRef LimEL As Double) As Double

        'Returns the maximum net stress
        On Error Resume Next
        ' Under On Error Resume Next, run-time errors are not raised to the caller; the failing
        ' statement is skipped and execution continues.
        Dim i As Integer, sigmaL As Double, sigmaR As Double, ELlim As Double
        ' An inactive stage returns the default 0.
        If MyW.BaseWallIsActive(MyN) = False Then Exit Function

        ' The lower limit defaults to Top − L; when LimitElevation is True, LimEL replaces it.
        ELlim = MyW.RES.Top - MyW.RES.L
        Dim Iupperbound As Integer
        Iupperbound = MyW.RES.EL.GetUpperBound(0)
        If LimitElevation = True Then
            ELlim = LimEL
        End If
        For i = 0 To Iupperbound Step 1
            If MyW.RES.EL(i) <= MyW.RES.Top And MyW.RES.EL(i) >= ELlim Then
                ' Earthquake and surcharge values are signed: positive parts add to the left side
                ' and negative magnitudes to the right. Example: SpL=10, WL=2, EQ=-3, Q=4 give
                ' sigmaL=16; SpR=5, WR=2 give sigmaR=10, a net of 6.
                sigmaL = MyW.SpLI(i).R(MyN) + MyW.WpresL(i, MyN) + Math.Max(MyW.EQI(i, MyN), 0) + Math.Max(MyW.QpresI(i, MyN), 0)
                sigmaR = MyW.SpRI(i).R(MyN) + MyW.WpresR(i, MyN) + Math.Abs(Math.Min(MyW.EQI(i, MyN), 0)) + Math.Abs(Math.Min(MyW.QpresI(i, MyN), 0))
                ' Keeps the running maximum of the absolute net stress.
                FindMaxTotalLateralStress = Math.Max(FindMaxTotalLateralStress, Math.Abs(sigmaL - sigmaR))
            End If
        Next



    End Function


End Module
