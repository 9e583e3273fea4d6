' Computes the stress that a line load with horizontal (MyPX) and vertical (MyPZ) parts sets up at
' a point offset by DX across and DZ down, and feeds design-section strip surcharges into the wall
' calculation. SH_LineLoad chooses among a Boussinesq surface solution, wall-height equations
' (calling SH_LineLoad_ChinaDB33_T1008_2014 for wider offsets) and the Melan solution for a load
' buried at depth d. It writes each step to MyXML and then adds the horizontal-load share.
' SZ_LineLoad gives the vertical stress and Melan_LineLoadS a separate Melan vertical-load term.
' The two strip routines loop over DS.Surcharges and pass each one, or a copy with its vertical
' parts zeroed, to Calculate_StripSurcharge.
Imports System.Runtime.CompilerServices
Imports Clipper2Lib
Imports Elegant.Ui
Imports HelixPile.MOD_3D_Slope
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports OpenTK.Graphics.OpenGL
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the horizontal stress from the line load. OptEquationApproach 1, 2 or 3 jumps
    ''' straight to the Boussinesq, wall-height or Farid block whatever IsSurface is. Otherwise a
    ''' buried load goes to Melan, a surface load with UseHwallEquationB goes to the wall-height
    ''' block, and any other load falls through to Boussinesq. Every path ends at AddHorizontalLoad,
    ''' which adds the MyPX share to the MyPZ result.
    ''' </summary>
    Public Function SH_LineLoad(MyPX As Double, MyPZ As Double, v As Double, DZ As Double, DX As Double, IsSurface As Boolean, ByRef d As Double, Hwall As Double, ByRef UseHwallEquationB As Boolean, ByRef OptEquationApproach As Integer, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        ''https://normandeau.ca/wp-content/uploads/2018/02/Poulos-and-Davis-Elastic-solutions-for-soil-and-rock-mechanics.pdf
        ''This formulation satifies the soils equilibrium
        Dim MyAlpha As Double
        If OptEquationApproach > 0 Then
            Select Case OptEquationApproach
                Case 1
                    GoTo Terzaghi
                Case 2
                    GoTo DB33
                Case 3
                    GoTo Farid
            End Select
        End If

        ' The order matters: the buried test comes first, so UseHwallEquationB only affects
        ' surface loads unless an explicit option was given.
        If Not IsSurface Then GoTo Melan
        If UseHwallEquationB Then
            GoTo DB33
        End If

Terzaghi:
        ' Worked example: MyPZ = 10, DX = 1, DZ = 1 gives r^4 = 4 and q = 2·10·1·1/(π·4) ≈ 1.592.
        ' DX is squared, so loads on either side give the same value.
        Dim MyTEMP As Double = (DX ^ 2 + DZ ^ 2) ^ 2
        MyAlpha = 2 * MyPZ * DX ^ 2 * DZ / (Math.PI * MyTEMP)
        MyXML.Add_SimpleText("Calculate horizontal surcharge from Boussinesq Eq., Poulos and Davis Eq. 2.7.a:")
        MyXML.Add_ThreeParameterMerge(GREEK_DELTA_CAP & "r^4", "", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "2", "", Math.Round(MyTEMP, 3), " Eq. 2.7a")
        ' These are parallel arrays: at each index, S1, S2 and S3 hold the text, subscript and
        ' power of one numerator term, and s5, s6 and s7 do the same for the denominator. They
        ' feed only the MyXML printout, not the number.
        Dim S1(2) As String
        Dim S2(2) As String
        Dim S3(2) As String
        Dim S4(2) As String
        Dim s5(1) As String
        Dim s6(1) As String
        Dim s7(1) As String
        Dim s8(1) As String


        S1(0) = "2 P"
        S2(0) = "z"
        S1(1) = GREEK_DELTA_CAP
        S2(1) = "x"
        S3(1) = "2"

        S1(2) = GREEK_DELTA_CAP
        S2(2) = "z"
        S3(2) = "2"

        s5(0) = GREEK_PI
        s5(1) = GREEK_DELTA_CAP
        s6(1) = "r"
        s7(1) = "4"
        MyXML.Add_FractionGeneric("Produced surcharge q", "h", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(MyAlpha, 3), MyI.UnitS)
        GoTo AddHorizontalLoad



DB33:
        ''https://normandeau.ca/wp-content/uploads/2018/02/Poulos-and-Davis-Elastic-solutions-for-soil-and-rock-mechanics.pdf
        ''This formulation satifies the soils equilibrium
        If Hwall <= 0 Then Hwall = 1

        ' Hwall of zero or less has already been set to 1, so these ratios never divide by zero. n
        ' clamps a negative DZ to 0, which makes q zero in the m ≤ 0.4 branch, but the other
        ' branch recomputes n from |DZ|.
        MyXML.Add_SimpleText("Calculate horizontal surcharge from Terzaghi equations that use wall height:")
        Dim mX = Math.Max(Math.Abs(DX / Hwall), 0)
        MyXML.Add_TwoParameterFractionExtended("Factor m", "", GREEK_DELTA_CAP, "x", "", "H", "wall", "", Math.Round(mX, 3), " ", Math.Abs(Math.Round(DX, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))
        Dim nZ = Math.Max(DZ / Hwall, 0)
        MyXML.Add_TwoParameterFractionExtended("Factor n", "", GREEK_DELTA_CAP, "z", "", "H", "wall", "", Math.Round(nZ, 3), " ", Math.Abs(Math.Round(DZ, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))
        ' Worked example with Hwall = 10, DX = 3, DZ = 4, MyPZ = 10: m = 0.3 takes this branch, n
        ' = 0.4, and q = 0.2·10/10·0.4/(0.16+0.16)^2 ≈ 0.781.
        If mX <= 0.4 Then
            MyXML.Add_SimpleText("m is smaller equal than 0.4, thus:")
            MyAlpha = 0.2 * MyPZ / Hwall * nZ / (0.16 + nZ ^ 2) ^ 2
            Dim ST1(1) As String
            Dim ST2(1) As String
            Dim ST3(1) As String
            Dim ST4(1) As String
            Dim ST5(3) As String
            Dim ST6(3) As String
            Dim ST7(3) As String
            Dim ST8(3) As String


            ST1(0) = "2 P"
            ST2(0) = "z"
            ST1(1) = "n"

            ST5(0) = "H"
            ST6(0) = "wall"
            ST5(1) = "(0.16 +"
            ST5(2) = "n"
            ST7(2) = "2"
            ST5(3) = ")"
            ST7(3) = "2"
            MyXML.Add_FractionGeneric("Produced surcharge q", "h", ST4, ST1, ST2, ST3, ST8, ST5, ST6, ST7, Math.Round(MyAlpha, 3), MyI.UnitS)
            GoTo AddHorizontalLoad
        Else
            ' The literal 2 is passed as mLoad, giving 4·Pz·m²·n/(π·H·(m²+n²)²). With Hwall = 10,
            ' DX = 5, DZ = 4 and MyPZ = 10, m = 0.5, n = 0.4 and q ≈ 4/5.281 ≈ 0.757.
            MyAlpha = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, 2)
            MyXML.Add_SimpleText("Calculate horizontal surcharge from DB33/T 1008-2014 equations that use wall height (rigid wall):")
            ' ReDim resizes and clears the Boussinesq arrays, so they can be reused for this
            ' longer layout.
            ReDim S1(2)
            ReDim S2(2)
            ReDim S3(2)
            ReDim S4(2)
            ReDim s5(3)
            ReDim s6(3)
            ReDim s7(3)
            ReDim s8(3)


            S1(0) = "4 P"
            S2(0) = "z"
            S1(1) = "n"
            S2(1) = "1.x"

            S1(2) = "n"
            S2(2) = "2.z"
            S3(1) = "2"

            s5(0) = GREEK_PI & " H"
            s6(0) = "wall"
            s5(1) = "(n"
            s6(1) = "1.x"
            s7(1) = "2"

            s5(2) = "+ n"
            s6(2) = "2.z"
            s7(2) = "2"

            s5(3) = ")"
            s7(3) = "2"
            MyXML.Add_FractionGeneric("Produced surcharge q", "h", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(MyAlpha, 3), MyI.UnitS)
            GoTo AddHorizontalLoad

        End If

' Only OptEquationApproach = 3 reaches this label. It lays out display arrays and jumps on to the
' horizontal-load step.
Farid:
        ''http://www.floridadot.gov/docs/default-source/roadway/Soil_and_Foundation_Handbook/Chapter25Mar12.pdf
        ''https://www.tdmu.edu.ua/kafedra/bdmb/book/Chen-ME.pdf
        Dim F1(2) As String
        Dim F2(2) As String
        Dim F3(2) As String
        Dim F4(2) As String
        Dim Fs5(3) As String
        Dim Fs6(3) As String
        Dim Fs7(3) As String
        Dim Fs8(3) As String


        F1(0) = "1.28 P"
        F2(0) = "z"
        F1(1) = "n"
        F1(2) = "m"
        F3(2) = "2"

        Fs5(0) = "H"
        Fs6(0) = "wall"
        Fs5(1) = "(m"
        Fs7(1) = "2"
        Fs5(2) = "+ n"
        Fs7(2) = "2"
        Fs5(3) = ")"
        Fs7(3) = "2"

        GoTo AddHorizontalLoad


Melan:
        MyXML.Add_SimpleText("Line load is within soil mass, apply Melan problem I, eq. 2.10b:")

        ' Worked example: v = 0.3 gives m ≈ 2.333, so the factor (m+1)/(2m) ≈ 0.714 and (m−1)/(4m)
        ' ≈ 0.143.
        Dim m As Double = (1 - v) / v
        MyXML.Add_TwoParameterFractionExtended("Factor m", "", "1 - v", "", "", "v", "", "", Math.Round(m, 4), "", 1 - v, 1, 1, v)

        Dim r As Double = Math.Sqrt(DX ^ 2 + DZ ^ 2)
        MyXML.Add_ThreeParameterMerge("r", "1", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "0.5", "", Math.Round(r, 3), " ")
        MyXML.Add_SimpleEqual("d", "", Math.Round(d, 3), MyI.UnitL)
        ' The load lies at depth d, so zp is the point's depth below the surface. r is its
        ' distance from the load, and rp its distance from the mirror image at −d, because d + zp
        ' = DZ + 2d.
        Dim zp = DZ + d
        MyXML.Add_TwoParameterAdd("z", "", GREEK_DELTA_CAP, "z", "d", "", Math.Round(zp, 3), MyI.UnitL)
        Dim rp As Double = Math.Sqrt(DX ^ 2 + (d + zp) ^ 2)
        MyXML.Add_ThreeParameterMerge("r", "2", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", "(d + z)", "", "2", "", ")", "", "0.5", "", Math.Round(rp, 3), " ")

        ' t1 holds the unscaled sum t1a + t1b + t1c. The first term appears only in t1, and t2 and
        ' t3 repeat the other two so they can be printed.
        Dim t1 As Double = (zp - d) * DX ^ 2 / r ^ 4 + ((zp + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / rp ^ 4 + 8 * d * zp * (d + zp) * DX ^ 2 / rp ^ 6
        MyXML.Add_FractionTwoByOne("t", "1a", "(z - d)", "", "", GREEK_DELTA_CAP, "x", "2", "r", "1", "4", Math.Round((zp - d) * DX ^ 2 / r ^ 4, 4), " ")

        ReDim S1(4)
        ReDim S2(4)
        ReDim S3(4)
        ReDim S4(4)
        ReDim s5(0)
        ReDim s6(0)
        ReDim s7(0)
        ReDim s8(0)
        S1(0) = "(z + d)"
        S1(1) = "(" & GREEK_DELTA_CAP
        S2(1) = "x"
        S3(1) = "2"
        S1(2) = "+ 2 d"
        S3(2) = "2"
        S1(3) = ") - 2 d " & GREEK_DELTA_CAP
        S2(3) = "x"
        S3(3) = "2"
        S1(4) = ")"
        s5(0) = "r"
        s6(0) = "2"
        s7(0) = "4"
        Dim t2 As Double = ((zp + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / rp ^ 4
        MyXML.Add_FractionGeneric("t", "1b", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(t2, 4), " ")

        Dim t3 As Double = 8 * d * zp * (d + zp) * DX ^ 2 / rp ^ 6
        MyXML.Add_TwoParameterFractionExtended("t", "1c", "8 d z (d+z) " & GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(t3, 4), " ")
        ' The scaling is applied after the parts are logged, so the printed t1a to t1c are raw
        ' while the printed t1 includes (m+1)/(2m).
        t1 = t1 * (m + 1) / (2 * m)
        ReDim S1(4)
        ReDim S2(4)
        ReDim S3(4)
        ReDim S4(4)
        ReDim s5(0)
        ReDim s6(0)
        ReDim s7(0)
        ReDim s8(0)
        S1(0) = "(t"
        S2(0) = "1a"
        S1(1) = "+ t"
        S2(1) = "1b"
        S1(2) = "+ t"
        S2(2) = "1c"
        S1(3) = ")"
        S1(4) = "(m + 1)"
        s5(0) = "2 m"
        MyXML.Add_FractionGeneric("t", "1", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(t1, 4), " ")

        ' Unlike t1, t4 already carries its (m−1)/(4m) factor, so the sum below needs no more
        ' scaling.
        Dim t4 As Double = (-(zp - d) / r ^ 2 + (zp + 3 * d) / rp ^ 2 + 4 * zp * DX ^ 2 / rp ^ 4) * (m - 1) / (4 * m)
        MyXML.Add_TwoParameterFractionExtended("t", "2a", "-(z-d)", "r", "", "r", "1", "2", Math.Round(-(zp - d) / r ^ 2, 4), " ")
        MyXML.Add_TwoParameterFractionExtended("t", "2b", "(z + 3 d)", "r", "", "r", "2", "2", Math.Round((zp + 3 * d) / rp ^ 2, 4), " ")
        MyXML.Add_TwoParameterFractionExtended("t", "2c", "4 z " & GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(4 * zp * DX ^ 2 / rp ^ 4, 4), " ")

        ReDim S1(4)
        ReDim S2(4)
        ReDim S3(4)
        ReDim S4(4)
        ReDim s5(0)
        ReDim s6(0)
        ReDim s7(0)
        ReDim s8(0)
        S1(0) = "(t"
        S2(0) = "2a"
        S1(1) = "+ t"
        S2(1) = "2b"
        S1(2) = "+ t"
        S2(2) = "2c"
        S1(3) = ")(m-1)"
        s5(0) = "4 m"
        MyXML.Add_FractionGeneric("t", "2", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(t4, 4), " ")

        ' σh = Pz·(t1 + t4)/π, the vertical-load part of the buried solution before MyPX is added.
        MyAlpha = MyPZ / ((Math.PI)) * (t1 + t4)
        ReDim S1(3)
        ReDim S2(3)
        ReDim S3(3)
        ReDim S4(3)
        ReDim s5(0)
        ReDim s6(0)
        ReDim s7(0)
        ReDim s8(0)
        S1(0) = "P"
        S2(0) = "z"
        s5(0) = GREEK_PI
        S1(1) = "(t"
        S2(1) = "1"
        S1(2) = "+ t"
        S2(2) = "2"
        S1(3) = ")"
        MyXML.Add_FractionGeneric("Produced surcharge " & GREEK_Sigma, "h", S4, S1, S2, S3, s8, s5, s6, s7, Math.Round(MyAlpha, 3), MyI.UnitS)


' Every path joins here with MyAlpha holding the MyPZ result.
AddHorizontalLoad:
        If IsSurface Then
            Dim TT As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            ' Worked example: MyPX = 10, DX = 1, DZ = 1 adds 2·10·1/(π·4) ≈ 1.592. DX³ keeps its
            ' sign, so a load on the other side subtracts.
            MyAlpha = MyAlpha + 2 * MyPX * DX ^ 3 / ((Math.PI) * TT)

        Else

            ' rp is still zero when the Melan block was skipped, as with a buried load sent to an
            ' explicit option, because locals start at zero. Here the geometry is rebuilt from the
            ' same formulas.
            If rp = 0 Then
                m = (1 - v) / v
                r = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                zp = DZ + d
                rp = Math.Sqrt(DX ^ 2 + (d + zp) ^ 2)

            End If
            ' rp is zero only when DX = 0 and DZ = −2d. In that case the horizontal term is left
            ' out rather than dividing by zero.
            If rp > 0 Then

                ' t1 and t4 are reused for the terms of a horizontally loaded buried line, with
                ' the same m factors as above.
                t1 = DX ^ 2 / r ^ 4 + (DX ^ 2 + 8 * d * zp + 6 * d ^ 2) / rp ^ 4 + 8 * d * zp * (d + zp) ^ 2 / rp ^ 6
                t1 = t1 * (m + 1) / (2 * m)
                t4 = (1 / r ^ 2 + 3 / rp ^ 2 - 4 * zp * (d + zp) / rp ^ 4) * (m - 1) / (4 * m)
                ' The Melan terms are multiplied by MyPX·DX, so the added stress changes sign with
                ' the side of the load and is zero directly beneath it.
                MyAlpha = MyAlpha + MyPX * DX / ((Math.PI)) * (t1 + t4)


            End If

        End If
        SH_LineLoad = MyAlpha

    End Function


    ''' <summary>
    ''' Returns 2·mLoad·Pz·m²·n/(π·Hwall·(m²+n²)²), with m = |DX/Hwall| and n = |DZ/Hwall|. When
    ''' Hwall is 0 the result is never assigned, so the function returns 0. Only mLoad scales the
    ''' result; v, IsSurface and d are not read.
    ''' </summary>
    Public Function SH_LineLoad_ChinaDB33_T1008_2014(MyPZ As Double, v As Double, DZ As Double, DX As Double, IsSurface As Boolean, ByRef d As Double, Hwall As Double, ByRef mLoad As Double) As Double
        If Hwall <> 0 Then
            Dim mX = Math.Abs(DX / Hwall)
            Dim nZ = Math.Abs(DZ / Hwall)

            SH_LineLoad_ChinaDB33_T1008_2014 = 2 * mLoad * MyPZ * mX ^ 2 * nZ / (Math.PI * Hwall * (mX ^ 2 + nZ ^ 2) ^ 2)

        End If



    End Function

    ''' <summary>
    ''' Returns the vertical stress from the line load, adding separate MyPZ and MyPX parts, each
    ''' using the surface (Boussinesq) or buried form picked by IsSurface.
    ''' </summary>
    Public Function SZ_LineLoad(MyPX As Double, MyPZ As Double, v As Double, DZ As Double, DX As Double, IsSurface As Boolean) As Double
        Dim MyAlpha As Double
        If IsSurface Then
            Dim MyTEMP As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            ' Worked example: MyPZ = 10, DX = 0, DZ = 2 gives 2·10·8/(π·16) ≈ 3.183, the value
            ' directly beneath the load.
            MyAlpha = 2 * MyPZ * DZ ^ 3 / (Math.PI * MyTEMP)
        Else
            Dim MyTemp2 As Double = DX ^ 2 + DZ ^ 2
            ' Math.Max drops a negative (tensile) result to zero. Each component is clamped on its
            ' own, so a negative MyPZ part cannot cancel a positive MyPX part.
            MyAlpha = MyPZ * Math.Max(DZ / (2 * Math.PI * (1 - v) * MyTemp2) * (-(1 - 2 * v) / 2 + DX ^ 2 / MyTemp2), 0)
        End If


        If IsSurface Then
            Dim TT As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            MyAlpha = MyAlpha + 2 * MyPX * DX * DZ ^ 2 / (Math.PI * TT)
        Else
            Dim MyTemp2 As Double = DX ^ 2 + DZ ^ 2
            MyAlpha = MyAlpha + MyPX * Math.Max(DZ / (2 * Math.PI * (1 - v) * MyTemp2) * ((3 - 2 * v) / 2 - DX ^ 2 / MyTemp2), 0)
        End If

        SZ_LineLoad = MyAlpha


    End Function
    ''' <summary>
    ''' Computes a Melan vertical stress for a line load Pz buried at depth d, at offset x and depth
    ''' z. Only Type 0 is evaluated, so any other Type returns 0. None of the ByRef arguments are
    ''' written.
    ''' </summary>
    Public Function Melan_LineLoadS(ByRef x As Double, ByRef Pz As Double, ByRef z As Double, ByRef d As Double, ByRef v As Double, ByVal Type As Integer) As Double
        Dim MyAlphaS As Double
        Dim m As Double
        Dim r1 As Double
        Dim r2 As Double

        Try

            m = (1 - v) / v
            r1 = Math.Sqrt((z - d) ^ 2 + x ^ 2)
            r2 = Math.Sqrt((z + d) ^ 2 + x ^ 2)
            Select Case Type

                Case 0
                    ' The two brackets are scaled by (m+1)/(2m) and (m−1)/(4m), the same split as
                    ' in SH_LineLoad. With v = 0.3 these are about 0.714 and 0.143.
                    MyAlphaS = Pz / Math.PI * ((m + 1) / (2 * m) * (((z - d) ^ 3 / r1 ^ 4) + ((z + d) * ((z + d) ^ 2 + 2 * d * z)) / r2 ^ 4 - 8 * (d * z * (d + z) * x ^ 2) / r2 ^ 6) + (m - 1) / (4 * m) * ((z - d) / r1 ^ 2 + (3 * z + d) / r2 ^ 2 - 4 * z * x ^ 2 / r2 ^ 4))

                Case 1

            End Select


        Catch ex As Exception

        End Try

        ' Any exception in the block leaves MyAlphaS at its default of 0.
        Return MyAlphaS


    End Function

    ''' <summary>
    ''' Applies every strip surcharge of the design section to wall MyN in stage MyST, one call per
    ''' surcharge, passing its list index and the stage's mElasticLoads setting.
    ''' </summary>
    Public Sub Calculate_StripSurcharges(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByVal AddFieldSurchargesAsVerticalToWallB As Boolean, ByVal IgnoreFieldSurcargesB As Boolean, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                    ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        If DS.Surcharges.Count = 0 Then Exit Sub
        Dim Mytemp As Double = Math.Max(MyST.mElasticLoads, 0)          ''0=AS PER IGRS, 1=AS PER ELASTIC THEORY

        Dim S As Integer
        ' The flag is copied once, so the loop never alters the caller's UseRigidityEquationsB,
        ' and all surcharges share the same copy.
        Dim UseRigidityB As Boolean = UseRigidityEquationsB
        For S = 0 To DS.Surcharges.Count - 1
            Calculate_StripSurcharge(MyN, MyW, MyST, Windex,
                                     DS, TempUserCode, SoilCase1, EchoString,
                                     DR_Side, UseStandardFactorB, StandardFactor, AddFieldSurchargesAsVerticalToWallB, IgnoreFieldSurcargesB, UseRigidityB,
                                     OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, DS.Surcharges(S), S, MyST.mElasticLoads, MyScratch, P3)

        Next S

    End Sub
    ''' <summary>
    ''' Works like Calculate_StripSurcharges, but sends only the horizontal loads. Each surcharge is
    ''' copied and its vertical strip values for this wall are zeroed first.
    ''' </summary>
    Public Sub Calculate_StripSurchargesOnlyHorizontal(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByVal AddFieldSurchargesAsVerticalToWallB As Boolean, ByVal IgnoreFieldSurcargesB As Boolean, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                               ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        If DS.Surcharges.Count = 0 Then Exit Sub
        Dim Mytemp As Double = Math.Max(MyST.mElasticLoads, 0)          ''0=AS PER IGRS, 1=AS PER ELASTIC THEORY

        Dim S As Integer
        Dim UseRigidityB As Boolean = UseRigidityEquationsB
        For S = 0 To DS.Surcharges.Count - 1
            ' A new Surcharge is filled for each pass, so zeroing its vertical values works on the
            ' copy held in TempSur.
            Dim TempSur As New Surcharge
            DS.Surcharges(S).Copy(TempSur)
            ' Copy leaves out the wall list and the cut-off flag, which the strip routine reads.
            TempSur.WallIndexList = DS.Surcharges(S).WallIndexList
            TempSur.CutOffAboveElevation = DS.Surcharges(S).CutOffAboveElevation
            ' With qZ1 and qZ2 at zero, only the Qx values for wall MyN feed the strip
            ' calculation.
            TempSur.Q(MyN).qZ1 = 0
            TempSur.Q(MyN).qZ2 = 0
            ' Surcharges with no horizontal load at either end are skipped. The index S of the
            ' original surcharge is still passed, so results keep their place in the list.
            If TempSur.Qx(0, MyN) <> 0 Or TempSur.Qx(1, MyN) <> 0 Then
                Calculate_StripSurcharge(MyN, MyW, MyST, Windex,
                                     DS, TempUserCode, SoilCase1, EchoString,
                                     DR_Side, UseStandardFactorB, StandardFactor, AddFieldSurchargesAsVerticalToWallB, IgnoreFieldSurcargesB, UseRigidityB,
                                     OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, TempSur, S, MyST.mElasticLoads, MyScratch, P3)


            End If


        Next S

    End Sub

End Module
