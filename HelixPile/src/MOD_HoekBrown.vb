#Region "Imports"

Imports GeometryLibNet
Imports MathNet.Numerics.LinearAlgebra.Double
#End Region
Module MOD_HoekBrown


    ''' <summary>
    ''' Converts Hoek-Brown parameters into shear strength, friction angle (radians) and cohesion.
    ''' Every member is Shared, and results come back as return values or through ByRef arguments.
    ''' </summary>
    Public Class HoekBrownConverter

        'Hoek-Brown. This function is the main driver of determining 
        'tangent friction. From basic HB parameters two iteration routines
        'follow immediately from Hoek 2002 paper. 
        'NOTE: LOTS OF STUFF PASSED BY REFERENCE - CALLED A SIGNIFICANT BUNCH OF TIMES
        '***INPUT: qu, allowable Fos*qu, already converted to "rock" from "soil"
        '          mb, m_HB, parameter, very rarely exceed 20 or so
        '          s, s_HB, parameter, very rarely exceed 1 or so
        '          effective vertical stress, sigmaNeff, can be set to negative for tension, under
        '          GSI (for this routine), for allowing different forms of mb, s, and a from GSI

        '***RETURNS: RADIANS, vertical friction angle at sigmaEff
        '***REFERENCES: Equations 7-17 from Hoek1990 paper (Hoek 2002 doesn't have equation 17)


        'Simplified wrapper function for doing shear strength of rock based on subroutines below...
        'Arguments: Ref MODsoils.Soil (no GWT or eff vs tot stress...uses sigmaN (could be ean > 0 for FOS_push)

        Public Shared Function ReturnShearStrength(ByRef MySL As MODsoils.Soil, ByRef sigmaNeff As Double) As Double

            ReturnShearStrength = ReturnShearStrengthBase(MySL.RockQu, MySL.m_HB, MySL.s_HB, sigmaNeff, MySL.GSI, MySL.RockStrengthModel, MySL.mi, MySL.Dhb)
        End Function

        'Sub to return shear strength based on RockStrengthModel
        'REMEMBER for model = 2, input s, m, and A. 
        Public Shared Function ReturnShearStrengthBase(ByRef qu As Double, _
                                            ByRef m As Double, _
                                            ByRef s As Double, _
                                            ByRef sigmaNeff As Double, _
                                            ByRef GSI As Double, _
                                            ByRef EQ_TYPE As Integer, _
                                            ByRef mi As Double, _
                                            ByRef d_hb As Double) As Double


            ' Models 2 and 3 derive their own parameters from GSI, mi and Dhb; only model 1 uses
            ' the m and s arguments. Any other EQ_TYPE, including 4, returns zero strength.
            Select Case EQ_TYPE
                Case 1 'Hoek 1980 with regression for s,m
                    Return ReturnShearStrengthBase_17(qu, m, s, sigmaNeff)
                Case 2 'Hoek 1988
                    Dim TOL As Double = 0.03
                    ' For GSI = 64: ss = exp(-4) = 0.0183 and mm = mi·exp(-1.286) = 0.276·mi.
                    If GSI > 25 Then
                        Dim ss As Double = Math.Exp((GSI - 100) / 9)
                        Dim mm As Double = mi * Math.Exp((GSI - 100) / 28)
                        ' The iteration runs with a = 0.5. A NaN result falls back to closed-form
                        ' equation 17, which also assumes a = 0.5.
                        Dim TH1 As Double = ReturnShearStrengthIteration(qu, sigmaNeff, 0.5, mm, ss, TOL)
                        If Double.IsNaN(TH1) Then
                            TH1 = ReturnShearStrengthBase_17(qu, mm, ss, sigmaNeff)
                        End If
                        Return TH1
                    Else
                        ' At GSI ≤ 25, s is 0 and a grows as GSI drops; GSI = 20 gives a = 0.55.
                        Dim SH As Double = 0
                        Dim MH As Double = mi * Math.Exp((GSI - 100) / 28)
                        Dim ah As Double = 0.65 - GSI / 200
                        Dim TH2 = ReturnShearStrengthIteration(qu, sigmaNeff, ah, MH, SH, TOL)
                        If Double.IsNaN(TH2) Then
                            ' The a = 0.5 result is raised to ah/0.5, so it is unchanged when ah =
                            ' 0.5.
                            TH2 = (ReturnShearStrengthBase_17(qu, MH, SH, sigmaNeff)) ^ (ah / 0.5)
                        End If
                        Return TH2
                    End If
                Case 3 'hoek 2002
                    Dim TOL As Double = 0.03
                    Dim MM As Double = mb_HB_2002(GSI, d_hb, mi)
                    Dim SS As Double = s_HB_2002(GSI, d_hb)
                    Dim AH As Double = a_HB_2002(GSI)

                    Dim TH3 As Double = ReturnShearStrengthIteration(qu, sigmaNeff, AH, MM, SS, TOL)
                    If Double.IsNaN(TH3) Then
                        ' Same fallback as model 2, using the 2002 parameters.
                        TH3 = (ReturnShearStrengthBase_17(qu, MM, SS, sigmaNeff)) ^ (AH / 0.5)
                    End If

                    Return TH3


                Case Else
                    Return 0
            End Select

        End Function

        'ReturnShearStrengthBase_17. Qu = qu=ALLOWABLE qu!
        Public Shared Function ReturnShearStrengthBase_17(ByRef qu As Double, _
                                            ByRef m As Double, _
                                            ByRef s As Double, _
                                            ByRef sigmaNeff As Double) As Double
            ' Closed form for a = 0.5. qu and m must be nonzero because factorH divides by
            ' 3·m²·qu. Negative stress is clipped to 0 before factorH.
            Dim h As Double
            Dim TH1 As Double
            Dim TH2 As Double '(equation 17)

            'MAKE SURE T3 sent into factorH is positive! If required,
            'vertical stress will implicitly be properly treated regardless of contribution of s3 terms.
            h = factorH(Math.Max(sigmaNeff, 0), m, s, qu) '(equation 7)

            ' Needs h ≥ 1, or the square root gives NaN. At h = 1 (s = 0, zero stress), 1/Sqrt(0)
            ' is infinite, Atan gives π/2, TH1 = π/3, and tau comes out near 0.
            TH1 = (Math.PI / 2 + Math.Atan(1 / Math.Sqrt(h ^ 3 - 1))) / 3

            TH2 = PHIi_EQ17(h, TH1)

            ' Negative shear strength is clamped to 0.
            Return Math.Max((1 / Math.Tan(TH2) - Math.Cos(TH2)) * m * qu / 8, 0)

        End Function

        'Subroutine that just retruns instantaneous angle of friction in radians...
        Public Shared Function ReturnInstantFriction(ByRef qu As Double, _
                                            ByRef m As Double, _
                                            ByRef s As Double, _
                                            ByRef sigmaNeff As Double) As Double
            Dim h As Double
            Dim TH1 As Double

            'MAKE SURE T3 sent into factorH is positive! If required,
            'vertical stress will implicitly be properly treated regardless of contribution of s3 terms.
            h = factorH(Math.Max(sigmaNeff, 0), m, s, qu) '(equation 7)

            TH1 = (Math.PI / 2 + Math.Atan(1 / Math.Sqrt(h ^ 3 - 1))) / 3

            ' Radians, used directly as the friction angle by SetFrictionAndCohesion.
            ReturnInstantFriction = PHIi_EQ17(h, TH1)
        End Function

        '(equation 7). H is factorH	
        Public Shared Function factorH(ByRef sigmaNeff As Double, _
                                                            ByRef m As Double, _
                                                           ByRef s As Double, _
                                                            ByRef qu As Double) As Double
            ' For m = 10, s = 0.1, qu = 50, sigmaNeff = 20: 16·205/15000 = 0.219, so h = 1.219.
            ' With non-negative inputs, h ≥ 1.
            Return 1 + 16 * (m * sigmaNeff + s * qu) / (3 * m * m * qu)
        End Function

        Public Shared Function PHIi(ByRef h As Double) As Double

            Dim x0 As Double
            Dim TH1 As Double
            Dim TH2 As Double

            x0 = 4 * h
            ' Math.Asin needs h^-1.5 ≤ 1, that is h ≥ 1; smaller h gives NaN.
            TH1 = 30 + 0.33 * Math.Asin(h ^ -1.5) * 180 / Math.PI

            TH2 = x0 * Math.Cos(Mod_Math.RAD(TH1)) ^ 2 - 1
            PHIi = Math.Atan(1 / Math.Sqrt(TH2))

        End Function

        'Equation 17 retains full problem including cos(th2)
        Public Shared Function PHIi_EQ17(ByRef h As Double, ByRef TH1 As Double) As Double
            ' Radians. When 4h·cos²(TH1) - 1 is 0 the angle is π/2; when it is negative the result
            ' is NaN.
            PHIi_EQ17 = Math.Atan(1 / Math.Sqrt(4 * h * Math.Cos(TH1) ^ 2 - 1))
        End Function

        'MAJOR SUBROUTINE to set effective tanV and cohesion. Called whenever a
        'slice base is being treated...hence could be thousands of times.
        Public Shared Sub SetFrictionAndCohesion(ByRef sl As MODsoils.Soil, _
                                                 ByRef svEFF As Double, _
                                                 ByRef LF_SU As Double, _
                                                 ByRef tempFR As Double, _
                                                 ByRef tempC As Double)

            '"rock" qu to return against code already dealing with "soils".
            'CRITICAL IDEA is that for rock we want to "unfactor" qu because we are comparing OTHER
            'DESIGN forces for which we store forces. If we treated cohesion with a factor on it,
            'we would need to factor up other design forces...it is hard to handle at the code level
            'so the idea here to "unfactor" qu is a logical thing to do...unfactor the strength that we "like less", and keep our 
            'other forces that we "like more" as forces assuming the standard LF_SU of 1.3. 
            'Also, for tanV's to be factored we would need another factor for rock.
            Dim shearStress_qu As Double = sl.RockQu / LF_SU
            ' For RockQu = 1300 and LF_SU = 1.3, the strength used is 1000. LF_SU of 0 makes it
            ' infinite.
            Select Case sl.RockStrengthModel
                Case 1 'HB74
                    'Just transfer the above generic formulas over
                    'verified with VBA and HB74 in Excel April 2012.
                    tempFR = ReturnInstantFriction(shearStress_qu, sl.m_HB, sl.s_HB, svEFF)
                    tempC = ReturnShearStrengthBase(shearStress_qu, sl.m_HB, sl.s_HB, svEFF, sl.GSI, sl.RockStrengthModel, sl.mi, sl.Dhb)
                    ' Cohesion is the intercept of the tangent at svEFF: tau minus tan(phi)·svEFF,
                    ' floored at 0. For tau = 500, phi = 30 degrees, svEFF = 400: 500 - 0.577·400
                    ' = 269.
                    tempC = Math.Max(tempC - Math.Tan(tempFR) * svEFF, 0)

                Case 2 'Hoek 1988. Friction angle computed as part of iteration, but also updated above (CAUTION CIRCULAR REFERENCE)
                    Dim ss As Double
                    Dim mm As Double

                    If sl.GSI > 25 Then
                        'From Table 1: Hoek 1988 static model
                        'Typically larger s,mi tend to lead to Fos central. 
                        ss = Math.Exp((sl.GSI - 100) / 9)
                        mm = sl.mi * Math.Exp((sl.GSI - 100) / 28)
                    Else
                        ss = 0
                        mm = sl.mi * Math.Exp((sl.GSI - 100) / 28)
                    End If

                    ' Friction uses the a = 0.5 closed form with the GSI-derived mm and ss.
                    tempFR = ReturnInstantFriction(shearStress_qu, mm, ss, svEFF)
                    ' For models 2 and 3, ReturnShearStrengthBase rebuilds m and s from GSI, mi
                    ' and Dhb, so the m_HB and s_HB passed here do not change the result.
                    tempC = ReturnShearStrengthBase(shearStress_qu, sl.m_HB, sl.s_HB, svEFF, sl.GSI, sl.RockStrengthModel, sl.mi, sl.Dhb)
                    tempC = Math.Max(tempC - Math.Tan(tempFR) * svEFF, 0)


                Case 3 'HOEK2002
                    'here, the Return shear strength routine is general and OK
                    Dim mm As Double = mb_HB_2002(sl.GSI, sl.Dhb, sl.mi)
                    Dim ss As Double = s_HB_2002(sl.GSI, sl.Dhb)
                    Dim ah As Double = a_HB_2002(sl.GSI)

                    ' Same pattern as model 2, with the 2002 mb and s in the a = 0.5 friction
                    ' form.
                    tempFR = ReturnInstantFriction(shearStress_qu, mm, ss, svEFF)
                    tempC = ReturnShearStrengthBase(shearStress_qu, sl.m_HB, sl.s_HB, svEFF, sl.GSI, sl.RockStrengthModel, sl.mi, sl.Dhb)
                    tempC = Math.Max(tempC - Math.Tan(tempFR) * svEFF, 0)


                ' Any other model leaves tempFR and tempC as the caller passed them.
                Case Else

            End Select

        End Sub

