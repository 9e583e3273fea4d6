''' <summary>
''' Computes ultimate pile side and point resistance from Texas Cone blow counts, and writes each
''' step of the derivation to a MyXML_Result report as it goes. Each entry point splits on blow
''' count. Low counts divide N by a soil-type constant. High counts become inches of penetration per
''' 100 blows, which feed piecewise curves or rock-type correlations. The rock variants choose
''' limestone, sandstone or shale curves, and shale blends hard and weathered values by RQD. The
''' RQD/REC path sends rock layers through Qun_FromTCP and then fs_Salman2024 or fb_Salman2024. In
''' that path the sign of the inches value selects a penetration correlation or a qu correlation,
''' and Conv or the project unit system scales the results into GeneralInfo.UnitS.
''' </summary>
Module MOD_TexasDotPiles

    Public Class TXDOTpileCap

        ''' <summary>
        ''' Standard side-resistance entry point. It logs which branch was taken, then delegates to
        ''' the low-count or high-count routine. A pile flagged as drilled has its result reduced
        ''' only on the low-count branch.
        ''' </summary>
        Public Shared Function SideShearULT(ByRef S As Soil, ByRef Nval As Double, ByRef Conv As Double, IsDrilled As Boolean, ByRef MyXML As MyXML_Result) As Double
            ' Holds twice the unit conversion factor, despite the name. It is passed as the
            ' conversion argument of both helpers, so each helper's tsf result is doubled before
            ' the unit change. For example, with Conv = 1 the helpers receive 2.
            Dim Kd As Double = 2 * Conv
            ' A count of exactly 100 takes the low-count branch here, while PointBearing sends 100
            ' to the high-count branch.
            If Nval <= 100 Then
                'TXDOT mehtod commentary 7.3.3.3
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for smaller than 100 bpf:")
                SideShearULT = SideShearNsmaller100(S, Nval, Kd, MyXML)
                ' The 0.7 reduction applies only to counts up to 100. For example, 2.4 becomes
                ' 1.68.
                If IsDrilled = True Then
                    SideShearULT = SideShearULT * 0.7
                End If
            Else
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for high blow counts>= 100bpf:")
                ' Converts blows per foot into inches per 100 blows. For example, Nval 150 gives
                ' 12 / 150 × 100 = 8 inches, which lands on the lower flat limit of the curve.
                ' Nval 600 gives 2 inches, which lands on the upper flat limit.
                Dim inchesper100bpf As Double = 12 / Nval * 100
                SideShearULT = SideShearHighNvals(inchesper100bpf, Kd, MyXML)
            End If
        End Function

        ''' <summary>
        ''' Divides the count by a soil-dependent divisor. The divisor is 80 by default, 50 or 60
        ''' for clays depending on liquid limit, and 70 for silts and for sands with more than 20
        ''' percent fines. The function then applies the doubling and the conversion factor it is
        ''' given.
        ''' </summary>
        Public Shared Function SideShearNsmaller100(ByRef S As Soil, ByRef Nval As Double, ByRef Conv As Double, ByRef MyXML As MyXML_Result) As Double
            'only for Nvalues<=100 bpf
            'TXDOT mehtod commentary 7.3.3.3
            Dim Kd As Double = 80
            Select Case (S.SoilType)
                Case SoilProperties.enumSoilType.Clay

                    ' A clay whose LLlimit is zero or negative keeps the default divisor of 80,
                    ' and no divisor line is written to the report.
                    If S.LLlimit > 0 Then
                        If S.LLlimit > 50 Then
                            Kd = 50
                            MyXML.Add_SimpleEqual("c", "tx", "50", " for clays with liquid limit>50")
                        Else
                            Kd = 60
                            MyXML.Add_SimpleEqual("c", "tx", "60", " for clays with liquid limit <=50")
                        End If
                    End If

                Case SoilProperties.enumSoilType.sand
                    ' The boundary is exclusive: exactly 20 percent fines keeps the divisor of 80.
                    If S.PercentFines > 20 Then
                        Kd = 70
                        MyXML.Add_SimpleEqual("c", "tx", "70", " for sands with more than 20% fines")
                    Else
                        MyXML.Add_SimpleEqual("c", "tx", "80", " for sands with max 20% fines")
                    End If

                Case SoilProperties.enumSoilType.Silt
                    Kd = 70
                    MyXML.Add_SimpleEqual("c", "tx", "70", " for silts")

                Case Else
                    MyXML.Add_SimpleEqual("c", "tx", "80", " for soils not clay/silt/sand")

            End Select

            ' Writes the count and conversion factor into the report before the result, so the
            ' report reads as inputs followed by the formula.
            MyXML.Add_SimpleEqual("N", "tx", Math.Round(Nval, 3), " Texas Cone bpf")
            MyXML.Add_SimpleEqual("m", "tsf", Conv, " conversion factor from TSF to " + GeneralInfo.UnitS)

            ' Negative counts are treated as zero, so the result is never negative when Conv and
            ' Kd are positive. Example: a clay with liquid limit 60, Nval 30, and Conv 2 passed in
            ' from SideShearULT gives 2 × 30 × 2 / 50 = 2.4.
            SideShearNsmaller100 = 2 * Math.Max(Nval, 0.0) * Conv / Kd

            ' Reports the value rounded one decimal place finer than GeneralInfo.RoundF.
            MyXML.Add_FractionTwoByOne("t", "f.ult.TexasCone", "", "2 N", "tx", "m", "TSF", "", "c", "tx",
                                       "", Math.Round(SideShearNsmaller100, Project3D.GeneralInfo.RoundF + 1),
                                       "" + Project3D.GeneralInfo.UnitS + "(2 factor converts to ultimate resistance)")
        End Function

        ''' <summary>
        ''' Three-part curve on inches per 100 blows. At 2 inches or less the value is a flat 9.75 ×
        ''' conv. At 8 inches or more it is a flat 2.55 × conv. Between those limits it follows a
        ''' power law that falls as penetration grows. All three pieces scale by conv, which callers
        ''' in this module pass as twice the unit factor.
        ''' </summary>
        Public Shared Function SideShearHighNvals(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            MyXML.Add_SimpleEqual("m", "tsf", conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            ' Both limits are inclusive. Exactly 2 inches takes the upper flat value, and exactly
            ' 8 inches takes the lower one.
            If inches <= 2 Then
                SideShearHighNvals = 9.75 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.TexasCone", "2 x 3.25 ", "", "m", "TSF", Math.Round(SideShearHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (3 for ultimate value)")
            ElseIf inches >= 8 Then
                SideShearHighNvals = 2.55 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.TexasCone", "2 x 0.85 ", "", "m", "TSF", Math.Round(SideShearHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 8 inch/100 bpf or more (3 for ultimate value)")
            Else
                ' Example: at 4 inches, 4^-0.94 ≈ 0.2717, so the result is 18.0084 × 0.2717 ≈ 4.89
                ' × conv.
                SideShearHighNvals = 18.008399999999998 * (inches ^ (-0.94)) * conv
                MyXML.Add_ThreeParameterMerge("t", "f.ult.TexasCone", "2 x", "", "", "", "", "6.0028 m", "tsf", "", "", "N", "tx.d", "-0.94", "", Math.Round(SideShearHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            End If
        End Function

        ''' <summary>
        ''' Standard point-resistance entry point. It doubles Conv and passes it down, reports the
        ''' undoubled factor, and then sends counts below 100 to the divisor method and all other
        ''' counts to the penetration curve.
        ''' </summary>
        Public Shared Function PointBearing(ByRef s As Soil, ByRef Nval As Double, ByRef Conv As Double, ByRef MyXML As MyXML_Result) As Double
            '7.3.3.2 single pile point resistance
            Dim conv2 As Double = Conv * 2
            MyXML.Add_SimpleEqual("m", "tsf", Conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            ' Strictly below 100 here, so a count of exactly 100 uses the high-count curve at 12
            ' inches of penetration.
            If Nval < 100 Then
                PointBearing = PointBearingNsmaller100(s, Nval, conv2, MyXML)
            Else
                ' 1200 / Nval equals 12 / Nval × 100, the same inches-per-100-blows conversion
                ' used for side resistance. For example, Nval 200 gives 6 inches.
                PointBearing = PointBearingHighNvals(1200 / Nval, conv2, MyXML)
            End If

        End Function

        ''' <summary>
        ''' Tip counterpart of SideShearNsmaller100. The divisor is 18.6 by default, 19.5 or 16.6
        ''' for clays depending on liquid limit, and 16.3 for silts and for sands with more than 20
        ''' percent fines.
        ''' </summary>
        Public Shared Function PointBearingNsmaller100(ByRef S As Soil, ByRef Nval As Double, ByRef Conv As Double, ByRef MyXML As MyXML_Result) As Double
            '7.3.3.2 single pile point resistance
            Dim Kb As Double = 18.6
            Select Case (S.SoilType)
                Case SoilProperties.enumSoilType.Clay

                    ' As for side resistance, a clay without a positive LLlimit keeps the default
                    ' divisor of 18.6 and writes no divisor line.
                    If S.LLlimit > 0 Then
                        If S.LLlimit > 50 Then
                            Kb = 19.5
                            MyXML.Add_SimpleEqual("c", "tx.b", "19.5", " for clays with liquid limit>50")
                        Else
                            Kb = 16.6
                            MyXML.Add_SimpleEqual("c", "tx.b", "16.6", " for clays with liquid limit <=50")
                        End If
                    End If

                Case SoilProperties.enumSoilType.sand
                    If S.PercentFines > 20 Then
                        Kb = 16.3
                        MyXML.Add_SimpleEqual("c", "tx.b", "16.3", " for sands with more than 20% fines")
                    Else
                        MyXML.Add_SimpleEqual("c", "tx.b", "18.6", " for sands")
                    End If
                Case SoilProperties.enumSoilType.Silt
                    Kb = 16.3
                    MyXML.Add_SimpleEqual("c", "tx.b", "16.3", " for silts")
                Case Else
                    MyXML.Add_SimpleEqual("c", "tx.b", "18.6", " for other soils")
            End Select

            ' PointBearing passes conv = 2 × Conv, so the net result is 4 × N × Conv / Kb.
            ' Example: a clean sand with Nval 50 and Conv 1 gives 4 × 50 / 18.6 ≈ 10.75.
            PointBearingNsmaller100 = 2 * Math.Max(Nval, 0.0) / Kb * Conv

            MyXML.Add_FractionTwoByOne("q", "point.ult.TexasCone", "", "2 N", "tx", "m", "TSF", "", "c", "tx.b",
                                   "", Math.Round(PointBearingNsmaller100, Project3D.GeneralInfo.RoundF + 1),
                                   "" + Project3D.GeneralInfo.UnitS + "(2 factor converts to ultimate resistance)")
        End Function

        ''' <summary>
        ''' Tip curve on inches per 100 blows. It is a flat 62 × conv at 2 inches or less, a flat 10
        ''' × conv at 8 inches or more, and a power law in between. The conversion factor is not
        ''' written here because PointBearing already reported it.
        ''' </summary>
        Public Shared Function PointBearingHighNvals(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            If inches <= 2 Then
                PointBearingHighNvals = 62 * conv
                MyXML.Add_TwoParameterMultiply("q", "point.ult.TexasCone", "2 x 31 ", "", "m", "TSF", Math.Round(PointBearingHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (2 for ultimate value)")
            ElseIf inches >= 8 Then
                PointBearingHighNvals = 10 * conv
                MyXML.Add_TwoParameterMultiply("q", "point.ult.TexasCone", "2 x 5 ", "", "m", "TSF", Math.Round(PointBearingHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 8 inch/100 bpf or more (2 for ultimate value)")
            Else
                ' Example: at 4 inches, 4^-1.001 ≈ 1 / 4.0055, so the result is 122.48 / 4.0055 ≈
                ' 30.58 × conv. Through PointBearing, with conv = 2 × Conv, that is about 61.2 ×
                ' Conv.
                PointBearingHighNvals = 122.48 * (inches ^ (-1.001)) * conv
                MyXML.Add_ThreeParameterMerge("q", "point.ult.TexasCone", "2 x", "", "", "", "", "61.24 m", "tsf", "", "", "N", "tx.d", "-1.001", "", Math.Round(PointBearingHighNvals, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            End If
        End Function

        ''' <summary>Compute pile side ultimate shear The returned units will be defined by conversion factor convert (kN or ksf). Rock values from Salman et. al. (2021)</summary>
        Public Shared Function SideShearULT_Salman(ByRef S As Soil, ByRef Nval As Double, ByRef Conv As Double, IsDrilled As Boolean, ByRef MyXML As MyXML_Result, ByRef MyRQD As Double, ForceHardShale As Boolean) As Double
            ' Same doubled factor as in SideShearULT. It reaches the rock-type curves as their
            ' conv argument.
            Dim Kd As Double = 2 * Conv
            ' Low counts follow exactly the standard path, including the 0.7 reduction for drilled
            ' piles. Only high counts use the rock-type curves.
            If Nval <= 100 Then
                'TXDOT mehtod commentary 7.3.3.3
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for smaller than 100 bpf:")
                MyXML.Add_SimpleText("Salman modifications not applicable, use standard TXdot graphs")
                SideShearULT_Salman = SideShearNsmaller100(S, Nval, Kd, MyXML)
                If IsDrilled = True Then
                    SideShearULT_Salman = SideShearULT_Salman * 0.7
                End If
            Else
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for high blow counts>= 100bpf modified by Salman et. al. 2021:")
                ' Same conversion as the standard method. Nval 300 gives 4 inches.
                Dim inchesper100bpf As Double = 12 / Nval * 100
                ' CInt rounds to the nearest integer, so an input such as -0.3 rounds to 0 and is
                ' kept, while -1 pulls S.RQD instead. Because MyRQD is ByRef, the caller's
                ' variable receives the soil RQD.
                If CInt(MyRQD) < 0 Then
                    MyRQD = S.RQD
                End If
                SideShearULT_Salman = SideShearHighNvals_Salman(S.RockExactType, inchesper100bpf, Kd, MyXML, MyRQD, ForceHardShale)
            End If
        End Function

        ''' <summary>
        ''' Routes high-count side resistance by rock type. Limestone, sandstone and shale have
        ''' their own curves, and every other type falls back to the standard SideShearHighNvals
        ''' curve. The RQD and the hard-shale override matter only on the shale branch.
        ''' </summary>
        Public Shared Function SideShearHighNvals_Salman(ByRef MyRockType As Integer, ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result, ByRef MyRQD As Double, ForceHardShale As Boolean) As Double
            'per 2021 Salman
            'bulletin 68 is not changed here
            Select Case MyRockType
                Case soilProperties.enumRockType.Limestone
                    SideShearHighNvals_Salman = SideShearHighNvals_Limestone(InchesPer100BPF, conv, MyXML)

                Case soilProperties.enumRockType.SHALE
                    SideShearHighNvals_Salman = SideShearHighNvals_Shale(InchesPer100BPF, conv, MyXML, MyRQD, ForceHardShale)
                Case soilProperties.enumRockType.sandstone
                    SideShearHighNvals_Salman = SideShearHighNvals_Sandstone(InchesPer100BPF, conv, MyXML)
                Case Else
                    'unchanged
                    SideShearHighNvals_Salman = SideShearHighNvals(InchesPer100BPF, conv, MyXML)
            End Select

        End Function

        ''' <summary>
        ''' Limestone side curve, with the same shape as the standard curve. It is flat at 10.5 ×
        ''' conv for 2 inches or less, flat at 2.55 × conv for 8 inches or more, and a power law in
        ''' between. Example: at 4 inches, 21.2889 / 4^1.019 ≈ 21.2889 / 4.107 ≈ 5.18 × conv.
        ''' </summary>
        Public Shared Function SideShearHighNvals_Limestone(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            MyXML.Add_SimpleEqual("m", "tsf", conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            If inches <= 2 Then
                SideShearHighNvals_Limestone = 10.5 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.Limestone", "3 x 3.5 ", "", "m", "TSF", Math.Round(SideShearHighNvals_Limestone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (3 for ultimate value)")
            ElseIf inches >= 8 Then
                SideShearHighNvals_Limestone = 2.55 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.Limestone", "3 x 0.85 ", "", "m", "TSF", Math.Round(SideShearHighNvals_Limestone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 8 inch/100 bpf or more (3 for ultimate value)")
            Else
                SideShearHighNvals_Limestone = 21.2889 * (inches ^ (-1.019)) * conv
                MyXML.Add_ThreeParameterMerge("t", "f.ult.Salman.Limestone", "3 x", "", "", "", "", "7.0963 m", "tsf", "", "", "N", "tx.d", "-1.019", "", Math.Round(SideShearHighNvals_Limestone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            End If
        End Function


        ''' <summary>
        ''' Sandstone side curve. It is flat at 13.05 × conv for 2 inches or less, flat at 2.55 ×
        ''' conv for 8 inches or more, and a power law in between. Example: at 4 inches, 29.4933 /
        ''' 4^1.151 ≈ 29.4933 / 4.931 ≈ 5.98 × conv.
        ''' </summary>
        Public Shared Function SideShearHighNvals_Sandstone(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            MyXML.Add_SimpleEqual("m", "tsf", conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            If inches <= 2 Then
                SideShearHighNvals_Sandstone = 13.049999999999999 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.Sandstone", "3 x 4.35 ", "", "m", "TSF", Math.Round(SideShearHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (3 for ultimate value)")
            ElseIf inches >= 8 Then
                SideShearHighNvals_Sandstone = 2.55 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.Sandstone", "3 x 0.85 ", "", "m", "TSF", Math.Round(SideShearHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 8 inch/100 bpf or more (3 for ultimate value)")
            Else
                SideShearHighNvals_Sandstone = 29.493299999999998 * (inches ^ (-1.151)) * conv
                MyXML.Add_ThreeParameterMerge("t", "f.ult.Salman.Sandstone", "3 x", "", "", "", "", "9.8311 m", "tsf", "", "", "N", "tx.d", "-1.151", "", Math.Round(SideShearHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            End If
        End Function

        ''' <summary>
        ''' Hard-shale side value. It is flat at 3.15 × conv up to 2 inches, flat at 1.8 × conv from
        ''' 8 inches, and between them passes the two end points to Find_VALinBetweenX. On a
        ''' straight line, 5 inches would give the midpoint, 2.475 × conv.
        ''' </summary>
        Public Shared Function SideShearHighNvals_HardShale(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            MyXML.Add_SimpleEqual("m", "tsf", conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            If inches <= 2 Then
                SideShearHighNvals_HardShale = 3.1500000000000004 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.HardShale", "3 x 4.2 ", "", "m", "TSF", Math.Round(SideShearHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (3 for ultimate value)")
            ElseIf inches >= 8 Then
                SideShearHighNvals_HardShale = 1.7999999999999998 * conv
                MyXML.Add_TwoParameterMultiply("t", "f.ult.Salman.HardShale", "3 x 0.6 ", "", "m", "TSF", Math.Round(SideShearHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 8 inch/100 bpf or more (3 for ultimate value)")
            Else
                'linear interpolation pg. 42 of document pointed to for 3.Sandstone Mudstone (the paper)
                SideShearHighNvals_HardShale = Find_VALinBetweenX(inches, 2, 3.1500000000000004 * conv, 8, 1.7999999999999998 * conv)
                MyXML.Add_SimpleEqual("t", "f.ult.Salman.HardShale", Math.Round(SideShearHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " linear interpolation between 2 and 8 inch/100 bpf or more (3 for ultimate value)")
            End If
        End Function

        ''' <summary>
        ''' Weathered shale side value, a constant 1.8 × conv that does not depend on penetration.
        ''' It serves as the RQD-0 end of the shale blend.
        ''' </summary>
        Public Shared Function SideShearHighNvals_WeatheredShale(ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double

            SideShearHighNvals_WeatheredShale = 1.7999999999999998 * conv
            MyXML.Add_SimpleEqual("t", "f.ult.Salman.WeatheredShale", Math.Round(SideShearHighNvals_WeatheredShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " independent of TXcone value")

        End Function

        ''' <summary>
        ''' Blends the hard-shale and weathered-shale side values by RQD. Full hard value is used at
        ''' RQD 100 or when ForceHardShale is set, and the pure weathered value at RQD 0. Between
        ''' those, the RQD goes to Find_VALinBetweenX with the weathered value at 0 and the hard
        ''' value at 100.
        ''' </summary>
        Public Shared Function SideShearHighNvals_Shale(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result, ByRef RQD As Double, ByRef ForceHardShale As Boolean) As Double
            'linear interpolation pg. 42 of document pointed to for 5.Shale (the paper)
            Dim RQDoriginal As Double = Math.Max(RQD, 0.0)
            Dim RQDused As Double = Math.Min(RQDoriginal, 100.0)
            Dim MyReturn As Double
            MyXML.Add_SimpleText("Linearly interpolate ultimate shear resistance between hard and weathered shale using RQD")
            ' Both end values are computed before the RQD test, so the report always contains the
            ' hard and weathered lines even when only one of them is used.
            Dim hard As Double = SideShearHighNvals_HardShale(InchesPer100BPF, conv, MyXML)
            Dim weath As Double = SideShearHighNvals_WeatheredShale(conv, MyXML)
            If (RQDused >= 100) Or (ForceHardShale = True) Then
                MyReturn = hard
            ElseIf RQDused = 0 Then
                MyReturn = weath
            Else
                ' Example with conv 1 and 2 inches or less: the hard value is 3.15 and the
                ' weathered value is 1.8. On a straight line, RQD 40 gives 1.8 + 0.4 × 1.35 =
                ' 2.34.
                MyReturn = Find_VALinBetweenX(RQDused, 0, weath, 100, hard)
            End If
            MyXML.Add_SimpleEqual("t", "f.ult.Salman.Shale", Math.Round(MyReturn, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            SideShearHighNvals_Shale = MyReturn
        End Function

        ''' <summary>
        ''' High-count tip routing. Shale blends hard and weathered tips by RQD, sandstone uses its
        ''' own curve, and every other rock type, limestone included, uses the standard
        ''' PointBearingHighNvals curve.
        ''' </summary>
        Public Shared Function PointBearingHighNvals_Salman(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result, ByRef MyRockType As Integer, ByRef MyRQD As Double, ForceHardShale As Boolean) As Double
            Select Case MyRockType
                Case soilProperties.enumRockType.SHALE
                    ' Both shale tip values are computed and logged before the RQD test, so the
                    ' report shows both regardless of which one is returned.
                    Dim harshale As Double = PointBearingHighNvals_HardShale(InchesPer100BPF, conv, MyXML)
                    Dim weathered As Double = PointBearingHighNvals_WeatheredShale(conv, MyXML)
                    ' The hard-shale tip applies from RQD 75 up. Below 75 the interpolation
                    ' spans 0 to 75, so it meets the full hard value at RQD 75.
                    If (MyRQD >= 75) Or (ForceHardShale = True) Then
                        Return harshale
                    Else
                        ' A negative RQD becomes 0, which selects the weathered end. RQD is not
                        ' capped above, but any value of 75 or more has already returned the hard
                        ' value.
                        Dim RQDused As Double = Math.Max(MyRQD, 0.0)
                        ' Example with 2 inches or less and conv 1: the weathered tip is 5.4 and
                        ' the hard tip is 45.3. On a straight line, RQD 30 lies 0.4 of the way,
                        ' giving 5.4 + 0.4 × 39.9 ≈ 21.36.
                        Dim MyReturn As Double = Find_VALinBetweenX(RQDused, 0, weathered, 75, harshale)
                        MyXML.Add_SimpleEqual("t", "f.ult.Salman.Shale", Math.Round(MyReturn, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " interpolated based on RQD")
                        Return MyReturn
                    End If
                Case soilProperties.enumRockType.sandstone
                    Return PointBearingHighNvals_Sandstone(InchesPer100BPF, conv, MyXML)
                Case Else
                    Return PointBearingHighNvals(InchesPer100BPF, conv, MyXML)
            End Select

        End Function

        ''' <summary>
        ''' Sandstone tip. It is flat at 100 × conv up to 2 inches. From 8 inches it is read from a
        ''' three-point tsf table. Between 2 and 8 inches it follows a power law capped at the
        ''' 2-inch value.
        ''' </summary>
        Public Shared Function PointBearingHighNvals_Sandstone(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            If inches <= 2 Then
                PointBearingHighNvals_Sandstone = 100 * conv
                MyXML.Add_TwoParameterMultiply("q", "point.ult.Salman.Sandtone", "2 x 50 ", "", "m", "TSF", Math.Round(PointBearingHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (2 for ultimate value)")
            ElseIf inches >= 8 Then
                PointBearingHighNvals_Sandstone = 10 * conv
                ' Table of penetration (8, 10, 12 inches) against tsf values. Find_VALatX receives
                ' the result variable, and whatever that variable then holds is multiplied by conv
                ' on the next line.
                Dim X_Val(2) As Double
                Dim Y_Val(2) As Double
                X_Val(0) = 8.0
                X_Val(1) = 10.0
                X_Val(2) = 12.0
                Y_Val(0) = 24
                Y_Val(1) = 22.7
                Y_Val(2) = 20.64
                Call Find_VALatX(X_Val, Y_Val, inches, PointBearingHighNvals_Sandstone, 0)
                PointBearingHighNvals_Sandstone = PointBearingHighNvals_Sandstone * conv
                MyXML.Add_SimpleEqual("q", "point.ult.Salman.Shale.Sandstone", Math.Round(PointBearingHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " interpolated")
            Else
                PointBearingHighNvals_Sandstone = 252.66 * (inches ^ (-1.312)) * conv
                ' The cap keeps the power law from exceeding the flat value near the lower limit.
                ' At 2.0 inches the formula gives 252.66 / 2^1.312 ≈ 252.66 / 2.483 ≈ 101.8 ×
                ' conv, which is held to 100 × conv.
                PointBearingHighNvals_Sandstone = Math.Min(PointBearingHighNvals_Sandstone, 100 * conv)
                MyXML.Add_ThreeParameterMerge("q", "point.ult.Salman.Sandstone", "2 x", "", "", "", "", "126.33 m", "tsf", "", "", "N", "tx.d", "-1.312", "", Math.Round(PointBearingHighNvals_Sandstone, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS)
            End If
        End Function

        ''' <summary>
        ''' Hard-shale tip. It is flat at 45.3 × conv up to 2 inches, uses the same 8 to 12 inch
        ''' table as sandstone from 8 inches, and between 2 and 8 inches reads an eight-point curve
        ''' that is doubled and converted.
        ''' </summary>
        Public Shared Function PointBearingHighNvals_HardShale(ByRef InchesPer100BPF As Double, ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            Dim inches As Double = InchesPer100BPF
            MyXML.Add_SimpleEqual("N", "tx.d", Math.Round(inches, 3), " inches per 100 blows from Texas Cone")
            If inches <= 2 Then
                PointBearingHighNvals_HardShale = 45.3 * conv
                MyXML.Add_TwoParameterMultiply("q", "point.ult.Salman.HardShale", "2 x 22.65 ", "", "m", "TSF", Math.Round(PointBearingHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " for 2 inch/100 bpf of less (2 for ultimate value)")
            ElseIf inches >= 8 Then
                PointBearingHighNvals_HardShale = 10 * conv
                Dim X_Val(2) As Double
                Dim Y_Val(2) As Double
                X_Val(0) = 8.0
                X_Val(1) = 10.0
                X_Val(2) = 12.0
                Y_Val(0) = 24
                Y_Val(1) = 22.7
                Y_Val(2) = 20.64
                Call Find_VALatX(X_Val, Y_Val, inches, PointBearingHighNvals_HardShale, 0)
                PointBearingHighNvals_HardShale = PointBearingHighNvals_HardShale * conv
                MyXML.Add_SimpleEqual("q", "point.ult.Salman.Shale.Sandstone", Math.Round(PointBearingHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " interpolated")
            Else
                'pg. 45 of 3.Sandstone Mudstone
                Dim Xvals(7) As Double
                Dim Yvals(7) As Double
                ' The x value 4.0 appears twice, with y values 16.0 then 12.5, so the tabulated
                ' curve steps down at 4 inches. The endpoint 22.65 at 2 inches matches the half
                ' value of the flat 45.3 limit.
                Xvals(0) = 2.0
                Xvals(1) = 2.35
                Xvals(2) = 4.0
                Xvals(3) = 4.0
                Xvals(4) = 5.0
                Xvals(5) = 6.0
                Xvals(6) = 7.0
                Xvals(7) = 8.0
                Yvals(0) = 22.65
                Yvals(1) = 20.0
                Yvals(2) = 16.0
                Yvals(3) = 12.5
                Yvals(4) = 10.75
                Yvals(5) = 9.75
                Yvals(6) = 8.75
                Yvals(7) = 8.0
                Call Find_VALatX(Xvals, Yvals, inches, PointBearingHighNvals_HardShale, 0)
                ' The table is in single tsf units, so it is doubled here as well as scaled by
                ' conv, which is itself already doubled by the caller.
                PointBearingHighNvals_HardShale = PointBearingHighNvals_HardShale * 2 * conv
                MyXML.Add_SimpleEqual("q", "point.ult.Salman.Shale.Sandstone", Math.Round(PointBearingHighNvals_HardShale, Project3D.GeneralInfo.RoundF + 1), Project3D.GeneralInfo.UnitS + " interpolated")
            End If
        End Function

        ''' <summary>
        ''' Weathered shale tip, a constant 5.4 × conv that does not depend on penetration. The
        ''' report line shows the expression rather than the numeric result.
        ''' </summary>
        Public Shared Function PointBearingHighNvals_WeatheredShale(ByRef conv As Double, ByRef MyXML As MyXML_Result) As Double
            PointBearingHighNvals_WeatheredShale = 5.3999999999999995 * conv
            MyXML.Add_SimpleEqual("q", "point.ult.ShaleWeathered", "Nc x c x FS = 9 x 0.6 ksf x 2", Project3D.GeneralInfo.UnitS + " conservative estimate")
        End Function

        ''' <summary>
        ''' Rock-type counterpart of PointBearing. Counts below 100 use the standard divisor method
        ''' with the doubled factor. Higher counts go to PointBearingHighNvals_Salman with an RQD
        ''' and the exact rock type.
        ''' </summary>
        Public Shared Function PointBearingSalman(ByRef s As Soil, ByRef Nval As Double, ByRef Conv As Double, ByRef MyXML As MyXML_Result, ByRef MyRQD As Double, ForceHardShale As Boolean) As Double
            Dim conv2 As Double = Conv * 2
            MyXML.Add_SimpleEqual("m", "tsf", Conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            If Nval < 100 Then
                PointBearingSalman = PointBearingNsmaller100(s, Nval, conv2, MyXML)
            Else
                ' A positive MyRQD overrides the soil RQD, and zero or negative values fall back
                ' to s.RQD. Unlike the side variant, MyRQD is not written back to the caller.
                Dim useRQD As Double = s.RQD
                If MyRQD > 0 Then
                    useRQD = MyRQD
                End If
                PointBearingSalman = PointBearingHighNvals_Salman(1200 / Nval, conv2, MyXML, s.RockExactType, useRQD, ForceHardShale)
            End If
        End Function


        ''' <summary>Compute pile side ultimate shear Salman et. al. (2024 FHWA Report). In this method if nVal<100, shear is from Texas Cone, otherwise in Rock, use the ForceQu. If Force Qu = false, than Qu is computed based on Texas Cone</summary>
        Public Shared Function SideShearULT_Salman2024(ByRef S As Soil, ByRef Nval As Double, ByRef Conv As Double, IsDrilled As Boolean, ByRef MyXML As MyXML_Result, ByRef MyRQD As Double, ByRef REC As Double, ByVal ForceSoilQU As Boolean, ByRef MyI As ProjectInformation, ByRef DontLimitTCP As Boolean) As Double
            ' Low counts reuse the standard divisor method and the 0.7 drilled reduction. Rock
            ' counts skip Conv entirely: the rock functions take their units from MyI.UnitSystem.
            Dim Kd As Double = 2 * Conv
            If Nval <= 100 Then
                'TXDOT mehtod commentary 7.3.3.3
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for smaller than 100 bpf:")
                MyXML.Add_SimpleText("Salman modifications not applicable, use standard TXdot graphs")
                SideShearULT_Salman2024 = SideShearNsmaller100(S, Nval, Kd, MyXML)
                If IsDrilled = True Then
                    SideShearULT_Salman2024 = SideShearULT_Salman2024 * 0.7
                End If
            Else
                MyXML.Add_SimpleText("Determine side resistance from TxDOT Texas Cone method for high blow counts>= 100bpf per Salman et. al. 2024:")

                ' ForceSoilQU picks the data source. False estimates qu from the cone penetration
                ' and RQD/REC, while True uses the layer's RockQu and selects the qu-based
                ' correlations.
                If ForceSoilQU = False Then
                    SideShearULT_Salman2024 = Fs_RockSalman2024FromTexasCone(S, Nval, MyRQD, REC, MyI, MyXML, ForceSoilQU, DontLimitTCP)
                Else ' use the soils qu
                    SideShearULT_Salman2024 = Fs_RockSalman2024FromQu(S, MyRQD, REC, MyI, MyXML, DontLimitTCP)
                End If
            End If
        End Function

        ''' <summary>Compute pile point ultimate resistance Salman et. al. (2024 FHWA Report), if Nval < 100, use TexasCone, in Rock in this method if nVal<100, tip is Texas Cone, otherwise in Rock, use the ForceQu. If Force Qu = false, than Qu is computed based on Texas Cone</summary>
        Public Shared Function PointBearingSalman2024(ByRef s As Soil, ByRef Nval As Double, ByRef Conv As Double, ByRef MyXML As MyXML_Result, ByRef MyRQD As Double, ByRef REC As Double, ForceSoilQu As Boolean, ByRef MyI As ProjectInformation, DontLimitTCP As Boolean) As Double
            ' The doubled factor is used only by the low-count divisor method. The rock functions
            ' handle their own units.
            Dim conv2 As Double = Conv * 2
            MyXML.Add_SimpleEqual("m", "tsf", Conv, " conversion factor from TSF to " + GeneralInfo.UnitS)
            If Nval < 100 Then
                PointBearingSalman2024 = PointBearingNsmaller100(s, Nval, conv2, MyXML)
            Else
                Dim useRQD As Double = s.RQD
                ' The same RQD override rule as PointBearingSalman: only a positive MyRQD replaces
                ' s.RQD.
                If MyRQD > 0 Then
                    useRQD = MyRQD
                End If

                If ForceSoilQu = False Then
                    PointBearingSalman2024 = Fb_RockSalman2024FromTexasCone(s, Nval, useRQD, REC, MyI, ForceSoilQu, MyXML, DontLimitTCP)
                Else ' use the soils qu
                    PointBearingSalman2024 = Fb_RockSalman2024FromQu(s, useRQD, REC, MyI, MyXML, DontLimitTCP)
                End If

            End If
        End Function

        Public Shared Function Fs_RockSalman2024FromQu(ByRef s As Soil, ByRef RQD1 As Double, ByRef REC1 As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, DontLimitTCP As Boolean) As Double
            ' Passing -1 as Nval makes the inches value 12 / -1 × 100 = -1200. The 2-inch floor
            ' leaves negative values alone, and only a negative inches value selects the qu
            ' correlations in fs_Salman2024.
            Return Fs_RockSalman2024FromTexasCone(s, -1, RQD1, REC1, MyI, MyXML, True, DontLimitTCP)
        End Function

        ''' <summary>Compute pile side resistance per Salman et. al. (2024 FHWA Report)if it is not a rock, use Texas Cone else, if ForceQU = False, side resistance from Texas Cone and REC/RQD, otherwise, side resistance calculated from QU</summary>
        Public Shared Function Fs_RockSalman2024FromTexasCone(ByRef s As Soil, ByRef Nval As Double, ByRef RQD1 As Double, ByRef REC1 As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ForceQUfromSoils As Boolean, DontLimitTCP As Boolean) As Double

            ' Soil types numbered below 5 return the -0.01 sentinel without any calculation.
            ' Callers can tell this result apart from a real resistance by its negative sign.
            If s.SoilType < 5 Then
                Return -1 * 0.01
            End If

            Dim defaultInch As Double = -1 * 0.01
            ' Only the listed rock types go on. Any other RockExactType returns the sentinel.
            Dim possibleRock As New List(Of Integer) From {soilProperties.enumRockType.Limestone, soilProperties.enumRockType.sandstone, soilProperties.enumRockType.SHALE, soilProperties.enumRockType.CoastalPlainChalk}
            If possibleRock.Contains(s.RockExactType) = False Then
                Return defaultInch
            End If

            ' Example: Nval 300 gives 4 inches, and Nval 1000 gives 1.2 inches, which the floor
            ' below raises to 2. The qu entry point passes -1, which gives -1200.
            Dim TCP_inchesPer100bpf As Double = 12 / Nval * 100
            If DontLimitTCP = False AndAlso TCP_inchesPer100bpf >= 0 Then
                ' The -1200 coming from the qu entry point is kept negative. 600 blows
                ' gives exactly 2, and any higher count is held at 2.
                TCP_inchesPer100bpf = Math.Max(TCP_inchesPer100bpf, 2.0)
            End If
            Dim MyROCKTYPE As Integer = s.RockExactType
            Dim UserRQD As Double = RQD1
            ' An RQD of zero or less falls back to the layer value. The sentinel is returned only
            ' if the layer value is also negative, so a layer RQD of 0 is accepted.
            If UserRQD <= 0 Then
                UserRQD = s.RQD
            End If
            If UserRQD < 0 Then
                Return defaultInch
            End If
            ' A negative moisture content returns the sentinel, even on the qu path where the
            ' correlations do not use it.
            Dim UserMC As Double = s.MC
            If UserMC < 0 Then
                Return defaultInch
            End If
            ' REC falls back only when negative, so an explicit 0 is kept, unlike RQD.
            Dim UserREC As Double = REC1
            If UserREC < 0 Then
                UserREC = s.REC
            End If
            If UserREC < 0 Then
                Return defaultInch
            End If
            ' Recovery is raised to at least RQD. Example: REC 60 with RQD 75 becomes 75.
            UserREC = Math.Max(UserREC, UserRQD) ' no funky stuff
            ' Shale or chalk with RockQuality above 3, or with RQD below 50, is reclassified to
            ' -1. Qun_FromTCP and fs_Salman2024 then branch on -1 instead of on shale or chalk.
            If MyROCKTYPE = soilProperties.enumRockType.SHALE Or MyROCKTYPE = soilProperties.enumRockType.CoastalPlainChalk Then
                If s.RockQuality > 3 Then
                    MyROCKTYPE = -1
                End If
                If UserRQD < 50 Then
                    MyROCKTYPE = -1
                End If
            End If

            ' For unit systems above 1, unit weight and RockQu are converted with the convertor
            ' that DetermineUnitConvertor returns for system 1. The correlations therefore run in
            ' that system's units, and the result is scaled back by 1 / S.
            Dim TempGD As Double = s.gd
            Dim unitSfactor As Double = 1
            Dim F As Double = s.RockQu
            Dim MyUnitSConvertor As UnitConversion
            If MyI.UnitSystem > 1 Then
                MyUnitSConvertor = DetermineUnitConvertor(MyI.UnitSystem, 1)
                TempGD = TempGD * MyUnitSConvertor.g
                unitSfactor = 1 / MyUnitSConvertor.S
                F = F * MyUnitSConvertor.S
            End If

            ' On the cone path, RockQu is replaced by the estimate from penetration, RQD, REC,
            ' moisture content and unit weight. On the qu path, the converted RockQu is kept.
            If ForceQUfromSoils = False Then
                F = Qun_FromTCP(MyROCKTYPE, TCP_inchesPer100bpf, UserRQD, UserREC, UserMC, TempGD, MyXML) ' in F units (Ksf by our conversion)
            End If
            ' qu is floored at 25 after either source, so a missing or very small strength still
            ' feeds the correlations a positive value.
            F = Math.Max(F, 25)

            ' The inches value is passed unchanged, so a negative value from the qu entry point
            ' selects the qu branch inside fs_Salman2024.
            Dim Salman2024pointshearKsf As Double = fs_Salman2024(MyROCKTYPE, TCP_inchesPer100bpf, F, UserRQD, UserREC, MyXML)
            Return Salman2024pointshearKsf * unitSfactor   '2024 salman point shear in Ksf for Texas units, tonnes/m3 for metric units

        End Function

        Public Shared Function Fb_RockSalman2024FromQu(ByRef s As Soil, ByRef RQD1 As Double, ByRef REC1 As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, DontLimitTCP As Boolean) As Double
            ' Nval -1 gives -1200 inches. The floor leaves that value negative, so the qu
            ' correlations in fb_Salman2024 are reached.
            Return Fb_RockSalman2024FromTexasCone(s, -1, RQD1, REC1, MyI, True, MyXML, DontLimitTCP)
        End Function

        ''' <summary>Compute pile tip resistance per Salman et. al. (2024 FHWA Report) if it is not a rock, use Texas Cone else, if ForceQU = False, tip resistance from Texas Cone and REC/RQD, otherwise, tip resistance calculated from QU</summary>
        Public Shared Function Fb_RockSalman2024FromTexasCone(ByRef s As Soil, ByRef Nval As Double, ByRef RQD1 As Double, ByRef REC1 As Double, ByRef MyI As ProjectInformation, ForceQUfromSoils As Boolean, ByRef MyXML As MyXML_Result, DontLimitTCP As Boolean) As Double
            ' Tip counterpart of the side function above. It applies the same guards, the same
            ' sentinel, the same RQD/REC fallbacks and the same unit handling.
            If s.SoilType < 5 Then
                Return -1 * 0.01
            End If
            Dim defaultInch As Double = -1 * 0.01
            Dim possibleRock As New List(Of Integer) From {soilProperties.enumRockType.Limestone, soilProperties.enumRockType.sandstone, soilProperties.enumRockType.SHALE, soilProperties.enumRockType.CoastalPlainChalk}
            If possibleRock.Contains(s.RockExactType) = False Then
                Return defaultInch
            End If

            ' The same inches conversion and 2-inch floor as the side path. The -1200 from the qu
            ' entry point stays negative.
            Dim TCP_inchesPer100bpf = 12 / Nval * 100
            If DontLimitTCP = False AndAlso TCP_inchesPer100bpf >= 0 Then
                TCP_inchesPer100bpf = Math.Max(TCP_inchesPer100bpf, 2.0)
            End If
            ' Unlike the side path, shale and chalk are not reclassified by RockQuality or RQD
            ' here, so fb_Salman2024 always sees the layer's own rock type.
            Dim MyROCKTYPE As Integer = s.RockExactType

            Dim UserRQD As Double = RQD1
            If UserRQD <= 0 Then
                UserRQD = s.RQD
            End If
            If UserRQD < 0 Then
                Return defaultInch
            End If
            Dim UserMC As Double = s.MC
            If UserMC < 0 Then
                Return defaultInch
            End If
            Dim UserREC As Double = REC1
            If UserREC < 0 Then
                UserREC = s.REC
            End If
            If UserREC < 0 Then
                Return defaultInch
            End If
            UserREC = Math.Max(UserREC, UserRQD) ' no funky stuff

            Dim TempGD As Double = s.gd
            Dim unitSfactor As Double = 1
            Dim F As Double = s.RockQu
            Dim MyUnitSConvertor As UnitConversion
            If MyI.UnitSystem > 1 Then
                MyUnitSConvertor = DetermineUnitConvertor(MyI.UnitSystem, 1)
                TempGD = TempGD * MyUnitSConvertor.g
                unitSfactor = 1 / MyUnitSConvertor.S
                F = F * MyUnitSConvertor.S
            End If

            If ForceQUfromSoils = False Then
                F = Qun_FromTCP(MyROCKTYPE, TCP_inchesPer100bpf, UserRQD, UserREC, UserMC, TempGD, MyXML) ' in F units (Ksf by our conversion)
            End If

            ' The same 25 floor on qu. With the qu correlations for sandstone and shale, this puts
            ' the tip at no less than 2.5 × 25 = 62.5 before unit scaling.
            F = Math.Max(F, 25)

            ' A negative inches value selects the qu branch in fb_Salman2024, and a non-negative
            ' one selects the penetration branch.
            Dim Salman2024pointshearKsf As Double = fb_Salman2024(MyROCKTYPE, TCP_inchesPer100bpf, F, UserRQD, UserREC, MyXML)

            Return Salman2024pointshearKsf * unitSfactor   '2024 salman point shear in Ksf for Texas units, tonnes/m3 for metric units

        End Function

        ''' <summary>
        ''' Estimates cone penetration in inches per 100 blows from qu and RQD, the reverse
        ''' direction of Qun_FromTCP. Limestone and sandstone share one power law, shale and chalk
        ''' use rational functions, and other types use a separate power law.
        ''' </summary>
        Public Shared Function TCP_penetrationInchesSalman(ByRef ROCKTYPE As Integer, ByRef Qun_ksf As Double, ByRef RQD As Double, ByRef MC As Double, ByRef MyXML As MyXML_Result) As Double
            Dim Ninchesper100bpf As Double
            Select Case ROCKTYPE
                Case soilProperties.enumRockType.Limestone
                    Dim M As Double = 315100
                    Dim bm As Double = -1.331
                    Dim bn As Double = -0.8171
                    ' Example: qu 1000 and RQD 80 give 315100 × 1000^-1.331 × 80^-0.8171 ≈ 315100
                    ' × 1.016e-4 × 0.0279 ≈ 0.89 inches.
                    Ninchesper100bpf = M * (Qun_ksf ^ bm) * (RQD ^ bn)
                Case soilProperties.enumRockType.sandstone
                    Dim M As Double = 315100
                    Dim bm As Double = -1.331
                    Dim bn As Double = -0.8171
                    Ninchesper100bpf = M * (Qun_ksf ^ bm) * (RQD ^ bn)
                    ' Weak or fractured sandstone (qu below 180 or RQD below 50) is set to 12
                    ' inches, overriding the power law.
                    If Qun_ksf < 180 Or RQD < 50 Then
                        Ninchesper100bpf = 12.0
                    End If
                Case soilProperties.enumRockType.SHALE
                    Dim a1 As Double = 4.189
                    Dim a2 As Double = 0.07353
                    Dim a3 As Double = 0.02168
                    Dim a4 As Double = 0.05593
                    Dim a5 As Double = -0.008081
                    ' A rational function in qu and RQD. Its denominator grows with qu, so
                    ' penetration levels off as strength rises.
                    Ninchesper100bpf = (a1 + a2 * Qun_ksf + a3 * RQD) / (1 + a4 * Qun_ksf + a5 * RQD)
                Case soilProperties.enumRockType.CoastalPlainChalk
                    Dim a1 As Double = 2.005
                    Dim a2 As Double = 0.002026
                    Dim a3 As Double = -0.02687
                    Dim a4 As Double = 0.001929
                    Dim a5 As Double = -0.01378
                    Ninchesper100bpf = (a1 + a2 * Qun_ksf + a3 * RQD) / (1 + a4 * Qun_ksf + a5 * RQD)
                    ' The chalk value is computed first, but weak or fractured chalk (qu below 10
                    ' or RQD below 50) returns 12 inches directly.
                    If Qun_ksf < 10 Or RQD < 50 Then  ' assume not rock
                        Return 12.0
                    End If

                Case Else
                    'sandstone, limeston, mauroy, flint limeston (FL), and hard Marl
                    Dim M As Double = 4.433
                    Dim bM As Double = -0.3063
                    Dim bN As Double = 0.1056
                    Ninchesper100bpf = M * (Qun_ksf ^ bM) * (RQD ^ bN)
            End Select

            Return Ninchesper100bpf

        End Function


        ''' <summary>
        ''' Estimates unconfined strength from cone penetration. Limestone, sandstone and other
        ''' types use products of powers of penetration, moisture content, unit weight and recovery,
        ''' with limestone adding a constant term. Shale uses penetration and RQD only, and chalk
        ''' uses penetration alone.
        ''' </summary>
        Public Shared Function Qun_FromTCP(ByRef ROCKTYPE As Integer, ByRef TCP As Double, ByRef RQD As Double, ByRef REC As Double, ByRef MC As Double, ByRef gd As Double, ByRef MyXML As MyXML_Result) As Double
            Dim cn As Double, bN As Double, bRQD As Double, bGD As Double, bREC As Double
            Select Case ROCKTYPE
                Case soilProperties.enumRockType.Limestone
                    Dim ln_g As Double = -115.8
                    bN = -0.1312
                    bRQD = -0.4487
                    bGD = 1.476
                    bREC = -0.07384

                    Qun_FromTCP = ln_g + (TCP ^ bN) * (MC ^ bRQD) * (gd ^ bGD) * (REC ^ bREC)
                Case soilProperties.enumRockType.sandstone
                    cn = 0.000008226
                    bN = -0.1167
                    bRQD = -0.7056
                    bGD = 3.377
                    bREC = 0.3998
                    Qun_FromTCP = cn * (TCP ^ bN) * (MC ^ bRQD) * (gd ^ bGD) * (REC ^ bREC)
                Case soilProperties.enumRockType.SHALE
                    'currently this is only available in FHWA bulletin 68
                    cn = 7962
                    bN = -0.3831
                    bRQD = -1.134

                    ' Example: 4 inches and RQD 80 give 7962 × 4^-0.3831 × 80^-1.134 ≈ 7962 ×
                    ' 0.588 × 0.00695 ≈ 32.5.
                    Qun_FromTCP = cn * ((TCP) ^ bN) * ((RQD) ^ bRQD)

                Case soilProperties.enumRockType.CoastalPlainChalk
                    'currently this is only available in FHWA bulletin 68
                    Qun_FromTCP = 9600 / (TCP * 80)
                Case Else 'greater confidence with sandstone, limeston, mauroy, flint limeston (FL), and hard Marl
                    cn = 0.0000001129
                    bN = -0.227
                    bRQD = -0.2927
                    bGD = 4.818
                    bREC = -0.3632

                    Qun_FromTCP = cn * (TCP ^ bN) * (MC ^ bRQD) * (gd ^ bGD) * (REC ^ bREC)
            End Select

        End Function


        ''' <summary>
        ''' Side-resistance correlations. A negative TCP selects the qu-based form for each rock
        ''' type, and zero or positive TCP selects the penetration form. The code -1 from the
        ''' reclassification in Fs_RockSalman2024FromTexasCone reaches the Case Else forms.
        ''' </summary>
        Public Shared Function fs_Salman2024(ByRef ROCKTYPE As Double, ByRef TCP As Double, ByRef QUN As Double, ByRef RQD As Double, ByRef REC As Double, ByRef MyXML As MyXML_Result) As Double
            Select Case ROCKTYPE
                Case soilProperties.enumRockType.Limestone
                    If TCP < 0 Then  'QU correlation
                        Dim cfs As Double = 2002
                        Dim c1 As Double = -457000000.0
                        Dim c2 As Double = 347700
                        Dim c3 As Double = 9116000.0
                        Dim c4 As Double = -4109000.0
                        fs_Salman2024 = cfs * (QUN * REC * RQD) / (c1 + c2 * QUN + c3 * REC + c4 * RQD)
                    Else 'TCPcorrelation
                        ' Limestone and sandstone use identical penetration coefficients. Example:
                        ' TCP 2 and RQD 80 give 0.2004 × 0.913 × 139.6 ≈ 25.5.
                        Dim cfs As Double = 0.2004
                        Dim c1 As Double = -0.1312
                        Dim c2 As Double = 1.127
                        fs_Salman2024 = cfs * (TCP ^ c1) * (RQD ^ c2)
                    End If
                Case soilProperties.enumRockType.sandstone
                    If TCP < 0 Then  'QU correlation
                        Dim cfs As Double = 0.001279
                        Dim c1 As Double = 1304
                        Dim c2 As Double = -0.1721
                        Dim c3 As Double = 5.461
                        Dim c4 As Double = -16.48
                        fs_Salman2024 = cfs * QUN * REC * RQD / (c1 + c2 * QUN + c3 * REC + c4 * RQD)
                    Else  'TCPcorrelation
                        Dim cfs As Double = 0.2004
                        Dim c1 As Double = -0.1312
                        Dim c2 As Double = 1.127
                        fs_Salman2024 = cfs * (TCP ^ c1) * (RQD ^ c2)
                    End If
                Case soilProperties.enumRockType.SHALE, soilProperties.enumRockType.CoastalPlainChalk
                    If TCP < 0 Then
                        'limited range of applicability (small number of data points; <0.10 < RQD < 0.50; 10 < Qu < 800 [tsf]).
                        Dim cfs As Double = 7.117
                        Dim c1 As Double = 1.413
                        Dim c2 As Double = 0.07491
                        ' A logistic curve in qu that rises toward 7.117 as strength grows. At the
                        ' 25 floor, exp(-1.873) ≈ 0.154, so the result is 7.117 / (1 + 0.217) ≈
                        ' 5.85.
                        fs_Salman2024 = cfs / (1 + c1 * Math.Exp(-c2 * QUN))

                    Else 'TCPcorrelation
                        Dim cfs As Double = -0.06359
                        Dim c1 As Double = 0.0003614
                        Dim c2 As Double = 0.0008681
                        Dim c3 As Double = -0.0002725
                        Dim c4 As Double = 0.1603
                        ' A sum of squared terms plus a constant. Penetration enters with a
                        ' negative weight, so side resistance falls as penetration grows when the
                        ' other inputs are held fixed.
                        fs_Salman2024 = cfs * TCP ^ 2 + c1 * QUN ^ 2 + c2 * REC ^ 2 + c3 * RQD ^ 2 + c4
                    End If
                Case Else
                    If TCP < 0 Then  'QU correlation
                        Dim cfs As Double = 11.96
                        Dim c1 As Double = 1.056
                        Dim c2 As Double = -1.162
                        ' Combines an exponential term, 1.056^qu, with a power term, qu^-1.162.
                        ' For large qu the exponential term dominates.
                        fs_Salman2024 = cfs * (c1 ^ QUN) * (QUN ^ c2)
                    Else  'TCP correlation
                        Dim cfs As Double = -2209000000.0
                        Dim c1 As Double = 211700000.0
                        Dim c2 As Double = 5061000.0
                        Dim c3 As Double = 20820000.0

                        fs_Salman2024 = (TCP ^ 2 * REC ^ 2 * RQD ^ 2) / (cfs + c1 * TCP + c2 * REC + c3 * RQD)
                    End If
            End Select
        End Function
        ''' <summary>returns Ksf for Texas units, tonnes/m2 for metric units</summary>
        Public Shared Function fb_Salman2024(ByRef ROCKTYPE As Double, ByRef TCP As Double, ByRef QUN As Double, ByRef RQD As Double, ByRef REC As Double, ByRef MyXML As MyXML_Result) As Double
            Select Case ROCKTYPE
                Case soilProperties.enumRockType.Limestone
                    If TCP < 0 Then   'QU correlation
                        Dim cfs As Double = 611.5
                        Dim c1 As Double = -211.2
                        Dim c2 As Double = -0.0098138
                        ' Rises toward 611.5 as qu grows. At the 25 floor, exp(-211.2 / 25) ≈
                        ' 2.1e-4, giving about 0.13.
                        fb_Salman2024 = cfs * Math.Exp(c1 / QUN)
                    Else    'TCP correlation
                        Dim cfs As Double = 264.3
                        Dim c1 As Double = -1.152
                        ' Example: TCP 2 gives 264.3 / 2^1.152 ≈ 264.3 / 2.222 ≈ 118.9.
                        fb_Salman2024 = cfs * TCP ^ c1
                    End If
                Case soilProperties.enumRockType.sandstone
                    If TCP < 0 Then   'QU correlation
                        ' The tip is a fixed multiple of qu. With the 25 floor applied upstream,
                        ' the minimum is 62.5.
                        fb_Salman2024 = 2.5 * QUN
                    Else    'TCP correlation
                        Dim cfs As Double = 7.849
                        Dim c1 As Double = -1654
                        Dim c2 As Double = 425.1
                        Dim c3 As Double = 8.402
                        Dim c4 As Double = 9.072
                        fb_Salman2024 = cfs * (TCP * REC * RQD) / (c1 + c2 * TCP + c3 * REC + c4 * RQD)
                    End If
                Case soilProperties.enumRockType.SHALE
                    'very limited applicability to small number of data points (Qu < 350 [tsf]);
                    If TCP < 0 Then   'QU correlation
                        fb_Salman2024 = 2.5 * QUN
                    Else    'TCP correlation
                        Dim cfs As Double = 8733
                        Dim c1 As Double = -2535000.0
                        Dim c2 As Double = 1014000.0
                        Dim c3 As Double = 16230
                        Dim c4 As Double = 7584
                        ' The same rational form as the sandstone penetration correlation, but
                        ' with larger coefficients.
                        fb_Salman2024 = cfs * (TCP * REC * RQD) / (c1 + c2 * TCP + c3 * REC + c4 * RQD)
                    End If
            End Select
        End Function
    End Class
End Module
