Imports MathNet.Numerics.LinearAlgebra.Solvers
Imports Microsoft.VisualBasic.Devices
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Meyerhoff Adams 1968 - Presented only for comparison purposes. Not recommended
        ''' for actual use as it leads to very high uplift capacities.
        ''' </summary>
        Public Shared Function UpliftResistanceMeyerhoffAdams(ByRef HP As MOD_Helical.Helical_Pile, ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef iP As Integer, ByRef MyN As Integer, ByRef PLT As MOD_Helical.Helical_Plate, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim B As Double = PLT.Dh * MyI.ConvDX
            Dim PER As Double = PLT.ReturnPerimeter(MyI)
            ' For example, B=0.3 gives an area of 0.0707.
            Dim AREA As Double = Math.PI * B ^ 2 / 4
            With MyXML

                .Add_SimpleText("Examine uplift resistance for top plate with Meyerhoff-Adams method 1968:")

                .Add_SimpleEqual("Upper plate diameter B", "pl", System.Math.Round(B, 3), MyI.UnitL)
                .Add_SimpleEqual("Upper plate perimeter PER", "pl", System.Math.Round(PER, 3), MyI.UnitL)
                .Add_SimpleEqual("Upper plate circular area A", "pl", System.Math.Round(AREA, 3), MyI.UnitL)

                '1. Locate base of first non-zero effective overburden stress (index = iZERO)

                Dim iZERO As Integer = 0
                ' Walks up from the plate to the first node whose effective stress is not
                ' positive. A negative value puts the base one node below it, a zero value puts
                ' the base on that node, and if every value is positive the base stays at index 0.
                For L = iP To 0 Step -1
                    If SP.SVeff(L) < 0 Then
                        iZERO = L + 1
                        Exit For
                    ElseIf SP.SVeff(L) = 0 Then
                        iZERO = L
                        Exit For
                    End If
                Next

                '2. Determine average friction angle up to 1.5 x B
                Dim LFR As New List(Of Double)
                Dim LC As New List(Of Double)
                ' The plate's own values go in first, so both averages always have at least one
                ' entry.
                LFR.Add(SP.fr(iP)) : LC.Add(SP.c(iP))
                For L = iP - 1 To iZERO Step -1
                    ' Averaging stops past 1.5 B. With B=0.3, it reaches 0.45 above the plate.
                    If StressPointDistanceFromNodes(iP, L, SP) > 1.5 * B Then Exit For
                    LFR.Add(SP.fr(L))
                    LC.Add(SP.c(L))
                Next
                Dim fr_ave As Double = List_FindAverage(LFR)
                Dim c_ave As Double = List_FindAverage(LC)

                .Add_SimpleEqual("Average friction above plate " & GREEK_PHI, "ave", System.Math.Round(fr_ave, 3), "deg within 1.5 Bpl")
                .Add_SimpleEqual("Average cohesion above plate c (or Su)" _
                                 , "ave", System.Math.Round(c_ave, 3), MyI.UnitS & " within 1.5 Bpl")

                'IF SOIL IS UNDRAINED JUST SHIFT HI DOWN a wee bit
                Dim lShift As Boolean = False
                ' The flag is set only when the plate layer is SoilType 1 with zero friction. H1
                ' is raised further down only when this flag is set.
                If SP.SL(iP).SoilType = 1 Then
                    If SP.fr(iP) = 0 Then
                        lShift = True
                        .Add_SimpleText("Soil is undrained clay with zero effective friction angle.")
                    End If
                End If

                '3. Determine distance along the pile extending to the plate above iP.
                'this is usually D equal to the embedmen depth, however as we use average friction angle to determine Hc
                'above the plate, we generally must stop when pile is within Hc above the plate and use Hc as D instead
                'of the embedment depth.

                Dim D As Double  'Distance along pile to the plate in question
                D = StressPointDistanceFromNodes(iP, iZERO, SP)
                .Add_SimpleEqual("Distance along pile to plate from surface D", "", System.Math.Round(D, 3), MyI.UnitL)

                'Find pile rad
                Dim Ang_RAD As Double = RAD(HP.Angle)

                '4. Find critical depth ratio from table for plate in question
                'NOTE WE ARE GOING TO USE AVERAGE friction angle above the pile (up to prescribe maximum of HC)
                Dim ZHB As Double = Meyerhoff_H_by_Diam(fr_ave, False)
                .Add_SimpleText("Determine critical depth above plate using average friction (tables dont provide values below 15 deg)")
                .Add_SimpleEqual("Critical depth ratio H", "rat", System.Math.Round(ZHB, 3), " from Table I and extended equation based on average friction angle")

                Dim H1 As Double = ZHB * B
                .Add_TwoParameterMultiply("Critical depth above plate h", "1", "H", "rat", "B", "pl", System.Math.Round(H1, 3), MyI.UnitL)

                If lShift = True Then
                    If fr_ave = 0 Then
                        ' The floor is 3 B. With B=0.3, H1 is at least 0.9.
                        H1 = Math.Max(H1, 3 * B) 'only applies to very clearly undrained clay condtions
                        .Add_TwoParameterMaxComma("h", "1", "h", "1", "3 B", "pl" _
                                        , System.Math.Round(H1, 3), MyI.UnitL & " so that Nc=9 becomes lower limit for a pure clay")
                    Else
                        ' Here the plate layer has zero friction but the layers above do not. With
                        ' B=0.3, the floor is 0.375.
                        H1 = Math.Max(H1, 1.25 * B)
                        .Add_TwoParameterMaxComma("h", "1", "h", "1", "1.25 B", "pl" _
                                        , System.Math.Round(H1, 3), MyI.UnitL & " approx. for mixed soil conditions")

                    End If
                End If

                '5. Find depth factor at soil of the plate in question
                Dim m As Double = Meyerhoff_m(SP.fr(iP), False)
                Dim maxS As Double = Meyerhoff_maxS(SP.fr(iP), False)
                ' This is the confining stress at the plate before the depth factor is applied.
                Dim qv As Double = SP.SVeff(iP) * Meyrhoff_Ku(SP.fr(iP), False)

                'setup integration, the integral runs at only the top of the plate as we compute the incremental resistance from the plate
                Dim FR1 As Double = RAD(SP.fr(iP))
                Dim FR2 As Double = FR1
                Dim C1 As Double = SP.c(iP)
                Dim C2 As Double = 0.0
                Dim Suz As Double = 0.0
                Dim qvz As Double = 0.0
                ' The 0.1 start value is used only when the deep loop makes no pass before the top
                ' segment below.
                Dim SegLength As Double = 0.1
                Dim ResTotal_0 As Double = 0.0

                ' Min and max Ku start from the plate value and widen as the layers are read. They
                ' go only into the report.
                Dim smin_Ku As Double = Meyrhoff_Ku(SP.fr(iP), False)

                Dim maxK_Ku As Double = smin_Ku

                With MyXML
                    .Add_SimpleEqual("K", "u", System.Math.Round(smin_Ku, 3), " at plate (sample confining K value, not assumed as 0.95)")
                    .Add_SimpleEqual("m", "", System.Math.Round(m, 3), " coefficient m per Table II Meyerhoff at top plate")
                    .Add_SimpleEqual("s", "max", System.Math.Round(maxS, 3), " max depth factor per Table II Meyerhoff at top plate")

                    'We compute load for the shallow or deep scenario here
                    '-----------------------------------------------------

                    'Shallow mode
                    If D < H1 Then
                        .Add_SimpleText("Shallow depth mode because D is smaller than h1")
                        ' For example, m=0.1, D=2 and B=0.4 give s1=1.5. The next step caps this
                        ' at maxS.
                        Dim s1 As Double = 1 + m * D / B
                        .Add_OneParameterMergeTwoParameterFraction("Depth factor s", "", "1", "", "+", "m D", "", "B", "pl", System.Math.Round(s1, 3), " at top of plate")
                        Dim s As Double = Math.Min(s1, maxS)
                        .Add_TwoParameterMinComma("s", "", "s", "", "s", "max", System.Math.Round(s, 3), "")

                        ' The plate value scaled by s is the lower end of the first segment. Later
                        ' segments replace it with Suz.
                        qv *= s

                        ' Each pass covers the segment from node Z+1 up to node Z. C, friction and
                        ' confining stress are averaged between the two ends of the segment, like
                        ' a trapezoid.
                        For Z = iP - 1 To iZERO Step -1
                            Dim L As Integer = Z + 1
                            SegLength = StressPointDistanceFromNodes(Z, L, SP)

                            Dim kut1 As Double = Meyrhoff_Ku(SP.fr(Z), False)
                            smin_Ku = Math.Min(kut1, smin_Ku)
                            maxK_Ku = Math.Max(kut1, maxK_Ku)
                            m = Meyerhoff_m(SP.fr(Z), False)
                            s1 = 1 + m * D / B

                            maxS = Meyerhoff_maxS(SP.fr(Z), False)

                            Dim s2 As Double = Math.Min(s1, maxS) 'here we truncate the depth factor by smax

                            Suz = SP.SVeff(Z) * kut1 * s2

                            C2 = SP.c(Z)
                            FR2 = RAD(SP.fr(Z))

                            'accumulate the resistance up to the plate in question
                            ResTotal_0 += SegLength * 0.5 * (C2 + C1) + SegLength * (0.5 * (qv * Math.Tan(FR1) + Suz * Math.Tan(FR2))) * PER

                            'the last part of the above equation is based on the vertical effective overburden at the assumed failure
                            'plane surface....at the failure surface we compute the normal stress by summing the applied P/A
                            'load and the buoyant soil weight of the plate.
                            qvz = (SP.SVeff(Z) - SP.SVeff(L)) * SegLength * Math.Sin(Ang_RAD) + Math.Abs(SP.SVeff(Z) - SP.SVeff(L)) * 0.5 * (Math.Tan(FR1) + Math.Tan(FR2)) * SegLength * Math.Cos(Ang_RAD) * AREA
                            ' The first term depends on the sign of the stress change across the
                            ' segment. The friction term uses its absolute value, so it is never
                            ' negative.
                            ResTotal_0 += qvz

                            ' These carry-overs must come after both sums, so the top of this
                            ' segment becomes the bottom of the next one.
                            C1 = C2
                            FR1 = FR2
                            qv = Suz
                        Next

                        'Deep mode
                    Else
                        .Add_SimpleText("Deep depth mode because D larger or equal than h1")
                        Dim jmin As Integer = iP
                        ' Deep mode takes the depth factor at the plate from H1, not D. With
                        ' m=0.1, H1=1.2 and B=0.4, s1 is 1.3 before the cap.
                        Dim s1 As Double = 1 + m * H1 / B
                        Dim s As Double = Math.Min(s1, maxS)
                        .Add_OneParameterMergeTwoParameterFraction("Depth factor s", "", "1", "", "+", "m h", "1", "B", "pl", System.Math.Round(s1, 3), " at top of plate")
                        .Add_TwoParameterMinComma("s", "", "s", "", "s", "max", System.Math.Round(s, 3), "")

                        qv *= s

                        For Z = iP - 1 To iZERO Step -1
                            ' Only nodes within H1 above the plate get perimeter shear. jmin ends
                            ' at the highest node reached, or at iP if no node is within H1.
                            If StressPointDistanceFromNodes(iP, Z, SP) > H1 Then Exit For
                            Dim L As Integer = Z + 1
                            SegLength = StressPointDistanceFromNodes(Z, L, SP)

                            Dim kut1 As Double = Meyrhoff_Ku(SP.fr(Z), False)
                            smin_Ku = Math.Min(kut1, smin_Ku)
                            maxK_Ku = Math.Max(kut1, maxK_Ku)
                            m = Meyerhoff_m(SP.fr(Z), False)
                            s1 = 1 + m * D / B

                            maxS = Meyerhoff_maxS(SP.fr(Z), False)

                            Dim s2 As Double = Math.Min(s1, maxS) 'here we truncate the depth factor by smax

                            Suz = SP.SVeff(Z) * kut1 * s2

                            C2 = SP.c(Z)
                            FR2 = RAD(SP.fr(Z))

                            'accumulate the resistance up to the plate in question
                            'Add the perimeter resistance
                            ResTotal_0 += SegLength * 0.5 * (C2 + C1) + SegLength * (0.5 * (qv * Math.Tan(FR1) + Suz * Math.Tan(FR2))) * PER

                            'Add the uplift resistance due to the effective overburden above the plate areas
                            qvz = (SP.SVeff(Z) - SP.SVeff(L)) * SegLength * Math.Sin(Ang_RAD) + Math.Abs(SP.SVeff(Z) - SP.SVeff(L)) * 0.5 * (Math.Tan(FR1) + Math.Tan(FR2)) * SegLength * Math.Cos(Ang_RAD) * AREA
                            ResTotal_0 += qvz

                            C1 = C2
                            FR1 = FR2
                            qv = Suz
                            jmin = Z
                        Next

                        'Add the top of plate to surface segment
                        FR2 = RAD(SP.fr(iZERO))
                        qvz = (SP.SVeff(jmin) - SP.SVeff(iZERO)) * SegLength * Math.Sin(Ang_RAD) + Math.Abs(SP.SVeff(jmin) - SP.SVeff(iZERO)) * 0.5 * (Math.Tan(FR1) + Math.Tan(FR2)) * SegLength * Math.Cos(Ang_RAD) * AREA
                        ResTotal_0 += qvz

                    End If
                    .Add_SimpleEqual("Min K", "min.u", System.Math.Round(smin_Ku, 3), " across examined range")
                    .Add_SimpleEqual("Max. K", "max.u", System.Math.Round(maxK_Ku, 3), " across examined range")

                End With

                Return ResTotal_0

            End With

        End Function

        Public Function FDOT_LimeStoneSideShear(ByRef RockQt As Double, ByRef RockQu As Double, ByRef RECOVERY_PERCENT As Double) As Double

            ' Recovery is taken as a percent. Qt=400, Qu=1600 and 80% give 0.5·20·40·0.8 = 320
            ' psi. A negative Qt or Qu gives NaN.
            Return 0.5 * System.Math.Sqrt(RockQt) * System.Math.Sqrt(RockQu) * RECOVERY_PERCENT / 100 'psi
            'this is the sidewall shear capacity of rock, note recovery percent is very important
            'This assumes Qu (unconfined compressive strength of rock) is greater than 1000 PSI.... If its less then
            'the sideshear would be less.

        End Function

    End Class

End Module