#Region "Hoek Eq (18) MODIFIED 2002/2004"

        'Previously we had m and s input into Eq (17). We note
        'that these are the parameters from "good rock". "Bad Rock" uses different eqs (18) - (20)
        'from Hoek 1990 paper. In Hoek2002 and Hoek2004 these are changed. Route below changes it over

        '*INPUT GSI: Input of "Bad" Rock GSI! -10 to -50 in many cases from Table 1
        Public Shared Function mb_HB_2002(ByRef GSI As Double, ByRef D As Double, ByRef mi As Double) As Double
            'From HOEK2002 Table 1
            Return mi * Math.Exp((GSI - 100) / (28 - 14 * D))
        End Function

        ''' <summary>
        ''' The divisor is 0 at D = 3. GSI = 100 gives 1 for any other D; GSI = 50 with D = 0 gives
        ''' exp(-5.56) = 0.0039.
        ''' </summary>
        Public Shared Function s_HB_2002(ByRef GSI As Double, ByRef D As Double) As Double
            'From HOEK2002 Table 1
            Return Math.Exp((GSI - 100) / (9 - 3 * D))
        End Function

        'Driver routine for returning sigmaci from iteration with a includes
        'Eg 11, 12, 13 from Hoek 1990. OK also for hoek 2003 with a now an equation
        Public Shared Function a_HB_2002(ByRef GSI As Double) As Double
            'From HOEK2002 Table 1
            Return 1 / 2 + (1 / 6) * (Math.Exp(-GSI / 15) - Math.Exp(-20 / 3))
        End Function

        'Streamline routine to get SIGCI and shear strength tau, sigma given normal sigma, sigmaci, etc.

