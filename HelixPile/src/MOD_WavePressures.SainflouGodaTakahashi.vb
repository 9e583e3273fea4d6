' Evaluates coastal wave-pressure formulas and applies them to one footing for one design stage.
' The small functions each return a single parameter of the Sainflou, Goda or Takahashi relations
' and, when a MyXML_Result is passed, write the equation and its rounded value to the report.
' ReturnWaveLength supplies the wave length that Return_po and the p2 functions divide by.
' CalculateWavePressures finds the footing's extreme points along the wave direction and picks the
' loaded side. It then fills a WaveResult from GenerateWavePressureBaseValues and the overtopping
' rate, and finally scales the pressures by a load factor.
Option Strict Off
Option Explicit On

Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODdwarsregels_Sem
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_PileCapResults
Imports HelixPile.MODwater
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODDwarsregels
Imports HelixPile.MOD_SVE


Partial Module MOD_WavePressures

    Partial Public Class WaveAnalysisSettings


#Region "WAVE PRESSURE STATEMENTS"


        ''' <summary>
        ''' Returns the wave pressure po at the bottom as a head term divided by a cosh
        ''' depth-attenuation term; Method picks which height and which multiplier are used, and the
        ''' label written with the equation names the variant.
        ''' </summary>
        Public Function Return_po(ByRef Method As Integer, _
                                  ByRef pg_water As Double, _
                                  ByRef Hlocal As Double, _
                                  ByRef Hinc As Double, _
                                  ByRef d_water As Double, _
                                  ByRef Hwave As Double, _
                                  ByRef Lwave As Double, _
                                  ByRef MyXML As MyXML_Result, _
                                  ByRef MyI As ProjectInformation) As Double
            Dim po As Double
            ' A Method other than 1 to 4 matches no case, so po stays 0 and nothing is reported.
            Select Case Method
                Case 1
                    ' Case 1 uses pi*d/L inside cosh, not 2*pi*d/L as the other cases do; for
                    ' pg_water=10, Hlocal=2, d_water=10, Lwave=100: cosh(0.314)=1.050, so po =
                    ' 40/1.050 = 38.10.
                    po = pg_water * 2 * Hlocal / Math.Cosh(Math.PI * d_water / Lwave)
                    If MyXML IsNot Nothing Then

                        ' The reported value is rounded to RoundF+1 decimals, but the returned po
                        ' is not rounded.
                        MyXML.Add_FractionTwoByTwo("p", "o", " 2 pg", _
                                                   "water", "", "H", "local", "", _
                                                   "cosh(" & GREEK_PI & " d", "water", "", "/Lwave)", "", "", CStr(Math.Round(po, MyI.RoundF + 1)), MyI.UnitS & " Sainflou")

                    End If
                Case 2
                    ' For pg_water=10, Hinc=2, d_water=10, Lwave=100: cosh(0.628)=1.204, so po =
                    ' 20/1.204 = 16.61.
                    po = pg_water * Hinc / Math.Cosh(2 * Math.PI * d_water / Lwave)
                    If MyXML IsNot Nothing Then MyXML.Add_FractionTwoByTwo("p", "o", " pg", _
                                                   "water", "", "H", "inc", "", _
                                                   "cosh(2" & GREEK_PI & " d", "water", "", "/Lwave)", "", "", CStr(Math.Round(po, MyI.RoundF + 1)), MyI.UnitS & " Leidraad Kustwerken 2003")

                Case 3
                    ' Identical to case 2 apart from the factor 2, so the same inputs give 33.22.
                    po = pg_water * 2 * Hinc / Math.Cosh(2 * Math.PI * d_water / Lwave)
                    If MyXML IsNot Nothing Then MyXML.Add_FractionTwoByTwo("p", "o", "2 pg", _
                                                     "water", "", "H", "inc", "", _
                                                     "cosh(2" & GREEK_PI & " d", "water", "", "/Lwave)", "", "", CStr(Math.Round(po, MyI.RoundF + 1)), MyI.UnitS & " CEM 2002")

                Case 4
                    ' Uses Hwave instead of Hinc, with no factor 2.
                    po = pg_water * Hwave / Math.Cosh(2 * Math.PI * d_water / Lwave)
                    If MyXML IsNot Nothing Then MyXML.Add_FractionTwoByTwo("p", "o", "pg", _
                                                         "water", "", "H", "wave", "", _
                                                         "cosh(2" & GREEK_PI & " d", "water", "", "/Lwave)", "", "", CStr(Math.Round(po, MyI.RoundF + 1)), MyI.UnitS & " CEM 2002")


            End Select
            Return po
        End Function
        ''' <summary>
        ''' Returns pg_water times the summed heads alpha_loc and ho; nothing is written to the
        ''' report.
        ''' </summary>
        Public Function SainFlou_p1(ByRef pg_water As Double, ByRef alpha_loc As Double, ByRef ho As Double) As Double
            Return pg_water * (alpha_loc + ho)
        End Function

#Region "Return p1"

        ''' <summary>
        ''' Returns Sain flou p1 
        ''' </summary>
        ''' <param name="pg_water"></param>
        ''' <param name="Hd"></param>
        ''' <param name="ho"></param>
        ''' <param name="d_water"></param>
        ''' <param name="po"></param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        Public Function SainFlou_p1_Alt(ByRef pg_water As Double, _
                                        ByRef Hd As Double, ByRef ho As Double, ByRef d_water As Double, _
                                        ByRef po As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Interpolates linearly between 0 at the top and po + pg_water*d_water at the bottom:
            ' with po=16.61, pg_water=10, d_water=10, Hd=2, ho=0.5 it gives 116.61*2.5/12.5 =
            ' 23.32; the report rounds to 3 decimals rather than RoundF+1.
            SainFlou_p1_Alt = (po + pg_water * d_water) * (Hd + ho) / (d_water + Hd + ho)
            If MyXML IsNot Nothing Then MyXML.Add_OneParameterMergeTwoParameterFraction("p", "1", "(po + pg.water * d.water)", "", "", "Hd + ho", _
                                                                              "", "d.water + Hd + Ho", "", _
                                                                                         CStr(Math.Round(SainFlou_p1_Alt, 3)), MyI.UnitL & " Sainflou Alternative method")

        End Function

        ''' <summary>
        ''' Returns p3 according to Sainflou-McConnell
        ''' </summary>
        ''' <param name="pg_water"></param>
        ''' <param name="ho"></param>
        ''' <param name="Hinc"></param>
        ''' <param name="Method"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SainFlou_p3(ByRef pg_water As Double, ByRef ho As Double, ByRef Hinc As Double, ByRef Method As Integer, _
                                    ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef subscriptHo As String) As Double
            ' Method 1 adds the 1.27 factor; every other value falls back to the plain hydrostatic
            ' difference.
            Select Case Method
                Case 1
                    ' Result is negative when ho exceeds Hinc; for pg_water=10, Hinc=2, ho=0.5 it
                    ' is 1.27*15 = 19.05, against 15 for the other methods.
                    SainFlou_p3 = 1.27 * pg_water * (Hinc - ho)
                    If MyXML IsNot Nothing Then MyXML.Add_ThreeParameterMerge("p", "3.low", "1.27 pg", "water", "", "", _
                                                                              "(", "H", "inc", "", "-", "h", subscriptHo, "", ")", CStr(Math.Round(SainFlou_p3, MyI.RoundF + 1)), _
                                                                              MyI.UnitS & " Seaward SainFlou-McConnell")

                Case Else
                    SainFlou_p3 = pg_water * (Hinc - ho)
                    If MyXML IsNot Nothing Then MyXML.Add_ThreeParameterMerge("p", "3.low", "pg", "water", "", "", _
                                                         "(", "H", "inc", "", "-", "h", subscriptHo, "", ")", CStr(Math.Round(SainFlou_p3, MyI.RoundF + 1)), _
                                                         MyI.UnitS & " seaward basic equation")

            End Select
        End Function
