Option Strict Off
Option Explicit On
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODsoils
Imports HelixPile.MOD_StageClass
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Global stability of an RT (gravity/cantilever) wall for stage MyN, classical rigid-body checks
    ''' (AASHTO 11.6.3 / EN 1997-1 §9): forces and moments about the toe (Xc, Yc) from the wall outline
    ''' pieces, supports, loads on the wall, footings on top, earthquake and tidal uplift;
    ''' FS overturning = ΣMres / ΣMdr, FS sliding = (ΣFres + base shear) / ΣFdr, base stresses with
    ''' eccentricity, and bearing FS = qU / (N / B') on the effective width B' = B - 2|e|.
    ''' Results go to ST.ToeFSrot/ToeFSpas/ToeFSembed/ToeFS/FS_Bearing and the per-stage arrays of R.
    ''' With OptUseCustomBaseEL the base level is ELbase (block checks); in block mode the bearing check
    ''' is skipped, as the base is a joint between blocks.
    ''' </summary>
    Public Sub Calc_RT_Wall_Factors(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef ImpactWindex As Integer, ByRef Wres As WallResults, ByVal OptCroppedWall As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByVal OptUseCustomBaseEL As Boolean, ByRef ELbase As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef SP As List(Of MOD_Supports.Support), ByVal OptBlockMode As Boolean, ByVal BlockIndex As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result)
        Dim MyI = DS.ProjectInfo, d As Double = If(DR_Side <= 0, 1.0#, -1.0#) ' d points from heel to toe
        Dim Xmin = Mod_Math.Array_FindMin(R.x), Xmax = Mod_Math.Array_FindMax(R.x), B = Xmax - Xmin
        Dim Yc = If(OptUseCustomBaseEL, ELbase, Mod_Math.Array_FindMin(R.y)), Xc = If(DR_Side <= 0, Xmax, Xmin)
        ' 1. Soil, water, wave/flow and surcharge on the outline (Pier form for pier walls)
        Dim Mdr, Mres, FXdr, FXres, Nres, Xres, a(40) As Double
        If R.GeneralType = enumWallType.Pier Then
            Calc_RT_Wall_M_F_OverPier(MyN, R, ST, DR_Side, Mdr, Mres, FXdr, FXres, Nres, Xres, Xc, Yc, MyW, a(0), a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), a(9), a(10), a(11), a(12), a(13), a(14), a(15), a(16), a(17), a(18), a(19), a(20), a(21), a(22), a(23))
        Else
            Calc_RT_Wall_M_F_Over(MyN, R, ST, DR_Side, Mdr, Mres, FXdr, FXres, Nres, Xres, Xc, Yc, MyW, a(0), a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), a(9), a(10), a(11), a(12), a(13), a(14), a(15), a(16), a(17), a(18), a(19), a(20), a(21), a(22), a(23), a(24), a(25), a(26), a(27), a(28), a(29), a(30), a(31), a(32), a(33), a(34), a(35))
        End If
        ' 2. Wall self weight (outline area x unit weight of its concrete) and its centroid
        Dim Aw, Sx, Sy, cr As Double
        For i = 0 To R.x.GetUpperBound(0)
            Dim j = (i + 1) Mod (R.x.GetUpperBound(0) + 1)
            cr = R.x(i) * R.y(j) - R.x(j) * R.y(i) : Aw += cr / 2 : Sx += (R.x(i) + R.x(j)) * cr / 6 : Sy += (R.y(i) + R.y(j)) * cr / 6
        Next
        Dim Xw = If(Aw <> 0, Sx / Aw, Xc), Yw = If(Aw <> 0, Sy / Aw, Yc)
        Dim Ww = Math.Abs(Aw) * P3.Concrete(R.ConcMatIndex).g
        R.Wwall = Ww
        ' 3. Supports, line loads and footings acting on the wall itself, strip loads
        Dim MdrS, MresS, FXdrS, FXresS, FYupS, FYdnS, NresS, sp1 As Double : sp1 = 1
        If SP IsNot Nothing Then Calc_RT_Wall_M_F_OverSupports(MyN, R, SP, DR_Side, MdrS, MresS, FXdrS, FXresS, FYupS, FYdnS, NresS, Windex, sp1, Xc, Yc, MyU, MyI, a(36), a(37), P3, a(38), a(39))
        Dim L(11), F(11), dd As Double : dd = DR_Side ' L: Mdr,Mres,FxDR,FXres,FZdown,FZup for LL(0..5) and LP(6..11); F: footings / strips
        Calc_RT_Mlineloads(MyN, DS.LineLoads, R, MyW, ST, Xc, Yc, L(0), L(1), L(2), L(3), dd, L(4), L(5), L(6), L(7), L(8), L(9), L(10), L(11), P3)
        Calc_RT_WallStripLoads_Mx(MyN, DS.Surcharges, R, ST, Xc, Yc, L(0), L(1), L(2), L(3), dd, L(4), L(5), L(6), L(7), L(8), L(9), L(10), L(11))
        Calc_RT_Wall_FootingsOnTop(MyN, P3.Footings, R, MyW, ST, DR_Side, Xc, Yc, F(1), F(0), F(3), F(2), F(4), F(5), sp1, P3)
        ' 4. Earthquake: inertia of wall and retained soil, dynamic thrust on the back face
        Dim Ms, Xm, Ym, FXeq, FYeq, Meq, t1, t2, t3 As Double
        Calc_RT_Wall_RETmass(MyN, R, MyW, ST, Ms, Xm, Ym, 0.5, P3)
        If ST.EQ_Use Then
            Calc_RT_Wall_EQ(ST, Xw, Yw, Ww, Xc, Yc, DR_Side, ST.EQ_ax, ST.EQ_az, t1, t2, t3)
            FXeq = Math.Abs(t1) : FYeq = Math.Abs(t2) : Meq = Math.Abs(t1) * (Yw - Yc) + Math.Abs(t2) * Math.Abs(Xc - Xw)
            If Ms > 0 Then
                Calc_RT_Wall_EQ(ST, Xm, Ym, Ms, Xc, Yc, DR_Side, ST.EQ_ax, ST.EQ_az, t1, t2, t3)
                FXeq += Math.Abs(t1) : FYeq += Math.Abs(t2) : Meq += Math.Abs(t1) * (Ym - Yc) + Math.Abs(t2) * Math.Abs(Xc - Xm)
            End If
            Try
                t3 = 0 : FXeq += Math.Abs(Calc_RT_wall_EQFX(MyN, Wres, Yc, t3, OptUseCustomBaseEL, ELbase)) : Meq += Math.Abs(t3)
            Catch ex As Exception
            End Try
        End If
        ' 5. Uplift from a water level difference across the base
        Dim Mt As Double, Ut = Math.Abs(CALC_RT_WALL_TidalUpliftAndMoment(MyN, ST, R, DS, Xc, Mt))
        ' 6. Totals about the toe
        Dim MresT = Mres + Ww * Math.Abs(Xc - Xw) + MresS + L(1) + L(7) + F(1)
        Dim MdrT = Mdr + MdrS + L(0) + L(6) + F(0) + Meq + Math.Abs(Mt)
        Dim FresT = FXres + FXresS + L(3) + L(9) + F(3), FdrT = FXdr + FXdrS + L(2) + L(8) + F(2) + FXeq
        Dim NT = Nres + Ww + NresS + L(4) - L(5) + L(10) - L(11) + F(4) - F(5) - FYeq - Ut
        ' 7. Base stresses (also spread on the base lines of R), base shear and factors
        Dim xL = Xmin, xR = Xmax, qmin, qmax, shear As Double
        If NT > 0 AndAlso B > 0 Then qmax = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, MdrT, MresT, NT, Xres, Xc, Yc, xL, xR, qmin, B, MyScratch, MyI, MyXML)
        Try
            shear = Math.Max(Calc_RT_Wall_BaseShear(MyN, R, ST, True, MyW), 0)
        Catch ex As Exception
        End Try
        Dim FSrot = If(MdrT > 0, MresT / MdrT, 100.0#), FSpas = If(FdrT > 0, (FresT + shear) / FdrT, 100.0#)
        With ST
            .ToeFSrot = FSrot : .ToeFSrot_Mdr = MdrT : .ToeFSrot_Mres = MresT
            .ToeFSpas = FSpas : .ToeFSpas_Fdr = FdrT : .ToeFSpas_Fres = FresT + shear
            .ToeFSembed = Math.Min(FSrot, FSpas) : .ToeFS = .ToeFSembed
        End With
        ' 8. Bearing on the effective width B' = B - 2|e| centred B'/2 from the toe
        Dim e = If(NT > 0, B / 2 - (MresT - MdrT) / NT, B / 2), Beff = B - 2 * Math.Abs(e), qU, FSb As Double : FSb = 100
        If Not OptBlockMode AndAlso NT > 0 Then
            If Beff > 0 Then
                Dim Xb = Xc - d * Beff / 2, Bb = Beff, tilt = 0.0#, FXn = Math.Max(FdrT - FresT, 0)
                qU = RT_Wall_BearingCapacity_qU(MyN, Xb, Bb, Yc, d, MyW, R, 0, True, False, ST, GWT, MySoils, MyB, TempUserCode, DS, MyU, True, UseCustomLineMode, Bb, tilt, Wres, FXn, NT, MyScratch, P3, MyXML)
                FSb = qU * Beff / NT
            Else
                FSb = 0
            End If
            ST.FS_Bearing = FSb
        End If
        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("FS rot = " & Math.Round(FSrot, 3) & ", FS sliding = " & Math.Round(FSpas, 3) & ", e = " & Math.Round(e, 3) & ", FS bearing = " & Math.Round(FSb, 3))
        ' 9. Per-stage results of the wall (arrays may be unsized on cropped block walls)
        Dim n = MyN
        Dim Put = Sub(v() As Double, x As Double)
                      If v IsNot Nothing AndAlso n <= v.GetUpperBound(0) Then v(n) = x
                  End Sub
        Put(R.Mres, MresT) : Put(R.Mdr, MdrT) : Put(R.FXres, FresT) : Put(R.FXdr, FdrT) : Put(R.FXres_SUP, FXresS)
        Put(R.Nres, NT) : Put(R.Nrbase, NT) : Put(R.BaseShear, shear) : Put(R.Qmax, qmax) : Put(R.QbaseMax, qmax) : Put(R.QbaseMin, qmin) : Put(R.Wsoil, Ms)
        With R.MyResults
            Put(.Wwall, Ww) : Put(.Nres_Soil, a(0)) : Put(.Nres_water, a(1)) : Put(.Nres_Loads, a(2)) : Put(.Ndr_Loads, a(3)) : Put(.Nres_SUP, NresS)
            Put(.Nbase, NT) : Put(.FXres, FresT + shear) : Put(.FxDR, FdrT) : Put(.MresTotal, MresT) : Put(.Mdr, MdrT) : Put(.Mnet, MresT - MdrT)
            Put(.qMax, qmax) : Put(.qMin, qmin) : Put(.FSrot, FSrot) : Put(.FSpas, FSpas) : Put(.Qu, qU) : Put(.FSbear, FSb)
            Put(.Nbase_BC, NT) : Put(.MresTotal_BC, MresT) : Put(.Mdr_BC, MdrT) : Put(.B_BC, Beff) : Put(.eXX_BC, e)
        End With
    End Sub
End Module
