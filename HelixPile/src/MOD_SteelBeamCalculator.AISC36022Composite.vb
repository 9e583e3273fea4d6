' Computes the design axial compressive strength of a composite steel and concrete member, and
' also sets general shear capacities for several steel section types, appending every intermediate
' result to an XML result report so the order of calls fixes the order of report lines. The main
' function gets effective flexural stiffness about each axis, turns each into an elastic buckling
' load, and compares the smaller with a nominal squash load. For sections flagged as encased, that
' squash load is replaced by the smaller of two per-axis values graded by compactness class and
' slenderness. The chosen curve result is capped at the full squash load and then scaled by the
' code's resistance factor.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Returns the factored composite axial strength. For example, with Pno = 1000 and Pe =
        ''' 2000, rat1 = 0.5 and Pc = 1000 × 0.658^0.5 ≈ 811.2; with Pe = 300 and Pno = 1000, rat1 ≈
        ''' 3.33, so Pc = 0.877 × 300 = 263.1. Both results are then capped and multiplied by
        ''' MyC.Ra.
        ''' </summary>
        Public Function AISC_360_22_Pe_Composite(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As Steel_Code, ByRef ClassTypeAxial As Integer) As Double

            ' Each stiffness call recomputes and re-reports its concrete coefficient, so the C1 or
            ' C3 lines appear once per axis in the report.
            Dim EIeffectiveXX = AISC_360_22_EIeffective_XX(MyS, MyS.Erebar, MyI, MyXML)
            Dim EIeffectiveYY = AISC_360_22_EIeffective_YY(MyS, MyS.Erebar, MyI, MyXML)

            Dim KL_X = MyB.Lx * MyB.Kx
            Dim KL_Y = MyB.Ly * MyB.Ky

            ' Euler load per axis, with ConvFY and ConvLD converting the stiffness and length
            ' units into the force unit used for the report.
            Dim Pe_X = (Math.PI ^ 2) * EIeffectiveXX * MyI.ConvFY / ((KL_X * MyI.ConvLD) ^ 2)
            Dim Pe_Y = (Math.PI ^ 2) * EIeffectiveYY * MyI.ConvFY / ((KL_Y * MyI.ConvLD) ^ 2)

            With MyXML
                .Add_FractionTwoByOne(
                    "P", "ex", "EI", "eff.xx", "", GREEK_PI, "", "2", "L", "x", "2",
                    Math.Round(Pe_X, MyI.RoundF), MyI.UnitF & " elastic buckling strength")
                .Add_FractionTwoByOne(
                    "P", "ey", "EI", "eff.yy", "", GREEK_PI, "", "2", "L", "y", "2",
                    Math.Round(Pe_Y, MyI.RoundF), MyI.UnitF & " elastic buckling strength")
            End With

            ' The weaker axis governs, so only the smaller buckling load is carried forward.
            Dim Pe = Math.Min(Pe_X, Pe_Y)
            With MyXML
                .Add_TwoParameterMinComma("P", "e", "P", "ex", "P", "ey", Math.Round(Pe, MyI.RoundF), MyI.UnitF)
            End With

            ' Full squash load using the entire steel, rebar and 0.85 fc concrete contributions.
            Dim Py = MyS.Fy * MyS.A + MyS.FyRebar * MyS.Asr + 0.85 * MyS.fc * MyS.Ac

            ' Kept separately because Py may be overwritten in the encased branch, while this
            ' value stays the upper cap on Pc.
            Dim MaxPy = Py
            With MyXML
                .Add_SimpleEqual(
                    "P", "no.max", "Fy As + Fy.rebar As.rebar + 0.85 Fc Aconc = " & Math.Round(Py, MyI.RoundF), MyI.UnitF)
            End With

            ' Without encasement, the full squash load above is used unchanged as Pno.
            If MyS.IsEncased = False Then
                With MyXML
                    .Add_SimpleEqual("P", "no", "Pno.max", " section is not encased")
                End With
            Else
                ' The Boolean selects the axis: True gives the x slenderness, False the y
                ' slenderness.
                Dim LamdaCompositeX = AISC_360_22_LamdaComposite(MyS, True, MyXML)
                Dim LamdaCompositeY = AISC_360_22_LamdaComposite(MyS, False, MyXML)

                Dim LamdaPcComp = AISC_360_22_Composite_LamdaP_Compression(MyS, MyXML)
                Dim LamdaRcComp = AISC_360_22_Composite_LamdaR_Compression(MyS, MyXML)

                ' Both axes share the same class and limits; only the slenderness differs, so a
                ' noncompact or slender result can differ by axis.
                Dim PnoX = AISC_360_22_Pno_FilleSection(MyS, ClassTypeAxial, MyI, MyXML, LamdaCompositeX, LamdaPcComp, LamdaRcComp, MyC, "x")
                Dim PnoY = AISC_360_22_Pno_FilleSection(MyS, ClassTypeAxial, MyI, MyXML, LamdaCompositeY, LamdaPcComp, LamdaRcComp, MyC, "y")

                Py = Math.Min(PnoX, PnoY)
                With MyXML
                    .Add_TwoParameterMinComma("P", "no", "P", "no.x", "P", "no.y", Math.Round(Py, MyI.RoundF), MyI.UnitF)
                End With
            End If

            Dim rat1 = Py / Pe
            With MyXML
                .Add_FractionSimple("rat", "1", "P", "no", "P", "e", Math.Round(rat1, 3), " ")
            End With

            Dim Pc As Double
            ' The inelastic curve applies up to a ratio of 2.25; above it the elastic branch uses
            ' the buckling load directly.
            If rat1 <= 2.25 Then
                Pc = Py * (0.658 ^ rat1)

                With MyXML
                    .Add_TwoParameterMultiply("P", "ec", "P", "no", "0.658 ^ rat1", "", Math.Round(Pc, MyI.RoundF), MyI.UnitF & " for rat1 smaller equal to 2.25")
                End With
                ' Needed in the encased branch, where Pno comes from a different formula and is
                ' not guaranteed to stay below the full squash load.
                Pc = Math.Min(Pc, MaxPy)
                With MyXML
                    .Add_TwoParameterMinComma("P", "ec", "P", "ec", "P", "no.max", Math.Round(Pc, MyI.RoundF), MyI.UnitF)
                End With
            Else
                ' Elastic branch, computed as 0.877 times the elastic buckling load Pe.
                Pc = 0.877 * Pe

                With MyXML
                    .Add_TwoParameterMultiply("P", "ec", "0.877", "", "P", "no", Math.Round(Pc, MyI.RoundF), MyI.UnitF & " for rat1 greater than 2.25")
                End With

                Pc = Math.Min(Pc, MaxPy)

                With MyXML
                    .Add_TwoParameterMinComma("P", "ec", "P", "ec", "P", "no.max", Math.Round(Pc, MyI.RoundF), MyI.UnitF)
                End With
            End If

            ' Ra is the code's resistance factor, applied once after both branches.
            Pc *= MyC.Ra

            With MyXML
                .Add_TwoParameterMultiply("P", "e.composite", GREEK_PHI, "a", "P", "ec", Math.Round(Pc, MyI.RoundF), MyI.UnitF)
            End With

            AISC_360_22_Pe_Composite = Pc

        End Function

        ''' <summary>
        ''' Sums steel, rebar and concrete stiffness about the x axis, with the concrete term
        ''' reduced by C3 for encased sections and by C1 otherwise. The rebar modulus comes from the
        ''' argument rather than from MyS.
        ''' </summary>
        Public Function AISC_360_22_EIeffective_XX(ByRef MyS As SteelBeam, ByRef Erebar As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

            Dim C1 As Double
            If MyS.IsEncased = True Then
                C1 = AISC_360_22_C3(MyS, MyXML)
            Else
                C1 = AISC_360_22_C1(MyS, MyXML)
            End If

            Dim res_EIxx = MyS.E * MyS.Ixx + Erebar * MyS.Isr_xx + C1 * MyS.Ec * MyS.Ic_xx

            With MyXML
                .Add_SimpleEqual("EI", "eff.xx", "E.steel Ixx.steel + E.rebar Ixx.rebar + c1 E.conc x Ixx.conc = " & Math.Round(res_EIxx, MyI.RoundIX), MyI.UnitFy & " x " & MyI.UnitI)
            End With

            Return res_EIxx

        End Function

        ''' <summary>
        ''' Mirrors the x-axis version using the y-axis moments of inertia.
        ''' </summary>
        Public Function AISC_360_22_EIeffective_YY(ByRef MyS As SteelBeam, ByRef Erebar As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

            Dim C1 As Double
            If MyS.IsEncased = True Then
                C1 = AISC_360_22_C3(MyS, MyXML)
            Else
                C1 = AISC_360_22_C1(MyS, MyXML)
            End If

            Dim res_EIyy = MyS.E * MyS.Iyy + Erebar * MyS.Isr_yy + C1 * MyS.Ec * MyS.Ic_yy

            With MyXML
                .Add_SimpleEqual("EI", "eff.yy", "E.steel Iyy.steel + E.rebar Iyy.rebar + c1 E.conc x Iyy.conc = " & Math.Round(res_EIyy, MyI.RoundIX), MyI.UnitFy & " x " & MyI.UnitI)
            End With

            Return res_EIyy

        End Function

        ''' <summary>
        ''' For example, A = 10, Asr = 2 and Ac = 100 give 0.25 + 3 × 12/112 ≈ 0.571, which is below
        ''' the 0.7 cap and so is kept.
        ''' </summary>
        Public Function AISC_360_22_C1(ByRef MyS As SteelBeam, ByRef MyXML As MyXML_Result) As Double

            'Filled section C1 Eq. I2-6
            Dim C1 = 0.25 + 3 * (MyS.A + MyS.Asr) / (MyS.A + MyS.Asr + MyS.Ac)

            With MyXML
                .Add_OneParameterMergeTwoParameterFraction(
                    "c", "1", "0.25", "", "+", "A + A", "sr", "A + A.sr + A", "c", Math.Round(C1, 3), " Eq. I2-6 for external steel section")
            End With

            ' Caps the coefficient so heavily reinforced sections cannot claim more than 0.7 of
            ' the concrete stiffness.
            C1 = Math.Min(C1, 0.7)

            With MyXML
                .Add_TwoParameterMinComma("c", "1", "c", "1", "0.7", "", Math.Round(C1, 3), "")
            End With

            Return C1

        End Function

        ''' <summary>
        ''' Same steel ratio as C1 but with a 0.45 base and a 0.9 cap; the example areas used for C1
        ''' give 0.45 + 0.321 ≈ 0.771, which is kept.
        ''' </summary>
        Public Function AISC_360_22_C3(ByRef MyS As SteelBeam, ByRef MyXML As MyXML_Result) As Double

            Dim C3 = 0.45 + 3 * (MyS.A + MyS.Asr) / (MyS.A + MyS.Asr + MyS.Ac)

            With MyXML
                .Add_OneParameterMergeTwoParameterFraction(
                    "c", "3", "0.45", "", "+", "A + A", "sr", "A + A.sr + A", "c", Math.Round(C3, 3), " Eq. I2-13 for encased section")
            End With

            C3 = Math.Min(C3, 0.9)

            With MyXML
                .Add_TwoParameterMinComma("c", "3", "c", "3", "0.9", "", Math.Round(C3, 3), "")
            End With

            Return C3

        End Function

        ''' <summary>
        ''' Returns the nominal squash strength for one axis by class: 0 compact, 1 noncompact, any
        ''' other value slender. MySubscript only labels report lines.
        ''' </summary>
        Public Function AISC_360_22_Pno_FilleSection(ByRef MyS As SteelBeam, ByRef ClassType As Integer, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef myLamda As Double, ByRef lamda_pc As Double, ByRef lamda_rc As Double, ByRef MyC As Steel_Code, ByRef MySubscript As String) As Double

            Dim C_2 = 0.85
            ' Type 1 sections use 0.95 for the concrete factor; every other type uses 0.85.
            If MyS.Type = 1 Then C_2 = 0.95

            With MyXML
                .Add_SimpleEqual("c", "2", Math.Round(C_2, 3), " section I2 pg. 16.1-98")
            End With

            ' Rebar area is transformed into equivalent concrete area through the ratio E/Ec
            ' before the concrete factor is applied.
            Dim pcy = MyS.Fy * MyS.A + C_2 * MyS.fc * (MyS.Ac + MyS.Asr * MyS.E / MyS.Ec)

            With MyXML
                .Add_SimpleEqual("P", "p", "Fy As + c2 fc (Ac + Asr E/Ec) = " & Math.Round(pcy, MyI.RoundF), " Eq. I2-9b for compact sections")
            End With


            Dim resPnoC As Double

            Select Case ClassType
                Case 0 'Compact
                    resPnoC = pcy

                    With MyXML
                        .Add_SimpleEqual("P", "no." & MySubscript, "P.p =  " & Math.Round(pcy, MyI.RoundF), " Eq. I2-9b for compact sections")
                    End With

                Case 1 'NonCompact
                    Dim pry = MyS.Fy * MyS.A + 0.7 * MyS.fc * (MyS.Ac + MyS.Asr * MyS.E / MyS.Ec)

                    With MyXML
                        .Add_SimpleEqual("P", "y", "Fy As + 0.7 fc (Ac + Asr E/Ec) = " & Math.Round(pry, MyI.RoundF), " Eq. I2-9b for non-compact sections")
                    End With

                    ' Quadratic interpolation between Pp at lambda_pc and Py at lambda_rc. For
                    ' example, a slenderness halfway between the limits gives Pp − 0.25 × (Pp −
                    ' Py). Equal limits make the denominator zero.
                    resPnoC = pcy - (pcy - pry) * ((myLamda - lamda_pc) / (lamda_rc - lamda_pc)) ^ 2

                    With MyXML
                        .Add_OneParameterMergeTwoParameterFractionWithExponent("P", "no." & MySubscript, "P", "p", "- (Pp-Py)", GREEK_Lamda & "." & MySubscript & "-" & GREEK_Lamda, "pc." & MySubscript, GREEK_Lamda & ".rc." & MySubscript & "-" & GREEK_Lamda, "pc." & MySubscript, Math.Round(resPnoC, MyI.RoundF), MyI.UnitF & " Eq. I2-9c for noncompact sections", "2")
                    End With

                Case Else 'Slender
                    ' For slender sections the steel term uses the critical stress fn instead of
                    ' Fy, and the concrete factor is fixed at 0.7.
                    Dim fn = AISC_360_22_FnComposite(MyS, myLamda, MyXML)
                    With MyXML
                        .Add_SimpleEqual(
                            "f", "n", Math.Round(fn, MyI.RoundF), MyI.UnitFy & " for slender sections")
                    End With
                    resPnoC = fn * MyS.A + 0.7 * MyS.fc * (MyS.Ac + MyS.Asr * MyS.E / MyS.Ec)

                    With MyXML
                        .Add_SimpleEqual("P", "no." & MySubscript, "Fn As + 0.7 fc (Ac + Asr E/Ec) = " & Math.Round(resPnoC, MyI.RoundF), " Eq. I2-9e for slender sections")
                    End With
            End Select

            Return resPnoC

        End Function

        ''' <summary>
        ''' Critical stress for slender sections. Pipes (Type 1) use the diameter-to-thickness ratio
        ''' and ignore MyLamda; all other types use MyLamda. The unit text "ksi" is fixed in both
        ''' report lines.
        ''' </summary>
        Public Function AISC_360_22_FnComposite(ByRef MyS As SteelBeam, ByRef MyLamda As Double, ByRef MyXML As MyXML_Result) As Double

            If MyS.Type = 1 Then 'pipe section
                Dim fn = 0.72 * MyS.Fy / (MyS.D / MyS.tP * MyS.Fy / MyS.E) ^ 0.2

                With MyXML
                    .Add_SimpleEqual(
                "f", "n", "0.72 Fy/((D/tP) Fy/E)^0.2  = " & Math.Round(fn, 3), " ksi Eq. I2-11 for pipes")
                End With
                Return fn

            Else 'non-pipe section
                ' For example, E = 29000 and lambda = 100 give 9 × 29000 / 10000 = 26.1.
                Dim fn = 9 * MyS.E / (MyLamda ^ 2)

                With MyXML
                    .Add_SimpleEqual("f", "n", "9 E/" & GREEK_Lamda & " ^2  = " & Math.Round(fn, 3), " ksi Eq. I2-10 for non-pipe section")
                End With
                Return fn
            End If
        End Function

        ''' <summary>
        ''' Sets shear capacities in both directions from the web or wall area times myRv and yield
        ''' stress, then converts them with ConvFY. A section type not listed leaves the existing
        ''' capacities in place, but they are still multiplied by ConvFY.
        ''' </summary>
        Public Sub SteelBeam_SetGeneralShearCaps(ByRef MyB As Beam_Check, ByRef MyS As SteelBeam, ByRef myRv As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation)
            Select Case MyS.Type
                Case SteelSectionType.WorBeamSection
                    MyB.VcapXX = MyS.tw * (MyS.D - 2 * MyS.tf) * myRv * Fy 'xx is the weaker direction
                    MyB.VcapYY = 2 * MyS.tf * MyS.bf * myRv * MyS.Fy
                Case SteelSectionType.TubeRectSection
                    ' Rectangular tubes count two walls in each direction, each wall's clear
                    ' height being the outer dimension minus two thicknesses.
                    MyB.VcapXX = 2 * MyS.tP * (MyS.D - 2 * MyS.tf) * myRv * Fy
                    MyB.VcapYY = 2 * MyS.tP * (MyS.bf - 2 * MyS.tf) * myRv * Fy
                Case SteelSectionType.ChannelSection
                    MyB.VcapXX = MyS.tw * (MyS.D - 2 * MyS.tf) * myRv * Fy 'xx is the weaker direction
                    MyB.VcapYY = 2 * MyS.tf * MyS.bf * myRv * MyS.Fy
                Case SteelSectionType.TubeRoundSection
                    ' Uses half of the annular area. For example, D = 10 and tP = 0.5 give (100 −
                    ' 81) / 4 = 4.75, and × π/2 ≈ 7.46 before myRv and Fy.
                    MyB.VcapXX = Math.PI / 2 * (MyS.D ^ 2 - (MyS.D - 2 * MyS.tP) ^ 2) / 4 * myRv * Fy
                    MyB.VcapYY = MyB.VcapXX
            End Select
            ' The conversion runs after the Select, so it applies to every section type, whether
            ' or not a case matched.
            MyB.VcapXX *= MyI.ConvFY
            MyB.VcapYY *= MyI.ConvFY
        End Sub

    End Class

End Module
