' Computes a plate's ultimate geotechnical compression and tension capacity from SPT blow counts;
' the second function runs the same steps but can replace the SPT-based pressures with
' TXDOTpileCap point-bearing results chosen by HA.TXdotMethod. Both functions find the soil, pore
' pressure and vertical effective stress at the plate point (P.X, P.Z). They then ask SPTrec for a
' bearing pressure over a zone below the plate for compression and a zone above it for tension.
' Each pressure is multiplied by the plate area P.Ah and written into P's per-index arrays at MyN.
' Compression capacity is returned, and tension capacity comes back through the ByRef Q1T.
Option Strict On

Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' P's arrays (MySL, MyNSPT, MyNSPT_TENS, Esoil, CAPGEOULT and the rest) must already have
        ''' an entry at MyN, because every result is written there.
        ''' </summary>
        Public Function CalculatePlateCapGEO_ULT_SPT(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef SP As Helical_Pile, ByRef SPTrec As SPT_Record, ByRef SPTbearingAssume As SPT_Bearing_Analysis, ByRef Q1T As Double, ByRef MyXL As MyXML_Result, ByRef MyDES As String, ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep) As Double

            Q1T = 0
            Dim Q1 As Double
            Dim MSL As New Soil(False), my_el As Double
            Dim i As Integer, layers As Double
            Dim tmp_phi As Double, tmp_c As Double, tmpUo As Double, tmpEsoil As Double, tmpRelDensS2 As Double
            Dim tmpGsoil As Double, tmpEsoilT As Double, tmpGsoilT As Double
            Dim ConvC As Double


            ' Cohesion is divided by this factor; with the default, a soil c of 2000 gives tmp_c =
            ' 2. For UnitSystem 2 and above, the project-wide GeneralInfo.ConvC is used instead.
            ConvC = 1000 'in lbs/sq.ft.
            If DS1.ProjectInfo.UnitSystem >= 2 Then ConvC = GeneralInfo.ConvC : GeneralInfo()
            MSL = SoilAt_XYZ(MyN, P.X, P.Z, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)

            tmp_c = MSL.c / ConvC
            ' Degrees are converted to radians here and back to degrees, rounded to 3 places, when
            ' stored in P.PHI.
            tmp_phi = MSL.FR * System.Math.PI / 180

            ' Any failure storing the soil record is ignored, so the capacity calculation still
            ' goes ahead.
            Try
                P.MySL(MyN) = MSL
            Catch ex As Exception

            End Try

            tmpUo = Water_UatXYZ(MyN, DS1, P.X, P.Z, 0, DS1.ProjectInfo)
            my_el = Water_EL(MyN, P.X, DS1, i)


            ' The examined zone is 2 plate diameters deep, or 1.5 for helical piles. For example,
            ' if P.D·ConvDX is 1.0 on a helical pile, tmpL = 1.5, so compression looks from Z down
            ' to Z−1.5 and tension from Z up to Z+1.5.
            layers = 2
            If SP.IsHelical = True Then layers = 1.5

            Dim tmpL As Double = P.D * DS1.ProjectInfo.ConvDX * layers

            Dim SVE As Double
            ' The effective vertical stress at the plate uses the pore pressure and water
            ' elevation found above, and it later scales nQ.
            SVE = MOD_SVE.SVE(MyN, P.X, P.Z, my_el, tmpUo, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, SoilCodes(0), False, P3)

            MyXL.Add_SimpleText("For compression: Examine SPT blow counts from El. " & CStr(System.Math.Round(P.Z, 3)) & GeneralInfo.UnitL & " to El. " & CStr(System.Math.Round(P.Z - tmpL, 3)) & GeneralInfo.UnitL)

            ' The positive tmpL selects the zone below the plate. The moduli and relative density
            ' left in tmpEsoil, tmpGsoil and tmpRelDensS2 are the ones later stored in P.
            Q1 = SPTrec.GetLowBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2, tmpL, UseCustomLineMode, True, tmpEsoil, tmpGsoil, P.MyNSPT(MyN), MyXL, SP.PileInstallMethod, tmpRelDensS2, P3)

            MyXL.Add_SimpleText("For tension: Examine SPT blow counts from El. " & CStr(System.Math.Round(P.Z, 3)) & GeneralInfo.UnitL & " to El. " & CStr(System.Math.Round(P.Z + tmpL, 3)) & GeneralInfo.UnitL)

            ' The negative tmpL selects the zone above the plate. This call gets its own modulus
            ' variables, which are not stored, but it shares tmpRelDensS2 with the compression
            ' call, so P.MySL(MyN).rEur gets whatever value this second call leaves.
            Q1T = SPTrec.GetLowBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2, -tmpL, UseCustomLineMode, True, tmpEsoilT, tmpGsoilT, P.MyNSPT_TENS(MyN), MyXL, SP.PileInstallMethod, tmpRelDensS2, P3)

            Dim nQ As Double


            ' nQ = q/σve + 1 is only logged and stored. For example, Q1 = 20 with SVE = 2 gives nQ
            ' = 11. When SVE is zero or negative, both pressures are zeroed and nQ stays 0.
            If SVE > 0 Then
                nQ = Q1 / SVE + 1
                MyXL.Add_OneParameterMergeTwoParameterFraction("N", "q", "1", "", "+", "q", "comp", Mod_Math.GREEK_Sigma, "ve", CStr(System.Math.Round(nQ, 3)), " for reference, not used")
            Else
                Q1 = 0
                Q1T = 0
            End If
            ' These lines turn pressure into force over the plate area, e.g. q = 20 on Ah = 0.5
            ' gives 10.
            Q1 = Q1 * P.Ah
            Q1T = Q1T * P.Ah
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Comp", "q", "comp.ULT", "A", "PL", CStr(System.Math.Round(Q1, 3)), Project3D.GeneralInfo.UnitS)
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Tension", "q", "tension.ULT", "A", "PL", CStr(System.Math.Round(Q1T, 3)), Project3D.GeneralInfo.UnitS)


            ' Esoil and Gsoil come only from the compression-zone call.
            P.Esoil(MyN) = tmpEsoil
            P.Gsoil(MyN) = tmpGsoil
            P.MySL(MyN).rEur = tmpRelDensS2
            P.PHI(MyN) = System.Math.Round(tmp_phi * 180 / System.Math.PI, 3)
            P.c(MyN) = tmp_c
            P.nQ(MyN) = nQ
            P.V_SVE(MyN) = SVE
            P.CAPGEOULT(MyN) = Q1
            P.CAPGEOULT_TENS(MyN) = Q1T


            CalculatePlateCapGEO_ULT_SPT = Q1

        End Function

        ''' <summary>
        ''' The steps match the SPT function except for the two Select blocks. If HA.TXdotMethod
        ''' matches none of their cases, the SPT-based Q1 and Q1T are kept.
        ''' </summary>
        Public Function CalculatePlateCapGEO_ULT_TexasCone(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef SP As Helical_Pile, ByRef SPTrec As SPT_Record, ByRef SPTbearingAssume As SPT_Bearing_Analysis, ByRef Q1T As Double, ByRef MyXL As MyXML_Result, ByRef MyDES As String, ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep) As Double

            Q1T = 0
            Dim Q1 As Double
            Dim MSL As New Soil(False), my_el As Double
            Dim i As Integer, layers As Double
            Dim tmp_phi As Double, tmp_c As Double, tmpUo As Double, tmpEsoil As Double, tmpRelDensS2 As Double
            Dim tmpGsoil As Double, tmpEsoilT As Double, tmpGsoilT As Double
            Dim ConvC As Double, SelectUnitConv_Stress As Double


            ConvC = 1000 'in lbs/sq.ft.
            If DS1.ProjectInfo.UnitSystem >= 2 Then ConvC = GeneralInfo.ConvC : GeneralInfo()
            MSL = SoilAt_XYZ(MyN, P.X, P.Z, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)

            tmp_c = MSL.c / ConvC
            tmp_phi = MSL.FR * System.Math.PI / 180

            Try
                P.MySL(MyN) = MSL
            Catch ex As Exception

            End Try

            tmpUo = Water_UatXYZ(MyN, DS1, P.X, P.Z, 0, DS1.ProjectInfo)
            my_el = Water_EL(MyN, P.X, DS1, i)


            layers = 2
            If SP.IsHelical = True Then layers = 1.5

            Dim tmpL As Double = P.D * DS1.ProjectInfo.ConvDX * layers

            Dim SVE As Double
            SVE = MOD_SVE.SVE(MyN, P.X, P.Z, my_el, tmpUo, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, SoilCodes(0), False, P3)

            MyXL.Add_SimpleText("For compression: Examine initial SPT blow counts from El. " & CStr(System.Math.Round(P.Z, 3)) & GeneralInfo.UnitL & " to El. " & CStr(System.Math.Round(P.Z - tmpL, 3)) & GeneralInfo.UnitL)

            ' The SPT call still runs first. It receives P.MyNSPT(MyN), which each point-bearing
            ' routine below reads, and it supplies the moduli stored at the end.
            Q1 = SPTrec.GetLowBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2, tmpL, UseCustomLineMode, True, tmpEsoil, tmpGsoil, P.MyNSPT(MyN), MyXL, SP.PileInstallMethod, tmpRelDensS2, P3)

            ' This is a stress unit factor for the project's unit system, passed to every
            ' point-bearing routine.
            SelectUnitConv_Stress = DetermineUnitConvertorStress(1, DS1.ProjectInfo.UnitSystem)

            'Texas DOt
            Select Case HA.TXdotMethod

                Case TXdotPointBearing.DotMehtod2_Tex606J
                    Q1 = TXDOTpileCap.PointBearing(P.MySL(MyN), P.MyNSPT(MyN), SelectUnitConv_Stress, MyXL)
                Case TXdotPointBearing.SalmanMethod2020_Tex132E
                    ' The depth below ground is the first stage's surface elevation at X minus the
                    ' plate elevation, clamped at 0. For example, a surface at 100 and Z = 92
                    ' gives a depth of 8, and a plate above the surface gives 0.
                    Dim depth_atPileTip As Double = System.Math.Max(Y_SurfaceNoWalls(0, P.X, DS1.Stages(0)) - P.Z, 0)
                    Dim depthRQD_atPileTip As Double = SPTrec.GetRQDatDepth(depth_atPileTip)

                    Q1 = TXDOTpileCap.PointBearingSalman(P.MySL(MyN), P.MyNSPT(MyN), SelectUnitConv_Stress, MyXL, depthRQD_atPileTip, HA.ForceHardShale)
                Case TXdotPointBearing.SalmanMethod2024_2
                    Dim depth_atPileTip As Double = System.Math.Max(Y_SurfaceNoWalls(0, P.X, DS1.Stages(0)) - P.Z, 0)
                    Dim depthRQD_atPileTip As Double = SPTrec.GetRQDatDepth(depth_atPileTip)
                    ' The 2024 method reads both RQD and REC at the plate depth, while the 2020
                    ' method reads only RQD.
                    Dim depthRECat_atPileTip As Double = SPTrec.GetRECatDepth(depth_atPileTip)

                    Q1 = TXDOTpileCap.PointBearingSalman2024(P.MySL(MyN), P.MyNSPT(MyN), SelectUnitConv_Stress, MyXL, depthRQD_atPileTip, depthRECat_atPileTip, HA.SalmanUseRockQU, DS1.ProjectInfo, HA.SalmanDontLimitTCPto2INCH)
            End Select


            MyXL.Add_SimpleText("For tension: Examine SPT blow counts from El. " & CStr(System.Math.Round(P.Z, 3)) & GeneralInfo.UnitL & " to El. " & CStr(System.Math.Round(P.Z + tmpL, 3)) & GeneralInfo.UnitL)

            ' The tension zone runs upward from the plate, as in the SPT function, and the result
            ' may again be replaced below.
            Q1T = SPTrec.GetLowBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2, -tmpL, UseCustomLineMode, True, tmpEsoilT, tmpGsoilT, P.MyNSPT_TENS(MyN), MyXL, SP.PileInstallMethod, tmpRelDensS2, P3)

            'Texas DOt
            Select Case HA.TXdotMethod

                Case TXdotPointBearing.DotMehtod2_Tex606J
                    Q1T = TXDOTpileCap.PointBearing(P.MySL(MyN), P.MyNSPT_TENS(MyN), SelectUnitConv_Stress, MyXL)
                Case TXdotPointBearing.SalmanMethod2020_Tex132E
                    Dim depth_atPileTip As Double = System.Math.Max(Y_SurfaceNoWalls(0, P.X, DS1.Stages(0)) - P.Z, 0)
                    Dim depthRQD_atPileTip As Double = SPTrec.GetRQDatDepth(depth_atPileTip)

                    Q1T = TXDOTpileCap.PointBearingSalman(P.MySL(MyN), P.MyNSPT_TENS(MyN), SelectUnitConv_Stress, MyXL, depthRQD_atPileTip, HA.ForceHardShale)
                Case TXdotPointBearing.SalmanMethod2024_2
                    Dim depth_atPileTip As Double = System.Math.Max(Y_SurfaceNoWalls(0, P.X, DS1.Stages(0)) - P.Z, 0)
                    Dim depthRQD_atPileTip As Double = SPTrec.GetRQDatDepth(depth_atPileTip)
                    Dim depthRECat_atPileTip As Double = SPTrec.GetRECatDepth(depth_atPileTip)

                    Q1T = TXDOTpileCap.PointBearingSalman2024(P.MySL(MyN), P.MyNSPT_TENS(MyN), SelectUnitConv_Stress, MyXL, depthRQD_atPileTip, depthRECat_atPileTip, HA.SalmanUseRockQU, DS1.ProjectInfo, HA.SalmanDontLimitTCPto2INCH)
            End Select

            Dim nQ As Double

            ' When a point-bearing case ran, nQ here uses the replaced compression pressure.
            If SVE > 0 Then
                nQ = Q1 / SVE + 1
                MyXL.Add_OneParameterMergeTwoParameterFraction("N", "q", "1", "", "+", "q", "comp", Mod_Math.GREEK_Sigma, "ve", CStr(System.Math.Round(nQ, 3)), " for reference, not used")
            Else
                Q1 = 0
                Q1T = 0
            End If
            Q1 = Q1 * P.Ah
            Q1T = Q1T * P.Ah
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Comp", "q", "comp.ULT", "A", "PL", CStr(System.Math.Round(Q1, 3)), Project3D.GeneralInfo.UnitS)
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Tension", "q", "tension.ULT", "A", "PL", CStr(System.Math.Round(Q1T, 3)), Project3D.GeneralInfo.UnitS)


            P.Esoil(MyN) = tmpEsoil
            P.Gsoil(MyN) = tmpGsoil
            P.MySL(MyN).rEur = tmpRelDensS2
            P.PHI(MyN) = System.Math.Round(tmp_phi * 180 / System.Math.PI, 3)
            P.c(MyN) = tmp_c
            P.nQ(MyN) = nQ
            P.V_SVE(MyN) = SVE
            P.CAPGEOULT(MyN) = Q1
            P.CAPGEOULT_TENS(MyN) = Q1T


            ' Only compression capacity is returned; tension is returned through Q1T and stored in
            ' P.CAPGEOULT_TENS.
            CalculatePlateCapGEO_ULT_TexasCone = Q1

        End Function


    End Class






End Module
