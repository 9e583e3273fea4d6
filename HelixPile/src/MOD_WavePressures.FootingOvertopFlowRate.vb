Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting

Partial Module MOD_WavePressures

    Partial Public Class WaveAnalysisSettings



#Region "Properties"


#End Region

#Region "Goda's 1974 Methods"

        '       Goda (1974) Pressure Coefficients for Sloping Walls:
        '
        '
        '       Each of the compoenets of Goda's equations multiplied the pressure coeffecient only when exposed to the 
        '       hydrostatic static conditions at the mudline are present. If the mudline is above the design water surface, one needs to
        '       recalculate the apropriate pressure coefficient as follows:
        '
        '       constants:
        '
        '       WaterGammaPRIME= gamma_w -gamma  (or rho_w-rho)
        '
        '       calculations:
        '
        '       hmo', Hd', hc',hb' and eta'* are calculated by initially changing 
        '       'd' to 'd+Sd' and in all calculations use the effective simplified hydrostatic pressure: 
        '       
        '       
        '       General Equations:
        '
        '       p.u1 = ( lamda1 + lamda2 ) * alpha1 * alpha2 * alpha3 * WaterGammaPRIME (d.des + hc)
        '               (1)
        '       p.u2 = lamda3 * alpha3 * WaterGammaPRIME (d.des + hc) x 1/cos(BETAblock)
        '               (2)
        '       p.u3 = 0.5 *(1 + cos(betablock)) * (lamda1 *alpha1 + lamda4* alpha3) * WaterGammaPRIME (d.des + hc)
        '               (3)
        '       Components of Goda's Equations:
        '
        '      
        '       (general)                       (submerged)                           (submerged-overtopping no uplift)
        '       alpha1 = 0.6 + 0.5*  ((4*PI*d.des/Lwave)/sinH(4*PI*d.des/Lwave))^2 (alpha1-SUB)                           (alpha1)
        '       alpha2 = min(1, (y.desb-d.des)/(3*hb'))* (Hb/(h.des+d.des)) (alpha2-SUB)x                                  (alpha2)
        '       alpha3 = 1-hc'/(Hmo) *(1-1/cosh(2*Pi*d.des/Lwave)) (alpha3-SUB)                                            (alpha3-OT-NUP)
        '       lamda1 = 0.7*{1-exp(-h.water.far/Lwave)} (alpha3-SUB)                                                      (alpha3-OT-NUP)
        '
        '       note: lamda2 is calculated partlialy with general/submerged equations second part, see GOD74calc
        '      
        '       hwater.far = hc'/alpha2 (general)                                                                          (overtopping cases not submerged)
        '       hwater.far = min (hc/alpha2) only if "d+Sd"  greater than eta*                                             (overtopping cases not submerged)
        '
        '       NOTE: lamda3 is always 1 because there it accounts for existing structure on rubble berm, 1.3H applied needs to be treated using other
        '       means. (see SBPlateReviewEDITED.doc for proper use of 1.3H.)
        '
        '       Uplift Pressures:
        '
        '       hc' = MIN(Hmo,hc)                                                                                          (overtopping not submerged cases)
        '       hc' = MIN(Hmo, Hc- (depth above berm herizontal)+Sd)
        '
        '       alpha3=1                                                                                                    OVERTOPPING and SUBMERGED
        '       lamda4 = 0.2*lamda1

