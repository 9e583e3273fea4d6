Partial Module MOD_SlopeActivePassive
    Partial Public Class ActivePassivePressureCalculator
#Region "STANDARD GLE SLOPE PROFILE"


#Region "SLOPE STABILITY - DISCRETE STRENGTH PROFILES"
#Region "KA"

        ' ================================================================================================
        ' CALCULATE ACTIVE SLOPE PRESSURE FOR 1 LAYER
        '
        '
        ' DR_SIDE = -1 IF DOWNHILL IS RHS ELSE IS +1
        ' ================================================================================================
        Public Shared Function SeismicSoilPressureWedgeDiscreteStrengthProf(ByRef o As StrengthAnisotropyLayer, ByRef DR_SIDE As Integer, ByRef UseUndrained As Boolean, ByRef deltaDEG As Double, ByRef deltaP As Double, ByRef deltaType As Integer, ByRef aSUR As Double, ByRef svt As Double, ByRef u As Double, ByRef adhFACTOR As Double, ByRef mc As Double, ByRef mSU As Double, ByRef mtanFR As Double, ByRef MyI As ProjectInformation, ByRef ax As Double, ByRef ay As Double) As Double
            Dim P As Double = 0.0
            Dim TH1 As Double = RAD(o.AngleMin)
            Dim TH2 As Double = RAD(o.AngleMax)
            Dim THM As Double = 0.5 * (TH1 + TH2)
            Dim GO As Boolean = False
            ' The layer applies only if its mid-angle points downhill. For DR_SIDE <= 0 that means
            ' the fourth quadrant (cos > 0, sin < 0); otherwise it means the third quadrant (cos <
            ' 0, sin < 0).
            If DR_SIDE <= 0 Then
                If Math.Sin(THM) < 0.0 And Math.Cos(THM) > 0.0 Then
                    GO = True
                ElseIf o.AppliesToPlus180 Then
                    THM += Math.PI
                    If Math.Sin(THM) < 0.0 And Math.Cos(THM) > 0.0 Then
                        GO = True
                        TH1 += Math.PI
                        TH2 += Math.PI
                    End If
                End If
            Else
                If Math.Sin(THM) < 0.0 And Math.Cos(THM) < 0.0 Then
                    GO = True
                ElseIf o.AppliesToPlus180 Then
                    THM += Math.PI
                    If Math.Sin(THM) < 0.0 And Math.Cos(THM) < 0.0 Then
                        GO = True
                        TH1 += Math.PI
                        TH2 += Math.PI
                    End If
                End If
            End If
            ' A layer that does not apply returns -1.0, not 0, so callers can tell it apart from a
            ' zero pressure.
            If Not (GO) Then Return (-1.0)

            Dim FR As Double = RAD(o.FR)
            Dim c As Double = o.c * MyI.ConvC
            If UseUndrained Then
                FR = 0.0
                ' mSU and mc must be non-zero. A zero divides to an infinite cohesion.
                c = o.Su * MyI.ConvC / mSU
            Else
                c /= mc
                ' Friction is only reduced when mtanFR exceeds 1, and the factor works on tan(FR).
                ' For example, FR = 30 deg with mtanFR = 1.25 gives atan(0.577 / 1.25), about 24.8
                ' deg.
                If mtanFR > 1.0 Then
                    FR = Math.Atan(Math.Tan(FR) / mtanFR)
                End If
            End If


            Dim DI As Double
            Dim DeltaTH As Double = 0.0
            ' This must come after the strength reduction, because case 1 scales the
            ' already-reduced FR. Any other deltaType leaves zero wall friction.
            If deltaType > 0 Then
                Select Case deltaType
                    Case 1
                        DeltaTH = FR * deltaP
                    Case 2
                        DeltaTH = RAD(deltaDEG)
                End Select
            End If

            If DR_SIDE <= 0 Then
                Dim I_START As Double = Math.Min(TH1, TH2)
                Dim I_END As Double = Math.Max(TH1, TH2)

                ' The loop steps by 0.01 rad across the range. The active result is the
                ' largest pressure over these sampled plane angles.
                For I As Double = I_START To I_END Step 0.01
                    ' Planes must dip downhill by more than sin = 0.05, about 2.9 degrees.
                    ' Near-horizontal planes are skipped, which also keeps Cos(I) away from zero
                    ' in the division below.
                    If Math.Cos(I) > 0.0 And Math.Sin(I) < -0.05 Then
                        ' DI is the plane inclination magnitude in 0 to pi/2. For example, I =
                        ' -0.5 rad gives DI = 0.5 rad, whichever side is downhill.
                        DI = Math.Atan(Math.Abs(Math.Sin(I) / Math.Cos(I)))
                        ' aSUR is passed with IsRAD = True, so it must already be in radians.
                        P = Math.Max(SeismicActiveSoilPressureWedge(FR, DeltaTH, aSUR, DI, c, svt, u, ax, ay, adhFACTOR, True, 0, True), P)
                    End If
                Next
            Else
                Dim I_START As Double = Math.Min(TH1, TH2)
                Dim I_END As Double = Math.Max(TH1, TH2)

                For I As Double = I_START To I_END Step 0.01
                    If Math.Cos(I) < 0.0 And Math.Sin(I) < -0.05 Then
                        DI = Math.Atan(Math.Abs(Math.Sin(I) / Math.Cos(I)))
                        P = Math.Max(SeismicActiveSoilPressureWedge(FR, DeltaTH, aSUR, DI, c, svt, u, ax, ay, adhFACTOR, True, 0, True), P)
                    End If
                Next
            End If
            Return (P)
        End Function

        ''' <summary>
        ''' CALCULATE STRESSES IN SOILS ACCORDING TO WEDGE THEORY FOR THE ACTIVE CONDITION
        ''' (Coulomb failure planes) - Rupture angles applying to Terzaghi/General Limit Equilibrium Method
        ''' (GLE or “method of slices with shear resistance”). Sloping ground and sloping strata.
        ''' </summary>
        ''' <param name="phi">angle of internal friction of the soil</param>
        ''' <param name="delta">friction angle developed at the interface between the wall and the fill</param>
        ''' <param name="beta">fill inclination, positive counterclockwise with respect to the horizontal</param>
        ''' <param name="theta">wall inclination, positive clockwise with respect to the vertical</param>
        ''' <param name="c">cohesion in the soil layer in effective or total stress analysis. It must be consistent with the effective stress ( or total stress if used)</param>
        ''' <returns></returns>
        Public Shared Function SeismicActiveSoilPressureWedge(phi As Double, delta As Double, beta As Double, theta As Double, c As Double, svt As Double, u As Double, ax As Double, ay As Double, ByRef adhFactor As Double, IsRAD As Boolean, Optional alpha As Double = 0.0, Optional ToHorizontal As Boolean = True) As Double
            Dim phiRad As Double = ToRadians(phi, IsRAD)
            Dim deltaRad As Double = ToRadians(delta, IsRAD)
            Dim betaRad As Double = ToRadians(beta, IsRAD)
            Dim thetaRad As Double = ToRadians(theta, IsRAD)
            Dim alphaRad As Double = ToRadians(alpha, IsRAD)

            Dim sigmaV As Double = svt - u
            Dim KaSeismic As Double = Math.Max(CalculateSeismicCoulombCoefficient(phiRad, deltaRad, betaRad, alphaRad, thetaRad, ax, ay), 0)
            ' psi is the tilt of the seismic resultant. ax = 0.2 and ay = 0 give atan(0.2), about
            ' 0.197 rad (11.3 deg). ay = 1 divides by zero.
            Dim psi As Double = Math.Atan(ax / (1 - ay))

            Dim pressure As Double = Math.Max(sigmaV * KaSeismic * (1 - ay), 0)
            Dim adhesion As Double = c * adhFactor
            ' lambda is 0.8 with no horizontal acceleration, 0.74 at ax = 0.2, and never below
            ' 0.5.
            Dim lambda As Double = Math.Max(0.8 - 0.3 * ax, 0.5)
            Dim sigmaC As Double = 2 * c * Math.Sqrt(KaSeismic) * lambda
            ' Cohesion and adhesion can lower the pressure only to zero, never into tension.
            Dim behindWall As Double = Math.Max(pressure - sigmaC - adhesion, 0)

            ' Resolve direction for total force
            Dim angle As Double = deltaRad + psi
            If ToHorizontal Then
                ' Only the horizontal part is kept. For example, delta = 20 deg, psi = 11.3 deg
                ' and alpha = 0 give a factor of cos(31.3 deg), about 0.854.
                behindWall *= Math.Abs(Math.Cos(angle - alphaRad))
            End If

            ' Final result
            Return behindWall
        End Function


        Public Shared Function CalculateSeismicCoulombCoefficient(phiRad As Double, deltaRad As Double, betaRad As Double, alphaRad As Double, thetaRad As Double, ax As Double, ay As Double) As Double
            Dim psi As Double = Math.Atan(ax / (1 - ay))                    ' inclinazione risultante del sisma
            Dim nu As Double = thetaRad + psi / 2.0                      ' metà dell'angolo risultante
            Dim num As Double = Math.Sin(nu) * Math.Sin(nu) * (1.0 - ay)            ' numeratore
            Dim ftAx As Double = ax / (1.0 - ay)
            Dim den1 As Double = Math.Sin(nu - phiRad) * (1 + ftAx)
            Dim den2 As Double = Math.Sin(nu - deltaRad - alphaRad)
            Dim den3 As Double = Math.Sin(nu + betaRad)
            Dim den As Double = den1 * den2 / (num * den3)    ' denominatore

            Dim ftAxCorr As Double = 1.0 + 1.5 * ax
            ftAxCorr = 1.0
            Return den * ftAxCorr
        End Function
        Private Shared Function CalculateCoulombCoefficientKp(phiRad As Double, deltaRad As Double, betaRad As Double, alphaRad As Double, thetaRad As Double) As Double
            Dim DEN As Double = Math.Sin(thetaRad) * Math.Sin(thetaRad)
            Dim Num1 As Double = Math.Sin(thetaRad + phiRad)
            Dim Num2 As Double = Math.Sin(thetaRad + deltaRad - alphaRad)
            Dim Num3 As Double = Math.Sin(thetaRad - betaRad)
            Return Num1 * Num2 / (DEN * Num3)
        End Function
        ''' <summary>
        ''' With isRAD True the value is returned unchanged, so callers passing radians must set it.
        ''' </summary>
        Private Shared Function ToRadians(degrees As Double, isRAD As Boolean) As Double
            If isRAD Then
                Return degrees
            Else
                Return (degrees * Math.PI) / 180.0
            End If
        End Function

