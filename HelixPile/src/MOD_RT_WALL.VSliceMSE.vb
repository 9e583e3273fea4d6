Imports System.Math

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' MSE form of Fhorizontal_VSliceSoil: horizontal earth thrust on the vertical plane through the
    ''' back of a reinforcement (xs) from the ground yt down to the layer ys, for the coherent gravity
    ''' method (lateral earth pressure on the back of the reinforced zone; Coulomb/Rankine Ka,
    ''' at-rest Ko(1+sin beta)). There is no RT wall, so the vertical stress is the free-field one.
    ''' Returns the earth force; Ycenter its elevation, FZfriction the vertical wall-friction force,
    ''' FwaterX/ZwaterX the water force and its elevation, SURC_HORIZ_B the surcharge part (included
    ''' in the result). With ComputeKaTributary False a single Ka (of the soil at ys) serves the slice.
    ''' </summary>
    Public Function Fhorizontal_VSliceSoilMSE(ByRef TYPP As Integer, ByRef ST As MOD_StageClass.Stage, ByVal MyN As Integer, ByRef xs As Double,
                                              ByRef ys As Double, ByRef yt As Double, ByVal VER_Ndiv As Integer,
                                              ByRef GWT As MODwater.GroundWaterStageData, ByVal MyB As MOD_BoringClass.Boring,
                                              ByRef MyW As MOD_WallResults.WallInstance, ByRef MyU As Integer,
                                              ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                              ByRef DS As MOD_DesignSection.DesignSection, ByVal AddWaterB As Boolean,
                                              ByRef Ycenter As Double, ByVal DR_Side As Integer, ByRef FZfriction As Double, ByRef THETArad As Double,
                                              ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                              ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double,
                                              ByRef Wres As MOD_WallResults.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                              ByVal ComputeKaTributary As Boolean, ByRef SURC_HORIZ_B As Double) As Double
        'TYPP = 0 AT REST, 1 = COULOMB, 2 = RANKINE (as Fhorizontal_VSliceSoil)
        Dim Xa, YfzL, mfar As Double
        FZfriction = 0 : SURC_HORIZ_B = 0 : Ycenter = ys
        If VER_Ndiv < 1 OrElse yt <= ys Then
            FwaterX = Water_between_two_points(DS, MyN, xs, ys, yt, ZwaterX)
            Return 0
        End If
        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)
        Dim n As Integer = VER_Ndiv
        Dim DL(n), Ka(n), C(n), SV(n), U(n), Dlt(n), Fs(n) As Double
        Dim dD As Double = (yt - ys) / n
        Dim cConv As Double = 1000
        If MyU >= 2 Then cConv = 1 / DS.ProjectInfo.ConvC
        Dim Kop As Double = tempUserCode.S(0).F_DriveEarth
        If tempUserCode.S(0).UseCustomFS_DriveActive Then Kop = tempUserCode.S(0).FS_DriveActive
        Dim Sgn As Integer = -1 ' -1: cohesion reduces the active pressure; Rankine (passive form) adds it
        If TYPP = 2 Then Sgn = 1
        Dim UavrMax As Double = Water_EL(MyN, GWT, xs, MyW.X, DS.Staging(0).S(MyN))
        Dim LXARA As Integer = If(DR_Side <= 0, 1, -1)
        Dim SurFlag As Boolean
        Dim SoilBase As MODsoils.Soil = SoilAt_XYZ(MyN, xs, ys, ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
        For i = 0 To n
            DL(i) = yt - dD * i
            Dim Soili As MODsoils.Soil = If(ComputeKaTributary, SoilAt_XYZ(MyN, xs, DL(i), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0), SoilBase)
            Dim fr As Double = Soili.FR * PI / 180
            C(i) = Soili.C / cConv
            U(i) = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, DL(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            SV(i) = SVE(P3.Slabs, MyN, xs, DL(i), UavrMax, U(i), ST, MyB, MyW, True, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, False, P3)
            If ST.UseWallFRA Then Dlt(i) = Return_ActiveWallFrictionDeltaRAD(MyW, fr)
            ' surface slope over a horizontal span of one third of the depth, as in the RT-wall slice
            Dim beta As Double = SurfaceAngle_X1X2(MyN, xs, xs - LXARA * (yt - DL(i)) / 3, ST, MyW, P3)
            If Double.IsNaN(beta) OrElse Double.IsInfinity(beta) Then beta = 0
            Select Case TYPP
                Case 0
                    Dim lC As Integer = LayerAt_XYZ(MyN, xs, DL(i), ST, MyB, MyW, DS, False, P3.Soils, P3)
                    If lC > 0 Then Ka(i) = MyB.MyLayers(lC).Ko * (1.0 + Sin(beta))
                    C(i) = 0
                Case 1
                    Ka(i) = Coulomb_Ka(fr, PI / 2.0, beta, Dlt(i), True, True)
                Case Else
                    Ka(i) = (1 + Sin(fr)) / (1 - Sin(fr))
            End Select
            Fs(i) = Math.Max(-Sgn * Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, DL(i), Soili.v, ST, MyW, DS, LXARA, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, SurFlag, P3, 0), 0)
        Next
        For i = 0 To n - 1
            Dim j As Integer = i + 1
            Dim F1 As Double = Math.Max(Ka(i) * SV(i) + Sgn * 2 * C(i) * Sqrt(Ka(i)), 0)
            Dim F2 As Double = Math.Max(Ka(j) * SV(j) + Sgn * 2 * C(j) * Sqrt(Ka(j)), 0)
            If AddWaterB Then F1 += U(i) : F2 += U(j)
            mfar += (F1 * Tan(Dlt(i)) + F2 * Tan(Dlt(j))) * dD / 2
            Dim Fq As Double = dD * (Fs(i) + Fs(j)) / 2
            SURC_HORIZ_B += Fq
            Dim Lt As Double = dD * (F1 + F2) / 2 * Kop + Fq
            If Lt <> 0 Then YfzL += Lt * (DL(i) - Mod_Math.TrapezoidRight_Center(dD, F1 + Fs(i), F2 + Fs(j)))
            Xa += Lt
        Next
        If Xa <> 0 Then Ycenter = YfzL / Xa Else Ycenter = ys + (yt - ys) / 3
        FZfriction = mfar
        FwaterX = Water_between_two_points(DS, MyN, xs, ys, yt, ZwaterX)
        Return Xa
    End Function

End Module
