' Computes unit side and tip resistances for drilled shafts in clay, sand, rock and intermediate
' geomaterials, and fills PYresponse load-transfer curves for a shaft's side and tip. Most
' formulas work in one reference unit system; MyI.UnitSystem decides whether inputs are converted
' in and results converted back, through UnitConvert and the DetermineUnitConvertor helpers. The
' rock routines chain together: side resistance uses RQD to get Em/Ei and then a reduction factor
' from it. Tip capacity in rock is chosen by joint condition, falls back to the Hoek s and m
' formula, and may be overridden by the Canadian method. The curve routines choose a normalized
' trendline from soil type, then scale displacement by diameter and load by the given capacity.
Imports HelixPile.MOD_HelicalPileResults

Module MOD_Pile_DRILLED

    Public Class FHWA_DRILLED_PILE_METHODS

        ''' <summary>
        ''' Joint-condition codes select the branch in FHWA_1999_qMax_Rock_IGM_Cohesive.
        ''' JointedRandom has no formula of its own there, so it always ends in the s and m
        ''' rock-mass equation.
        ''' </summary>
        Public Const JointCondition_MassiveRock As Integer = 0
        Public Const JointCondition_HorizontalClosed As Integer = 1
        Public Const JointCondition_JointedRandom As Integer = 2

        ''' <summary>
        ''' Rock-type codes index the m table in FHWA_1999_rockFactor_m. That table matches types B
        ''' to E by the literal values 1 to 4, so these constants must keep their numbering.
        ''' </summary>
        Public Const RockType_A As Integer = 0
        Public Const RockType_B As Integer = 1
        Public Const RockType_C As Integer = 2
        Public Const RockType_D As Integer = 3
        Public Const RockType_E As Integer = 4


        ''' <summary>
        ''' Rock-quality codes pick s in FHWA_1999_rockFactor_S and the row of the m table. Any
        ''' other value yields s = 0 and m = 1e-10.
        ''' </summary>
        Public Const RockQuality_Excellent As Integer = 0
        Public Const RockQuality_VeryGood As Integer = 1
        Public Const RockQuality_Good As Integer = 2
        Public Const RockQuality_Fair As Integer = 3
        Public Const RockQuality_Poor As Integer = 4
        Public Const RockQuality_VeryPoor As Integer = 5

        ''' <summary>
        ''' Builds the reference pressure and delegates to the Pa overload. Pa starts at 100 and is
        ''' kept as is for UnitSystem 2. Otherwise it is scaled by UnitConvert(1).S /
        ''' UnitConvert(UnitSystem - 1).S, so Su must be given in the project's current units.
        ''' FHWA_Nc and FHWA_Rock_Fsn repeat this same Pa setup.
        ''' </summary>
        Public Function FHWA_adhesion_alpha(ByRef Su As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim Pa As Double = 100

            ' For UnitSystem 2 the scaling ratio would be 1 anyway, so this branch only skips a
            ' multiplication by 1.
            If MyI.UnitSystem = 2 Then

            Else : Pa *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

            End If

            Return FHWA_adhesion_alpha(Su, Pa)

        End Function

        ''' <summary>
        ''' empirical data correlating the drlled shaft resistance with the unconfined compressive strength of intact clay
        ''' </summary>
        ''' <param name="Su">undrained shear strength in same units as SigmaA</param>
        ''' <param name="Pa">atmospheric pressure in the same units as Su</param>
        ''' <returns></returns>
        ''' <remarks>SigmaA and Su must be use consistent units</remarks>
        Public Function FHWA_adhesion_alpha(ByRef Su As Double, ByRef Pa As Double) As Double
            Dim adhAlpha As Double = 0.55

            ' Alpha is piecewise in Su/Pa: 0.55 up to 1.5, then a straight drop of 0.1 per unit
            ' down to 0.45 at 2.5, then flat at 0.45. Example: Su/Pa = 2.0 gives 0.55 - 0.1 * 0.5
            ' = 0.50.
            Dim SuRat As Double = Su / Pa
            If SuRat <= 1.5 Then
                adhAlpha = 0.55
            ElseIf SuRat > 2.5 Then
                adhAlpha = 0.45
            Else

                '1.5 < SuRat <=2.5
                adhAlpha = 0.55 - 0.1 * (SuRat - 1.5) / 1

                'absolute limit at 0.45
                adhAlpha = Math.Max(adhAlpha, 0.45)

            End If

            Return adhAlpha

        End Function

        Public Function FHWA_Nc(ByRef EsAVE As Double, ByRef SuAVE As Double, ByRef RAT_LbyD As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim Pa As Double = 100

            If MyI.UnitSystem = 2 Then

            Else : Pa *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

            End If

            Return FHWA_Nc(EsAVE, SuAVE, RAT_LbyD, Pa)

        End Function

        ''' <summary>
        ''' Nc starts at 9. It is replaced by 4/3 (ln(Es/3Su) + 1) only when Su &gt; 0 and Su/Pa
        ''' &lt; 2, so stiff clays keep 9. Example: Es = 300 Su gives ln(100) = 4.605, so Nc = 4/3 *
        ''' 5.605 = 7.47.
        ''' </summary>
        Public Function FHWA_Nc(ByRef EsAVE As Double, ByRef SuAVE As Double, ByRef RAT_LbyD As Double, ByRef Pa As Double) As Double

            Dim Nc As Double = 9.0#
            Dim RAT_Su_pa As Double = SuAVE / Pa

            If RAT_LbyD >= 3.0# Then

                If SuAVE / Pa < 2.0# And SuAVE > 0.0# Then
                    Dim EsRat As Double = EsAVE / (3.0# * SuAVE)
                    Nc = 4.0# / 3.0# * (Math.Log(EsRat) + 1.0#)
                End If

            Else
                If SuAVE / Pa < 2.0# And SuAVE > 0.0# Then
                    Dim EsRat As Double = EsAVE / (3.0# * SuAVE)
                    Nc = 4.0# / 3.0# * (Math.Log(EsRat) + 1.0#)

                End If
                ' Shallow embedment (L/D < 3) scales Nc by 2/3 (1 + L/D / 6). This factor equals 1
                ' at L/D = 3, so the two branches meet there. It also applies when Nc stayed at 9:
                ' L/D = 0 gives 6, and L/D = 1.5 turns 7.47 into 6.23.
                Nc *= 2.0# / 3.0# * (1 + RAT_LbyD / 6.0#)

            End If

            Return Nc

        End Function

        ''' <summary>
        ''' Side resistance grows with the square root of rock strength: Pa * C * sqrt(qu/Pa) = C *
        ''' sqrt(qu * Pa). Example: qu = 25 Pa and C = 0.65 give 0.65 * 5 = 3.25 Pa. Qu must be in
        ''' the same project units as the scaled Pa.
        ''' </summary>
        Public Function FHWA_Rock_Fsn(ByRef Qu As Double,
                                  ByRef Cfactor As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Pa As Double = 100

            If MyI.UnitSystem = 2 Then

            Else : Pa *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

            End If

            Return Pa * Cfactor * Math.Sqrt(Qu / Pa)

        End Function

        ''' <summary>
        ''' Same base value, reduced by the ae factor that FHWA_Rock_ae reads from RQD and the joint
        ''' state.
        ''' </summary>
        Public Function FHWA_Rock_Fsn(ByRef Qu As Double,
                                  ByRef Cfactor As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                  ByVal RQD As Double, ByRef JointsOpenB As Boolean) As Double


            Dim Qsn As Double = FHWA_Rock_Fsn(Qu, Cfactor, MyI)
            Dim AE As Double = FHWA_Rock_ae(RQD, JointsOpenB)

            Return Qsn * AE

        End Function


        ''' <summary>
        ''' The ae tables cover RQD 0 to 100. Both are 0 at RQD 0, 0.45 at 20 and 0.5 at 30; above
        ''' that, open joints give less. Example: at RQD 70, open joints give 0.55 and closed joints
        ''' give 0.85.
        ''' </summary>
        Public Function FHWA_Rock_ae(ByVal RQD As Double, ByVal JointsOpen As Boolean) As Double

            Dim xPotRocks() As Double = {0, 20, 30, 50, 70, 100}

            Dim yJOpen() As Double = {0, 0.45, 0.5, 0.55, 0.55, 0.85}
            Dim yJClosed() As Double = {0, 0.45, 0.5, 0.6, 0.85, 1}

            Dim yPotRocks() As Double

            ' The two tests cover both Boolean values, so yPotRocks is always set before the
            ' lookup.
            If JointsOpen = True Then yPotRocks = yJOpen

            If JointsOpen = False Then yPotRocks = yJClosed

            Dim AE As Double
            Dim idxG As Integer = 0
            ' Find_VALatX writes the table value at RQD into AE. idxG is handed in as 0.
            ' FHWA_1999_RockAe and FHWA_1999_Rock_Em_Ei use the same pattern.
            Find_VALatX(xPotRocks, yPotRocks, RQD, AE, idxG)

            Return AE

        End Function


        ''' <summary>
        ''' Returns 0.65 * gammaC * H * ConvG / Pa, a normal stress already divided by Pa. H is the
        ''' depth capped at zMAX (40, scaled by ft_m when UnitSystem &gt; 1). gammaC (150) and Pa
        ''' (2.166) are converted from the UnitConvert(0) set to UnitConvert(1) in that case. Only
        ''' MyI and MyDepth1 change the result. Example: UnitSystem 1 at depth 50 uses H = 40, so
        ''' 0.65 * 150 * 40 = 3900 before ConvG and Pa.
        ''' </summary>
        Public Function FHWA_IGM_sigmaNByPa(ByRef qU As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByRef PHIrc As Double, ByRef RQD As Double, ByRef JointsAreOpenB As Boolean, ByRef gammaConc As Double,
                                             ByRef MyDepth1 As Double) As Double

            Dim zMAX As Double = 40
            If MyI.UnitSystem > 1 Then

                zMAX *= ft_m
            End If


            Dim Hes As Double = System.Math.Min(MyDepth1, zMAX)

            '     FHWA 1999 publication Figure 7-18 Development of ulitmate unit side resistance for rock
            ' on a drilled shaft..  basic friction between rock with nomial joints and concrete is
            ' Sigma N at the interface  = 0.65*Gamma_conc*He as adjusted for best fit

            Dim gammaC As Double = 150
            Dim Pa As Double = 2.166

            If MyI.UnitSystem > 1 Then

                Pa *= UnitConvert(0).S / UnitConvert(1).S
                gammaC *= UnitConvert(0).g / UnitConvert(1).g

            End If
            Dim SigmaN As Double = 0.65 * gammaC * Hes * MyI.ConvG / Pa


            Return SigmaN

        End Function


        ''' <summary>
        ''' Alpha for an intermediate geomaterial is built in steps. First a curve fit in Z = qU /
        ''' 1000 (reference units), capped at 0.5. Then it is multiplied by the RQD/joint factor.
        ''' Last, it is scaled by tan(PHIrc) / tan(30 degrees).
        ''' </summary>
        Public Function FHWA_IGM_Alpha(ByRef qU As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByRef PHIrc As Double, ByRef RQD As Double, ByRef JointsAreOpenB As Boolean,
                                             SigmaPBySigmaN As Double) As Double

            'switch to tons per ft2


            Dim qU_tsf As Double = qU

            ' qU is brought into the reference stress units unless UnitSystem is already 2. The
            ' ratio is the same one used for Pa above.
            If MyI.UnitSystem <> 2 Then
                qU_tsf *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
            End If

            ' Z is held at 5 or below. Example: Z = 1 gives Bv = 0.1447 and xV = -0.4851, so alpha
            ' = 0.1447. Z = 5 gives Bv = 0.4123 and 5^-0.6355 = 0.36, so alpha = 0.148.
            Dim Z As Double = 0.001 * qU_tsf
            Z = Math.Min(Z, 5.0#)
            Dim Bv As Double = -0.0059 * Z ^ 2 + 0.1023 * Z + 0.0483

            Dim xV As Double = 0
            'for larger values of qU and greater slope rules!  Problem but
            'that is being tested at this time
            xV = -0.0376 * Z - 0.4475


            ' xV is always negative, so qU = 0 makes Z^xV infinite. The 0.5 cap on the next step
            ' then returns 0.5 for that case.
            Dim Alpha_of_qu As Double = Bv * Z ^ xV


            Dim Alpha_o_qu As Double = Math.Min(Alpha_of_qu, 1.0# / 2.0#)

            'now apply RQD CF Aproduct!



            Dim As_factor As Double = FHWA_Rock_ae(RQD, JointsAreOpenB)

            ' Below RQD 20 the factor is forced to 0, so alpha_Final is 0 whatever qU is. At
            ' exactly 20 the table value of 0.45 applies, which is a step change.
            If RQD < 20.0# Then As_factor = 0


            ' PHIrc goes straight into Math.Tan, so it must be in radians. The ratio equals 1 when
            ' PHIrc is 30 degrees.
            Dim alpha_Final As Double = Alpha_o_qu * As_factor * Math.Tan(PHIrc) /
                                      Math.Tan(30.0# * Math.PI / 180.0#)


            Return alpha_Final

        End Function
        ''' <summary>
        ''' Tip unit resistance in clay is Nc * Su, capped by FHWA_1999_quMaxClays. Nc is cut to 67
        ''' % when the converted Su is under 0.5.
        ''' </summary>
        Public Function FHWA_1999_qtipClays(ByRef rat_Z_D As Double, ByRef Su As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim Nc As Double = FHWA_Nc_1999(rat_Z_D)

            Dim Su2 = Su

            If MyI.UnitSystem > 1 Then

                ' Su2 exists only for the 0.5 threshold, which is expressed in UnitSystem 1 units.
                ' The returned value still uses Su in project units.
                Su2 = Su * DetermineUnitConvertorStress(MyI.UnitSystem, 1)

            End If

            If Su2 < 0.5 Then

                'account for sampler disturbance
                Nc *= 0.67

            End If


            Dim qu_Max As Double = FHWA_1999_quMaxClays(MyI)

            ' Example: z/D = 2 gives Nc = 8.4. With Su below the threshold, that becomes 5.63, so
            ' the result is min(5.63 Su, qu_Max).
            Return Math.Min(Nc * Su, qu_Max)

        End Function
        Public Function FHWA_Nc_1999(ByRef rat_Z_D As Double) As Double

            ' Nc rises linearly with depth ratio and stops at 9 once z/D reaches 2.5. Example: z/D
            ' = 1 gives 7.2.
            Return Math.Min(6.0# * (1.0# + 0.2 * rat_Z_D), 9.0#)

        End Function

        ''' <summary>
        ''' The cap is 80 in UnitSystem 1. In other systems it is 80 times the stress factor of the
        ''' converter from UnitConvert(0) to the project's set.
        ''' </summary>
        Public Function FHWA_1999_quMaxClays(ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            If MyI.UnitSystem = 1 Then
                Return 80.0#
            End If

            Return 80.0# * DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)).S

        End Function

        ''' <summary>
        ''' Tip resistance from SPT blow count, applied only to soils treated as sand. Up to N60 =
        ''' 50 it is linear in N60 and capped. Above 50 it uses a power law in N60 and vertical
        ''' stress.
        ''' </summary>
        Public Function FHWA_1999_TipResistanceSPT(ByRef n60 As Double, ByRef sigma_v As Double, ByRef SL As Soil, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            ' -1 is the result for any soil type not routed to sand, and also when N60 > 50 and
            ' sigma_v <= 0. Callers must treat a negative value as "no result".
            Dim qn As Double = -1.0#

            ' Types 3, 0 and 4 always go to the sand branch. Type 2 goes there only with a
            ' positive FR, so type 2 with FR <= 0 returns -1.
            Select Case SL.SoilType
                    'sand
                Case 3, 0, 4
                    GoTo insideSand
                Case 2
                    If SL.FR > 0 Then GoTo insideSand

            End Select
            Return qn

insideSand:
            ' Example in UnitSystem 1: N60 = 40 gives qn = 48. N60 = 50 gives exactly the 60
            ' limit. In other systems both the value and the limit are converted first, so the cap
            ' still holds.
            If n60 <= 50.0# Then
                Dim qnLimit As Double = 60.0#
                qn = 1.2 * n60

                If MyI.UnitSystem > 1 Then
                    qn *= DetermineUnitConvertorStress(1, MyI.UnitSystem)
                    qnLimit *= DetermineUnitConvertorStress(1, MyI.UnitSystem)
                End If

                qn = Math.Min(qn, qnLimit)

            Else : Dim Pauld As Double = 2.12  '  1 tsf   because of N60 = 100 trim

                If MyI.UnitSystem > 1 Then
                    Pauld *= DetermineUnitConvertorStress(1, MyI.UnitSystem)

                End If

                If sigma_v > 0 Then
                    ' N60 is limited to 100 inside the power law. Example: N60 = 80 with sigma_v =
                    ' Pauld = 2.12 gives 0.59 * 80^0.8 * 2.12 = 0.59 * 33.3 * 2.12 = 41.7.
                    qn = 0.59 * (Math.Min(n60, 100.0#) * (Pauld / sigma_v)) ^ 0.8 * sigma_v
                End If

            End If
            Return qn

        End Function


        '        ' maximum qs value is equivalent to b 1.0 maximum found in FHWA 1999 publication Figure 14-19 Sand equations map
        'to Figure 14-21 Igneous Rock Side is the same as shaft excavated in rock with frictional resistance q_s = f_c

        Public Function FHWA_1999_RockQside(ByRef RQD As Double, ByRef qu_Rock As Double, ByRef fc As Double,
                                            ByRef OPT_JOINTS_OPEN As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            '            Rock Designation                                          E                  Alpha_em                            qs max
            '    Sound limestone                                            30,000 to 100,000            0.70 to 1.0                      2.5
            '    Limestone of low porostiy and cemented sandstone           15,000 to 30,000             0.50 to 0.8                      2.5
            '    Sandstone of low to moderate porosity                      10,000 to 20,000             0.40 to 0.7                      2.5
            '    Limestone of porous, vuggy texture                          1,200 to 10,000             0.30 to 0.55                     2.5
            '    Soft sandstones and shales                                    300 to 3,000              0.30 to 0.50                     2.0
            '    Marl and marly limestone                                      100 to 5,000              0.30 to 0.50                     1.50


            Dim fc_Value As Double = fc
            Dim qc_Value As Double = qu_Rock

            ' Side resistance in rock is 0.65 * ae * Pa * sqrt(qu/Pa). The concrete-strength limit
            ' is 7.8 * Pa * sqrt(fc/Pa), and the smaller of the two is returned. ae comes from RQD
            ' through Em/Ei, so RQD and the joint option drive the reduction.
            Dim EmEi As Double = FHWA_1999_Rock_Em_Ei(RQD, OPT_JOINTS_OPEN)
            Dim AE As Double = FHWA_1999_RockAe(EmEi)

            Dim Pa As Double = 2.12
            Dim FHWA_1999_Rock_BetaRatio As Double = 1.0#
            Dim Unit_convert_fc As Double = 1.0#
            ' For UnitSystem > 1, fc and qu are converted into the UnitConvert(0) set, where Pa =
            ' 2.12 holds. FHWA_1999_Rock_BetaRatio stores 1/S so the result can be put back into
            ' project units afterwards.
            If MyI.UnitSystem > 1 Then
                Dim UnitsFromToS As UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))
                FHWA_1999_Rock_BetaRatio = 1.0# / UnitsFromToS.S
                fc_Value *= UnitsFromToS.fc
                qc_Value *= UnitsFromToS.S
            End If
            Dim qs_Max As Double = 7.8 * Pa * (fc_Value / Pa) ^ 0.5
            ' Example: qu = 212 with Pa = 2.12 gives sqrt(100) = 10, so qs_design = 0.65 * AE *
            ' 21.2 = 13.78 AE.
            Dim qs_design As Double = 0.65 * AE * Pa * (qc_Value / Pa) ^ 0.5

            qs_design = Math.Min(qs_design, qs_Max)
            ' The back-conversion is skipped when the ratio is exactly 1, which covers UnitSystem
            ' 0 and 1.
            If FHWA_1999_Rock_BetaRatio <> 1.0# Then qs_design *= FHWA_1999_Rock_BetaRatio
            Return qs_design

        End Function

        ''' <summary>
        ''' Maps the modulus ratio Em/Ei to the side-resistance factor through a five-point table.
        ''' The points run from (0.05, 0.45) through (0.1, 0.55), (0.3, 0.7) and (0.5, 0.8) to (1,
        ''' 1).
        ''' </summary>
        Public Function FHWA_1999_RockAe(ByRef RAT_Em_Ei As Double) As Double
            '    Rock Designation                                          E                  am                            qs max
            '    Sound limestone                                            30,000 to 100,000            0.70 to 1.0                         2.5
            '    Limestone of low porostiy and cemented sandstone           15,000 to 30,000             0.50 to 0.8                         2.5
            '    Sandstone of low to moderate porosity                      10,000 to 20,000             0.40 to 0.7                         2.5
            '    Limestone of porous, vuggy texture                          1,200 to 10,000             0.30 to 0.55                        2.5
            '    Soft sandstones and shales                                    300 to 3,000              0.30 to 0.50                        2.0
            '    Marl and marly limestone                                      100 to 5,000              0.30 to 0.50                        1.50

            Dim RATio As Double = Math.Min(RAT_Em_Ei, 1.0#)
            ' The ratio handed to the lookup is at least 0.05, the first table abscissa.
            RATio = Math.Max(RAT_Em_Ei, 0.05)

            Dim xPotRocks(4) As Double
            Dim yPotRocks(4) As Double

            xPotRocks(4) = 1.0#
            yPotRocks(4) = 1.0#

            xPotRocks(3) = 0.5
            yPotRocks(3) = 0.8

            xPotRocks(2) = 0.3
            yPotRocks(2) = 0.7

            xPotRocks(1) = 0.1
            yPotRocks(1) = 0.55

            xPotRocks(0) = 0.05
            yPotRocks(0) = 0.45


            Dim AE As Double
            Dim idxG As Integer = 0
            ' Find_VALatX writes the table value at RATio into AE.
            Find_VALatX(xPotRocks, yPotRocks, RATio, AE, idxG)

            Return AE

        End Function


        '        ' am values are equivalent to alpha_esm in FHWA 1999 publication Figure 7-18 Development of ulimate unit side resistance for rock on a drilled shaft
        '            ' RQD Value             Joint Condition	              Category             Jr      Ja	        alpha_es	        alpha_em
        'Massive Rock	            > 70	    Joints closed	        Intact Rock	            -	    -	        0.85 To 1	        1
        'One horizontal joint set Horizontal 50 < RQD <= 70	    Joints open	            Good Quality A	        3.0	    2.0	        0.5	                0.55
        '	                        0.0# <= RQD <= 25	            Extremely Poor Joints	Extremely Poor Quality	4.0	    6.0	        0.045	            0.045
        'Horizontally stratified	20 < RQD <= 50	                Opposite sides touch	Poor Quality	        4.0	    2.0	        0.075	            0.085
        'Close Jointed	        0.0# < RQD <= 20.0#	                One side touches	    Extremely Poor Quality	4.0	    1.0	        0.045	            0.045
        '                                                           Infilling present	

        Public Function FHWA_1999_Rock_Em_Ei(ByRef RQD As Double, ByRef OPT_JOINTS_ARE_OPEN As Boolean) As Double


            ' RQD is lowered to at most 100 and then raised to at least 0, and the second
            ' assignment is the value used for the lookup. The result is read from one of two
            ' five-point tables over RQD 0, 20, 50, 70 and 100.
            Dim Rat_RQD As Double = Math.Min(RQD, 100.0#)
            Rat_RQD = Math.Max(RQD, 0.0#)
            ' 0.0# <= RQD <= 25	'	Extremely Poor Joints	Extremely Poor Quality	4.0	    6.0	        0.045	            0.045


            Dim xPotRocks(4) As Double
            Dim yPotRocks(4) As Double


            ' Open joints keep Em/Ei low through RQD 70 (0.05 at 20, 0.1 at 50 and 70). It reaches
            ' only 0.6 at RQD 100.
            If OPT_JOINTS_ARE_OPEN Then
                xPotRocks(4) = 100.0#
                yPotRocks(4) = 0.6


                xPotRocks(3) = 0.7 * 100.0#
                yPotRocks(3) = 0.1

                '	Horizontally stratified	20 < RQD <= 50	    Opposite sides touch	Poor Quality	        4.0	    2.0	        0.075	            0.085
                xPotRocks(2) = 0.5 * 100.0#
                yPotRocks(2) = 0.1

                '	Close Jointed	        0.0# < RQD <= 20.0#	One side touches	    Extremely Poor Quality	4.0	    1.0	        0.045	            0.045
                xPotRocks(1) = 0.2 * 100.0#
                yPotRocks(1) = 0.05

                xPotRocks(0) = 0.0#
                yPotRocks(0) = 0.0#
            Else

                ' Closed joints give 0.05, 0.15, 0.7 and 1.0 at RQD 20, 50, 70 and 100. Example:
                ' at RQD 70, closed joints give 0.7 and open joints give 0.1.
                xPotRocks(4) = 1.0 * 100.0#
                yPotRocks(4) = 1.0


                xPotRocks(3) = 0.7 * 100.0#
                yPotRocks(3) = 0.7

                '	Horizontally stratified	20 < RQD <= 50	    Opposite sides touch	Poor Quality	        4.0	    2.0	        0.075	            0.085
                xPotRocks(2) = 0.5 * 100.0#
                yPotRocks(2) = 0.15


                xPotRocks(1) = 0.2 * 100.0#
                yPotRocks(1) = 0.05

                xPotRocks(0) = 0.0#
                yPotRocks(0) = 0.0#
            End If


            Dim Rat_Em_over_Ei As Double
            Dim idxG As Integer = 0
            Find_VALatX(xPotRocks, yPotRocks, Rat_RQD, Rat_Em_over_Ei, idxG)


            Return Rat_Em_over_Ei

        End Function

        ''' <summary>
        ''' Beta for side resistance in sand and gravel. It depends on depth in feet, N60, soil type
        ''' and gravel content. A cased shaft gets a 0.6 reduction. The result is then held between
        ''' 0.25 and a soil-dependent maximum.
        ''' </summary>
        Public Function FHWA_1999_BetaSands(ByRef N60 As Double, ByRef depth As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SOIL_TYPE As Integer, ByRef HAS_CASING As Double, ByVal PERCENT_GRAVEL As Double) As Double

            Dim beta As Double

            Dim DepthX = Math.Max(depth, 0.0#)

            If MyI.UnitSystem > 1 Then
                ' Depth is converted to feet because the coefficients below assume feet. Negative
                ' depth was already raised to 0, so Math.Sqrt never sees a negative.
                DepthX *= 1.0# / ft_m
            End If

            '    Figure 14-19	Figure 14-19	Development of side resistance correlated to SPT penetrometer resistance
            '    and use dimensionless beta stress correlations for q-side when applied to shaft embedded
            '    ' in sand and gravel sites..
            If N60 >= 15.0# Then
                ' With N60 >= 15, type 3, and type 0 with at least 15 % gravel, use the gravel
                ' curve 2.0 - 0.06 z^0.75; every other type uses 1.5 - 0.135 sqrt z. Example: at z
                ' = 16 ft the sand curve gives 0.96 and the gravel curve gives 2 - 0.06 * 8 =
                ' 1.52.
                If SOIL_TYPE = 3 Then
                    beta = 2.0# - 0.06 * (DepthX ^ 0.75)
                ElseIf SOIL_TYPE = 0 Then
                    If PERCENT_GRAVEL >= 15.0# Then
                        beta = 2.0# - 0.06 * (DepthX ^ 0.75)
                    Else
                        beta = 1.5 - 0.135 * Math.Sqrt(DepthX)
                    End If

                Else : beta = 1.5 - 0.135 * Math.Sqrt(DepthX)
                End If
            Else : beta = N60 / 15.0# * (1.5 - 0.135 * Math.Sqrt(DepthX))
            End If

            ' The upper limit is 1.8 only for soil type 3. Type 0 with gravel uses the gravel
            ' curve but is still capped at 1.2.
            Dim beta_max As Double = 1.2
            If SOIL_TYPE = 3 Then beta_max = 1.8

            ' Any nonzero HAS_CASING applies the 0.6 factor before clamping, so a cased value can
            ' still be raised to the 0.25 floor. Example: 0.96 becomes 0.576.
            If HAS_CASING <> 0 Then
                beta *= 0.6
            End If
            ' Low N60 scales the sand curve by N60/15. Example: N60 = 10 at 16 ft gives 0.64. N60
            ' = 0 gives 0, which the floor raises to 0.25.
            beta = Math.Max(beta, 0.25)
            beta = Math.Min(beta, beta_max)


            Return beta

        End Function

        ''' <summary>
        ''' Limit on sand side resistance: 4 in UnitSystem 0 and 1, otherwise 4 times the stress
        ''' factor from UnitConvert(0) to the project's set. Being Shared, it needs no instance.
        ''' </summary>
        Public Shared Function FHWA_1999_qsMaxSands(ByRef MyI As MODprojectInfo.ProjectInformation) As Double


            Dim qs_Max As Double = 4
            If MyI.UnitSystem > 1 Then

                Dim pa As Double = DetermineUnitConvertorStress(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                qs_Max = 4.0# * pa

            End If


            Return qs_Max

        End Function


        ''' <summary>
        ''' End-bearing limit for rock and cohesive IGM. It starts at -1 as a "not yet set" marker.
        ''' Massive rock with RQD 70 to 100 uses 2.5 qu. Horizontal closed joints with qu at least
        ''' 0.5 in UnitSystem 2 units use a power law. Everything else falls to the s and m formula,
        ''' which the Canadian method may then replace.
        ''' </summary>
        Public Function FHWA_1999_qMax_Rock_IGM_Cohesive(ByRef RQD As Double, ByRef qu As Double, ByRef JointCondition As Integer,
                                                         ByRef MyI As MODprojectInfo.ProjectInformation, ByRef RockType As Integer,
                                                         ByRef RockQuality As Integer, ByRef sl As Soil, ByRef PileDiamInchCM As Double, ByRef DepthSocketL As Double) As Double

            Dim QT_ROCK_MAX As Double = -1

            Select Case JointCondition
                Case JointCondition_MassiveRock   '  massive rock
                    ' Massive rock outside RQD 70 to 100 leaves the marker at -1 and so drops to
                    ' the s and m equation below.
                    If RQD <= 100 And RQD >= 70.0# Then

                        '          Eq. 14‐25

                        '(The above equation can be applied to both stricken and non stricken shale)
                        QT_ROCK_MAX = 2.5 * qu

                    End If
                Case JointCondition_HorizontalClosed  'horizontally stratified Rock, horizontal joints specific weight


                    Dim qu1 As Double = qu
                    Dim qMax1 As Double = 0.5
                    ' The power law is written for UnitSystem 2 stress units. qu is converted in,
                    ' and the result is converted back on the lines below. Example: qu1 = 1000
                    ' gives 4830, and qu1 = 2000 gives 4830 * 2^0.51 = 6878.
                    If MyI.UnitSystem <> 2 Then
                        qu1 *= DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                    End If
                    If qu1 >= qMax1 Then
                        'Eq. 14‐31 Sandler shale
                        QT_ROCK_MAX = 4830.0# * (qu1 / 1000.0#) ^ 0.51
                        If MyI.UnitSystem <> 2 Then
                            QT_ROCK_MAX *= DetermineUnitConvertorStress(2, MyI.UnitSystem)
                        End If

                    End If
                ' No formula here, so jointed rock always takes the s and m route.
                Case JointCondition_JointedRandom 'jointed rock Eq. 14‐28

            End Select


            ' Reached for any case that left the marker negative, including unknown
            ' joint-condition codes.
            If QT_ROCK_MAX < 0.0# Then

                '    values of s and m
                '    Quality    Value	                                  s	          Values	for m t	(Hoe)k	of values
                '    Rock ‐mass k of Rock Sound Carbonate Clastic Shale Marble Chalk Rock (lithification) Crystallin Schist
                'quality	    type	                    mass	                Igneous and types Metamorphi rock Non ‐ foliated Slightly plane of of weaknes metamorp
                '                                               Sedimentary rock	nated rock c rock	    rock	    foliated or lineated	s hic rock
                '    Excellent (Table I) A 1.00 B 10 C 15 D 17 E 25
                '    A 0.70 B 3.5 C 7.5 D 8.5 E 13
                '    Very good (Table II) A 0.10 B 5 C 7.5 D 8.5 E 13
                '    A 0.40 B 1.0 C 1.5 D 1.7 E 2.5
                '   Good (Table II) A 0.04 B 0.2 C 0.3 D 0.34 E 0.5
                '    A 0.07 B 0.1 C 1.5 D 1.7 E 2.5
                '    Fair (Table III) A 0.0001 B 0.05 C 0.08 D 0.09 E 0.13
                '    A 0.015 B 0.1 C 0.15 D 2.5 E 2.5
                '   Poor (Table III) A 0.00001 B 0.007 C 0.01 D 0.012 E 0.17
                '    A 0.004 B 0.06 C 0.1 D 1.7 E 2.5
                '    Very poor (Table III) A 0 B 0.004 C 0.01 D 0.012 E 0.17
                '   A 0.003 B 0.05 C 0.1 D 1.7 E 2.5


                Dim s As Double = FHWA_1999_rockFactor_S(RockQuality)
                ' Result = (sqrt s + sqrt(m sqrt s + s)) qu. Example: Excellent type A (s = 1, m =
                ' 7) gives 1 + sqrt 8 = 3.83 qu. Good type C (s = 0.04, m = 1.5) gives 0.2 + sqrt
                ' 0.34 = 0.78 qu.
                Dim m As Double = FHWA_1999_rockFactor_m(RockQuality, RockType)

                '    Eq. 14‐30
                QT_ROCK_MAX = (s ^ 0.5 + ((m * s ^ 0.5 + s) ^ 0.5)) * qu

                '    note:         technically this equation is in metric tons/m2 so must convert qu to either ksf or tons per ft2
                ' 1 metric ton per m2 = 1/2.12 (tons/ft2)

                If FHWA_1999_CanadianIsApplicable(RockType, PileDiamInchCM, MyI, sl.RockJoint_Spacing, sl.RockJoint_Thickness) Then

                    ' When the diameter, joint spacing and joint opening pass
                    ' FHWA_1999_CanadianIsApplicable, the Canadian result replaces the s and m
                    ' value. This happens only inside this fallback, never after the massive or
                    ' stratified formulas.
                    QT_ROCK_MAX = FHWA_1999_CanadianFoundationManual(PileDiamInchCM, qu, sl.RockJoint_Spacing, sl.RockJoint_Thickness, DepthSocketL, MyI)

                End If
            End If
            Return QT_ROCK_MAX

        End Function


        ''' <summary>
        ''' No return type is declared, so the value comes back as Object and is converted when the
        ''' caller assigns it to a Double. Unknown quality codes return 0, the same as VeryPoor.
        ''' </summary>
        Public Function FHWA_1999_rockFactor_S(ByRef RockQuality As Integer)

            Select Case RockQuality

                Case RockQuality_Excellent
                    Return 1

                Case RockQuality_VeryGood
                    Return 0.1

                Case RockQuality_Good
                    Return 0.04

                Case RockQuality_Fair
                    Return 0.0001

                Case RockQuality_Poor
                    Return 0.00001

                Case RockQuality_VeryPoor
                    Return 0

            End Select

            Return 0

        End Function

        ''' <summary>
        ''' Returns m for a rock quality and type, also typed as Object. Types B to E are matched by
        ''' the literals 1 to 4. Unmatched quality or type returns 1e-10, which keeps m positive but
        ''' negligible in the s and m equation.
        ''' </summary>
        Public Function FHWA_1999_rockFactor_m(ByRef RockQuality As Integer, ByRef RockType As Integer)

            Select Case RockQuality

                Case RockQuality_Excellent
                    Select Case RockType

                        Case RockType_A
                            Return 7
                        Case 1
                            Return 10
                        Case 2
                            Return 15
                        Case 3
                            Return 17
                        Case 4
                            Return 25

                    End Select

                Case RockQuality_VeryGood
                    Select Case RockType

                        Case RockType_A
                            Return 3.5
                        Case 1
                            Return 5
                        Case 2
                            Return 7.5
                        Case 3
                            Return 8.5
                        Case 4
                            Return 12.5
                    End Select

                Case RockQuality_Good
                    Select Case RockType

                        Case RockType_A
                            Return 0.7
                        Case 1
                            Return 1
                        Case 2
                            Return 1.5
                        Case 3
                            Return 1.7
                        Case 4
                            Return 2.5

                    End Select

                Case RockQuality_Fair

                    Select Case RockType

                        Case RockType_A
                            Return 0.14
                        Case 1
                            Return 0.2
                        Case 2
                            Return 0.3
                        Case 3
                            Return 0.34
                        Case 4
                            Return 0.5

                    End Select

                Case RockQuality_Poor
                    Select Case RockType

                        Case RockType_A
                            Return 0.04
                        Case 1
                            Return 0.05
                        Case 2
                            Return 0.08
                        Case 3
                            Return 0.09
                        Case 4
                            Return 0.13

                    End Select

                Case RockQuality_VeryPoor
                    Select Case RockType

                        Case RockType_A
                            Return 0.007
                        Case 1
                            Return 0.01
                        Case 2
                            Return 0.015
                        Case 3
                            Return 0.017
                        Case 4
                            Return 0.025

                    End Select

            End Select

            Return 1 * 10 ^ -10

        End Function

        ''' <summary>
        ''' Canadian end bearing: qp = 3 * Nc * d_c * qU. Nc depends on joint spacing over diameter
        ''' and joint opening over spacing. d_c is a depth factor from socket length over diameter,
        ''' with the length scaled by MyI.ConvLD.
        ''' </summary>
        Public Function FHWA_1999_CanadianFoundationManual(ByVal PileDiam As Double, ByRef qU As Double, ByRef Sv As Double,
                                                       ByRef td As Double, DepthSocketL As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            ' sides must be in same units
            ' qU must be in psi
            Dim Nc As Double = (3.0# + (Sv / PileDiam)) / (10.0# * Math.Sqrt(1 + 300.0# * td / Sv))
            ' Example: Sv/D = 1 and td/Sv = 0.01 give sqrt(1 + 3) = 2, so Nc = 4 / 20 = 0.2. Sv =
            ' 0 divides by zero, but the applicability check rejects that case before this is
            ' called from FHWA_1999_qMax_Rock_IGM_Cohesive.
            Dim d_c As Double = 1.0# + 0.4 * ((DepthSocketL * MyI.ConvLD) / PileDiam)
            ' The depth factor stops at 3.4, which is reached when socket length over diameter is
            ' 6. Example: a ratio of 2 gives d_c = 1.8, so qp = 3 * 0.2 * 1.8 = 1.08 qU.
            d_c = Math.Min(d_c, 3.4)

            Dim qp As Double = 3 * Nc * d_c * qU

            Return qp

        End Function


        ''' <summary>
        ''' Accepts the Canadian method only when three conditions all hold. The diameter must be
        ''' over 11.9 inches. Joint spacing over diameter must be from 0.5 to 2. Joint opening over
        ''' spacing must be under 0.02.
        ''' </summary>
        Public Function FHWA_1999_CanadianIsApplicable(ByRef RockTYpe As Integer, ByRef PileDiamInchCM As Double,
                                                       ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Sv As Double, ByRef td As Double) As Boolean


            '    Eq. 14‐32 for Jointed, Eq. 14‐25 for massive rock and Eq. 14‐31 for Horizontally stratified rock are all limited to	
            ' pile diameter greater than 12 inches in this case.
            'input diameter in inches or converted to inches if necessary

            Dim D_Inch As Double = PileDiamInchCM

            If MyI.UnitSystem > 1 Then
                ' Only the size test uses the diameter converted to inches. The ratio test below
                ' uses the diameter as passed, so Sv must be in those same units.
                D_Inch *= DetermineUnitConvertor(MyI.UnitSystem, 1).Dx
            End If


            If D_Inch <= 11.9 Then
                Return False
            End If


            'must satisy these two conditions
            Dim Sv_div_d As Double = Sv / PileDiamInchCM
            ' Example: a spacing of 1.5 D passes and 2.5 D fails. Both bounds are inclusive.
            If Sv_div_d < 0.5 Or Sv_div_d > 2 Then
                Return False
            End If

            Dim td_fv As Double = td / Sv
            ' td/Sv of exactly 0.02 already fails.
            If td_fv >= 0.02 Then
                Return False
            End If


            Return True

        End Function
        ''' <summary>
        ''' Picks one of four side trendlines from soil type, gravel content, FR and c. It then lets
        ''' that routine fill PY. soilCurve starts at 0, so any case that assigns nothing uses the
        ''' sand curve.
        ''' </summary>
        Public Shared Sub OneilReeseSetPYsideCurve(ByRef PY As PYresponse, ByRef tSIDE As Double,
                                        ByRef Dinch As Double, ByRef sl As Soil, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim soilCurve As Integer
            Select Case sl.SoilType

                Case 0
                    ' For type 0, gravel between 15 and 50 % (exclusive) uses the gravelly curve,
                    ' and above 50 % uses the gravel curve. Exactly 15 or 50 % and below 15 % stay
                    ' on sand.
                    If sl.PercentGravel > 15.0# And sl.PercentGravel < 50.0# Then
                        'gravellysoil
                        soilCurve = 3
                    ElseIf sl.PercentGravel > 50.0# Then
                        soilCurve = 2

                    End If
                ' Type 1 uses the clay curve unless FR is positive, which switches it to sand.
                Case 1     ' case clay
                    soilCurve = 1
                    If sl.FR > 0.0# Then
                        soilCurve = 0
                    End If
                Case 3 ' case Gravel Soil
                    soilCurve = 2

                Case 2 'case cohesionless soil Dry granular, loose to dense
                    ' Type 2 is treated as clay only with positive c and zero FR; otherwise it is
                    ' sand.
                    If sl.c > 0.0# And sl.FR = 0.0# Then
                        soilCurve = 1
                    End If


                Case 4 'case cohesionless crystalline rock soil Dry granular, loose to dense
                    If sl.FR = 0.0# Then
                        soilCurve = 1
                    Else
                        ' cLimit is 2 in UnitSystem 1 units, converted into project units. Type 4
                        ' with FR is treated as clay only when c reaches it.
                        Dim cLimit As Double = 2
                        If MyI.UnitSystem > 1 Then
                            cLimit *= DetermineUnitConvertorStress(MyI.UnitSystem, 1)
                        End If

                        'fire clay or marine limestone
                        If sl.c >= cLimit Then
                            soilCurve = 1
                        End If
                    End If


            End Select
            Select Case soilCurve

                Case 0
                    Oneil_SetPYSandTrendline_SIDE(PY, tSIDE, Dinch)


                Case 1
                    Oneil_SetPYClayTrendline_SIDE(PY, tSIDE, Dinch)

                Case 2
                    Rollins_SetPYGravelTrendline_SIDE(PY, tSIDE, Dinch)
                Case 3
                    Rollins_SetPYGravellySoilsTrendline_SIDE(PY, tSIDE, Dinch)

            End Select

        End Sub

        ''' <summary>
        ''' Sand side curve: 18 normalized points, with y in percent of diameter and P as a fraction
        ''' of tSIDE. Load peaks at 0.975 at 1 % displacement and softens to 0.85 from 4 % to 10 %.
        ''' </summary>
        Public Shared Sub Oneil_SetPYSandTrendline_SIDE(ByRef PY As PYresponse, ByRef tSIDE As Double,
                                                            ByRef Dinch As Double)
            ' ReDim discards any previous contents of PY, so each call fully replaces the curve.
            ReDim PY.y(17), PY.P(17)

            'trend line data
            PY.y(0) = 0.0#
            PY.y(1) = 0.05
            PY.y(2) = 0.125
            PY.y(3) = 0.2
            PY.y(4) = 0.3
            PY.y(5) = 0.4
            PY.y(6) = 0.5
            PY.y(7) = 0.6
            PY.y(8) = 0.7
            PY.y(9) = 0.8
            PY.y(10) = 0.9
            PY.y(11) = 1.0#
            PY.y(12) = 1.2
            PY.y(13) = 1.4
            PY.y(14) = 1.6
            PY.y(15) = 1.75
            PY.y(16) = 4.0
            PY.y(17) = 10.0

            PY.P(0) = 0.0#
            PY.P(1) = 0.2
            PY.P(2) = 0.4
            PY.P(3) = 0.55
            PY.P(4) = 0.73
            PY.P(5) = 0.84
            PY.P(6) = 0.9
            PY.P(7) = 0.93
            PY.P(8) = 0.95
            PY.P(9) = 0.96
            PY.P(10) = 0.97
            PY.P(11) = 0.975
            PY.P(12) = 0.97
            PY.P(13) = 0.96
            PY.P(14) = 0.94
            PY.P(15) = 0.927
            PY.P(16) = 0.85
            PY.P(17) = 0.85


            ' y is scaled by Dinch / 100 and P by tSIDE. Example: with Dinch = 24, the 1 % point
            ' sits at 0.24. The loop bound comes from P, so y and P must stay the same length.
            For i As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(i) *= Dinch / 100.0#
                PY.P(i) *= tSIDE

            Next

        End Sub

        ''' <summary>
        ''' Clay side curve: same layout, with a peak of 0.965 at 0.7 % displacement that decays to
        ''' 0.8 at 10 %.
        ''' </summary>
        Public Shared Sub Oneil_SetPYClayTrendline_SIDE(ByRef PY As PYresponse, ByRef tSIDE As Double,
                                                            ByRef Dinch As Double)
            ReDim PY.y(17), PY.P(17)

            'trend line data
            PY.y(0) = 0.0#
            PY.y(1) = 0.05
            PY.y(2) = 0.09
            PY.y(3) = 0.15
            PY.y(4) = 0.22
            PY.y(5) = 0.3
            PY.y(6) = 0.4
            PY.y(7) = 0.55
            PY.y(8) = 0.7
            PY.y(9) = 0.8
            PY.y(10) = 0.9
            PY.y(11) = 1.0#
            PY.y(12) = 1.2
            PY.y(13) = 1.4
            PY.y(14) = 1.6
            PY.y(15) = 1.75
            PY.y(16) = 2.0#
            PY.y(17) = 10.0

            PY.P(0) = 0.0#
            PY.P(1) = 0.2
            PY.P(2) = 0.4
            PY.P(3) = 0.6
            PY.P(4) = 0.76
            PY.P(5) = 0.85
            PY.P(6) = 0.91
            PY.P(7) = 0.955
            PY.P(8) = 0.965
            PY.P(9) = 0.96
            PY.P(10) = 0.957
            PY.P(11) = 0.951
            PY.P(12) = 0.93
            PY.P(13) = 0.91
            PY.P(14) = 0.89
            PY.P(15) = 0.875
            PY.P(16) = 0.845
            PY.P(17) = 0.8


            For i As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(i) *= Dinch / 100.0#
                PY.P(i) *= tSIDE

            Next

        End Sub

        ''' <summary>
        ''' Gravel side curve: load keeps rising to 1.0 at 2.2 % and 3 %, and the last point at 10 %
        ''' is 2.0 times tSIDE.
        ''' </summary>
        Public Shared Sub Rollins_SetPYGravelTrendline_SIDE(ByRef PY As PYresponse, ByRef tSIDE As Double,
                                                            ByRef Dinch As Double)

            ReDim PY.y(17), PY.P(17)

            '        'trend line data

            PY.y(0) = 0.0#
            PY.y(1) = 0.06
            PY.y(2) = 0.13
            PY.y(3) = 0.2
            PY.y(4) = 0.3
            PY.y(5) = 0.4
            PY.y(6) = 0.5
            PY.y(7) = 0.6
            PY.y(8) = 0.7
            PY.y(9) = 0.8
            PY.y(10) = 0.9
            PY.y(11) = 1.0#
            PY.y(12) = 1.2
            PY.y(13) = 1.4
            PY.y(14) = 1.8
            PY.y(15) = 2.2
            PY.y(16) = 3.0#
            PY.y(17) = 10.0

            PY.P(0) = 0.0#
            PY.P(1) = 0.15
            PY.P(2) = 0.3
            PY.P(3) = 0.38
            PY.P(4) = 0.45
            PY.P(5) = 0.52
            PY.P(6) = 0.58
            PY.P(7) = 0.63
            PY.P(8) = 0.67
            PY.P(9) = 0.705
            PY.P(10) = 0.735
            PY.P(11) = 0.77
            PY.P(12) = 0.825
            PY.P(13) = 0.875
            PY.P(14) = 0.94
            PY.P(15) = 1.0#
            PY.P(16) = 1.0#
            PY.P(17) = 2.0#

            For i As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(i) *= Dinch / 100.0#
                PY.P(i) *= tSIDE

            Next

        End Sub


        ''' <summary>
        ''' Gravelly-soil side curve: it rises more slowly and stays at 1.0 from 2.45 % to 10 %.
        ''' </summary>
        Public Shared Sub Rollins_SetPYGravellySoilsTrendline_SIDE(ByRef PY As PYresponse, ByRef tSIDE As Double,
                                                            ByRef Dinch As Double)
            ReDim PY.y(17), PY.P(17)

            'trend line data
            PY.y(0) = 0.0#
            PY.y(0) = 0.0#
            PY.y(1) = 0.1
            PY.y(2) = 0.233
            PY.y(3) = 0.3
            PY.y(4) = 0.35
            PY.y(5) = 0.4
            PY.y(6) = 0.5
            PY.y(7) = 0.6
            PY.y(8) = 0.7
            PY.y(9) = 0.8
            PY.y(10) = 0.9
            PY.y(11) = 1.0#
            PY.y(12) = 1.2
            PY.y(13) = 1.4
            PY.y(14) = 1.8
            PY.y(15) = 2.45

            PY.y(16) = 3.0#
            PY.y(17) = 10.0

            PY.P(0) = 0.0#
            PY.P(1) = 0.15
            PY.P(2) = 0.3
            PY.P(3) = 0.365
            PY.P(4) = 0.41
            PY.P(5) = 0.45
            PY.P(6) = 0.52
            PY.P(7) = 0.575
            PY.P(8) = 0.625
            PY.P(9) = 0.68
            PY.P(10) = 0.725
            PY.P(11) = 0.76
            PY.P(12) = 0.81
            PY.P(13) = 0.86
            PY.P(14) = 0.915
            PY.P(15) = 1.0#
            PY.P(16) = 1.0#
            PY.P(17) = 1.0#

            For i As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(i) *= Dinch / 100.0#
                PY.P(i) *= tSIDE

            Next

        End Sub

        ''' <summary>
        ''' Sand tip curve: 14 points with y in percent of the tip diameter and P as a fraction of
        ''' Qbase. P keeps rising past 1.0 to 1.53 at 10.81 %, and the last point is barely higher
        ''' so the curve stays increasing.
        ''' </summary>
        Public Shared Sub Oneil_SetPYSandSoilsTrendline_TIP(ByRef PY As PYresponse, ByRef Qbase As Double,
                                                            ByRef Dinch As Double)

            ReDim PY.y(13), PY.P(13)

            'trend line data
            PY.y(0) = 0.0#
            PY.y(1) = 0.25
            PY.y(2) = 0.5
            PY.y(3) = 1.0#
            PY.y(4) = 1.5
            PY.y(5) = 2.0
            PY.y(6) = 2.5
            PY.y(7) = 3.0
            PY.y(8) = 4.0
            PY.y(9) = 5.0
            PY.y(10) = 6.0
            PY.y(11) = 7.8
            PY.y(12) = 10.81
            PY.y(13) = 100.0


            PY.P(0) = 0.0#
            PY.P(1) = 0.075

            PY.P(2) = 0.15
            PY.P(3) = 0.31
            PY.P(4) = 0.44
            PY.P(5) = 0.56
            PY.P(6) = 0.66
            PY.P(7) = 0.75
            PY.P(8) = 0.87
            PY.P(9) = 1.0#
            PY.P(10) = 1.1
            PY.P(11) = 1.28
            PY.P(12) = 1.53
            PY.P(13) = 1.53000001

            ' Array_InsertPoint calls come in y/P pairs with the same index, so both arrays change
            ' alike. The scaling loop uses P's upper bound for both arrays, so this pairing has to
            ' be kept.
            Array_InsertPoint(PY.y, 0.125, 1)
            Array_InsertPoint(PY.P, 0.125 * 0.3, 1)
            Array_InsertPoint(PY.y, 0.125 / 2, 1)
            Array_InsertPoint(PY.P, 0.125 * 0.15, 1)

            For z As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(z) *= Dinch / 100.0#
                PY.P(z) *= Qbase

            Next


        End Sub
        ''' <summary>
        ''' Cohesive tip curve: P rises to 0.8 at 2 % and flattens near 0.99 past 10 %. Two
        ''' small-displacement points are added the same paired way before scaling.
        ''' </summary>
        Public Shared Sub Oneil_SetPYCohesiveSoilsTrendline_TIP(ByRef PY As PYresponse, ByRef Qbase As Double,
                                                            ByRef Dinch As Double)

            ReDim PY.y(13), PY.P(13)

            'trend line data
            PY.y(0) = 0.0#
            PY.y(1) = 0.2
            PY.y(2) = 0.5
            PY.y(3) = 1.0#
            PY.y(4) = 1.5
            PY.y(5) = 2.0
            PY.y(6) = 2.5
            PY.y(7) = 3.0
            PY.y(8) = 4.0
            PY.y(9) = 5.0
            PY.y(10) = 7.0
            PY.y(11) = 8.0
            PY.y(12) = 10.0
            PY.y(13) = 100.0


            PY.P(0) = 0.0#
            PY.P(1) = 0.1
            PY.P(2) = 0.32
            PY.P(3) = 0.56
            PY.P(4) = 0.71
            PY.P(5) = 0.8
            PY.P(6) = 0.86
            PY.P(7) = 0.905
            PY.P(8) = 0.95
            PY.P(9) = 0.97
            PY.P(10) = 0.985
            PY.P(11) = 0.988
            PY.P(12) = 0.99
            PY.P(13) = 0.991

            Array_InsertPoint(PY.y, 0.1, 1)
            Array_InsertPoint(PY.P, 0.1 * 0.5, 1)
            Array_InsertPoint(PY.y, 0.1 * 0.5, 1)
            Array_InsertPoint(PY.P, 0.1 * 0.1 * 0.125, 1)
            For z As Integer = 0 To PY.P.GetUpperBound(0)

                PY.y(z) *= Dinch / 100.0#
                PY.P(z) *= Qbase

            Next

        End Sub

        ''' <summary>
        ''' Tip curves have only two shapes: cohesive (1) and sand (0). soilCurve defaults to 0, so
        ''' types 0, 3 and any unlisted type use the sand tip curve.
        ''' </summary>
        Public Shared Sub Oneil_Reese_SetTipCurve(ByRef PY As PYresponse, ByRef Qbase As Double, ByRef Dtip As Double,
                                                  ByRef sl As Soil, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim soilCurve As Integer
            Select Case sl.SoilType


                Case 1     ' case clay
                    ' Type 1 is cohesive only with zero FR; any FR makes it sand.
                    If sl.FR = 0.0# Then
                        soilCurve = 1
                    Else : soilCurve = 0
                    End If
                Case 2 'case cohesionless soil Dry granular, loose to dense
                    If sl.c > 0.0# And sl.FR = 0.0# Then
                        soilCurve = 1
                    End If


                Case 4 'case cohesionless crystalline rock soil Dry granular, loose to dense
                    If sl.FR = 0.0# Then
                        soilCurve = 1
                    Else
                        ' Same c threshold as the side selection: 2 in UnitSystem 1 units,
                        ' converted to project units.
                        Dim cLimit As Double = 2
                        If MyI.UnitSystem > 1 Then
                            cLimit *= DetermineUnitConvertorStress(MyI.UnitSystem, 1)
                        End If

                        'fire clay or marine limestone
                        If sl.c >= cLimit Then
                            soilCurve = 1
                        End If
                    End If


            End Select
            Select Case soilCurve

                Case 0
                    Oneil_SetPYSandSoilsTrendline_TIP(PY, Qbase, Dtip)


                Case 1
                    Oneil_SetPYCohesiveSoilsTrendline_TIP(PY, Qbase, Dtip)


            End Select

        End Sub


        ''' <summary>
        ''' Unit tip resistance in clay, with each step also written to myxml. For zBASE/D &gt;= 3
        ''' the CALTRANS rules apply, with Nc read from Su in ksf and IGM treatment above 5 ksf.
        ''' Below 3, the AASHTO Nc is used with a 0.67 cut for soft clay and a cap of q0.
        ''' </summary>
        Public Function CALTRANS8_Qu_Clays(ByRef Su As Double, ByRef zBASE As Double, ByRef D As Double,
                                           ByRef MyI As MODprojectInfo.ProjectInformation, ByRef myxml As MOD_XmlResults.MyXML_Result) As Double

            Dim Su_IP As Double = Su
            Dim q0 As Double = 80.0#
            ' Su_IP is Su in UnitSystem 1 units, used only for thresholds and the table. q0 (80)
            ' is converted the other way, into project units.
            If MyI.UnitSystem <> 1 Then
                Su_IP *= DetermineUnitConvertorStress(MyI.UnitSystem, 1)
                q0 *= DetermineUnitConvertorStress(1, MyI.UnitSystem)
            End If

            Dim mz As Double = zBASE / D
            ' AASHTO Nc, computed for every depth but kept only in the shallow branch and in the
            ' log. Example: mz = 1.5 gives 6 * 1.3 = 7.8.
            Dim Nc As Double = Math.Min(6 * (1 + 0.2 * mz), 9)
            Dim qResult As Double = 0.0#

            myxml.Add_FractionSimple("m", "z", "Z", "base", "D", "", Math.Round(mz, 3), "")
            If mz >= 3.0# Then

                'caltrans 10.8.3.5.1c

                Dim xBearNc() As Double = {0, 0.5, 1, 2, 5}
                Dim yBearNc() As Double = {6.5, 6.5, 8.0#, 9.0#, 9.0#}

                myxml.Add_SimpleText("Zbase by D greater equal than 3, CALTRANS sections applies")

                If Su_IP <= 5.0# Then

                    'caltrans text Su in tsf of ksf
                    '    Applicable to the foundation Cu less than or equal to 5 tsf

                    myxml.Add_SimpleEqual("S", "u.ksf", Math.Round(Su_IP, 3), "ksf smaller than 5 ksf section 10.8.3.5.1 applies")

                    ' Nc is overwritten by the table value at Su_IP. Example: Su_IP = 1.5 lies
                    ' between 8 and 9. The index argument is a literal 0.
                    Find_VALatX(xBearNc, yBearNc, Su_IP, Nc, 0)
                    myxml.Add_SimpleEqual("Nc*", "", Math.Round(Nc, 3), "Table 10.8.3.5.1c-1")

                    Dim q_c_Bot As Double = Nc * Su
                    myxml.Add_TwoParameterMultiply("q", "p1", "Nc*", "", "S", "u", Math.Round(q_c_Bot, MyI.RoundF + 1), MyI.UnitS & " Eq. 10.8.3.5.1c-1")

                    ' For mz >= 3 the factor 2/3 (1 + mz/6) is at least 1, equal at mz = 3. So
                    ' q_p2 is never smaller than q_p1, and the minimum returns q_p1.
                    Dim q_c_Ulim As Double = 2 / 3 * (1 + 1 / 6 * mz) * Nc * Su
                    myxml.Add_ThreeParameterMultiply("q", "p2", "(2 / 3) * (1 + (1 / 6) m", "z", ") Nc*", "", "S", "u", Math.Round(q_c_Ulim, MyI.RoundF + 1), MyI.UnitS & " Eq. 10.8.3.5.1c-2")


                    qResult = Math.Min(q_c_Ulim, q_c_Bot)
                    myxml.Add_TwoParameterMinComma("q", "p", "q", "p1", "q", "p2", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS)

                Else

                    'in tsf or ksf

                    myxml.Add_SimpleEqual("S", "u.ksf", Math.Round(Su_IP, 3), "ksf greater than 5 ksf treat as IGM")
                    'excavated in rock earth pressures with Eq. 14‐12 and 14‐14 for minimum stress is


                    If Su_IP <= 50.0# Then
                        ' From 5 to 50 ksf the result is 2.5 times an unconfined strength of 2 Su,
                        ' i.e. 5 Su in project units. Example: Su_IP = 10 gives 50 ksf.
                        qResult = 5.0# * Su

                        myxml.Add_SimpleText("Unconfined strength = 2 x Su")
                        myxml.Add_TwoParameterMultiply("q", "p", "2.5 (2 S", "u", ")", "", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS & "")
                        Return qResult

                    End If

                    ' Above 50 ksf the strength is held at 50 ksf converted to project units, so
                    ' the result stays 5 * that value however large Su is.
                    Dim Su_MaxIP As Double = 50.0# * DetermineUnitConvertorStress(1, MyI.UnitSystem)
                    qResult = 5.0# * Su_MaxIP


                    myxml.Add_SimpleText("Unconfined strength = 2 x SuMax limited SuMax to 50 ksf")
                    myxml.Add_SimpleEqual("S", "u", Math.Round(Su, MyI.RoundF + 1), MyI.UnitS)
                    myxml.Add_SimpleEqual("S", "u.max", Math.Round(Su_MaxIP, MyI.RoundF + 1), MyI.UnitS)

                    myxml.Add_TwoParameterMultiply("q", "p", "2.5 (2 S", "u.max", ")", "", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS & "")
                    Return 5.0# * Su_MaxIP
                End If

            Else

                myxml.Add_SimpleText("Zbase by D smaller than 3, CALTRANS does not apply, use AASHTO")
                myxml.Add_SimpleText("Nc* = Min(6 * (1 + 0.2 mz), 9) = " & Math.Round(Nc, 3))

                'use AASHTO eq

                If Su_IP < 0.5 Then

                    ' Soft clay under 0.5 ksf gets the 0.67 factor. Example: Nc = 7.8 gives 5.23
                    ' Su.
                    myxml.Add_SimpleEqual("S", "u.ksf", Math.Round(Su_IP, 3), "ksf smaller than 0.5 ksf, include a 0.67 factor")
                    qResult = Su * Nc
                    qResult *= 0.67
                    myxml.Add_TwoParameterMultiply("q", "p", "0.67 Nc*", "", "S", "u", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS & " AASHTO 8TH")

                Else
                    qResult = Su * Nc
                    myxml.Add_TwoParameterMultiply("q", "p1", " Nc*", "", "S", "u", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS & " AASHTO 8TH")

                End If
                myxml.Add_SimpleEqual("Q", "u.max", Math.Round(q0, MyI.RoundF + 1), MyI.UnitS & " max bearing resistance")

                ' The shallow branch result never exceeds q0. Example: Su = 1 ksf with Nc = 7.8
                ' gives 7.8, well under 80.
                qResult = Math.Min(qResult, q0)
                myxml.Add_TwoParameterMinComma("q", "p", "q", "p1", "Q", "u.max", Math.Round(qResult, MyI.RoundF + 1), MyI.UnitS)

            End If
            Return qResult

        End Function


        'capacity for drilled shaft based on FHWA 1999 and Cal Trans LRFD bridge design rules
        ' supercedes FHWA-SA-91-026 when applicable
        Public Function CALTRANS_CohesionlessSideResistanceDrilledShafts(ByRef sv As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                                                         ByRef z As Double,
                                                                         ByRef N60 As Double, ByRef SOIL_TYPE As Integer) As Double


            ' Side resistance for cohesionless soil is beta times sv, capped at qSideMax (4, in
            ' UnitSystem 1 units, converted). Beta comes from N60 and depth in feet, and only
            ' SOIL_TYPE 3 uses the gravel form.
            Dim ly As Double = 1.0#

            Dim qSideMax As Double = 4.0#
            Dim zFt As Double = z
            If MyI.UnitSystem > 1 Then 'qMAXlimit is in lb units and must be converted to units

                qSideMax *= DetermineUnitConvertorStress(1, MyI.UnitSystem)
                ' zFt must be in feet for the coefficients below; project depth is divided by ft_m
                ' for UnitSystem > 1.
                zFt = z / ft_m
            End If
            Dim isSand As Boolean = False


            Select Case SOIL_TYPE
                'caltrans lrfd 0 for fine grain soils
                Case 3 ' for sand and gravel type
                    isSand = True

            End Select

            If isSand = True Then
                If N60 >= 15 Then
                    ' Example: z = 25 ft with N60 = 20 gives 25^0.75 = 11.18, so beta = 2 - 0.67 =
                    ' 1.33. The clamp below lowers this to 1.2, so this function never uses the
                    ' 1.8 limit of FHWA_1999_BetaSands.
                    ly = 2.0# - 0.06 * zFt ^ 0.75

                Else : ly = (N60 / 15.0#) * (1.5 - 0.135 * Math.Sqrt(zFt))
                End If
            Else
                If N60 >= 15 Then
                    ly = 1.5 - 0.135 * Math.Sqrt(zFt)

                Else : ly = (N60 / 15.0#) * (1.5 - 0.135 * Math.Sqrt(zFt))
                End If
            End If
            ly = Math.Max(ly, 0.25)
            ly = Math.Min(ly, 1.2)

            Dim qs As Double


            ' Example: beta = 1.2 with sv = 2 ksf gives 2.4, below the cap of 4. Deep, stiff
            ' layers reach the cap once beta * sv passes 4.
            qs = Math.Min(ly * sv, qSideMax)

            Return qs

        End Function
        ''' <summary>
        ''' Same beta rules and 0.25 to 1.2 clamp as the function above, but beta itself is
        ''' returned; sv is not used. Callers get a coefficient, not a stress, so the qSideMax cap
        ''' is theirs to apply.
        ''' </summary>
        Public Function CALTRANS_CohesionlessSideResistanceDrilledShafts_Ko(ByRef sv As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                                                         ByRef z As Double,
                                                                         ByRef N60 As Double, ByRef SOIL_TYPE As Integer) As Double


            Dim ly As Double = 1.0#

            Dim zFt As Double = z
            If MyI.UnitSystem > 1 Then

                zFt = z / ft_m
            End If
            Dim isSand As Boolean = False


            Select Case SOIL_TYPE
                'caltrans lrfd 0 for fine grain soils
                Case 3 ' for sand and gravel type
                    isSand = True

            End Select

            If isSand = True Then
                If N60 >= 15 Then
                    ly = 2.0# - 0.06 * zFt ^ 0.75

                Else : ly = (N60 / 15.0#) * (1.5 - 0.135 * Math.Sqrt(zFt))
                End If
            Else
                If N60 >= 15 Then
                    ly = 1.5 - 0.135 * Math.Sqrt(zFt)

                Else : ly = (N60 / 15.0#) * (1.5 - 0.135 * Math.Sqrt(zFt))
                End If
            End If
            ly = Math.Max(ly, 0.25)
            ly = Math.Min(ly, 1.2)

            Return ly

        End Function

    End Class

End Module
