' Computes earth-pressure coefficients and related soil parameters for a wall stage. It picks a
' passive coefficient Kp by the stage's method setting and the geometry: wall friction, surface
' slope, seismic coefficients and wall inclination. It finds the average ground-surface angle
' above a passive wedge by intersecting a line from a layer bottom with the stage surface
' polyline. It also writes a "Clay" definition line whose Ka/Kp values are either the soil's
' defaults or are scaled by the design-code partial factors. The level-ground branches depend on
' the shared Auto_SoilKP_Caquot flag, which chooses Rankine or table-based values.
Partial Module MOD_NL
    ''' <summary>
    ''' Returns Kp in temp2 and a label in tempSKP1. temp2A gets an active coefficient only in the
    ''' Coulomb cases and otherwise keeps the caller's value. MyFR, BETAsurface and BETAwall are in
    ''' degrees, and BETAwall = 90 means a vertical wall.
    ''' </summary>
    Public Sub PAR_SetKpValues(ByRef ST As Stage, ByRef MyFR As Double, ByRef temp2 As Double, ByRef temp2A As Double, ByRef temp1 As Double, ByRef tempSKP1 As String, ByRef WarningSlopeExceedsFrictionDownB As Boolean, ByRef Ax As Double, ByRef Ay As Double, ByRef DFR As Double, ByRef BETAsurface As Double, ByRef BETAwall As Double)
        temp2 = (1 + Math.Sin(MyFR * Math.PI / 180)) / (1 - Math.Sin(MyFR * Math.PI / 180))
        ' Any wall friction, surface slope, seismic coefficient or wall tilt sends the call to the
        ' selected general method. Only the level, frictionless, static, vertical case falls to
        ' the simpler branch below.
        If DFR <> 0 Or BETAsurface <> 0 Or Ax <> 0 Or Ay <> 0 Or BETAwall <> 90 Then
            ' The method codes are 3 Lancellotta, 1 Butee table, 2 Caquot (labelled DM7.2), 4 EC7,
            ' 5 EC7 Orr and 6 Coulomb (DAS). Any other value uses the plain Coulomb routine.
            Select Case ST.RESIST_KP_EQUATION_DFR
                Case 3 'lancellotta method- to be use only with Soil ALPHA ONLY
                    temp2 = Lancellota_Kp(MyFR, BETAsurface, DFR, False, True, Ax, Ay)
                    ' Cases 3, 1 and 2 receive no wall inclination, so a non-vertical wall is
                    ' corrected afterwards by Adjust_Kp_InclinedWall. Cases 4, 5, 6 and Else pass
                    ' BETAwall directly and need no correction.
                    If BETAwall <> 90.0# Then
                        Dim X As New DM72_Calculations
                        temp2 = X.Adjust_Kp_InclinedWall(temp2, MyFR, BETAwall, False)
                    End If
                    tempSKP1 = GetKpString("Lancellotta_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                Case 1
                    ' Unlike Lancellotta and Coulomb, the table, Caquot and EC7 routines are not
                    ' given Ax/Ay. Seismic coefficients only appear in their label string.
                    temp2 = Kp_ButteeTable(BETAsurface, DFR, MyFR, False, True)
                    tempSKP1 = GetKpString("Butee_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                    If BETAwall <> 90.0# Then
                        Dim X As New DM72_Calculations
                        temp2 = X.Adjust_Kp_InclinedWall(temp2, MyFR, BETAwall, False)
                    End If
                Case 2
                    temp2 = Caquot_Kp(MyFR, DFR, BETAsurface, False, True)
                    tempSKP1 = GetKpString("DM7.2_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                    If BETAwall <> 90.0# Then
                        Dim X As New DM72_Calculations
                        temp2 = X.Adjust_Kp_InclinedWall(temp2, MyFR, BETAwall, False)
                    End If
                Case 4
                    temp2 = EC7_Kp(MyFR, BETAsurface, BETAwall, DFR, False, True)
                    tempSKP1 = GetKpString("EC7_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                Case 5
                    temp2 = EC7_Kp_Orr(MyFR, BETAsurface, BETAwall, DFR, False, True)
                    tempSKP1 = GetKpString("EC7.Orr_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                Case 6 'Coulomb from DAS
                    temp2 = Coulomb_Kp_DAS(MyFR, BETAsurface, BETAwall, DFR, False, True, Ax, Ay)
                    tempSKP1 = GetKpString("Coulomb_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                    ' Only the two Coulomb branches also fill temp2A, with the matching active
                    ' coefficient.
                    temp2A = Coulomb_Ka(MyFR, BETAwall, BETAsurface, DFR, False, True)
                Case Else
                    temp2 = Coulomb_Kp(MyFR, BETAsurface, BETAwall, DFR, False, True, Ax, Ay)
                    tempSKP1 = GetKpString("Coulomb_", MyFR, DFR, BETAsurface, Ax, Ay, True)
                    temp2A = Coulomb_Ka(MyFR, BETAwall, BETAsurface, DFR, False, True)
            End Select
            ' Both angles are rounded to 3 decimals before comparing, so a slope of -30.0004
            ' against φ = 30.0 gives 30 ≥ 30 and raises the warning. The flag is only ever set
            ' here, never cleared, so the caller must reset it.
            If Math.Round(Math.Abs(BETAsurface), 3) >= Math.Round(MyFR, 3) Then
                WarningSlopeExceedsFrictionDownB = True
            End If
        Else
            ' In level ground, the Auto_SoilKP_Caquot flag decides between Rankine and a table
            ' method. When it is set, method 2 uses Caquot and every other code, including 3 to 6,
            ' falls to the Butee table.
            If Auto_SoilKP_Caquot = False Then
                tempSKP1 = GetKpString("Rankine_", MyFR, 0, 0, 0, 0, True)
                ' This is Rankine Kp = (1 + sinφ)/(1 − sinφ). For φ = 30°, sin = 0.5, which gives
                ' 1.5/0.5 = 3.
                temp2 = (1 + Math.Sin(MyFR * Math.PI / 180)) / (1 - Math.Sin(MyFR * Math.PI / 180))
            Else
                Select Case ST.RESIST_KP_EQUATION_DFR
                    Case 2
                        tempSKP1 = GetKpString("DM7.2_", MyFR, 0, 0, 0, 0, True)
                        temp2 = Caquot_Kp(MyFR, 0, 0, False, True)
                    Case Else 'Butee table
                        tempSKP1 = GetKpString("Butee_", MyFR, 0, 0, 0, 0, True)
                        temp2 = Kp_ButteeTable(0, 0, MyFR, False, True)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the base, zero-geometry Kp for a friction angle, chosen the same way as the
    ''' level-ground branch of PAR_SetKpValues.
    ''' </summary>
    Public Sub PAR_SetKpRankineBase(ByRef Auto_SoilKP_CaquotB As Boolean, ByRef ST As Stage, ByRef FRdeg As Double, ByRef tempKpRankine As Double, ByRef tempSKP As String)
        If Auto_SoilKP_CaquotB = False Then
            tempKpRankine = (1 + Math.Sin(FRdeg * Math.PI / 180)) / (1 - Math.Sin(FRdeg * Math.PI / 180))
            tempSKP = GetKpString("Rankine_", FRdeg, 0, 0, 0, 0, True)
        Else
            Select Case ST.RESIST_KP_EQUATION_DFR
                Case 2
                    tempKpRankine = Caquot_Kp(FRdeg, 0, 0, False, False)
                    tempSKP = GetKpString("DM7.2_", FRdeg, 0, 0, 0, 0, True)
                Case Else 'Butee table
                    tempKpRankine = Kp_ButteeTable(0, 0, FRdeg, False, True)
                    tempSKP = GetKpString("Butee_", FRdeg, 0, 0, 0, 0, True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns, in degrees, the average surface inclination above the wedge rising from the bottom
    ''' of layer iLayer. MySide = 1 works on the right-hand surface looking right, and any other
    ''' value works from the wall X on the left surface looking left. The function name itself is
    ''' passed to Find_SurfacePointIntersect as AngleAve, so that routine writes the return value.
    ''' </summary>
    Public Function Find_AverageWedgeAngle(ByRef MyN As Integer, ByRef ST As Stage, ByRef MySide As Integer, ByRef MyW As WallInstance, AngleD As Double, ByRef iLayer As Double, ByRef MyB As Boring, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim Xs As Double
        Dim Zs As Double
        Dim Aveangle As Double
        Find_AverageWedgeAngle = 0
        Dim theta As Double = AngleD
        Dim LookLeft As Boolean = True
        Dim Xoriginal As Double = MyW.X
        Dim Zbottom As Double
        ' The default reference elevation is the last point of the left surface, which is next to
        ' the wall. The right side uses the first point of SurfaceR instead.
        Dim tempZsurface As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        Select Case MySide
            Case 1
                LookLeft = False
                Xoriginal = ST.SurfaceR(0).X
        End Select
        If MySide = 1 Then
            tempZsurface = ST.SurfaceR(0).Y
        End If
        Try
            ' For the last layer, the wedge starts at the wall's active bottom. Otherwise it
            ' starts at the top elevation of the next layer down.
            If MyB.Nlayers = iLayer Then
                Zbottom = ST.WallBottomActive
            Else
                Zbottom = MyB.MyLayers(iLayer + 1).EL
            End If
            ' A wedge base at or above the surface has no height, so the angle is 0.
            If Zbottom >= tempZsurface Then
                Find_AverageWedgeAngle = 0
            Else
                ' The line angle is 45 + θ/2. For θ = 30 it is 60, which gives TempLine = tan(30°)
                ' ≈ 0.577 looking right and tan(150°) ≈ −0.577 looking left.
                Find_SurfacePointIntersect(MyN, ST, MyW, (theta / 2) + 45.0#, LookLeft, Xoriginal, Zbottom, MyI, Xs, Zs, Aveangle, Find_AverageWedgeAngle, P3)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Intersects a line from (Xo, Zo) with the stage surface. It returns the hit point (Xtop,
    ''' Ztop), the length-weighted mean surface elevation Zaverage, and the rise angle AngleAve in
    ''' degrees. If there is no hit, it falls back to the surface point above Xo with angle 0.
    ''' </summary>
    Public Sub Find_SurfacePointIntersect(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef angleDEG As Double, ByRef LookLeft As Boolean, ByRef Xo As Double, ByRef Zo As Double, ByRef MyI As ProjectInformation, ByRef Xtop As Double, ByRef Ztop As Double, ByRef Zaverage As Double, ByRef AngleAve As Double, ByRef P3 As Project3D_Deep)
        ' temp5 is the surface elevation at Xo. It is the starting elevation for the right-side
        ' walk and the fallback Ztop.
        Dim temp5 As Double = Y_Surface(MyN, Xo, ST, MyW, P3, False)
        'if stage is excavated- this is bottom of excavation
        Dim TempLine As Double
        If LookLeft = True Then
            TempLine = Math.Tan((angleDEG * Math.PI / 180) + Math.PI / 2)
        Else
            TempLine = Math.Tan((Math.PI / 2) - (angleDEG * Math.PI / 180))
        End If
        Dim TempSurfaceX() As Double, TempSurfaceY() As Double
        Dim MyVM As New SlidingSurface
        ' Fills TempSurfaceX/Y with the stage ground-surface polyline. The loops below treat each
        ' pair of consecutive points as one segment.
        MyVM.SetGroundSurfaceArrayStage(MyN, ST, MyW, TempSurfaceX, TempSurfaceY, True, MyI)
        Dim MinExcZ As Double = temp5
        Dim URX, URY As Double
        Dim ENUMINTa, ENUMINTb As Integer
        Dim Result As Boolean = Find_Line_SurfaceIntersectionFromPoint(Xo, Zo, TempLine, URX, URY, TempSurfaceX, TempSurfaceY, LookLeft, ENUMINTa, ENUMINTb)
        If Result = True Then
            Xtop = URX
            Ztop = URY
            Dim i As Integer
            ' The two indices returned by the intersection search bound the surface points walked
            ' below. They are swapped so that ENUMINTa ≤ ENUMINTb.
            If ENUMINTa > ENUMINTb Then
                Dim TEMPL As Integer = ENUMINTa
                ENUMINTa = ENUMINTb
                ENUMINTb = TEMPL
            End If
            Dim lengthDXFB As Double
            Dim SumZ As Double
            Dim SurfaceMinA As Integer
            ' Finds the first segment with X(i) ≤ Xo < X(i+1). If Xo lies outside every segment,
            ' SurfaceMinA stays 0.
            For i = 0 To TempSurfaceX.GetUpperBound(0) - 1
                If Xo >= TempSurfaceX(i) And Xo < TempSurfaceX(i + 1) Then
                    SurfaceMinA = i
                    If TempSurfaceX(i) <> TempSurfaceX(i + 1) Then Exit For
                    MinExcZ = Math.Min(TempSurfaceY(i), TempSurfaceY(i + 1))
                    If LookLeft = False Then
                        SurfaceMinA = i + 1
                    End If
                    Exit For
                End If
            Next
            ' Looking left, the walk starts at the hit point and follows surface points ENUMINTa+1
            ' through SurfaceMinA. Each piece adds its length, plus length times mean end
            ' elevation (trapezoid rule). For example, (0,10) to (4,13) adds 5 and 5 × 11.5 =
            ' 57.5.
            If LookLeft = True Then
                Dim Xns As Double = Xtop
                Dim Zns As Double = Ztop
                For i = ENUMINTa To SurfaceMinA - 1
                    Dim lengthDXF0 As Double = LineLength(Xns, Zns, TempSurfaceX(i + 1), TempSurfaceY(i + 1))
                    lengthDXFB += lengthDXF0
                    SumZ += lengthDXF0 * (TempSurfaceY(i + 1) + Zns) / 2
                    Xns = TempSurfaceX(i + 1)
                    Zns = TempSurfaceY(i + 1)
                Next
            Else
                ' Looking right, the walk starts at (Xo, MinExcZ) and moves forward point by
                ' point. As soon as the hit lies before the next point, a final piece to (Xtop,
                ' Ztop) closes the sum.
                Dim Xns As Double = Xo
                Dim Zns As Double = MinExcZ
                For i = SurfaceMinA To ENUMINTb - 1
                    If Xtop < TempSurfaceX(i + 1) Then   'taking only part insode limits
                        Dim lengthDXF0 As Double = LineLength(Xns, Zns, Xtop, Ztop)
                        lengthDXFB += lengthDXF0
                        SumZ += lengthDXF0 * (Ztop + Zns) / 2
                        Exit For
                    Else
                        Dim lengthDXF0 As Double = LineLength(Xns, Zns, TempSurfaceX(i + 1), TempSurfaceY(i + 1))
                        lengthDXFB += lengthDXF0
                        SumZ += lengthDXF0 * (TempSurfaceY(i + 1) + Zns) / 2
                        Xns = TempSurfaceX(i + 1)
                        Zns = TempSurfaceY(i + 1)
                    End If
                Next
            End If
            ' If no piece was walked, lengthDXFB is 0, and the double division yields NaN rather
            ' than throwing.
            Zaverage = SumZ / lengthDXFB
            ' Because |Xo − Xtop| is used, the sign depends only on the rise. A rise of 2 over a
            ' run of 4 gives atan(0.5) = 26.565°.
            AngleAve = ((Math.Atan((Ztop - MinExcZ) / Math.Abs(Xo - Xtop))) * 180 / Math.PI)
        Else
            Xtop = Xo
            Ztop = temp5
            Zaverage = Ztop
            AngleAve = 0
        End If
    End Sub

    ''' <summary>
    ''' Builds one "Clay" line: U, FRcv, KaCV, KpCV, friction, KaP, KpP, Su, Eu, Kwu. It also
    ''' returns the coefficients and angles actually used, plus explanatory text in tempSKa and
    ''' tempSKp.
    ''' </summary>
    Public Function PARATIE_ReturnClayString(ByRef SL As Soil, ByVal MyU As Integer, ByVal tempCODE0 As SoilCodeCase, ByVal UseTempCode0 As Boolean, ByRef MyI As ProjectInformation, ByRef KaCV As Double, ByRef KaP As Double, ByRef KpCV As Double, ByRef KpP As Double, ByRef MyFRcv As Double, ByRef MyFRp As Double, ByRef tempSKa As String, ByRef tempSKp As String) As String
        Dim TEMPCLAY As String = ""
        Dim U As Integer = -1
        ' Su is divided by Convc. This is 1000 unless MyU ≥ 2, in which case the project's ConvC
        ' is used.
        Dim Convc As Double = 1000.0#
        If MyU >= 2 Then
            Convc = MyI.ConvC
        End If
        ' U is 1 for undrained soil and 0 otherwise.
        If SL.IsUndrained = True Then U = 1 Else U = 0
        ' Without a design code, the soil's stored coefficients and angles are returned unchanged.
        If UseTempCode0 = False Then
            TEMPCLAY &= "*Set User Specified Default KaP, KpP for clay type soil" & vbNewLine
            TEMPCLAY &= "* Base parameters: FRcv= " & Math.Round(SL.FRcv, 3) & ", KaCV= " & Math.Round(SL.KaCV, 3) & ", KpCV= " & Math.Round(SL.KpCV, 3) & ", FRpeak= " & Math.Round(SL.FRpeak, 3) & ", KaP= " & Math.Round(SL.KaP, 3) & ", KpP= " & Math.Round(SL.KpP, 3) & "Su= " & Math.Round(SL.Su / Convc, 3) & ""
            TEMPCLAY = "Clay " & U & " " & SL.FRcv & " " & SL.KaCV & " " & SL.KpCV & " " & SL.FR & " " & SL.KaP & " " & SL.KpP & " " & SL.Su / Convc & " " & SL.Eu & " " & SL.Kwu & vbNewLine
            KaCV = SL.KaCV
            KaP = SL.KaP
            KpCV = SL.KpCV
            KpP = SL.KpP
            MyFRcv = SL.FRcv
            MyFRp = SL.FRpeak
            tempSKa = "Clay model: Default Ka (from soil type dialog) used in all stages"
            tempSKp = "Clay model: Dafault Kp (from soil type dialog) used in all stages"
        Else
            Dim NewKpP, NewKaP, NewKpCV, NewKaCV As Double
            Dim RES, DriveEarth As Double
            Dim FS_RES, FS_RF, FS_LV, FS_LP, FS_Su, FS_gSTAB, FS_gDSTAB, FS_EQ, FS_ANCHT, FS_ANCHP As Double
            RES = 1
            Dim NewFRcv, NewFRp As Double
            FS_RF = tempCODE0.F_Fr 'FSfr0
            FS_Su = tempCODE0.F_Su 'FSsu0
            FS_gDSTAB = tempCODE0.F_gDSTAB
            FS_gSTAB = tempCODE0.F_gSTAB
            Dim FRp, FRcv As Double
            FRp = ((SL.FRpeak * Math.PI / 180))
            FRcv = ((SL.FRcv * Math.PI / 180))
            ' Su is factored and converted, for example 50000 / 1.4 / 1000 = 35.714.
            Dim SuNew As Double = SL.Su / FS_Su / Convc
            ' The factored angle is atan(tanφ / F). For φ = 30° and F = 1.25, 0.5774 / 1.25 =
            ' 0.4619, which gives 24.791°.
            NewFRp = Math.Round(Math.Atan(Math.Tan(FRp) / FS_RF) * 180 / Math.PI, 3)
            FS_Su = tempCODE0.F_Su
            DriveEarth = tempCODE0.F_DriveEarth
            FS_RES = tempCODE0.F_RES
            RES = tempCODE0.F_RES
            ' When the global multiplier is used, RES and DriveEarth are set to 1. Resistance and
            ' driving factors are then left out of the coefficients computed here.
            If tempCODE0.UseGlobalMultiplierInParatie = True Then
                RES = 1
                DriveEarth = 1
            End If
            FS_RES = 1 / tempCODE0.F_RES
            FS_gSTAB = tempCODE0.F_gSTAB
            FS_LV = tempCODE0.F_LV
            FS_LP = tempCODE0.F_LP
            FS_EQ = tempCODE0.F_EQ
            FS_ANCHT = tempCODE0.F_ANCH_T
            FS_ANCHP = tempCODE0.F_ANCH_P
            tempSKp = "* Des Approach from stage 0, Kp and Ka for Clay type soil. FS_Su = " & Math.Round(FS_Su, 3) & vbNewLine
            tempSKp &= "* Kp, Ka cannot be modified in future stages. FrCalc = ATAN(tan(FR)/FS)= ATAN[tan(FR)/" & Math.Round(FS_RF, 3) & "]" & vbNewLine
            tempSKp &= "* FS_FR = " & FS_RF & ", FS_Su'= " & FS_Su & vbNewLine
            tempSKp &= "* Base Earth act: Unfav. FS_DriveEarth= " & Math.Round(tempCODE0.F_DriveEarth, 3) & ", Earth resist Fearth.res= " & Math.Round(tempCODE0.F_RES, 3) & vbNewLine
            tempSKp &= "* Base param: FRcv= " & Math.Round(SL.FRcv, 3) & ", KaCV= " & Math.Round(SL.KaCV, 3) & ", KpCV= " & Math.Round(SL.KpCV, 3) & ", FRpeak= " & Math.Round(SL.FRpeak, 3) & ", KaP= " & Math.Round(SL.KaP, 3) & ", KpP= " & Math.Round(SL.KpP, 3) & "Su= " & Math.Round(SL.Su / Convc, 3) & ""
            If tempCODE0.UseGlobalMultiplierInParatie = True Then
                tempSKp &= "*IMPORTANT: Strength adjustments FS_DriveEarth and FS_Resist not applied here because global results are multiplied at end by FS_DriveEarth" & vbNewLine
                tempSKp &= "* IMPORTANT: Used Unfavorable FS_DriveEarth= " & Math.Round(DriveEarth, 3) & ", Earth resistance Fearth.res= " & Math.Round(FS_RES, 3) & vbNewLine
            End If
            ' The factored angle is converted to radians and rounded to 3 decimals before use in
            ' the sines below.
            Dim FRcalcRADp As Double = Math.Round(((NewFRp * Math.PI / 180)), 3)
            Dim FRcalcp As Double = Math.Round(SL.FRpeak, 3)
            Dim TEMP1p As Double
            If Auto_SoilKP_Caquot = False Then
                ' The user's KpP is scaled by the ratio of factored to base Rankine Kp, then
                ' divided by RES. For example, base Kp 3 and factored Kp 2.4 give a ratio of 0.8,
                ' so KpP 3.2 becomes 2.56, and RES 1.25 brings it to 2.048.
                TEMP1p = Math.Round((1 + Math.Sin(FRcalcRADp)) / (1 - Math.Sin(FRcalcRADp)) / ((1 + Math.Sin(FRp)) / (1 - Math.Sin(FRp))), 4)
                NewKpP = SL.KpP * TEMP1p 'kplimit
                NewKpP *= (1 / RES) 'Apply resist factor
                tempSKa = "*KpPcalc= (1/ Fres) x KpP x New Rankine Kp(" & FRcalcRADp & " deg) / Base Rankine Kp(" & FRcalcp & " deg) = " & Math.Round(NewKpP, 3) & vbNewLine
            Else '1/Kp = (Cos^2 φ)/ [(1+ sin φ)* (1+SQRT (sin φ *sin(φ +2δ)))^2]
                ' The table value replaces KpP outright instead of scaling it. It is called with
                ' the rounded radian angle and True as the fourth argument, while other calls in
                ' this module pass degrees with False.
                TEMP1p = Kp_ButteeTable(0, 0, FRcalcRADp, True, True)
                NewKpP = TEMP1p
                NewKpP *= (1 / RES) 'Apply resist factor
                tempSKa = "*KpPcalc= (1 / Fres) x KpP Caquot (" & FRcalcRADp & " = " & Math.Round(NewKpP, 3) & vbNewLine
            End If
            NewKpP = Math.Round(NewKpP, 4)
            ' Ka is always scaled by the inverse Rankine ratio (1 − sin)/(1 + sin), in both Kp
            ' modes, and multiplied by DriveEarth. A lower factored angle therefore raises Ka.
            TEMP1p = (1 - Math.Sin(FRcalcRADp)) / (1 + Math.Sin(FRcalcRADp)) / ((1 - Math.Sin(FRp)) / (1 + Math.Sin(FRp)))
            NewKaP = SL.KaP * TEMP1p * DriveEarth
            NewKaP = Math.Round(NewKaP, 4)
            tempSKa &= "* KaPcalc=  FS_DriveEarth x KaP x New Rankine Ka(" & NewFRp & " deg) / Base Rankine Ka(" & FRcalcp & " deg) = " & Math.Round(NewKaP, 3) & vbNewLine

            FRcv = SL.FRcv * Math.PI / 180
            ' Repeats the same factoring for the constant-volume angle: atan(tan / FS_RF), rounded
            ' to 3 decimals.
            NewFRcv = Math.Round(Math.Atan(Math.Tan(SL.FRcv * Math.PI / 180) / FS_RF) * 180 / Math.PI, 3)
            Dim FRcalcRADcv As Double = Math.Round(((NewFRcv * Math.PI / 180)), 3)
            Dim FRcalccv As Double = SL.FRcv
            If Auto_SoilKP_Caquot = False Then
                TEMP1p = (1 + Math.Sin(FRcalcRADcv)) / (1 - Math.Sin(FRcalcRADcv)) / ((1 + Math.Sin(FRcv)) / (1 - Math.Sin(FRcv)))
                NewKpCV = SL.KpCV * Math.Round(TEMP1p, 4)
                NewKpCV *= (1 / RES) 'Apply resist factor
                tempSKa &= "* KpCVcalc= (1/ Fres) x KpCV x New Rankine Kp(" & NewFRcv & " deg) / Base Rankine Kp(" & SL.FRcv & " deg) = " & Math.Round(NewKpCV, 3) & vbNewLine
            Else
                TEMP1p = Kp_ButteeTable(0, 0, FRcalcRADcv, True, True)
                NewKpCV = TEMP1p
                NewKpCV *= (1 / RES) 'Apply resist factor
                tempSKa &= "* KpCVcalc= (1 / Fres) x KpCV Caquot (" & FRcalcRADcv & " = " & Math.Round(NewKpCV, 3) & vbNewLine
            End If
            NewKpCV = Math.Round(NewKpCV, 4)
            ' The caller receives the factored angles in degrees.
            MyFRcv = NewFRcv
            MyFRp = NewFRp

            TEMP1p = (1 - Math.Sin(FRcalcRADcv)) / (1 + Math.Sin(FRcalcRADcv)) / ((1 - Math.Sin(FRcv)) / (1 + Math.Sin(FRcv)))
            NewKaCV = SL.KaCV * TEMP1p * DriveEarth
            NewKaCV = Math.Round(NewKaCV, 4)
            tempSKa &= "* KaCVcalc= FS_DriveEarth x KaCV x New Rankine Ka(" & NewFRcv & " deg) / Base Rankine Ka(" & FRcalccv & " deg) = " & Math.Round(NewKaCV, 3) & vbNewLine

            'Update Ka,Kp values
            KaCV = NewKaCV
            KaP = NewKaP
            KpCV = NewKpCV
            KpP = NewKpP

            ' The written line uses the factored angles, coefficients and SuNew. Eu and Kwu are
            ' passed through unfactored.
            TEMPCLAY &= "Clay " & U & " " & NewFRcv & " " & Math.Round(NewKaCV, 4) & " " & NewKpCV & " " & NewFRp & " " & NewKaP & " " & Math.Round(NewKpP, 4) & " " & SuNew & " " & SL.Eu & " " & SL.Kwu & vbNewLine
        End If
        Return TEMPCLAY
    End Function
End Module