#Region "Takahashi Method"

        ''' <summary>
        ''' note: for this funciton Hdes corresponds to the entire depth of water instead of just the offshore depth.
        ''' Even though Takahashi is usually designed to be used in cases of large tidal reductions resulting in
        ''' 'double' events as with river floods coming from land.
        ''' </summary>
        ''' <param name="Hdes"></param>
        ''' <param name="hwaterFar"></param>
        ''' <returns></returns>
        Public Function RoubleMount_Lamda1_Takahashi(ByRef Hdes As Double, ByRef hwaterFar As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' If hwaterFar is 0, m becomes infinite, or NaN when both are 0. Both fail the first
            ' two tests and fall to the 0.8 branch.
            Dim m As Double = Hdes / hwaterFar

            Call MyXML?.Add_FractionSimple("m", "", "", "H", "des", "", "", "h", "water.far", "", "", Round(m, 3), " ratio")

            ' The three branches nearly join up. At m = 0.3 the middle formula gives 0.999, and at
            ' m = 0.6 it gives 0.798, against the fixed 1 and 0.8.
            If m <= 0.3 Then
                Call MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", "1", " because m Is 0.3 Or smaller")
                RoubleMount_Lamda1_Takahashi = 1
            ElseIf m > 0.3 And m <= 0.6 Then
                Dim temp As Double = 1.2 - 0.67 * m
                Call MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", "1 - 0.67m = " & Round(temp, 3), " because m greater than 0.3 And smaller equal to 0.6")
                RoubleMount_Lamda1_Takahashi = temp
            Else
                Call MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", "0.8", " because m greater than 0.6")
                RoubleMount_Lamda1_Takahashi = 0.8
            End If


        End Function

        Public Function RoubleMount_Lamda2_Takahashi() As Double

        End Function

        '(Since 2002) Large Wave Flumes (hydro-)  --This test series were constructed so that the top of the water was a maximum of 0.4hc under
        '   the top of the structure. H the depth of the water was


#End Region

        Public Function Lamda_SL_GODA(ByRef alpha_rad As Double, ByRef Hwave As Double, ByRef Lwave As Double, _
                   ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim cos2 As Double = (Math.Cos(alpha_rad)) ^ 2
            Dim sin2 As Double = (Math.Sin(alpha_rad)) ^ 2

            Dim v1 As Double = sin2
            ' The cosine argument is capped at 1 radian. Example: 45 deg with Hwave/Lwave = 0.05
            ' gives an argument of 0.039, so v2 = 1 + 0.23 - 22.96 = -21.73. v3 then becomes sin²
            ' = 0.5 and lamda SL = 1.
            Dim v2 As Double = 1 + 0.46 * cos2 - 23 * (Math.Cos(Math.Min(Abs(alpha_rad * Hwave / Lwave), 1))) ^ 2
            Dim v3 As Double = Math.Min(1, Math.Max(v1, v2))

            Dim lamdasl As Double
            ' v3 is never below v1 = sin², so it can only be zero or less when sin² is 0 and v2 is
            ' 0 or below. Any v3 above 0 then divides by a nonzero sin², giving a ratio of 1 or
            ' more.
            If v3 > 0 Then
                lamdasl = v3 / sin2

                ' MyXML may be Nothing here. The value is then computed without reporting.
                If MyXML IsNot Nothing Then

                    'Thankfully not provided in equation clearly. say in VI-5-156 is says square cosine, thankfully in VI-5-157 it says square sin right.
                    Call MyXML.Add_SimpleText("Calculation per  pg 346 CEM 2011 VI-5-158 for lamda SL on sloping top structures:")
                    ' Deg is applied only for the report line; the calculation stays in radians.
                    Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "", Round(Deg(alpha_rad), 1), "deg wall inclination.")
                    Call MyXML.Add_SimpleEqual("v", "1", "sin(" & GREEK_ALPHA & ")^2 = " & Round(v1, 3), " ")
                    Call MyXML.Add_SimpleEqual("v", "2", "1 + 0.46 [Cos(" & GREEK_ALPHA & ")]^2 - 23 [Cos(" & GREEK_ALPHA & " Hwave/Lwave)]^2 " & Round(v2, 3), " ")

                    Call MyXML.Add_TwoParameterMaxComma("v", "4", "v", "1", "v", "2", Round(Math.Max(v1, v2), 3), " intermediate calculation parameter")
                    Call MyXML.Add_TwoParameterMinComma("v", "3", "1.0", "", "v", "4", Round(v3, 3), " ")

                    Call MyXML.Add_FractionSimple(GREEK_Lamda, "sl", "", "v", "3", "", "", "[sin(" & GREEK_ALPHA & ")]", "", "2", "", Round(lamdasl, 3), " ")

                End If

                Lamda_SL_GODA = lamdasl
            Else
                If MyXML IsNot Nothing Then
                    Call MyXML.Add_SimpleText("Calculation per  pg 346 CEM 2011 VI-5-158 for lamda SL on sloping top structures:")
                    Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "", Round(Deg(alpha_rad), 1), "deg wall inclination.")
                    Call MyXML.Add_SimpleEqual("v", "1", "sin(" & GREEK_ALPHA & ")^2 = " & Round(v1, 3), " ")
                    Call MyXML.Add_SimpleEqual("v", "2", "1 + 0.46 [Cos(" & GREEK_ALPHA & ")]^2 - 23 [Cos(" & GREEK_ALPHA & " Hwave/Lwave)]^2 " & Round(v2, 3), " ")

                    Call MyXML.Add_TwoParameterMaxComma("v", "4", "v", "1", "v", "2", Round(Math.Max(v1, v2), 3), " intermediate calculation parameter")
                    Call MyXML.Add_TwoParameterMinComma("v", "3", "1.0", "", "v", "4", Round(v3, 3), " ")

                    Call MyXML.Add_SimpleEqual(GREEK_Lamda, "sl", "1", " because v3 Is smaller than 1")
                End If

                Lamda_SL_GODA = 1
            End If

        End Function

        Public Function Lamda_Lv_GODA(ByRef dc As Double, ByRef Hwave As Double, ByRef Lwave As Double, _
            ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim v1 As Double = 1.1 + 11 * dc / Lwave
            ' The Max keeps the first term at 1.1 or more, so a negative dc cannot drive it lower.
            ' Example: dc = 2, L = 50, H = 3 gives v1 = 1.54, v2 = 1.24 and lamda v = 1.
            Dim v2 As Double = Math.Max(1.1, v1) - 5 * Hwave / Lwave
            Dim Lamdalv As Double = Math.Min(1, v2)
            ' Negative values become 0.01 rather than 0; an exact 0 is kept. Example: dc = -3, L =
            ' 50, H = 3 gives v1 = 0.44, then 1.1 - 0.3 = 0.8, so lamda v = 0.8.
            If Lamdalv < 0 Then Lamdalv = 0.01

            If MyXML IsNot Nothing Then
                Call MyXML.Add_SimpleText("Calculation per  pg 346 CEM 2011 VI-5-158 for lamda v on sloping top structures:")
                Call MyXML.Add_OneParameterMergeTwoParameterFraction("v", "1", "1.1", "", "+", "11 d", "c", "L", "wave", Round(v1, 3), " ")

                Call MyXML.Add_TwoParameterMaxComma("v", "1b", "1.1", "", "v", "1", Round(Math.Max(1.1, v1), 3), " intermediate calculation parameter")
                Call MyXML.Add_OneParameterMergeTwoParameterFraction("v", "2", "v", "1b", "-", "5 H", "wave", "L", "wave", Round(v2, 3), " ")
                Call MyXML.Add_TwoParameterMinComma(GREEK_Lamda, "v", "1.0", "", "v", "2", Round(Lamdalv, 3), " but Not smaller than 0 for computational purposes")
            End If

            Lamda_Lv_GODA = Lamdalv
        End Function

#End Region


        Public Function OvertopFlowRate(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef FT As Footing, _
            ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, _
            ByRef MySIDE As Integer, ByRef EQ_USED As Integer, ByRef PTFT As List(Of Node3D)) As Double

            ' EQ_USED is cleared first so that both early exits report no equation used.
            EQ_USED = 0

            ' A return of -1 means overtopping is switched off, and -2 means the foreshore is too
            ' steep. Callers must treat negative results as flags, not flow rates. This exit
            ' happens before anything is written to MyXML.
            If EuroTopEquation <= 0 Then
                OvertopFlowRate = -1
                Exit Function
            End If

            Dim q As Double
            Dim S_alpha As Double

            ' MyXML is used here without a Nothing check, so this function needs a report object,
            ' unlike the coefficient functions.
            Call MyXML.Add_SimpleText("Calculate water overtopping flow rates:")

            'angle of the seaward slope before the wall
            Dim S As Stage = DS.Stages(MyN)
            ' RC1 is the surface elevation, so dw and df come out equal.
            Dim RC1 As Double = EL_SUR
            ' The foreshore point is the first footing point by default and the last one when
            ' MySIDE is above 0. PTFT must hold at least one point.
            Dim foreshoreX As Double = PTFT(0).X
            If MySIDE > 0 Then foreshoreX = PTFT(PTFT.Count - 1).X
            Dim dw As Double = ELW - RC1
            Dim df As Double = ELW - EL_SUR

            Call MyXML.Add_SimpleEqual("d", "water", Round(dw, 3), DS.ProjectInfo.UnitL & " water depth to wall base")
            Call MyXML.Add_SimpleEqual("d", "f", Round(dw, 3), DS.ProjectInfo.UnitL & " water depth to ground surface")

            Dim beta_rad As Double = RAD(BETA)

            Dim bbot As Double, btop As Double, hb As Double

            Call Return_BermHeightAndBaseWidth(S, MySIDE, bbot, hb, btop, DS.ProjectInfo, MyN, foreshoreX)

            Call MyXML.Add_SimpleEqual("B", "b.base", Round(bbot, 3), DS.ProjectInfo.UnitL & " berm width at base")
            Call MyXML.Add_SimpleEqual("B", "b.top", Round(btop, 3), DS.ProjectInfo.UnitL & " top berm width")
            Call MyXML.Add_SimpleEqual("h", "b", Round(btop, 3), DS.ProjectInfo.UnitL & " berm height")

            ' The equivalent berm width is the mean of the base and top widths, for example 6 and
            ' 2 give 4.
            Dim Beq As Double = 0.5 * (btop + bbot)
            Call MyXML.Add_FractionTwoByOne("B", "eq", "B", "b.base", "", "B", "b.top", "", "2", "", "", Round(Beq, 3), DS.ProjectInfo.UnitL & " average berm widht")

            ' Zb is the water level less the elevation that Y_SurfaceGeneral returns for the berm
            ' height.
            Dim Zb As Double = ELW - Y_SurfaceGeneral(MyN, hb, DS)

            'Note that at this stage we calculate the wave even though at the end it will from user-end decide of the closest to the summary is used
            '(probably wave measured in deep water outside the structure, remember it is one of the few places that waves are measured) 
            Dim Lwave As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
            ' Example: Hmo = 2 and Lwave = 40 give a steepness of 0.05.
            Dim s_ As Double = Hmo / Lwave
            Call MyXML.Add_SimpleEqual("H", "mo", Round(Hmo, 3), DS.ProjectInfo.UnitL)
            Call MyXML.Add_FractionSimple("s", "mo", "", "H", "mo", "", "", "L", "wave", "", "", Round(s_, 3), " wave steepness")

            Dim EQ As Integer = EuroTopEquation

            'Wave propagated to the toe of the structure (don't bother with angle at initial stage)
            Dim Rc As Double = FT.GetSideWallElevationTOP - ELW
            Call MyXML.Add_TwoParameterSubtract("R", "c", "EL", "wall.top", "EL", "water", Round(Rc, 3), DS.ProjectInfo.UnitL)

            ' Any InfluenceOfForeshore value other than 0 or 2 leaves the foreshore included.
            Dim IncludeForeshoreEffect As Boolean = True 'This need to take into consideration the surface slope typically 1V:20H or lower 

            Select Case InfluenceOfForeshore
                Case 0 'This is the automatic option - Looks at the surface angle ussually 1V:H on foreshore (No need to worry about 1V:2H on mounted berm)
                    If SingleStageSurfaceAlpha(S_alpha, S, (MySIDE <= 0)) Then
                        Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "surface", Round(Deg(S_alpha), 2), "deg single surface angle")
                        ' The angle is in radians rounded to 2 places, so slopes under 0.005 rad
                        ' count as flat.
                        If Round(S_alpha, 2) = 0 Then
                            IncludeForeshoreEffect = False
                            Call MyXML.Add_SimpleText("Surface angle is close to zero, foreshore action ignored.")
                        Else
                            Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "surface", Round(Deg(S_alpha), 2), "deg approximate surface angle")
                            ' A tangent of 0.1 is a 1V:10H slope. Anything steeper stops the
                            ' calculation with -2.
                            If Abs(Tan(S_alpha)) <= 0.1 Then
                                Call MyXML.Add_SimpleText("Tangent of surface angle is smaller equal to 0.1, foreshore action included.")
                                IncludeForeshoreEffect = True
                            Else
                                Call MyXML.Add_SimpleText("Tangent of surface angle is greater than 0.1, foreshore cannot be made based on current methods.")
                                OvertopFlowRate = -2
                                Exit Function
                            End If
                        End If
                    Else    'Surface highly irregular
                        Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "surface", Round(Deg(S_alpha), 2), "deg approximate surface angle for irregular berm")
                        Call MyXML.Add_SimpleText("Freshore action included in overtopping calculations.")
                        IncludeForeshoreEffect = True
                    End If
                Case 2
                    IncludeForeshoreEffect = False

                    Call MyXML.Add_SimpleText("Freshore action ignored by user selection.")
            End Select

            ' The automatic choice starts from Eq. 6-49 and only moves away from it when foreshore
            ' action is included. Any setting of 2 or more skips this block and is used directly
            ' as the equation number.
            If EuroTopEquation = 1 Then                           'Automatic Calculateion from equations
                EQ = 2

                'Now if thre is a foreshore that is significant enough.
                Call MyXML.Add_SimpleText("Overtopping calculations performed according to EuroTop equations, initially as EQ. 6-49:")

                ' rat = 1.35 is the low/high freeboard boundary, for example Rc = 2.7 with Hmo =
                ' 2.
                Dim rat As Double = Rc / Hmo
                Call MyXML.Add_FractionSimple("rat", "2", "R", "c", "H", "mo", Round(rat, 3), " ")

                If IncludeForeshoreEffect Then
                    Call MyXML.Add_SimpleText("For foreshore action:")
                    ' This ratio divides by Zb, which must not be zero.
                    Dim rat1 As Double = df / Zb
                    Call MyXML.Add_FractionSimple("rat", "1", "d", "f", "H", "mo", Round(rat1, 3), " ")

                    If rat1 > 0.6 Then

                        Call MyXML.Add_SimpleText("rat.1 is greater than 0.6 treat case as vertical wall:")

                        ' Example: Zb = 3, Hmo = 2, L = 40 gives 9 / 80 = 0.1125, which is below
                        ' 0.23. This uses the field L, not the Lwave computed above.
                        Dim v2 As Double = Zb ^ 2 / (Hmo * L)

                        Call MyXML.Add_FractionOneByTwo("v", "2", "h", "s.water", "2", "H", "mo", "", "L", "", "", Round(v2, 3), " ")

                        If v2 < 0.23 Then

                            If rat < 1.35 Then
                                EQ = 4
                                Call MyXML.Add_SimpleText("v2 smaller than 0.23 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-51.")
                            Else
                                EQ = 5
                                Call MyXML.Add_SimpleText("v2 smaller than 0.23 and rat.2= 1.35 or greater, low freeboard use Eq. 6-52.")
                            End If
                        Else
                            EQ = 3
                            Call MyXML.Add_SimpleText("v2= 0.23 or greater, no possible breaking use Eq. 6-50.")
                        End If
                    Else

                        Call MyXML.Add_SimpleText("rat.1 is greater than 0.6 treat as composite wall (shape)")

                        ' Example: Zb = 3, df = 2, Hmo = 2, L = 40 gives 6 / 80 = 0.075.
                        Dim v2 As Double = Zb * df / (Hmo * L)

                        Call MyXML.Add_FractionTwoByTwo("v", "2", "h", "s.water", "", "d", "f", "", "H", "mo", "", "L", "", "", Round(v2, 3), " ")

                        If v2 >= 0.65 Then       'usually folrowing a composite wall it is at minimum 1 to 1 so the slope shuld be 0.65 and not the 0.23 of vertical wall
                            EQ = 3
                            Call MyXML.Add_SimpleText("v2= 0.65 or greater, no possible breaking use Eq. 6-50.")
                        Else
                            If rat < 1.35 Then
                                EQ = 6
                                Call MyXML.Add_SimpleText("v2 smaller than 0.65 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-53.")
                            Else
                                EQ = 7
                                Call MyXML.Add_SimpleText("v2 smaller than 0.65 and rat.2= 1.35 or greater, low freeboard use Eq. 6-54.")
                            End If
                        End If
                    End If
                End If
            End If
            EQ_USED = EQ
            Dim MyEQstring As String = OverTopMethodString(EQ)
            ' Codes without a description return an empty string and add no report line.
            If MyEQstring <> "" Then Call MyXML.Add_SimpleText(MyEQstring)


            ' Equations 6-51 to 6-54 also need Zb, the steepness and, for 6-53/6-54, df. Codes
            ' outside 2 to 7 match no case and leave q at its default of 0.
            Select Case EQ
                Case 2
                    q = q_EQ_6_49(Hmo, Rc, DS.ProjectInfo, MyXML)
                    Exit Select
                Case 3
                    q = q_EQ_6_50(Hmo, Rc, DS.ProjectInfo, MyXML)
                    Exit Select
                Case 4
                    q = q_EQ_6_51(Hmo, Rc, Zb, s_, DS.ProjectInfo, MyXML)
                    Exit Select
                Case 5
                    q = q_EQ_6_52(Hmo, Rc, Zb, s_, DS.ProjectInfo, MyXML)
                    Exit Select
                Case 6
                    q = q_EQ_6_53(Hmo, Rc, s_, df, Zb, DS.ProjectInfo, MyXML)
                    Exit Select
                Case 7
                    q = q_EQ_6_54(Hmo, Rc, s_, df, Zb, DS.ProjectInfo, MyXML)
            End Select

            OvertopFlowRate = q

        End Function


