' Sizes coastal design loads for a pile. The path runs from design wave height (Hdesign_ASCE7_22)
' to peak period (Tp_ASCE7_22) to wavelength, and from there to scour depth and wave force on a
' vertical pile. Beside this, the q_EQ_6_5x functions estimate overtopping discharge, and
' ShieldsParameterCalculator turns a stone size into a dimensionless grain size and reads a
' critical Shields value from tabulated damage curves. Tp_ASCE7_22 reads instance values, so
' Hdesign, and Tp for methods 2 and 3, must be set before it is called. Every parameter is passed
' ByRef, but no shown function assigns to one, so caller variables are never changed.
Partial Module MOD_WavePressures

    Partial Public Class WaveAnalysisSettings


        ''' <summary>
        ''' Use for low relative freeboard, where Rc/Hmo1 is clamped to 0.101..1.3499 before use.
        ''' Example: Rc=0.5, Hmo1=1, h=5, s_mo=0.04 gives rr1=0.5 and Hmo1/(h*s_mo)=5, so
        ''' Q=0.0115*5*exp(-1.1)=0.0191 before the SQRTgHmo3 and 1000 scaling. When MyXML is
        ''' Nothing, no report lines are written.
        ''' </summary>
        Public Function q_EQ_6_51(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef h As Double, ByRef s_mo As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim rr1 As Double
            Dim Q As Double
            rr1 = Rc / Hmo1
            rr1 = Math.Max(0.101, rr1)
            rr1 = Math.Min(1.3499, rr1)
            Q = 0.0115 * (Hmo1 / (h * s_mo)) * Math.Exp(-(2.2 * rr1))
            Q *= SQRTgHmo3(Hmo1, MyI) * 1000
            If MyXML IsNot Nothing Then
                Call MyXML.Add_FractionSimple("r", "r1", "R", "c", "H", "mo", Math.Round(rr1, 3), " but between 0.101 and 1.3499")
                Call MyXML.Add_SimpleEqual("q", "overtop", "0.0115 (Hmo/(h s_mo)) * Exp(-(2.2 rr1)) (g.acc hmo.meters^3)^0.5 *1000 = " & Math.Round(Q, 2), " liters per second, Eq. 6-51")
            End If
            Return Q
        End Function
        ''' <summary>
        ''' The high-freeboard partner of q_EQ_6_51: rr1 is only floored at 1.35, so together the
        ''' two cover the full range of Rc/Hmo1. Discharge now falls off as rr1^-3 instead of
        ''' exponentially. Example: rr1=2 and the same ratio of 5 give 0.02*sqrt(5)*0.125=0.0056
        ''' before scaling.
        ''' </summary>
        Public Function q_EQ_6_52(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef h As Double, ByRef s_mo As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim rr1 As Double
            Dim Q As Double
            rr1 = Rc / Hmo1
            rr1 = Math.Max(1.35, rr1)
            Q = 0.02 * (Hmo1 / (h * s_mo)) ^ 0.5 * (rr1) ^ -3
            Q *= SQRTgHmo3(Hmo1, MyI) * 1000
            If MyXML IsNot Nothing Then
                Call MyXML.Add_FractionSimple("r", "r1", "R", "c", "H", "mo", Math.Round(rr1, 3), " but not smaller than 1.35")
                Call MyXML.Add_SimpleEqual("q", "overtop", "0.02(Hmo/(h * s_mo))^0.5 (rr1^-3) (g.acc hmo.meters^3)^0.5 *1000 = " & Math.Round(Q, 2), " liters per second, Eq. 6-52")
            End If
            Return Q
        End Function
        ''' <summary>
        ''' Same form as Eq. 6-51, with an extra factor 1.3*sqrt(d/h) and coefficient 0.011, and
        ''' with rr1 only capped from above. For example, d=h/4 makes the factor 1.3*0.5=0.65.
        ''' </summary>
        Public Function q_EQ_6_53(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef s_mo As Double, ByRef d As Double, ByRef h As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim rr1 As Double
            Dim Q As Double
            rr1 = Rc / Hmo1
            rr1 = Math.Min(1.34999, rr1)
            Q = 1.3 * ((d / h) ^ 0.5) * 0.011 * ((Hmo1 / (h * s_mo)) ^ 0.5) * (Math.Exp(-2.2 * rr1))
            Q *= SQRTgHmo3(Hmo1, MyI) * 1000
            If MyXML IsNot Nothing Then
                Call MyXML.Add_FractionSimple("r", "r1", "R", "c", "H", "mo", Math.Round(rr1, 3), " but not greater than 1.35")
                Call MyXML.Add_SimpleEqual("q", "overtop", "1.3(df/h)^0.5 * 0.011(Hmo/(h s_mo))^0.5 Exp(-(2.2 rr1)) (g.acc hmo.meters^3)^0.5 *1000 = " & Math.Round(Q, 2), " liters per second, Eq. 6-53")
            End If
            Return Q
        End Function
        ''' <summary>
        ''' The high-freeboard partner of q_EQ_6_53, using the same sqrt(d/h) factor, coefficient
        ''' 0.014 and the rr1^-3 decay of Eq. 6-52.
        ''' </summary>
        Public Function q_EQ_6_54(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef s_mo As Double, ByRef d As Double, ByRef h As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim rr1 As Double
            Dim Q As Double
            rr1 = Rc / Hmo1
            rr1 = Math.Max(1.35, rr1)
            Q = 1.3 * ((d / h) ^ 0.5) * 0.014 * ((Hmo1 / (h * s_mo)) ^ 0.5) * ((rr1) ^ -3)
            Q *= SQRTgHmo3(Hmo1, MyI) * 1000
            If MyXML IsNot Nothing Then
                Call MyXML.Add_FractionSimple("r", "r1", "R", "c", "H", "mo", Math.Round(rr1, 3), " but not smaller than 1.35")
                Call MyXML.Add_SimpleEqual("q", "overtop", "1.3 (df/h)^0.5 * 0.014(Hmo/h s_mo))^0.5 *(rr1^-3) (g.acc hmo.meters^3)^0.5 *1000 = " & Math.Round(Q, 2), " liters per second, Eq. 6-54")
            End If
            Return Q
        End Function

        ''' <summary>
        ''' Plain container for berm geometry results; every field starts at zero or False until a
        ''' caller fills it.
        ''' </summary>
        Public Structure BermResult
            Public B_eff As Double
            Public B_rel As Double
            Public z_berm As Double
            Public z_rel As Double
            Public ForeshoreSlopePct As Double
            Public AlphaMain As Double
            Public HasBerm As Boolean
        End Structure
        ''' <summary>
        ''' The two members carry the values -1 and +1 rather than 0 and 1.
        ''' </summary>
        Public Enum WaveSide
            FromLeft = -1
            FromRight = 1
        End Enum


        ''' <summary>
        ''' Picks a coefficient by ASCE7_RISK_CATEGORY: categories 0 to 3 return fixed values, and
        ''' category 4 returns the instance field Cp.
        ''' </summary>
        Public Function ReturnCP_ASCE7() As Double
            Select Case ASCE7_RISK_CATEGORY
                Case 0
                    Return 1.6
                Case 1
                    Return 2.8
                Case 2
                    Return 3.2
                Case 3
                    Return 3.5
                Case 4
                    Return Cp
            End Select
        End Function
        ' Input:
        ' df             – water depth at the pile (value from 0.01 mudline, value from o0.1mudline, max breaking wave)
        ' Hs             — significant wave height (10y usually)
        ' ASCE_RISK_CATEGORY – 1 = II (vital), 2 = III (high risk), 3 = IV (special)
        ' Output: Hmax — maximum wave height for design
        Public Function Hdesign_ASCE7_22(ByRef df As Double, ByRef ASCE_METHOD As Integer, ByRef ASCE_RISK_CATEGORY As Integer, ControllingWaveFrom100YEAR As Boolean) As Double
            ' Method 0 is purely depth-limited (0.78*df). Every other method starts from 1.6*Hs,
            ' raises it by the risk factor only when the 100-year wave controls, then caps it at
            ' the breaking limit 0.78*df. Example: Hs=2, category 2 and flag True give
            ' 3.2*1.35=4.32; with df=5 the cap 3.9 is returned.
            Select Case ASCE_METHOD
                Case 0
                    Return 0.78 * df
                Case Else
                    ' === Method 1: FEMA P-646 simplified ===

                    ' Determine I from risk category
                    ' ASCE 7-22 Table 1.5-2: Risk Category II = Occupancy Category III;
                    '                        Risk Category III = Occupancy Category IV
                    Dim y As Double
                    Dim y1 As Double

                    Dim II As Double

                    y = 1.6 * Hs
                    y1 = 0.78 * df

                    If ControllingWaveFrom100YEAR Then
                        II = 1
                        Select Case ASCE_RISK_CATEGORY
                            Case 1
                                II = 1.3
                            Case 2
                                II = 1.35
                            Case 3
                                II = 1.4
                            ' Category 0, and any value not listed, leaves the factor at 1.
                            Case 0
                        End Select
                        y *= II
                    End If
                    y = Math.Min(y, y1)
                    Return y
            End Select
        End Function
        'https://pdf.sciencedirectassets.com/271614/1-s2.0-S089880560900622X/1-s2.0-S089880560900622Xmain.pdf
        Public Shared Function Tp_ASCE7_22_Equation539(ByRef MyI As ProjectInformation, ByRef Hdesign As Double) As Double
            ' UnitSystem values of 1 or less use g in ft/s², and higher values use m/s², so
            ' Hdesign must be in the matching length unit.
            Dim g As Double = 32.2
            If MyI.UnitSystem > 1 Then g = 9.81

            ' Example: Hdesign=3.9 m gives 12.1*sqrt(3.9/9.81)=7.63 s.
            Return 12.1 * Math.Sqrt(Hdesign / g)
        End Function
        Public Shared Function WaveLength_ASCE7_22(ByRef MyI As ProjectInformation, ByRef df As Double, ByRef Tp As Double) As Double
            Dim g As Double = 32.2
            If MyI.UnitSystem > 1 Then g = 9.81

            ' Explicit approximation to the dispersion relation: deep water tends to g*Tp²/2π, and
            ' shallow water shortens L. In VB, ^ binds tighter than unary minus, so the exponent
            ' is -(x^2.5). Example: Tp=7.63 s, df=5 m gives 90.9*0.558≈50.7 m.
            Return g * (Tp ^ 2) / (2 * Math.PI) * (1 - Math.Exp(-(2 * Math.PI / Tp * Math.Sqrt(df / g)) ^ (5 / 2))) ^ (2 / 5)
        End Function

        'https://pdf.sciencedirectassets.com/271614/1-s2.0-S089880560900622X/1-s2.0-S089880560900622Xmain.pdf
        Public Function Tp_ASCE7_22(ByRef MyI As ProjectInformation, ByRef ASCE_METHOD1 As Integer) As Double
            ' Methods 2 and 3 keep a period already stored in Tp. Any other method derives the
            ' period from the instance Hdesign, which must therefore be computed first.
            Select Case ASCE_METHOD1
                Case 2, 3
                    Return Tp
                Case Else
                    Return Tp_ASCE7_22_Equation539(MyI, Hdesign)
            End Select


        End Function


        Public Shared Function ScourDepth_ASCE722_NonBreakingWaves(ByRef Hdesign As Double, ByRef Df As Double, ByRef Lwaves As Double) As Double
            ' Define the components for better readability and potentially higher precision
            Dim term1 As Double = 0.25 * Hdesign
            ' term2 is the relative depth kd. Lwaves of zero divides by zero.
            Dim term2 As Double = (2 * Math.PI * (Df) / (Lwaves))

            ' ^ binds tighter than /, so this is term1/(sinh(kd)^1.35). Deep water makes sinh
            ' large and the scour small, and the result is never allowed to exceed Hdesign.
            Return Math.Min(term1 / sinh(term2) ^ 1.35, Hdesign)
        End Function
        Public Shared Function ScourDepthSinglePile_ASCE722(ByRef dPILE As Double, IsSquare As Double) As Double
            ' IsSquare is a Double, so any nonzero value takes the square-pile branch (1.4*dPILE),
            ' and zero gives 2*dPILE.
            If IsSquare Then
                Return 1.4 * dPILE
            End If
            Return 2 * dPILE
        End Function
        ''' <summary>
        ''' Force = 0.5*C*gWater*ConvG*Hdesign²*Dpile, with C=0.7 for round piles and 2.25 for
        ''' rectangular ones. For a round pile this is 0.35*gWater*ConvG*H²*D.
        ''' </summary>
        Public Shared Function FwaveVerticalPile_ASCE7_NonBreaking(ByRef MyI As ProjectInformation, ByRef gWater As Double, ByRef Hdesign As Double, ByRef Dpile As Double, IsRect As Boolean) As Double
            Dim vars(1) As Double
            vars(0) = 0.5
            vars(1) = 0.7
            If IsRect Then
                vars(1) = 2.25
            End If
            Return vars(0) * vars(1) * gWater * MyI.ConvG * (Hdesign ^ 2) * Dpile
        End Function
        ''' <summary>
        ''' Same formula as the non-breaking case, but a round pile uses C=1.75, two and a half
        ''' times the non-breaking value. Rectangular piles keep 2.25 in both cases.
        ''' </summary>
        Public Shared Function FwaveVerticalPile_ASCE7_Breaking(ByRef MyI As ProjectInformation, ByRef gWater As Double, ByRef Hdesign As Double, ByRef Dpile As Double, IsRect As Boolean) As Double
            Dim vars(1) As Double
            vars(0) = 0.5
            vars(1) = 1.75
            If IsRect Then
                vars(1) = 2.25
            End If
            Return vars(0) * vars(1) * gWater * MyI.ConvG * (Hdesign ^ 2) * Dpile
        End Function
    End Class
    ''' <summary>
    ''' Defaults are mf=1 and kd=4, with all other numbers at zero and PT unset until filled.
    ''' </summary>
    Public Class HydraulicDamageResults
        Public Nstab As Double = 0
        Public Nstab_NotAdjusted As Double = 0
        Public mf As Double = 1
        Public kd As Double = 4
        Public alpha_sur As Double = 0
        Public PT As MODgraphs.Dpoint = Nothing
        Public Dn50 As Double = 0
        Public nPOR As Double = 0
    End Class
    ''' <summary>
    ''' One line of results, held as an ordered list of points; the list is created empty with each
    ''' instance.
    ''' </summary>
    Public Class HydraulicDamageResultLine
        Public PT As New List(Of HydraulicDamageResults)
    End Class
    Partial Public Class ShieldsParameterCalculator

        ''' <summary>
        ''' One tabulated pair: dimensionless grain size D* and the Shields value Psi at that size.
        ''' </summary>
        Private Structure ShieldsPoint
            Public Dstar As Double
            Public Psi As Double

            Public Sub New(d As Double, p As Double)
                Dstar = d
                Psi = p
            End Sub
        End Structure

        ''' <summary>
        ''' Seven damage curves, keyed 1..7, each with ten points in ascending D* from 1 to 200. At
        ''' every tabulated D*, Psi grows with the category, and each curve has its minimum at
        ''' D*=10. GetShieldsParameter relies on the ascending order to find brackets.
        ''' </summary>
        Private Shared ReadOnly DamageCurves As New Dictionary(Of Integer, List(Of ShieldsPoint)) From {
            {1, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.048),
                New ShieldsPoint(2.0, 0.042),
                New ShieldsPoint(4.0, 0.038),
                New ShieldsPoint(6.0, 0.036),
                New ShieldsPoint(10.0, 0.034),
                New ShieldsPoint(20.0, 0.035),
                New ShieldsPoint(40.0, 0.037),
                New ShieldsPoint(60.0, 0.038),
                New ShieldsPoint(100.0, 0.04),
                New ShieldsPoint(200.0, 0.044)
            }},
            {2, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.056),
                New ShieldsPoint(2.0, 0.048),
                New ShieldsPoint(4.0, 0.042),
                New ShieldsPoint(6.0, 0.039),
                New ShieldsPoint(10.0, 0.036),
                New ShieldsPoint(20.0, 0.037),
                New ShieldsPoint(40.0, 0.04),
                New ShieldsPoint(60.0, 0.042),
                New ShieldsPoint(100.0, 0.045),
                New ShieldsPoint(200.0, 0.05)
            }},
            {3, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.064),
                New ShieldsPoint(2.0, 0.054),
                New ShieldsPoint(4.0, 0.046),
                New ShieldsPoint(6.0, 0.042),
                New ShieldsPoint(10.0, 0.038),
                New ShieldsPoint(20.0, 0.04),
                New ShieldsPoint(40.0, 0.043),
                New ShieldsPoint(60.0, 0.046),
                New ShieldsPoint(100.0, 0.05),
                New ShieldsPoint(200.0, 0.056)
            }},
            {4, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.072),
                New ShieldsPoint(2.0, 0.06),
                New ShieldsPoint(4.0, 0.05),
                New ShieldsPoint(6.0, 0.045),
                New ShieldsPoint(10.0, 0.041),
                New ShieldsPoint(20.0, 0.042),
                New ShieldsPoint(40.0, 0.046),
                New ShieldsPoint(60.0, 0.049),
                New ShieldsPoint(100.0, 0.054),
                New ShieldsPoint(200.0, 0.061)
            }},
            {5, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.081),
                New ShieldsPoint(2.0, 0.066),
                New ShieldsPoint(4.0, 0.055),
                New ShieldsPoint(6.0, 0.049),
                New ShieldsPoint(10.0, 0.044),
                New ShieldsPoint(20.0, 0.045),
                New ShieldsPoint(40.0, 0.049),
                New ShieldsPoint(60.0, 0.053),
                New ShieldsPoint(100.0, 0.058),
                New ShieldsPoint(200.0, 0.066)
            }},
            {6, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.091),
                New ShieldsPoint(2.0, 0.073),
                New ShieldsPoint(4.0, 0.06),
                New ShieldsPoint(6.0, 0.053),
                New ShieldsPoint(10.0, 0.047),
                New ShieldsPoint(20.0, 0.048),
                New ShieldsPoint(40.0, 0.053),
                New ShieldsPoint(60.0, 0.057),
                New ShieldsPoint(100.0, 0.063),
                New ShieldsPoint(200.0, 0.072)
            }},
            {7, New List(Of ShieldsPoint) From {
                New ShieldsPoint(1.0, 0.102),
                New ShieldsPoint(2.0, 0.081),
                New ShieldsPoint(4.0, 0.066),
                New ShieldsPoint(6.0, 0.058),
                New ShieldsPoint(10.0, 0.051),
                New ShieldsPoint(20.0, 0.052),
                New ShieldsPoint(40.0, 0.057),
                New ShieldsPoint(60.0, 0.062),
                New ShieldsPoint(100.0, 0.069),
                New ShieldsPoint(200.0, 0.079)
            }}
        }

        ''' <summary>
        ''' Both inputs are validated up front, so an out-of-range category or a nonpositive D*
        ''' throws instead of returning a value.
        ''' </summary>
        Public Shared Function GetShieldsParameter(Dstar As Double, damageCategory As Integer) As Double
            If damageCategory < 1 OrElse damageCategory > 7 Then
                Throw New ArgumentException("Damage category must be between 1 and 7", NameOf(damageCategory))
            End If
            If Dstar <= 0 Then
                Throw New ArgumentException("D* must be positive", NameOf(Dstar))
            End If

            Dim curve As List(Of ShieldsPoint) = DamageCurves(damageCategory)

            ' Values within 1e-4 of a table point return that point's Psi directly, with no
            ' interpolation.
            For Each p In curve
                If Math.Abs(p.Dstar - Dstar) < 0.0001 Then
                    Return p.Psi
                End If
            Next

            Dim lowerPoint As ShieldsPoint = Nothing
            Dim upperPoint As ShieldsPoint = Nothing
            Dim found As Boolean = False

            ' Finds the first pair of neighbours that brackets D*; the bounds are inclusive, so a
            ' value on a point is still caught.
            For i As Integer = 0 To curve.Count - 2
                If curve(i).Dstar <= Dstar AndAlso curve(i + 1).Dstar >= Dstar Then
                    lowerPoint = curve(i)
                    upperPoint = curve(i + 1)
                    found = True
                    Exit For
                End If
            Next

            ' Outside 1..200 the end segment is extended (extrapolated). Example: D*=0.5 on curve
            ' 1 uses the points at 1 and 2, giving 0.048*(0.042/0.048)^-1≈0.0549.
            If Not found Then
                If Dstar < curve(0).Dstar Then
                    lowerPoint = curve(0)
                    upperPoint = curve(1)
                Else
                    lowerPoint = curve(curve.Count - 2)
                    upperPoint = curve(curve.Count - 1)
                End If
            End If

            Dim logDstar As Double = Math.Log10(Dstar)
            Dim logLowerD As Double = Math.Log10(lowerPoint.Dstar)
            Dim logUpperD As Double = Math.Log10(upperPoint.Dstar)
            Dim logLowerPsi As Double = Math.Log10(lowerPoint.Psi)
            Dim logUpperPsi As Double = Math.Log10(upperPoint.Psi)

            ' Linear in log-log space, which is a power law between the two points. Example: D*=3
            ' on curve 1 lies between 2 (0.042) and 4 (0.038), with fraction 0.585, giving
            ' Psi≈0.0396.
            Dim logPsi As Double = logLowerPsi + (logUpperPsi - logLowerPsi) * (logDstar - logLowerD) / (logUpperD - logLowerD)

            Return 10 ^ logPsi
        End Function

        ''' <summary>
        ''' Texts match the seven keys of DamageCurves. Other values return "Unknown" instead of
        ''' throwing, unlike GetShieldsParameter.
        ''' </summary>
        Public Shared Function GetDamageCategoryDescription(damageCategory As Integer) As String
            Select Case damageCategory
                Case 1 : Return "Occasional particle movement at some locations"
                Case 2 : Return "Frequent particle movement at some locations"
                Case 3 : Return "Frequent particle movement at many locations"
                Case 4 : Return "Frequent particle movement at nearly all locations"
                Case 5 : Return "Frequent particle movement at all locations"
                Case 6 : Return "Permanent particle movement at all locations"
                Case 7 : Return "General transport (initiation of ripples)"
                Case Else : Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' The defaults assume SI units, with nu being water's kinematic viscosity in m²/s, so Dn50
        ''' must be in metres. Example: Dn50=0.001 and Delta=1.65 give (1.6187e13)^(1/3)≈25300, so
        ''' D*≈25.3, which falls between the 20 and 40 points of the curves.
        ''' </summary>
        Public Shared Function CalculateDstar(Dn50 As Double, Delta As Double, Optional g As Double = 9.81, Optional nu As Double = 0.000001) As Double
            Return Dn50 * ((Delta * g / (nu * nu)) ^ (1 / 3))
        End Function

        ''' <summary>
        ''' The submerged unit-weight difference already contains g, so no separate g appears. Equal
        ''' gammaAPPARENT and gammaW divide by zero.
        ''' </summary>
        Public Shared Function ShieldsShearStressParameter_PSI(ByRef gammaAPPARENT As Double, ByRef gammaW As Double, ByRef D As Double, ByRef t As Double) As Double
            '        The Shields parameter is given by
            '$$
            'ψ = τ / (Δ ρ g D)
            '    = u^2_* / (Δ g D)
            '$$
            '    where
            '$Δ = ρs / ρw − 1$ is the submerged relative density of the sediment,
            'where $ρs$ is the density of the sediment particles and $ρw$ is the density of water;
            '$Δ ρ g D$ is the submerged weight per unit area of the bed surface particles;
            '$u_*$ is the wall shear velocity
            '(denoted by some authors as$u_{*_{′}}$, $u_*$being reserved for the total drag) related to the bed shear stress τ by the relationship
            '$$
            '    u_* = \sqrt{\tau / \rho}
            '$$     
            Return t / (D * (gammaAPPARENT - gammaW))
        End Function

        ''' <summary>
        ''' Critical value from a velocity with no g or Chezy factor, so uCrit must already be
        ''' scaled to fit Boyant_densityStones*Dstones.
        ''' </summary>
        Public Shared Function ShieldsParameter_PSIcritical(ByVal uCrit As Double, ByRef Boyant_densityStones As Double, ByVal Dstones As Double) As Double
            Return (uCrit ^ 2) / (Boyant_densityStones * Dstones)
        End Function

        ''' <summary>
        ''' Converts a depth-mean velocity to shear velocity through u*² = g*u²/C², which gives
        ''' g*u²/(C²*Delta*D).
        ''' </summary>
        Public Shared Function ShieldsParameter_PSIcritical_Chezy(ByVal uCrit As Double, ByRef Boyant_densityStones As Double, ByVal Dstones As Double, ByRef g As Double, ByRef Cchezy As Double) As Double
            Return (uCrit ^ 2) / ((Cchezy ^ 2) * Boyant_densityStones * Dstones / g)
        End Function

    End Class


End Module