#End Region
#Region "RETURN p2 bottom --------------------------------------------------------------------------------------------"

        ''' <summary>
        ''' Only for death wave according to Sainflou  
        ''' </summary>
        ''' <param name="pg_water"></param>
        ''' <param name="po"></param>
        ''' <param name="Hinc"></param>
        ''' <param name="d_water"></param>
        ''' <param name="Lwave"></param>
        ''' <param name="Method"></param>
        ''' <param name="MyXML"></param>
        ''' <returns></returns>
        Public Function SailFlou_p2bot_seaward(ByRef pg_water As Double, ByRef po As Double, _
                                               ByRef Hinc As Double, ByRef d_water As Double, ByRef Lwave As Double, _
                                               ByRef Method As Integer, _
                                               ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, _
                                               ByRef subscriptHinc As String) As Double
            ' Only Method 1 computes a separate bottom pressure; any other Method passes po
            ' through unchanged, so callers must have computed po before this.
            Select Case Method
                Case 1 'MdE used in sainflou method
                    ' Same as Return_po case 2 scaled by 1.27: the example there gives 1.27*16.61
                    ' = 21.09.
                    Dim d As Double = 1.27 * pg_water * Hinc / Math.Cosh(2 * Math.PI * d_water / Lwave)
                    If MyXML IsNot Nothing Then MyXML.Add_FractionTwoByTwo("p", "2.bot.seaward", "1.27 pg", _
                                                                           "water", "", "H", subscriptHinc, "", _
                                                                        "cosh(2" & GREEK_PI & " d", "water", "", "/Lwave)", "", "", _
                                                                        CStr(Math.Round(d, MyI.RoundF + 1)), MyI.UnitS & " Seaward SainFlou-McConnell")

                    Return d
                Case Else
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("p", "2.bot.seaward", CStr(Math.Round(po, MyI.RoundF + 1)), MyI.UnitF & " set to po")
                    Return po
            End Select
        End Function


#End Region
#Region "SAIN FLOU --------------------------------------------------------------------------------------------"

#Region "CEM 2002 METHOD"

        ''' <summary>
        ''' return the reduction factor for wave pressure on front side of wall.
        ''' </summary>
        ''' <param name="Hwave"></param>
        ''' <param name="d_front"></param>
        ''' <returns></returns>
        Public Function Takahashi_alpha_i0(ByRef Hwave As Double, ByRef d_front As Double) As Double
            ' Equals min(Hwave/d_front, 2): Hwave=3, d_front=2 gives 1.5, and Hwave=5, d_front=2
            ' is capped at 2; d_front = 0 is not guarded.
            If Hwave <= 2 * d_front Then
                Return Hwave / d_front
            Else
                Return 2
            End If
        End Function

        ''' <summary>
        ''' Branches on the sign of d2. For d1=0.576 and d2=-0.597 (see Takahashi_d11), it gives
        ''' cos(-0.597)/cosh(0.576) = 0.827/1.171 = 0.707; with d1 = d2 = 0 the result is 1.
        ''' </summary>
        Public Function Takahash_alpha_i1(ByRef d2 As Double, ByRef d1 As Double) As Double
            If d2 <= 0 Then
                Return Math.Cos(d2) / Math.Cosh(d1)
            Else
                Return 1 / (Math.Cosh(d1) * Math.Cosh(d2) ^ 0.5)
            End If
        End Function

#Region "TAKAHASHI d1 & d2 =================================================================================="


        ''' <summary>
        ''' Scales d11 by 20 when it is zero or negative and by 15 when positive, so the slope
        ''' changes at 0.
        ''' </summary>
        Public Function Takahashi_d1(ByRef d11 As Double) As Double
            If d11 <= 0 Then
                Return 20 * d11
            Else
                Return 15 * d11
            End If
        End Function
        ''' <summary>
        ''' Scales d22 by 3 when positive and by 4.9 when zero or negative.
        ''' </summary>
        Public Function Takahashi_d2(ByRef d22 As Double) As Double
            If d22 > 0 Then
                Return 3 * d22
            Else
                Return 4.9 * d22
            End If
        End Function

        ''' <summary>
        ''' For current relation 
        ''' </summary>
        ''' <param name="Bm"></param>
        ''' <param name="Lwave"></param>
        ''' <param name="h_far"></param>
        ''' <param name="d_front"></param>
        ''' <returns></returns>
        Public Function Takahashi_d11(ByRef Bm As Double, ByRef Lwave As Double, ByRef h_far As Double, ByRef d_front As Double) As Double
            ' Both brackets vanish at Bm/Lwave = 0.12 and (h_far-d_front)/h_far = 0.6. For Bm=20,
            ' Lwave=100, h_far=10, d_front=5 the value is 0.93*0.08 + 0.36*(-0.1) = 0.0384, so
            ' Takahashi_d1 gives 0.576; h_far or Lwave of 0 yields an infinite or NaN Double.
            Return 0.93 * (Bm / Lwave - 0.12) + 0.36 * ((h_far - d_front) / h_far - 0.6)
        End Function

        ''' <summary>
        ''' Same two brackets with different weights and sign; the example above gives -0.0288 -
        ''' 0.093 = -0.1218, so Takahashi_d2 gives -0.597.
        ''' </summary>
        Public Function Takahashi_d22(ByRef Bm As Double, ByRef Lwave As Double, ByRef h_far As Double, ByRef d_front As Double) As Double
            Return -0.36 * (Bm / Lwave - 0.12) + 0.93 * ((h_far - d_front) / h_far - 0.6)
        End Function