#End Region

#Region "Rock Just ReturnShearStrengthBase IMPLEMTATION OF HOEK 2002 Eqs (11 -> 13)"

        '*INPUTS: sci, EQ_TYPE (1->4), GSI, mb, s, a
        '*RETURNS: the values tau, sigman, min3, based on Eqs 11->13, iteration further down
        Public Shared Function ReturnShearStrengthIteration(ByRef sci As Double, _
                                                                    ByRef sneff As Double, _
                                                                    ByRef a As Double, _
                                                                    ByRef mb As Double, _
                                                                    ByRef s As Double, _
                                                                    ByRef TOL As Double) As Double 'given comp rock func. getrockparamsFromGSI standalone, ensures rock parameters only once

            ' TOL is relative to the current s3 guess, not an absolute stress.
            Dim s3 As Double = return_s3(sci, sneff, a, mb, s, TOL)

            'Shear Strength
            Return return_tFromS3(sci, a, mb, s, s3)

        End Function

        '*INPUTS: sci, sneff (sn - clipper plus duti for bottom of slice), mb, s, a
        '*RETURNS: s3n, (s3min), or s3 from equations 10-13 from Hoek 2002. HYPOTHETICALLY CONVERGES UNIQUE SOLUTION? (Different solutions for S3 will intersect only at one point for sigman>0)
        Public Shared Function return_s3(ByRef sci As Double, _
                                         ByRef sn As Double, _
                                         ByRef a As Double, _
                                         ByRef mb As Double, _
                                         ByRef s As Double, _
                                         ByRef TOL As Double) As Double

            ' Fixed-point search for s3. It starts at half of sn, and each next guess is the
            ' average of the old guess and the new result. The body runs at most 101 times; if the
            ' relative tolerance is never met, the last s3n is returned unconverged. While the
            ' guess is 0 the tolerance is also 0, so only an exact match stops there.
            Dim s3null As Double = 0.5 * sn, s3n As Double

            'Compute shear strengths
            Dim iterations As Integer = 0
            Do

                'Eq 11 from Hoek 1990. This is a special function passing in s3null. It returns s3null on LHS. sn is total stress on Hoek2002. 
                'sn could also be total stress normal on Hoek1990 too (latter requres treating the deep local problems, which likely don't exist)
                s3n = return_s3bySciBase(sci, sn, a, mb, s, s3null) * sci

                'Don't let the user set below 100 iterations.
                'Construct a stopping tolerance based on system tolerance
                Dim tolfull As Double = Math.Abs(s3null * TOL)
                If Mod_Math.VAL_IsWithinTolerance(s3n, s3null, tolfull) Then
                    Return s3n
                End If
                'END ITERATION, GOT SOLUTION.

                s3null = 0.5 * (s3null + s3n)
                iterations = iterations + 1
            Loop While iterations <= 100

            'didn't get there. COMMPUTED ANYWAY -- probably BE OK?
            Return s3n

        End Function

        '*BASE EQ 17, simple basic implementation used also for slopes
        Public Shared Function return_s3bySciBase(ByRef sci As Double, _
                                          ByRef sn As Double, _
                                          ByRef a As Double, _
                                          ByRef mb As Double, _
                                          ByRef s As Double, _
                                          ByRef s3 As Double) As Double

            ' Returns s3 divided by sci, which is why return_s3 multiplies by sci. When mb·s3/sci
            ' + s is negative and a is not a whole number, the power gives NaN;
            ' ReturnShearStrengthBase catches NaN and falls back to equation 17.
            return_s3bySciBase = sn / sci - ((mb * s3 / sci + s) ^ a) / (2 + a * mb * (mb * s3 / sci + s) ^ (a - 1))

        End Function

        '*BASE EQ 11, simple basic implementation used also for slopes
        Public Shared Function return_tFromS3(ByRef sci As Double, _
                                      ByRef a As Double, _
                                      ByRef mb As Double, _
                                      ByRef s As Double, _
                                      ByRef s3 As Double) As Double

            ' Shear stress in the units of sci. The power term has the same NaN rule as
            ' return_s3bySciBase.
            Return sci * (mb * s3 / sci + s) ^ a * Math.Sqrt(1 + a * mb * (mb * s3 / sci + s) ^ (a - 1)) / (2 + a * mb * (mb * s3 / sci + s) ^ (a - 1))

        End Function

        '*MAJOR DRIVER ROUTINE for main code to iterate out FR and c from S3 relations...DRIVER FOR IT ALL...
        Public Shared Sub SetMohrCoulombFromS3(ByRef FR As Double, _
                                               ByRef c As Double, _
                                               ByRef sn As Double, _
                                               ByRef MySL As MODsoils.Soil)

            'THESE WILL NEED TO CHANGE GENERAL...
            Dim a As Double = 0.5
            ' Starts from the soil's m_HB and s_HB with a = 0.5; only models 2 and 3 replace them.
            ' This path uses MySL.sci, not RockQu.
            Dim mi As Double = MySL.mi
            Dim s As Double = MySL.s_HB
            Dim mb As Double = MySL.m_HB
            Select Case MySL.RockStrengthModel 'EQ_TYPE
                Case 2 'Hoek 1988
                    If MySL.GSI > 25 Then
                        s = Math.Exp((MySL.GSI - 100) / 9)
                        mb = MySL.mi * Math.Exp((MySL.GSI - 100) / 28)
                    Else
                        s = 0
                        mb = mi * Math.Exp((MySL.GSI - 100) / 28)
                        a = 0.65 - MySL.GSI / 200
                    End If
                Case 3 'Hoek2002
                    mb = mb_HB_2002(MySL.GSI, MySL.Dhb, mi)
                    s = s_HB_2002(MySL.GSI, MySL.Dhb)
                    a = a_HB_2002(MySL.GSI)
                Case Else
            End Select

            ' FR and c come back through the ByRef arguments.
            SetMohrCoulombFromS3(FR, c, a, mb, s, MySL.sci, sn, MySL.mi)

        End Sub

        '*Routine to set "tangent" FR and "tangent" c from Hoek 1988 and Hoek 2002 (Note interesting coincidence tangent c = secant c in many cases, and in general for Hoek90) 
        '*INPUTS: Envelope Rock Strength Model 
        Public Shared Sub SetMohrCoulombFromS3(ByRef FR As Double, _
                                               ByRef c As Double, _
                                               ByRef a As Double, _
                                               ByRef mb As Double, _
                                               ByRef s As Double, _
                                               ByRef sci As Double, _
                                               ByRef sn As Double, _
                                               ByRef mi As Double)


            '0) CONVERGENCE TOLERANCE
            Dim TOL As Double = 0.03 '3% within 100 iterations

            '1) COMPUTE THE ROOT OF PERT. PROBLEM
            Dim s3n As Double = return_s3(sci, sn, a, mb, s, TOL)

            '2) COMPUTE TANGENT FRICTION AND *TANGENT* COHESION
            If s3n >= 0 Then
                ' s3n is normalized by sci to match the convention of SetMohrCoulomb.
                Dim s3ntmp As Double = Math.Max(s3n / sci, 0)
                SetMohrCoulomb(FR, c, a, mb, s, sci, s3ntmp)

                'NEW 2016...If Tan projects to AO, then these tangent friction and c are "good." HOWEVER, if the tangent friction is flat and
                'projects below 0 on the vertical axis, we need to do a tangent 
                'slope change. We have verified that the tangents are correct in these cases using exact solutions.
                If c < 0 Then
                    c = c
                End If
            Else
                'Get sigmatm on the vertical axis for USING MOHR COULOMB on our hyperbola shifted down to the origin
                '2+ tangents. USE MOHR CULOMB FACTORED TAN V AND COHESION
                SetMohrCoulomb(FR, c, a, mb, s, sci, 0)
                ' Same tension scale as sci/(0.81·mi + 7) in setTensileResistance, times mb/mi, so
                ' mi must be nonzero. For sci = 100, mi = 10, mb = 2: 100/15.1 = 6.62, times 0.2
                ' gives T3 = 1.32.
                Dim T3 As Double = sci / (0.81 * mi + 7) * mb / mi 'compute s3 like we set up problem for sigmaT using mi and sci, and mb from "bad" domain
                ' For negative s3n and T3 > 0 this ratio lies in [0, 1). It reaches 0 once s3n ≤
                ' -T3, which zeroes both c and tan(FR) below.
                Dim SigTM As Double = Math.Max(T3 + s3n, 0) / T3 'UPDATE ACCOUNTING FOR NEGATIVE s3n. Sign change in paper
                'is just other rooting (see Hoek 2010 update...confirms root!)
                c = c * SigTM ^ 2
                FR = Math.Atan(Math.Tan(FR) * SigTM ^ 2)

                'OK, moving on to the bishop calc/iteration, we should now be OK but will
                'need to REINDER THE PARAMETERS FOR CONSTANT SAFETY!
            End If

        End Sub

        'DISCUSSED IN ARTICLE.
        '*For the slopes module only...
        Public Shared Sub SetMohrCoulombForSlopeBishop(ByRef FR As Double, _
                                               ByRef c As Double, _
                                               ByRef a As Double, _
                                               ByRef mb As Double, _
                                               ByRef s As Double, _
                                               ByRef sci As Double, _
                                               ByRef gammaH As Double, _
                                               ByRef mi As Double)


            'Set initial tangent properties for given sigmaN
            Dim tempsn As Double = sci / (0.81 * mi + 7) 'effective tension
            ' Same tension scale as in setTensileResistance; sci = 100, mi = 10 gives 6.62.
            Dim s3n As Double = ReturnS3_BishopSlopes(sci, mb, a, s, tempsn, gammaH)

            'Compute tangent friction and tangent cohesion re-using this sub already used for bursting.
            If s3n >= 0 Then
                Dim s3ntmp As Double = Math.Max(s3n / sci, 0)
                SetMohrCoulomb(FR, c, a, mb, s, sci, s3ntmp)
                If c < 0 Then
                    'nonsense case so do nothing...discussed in article
                    c = c
                End If
            Else

                'Get sigmatm on the vertical axis for USING MOHR COULOUMB on our hyperbola shifted down to the origin
                '2+ tangents. USE MOHR CULOMB FACTORED TAN V AND COHESION
                SetMohrCoulomb(FR, c, a, mb, s, sci, 0)
                ' Same scaling as SetMohrCoulombFromS3, with tempsn in place of T3.
                Dim SigTM As Double = Math.Max(tempsn + s3n, 0) / tempsn
                c = c * SigTM ^ 2
                FR = Math.Atan(Math.Tan(FR) * SigTM ^ 2)

            End If

        End Sub

        '*hoek 2004/2003. sigmalimbishop = lamda = sigma3 /sigmaCM = s3n/sigmacm above...
        '*INPUTS: sci, mb, a, s
        '*INPUTS: compRockSt, t3n, sigma3n the effective tension on rock at the base
        '*RETURNS: t3n, sigma3n from Bishop 1960 limit, only used if computed t3n > that from
        '*FACTORED Mohr-Coulomb envelope. Can drive factor of safety lower than force equilib...
        '*Interesting application. Given AREBA's should use force equilib. 1/6/2016
        Public Shared Function ReturnS3_BishopSlopes(ByRef sci As Double, _
                                           ByRef mb As Double, _
                                           ByRef a As Double, _
                                           ByRef s As Double, _
                                           ByRef st As Double, _
                                           ByRef gammaH As Double) As Double

            'Get tangential normal stress
            Dim sigmacm As Double

            ' Returning 0 before the power avoids dividing by gammaH = 0; the caller then takes
            ' the tangent at s3n = 0.
            If gammaH = 0 Then
                'will never have t3n use or if use, t3n = -sci
                ReturnS3_BishopSlopes = 0
                Exit Function
            End If

            ' For sigmacm = 10, gammaH = 2: 5^-0.91 = 0.231, so s3n = 10·0.72·0.231 = 1.66. A
            ' negative sigmacm makes the power NaN.
            sigmacm = returnSigmacm(sci, mb, a, s, st)

            'Get s3n from Bishop
            ReturnS3_BishopSlopes = sigmacm * 0.72 * (sigmacm / gammaH) ^ (-0.91)

        End Function

        'tangential sigma...
        'could return 0 but never will (Take straightforward formula for bursting and settle on derivative evaluated at sig3n=0)
        Public Shared Function returnSigmacm(ByRef sci As Double, _
                                                ByRef mb As Double, _
                                             ByRef a As Double, _
                                             ByRef s As Double, _
                                             ByRef st As Double) As Double 'for constant a evaluate at s3n = 0

            ' For a = 0.5, s = 1, mb = 4: (8 + 2)·0.707/7.5 = 0.943·sci.
            Return sci * (mb + 4 * s - a * (mb - 8 * s)) * (mb / 4 + s) ^ (a - 1) / (2 * (1 + a) * (2 + a))

        End Function

        '*MAJOR ROUTINE for taking rock and converting it to a set of constant tangent values.
        '*based on ROCK TENSION. Effective Cohesion and Tension.
        '*To do the average tension, effective tension or whatever else simply set sn
        Public Shared Sub SetMohrCoulomb(ByRef FR As Double, _
                                  ByRef c As Double, _
                                  ByRef a As Double, _
                                  ByRef mb As Double, _
                                  ByRef s As Double, _
                                  ByRef sci As Double, _
                                  ByRef s3n As Double)

            ' s3n here is normalized (s3/sci), not a stress. For a = 0.5, mb = 1, s = 1, s3n = 0:
            ' t1 = 3/(7.5 + 3) = 0.286, so FR = 16.6 degrees (returned in radians), and c =
            ' 0.40·sci. With s = 0 and s3n = 0, 0^(a-1) is infinite for a < 1 and FR becomes NaN.
            Dim t1 As Double = 6 * a * mb * (s + mb * s3n) ^ (a - 1) / (2 * (1 + a) * (2 + a) + 6 * a * mb * (s + mb * s3n) ^ (a - 1))
            FR = Math.Asin(t1)

            'Get cohesion
            Dim t2 As Double = (1 + 2 * a) * s + (1 - a) * mb * s3n
            Dim t3 As Double = (1 + a) * (2 + a) * Math.Sqrt(1 + 6 * a * mb * (s + mb * s3n) ^ (a - 1) / ((1 + a) * (2 + a)))
            c = sci * t2 * (s + mb * s3n) ^ (a - 1) / t3

        End Sub

        'THIS ROUTINE SHOULD BE CALLED ONLY ONCE AT THE BEGINNING OF ANY PROGRAM!
        '//PRIVATE SUBROUTINE TO INDEPENDENTLY DETERMINE A FROM GSI. DON'T ALLOW ANY OTHER RELATION
        Public Shared Function Return_ahb(ByRef EQ_TYPE As Integer, _
                                    ByRef GSI As Double) As Double 'given comp rock func. getrockparamsFromGSI standalone, ensures rock parameters only once
            ' Type 4 is treated like type 3. Any unlisted type gets 0.5, the value held in TOL.
            Dim AH As Double
            Dim TOL As Double = 0.5

            Select Case EQ_TYPE
                Case 1 '1980 Hoek initial, good rock
                    AH = 0.5
                Case 2 'Hoek 1988
                    If GSI > 25 Then
                        AH = 0.5
                    Else
                        AH = 0.65 - GSI / 200
                    End If
                Case 3 '2000/2004
                    AH = a_HB_2002(GSI)
                Case 4
                    AH = a_HB_2002(GSI)
                Case Else
                    AH = TOL
            End Select

            Return AH
        End Function

        '//Determines sigmaT based on max s3 tension assuming constant a (reasonable) for Hoek 2002 Model. T3 denotes problem.
        Public Shared Function setTensileResistance(ByRef mi As Double, _
                                           ByRef sci As Double, _
                                           ByRef s3 As Double, _
                                           ByRef s As Double, _
                                           ByRef a_hb As Double) As Double

            Dim t1, t2, t3 As Double
            Dim t4 As Double, t5 As Double
            Dim DeltaSig As Double

            'USES PERT. PROBLEM!!!

            'Hoek 2002
            'A FLAG IS out. SIGMACI = 46231. IN EXCELL GIVES 14 "-" or + so shouldn't affect approach here...eg 500
            t1 = sci / (0.81 * mi + 7)
            t2 = Math.Sqrt(sci / t1 + 1) ' s = 1 set always!!!
            t3 = 2 * (t2 - 1) ^ 2
            t4 = ((0.5 * t2 - 0.5) ^ 2) - 1
            t5 = s3 + sci * ((mi * s3 / sci + s) ^ (a_hb)) 'value should be zero at root

            'original ROOT..(same as setting t5 to zero)...(problem at root is slightly different!)
            DeltaSig = t2 * (t2 - 2) * s3

            ' A NaN t5 would make the test below false and force the else branch. Set to 0, the
            ' branch depends on DeltaSig·s3 alone.
            If Double.IsNaN(t5) Then
                t5 = 0
            End If

            ' REVISED April 15 2011 TO ENSURE WE DON'T MINIMIZE T5 MULTIPLE TIMES
            Dim SigPert As Double
            'ONE SOLUTION WILL ACTUALLY INTERSECT, otherwise string goes tangent to at least show route to this!
            If DeltaSig * s3 + t5 <= 0 Then
                ' For mi ≥ 0, t2 ≥ 2.83, so DeltaSig·s3 = t2(t2 - 2)s3² is never negative. This
                ' branch therefore needs t5 ≤ -DeltaSig·s3.
                SigPert = 0.5 * (s3 - t5)
            Else
                ' A negative discriminant makes SigPert NaN.
                SigPert = s3 - 0.5 * t3 * t1 + 0.5 * Math.Sqrt((t3 * t1 - 2 * s3) ^ 2 - 4 * (s3 ^ 2 + t3 * t1 * s3 + 2 * t3 * t4 * t1 ^ 2))
                'must minus off for these pert surrogates
                SigPert = 0.5 * (SigPert - s3)
            End If

            'PERT PROBLEM A FOR TENSILE RESISTANCE
            setTensileResistance = SigPert

        End Function

#End Region

    End Class

End Module