#End Region

#Region "KP"


        ' ================================================================================================
        ' CALCULATE PASSIVE PRESSURE FOR A PROFILE
        '
        ' RS_SIDE = -1 IF DOWNHILL IS RHS ELSE IS +1
        ' ================================================================================================
        Public Shared Function PassiveSoilPressureWedgeDiscreteStrengthProfs(ByRef L As List(Of StrengthAnisotropyLayer), ByRef RS_SIDE As Integer, ByRef delta As Double, ByRef deltaP As Double, ByRef deltaType As Integer, ByRef aSUR As Double, ByRef svt As Double, ByRef u As Double, ByRef adhFACTOR As Double, ByRef UseUndrained As Boolean, ByRef mc As Double, ByRef mSU As Double, ByRef mtanFR As Double, ByRef MyI As ProjectInformation) As Double
            ' An empty list, or one where no layer applies, returns this 1.0E+11 value unchanged.
            Dim PK As Double = 1.0E+11

            For Each o As StrengthAnisotropyLayer In L
                Dim px As Double = PassiveSoilPressureWedgeDiscreteStrengthProf(o, RS_SIDE, UseUndrained, delta, deltaP, deltaType, aSUR, svt, u, adhFACTOR, mc, mSU, mtanFR, MyI)
                ' Layers returning -1 are ignored. The governing passive pressure is the smallest
                ' over the layers that apply.
                If px >= 0 Then
                    PK = Math.Min(px, PK)
                End If
            Next
            Return (PK)

        End Function

        ' ================================================================================================
        ' CALCULATE PASSIVE PRESSURE FOR 1 LAYER
        '
        ' RS_SIDE = -1 IF DOWNHILL IS RHS ELSE IS +1
        ' ================================================================================================
        Public Shared Function PassiveSoilPressureWedgeDiscreteStrengthProf(ByRef o As StrengthAnisotropyLayer, ByRef RS_SIDE As Integer, ByRef UseUndrained As Boolean, ByRef deltaDEG As Double, ByRef deltaP As Double, ByRef deltaType As Integer, ByRef aSUR As Double, ByRef svt As Double, ByRef u As Double, ByRef adhFACTOR As Double, ByRef mc As Double, ByRef mSU As Double, ByRef mtanFR As Double, ByRef MyI As ProjectInformation) As Double
            ' An applicable layer whose sampled angles all fail the downhill test returns -1,
            ' like a layer that does not apply.
            Dim PK As Double = -1.0

            Dim TH1 As Double = RAD(o.AngleMin)
            Dim TH2 As Double = RAD(o.AngleMax)
            Dim THM As Double = 0.5 * (TH1 + TH2)

            Dim GO As Boolean = False
            ' This uses the same quadrant test and 180-degree retry as the active case, so active
            ' and passive accept the same layers.
            If RS_SIDE <= 0 Then 'LHS IS RISING WITH X
                If Math.Sin(THM) < 0.0 And Math.Cos(THM) > 0.0 Then
                    GO = True
                ElseIf o.AppliesToPlus180 Then
                    THM += Math.PI
                    If Math.Sin(THM) < 0.0 And Math.Cos(THM) > 0.0 Then
                        GO = True
                        TH1 += Math.PI
                        TH2 += Math.PI
                    End If
                End If
            Else
                If Math.Sin(THM) < 0.0 And Math.Cos(THM) < 0.0 Then
                    GO = True
                ElseIf o.AppliesToPlus180 Then
                    THM += Math.PI
                    If Math.Sin(THM) < 0.0 And Math.Cos(THM) < 0.0 Then
                        GO = True
                        TH1 += Math.PI
                        TH2 += Math.PI
                    End If
                End If
            End If
            If Not (GO) Then Return (-1.0)

            Dim FR As Double = RAD(o.FR)
            Dim c As Double = o.c * MyI.ConvC
            If UseUndrained Then
                FR = 0.0
                c = o.Su * MyI.ConvC / mSU
            Else
                c /= mc
                If mtanFR > 1.0 Then
                    FR = Math.Atan(Math.Tan(FR) / mtanFR)
                End If
            End If


            Dim DI As Double
            Dim DeltaTH As Double = 0.0
            If deltaType > 0 Then
                Select Case deltaType
                    Case 1
                        DeltaTH = FR * deltaP
                    Case 2
                        DeltaTH = RAD(deltaDEG)
                End Select
            End If

            If RS_SIDE <= 0 Then  'LHS IS RISING WITH X
                Dim I_START As Double = Math.Min(TH1, TH2)
                Dim I_END As Double = Math.Max(TH1, TH2)

                For I As Double = I_START To I_END Step 0.01
                    ' Within one layer the smallest passive pressure over the sampled angles is
                    ' kept. Across layers the smallest is kept.
                    If Math.Cos(I) > 0.0 And Math.Sin(I) < -0.05 Then
                        DI = Math.Atan(Math.Abs(Math.Sin(I) / Math.Cos(I)))
                        Dim PW As Double = PassiveSoilPressureWedge(FR, DeltaTH, aSUR, DI, c, svt, u, adhFACTOR, True, 0, True)
                        PK = If(PK < 0.0, PW, Math.Min(PW, PK))
                    End If
                Next
            Else
                Dim I_START As Double = Math.Min(TH1, TH2)
                Dim I_END As Double = Math.Max(TH1, TH2)

                For I As Double = I_START To I_END Step 0.01
                    If Math.Cos(I) < 0.0 And Math.Sin(I) < -0.05 Then
                        DI = Math.Atan(Math.Abs(Math.Sin(I) / Math.Cos(I)))
                        Dim PW As Double = PassiveSoilPressureWedge(FR, DeltaTH, aSUR, DI, c, svt, u, adhFACTOR, True, 0, True)
                        PK = If(PK < 0.0, PW, Math.Min(PW, PK))
                    End If
                Next
            End If
            Return (PK)
        End Function

        ' ================================================================================================
        ' CALCULATE STRESSES IN SOILS ACCORDING TO WEDGE THEORY FOR THE PASSIVE CONDITION
        ' IN GENERAL SLOPING STRATA OR GROUND (ONLY)
        '
        '
        ' phi = Angle of internal friction of the soil
        ' delta= Friction angle expressed between the wall and the fill The delta angle  is negative when the wall moves  upwards, positive when it moves downwards.
        ' beta = Inclination of the fill, positive  counterclockwise with respect to the horizontal.
        ' theta = Wall inclination that is positive, clockwise with respect to the vertical
        ' c = cohesion, in effective  or total stress. It must be consistent  with the effective  stress ( or total stress if used)
        ' ~~~~~~~'
        ' Coulomb (1776) Kp for inclined walls in sloping ground
        '
        ' ================================================================================================
        Public Shared Function PassiveSoilPressureWedge(phi As Double, delta As Double, beta As Double, theta As Double, c As Double, svt As Double, u As Double, ByRef adhFactor As Double, IsRAD As Boolean, Optional alpha As Double = 0, Optional ToHorizontal As Boolean = True) As Double
            Dim phiRad As Double = ToRadians(phi, IsRAD)
            Dim deltaRad As Double = ToRadians(delta, IsRAD)
            Dim betaRad As Double = ToRadians(beta, IsRAD)
            Dim thetaRad As Double = ToRadians(theta, IsRAD)
            Dim alphaRad As Double = ToRadians(alpha, IsRAD)

            Dim SIGMAv As Double = svt - u
            ' Num3 is zero when theta equals beta, so the plane inclination must differ from the
            ' ground slope.
            Dim KP As Double = Math.Max(CalculateCoulombCoefficientKp(phiRad, deltaRad, betaRad, alphaRad, thetaRad), 0)

            Dim PASSIVEONLYEXT As Double = Math.Max(SIGMAv * KP, 0)
            Dim Adhesion As Double = c * adhFactor
            Dim SIGMAC As Double = 2 * c * Math.Sqrt(KP)
            ' Cohesion and adhesion add to passive resistance, unlike the active case where they
            ' subtract.
            Dim PASSIVEWITHADHESIONANDC As Double = Math.Max(PASSIVEONLYEXT + SIGMAC + Adhesion, 0)

            ' Horizontal component with direction
            Dim angle As Double = deltaRad
            ' The passive resultant is tilted by delta alone, with no seismic angle.
            If ToHorizontal Then
                PASSIVEWITHADHESIONANDC *= Math.Abs(Math.Cos(angle - alphaRad))
            End If

            Return PASSIVEWITHADHESIONANDC

        End Function
#End Region

#End Region

#End Region


    End Class
#Region "STANDARD GLE SLOPE PROFILE"

    Public Structure Ratios2D3Darching
        Public IsCalculated As Boolean
        Public RATI() As Double
        Public RATJ() As Double
        Public EL() As Double
    End Structure

#End Region


End Module