#End Region


#End Region


#Region "Goda Wave Methods"

#Region "Parameters goda"


#Region "Goda nstar"
        ''' <summary>
        ''' For Brad=0 (cos=1), Lamda1=1, Hd=4 it gives 0.75*2*4 = 6; Brad is taken in radians by
        ''' Math.Cos.
        ''' </summary>
        Public Function Goda_nStar(ByRef Brad As Double, ByRef Lamda1 As Double, ByRef Hd As Double, ByRef MyXML As MyXML_Result) As Double
            Goda_nStar = 0.75 * (1 + Math.Cos(Brad)) * Lamda1 * Hd
            If MyXML IsNot Nothing Then MyXML.Add_ThreeParameterMerge("n", "*", "0.75(1+cos(" & GREEK_BETA & "))", "", "", "", "", _
                             GREEK_Lamda, "1", "", "", "H", "d", "", "", CStr(Math.Round(Goda_nStar, 3)), " ")

        End Function

#End Region

        ''' <summary>
        ''' Returns parameter a1 for the formulation of Goda
        ''' </summary>
        ''' <param name="h_front"></param>
        ''' <param name="Ld"></param>
        ''' <returns></returns>
        Public Function Goda_a1(ByRef h_front As Double, ByRef Ld As Double, ByRef MyXML As MyXML_Result) As Double
            Dim gamma1 As Double = 0.6
            Dim gamma2 As Double = 0.5
            ' z is the same 4*pi*h_front/Ld that is passed to sinh on the next line, so the result
            ' is 0.6 + 0.5*(z/sinh(z))^2.
            Dim z As Double = 4 * Math.PI * h_front / Ld
            Goda_a1 = gamma1 + gamma2 * (z / sinh(4 * Math.PI * h_front / Ld)) ^ 2
            If MyXML IsNot Nothing Then MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_ALPHA, "1", "0.6", "", " +0.5", "[4 " & GREEK_PI & " h.front/L", _
                            "d", "sinh(4 " & GREEK_PI & " h.front/Ld)", "", CStr(Math.Round(Goda_a1, 3)), " Goda parameter", "2")
        End Function
        Public Function Goda_a2(ByRef hb As Double, ByRef Hd As Double, ByRef d_front As Double, ByRef MyXML As MyXML_Result) As Double
            ' a1 and a2 are the two candidates written to the report as v1 and v2, and the smaller
            ' one is returned. For hb=10, d_front=6, Hd=4: a1 = (4/30)*(4/6)^2 = 0.059 and a2 = 3,
            ' so 0.059 is returned.
            Dim a1 As Double = ((hb - d_front) / (3 * hb)) * (Hd / d_front) ^ 2
            Dim a2 As Double = 2 * d_front / Hd
            Dim a As Double = Math.Min(a1, a2)
            If MyXML IsNot Nothing Then
                MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent("v", "1", "(hb -d.front)/(3 hb)", "", "", "H", _
                             "d", "d", "front", CStr(Math.Round(a1, 3)), "", "2")
                MyXML.Add_FractionSimple("v", "2", "", "d", "front", "", "", "H", "d", "", "", CStr(Math.Round(a2, 3)), "")
                MyXML.Add_TwoParameterMinComma(GREEK_ALPHA, "2", "v", "1", "v", "2", CStr(Math.Round(a, 3)), " according to Goda")
            End If
            Return a
        End Function
        Public Function Goda_a3(ByRef h_front As Double, ByRef h_prime As Double, ByRef Ld As Double, ByRef MyXML As MyXML_Result) As Double
            ' For h_front=10, h_prime=8, Ld=100: cosh(0.628)=1.204, so 1-1/1.204 = 0.169, and
            ' alpha3 = 1 - 0.8*0.169 = 0.865.
            Goda_a3 = 1 - (h_prime / h_front) * (1 - (1 / Math.Cosh(2 * Math.PI * h_front / Ld)))
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_ALPHA, "3", "1 -(h.prime/h.front)(1 - 1/(Cosh(2 " & GREEK_PI & " h.front/Ld))) = " _
               & CStr(Math.Round(Goda_a3, 3)), " according to Goda")
        End Function
        Public Function Goda_a4(ByRef nStar As Double, ByRef hc As Double, ByRef MyXML As MyXML_Result) As Double
            ' Nonzero only when nStar exceeds hc: nStar=6, hc=4 gives 1-4/6 = 0.333, while nStar
            ' <= hc returns 0 and avoids dividing by a zero nStar.
            If nStar > hc Then
                Goda_a4 = 1 - (hc / nStar)
                If MyXML IsNot Nothing Then MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_ALPHA, "4", "1", "", "-", "h", _
                             "c", "n", "*", CStr(Math.Round(Goda_a4, 3)), " because n* is greater than hc")

            Else
                Goda_a4 = 0
                If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_ALPHA, "4", "0", " because nStar smaller equal to hc")

            End If
        End Function
        Public Function Goda_p1(ByRef BETArad As Double, ByRef LAMDA1 As Double, ByRef a1 As Double, ByRef LAMDA2 As Double, ByRef a_star As Double, ByRef Hd As Double, ByRef pg_water As Double) As Double
            ' Combines the direction factor with alpha1 weighted by LAMDA1 and a_star weighted by
            ' LAMDA2*cos^2(BETArad), all times pg_water*Hd; with BETArad=0 it reduces to
            ' (LAMDA1*a1 + LAMDA2*a_star)*pg_water*Hd; nothing is reported.
            Goda_p1 = 0.5 * (1 + Math.Cos(BETArad)) * (LAMDA1 * a1 + LAMDA2 * a_star * Math.Cos(BETArad) ^ 2) * pg_water * Hd

        End Function


