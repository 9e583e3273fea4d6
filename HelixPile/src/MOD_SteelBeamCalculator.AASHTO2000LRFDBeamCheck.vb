' Code-check routines for steel members under axial force and biaxial bending, on two paths:
' service-stress ("ALL" methods) and factored strength (AASHTO_2000_LRFD_* methods).
' AASHTO_2000_LRFD_BeamCheck drives the strength path in a fixed order. It classifies compactness,
' fills MyB with the factored axial stress and force, then the X and Y moment capacities, then
' asks Check_SteelBeam_AASHTO_2000_LRFD for one interaction ratio. All of this is written into a
' text report. State is shared through the ByRef SteelBeam and Beam_Check objects: later steps
' read compactness flags, Fmax, Pa, MaX and MaY written by earlier ones. MuX_AASHTO_2000_LRFD
' briefly rescales MyS.Fy to psi and restores it before returning.
Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Every recognised section type gets the same 0.55·Fy, so Fy = 50 ksi gives 27.5 ksi. For
        ''' any other type the result stays 0 and MyEQ is left unchanged. No As clause is given, so
        ''' the Double is returned boxed as Object.
        ''' </summary>
        Public Function FbY_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String)
            'Returns the allowable stress in Ksi for Moment about Y axis

            Dim MyRet As Double

            ' A custom section is tested separately from Type, so it gets the value even if its
            ' Type matches none of these.
            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or MyS.Type = BeamType.HP Then
                MyRet = 0.55 * MyS.Fy
                MyEQ = "AASHTO-Table 10.32.1A"
            End If
            If MyS.IsCustom Then
                MyRet = 0.55 * MyS.Fy
                MyEQ = "AASHTO-Table 10.32.1A"
            End If

            ' Both compactness branches produce the same stress; WebIsCompact only selects which
            ' identical assignment runs.
            If MyS.Type = BeamType.Pipe Or MyS.Type = BeamType.Hollow Then
                If MyS.WebIsCompact = 0 Then
                    MyRet = 0.55 * MyS.Fy
                    MyEQ = "AASHTO-Table 10.32.1A"
                Else
                    MyRet = 0.55 * MyS.Fy
                    MyEQ = "AASHTO-Table 10.32.1A"
                End If
            End If

            Return MyRet

        End Function
        ''' <summary>
        ''' Allowable compressive stress from the weak-axis slenderness only. KLr starts at 0, so
        ''' the Max leaves it equal to Ky·Ly·12/rY. Compact and noncompact sections (flags ≤ 1) use
        ''' the parabolic or Euler column curve divided by FS. Slender sections use a plate-buckling
        ''' expression that ignores FS. Unrecognised types return 0.
        ''' </summary>
        Public Function Fa_Comp_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, FS As Double, ByRef MyEQ As String)
            'Returns the allowable stress in Ksi:  Note that in ASD 89 there was no lateral bracing requirement
            Dim MyRet As Double
            Dim KLr, KLr_BendingAxis, Fe2, k, Us As Double

            ' Ly is multiplied by 12, so it is expected in feet while rY is in inches. For
            ' example, Ky = 1, Ly = 10 and rY = 2 give 60.
            KLr_BendingAxis = MyB.Ky * MyB.Ly * 12 / (MyS.rY)
            KLr = Math.Max(KLr, KLr_BendingAxis)

            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or _
              MyS.IsCustom Or _
              MyS.Type = BeamType.HP Then

                ' Both flags must be compact (0) or noncompact (1); a 2 on either sends the
                ' section to the slender-plate formula.
                If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then
                    ' Transition slenderness sqrt(2π²E/Fy). For E = 29000 and Fy = 50 this is
                    ' about 107. Below it the parabola applies; at or above it the Euler curve
                    ' applies, and the two meet at this point.
                    Fe2 = (Math.Pow(2 * Math.PI * Math.PI * MyS.E / MyS.Fy, 0.5))
                    If KLr < Fe2 Then
                        MyRet = MyS.Fy / FS * (1 - KLr * KLr * MyS.Fy / (4 * Math.PI * Math.PI * MyS.E))
                        MyEQ = "AASHTO-Table 10.32.1A"
                    Else
                        MyRet = Math.PI * Math.PI * MyS.E / (FS * Math.Pow(KLr, 2))
                        MyEQ = "AASHTO-Table 10.32.1A"
                    End If
                Else
                    ' The plate coefficient k and ratio Us are fixed here. The web depth clear of
                    ' the fillets, D − 2k, uses the section's own MyS.k, not this local k.
                    k = 1.0
                    Us = 0.15
                    MyRet = 0.425 * ((Math.PI * Math.PI * MyS.E * Math.Pow(k, 0.5)) / (12 * (1 - Math.Pow(Us, 2)) * Math.Pow((MyS.D - 2 * MyS.k) / MyS.tw, 2)))
                    MyEQ = "WARNING SLENDER SECTION ENFORCED EQ. ASD C-B5-1 APPROX."
                End If


            End If
            ' Pipe and hollow sections use only the web flag, with the same column curves as
            ' above.
            If MyS.Type = BeamType.Pipe Or MyS.Type = BeamType.Hollow Then
                If MyS.WebIsCompact <= 1 Then
                    Fe2 = (Math.Pow(2 * Math.PI * Math.PI * MyS.E / MyS.Fy, 0.5))

                    If KLr < Fe2 Then
                        MyRet = MyS.Fy / FS * (1 - KLr * KLr * MyS.Fy / (4 * Math.PI * Math.PI * MyS.E))
                        MyEQ = "AASHTO-Table 10.32.1A"
                    Else
                        MyRet = Math.PI * Math.PI * MyS.E / (FS * Math.Pow(KLr, 2))
                        MyEQ = "AASHTO-Table 10.32.1A"
                    End If
                Else
                    k = 1.0
                    Us = 0.15
                    ' The plate ratio here is built from the wall thickness tP in place of the web
                    ' depth and thickness.
                    MyRet = 0.425 * ((Math.PI * Math.PI * MyS.E * Math.Pow(k, 0.5)) / (12 * (1 - Math.Pow(Us, 2)) * Math.Pow((MyS.D - 2 * MyS.tP) / MyS.tP, 2)))
                    MyEQ = "WARNING EQ. ASD C-B5-1 IS APPROX."
                End If

            End If

            Return MyRet

        End Function
        ''' <summary>
        ''' Tension allowable is 0.55·Fy for every section; the beam and code arguments are not
        ''' read.
        ''' </summary>
        Public Function Fa_Tens_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code)

            Return 0.55 * MyS.Fy
        End Function


        ''' <summary>
        ''' Service-stress interaction. Compressive stress is divided by MyB.Fa; each bending stress
        ''' is amplified by Cm/(1 − fa/F'e) and divided by MyB.Fbx or MyB.Fby. The caller must fill
        ''' Fa, Fbx, Fby, CmX and CmY first. Moments are multiplied by 12, so they are taken in
        ''' kip-ft against section moduli in in³.
        ''' </summary>
        Public Function Check_SteelBeam_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double) As Double
            'Calculates the governing stress check and returns the result
            'MyS (ByRef) is not modified
            Dim CheckCapacity As Double

            Dim actual_fa, fbxx, fbyy As Double
            Dim FoS, FbxxStab, FbyyStab, F_EulerX, F_EulerY As Double

            ' Compression is positive. A negative P skips the compression block and is caught by
            ' the tension test below.
            actual_fa = P / MyS.A
            fbxx = Math.Abs(Mx * 12 / MyS.Sxx)
            fbyy = Math.Abs(Myy * 12 / MyS.Syy)

            ' P = 0 goes through the compression path with FoS = 0, so the result is just the
            ' amplified bending ratios.
            If P >= 0 Then
                FoS = actual_fa / MyB.Fa
                If FoS <= 1 Then     'Axial Stress

                    ' Euler stress with a 2.12 divisor. For E = 29000 and KL/r = 100:
                    ' π²·29000/(2.12·10000) ≈ 13.5 ksi, so fa = 6.75 ksi doubles the X bending
                    ' term.
                    F_EulerX = Math.PI * Math.PI * MyS.E / (2.12 * Math.Pow(MyB.Kx * MyB.Lx * 12 / MyS.rX, 2))
                    'Eqn 9.3-3  for stability about the x axis
                    FbxxStab = MyB.CmX * fbxx / ((1 - (actual_fa) / (F_EulerX)) * MyB.Fbx)

                    'stability about the y axis
                    F_EulerY = Math.PI * Math.PI * MyS.E / (2.12 * Math.Pow(MyB.Ky * MyB.Ly * 12 / MyS.rY, 2))

                    ' Same amplification about Y, using the weak-axis length and radius of
                    ' gyration.
                    FbyyStab = MyB.CmY * fbyy / ((1 - (actual_fa) / (F_EulerY)) * MyB.Fby)

                    'Check the total stress capacity
                    CheckCapacity = FoS + FbxxStab + FbyyStab
                    MyEQ = "AASHTO SERVICE LOAD COMBINATION"
                Else 'it fails because axial load exceeds the max allowable compression force
                    'Check the total stress capacity
                    CheckCapacity = FoS + fbxx / MyB.Fbx + fbyy / MyB.Fby
                    MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
                End If
            End If

            ' Tension has no amplification: |fa|/Fa plus the plain bending ratios.
            If actual_fa < 0 Then 'axial tension
                CheckCapacity = Math.Abs(actual_fa) / MyB.Fa + fbxx / MyB.Fbx + fbyy / MyB.Fby
                MyEQ = "AASHTO TENSION EQ."
            End If

            Return CheckCapacity
        End Function

        ''' <summary>
        ''' Builds slenderness warnings only; an empty string means both ratios are within limits.
        ''' The limit is 200 when MyL.P ≥ 0 and 300 for tension. For example, Kx = 1, Lx = 20 and rX
        ''' = 2 give 120, which produces no warning.
        ''' </summary>
        Public Function Check_KLR_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check)
            Dim KLr, KLr2 As Double
            Dim MyResults As String = ""

            ' If the division throws, both ratios are set to 0 so the limit tests below add
            ' nothing. The error line is the only output in that case.
            Try
                KLr = MyB.Kx * MyB.Lx * 12 / MyS.rX
                KLr2 = MyB.Ky * MyB.Ly * 12 / MyS.rY

            Catch ex As Exception
                KLr = 0 : KLr2 = 0
                MyResults = MyResults + "ERROR: KL/r could not be calculated r=0" + vbCrLf
            End Try

            'for KL/r values
            If MyL.P >= 0 Then
                ' Each axis is tested separately, so one or both lines may be added. Values are
                ' rounded to one decimal only for display.
                If KLr > 200 Then MyResults = MyResults + "SLENDERNESS WARNING: For Compression Kx Lx /rX  = " & Math.Round(KLr, 1) & " > 200" + vbCrLf
                If KLr2 > 200 Then MyResults = MyResults + "SLENDERNESS WARNING: For Compression Ky Ly /rY  = " & Math.Round(KLr2, 1) & " > 200" + vbCrLf
            Else
                If KLr > 300 Then MyResults = MyResults + "SLENDERNESS WARNING: Kx Lx /rX  = " & Math.Round(KLr, 1) & " > 300" + vbCrLf
                If KLr2 > 300 Then MyResults = MyResults + "SLENDERNESS WARNING: Ky Ly /rY  = " & Math.Round(KLr2, 1) & " > 300" + vbCrLf
            End If
            Return MyResults

        End Function

        ''' <summary>
        ''' Runs the full strength check and writes results into MyB and the report string. The
        ''' steps must run in order. Compactness must be set before MuX reads WebIsCompact,
        ''' FlangeIsCompact and Fmax. Fa and Pa must be set before the interaction check divides by
        ''' Pa, and MaX and MaY must exist before it divides by them.
        ''' </summary>
        Public Sub AASHTO_2000_LRFD_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String)
            'code check for axial force and moments
            'MyC holds the resistance multipliers
            'MyS is the specific section being checked
            'MyB reports the result of the check
            'MyResult returns a copy of the check for display
            'MyL are the loads provided by the user
            Dim fa, fbxx, fbyy, Mxx1, Myy1 As Double
            Dim CheckResult As String = ""
            Dim MyLine, MyEQ As String

            ' Live and dead moments are added as magnitudes, so opposite signs never cancel. The
            ' same sums are rebuilt for the stresses and for the final interaction call.
            Mxx1 = Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)
            Myy1 = Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)

            fa = MyL.P / MyS.A

            fbxx = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / (MyS.Sxx)
            fbyy = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / (MyS.Syy)

            MyLine = "SECTION: " & MyS.DES + vbCrLf
            If MyS.Type = BeamType.W Then MyLine = MyLine + "Section is W or I beam" + vbCrLf
            If MyS.Type = BeamType.Pipe Then MyLine = MyLine + "Section is pipe" + vbCrLf
            If MyS.Type = BeamType.Hollow Then MyLine = MyLine + "Section is hollow" + vbCrLf
            If MyS.IsCustom Then MyLine = MyLine + "Section is custom" + vbCrLf
            MyLine = MyLine + MyS.Section + vbCrLf
            CheckResult = CheckResult + MyLine + vbCrLf
            MyLine = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            CheckResult = CheckResult + MyLine + vbCrLf

            ' Check_KLR's text is appended directly; it supplies its own line breaks. The
            ' compactness call that follows sets the four flags on MyS in place and may also lower
            ' MyS.Fmax.
            MyLine = Check_KLR(MyS, MyL, MyB)
            CheckResult = CheckResult + MyLine


            'limitations
            AASHTO_2000_LRFD_IsCompact(MyS, Math.Max(fa, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB)
            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or _
               MyS.IsCustom Or _
               MyS.Type = BeamType.HP Then
                ' Flags outside 0–2 match no Case, so MyLine keeps its previous text and that line
                ' is appended again.
                Select Case MyS.WebIsCompact
                    Case 0 : MyLine = "Section has compact web in compression"
                    Case 1 : MyLine = "Section has noncompact web in compression"
                    Case 2 : MyLine = "Section has slender web in compression"
                End Select
                CheckResult = CheckResult + MyLine + vbCrLf
                Select Case MyS.FlangeIsCompact
                    Case 0 : MyLine = "Section has compact flange in compression"
                    Case 1 : MyLine = "Section has noncompact flange in compression"
                    Case 2 : MyLine = "Section has slender flange in compression"
                End Select
                CheckResult = CheckResult + MyLine + vbCrLf
            End If

            If MyS.Type = BeamType.Pipe Then
                Select Case MyS.WebIsCompact
                    Case 0 : MyLine = "Pipe is compact"
                    Case 1 : MyLine = "Pipe is noncompact"
                    Case 2 : MyLine = "Pipe is slender"
                End Select
                CheckResult = CheckResult + MyLine + vbCrLf
            End If


            ' fa = 0 is reported and checked as compression.
            If fa >= 0 Then
                CheckResult = CheckResult + "Axial Compression Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" + vbCrLf

            Else
                CheckResult = CheckResult + "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" + vbCrLf

            End If
            CheckResult = CheckResult + "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(fbxx), 2) & " ksi" + vbCrLf
            CheckResult = CheckResult + "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fbyy), 2) & " ksi" + vbCrLf
            'Axial Check
            If fa >= 0 Then
                ' The compressive path sets MyEQ, which the report line reads right after. The
                ' tension path leaves MyEQ untouched and prints no equation.
                MyB.Fa = Fu_AASHTO_2000_LRFD(MyS, MyB, MyC, fa, MyEQ)
                MyB.Pa = MyB.Fa * MyS.A
                CheckResult = CheckResult + "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & MyEQ + vbCrLf
            Else
                'tension capacity based on tensile yield stress
                MyB.Fa = Fu_AASHTO_2000_LRFD_Tension(MyS)
                ' Pa is a force, the factored stress times gross area; the interaction check uses
                ' it as the axial capacity.
                MyB.Pa = MyB.Fa * MyS.A
                CheckResult = CheckResult + "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" + vbCrLf
            End If

            ' Mxx1 and Myy1 are passed so the X capacity can account for combined axial and
            ' X-bending stress. MyEQ is overwritten by each call, so each report line must be
            ' written before the next call.
            MyB.MaX = MuX_AASHTO_2000_LRFD(MyS, MyB, MyL.P, Mxx1, Myy1, MyC, MyEQ)
            CheckResult = CheckResult + "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & MyEQ + vbCrLf

            ' The Y capacity does not depend on the loads, only on section geometry, Cb and the
            ' resistance factor RbY.
            MyB.MaY = MuY_AASHTO_2000_LRFD(MyS, MyB, MyC, MyEQ)
            CheckResult = CheckResult + "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & MyEQ + vbCrLf

            'Combined Stress Check
            MyB.StressCheck = System.Math.Round(Me.Check_SteelBeam_AASHTO_2000_LRFD(MyS, MyB, MyC, MyEQ, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)), 3)

            ' The ratio is rounded to three decimals before this test, so 1.0004 is treated as
            ' 1.000 and reported adequate.
            If MyB.StressCheck > 1 Then
                MyLine = ">1.0 Section not adequate."
            Else
                MyLine = "<=1.0 Section adequate."
            End If
            CheckResult = CheckResult + "Combined Stress Check= " & MyB.StressCheck & " " & MyLine + " Eq. " & MyEQ + vbCrLf
            MyResult = CheckResult

        End Sub
        ''' <summary>
        ''' Sets the flags through ByRef arguments and returns the worse of the primary web and
        ''' flange flags. For I-type sections the primary flags are only ever 0 or 1, and the B
        ''' flags are not touched. The fa parameter is not read.
        ''' </summary>
        Public Function AASHTO_2000_LRFD_IsCompact(ByRef MyS As SteelBeam, fa As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer, ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer) As Integer
            'Returns 0 if the section is compact,   1 if noncompact, 2 if slender

            Dim MyLambda, MyLambdaW, lambda_p, lambda_pw, lambda_r As Double
            Dim lambda_b As Double
            ' The B flags are not reset, so I-type sections keep whatever values they held before
            ' the call.
            FlangeIsCompact = 0 : WebIsCompact = 0

            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or _
               MyS.IsCustom Or _
               MyS.Type = BeamType.HP Then

                'a.)evaluate the flange compactness
                MyLambda = MyS.bf / MyS.tf
                ' The limits scale with 1/sqrt(Fy in psi). For Fy = 50 ksi, sqrt(50000) ≈ 223.6,
                ' giving a flange limit of about 18.4 for bf/tf and a web limit of about 86.0 for
                ' D/tw.
                lambda_p = 4110 / Math.Sqrt(MyS.Fy * 1000)
                If MyLambda <= lambda_p Then
                    FlangeIsCompact = 0
                Else
                    FlangeIsCompact = 1
                End If

                'evaluate the web compactness
                MyLambdaW = MyS.D / MyS.tw
                lambda_pw = 19230 / Math.Sqrt(MyS.Fy * 1000)
                If MyLambdaW <= lambda_pw Then
                    WebIsCompact = 0
                Else
                    WebIsCompact = 1
                End If

                ' Only when both ratios pass three quarters of their limits is the combined ratio
                ' D/tw + 4.68·bf/tf compared against 33650/sqrt(Fy·1000).
                If MyLambda > 3 * lambda_p / 4 And MyLambdaW > 3 * lambda_pw / 4 Then

                    lambda_b = MyLambdaW + 4.68 * MyLambda
                    Dim lambda_r2 As Double
                    lambda_r2 = 33650 / Math.Sqrt(MyS.Fy * 1000)
                    If lambda_b > lambda_r2 Then
                        ' For example, a combined ratio of 170 gives (33650/170)²/1000 ≈ 39.2 ksi,
                        ' which is then capped at Fy. When the test fails, Fmax keeps its earlier
                        ' value.
                        MyS.Fmax = Math.Pow(33650 / lambda_b, 2) / 1000 'taken in units of ksi
                        MyS.Fmax = Math.Min(MyS.Fy, MyS.Fmax)
                    End If
                End If
            End If

            'pipe evaluation
            If MyS.Type = BeamType.Pipe Or MyS.Type = BeamType.Hollow Then

                ' For pipe and hollow sections, both flags become 1 when D/tP exceeds 0.11E/Fy
                ' and stay 0 otherwise. For example, E = 29000 and Fy = 35 give a limit of 91.1.
                ' The B flags use the 0/1/2 scale with 0.07E/Fy = 58.0 and 0.31E/Fy = 256.9.
                MyLambda = MyS.D / MyS.tP
                lambda_p = 0.11 * MyS.E / MyS.Fy
                If MyLambda > lambda_p Then
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                End If


                lambda_p = 0.07 * MyS.E / MyS.Fy
                lambda_r = 0.31 * MyS.E / MyS.Fy  'LRFD 3rd pg 16-2-6
                If MyLambda <= lambda_p Then
                    WebIsCompactB = 0
                ElseIf MyLambda > lambda_p And MyLambda < lambda_r Then
                    WebIsCompactB = 1
                Else
                    WebIsCompactB = 2
                End If
                FlangeIsCompactB = WebIsCompactB
            End If
            ' For pipes the returned value reflects only the 0.11E/Fy test, not the three-level B
            ' flags.
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function

        ''' <summary>
        ''' Factored compressive stress, 0.85 times the critical stress. The governing slenderness
        ''' is the largest of Kx·Lb, Ky·Ly and Kx·Lx over the matching radius of gyration; all
        ''' lengths are multiplied by 12.
        ''' </summary>
        Public Function Fu_AASHTO_2000_LRFD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, fa As Double, ByRef MyEQ As String) As Double
            'Returns the factored compressive stress in Ksi
            Dim KLr_Lb, KLr_Y, KLr_X, KLr, Fe, CritStress As Double

            ' The unbraced length Lb is paired with Kx and rX here.
            KLr_Lb = MyB.Kx * MyB.Lb * 12 / (MyS.rX)
            KLr_Y = MyB.Ky * MyB.Ly * 12 / (MyS.rY)
            KLr_X = MyB.Kx * MyB.Lx * 12 / (MyS.rX)
            KLr = Math.Max(Math.Max(KLr_Lb, KLr_Y), KLr_X)

            ' Same transition slenderness as the service path, about 107 for E = 29000 and Fy =
            ' 50.
            Fe = Math.Sqrt(2 * Math.PI * Math.PI * MyS.E / MyS.Fy)
            If KLr <= Fe Then
                ' Parabolic branch. For KLr = 80, Fy = 50 and E = 29000: 1 − 50·6400/(4π²·29000) ≈
                ' 0.72, so about 36.0 ksi before the factor.
                CritStress = MyS.Fy * (1 - MyS.Fy / (4 * Math.PI * Math.PI * MyS.E) * Math.Pow(KLr, 2))
                MyEQ = "AASHTO 2000 Strength: 10-151"
            Else
                CritStress = Math.PI * Math.PI * MyS.E / Math.Pow(KLr, 2)
                MyEQ = "AASHTO 2000 Strength: Eq. 10-153"
            End If

            ' Continuing the example, 36.0 × 0.85 ≈ 30.6 ksi; the caller multiplies this by area
            ' to get Pa.
            Return CritStress * 0.85
        End Function
        ''' <summary>
        ''' The returned value is used as a stress and multiplied by gross area for the tension
        ''' capacity.
        ''' </summary>
        Public Function Fu_AASHTO_2000_LRFD_Tension(ByRef MyS As SteelBeam)
            'yield stress times the resistance factor 0.9

            Return MyS.Fy * 0.9

        End Function

        ''' <summary>
        ''' Factored X-axis moment capacity in kip-ft. It is RbX times the nominal capacity, divided
        ''' by 12. I-type sections go through compact, noncompact or slender-web branches in psi
        ''' units. Pipe and hollow sections use the tube local-buckling branches in ksi. If an
        ''' I-type section fits neither branch condition, Mn stays 0 and the capacity returned is 0.
        ''' </summary>
        Public Function MuX_AASHTO_2000_LRFD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, P As Double, Mxx As Double, Myy As Double, ByRef MyC As Steel_Code, ByRef MyEQ As String) As Double
            'Calculates the max allowable moment in the section
            'MyEQ returns the equation used in the calculation
            Dim Mn, Mu_Bending, Mb, fa_Bending, Fcr_Fy, Lp, Lr As Double
            Dim PressureLoad As Double = 0
            Dim Fyf, ReferenceLength, eta, ho, Aw, lambdab, rt, Sxc As Double
            Dim lambda_p, lambda_r, lambda_b, lambda_p_limit, lambda_r_limit As Double
            Dim Rpc, Rpg, Db, LambdaRatio, Cpipe As Double

            ' Combined compressive stress at the extreme fibre from axial load and X bending, in
            ' ksi.
            fa_Bending = P / MyS.A + Math.Abs(Mxx * 12) / MyS.Sxx

            ' The floor keeps the later square roots of fa_Bending·1000 and LambdaRatio/fa_Bending
            ' from dividing by zero.
            fa_Bending = Math.Max(0.00000001, fa_Bending)

            ' Cbsi is Cb capped at 2.3.
            Dim Cbsi As Double = Math.Min(MyB.Cb, 2.3)

            'for W and equivalent cross section
            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or _
               MyS.IsCustom Or _
               MyS.Type = BeamType.HP Then

                ' MyS.Fy is scaled to psi in place and is restored only at the end of this block.
                ' Any code here that reads Fy sees psi, and the pipe branch below relies on the
                ' restore having run.
                MyS.Fy = MyS.Fy * 1000 'units psi
                Myy = (MyS.Sxx) * MyS.Fy
                Fyf = MyS.Fy - PressureLoad
                Fyf = Math.Min(Fyf, MyS.Fmax)
                ReferenceLength = fa_Bending * MyS.Sxx * Fyf

                ' With no X moment, eta is half the depth less the flange. After the clamps below,
                ' ho then becomes D/2 − tf.
                If Mxx <> 0 Then
                    eta = P / MyS.A / Math.Abs(Mxx / MyS.Ixx)
                Else
                    eta = MyS.D / 2 - MyS.tf
                End If
                ' ho is clamped to the range from 1e-8 to D/2 − tf. The lower bound keeps rt and
                ' D/ho finite.
                ho = MyS.D / 2 - MyS.tf + eta
                ho = Math.Min(ho, MyS.D / 2 - MyS.tf)
                ho = Math.Max(ho, 0.00000001)

                Aw = MyS.tw * ho + MyS.bf * MyS.tf

                ' Weak-axis moment of inertia of the compression flange plus the web depth ho. It
                ' feeds rt, the Lr limit and the lambdab/Iyy test.
                lambdab = (MyS.tf * Math.Pow(MyS.bf, 3) + ho * Math.Pow(MyS.tw, 3)) / 12
                rt = Math.Sqrt(lambdab / Aw)
                Sxc = AASHTO_Sxc(MyS.bf, MyS.tw, MyS.tf, ho)
                Sxc = MyS.Sxx
                ' This value is also used as Lp in the slender-web branch, so it is compared
                ' directly against Lb·12 in inches.
                lambda_r = 9500 * rt / Math.Sqrt(MyS.Fy)
                lambda_r_limit = 5.77E+8 * lambdab * MyS.D
                Fcr_Fy = Math.Pow(4400 * MyS.tf / MyS.bf, 2)
                Fcr_Fy = Math.Min(Fcr_Fy, MyS.Fy)

                If ho <= MyS.D / 2 Then
                    lambda_p = 15400
                Else
                    lambda_p = 12500
                End If

                ' Compact or noncompact branch. Lb·12 must be within the length bound, bf/tf ≤ 24
                ' and tw ≥ D/150. Case A uses Fmax·Zxx only when both flags are 0. Otherwise Rpc
                ' reduces Fcr·Sxc/1000, and Mn is capped at Fy·Sxx/1000.
                If MyB.Lb * 12 <= 20000000 * MyS.bf * MyS.tf / (MyS.Fy * MyS.D) And _
                   MyS.bf / MyS.tf <= 24 And _
                   MyS.tw >= MyS.D / 150 Then
                    'Compact Criteria
                    If MyS.WebIsCompact = 0 And MyS.FlangeIsCompact = 0 Then
                        'Case A
                        Mn = MyS.Fmax * MyS.Zxx
                        MyEQ = "AASHTO 2000 Strength Compact: Eq. 10-92"
                    Else
                        'Non Compact Criteria
                        'Case B
                        Rpc = 1 - 0.002 * (ho * MyS.tw / (MyS.bf * MyS.tf)) * (MyS.D / MyS.tw - lambda_p / Math.Sqrt(fa_Bending * 1000))
                        Mu_Bending = MyS.Fy * MyS.Sxx / 1000
                        Mn = Fcr_Fy * Sxc * Rpc / 1000
                        If Mu_Bending < Mn Then
                            MyEQ = "AASHTO 2000 Strength Non Compact: Eq. 10-98"
                            Mn = Mu_Bending
                        Else
                            MyEQ = "AASHTO 2000 Strength Non Compact: Eq. 10-99"
                        End If


                    End If
                ElseIf MyB.Lb * 12 > 20000000 * MyS.bf * MyS.tf / (MyS.Fy * MyS.D) Or _
                       MyS.bf / MyS.tf > 24 Or _
                       MyS.tw < MyS.D / 150 And _
                       lambdab / MyS.Iyy >= 0.1 And _
                       lambdab / MyS.Iyy <= 0.9 Then
                    'Slender Web Criteria
                    Db = MyS.D / 2
                    ' Reached when the Lb or bf/tf bound fails, or when the thin-web test and the
                    ' lambdab/Iyy range all hold; VB's And binds tighter than Or. With Db = D/2,
                    ' eta is exactly 2, so the first term is 5.17·4 = 20.68.
                    eta = MyS.D / Db
                    If ho >= 0.4 Then
                        LambdaRatio = 5.17 * Math.Pow(eta, 2)
                        LambdaRatio = Math.Max(LambdaRatio, 9 * Math.Pow(MyS.D / ho, 2))
                        LambdaRatio = Math.Max(LambdaRatio, 7.2)
                    Else
                        ' Here D/(D − Db) is also 2, so this term is 11.64·4 = 46.56 before the
                        ' two Max floors.
                        LambdaRatio = 11.64 * Math.Pow(MyS.D / (MyS.D - Db), 2)
                        LambdaRatio = Math.Max(LambdaRatio, 9 * Math.Pow(MyS.D / ho, 2))
                        LambdaRatio = Math.Max(LambdaRatio, 7.2)
                    End If

                    ' Mb starts at 0, so a case that matches no branch below ends with Mn = 0.
                    Mb = 0

                    'For Unbraced Segments
                    If ho / MyS.tw <= lambda_p / Math.Sqrt(MyS.Fy) Then
                        ' Lateral-torsional buckling moment built from J, lambdab and Lb in
                        ' inches, capped at the yield moment Sxx·Fy in lb-in.
                        Mb = (9.1 * 10000000) * MyB.Cb * (lambdab / (MyB.Lb * 12)) * Math.Sqrt((0.772 * MyS.J / lambdab) + (9.87 * (MyS.D / Math.Pow(MyB.Lb * 12, 2))))
                        Mb = Math.Min(Mb, MyS.Sxx * MyS.Fy)
                        MyEQ = "AASHTO 2000 Strength: Eq. 10-103c"
                    Else
                        'Non Compact Criteria

                        lambda_b = MyB.Lb * 12
                        ' Lp and Lr set the three-zone curve. At Lb·12 = Lp the factor is 1 and at
                        ' Lr it is 0.5. Beyond Lr the (Lr/λb)² term starts from the same 0.5, so
                        ' Mb is continuous at both ends.
                        Lp = lambda_r
                        Lr = Math.Sqrt(lambda_r_limit / (MyS.Fy * Sxc))
                        If lambda_b <= Lp Then
                            'Case A
                            Mb = MyS.Sxx * MyS.Fy
                            MyEQ = "AASHTO 2000 Strength: Eq. 10-103d"
                        ElseIf lambda_b > Lp And lambda_b <= Lr Then
                            'Case B
                            Mb = Cbsi * MyS.Fy * Sxc * (1.0 - 0.5 * (lambda_b - Lp) / (Lr - Lp))
                            ' For example, with λb halfway between Lp and Lr the factor is 0.75,
                            ' so Mb = 0.75·Cbsi·Fy·Sxc.
                            MyEQ = "AASHTO 2000 Strength: Eq. 10-103e"
                        ElseIf lambda_b > Lr Then
                            'Case C
                            Mb = Cbsi * MyS.Fy * Sxc / 2 * Math.Pow(Lr / lambda_b, 2)
                            MyEQ = "AASHTO 2000 Strength: Eq. 10-103f"
                        End If
                    End If
                    ' When the web ratio is small enough Rpg stays 1. Otherwise the reduction uses
                    ' Mb/Sxc as the stress and is clamped to the range 0 to 1.
                    If MyS.D / MyS.tw <= 5460 * Math.Sqrt(LambdaRatio / fa_Bending) Then
                        Rpg = 1.0
                    Else
                        Rpg = 1 - 0.002 * (ho * MyS.tw / (MyS.bf * MyS.tf)) * (MyS.D / MyS.tw - lambda_p / Math.Sqrt(Mb / Sxc))
                        Rpg = Math.Min(Rpg, 1.0)
                        Rpg = Math.Max(Rpg, 0.0)
                    End If

                    ' Mb is in lb-in with Fy in psi; dividing by 1000 gives kip-in, and the factor
                    ' is multiplied in at the return.
                    Mn = Mb * Rpg / 1000
                    MyEQ = MyEQ + ", & 10-103a"
                End If

                ' This restores Fy to ksi. It must stay the last use of Fy in the block so later
                ' code and the caller see the original value.
                MyS.Fy = MyS.Fy / 1000
                Mu_Bending = Mn
            End If

            'Pipe-Section

            If MyS.Type = BeamType.Pipe Or MyS.Type = BeamType.Hollow Then

                ' Tube local buckling by D/tP. For E = 29000 and Fy = 35 the limits are about
                ' 59.2, 256.0 and 371.2.
                LambdaRatio = MyS.D / MyS.tP
                lambda_p_limit = 0.0714 * MyS.E / MyS.Fy
                lambda_r_limit = 0.309 * MyS.E / MyS.Fy
                lambda_r = 0.448 * MyS.E / MyS.Fy

                ' Beyond the last limit the capacity is set to 0 and only that text is reported,
                ' without the prefix added below.
                If LambdaRatio > lambda_r Then
                    Mu_Bending = 0 ' red warning should issue
                    MyEQ = "LRFD 3rd: Pipe Section Lamda>limit Lamda Pg. 16.2-4"
                Else
                    If LambdaRatio <= lambda_p_limit Then
                        Mu_Bending = MyS.Fy * MyS.Zxx
                        MyEQ = "LRFD 3rd: Mnx Lamda < LamdaP Eq 5.1-1 pg 16.2-6"
                    ElseIf LambdaRatio > lambda_p_limit And LambdaRatio <= lambda_r_limit Then
                        ' Cpipe is 0.0207·(E/Fy)/(D/tP). For E/Fy = 828.6 and D/tP = 100 it is
                        ' about 0.17, so Mn ≈ 1.17·Fy·Sxx.
                        Cpipe = 0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP)
                        Mu_Bending = (Cpipe + 1) * MyS.Fy * MyS.Sxx
                        MyEQ = "LRFD 3rd: Mnx LamdaP < Lamda < LamdaR Eq 5.1-2 pg 16.2-6"
                    ElseIf LambdaRatio > lambda_r_limit And LambdaRatio <= lambda_r Then
                        Mu_Bending = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP)
                        MyEQ = "LRFD 3rd: Mnx Lamda > LamdaR Eq 5.1-3 pg 16.2-7"
                    End If
                    ' The explanatory prefix goes in front of whichever branch text was chosen
                    ' above.
                    MyEQ = "NO Pipe provisions for AASHTO 2000 Strength, LRFD 3rd APPLIED" + vbCrLf + MyEQ
                End If

            End If

            ' Nominal moment in kip-in times the resistance factor, divided by 12 to give kip-ft.
            ' This matches the ·12 applied to load moments elsewhere.
            Return MyC.RbX * Mu_Bending / 12

        End Function
        ''' <summary>
        ''' Factored Y-axis moment capacity in kip-ft. It starts from the plastic moment Zyy·Fy and
        ''' takes the lowest of the flange and web local-buckling reductions. Pipes reuse the tube
        ''' branches with Zyy and Syy. Unrecognised types return 0.
        ''' </summary>
        Public Function MuY_AASHTO_2000_LRFD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String) As Double
            'Calculates the max allowable moment in the section about the Y-Y axis

            Dim Mp_limit, Mny, Mnys, Mn, Fyf As Double
            Dim lambda_p, lambda_p_limit, lambda_r_limit, lambda_r, Cpipe As Double

            Const FsBending As Double = 1.0
            Dim FlexurePlasticity As Double = 10


            If MyS.Type = BeamType.W Or MyS.Type = BeamType.Channel Or _
             MyS.IsCustom Or _
             MyS.Type = BeamType.HP Then

                ' Mp_limit is the plastic moment and Mnys the first-yield moment; local-buckling
                ' interpolation runs between them.
                Mp_limit = MyS.Zyy * MyS.Fy
                Mnys = FsBending * MyS.Fy * MyS.Syy

                ' The upper limits use Fy − 10. For Fy = 50 and E = 29000 the flange limits are
                ' about 9.15 and 22.35 for bf/(2tf).
                Fyf = MyS.Fy - FlexurePlasticity
                lambda_p = MyS.bf / (2 * MyS.tf)
                lambda_p_limit = 0.38 * Math.Pow(MyS.E / MyS.Fy, 0.5)
                lambda_r_limit = 0.83 * Math.Pow(MyS.E / Fyf, 0.5)

                ' The plastic moment is the default. Each check below may only lower Mny and
                ' replace MyEQ with its own equation.
                Mny = Mp_limit
                MyEQ = "LRFD 3rd: Mny = Mpz Lamda < LamdaP"

                ' Linear interpolation is scaled by Cb, so Cb above 1 can push Mn above Mp_limit.
                ' In that case the Mn < Mny guard keeps the plastic value.
                If lambda_p_limit < lambda_p And lambda_p <= lambda_r_limit Then
                    Mn = MyB.Cb * (Mp_limit - (Mp_limit - Mnys) * (lambda_p - lambda_p_limit) / (lambda_r_limit - lambda_p_limit))

                    If Mn < Mny Then
                        MyEQ = "LRFD 3rd: Eq. Mny A-F1-2 Local Flange Buckling"
                        Mny = Mn
                    End If
                End If
                ' Past the upper limit an elastic buckling moment 0.69E·Syy/(bf/2tf)² is tried
                ' instead.
                If lambda_p > lambda_r_limit Then
                    Mn = 0.69 * MyS.E / Math.Pow(lambda_p, 2) * MyS.Syy

                    If Mn < Mny Then
                        MyEQ = "LRFD 3rd: Eq. Mny A-F1-4 Local Flange Buckling"
                        Mny = Mn
                    End If
                End If

                ' The section name must have at least two characters, or Substring throws. Names
                ' starting with HP, in any case, skip the web check.
                If MyS.Section.Substring(0, 2).ToUpper <> "HP" Then

                    lambda_p = (MyS.D - 2 * MyS.k) / MyS.tw
                    lambda_p_limit = 3.76 * Math.Pow(MyS.E / MyS.Fy, 0.5)
                    lambda_r_limit = 5.7 * Math.Pow(MyS.E / Fyf, 0.5)

                    If lambda_p_limit < lambda_p And lambda_p <= lambda_r_limit Then
                        Mn = MyB.Cb * (Mp_limit - (Mp_limit - Mnys) * (lambda_p - lambda_p_limit) / (lambda_r_limit - lambda_p_limit))
                        If Mn < Mny Then
                            MyEQ = "LRFD 3rd: Eq. MnX A-F1-2 Local Web Buckling"
                            Mny = Mn
                        End If

                    End If
                    ' The web note is appended whether or not the web interpolation lowered Mny.
                    MyEQ = MyEQ + vbCrLf + "LOCAL WEB BUCKLING IN Y-Y EXAMINED"
                Else
                    MyEQ = MyEQ + vbCrLf + "LOCAL WEB BUCKLING IN Y-Y DOES NOT APPLY HP-SECTION"

                End If

            End If

            ' Same tube limits as the X-axis pipe branch; above the last limit Mny is 0.
            If MyS.Type = BeamType.Pipe Or MyS.Type = BeamType.Hollow Then

                lambda_p = MyS.D / MyS.tP
                lambda_p_limit = 0.0714 * MyS.E / MyS.Fy
                lambda_r_limit = 0.309 * MyS.E / MyS.Fy
                lambda_r = 0.448 * MyS.E / MyS.Fy

                If lambda_p > lambda_r Then
                    Mny = 0 ' red warning should issue
                    MyEQ = "LRFD 3rd: Pipe Section Lamda>limit Lamda Pg. 16.2-4"
                ElseIf lambda_p <= lambda_p_limit Then
                    Mny = MyS.Fy * MyS.Zyy
                    MyEQ = "LRFD 3rd: Mny Lamda < LamdaP Eq 5.1-1 pg 16.2-6"
                ElseIf lambda_p > lambda_p_limit And lambda_p <= lambda_r_limit Then
                    Cpipe = 0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP)
                    Mny = (Cpipe + 1) * MyS.Fy * MyS.Syy
                    MyEQ = "LRFD 3rd: Mny LamdaP < Lamda < LamdaR Eq 5.1-2 pg 16.2-6"
                ElseIf lambda_p > lambda_r_limit And lambda_p <= lambda_r Then
                    Mny = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                    MyEQ = "LRFD 3rd: Mny Lamda > LamdaR Eq 5.1-3 pg 16.2-7"
                End If

            End If
            ' The prefix is added for every section type, including types that matched no branch.
            MyEQ = "AASHTO 2000 Strength, No Provisions, Apply LRFD 3rd" + vbCrLf + MyEQ

            ' Same conversion as the X axis: resistance factor times kip-in, divided by 12.
            Return MyC.RbY * Mny / 12
        End Function


        ''' <summary>
        ''' Strength interaction. For compression below Pa it takes the larger of the amplified sum
        ''' and the plain sum P/Pa + M/Ma for both axes. At or above Pa, and for tension, it uses
        ''' the plain sum with |P|. Moments must be in kip-ft to match MaX and MaY.
        ''' </summary>
        Public Function Check_SteelBeam_AASHTO_2000_LRFD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double) As Double
            'Calculates the governing interaction check and returns the result
            'MyS (ByRef) is not modified
            Dim Pratio, FbxxFa, FbyyFa, FeX, FeY, CheckValue As Double

            'Euler buckling stresses
            FeX = MyS.E * Math.PI * Math.PI / Math.Pow(MyB.Kx * MyB.Lx * 12 / MyS.rX, 2)
            ' Euler stresses use full π²E/(KL/r)² with Lx and Ly in feet times 12; they amplify
            ' the bending ratios.
            FeY = MyS.E * Math.PI * Math.PI / Math.Pow(MyB.Ky * MyB.Ly * 12 / MyS.rY, 2)

            ' |P| is used so tension also produces a positive axial ratio.
            Pratio = Math.Abs(P / MyB.Pa)

            ' P exactly equal to Pa fails both tests and falls to the final Else, which gives the
            ' same plain sum.
            If P >= 0 And P < MyB.Pa Then
                Try
                    ' For example, P/(A·FeX) = 0.5 doubles the X bending ratio before CmX is
                    ' applied.
                    FbxxFa = Math.Abs(Mx) * MyB.CmX / (MyB.MaX * (1 - P / (MyS.A * FeX)))
                    FbyyFa = Math.Abs(Myy) * MyB.CmY / (MyB.MaY * (1 - P / (MyS.A * FeY)))
                Catch ex As Exception
                    FbxxFa = 1
                    FbyyFa = 1
                    MyEQ = "SECTION HAS FAILED"
                End Try
                ' MyEQ is set after the sum, so a message set in the Catch is replaced here.
                CheckValue = Pratio + FbxxFa + FbyyFa
                MyEQ = "AASHTO 2000, Strength: 10-155"
                ' Pratio is reused to hold the plain sum, which wins only when it exceeds the
                ' amplified one.
                Pratio = Pratio + Math.Abs(Mx) / MyB.MaX + Math.Abs(Myy) / MyB.MaY
                If Pratio > CheckValue Then
                    CheckValue = Pratio
                    MyEQ = "AASHTO 2000, Strength: 10-156"
                End If
            ElseIf P > MyB.Pa And P >= 0 Then
                CheckValue = Pratio + Math.Abs(Mx) / MyB.MaX + Math.Abs(Myy) / MyB.MaY
            Else
                CheckValue = Pratio + Math.Abs(Mx) / MyB.MaX + Math.Abs(Myy) / MyB.MaY
            End If

            Return CheckValue
        End Function

        ''' <summary>
        ''' Section modulus of a T made of one flange (width bf, thickness tf) and a web of height
        ''' Dc. The neutral-axis depth c is measured from the flange face. For bf = 10, tw = 0.5, tf
        ''' = 1 and Dc = 10: c ≈ 2.33, I ≈ 143 and the result ≈ 61.4.
        ''' </summary>
        Public Function AASHTO_Sxc(ByRef bf As Double, tw As Double, tf As Double, Dc As Double) As Double
            'Computes the section modulus Sxc of the compression side
            'given  bf, tw, tf, and Dc in inches
            Dim a, b, c, bw, Dt As Double

            ' bw is the flange overhang width outside the web, so the flange and web areas are not
            ' counted twice.
            bw = bf - tw
            Dt = Dc + tf
            bw = bf - tw

            'neutral axis location
            a = 2 * bw * tf + 2 * tw * Dt
            ' −b/a is the first moment of area about the flange face divided by the total area:
            ' (bw·tf² + tw·Dt²)/(2·(bw·tf + tw·Dt)).
            b = -bw * Math.Pow(tf, 2) - tw * Math.Pow(Dt, 2)
            c = (-b) / a

            ' Moment of inertia about the neutral axis from the cube terms above and below c,
            ' divided by c, which gives the modulus at the flange face.
            Return ((bf * Math.Pow(c, 3) - bw * Math.Pow(c - tf, 3)) / 3 + tw * Math.Pow(Dt - c, 3) / 3) / c

        End Function


    End Class

End Module