#Region "Overtopping Calculation functions"

        ''' <summary>
        ''' Used in XmlResults to report the method used
        ''' </summary>
        ''' <param name="EQ"></param>
        ''' <returns></returns>
        Public Shared Function OverTopMethodString(ByRef EQ As Integer) As String

            ' Codes 0 and 1 are settings, not equations. 0 disables overtopping, and 1 picks an
            ' equation automatically in OvertopFlowRate.
            Select Case EQ
                Case 0
                    OverTopMethodString = "Do Not calculate overtopping"
                Case 1
                    OverTopMethodString = "Automatic selection with EurOtop"
                Case 2
                    OverTopMethodString = "EurOtop (6.49): For walls without an influencing foreshore"
                Case 3
                    OverTopMethodString = "EurOtop (6.50): For vertical and composite walls without breaking waves"
                Case 4
                    OverTopMethodString = "EurOtop (6.51): For vertical wall with breaking wave and possible low freeboard"
                Case 5
                    OverTopMethodString = "EurOtop (6:52): For vertical wall with breaking wave and possible high freeboard"
                Case 6
                    OverTopMethodString = "EurOtop (6:53): For composite wall with breaking wave and possible low freeboard"
                Case 7
                    OverTopMethodString = "EurOtop (6:54): For composite wall with breaking wave and possible low freeboard"
                Case Else
                    OverTopMethodString = ""
            End Select

        End Function

        ''' <summary>
        ''' This uses the same codes as OverTopMethodString with shorter labels. Both must change
        ''' together.
        ''' </summary>
        Public Shared Function OverTopMethodShortString(ByRef EQ As Integer) As String

            Select Case EQ
                Case 0
                    OverTopMethodShortString = "Do not calculate overtopping"
                Case 1
                    OverTopMethodShortString = "Automatic selection with EurOtop"
                Case 2
                    OverTopMethodShortString = "EurOtop (6.49): without foreshore"
                Case 3
                    OverTopMethodShortString = "EurOtop (6.50): Vert/Comp. wlls w/o braking waves"
                Case 4
                    OverTopMethodShortString = "EurOtop (6.51): Vert. wall, breaking wave, low freeboard"
                Case 5
                    OverTopMethodShortString = "EurOtop (6:52): Vert. wall, breaking wave, high freeboard"
                Case 6
                    OverTopMethodShortString = "EurOtop (6:53): Comp. wall, breaking wave, low freeboard"
                Case 7
                    OverTopMethodShortString = "EurOtop (6:54): Comp. wall, breaking wave, low freeboard"
                Case Else
                    OverTopMethodShortString = ""
            End Select

        End Function
 

        Public Shared Sub PopulateOverTopComboBox(ByRef c As ComboBox)

            c.Items.Clear()
            Dim i As Integer
            ' The loop runs over 0 to 7, so a combo box index equals the EuroTopEquation code. The
            ' cases in OverTopMethodString must stay in this order and without gaps.
            For i = 0 To 7
                c.Items.Add(OverTopMethodString(i))
            Next
        End Sub

#Region "Probability Controlled Equations"

        ''' <summary>
        ''' Overtopping Equation 6-49, table 6-14 (Figure 6-8) for probability controlled overtopping in EurOTP-EM Section 6-4-3
        ''' | ( g*Hmo^3)^0.5 * q(overtop)  * exp( -(2.12 Rc/(Hmo))^1.3)   ~ 0.054 | + 0.047
        ''' Note that the standard deviation is within 0.047, I asume the mean is corrected to be parallel to 1:1
        ''' </summary>
        ''' <param name="Hmo1">significant wave height in meters</param>
        ''' <param name="Rc">freeboard or vertical height under design that waves reach when they break or overtop</param>
        ''' <remarks></remarks>
        Public Function q_EQ_6_49(ByRef Hmo1 As Double, ByRef Rc As Double, _
                 ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' The ratio Rc/Hmo1 has no units, so it needs no feet-to-metre conversion. Example:
            ' Rc/Hmo = 1 gives 0.054 × exp(-2.656) = 0.00379. With Hmo = 2 m, that times 8.859 ×
            ' 1000 is about 33.6 liters per second.
            Dim FOsolv As Double = 0.054 * Exp(-1 * (2.12 * Rc / (Hmo1)) ^ 1.3)

            ' Multiplying by 1000 turns cubic metres into liters. The square-root term is always
            ' metric, whatever the project units.
            FOsolv = FOsolv * SQRTgHmo3(Hmo1, MyI) * 1000       'liters per second

            If MyXML IsNot Nothing Then
                Call MyXML.Add_SimpleEqual("q", "overtop", "0.054 Exp(-(2.12 Rc/Hmo)^1.3) (g.acc hmo.meters^3)^0.5 *1000 = " & Round(FOsolv, 2), " liters per second, Eq. 6-49")
            End If

            q_EQ_6_49 = FOsolv

        End Function

        ''' <summary>
        ''' Used to correct for consistent units, converting feet to meters before taking (g Hmo^3)^0.5.
        ''' </summary>
        ''' <param name="Hmo1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SQRTgHmo3(ByRef Hmo1 As Double, ByRef MyI As ProjectInformation) As Double
            Dim mys As Double = Hmo1

            ' Unit system 1 is taken as feet. Every other value is taken as metres already.
            If MyI.UnitSystem = 1 Then
                mys = mys * ft_m
            End If

            ' Example: Hmo = 10 ft becomes 3.048 m, and sqrt(9.81 × 28.32) = 16.67.
            SQRTgHmo3 = Sqrt(9.81 * mys ^ 3)
        End Function


        ''' <summary>
        ''' Overtopping Equation 6-50, table 6-14 (Figure 6-8) for probability controlled overtopping in EurOTP-EM Section 6-4-3
        ''' | ( g*Hmo^3)^0.5 * q(overtop)  * exp( -(2.61 Rc/(Hmo)))   ~ 0.062 |
        ''' </summary>
        ''' <param name="Hmo1">significant wave height in meters</param>
        ''' <param name="Rc">freeboard or vertical height under design that waves reach when they break or overtop</param>
        ''' <remarks></remarks>
        Public Function q_EQ_6_50(ByRef Hmo1 As Double, ByRef Rc As Double, _
                 ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' Example: Rc/Hmo = 1 gives 0.062 × exp(-2.61) = 0.00456. With Hmo = 2 m, that times
            ' 8.859 × 1000 is about 40.4 liters per second.
            Dim FOsolv As Double = 0.062 * Exp(-(2.61 * Rc / (Hmo1)))

            FOsolv = FOsolv * SQRTgHmo3(Hmo1, MyI) * 1000       'liters per second

            If MyXML IsNot Nothing Then
                Call MyXML.Add_SimpleEqual("q", "overtop", "0.062 Exp(-(2.61 Rc/Hmo)) (g.acc hmo.meters^3)^0.5 *1000 = " & Round(FOsolv, 2), " liters per second, Eq. 6-50")
            End If

            q_EQ_6_50 = FOsolv
        End Function

#End Region


#End Region

    End Class

End Module