#End Region


#End Region

        ''' <summary>
        ''' Returns L unchanged for MyType 0; otherwise it picks a period and applies the deep-water
        ''' linear relation L = g*T^2/(2*pi).
        ''' </summary>
        Public Function ReturnWaveLength(ByRef MyType As Integer, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Twave As Double
            Dim gravity As Double = 9.81
            ' When UnitSystem is 1, gravity is scaled by a constant factor, so the length comes
            ' out in the project's length unit.
            If MyI.UnitSystem = 1 Then
                gravity *= 3.280839895013123
            End If
            ' MyType 1 reads Tp, 2 reads T1_3 and 3 reads Tavg; any other value leaves Twave at 0,
            ' so the returned length is 0.
            Select Case MyType
                Case 0
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("L", "wave", CStr(Math.Round(L, 3)), MyI.UnitL & " user defined wave length.")
                    Return L
                Case 2
                    Twave = T1_3
                    If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("T", "wave", " ", "", "T", "1_3", CStr(Math.Round(Twave, 3)), "sec")
                Case 3
                    Twave = Tavg
                    If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("T", "wave", " ", "", "T", "average", CStr(Math.Round(Twave, 3)), "sec")
                Case 1
                    Twave = Tp
                    If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("T", "wave", " ", "", "T", "peak", CStr(Math.Round(Twave, 3)), "sec")
            End Select
            ' With g=9.81 and Twave=8 s: 9.81*64/6.283 = 99.92.
            Dim Lwave As Double = gravity * Twave ^ 2 / (2 * Math.PI)
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("g", "", CStr(Math.Round(gravity, 2)), MyI.UnitL & "/sec2")
                MyXML.Add_FractionTwoByOne("L", "wave", "g", "", "", "T", "wave", "2", "2" & GREEK_PI, "", "", CStr(Math.Round(Lwave, 3)), MyI.UnitL)
            End If
            Return Lwave
        End Function

#Region "REAL WAVE PRESSURES"


        ''' <summary>
        ''' Computes the wave results of stage MyN for footing FT into Wres: overtopping flow, then
        ''' the side-dependent pressure elevations and magnitudes, then optional amplification;
        ''' nothing happens unless EnableQuayModule is set.
        ''' </summary>
        Public Sub CalculateWavePressures(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef FT As Footing, _
                                          ByRef MyXML As MyXML_Result, ByRef Wres As MOD_PileCapResults.WaveResult, _
                                          ByVal AmplifyWavePressures As Boolean, ByRef tempUserCode As General_SoilCode, ByVal UseStandardFactor As Boolean, ByVal StandardFactor As Double)
            If EnableQuayModule Then

                Dim MyStage As Stage = DS.Stages(MyN)

                'NORMAL WAVE ATTACK----------------------------------------------------------------------------------------------------
                Dim WavePressureRotation As Double = AngleWaveDEG
                ' Side 2 of this settings object turns the search direction to 180 degrees instead
                ' of AngleWaveDEG.
                If Side = 2 Then WavePressureRotation = 180
                ' The two returned points are used as index 0 for the left side and index 1 for
                ' the right side in everything that follows.
                Dim TMP_PTFT As List(Of MOD_RC_Slab.Node3D) = FT.ReturnMinMaxPTSatVector(WavePressureRotation)

                Dim z1 As Double = Y_SurfaceNoWalls(MyN, TMP_PTFT(0).X, DS.Stages(MyN))
                Dim z2 As Double = Y_SurfaceNoWalls(MyN, TMP_PTFT(1).X, DS.Stages(MyN))
                ' Exits without touching Wres when FT.z + FT.T lies above the lower of the two
                ' surface elevations, so such footings get no wave results.
                If FT.z + FT.T > Math.Min(z2, z1) Then Exit Sub

                ' The extreme points are stored only after the elevation check has passed.
                Wres.PTFT.AddRange(TMP_PTFT)

                ' Water levels are taken at the same two points, so left and right can differ when
                ' the water surface varies along X.
                Dim WaterLeft As Double = Y_water(MyN, DS.Stages(MyN).Water, TMP_PTFT(0).X, FT.x)
                Dim WaterRight As Double = Y_water(MyN, DS.Stages(MyN).Water, TMP_PTFT(1).X, FT.x)
                MyXML.Add_SimpleText("Examine wave pressures for stage " & MyStage.Name)
                MyXML.Add_SimpleEqual("EL", "wL", CStr(Math.Round(WaterLeft, 3)), _
                                      DS.ProjectInfo.UnitL & " water level of left side")
                MyXML.Add_SimpleEqual("EL", "wR", CStr(Math.Round(WaterRight, 3)), _
                                      DS.ProjectInfo.UnitL & " water level of right side")

                'LEFT SIDE WAVE LOADS
                Dim LEft_side_Load As Boolean
                Dim Right_side_Load As Boolean
                ' The stage's own WaveSettings.Side decides the loaded side: 0, 1 and 3 load the
                ' left, 2 the right, and any other value loads neither.
                Select Case MyStage.WaveSettings.Side
                    Case 0, 1, 3
                        LEft_side_Load = True
                    Case 2
                        Right_side_Load = True
                End Select

                '-----------------------------------------------------------------------------------
                'Retreating And Advancing WAVE FRONT
                Dim water As Double
                Dim SurfaceEL As Double
                Dim WaveDirection As Integer
                ' Picks water level, surface and direction (-1 left, 1 right) for the overtopping
                ' calculation; if no side is flagged, water and SurfaceEL stay 0 with direction 1.
                Try
                    WaveDirection = 1
                    If LEft_side_Load And Not Right_side_Load Then
                        water = WaterLeft
                        SurfaceEL = z1
                        WaveDirection = -1
                    End If
                    If Not LEft_side_Load And Right_side_Load Then
                        water = WaterRight
                        SurfaceEL = z2
                        WaveDirection = 1
                    End If
                    If LEft_side_Load And Right_side_Load Then
                        If WaterTypeDirectionLeft(MyStage) > 0 Then
                            water = WaterLeft
                            SurfaceEL = z1
                            WaveDirection = -1
                        Else
                            water = WaterRight
                            SurfaceEL = z2
                            WaveDirection = 1
                        End If
                    End If
                    Wres.q_OverTop = OvertopFlowRate(MyN, DS, FT, water, SurfaceEL, MyXML, WaveDirection, Wres.overTopEQ, TMP_PTFT)

                Catch ex As Exception
                    ' Any exception from the overtopping calculation is reduced to q_OverTop = -1,
                    ' and pressure calculation still continues.
                    Wres.q_OverTop = -1
                End Try

                If LEft_side_Load Then
                    ' WaterTypeDirectionLeft returns -1 for a retreating wave and 1 for an
                    ' advancing wave; 0 skips the side and leaves Wres untouched.
                    Dim WaveTypeLeft As Integer = WaterTypeDirectionLeft(MyStage)
                    If WaveTypeLeft <> 0 Then
                        Dim el_top As Double
                        Dim el_max As Double
                        Dim el_bot As Double
                        Dim P1max As Double
                        Dim p2base As Double
                        Dim P1max_retreat As Double
                        Dim el_max_retreat As Double
                        Dim p2base_retreat As Double
                        Dim pu_Left As Double
                        Dim pu_Left_retreat As Double

                        ' Direction -1 marks the left side; the locals passed here are what feed
                        ' Wres afterwards, and both advancing and retreating values come out of
                        ' the one call.
                        GenerateWavePressureBaseValues(MyN, DS, FT, WaterLeft, z1, MyXML, -1, _
                        el_top, el_max, el_bot, P1max, p2base, P1max_retreat, el_max_retreat, DesignMethod, p2base_retreat, _
                                                       pu_Left, pu_Left_retreat)

                        Select Case WaveTypeLeft
                            Case -1 'Retreating Wave
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on left side")

                                Wres.ELMAX = el_max_retreat
                                Wres.ELBOT = el_bot
                                Wres.ELTOP = WaterLeft
                                ' Retreating pressures are stored negated, with the top elevation
                                ' set to the still water level rather than el_top.
                                Wres.P1max = -P1max_retreat
                                Wres.P2base = -p2base_retreat
                                ' Uplift under the base keeps its sign only when
                                ' LowWaveBaseAssumeUplift is set; otherwise it is negated like the
                                ' other retreating pressures.
                                If LowWaveBaseAssumeUplift = False Then
                                    pu_Left_retreat *= -1
                                End If
                                Wres.pu_wave_baseL = pu_Left_retreat

                            Case 1 'Advancing wave
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on left side")

                                ' An advancing wave stores the computed values unchanged,
                                ' including el_top.
                                Wres.ELMAX = el_max
                                Wres.ELBOT = el_bot
                                Wres.ELTOP = el_top
                                Wres.P1max = P1max
                                Wres.P2base = p2base
                                Wres.pu_wave_baseL = pu_Left

                        End Select
                    End If

                End If

                ' The right side writes the same ELMAX, ELBOT, ELTOP, P1max and P2base fields as
                ' the left; only the base uplift has separate L and R fields.
                If Right_side_Load Then
                    Dim WaveTypeRight As Integer = WaterTypeDirectionRight(MyStage)
                    If WaveTypeRight <> 0 Then
                        Dim el_top As Double
                        Dim el_max As Double
                        Dim el_bot As Double
                        Dim P1max As Double
                        Dim p2base As Double
                        Dim P1max_retreat As Double
                        Dim el_max_retreat As Double
                        Dim p2base_retreat As Double
                        Dim pu_right As Double
                        Dim pu_right_retreat As Double

                        ' Direction 1 marks the right side, with WaterRight and z2 taken at the
                        ' second extreme point.
                        GenerateWavePressureBaseValues(MyN, DS, FT, WaterRight, z2, MyXML, 1, _
                     el_top, el_max, el_bot, P1max, p2base, P1max_retreat, el_max_retreat, DesignMethod, p2base_retreat, _
                     pu_right, pu_right_retreat)

                        Select Case WaveTypeRight
                            Case -1 'Retreating Wave
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on right side")

                                ' Same sign handling as the left retreating case.
                                Wres.ELMAX = el_max_retreat
                                Wres.ELBOT = el_bot
                                Wres.ELTOP = WaterRight 'zero at waterlevel
                                Wres.P1max = -P1max_retreat
                                Wres.P2base = -p2base_retreat
                                If LowWaveBaseAssumeUplift = False Then
                                    pu_right_retreat *= -1
                                End If
                                Wres.pu_wave_baseR = pu_right_retreat

                            Case 1 'Advancing wave
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on right side")

                                Wres.ELMAX = el_max
                                Wres.ELBOT = el_bot
                                Wres.ELTOP = el_top
                                Wres.P1max = P1max
                                Wres.P2base = p2base
                                Wres.pu_wave_baseR = pu_right

                        End Select
                    End If

                End If


                If AmplifyWavePressures = True Then
                    ' The factor comes from the first entry of the user code's S collection; when
                    ' UseStandardFactor is set it is divided by StandardFactor, so LIM=1.35 with
                    ' StandardFactor=1.35 gives 1.0, and a StandardFactor of 0 would give an
                    ' infinite factor.
                    Dim LIM As Double = tempUserCode.S(0).ReturnWaveFactorUnfavorable(False, True)
                    Dim LIM_Non_Favorable As Double = LIM
                    If UseStandardFactor Then
                        LIM *= (1 / StandardFactor)
                        LIM_Non_Favorable *= (1 / StandardFactor)
                    End If
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("LF", "wave.pressures", CStr(Math.Round(LIM, 3)), " multiplier for waver pressures")
                    ' Wall pressures are scaled by LIM and base uplift on both sides by
                    ' LIM_Non_Favorable; both start from the same value and get the same division,
                    ' so they stay equal, and the left and right uplift are scaled even when that
                    ' side was not loaded.
                    Wres.P1max *= LIM
                    Wres.P2base *= LIM
                    Wres.pu_wave_baseL *= LIM_Non_Favorable
                    Wres.pu_wave_baseR *= LIM_Non_Favorable

                End If



            End If
        End Sub


#End Region

#End Region

#End Region

    End Class


End Module
