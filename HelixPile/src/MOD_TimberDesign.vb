''' <summary>
''' Holds the shared list of timber design-code factor sets and a stateless calculator that checks
''' round timber piles and rectangular timber members, writing every intermediate value as a line
''' into a MyXML_Result report. SetUpTimberDesignCodes must run before TimberCodes is indexed by the
''' CODE_ constants. Analyze scales material strengths by the chosen code's phi factors and applies
''' size-effect and optional temporary-overstress factors. It then derives axial capacity
''' (column-stability compression when P is zero or positive, plain tension when negative), moment
''' and shear capacities, and an interaction ratio, and stores them in a Beam_Check. Optimize runs
''' that analysis over candidate sections through AnalyzePost and returns the index of the
''' smallest-area section that passes.
''' </summary>
Module MOD_TimberDesign
    ''' <summary>
    ''' Shared list filled by SetUpTimberDesignCodes. Its entries sit in the order CODE_Allowable,
    ''' CODE_AASHTO_LRFD6, CODE_NYCDEP, CODE_AASHTO_LRFD9, so those constants work as indices into
    ''' it.
    ''' </summary>
    Public TimberCodes As New List(Of TimberDesignCode)
    ''' <summary>
    ''' A throwaway instance exists only to reach SetDefaultCodes. That method clears the list
    ''' first, so calling this again rebuilds the four entries instead of appending duplicates.
    ''' </summary>
    Public Sub SetUpTimberDesignCodes()
        Dim Ctimb As New TimberDesignCode
        Ctimb.SetDefaultCodes(TimberCodes)
    End Sub
    ''' <summary>
    ''' One named set of strength factors. IsService marks the sets whose ratios Optimize leaves
    ''' unscaled; for the other sets it multiplies the ratios by FS_LL.
    ''' </summary>
    Public Class TimberDesignCode
        Public IsService As Boolean
        Public Name As String
        ''' <summary>
        ''' Analyze multiplies the material strengths by these: PHI_B for bending, PHI_C for
        ''' compression, PHI_V for shear and PHI_T for tension.
        ''' </summary>
        Public PHI_B, PHI_C, PHI_Cp, PHI_V, PHI_T, PHI_PILEDRIVE, PHI_CON As Double
        ''' <summary>
        ''' Left False unless SetServiceNYCDEP sets it. When True, Analyze and ReturnFb multiply
        ''' strengths by OverStressTemp for a temporary member that is not a compression member.
        ''' </summary>
        Public HasOverStressForTemp As Boolean
        Public OverStressTemp As Double

        ''' <summary>
        ''' Clears the list passed in and adds four freshly built sets in a fixed order: service,
        ''' LRFD, NYC DEP service, LRFD 9th. That order must stay in step with the CODE_ constants
        ''' below.
        ''' </summary>
        Public Sub SetDefaultCodes(ByRef T As List(Of TimberDesignCode))
            Dim C As TimberDesignCode
            T.Clear()
            C = New TimberDesignCode
            C.SetService()
            T.Add(C)
            C = New TimberDesignCode
            C.SetAASHTO_LRFD6()
            T.Add(C)
            C = New TimberDesignCode
            C.SetServiceNYCDEP()
            T.Add(C)
            Dim C9 As New TimberDesignCode
            C9.SetAASHTO_LRFD9th()
            T.Add(C9)
        End Sub
        ''' <summary>
        ''' Positions of the sets in the list built by SetDefaultCodes; reordering the Add calls
        ''' there changes what each constant selects.
        ''' </summary>
        Public Const CODE_Allowable As Integer = 0
        Public Const CODE_AASHTO_LRFD6 As Integer = 1
        Public Const CODE_NYCDEP As Integer = 2
        Public Const CODE_AASHTO_LRFD9 As Integer = 3


        ''' <summary>
        ''' Factored (non-service) set; apart from Name its values equal those of SetAASHTO_LRFD9th,
        ''' and it leaves the temporary overstress switched off.
        ''' </summary>
        Public Sub SetAASHTO_LRFD6()
            IsService = False
            Name = "AASHTO LRFD 8th"
            PHI_B = 0.85
            PHI_V = 0.75
            PHI_C = 0.9
            PHI_Cp = 0.9
            PHI_T = 0.8
            PHI_PILEDRIVE = 1.15
            PHI_CON = 0.65
        End Sub
        ''' <summary>
        ''' Each phi is the reciprocal of a divisor rounded to three decimals: 1/2.941176471 gives
        ''' 0.34, 1/3.333333333 gives 0.3, 1/5.555555556 gives 0.18, 1/2.333333333 gives 0.429,
        ''' 1/3.125 gives 0.32 and 1/3.846153846 gives 0.26.
        ''' </summary>
        Public Sub SetService()
            IsService = True
            Name = "NWS all."
            PHI_B = Math.Round(1 / 2.941176471, 3)
            PHI_V = Math.Round(1 / 3.333333333, 3)
            PHI_C = Math.Round(1 / 5.555555556, 3)
            PHI_Cp = Math.Round(1 / 2.333333333, 3)
            PHI_T = Math.Round(1 / 3.125, 3)
            PHI_PILEDRIVE = 1.15
            PHI_CON = Math.Round(1 / 3.846153846, 3)
            ' Replaces the first Name with a label built from the rounded factors, here the phi
            ' symbol with c.=0.18 and b.=0.34, so the label always shows the values actually
            ' stored.
            Name = "Service, " & GREEK_PHI & "c.=" & PHI_C & ", " & GREEK_PHI & "b.=" & PHI_B
        End Sub

        ''' <summary>
        ''' Same factors as SetService except PHI_Cp, which is 1/4.666666667 rounded to 0.214. It
        ''' also switches on the temporary overstress. Name is built after the factors are set, so
        ''' it shows the rounded values.
        ''' </summary>
        Public Sub SetServiceNYCDEP()
            IsService = True
            PHI_B = Math.Round(1 / 2.941176471, 3)
            PHI_V = Math.Round(1 / 3.333333333, 3)
            PHI_C = Math.Round(1 / 5.555555556, 3)
            PHI_Cp = Math.Round(1 / 4.666666667, 3)
            PHI_T = Math.Round(1 / 3.125, 3)
            PHI_PILEDRIVE = 1.15
            PHI_CON = Math.Round(1 / 3.846153846, 3)
            Name = "NYC DEP, " & GREEK_PHI & "c.=" & PHI_C & ", " & GREEK_PHI & "b.=" & PHI_B
            HasOverStressForTemp = True
            ' Floating-point division, so OverStressTemp is about 1.333; a strength of 0.9 becomes
            ' 1.2 when the overstress applies.
            OverStressTemp = 4 / 3
        End Sub
        Public Sub SetAASHTO_LRFD9th()
            IsService = False
            Name = "AASHTO LRFD 9th"
            PHI_B = 0.85
            PHI_V = 0.75
            PHI_C = 0.9
            PHI_Cp = 0.9
            PHI_T = 0.8
            PHI_PILEDRIVE = 1.15
            PHI_CON = 0.65
        End Sub
    End Class

    ''' <summary>
    ''' Stateless calculator: every method works only on its arguments and writes report lines into
    ''' the MyXML_Result it is given. Section type 0 (round pile) is the only type handled with
    ''' round-section formulas; every other value is treated as rectangular.
    ''' </summary>
    Public Class TimberPileSTRdesign
        Public Const SectionType_RoundPile As Integer = 0
        Public Const SectionType_RectSawn As Integer = 1
        Public Const SectionType_RectMEL As Integer = 2
        Public Const SectionType_RectMSR As Integer = 3
        Public Const SectionType_RectGlulam As Integer = 4
        Public Const GradeType_SelectStructural As Integer = 0
        Public Const GradeType_No1 As Integer = 1
        Public Const GradeType_No2 As Integer = 2
        Public Const WoodType_General As Integer = 0
        Public Const WoodType_SouthernPine As Integer = 1
        Public Const WoodType_MixedSouthernPine As Integer = 2

        ''' <summary>
        ''' These three factor functions take no input and return 1.0 in every case.
        ''' </summary>
        Public Function AAHSTO_Ckf() As Double
            Return 1
        End Function
        Public Function AASHTO_Cm() As Double
            Return 1.0
        End Function
        Public Function AASHTO_Cf() As Double
            Return 1.0
        End Function
        ''' <summary>
        ''' Maps a limit-state code to a factor: 1 gives 0.8, 2 gives 1.0, 3 gives 2.0, 4 gives 0.6,
        ''' 5 gives 1.0. Any other value, including 0, falls through with the default 1.0. The ByRef
        ''' argument is only read.
        ''' </summary>
        Public Function AASHTO_Clambda(ByRef LimitState As Integer) As Double
            'REFERENCE: AASHTO LRFD 8th Edition, 2017, Chapter 8, Table 8.5.2.2-1
            Dim Res As Double = 1.0
            Select Case LimitState
                Case 1 'LIMIT_STRENGTH_I
                    Res = 0.8
                Case 2 'LIMIT_STRENGTH_II
                    Res = 1.0
                Case 3 'LIMIT_STRENGTH_V
                    Res = 2.0
                Case 4 'LIMIT_SERVICE
                    Res = 0.6
                Case 5 'LIMIT_FATIGUE
                    Res = 1.0
            End Select
            Return Res
        End Function

        ''' <summary>
        ''' Shear capacity is area times shear strength times MyI.ConvFY, divided by 1.5. With
        ''' ConvFY = 1, Av = 100 and fv = 0.3 give 20. Analyze passes the full section area and the
        ''' factored, possibly overstressed, shear strength.
        ''' </summary>
        Public Function Vn(ByRef Av As Double, ByRef fv As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            '8.7.4.3-1
            '   V = Picp
            '  Picp = Avfv/1.5()
            Dim MyV As Double = Av * fv * MyI.ConvFY / 1.5
            MyXML.Add_FractionTwoByOne("V", "cap", "A", "v", "", "f", "v", "", "1.5", "", "", Math.Round(MyV, MyI.RoundF), MyI.UnitF & " Eq. 8.7-2")
            Return MyV
        End Function
        ''' <summary>
        ''' Moment capacity is section modulus times bending strength, scaled by MyI.ConvFY and
        ''' divided by MyI.ConvLD. These are the same unit factors the buckling moment uses, so the
        ''' two moments can be compared. With both factors 1, S = 96 and fb = 1.0 give 96.
        ''' </summary>
        Public Function Mn_Section(ByRef Sxx As Double, ByRef fb As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByVal subscript As String) As Double
            Dim Res As Double = Sxx * fb * MyI.ConvFY / MyI.ConvLD
            MyXML.Add_TwoParameterMultiply("M", "n." & subscript, "S", subscript, "f", "b", Math.Round(Res, MyI.RoundM), MyI.UnitM)
            Return Res
        End Function
        ''' <summary>
        ''' Buckling-limited moment for one axis. The slenderness rb gives FbE = Kbe E / rb², A =
        ''' FbE/fb, and CL = 1 when d ≤ b, otherwise the quadratic form. The result is FbE × S × CL
        ''' in moment units. Analyze calls it once per axis and swaps d and b for the yy call, so
        ''' the d ≤ b test and the slenderness follow the axis being checked.
        ''' </summary>
        Public Function AASHTO_MnB_Rect(ByRef MyXML As MyXML_Result, ByRef subscript As String, ByRef Selastic As Double, ByRef fb As Double, ByRef d As Double, ByRef b As Double, ByRef LeFeetOrM As Double, ByRef E As Double, ByRef MyI As ProjectInformation, Optional ByRef Kbe As Double = 0.76) As Double
            'determine sbuckle per AASHTO 8.6.2-1 through 8.6.2-4
            MyXML.Add_SimpleText("Examine buckling controlled moment strength for axis " & subscript)
            MyXML.Add_SimpleEqual("d", "", Math.Round(d, MyI.RoundDX), MyI.UnitD & " for this equation check only:")
            MyXML.Add_SimpleEqual("b", "", Math.Round(b, MyI.RoundDX), MyI.UnitD & " for this equation check only:")
            ' Worked example: Le*ConvLD = 120, d = 12, b = 4 gives sqrt(90) = 9.487. The result
            ' is capped at 50.
            Dim R As Double = Math.Min(Math.Sqrt(((LeFeetOrM * MyI.ConvLD) * d / b ^ 2)), 50) '8.6.2-5
            MyXML.Add_SimpleEqual("r", "b", "min([Le d/b^2]^0.5,50) = " & Math.Round(R, 3), " Eq. 8.6.2-5")
            ' With Kbe = 0.76, E = 1600 and rb = 9.487: 1216/90 = 13.51.
            Dim FbE As Double = Kbe * E / R ^ 2 '8.6.2-4
            MyXML.Add_FractionTwoByOne("F", "be", "K", "be", "", "E", "", "", "r", "b", "2", Math.Round(FbE, MyI.RoundF + 1), MyI.UnitFy & " Eq. 8.6.2-4")
            Dim A, C As Double
            A = FbE / fb
            MyXML.Add_FractionSimple("A", "", "F", "be", "f", "b", Math.Round(A, 3), " Eq. 8.6.2-3")
            ' CL starts at 1 and keeps that value on the d ≤ b branch; only deeper-than-wide
            ' sections use the quadratic.
            C = 1.0
            If d <= b Then
                C = 1.0
                MyXML.Add_SimpleEqual("C", "L", "1", " for d smaller equal to b dimension.")
            Else
                ' Continuing the example with fb = 1.0: A = 13.51, (1 + A)/1.9 = 7.637,
                ' (14.51²)/3.61 − 13.51/0.95 = 58.32 − 14.22 = 44.10, whose square root is 6.641,
                ' so CL ≈ 0.996.
                C = (1.0 + A) / 1.9 - Math.Sqrt(((1.0 + A) ^ 2 / 3.61 - A / 0.95)) 'AASHTO 8.6.2-2
                MyXML.Add_SimpleEqual("C", "L", "(1 + A)/1.9 - [(1+A)^2/3.61 - A/0.95]^0.5 = " & Math.Round(C, 3), " Eq. 8.6.2-2")
            End If
            Dim Mnb As Double '8.6.2-1
            ' The stress multiplied by S here is FbE, not fb; fb enters only through A and CL. The
            ' unit scaling matches Mn_Section.
            Mnb = FbE * Selastic * C * MyI.ConvFY / MyI.ConvLD
            MyXML.Add_ThreeParameterMultiply("M", "nb." & subscript, "F", "be", "S", "el." & subscript, "C", "L", Math.Round(Mnb, MyI.RoundM), MyI.UnitM & " Eq. 8.6.2-1")
            Return Mnb
        End Function


        ''' <summary>
        ''' Rectangular axial capacity: computes Cp with the caller's Kce and c, then Pn = A × Fc ×
        ''' Cp. Analyze calls it once with d and LeX and once with b and LeY, and keeps the smaller
        ''' result.
        ''' </summary>
        Public Function PnRect(ByRef Asection As Double, ByRef Fc As Double, ByRef E As Double, ByRef d As Double, Le As Double, ByRef MyI As ProjectInformation, ByRef kCE As Double, ByRef c As Double, ByRef MyXML As MyXML_Result, ByRef subscript As String) As Double
            Dim Cp As Double = AASHTO_Cp(Fc, kCE, E, d, Le, MyI, c, MyXML, subscript)
            Return Pn(Asection, Fc, MyI, Cp, MyXML, subscript)
        End Function

        ''' <summary>
        ''' Buckling coefficient by section type: 0 and 4 give 0.76, 1 gives 0.52, 2 gives 0.67, 3
        ''' gives 0.73. Any other value keeps the default 0.52 under the regular-timber label. Each
        ''' branch writes exactly one report line.
        ''' </summary>
        Public Function ReturnKce(ByRef MySecType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim val As Double = 0.52
            Select Case MySecType
                Case 0, 4
                    val = 0.76
                    MyXML.Add_SimpleEqual("K", "ce", Math.Round(val, 3), " for round piles or rect glulam")
                Case 1
                    val = 0.52
                    MyXML.Add_SimpleEqual("K", "ce", Math.Round(val, 3), " for rect sawn")
                Case 2
                    val = 0.67
                    MyXML.Add_SimpleEqual("K", "ce", Math.Round(val, 3), " for rect MEL")
                Case 3
                    val = 0.73
                    MyXML.Add_SimpleEqual("K", "ce", Math.Round(val, 3), " for rect MSR")
                Case Else
                    MyXML.Add_SimpleEqual("K", "ce", Math.Round(val, 3), " for regular timber")
            End Select
            Return val
        End Function
        ''' <summary>
        ''' Same pattern for the bending buckling coefficient: 0 and 4 give 1.1, 1 gives 0.76, 2
        ''' gives 0.98, 3 gives 1.06. Other values keep 0.76.
        ''' </summary>
        Public Function ReturnKbe(ByRef MySecType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim val As Double = 0.76
            Select Case MySecType
                Case 0, 4
                    val = 1.1
                    MyXML.Add_SimpleEqual("K", "be", Math.Round(val, 3), " for round piles or rect glulam")
                Case 1
                    val = 0.76
                    MyXML.Add_SimpleEqual("K", "be", Math.Round(val, 3), " for rect sawn")
                Case 2
                    val = 0.98
                    MyXML.Add_SimpleEqual("K", "be", Math.Round(val, 3), " for rect MEL")
                Case 3
                    val = 1.06
                    MyXML.Add_SimpleEqual("K", "be", Math.Round(val, 3), " for rect MSR")
                Case Else
                    MyXML.Add_SimpleEqual("K", "be", Math.Round(val, 3), " for regular timber")
            End Select
            Return val
        End Function
        ''' <summary>
        ''' Column interaction constant c: 0 gives 0.85, 4 gives 0.9, and every other type,
        ''' including 1 to 3 and out-of-range values, gives 0.8.
        ''' </summary>
        Public Function ReturnC(ByRef MySecType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim val As Double = 0.8
            Select Case MySecType
                Case 0
                    val = 0.85
                    MyXML.Add_SimpleEqual("C", "", Math.Round(val, 3), " for round pile")
                Case 4
                    val = 0.9
                    MyXML.Add_SimpleEqual("C", "", Math.Round(val, 3), " for rect glulam")
                Case Else
                    MyXML.Add_SimpleEqual("C", "", Math.Round(val, 3), " for regular timber")
            End Select
            Return val
        End Function
        ''' <summary>
        ''' Round-pile axial capacity with fixed c = 0.85 and Kce = 0.76, the same values ReturnC
        ''' and ReturnKce give for type 0. Analyze passes the larger of the two effective lengths
        ''' and the diameter d.
        ''' </summary>
        Public Function PnPile(ByRef Asection As Double, ByRef Fc As Double, ByRef E As Double, ByRef d As Double, Le As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef subscript As String) As Double
            Dim c As Double = 0.85
            Dim kCE As Double = 0.76
            Dim Cp As Double = AASHTO_Cp(Fc, kCE, E, d, Le, MyI, c, MyXML, subscript)
            Return Pn(Asection, Fc, MyI, Cp, MyXML, subscript)
        End Function
        ''' <summary>
        ''' Axial compression capacity is area × strength × Cp × MyI.ConvFY. For example, A = 100,
        ''' Fc = 1.0 and Cp = 0.8 with ConvFY = 1 give 80.
        ''' </summary>
        Public Function Pn(ByRef Asection As Double, ByRef Fc As Double, ByRef MyI As ProjectInformation, ByRef Cp As Double, ByRef MyXML As MyXML_Result, ByRef subscript As String) As Double
            Dim MyV As Double = Asection * Fc * Cp * MyI.ConvFY
            MyXML.Add_ThreeParameterMultiply("P", "n." & subscript, "A", "section", "f", "c", "C", "p", Math.Round(MyV, MyI.RoundF), MyI.UnitF)
            Return MyV
        End Function
        ''' <summary>
        ''' Column stability factor. FcE comes from the section, B = FcE/Fc is capped at 1, and Cp
        ''' is the smaller root of the quadratic, capped at 1. Example: with B = 0.5 and c = 0.8,
        ''' 1.5/1.6 = 0.9375, 0.9375² − 0.625 = 0.2539, and its square root is 0.5039, so Cp ≈
        ''' 0.434.
        ''' </summary>
        Public Function AASHTO_Cp(ByRef Fc As Double, ByRef KcE As Double, ByRef E As Double, ByRef d As Double, Le As Double, ByRef MyI As ProjectInformation, ByRef c As Double, ByRef MyXML As MyXML_Result, ByRef subscript As String) As Double
            ' Le is passed ByVal, so replacing a zero length with 0.0001 stays local. It keeps the
            ' Le² divisor in AASHTO_FcE from being zero.
            If Le = 0 Then Le = 0.0001
            '8.8.2-6
            Dim FcE As Double = AASHTO_FcE(KcE, E, d, Le, MyI, MyXML, subscript)
            '8.8.2-3
            Dim B As Double = AASHTO_Bcomp(FcE, Fc, MyXML)
            ' 8.8.2-2
            Dim Cp As Double = (1 + B) / (2 * c) - Math.Sqrt((((1 + B) / (2 * c)) ^ 2 - (B / c)))
            MyXML.Add_SimpleEqual("C", "p", "(1 + B) / (2 c) - [((1 + B)/(2 c))^2 - B/c]^0.5 = " & Math.Round(Cp, 3), "Eq. 8.8.2-2")
            Cp = Math.Min(Cp, 1.0)
            MyXML.Add_TwoParameterMinComma("C", "p", "C", "p", "1", "", Math.Round(Cp, 3), "")
            Return Cp
        End Function
        ''' <summary>
        ''' Euler-type buckling stress KcE × E × (d × MyI.ConvDX)² / Le². With KcE = 0.52, E = 1600,
        ''' d × ConvDX = 10 and Le = 120, this gives 83200/14400 ≈ 5.78. Le is only read, and
        ''' dSTRING only changes the report label.
        ''' </summary>
        Public Function AASHTO_FcE(ByRef KcE As Double, ByRef E As Double, ByRef d As Double, ByRef Le As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef subscript As String, Optional ByRef dSTRING As String = "d") As Double
            Dim FcE As Double = KcE * E * (d * MyI.ConvDX) ^ 2 / Le ^ 2 '8.8.2-6
            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent("f", "ce" & subscript, "E K", "ce", "", dSTRING, "", "L", "e." & subscript, Math.Round(FcE, MyI.RoundF + 1), MyI.UnitFy, "2")
            Return FcE
        End Function
        ''' <summary>
        ''' B is the buckling stress over the compression strength, never above 1. A zero Fc with a
        ''' positive FcE gives infinity, which the cap turns into 1.
        ''' </summary>
        Private Function AASHTO_Bcomp(ByRef Fce As Double, ByRef Fc As Double, ByRef MyXML As MyXML_Result) As Double
            Dim B As Double = Math.Min(Fce / Fc, 1) '8.8.2-3
            MyXML.Add_FractionSimple("B", "", "F", "ce", "F", "c", Math.Round(B, 3), " Eq. 8.8.2-3 not greater than 1")
            Return B
        End Function
        ''' <summary>
        ''' Same slenderness as inside AASHTO_MnB_Rect for the x axis, capped at 50; the y version
        ''' below divides by d² instead of b² and multiplies by b.
        ''' </summary>
        Public Function AASHTO_Rbx(ByRef Lx As Double, ByRef d As Double, ByRef b As Double, ByRef MyI As ProjectInformation) As Double
            '8.6.2-5
            Return Math.Min(Math.Sqrt((Lx * MyI.ConvLD * d / b ^ 2)), 50)
        End Function
        Public Function AASHTO_Rby(ByRef Ly As Double, ByRef d As Double, ByRef b As Double, ByRef MyI As ProjectInformation) As Double
            '8.6.2-5
            Return Math.Min(Math.Sqrt((Ly * MyI.ConvLD * b / d ^ 2)), 50)
        End Function

        ''' <summary>
        ''' Tension capacity has no stability factor: area × tension strength × MyI.ConvFY. Analyze
        ''' uses it whenever the axial load is negative.
        ''' </summary>
        Public Function PnTension(ByRef Asection As Double, ByRef Ft As Double, ByRef MyI As ProjectInformation) As Double
            Return Asection * Ft * MyI.ConvFY
        End Function

        ''' <summary>
        ''' Unpacks a TimberSection and its Beam_Check into Analyze. WideFaceLoading is fixed at
        ''' False, so non-pine bending size effects always take the narrow-face branch.
        ''' </summary>
        Public Sub AnalyzePost(ByRef SEC As TimberSection, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef IsCompMember As Boolean, ByRef IsTempMember As Boolean, ByRef MyXML As MyXML_Result)
            Analyze(MyXML, SEC.D, SEC.A, BC.Lx, MyL, BC, MyI, MAT, TC, SEC.B, SEC.SectionType, BC.Ly, IsCompMember, IsTempMember, False, SEC.GradeType, SEC.WoodType)
        End Sub
        ''' <summary>
        ''' Repeats only the bending-strength steps of Analyze and returns MAT.Fb × PHI_B × Cf. The
        ''' result is multiplied by OverStressTemp for a temporary non-compression member when the
        ''' code enables it. Report lines go to a local MyXML_Result and are discarded. Example: Fb
        ''' = 1.2, PHI_B = 0.85 and Cf = 1 give 1.02.
        ''' </summary>
        Public Function ReturnFb(ByRef d As Double, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef b As Double, ByRef SectionType As Integer, ByVal IsCompressionMember As Boolean, ByVal IsTempMember As Boolean, Optional ByVal WideFaceLoading As Boolean = False, Optional ByVal GradeType As Integer = 0, Optional WoodType As Integer = 0)
            Dim MyXML As New MyXML_Result
            Dim Fbo As Double = MAT.Fb * TC.PHI_B
            Dim kf As Double = Ckf_Flexure(MyXML)
            Ckf_Comp(MyXML)
            Dim Fbo_kf As Double = Fbo / kf
            Dim cf As Double = 1
            ' Round piles (type 0) skip the size-effect lookup and use 1; every other section type
            ' goes through Cf_SizeEffectFactorFbo.
            If SectionType <> 0 Then
                cf = Cf_SizeEffectFactorFbo(d, b, GradeType, WideFaceLoading, Fbo_kf, MyI, WoodType, MyXML)
            Else
                MyXML.Add_SimpleEqual("C", "fb", "1", " for timber piles")
            End If
            Fbo = Fbo * cf
            If IsTempMember = True And IsCompressionMember = False Then
                If TC.HasOverStressForTemp Then Fbo = Fbo * TC.OverStressTemp
            End If
            Return Fbo
        End Function
        ''' <summary>
        ''' Steps run in a fixed order: phi factors, size-effect factors, temporary overstress, then
        ''' axial, moment and shear capacities. Later steps read the strengths already adjusted by
        ''' earlier ones. MyL.P of zero or more is treated as compression and below zero as tension.
        ''' Round piles finish in their own branch and leave early; results go into BC.
        ''' </summary>
        Public Sub Analyze(ByRef MyXML As MyXML_Result, ByRef d As Double, ByRef Asection As Double, ByRef LeX As Double, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef b As Double, ByRef SectionType As Integer, ByRef LeY As Double, ByVal IsCompressionMember As Boolean, ByVal IsTempMember As Boolean, Optional ByVal WideFaceLoading As Boolean = False, Optional ByVal GradeType As Integer = 0, Optional WoodType As Integer = 0)
            'bending
            'Please refer to AASHTO LRFD 8th Edition, 2017, Chapter 8, Section 8.5.1
            Dim Fbo As Double = MAT.Fb * TC.PHI_B
            Dim Fco As Double = MAT.Fc * TC.PHI_C
            Dim Fvo As Double = MAT.Fv * TC.PHI_V
            ' Only the first element of MAT.Ft is read as the tension strength.
            Dim Fto As Double = MAT.Ft(0) * TC.PHI_T
            MyXML.Add_SimpleEqual(GREEK_PHI, "c", Math.Round(TC.PHI_C, 3), " factor for compression")
            MyXML.Add_SimpleEqual(GREEK_PHI, "b", Math.Round(TC.PHI_B, 3), " factor for bending")
            MyXML.Add_SimpleEqual(GREEK_PHI, "t", Math.Round(TC.PHI_T, 3), " factor for tension")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Math.Round(TC.PHI_V, 3), " factor for shear")
            MyXML.Add_SimpleEqual("f", "bu", Math.Round(MAT.Fb, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_SimpleEqual("f", "cu", Math.Round(MAT.Fc, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_SimpleEqual("f", "vu", Math.Round(MAT.Fv, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_SimpleEqual("f", "tu", Math.Round(MAT.Ft(0), MyI.RoundF), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "v", GREEK_PHI, "v", "f", "vu", Math.Round(Fvo, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "b", GREEK_PHI, "b", "f", "bu", Math.Round(Fbo, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "c", GREEK_PHI, "c", "f", "cu", Math.Round(Fco, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "t", GREEK_PHI, "t", "f", "tu", Math.Round(Fto, MyI.RoundF), MyI.UnitFy)
            ' Ckf_Comp is called only to add its report line; its value is not used in this
            ' method.
            Dim kf As Double = Ckf_Flexure(MyXML)
            Ckf_Comp(MyXML)
            '8.5.2.1-2
            Dim Fbo_kf As Double = Fbo / kf
            MyXML.Add_FractionSimple("f", "bo", "f", "b", "C", "kf.flexure", Math.Round(Fbo_kf, MyI.RoundF + 1), MyI.UnitFy)
            Dim E As Double = MAT.E
            Dim CF_fbo As Double, CF_fco As Double, CF_fto As Double

            'Size Effect:
            '8.5.3.2
            If SectionType = 0 Then
                'round firming piles:
                CF_fbo = 1
                MyXML.Add_SimpleEqual("C", "fb", "1", " for timber piles")
            Else
                'section type = Rect other than firming piles
                CF_fbo = Cf_SizeEffectFactorFbo(d, b, GradeType, WideFaceLoading, Fbo_kf, MyI, WoodType, MyXML)
            End If
            ' Compression and tension size effects are computed for every section type, round
            ' piles included, from d and b.
            CF_fco = Cf_SizeEffectFactorFco(d, b, GradeType, WideFaceLoading, Fbo_kf, MyI, WoodType, MyXML)
            CF_fto = Cf_SizeEffectFactorFto(d, b, GradeType, WideFaceLoading, Fbo_kf, MyI, WoodType, MyXML)
            Fbo = Fbo * CF_fbo
            Fco = Fco * CF_fco
            Fto = Fto * CF_fto
            MyXML.Add_TwoParameterMultiply("f", "b", "f", "b", "C", "fb", Math.Round(Fbo, MyI.RoundF + 1), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "c", "f", "c", "C", "fc", Math.Round(Fco, MyI.RoundF + 1), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("f", "t", "f", "t", "C", "ft", Math.Round(Fto, MyI.RoundF + 1), MyI.UnitFy)

            ' The overstress multiplies bending, shear and tension strengths only. Fco keeps its
            ' value, and compression members never receive the factor.
            If IsTempMember = True And IsCompressionMember = False Then
                'overstress for temp. loads
                If TC.HasOverStressForTemp Then
                    Fbo = Fbo * TC.OverStressTemp
                    Fvo = Fvo * TC.OverStressTemp
                    Fto = Fto * TC.OverStressTemp
                    MyXML.Add_SimpleEqual("m", "over", Math.Round(TC.OverStressTemp, 3), " overstress factor for temporary tension member")
                    MyXML.Add_TwoParameterMultiply("f", "b", "f", "b", "m", "over", Math.Round(Fbo, MyI.RoundF + 1), MyI.UnitFy)
                    MyXML.Add_TwoParameterMultiply("f", "c", "f", "c", "m", "over", Math.Round(Fco, MyI.RoundF + 1), MyI.UnitFy)
                    MyXML.Add_TwoParameterMultiply("f", "t", "f", "t", "m", "over", Math.Round(Fto, MyI.RoundF + 1), MyI.UnitFy)
                End If
            End If
            '8.5.4.1-1
            Dim Kce As Double = ReturnKce(SectionType, MyXML)
            '8.5.4.1-2
            Dim C As Double = ReturnC(SectionType, MyXML)
            'compression----------------------------------------------------------
            Dim Paacsx As Double

            '8.6.4.1-1 from AASHTO LRFD 8th ed.
            If MyL.P >= 0 Then
                If SectionType = 0 Then
                    ' A round pile gets a single buckling check using the longer of the two
                    ' effective lengths.
                    Paacsx = PnPile(Asection, Fco, E, d, Math.Max(LeX, LeY), MyI, MyXML, "r")
                Else
                    ' Each axis buckles about its own dimension: d with LeX and b with LeY. The
                    ' smaller capacity governs, so results of 80 and 60 give 60.
                    Dim PaacsxX As Double = PnRect(Asection, Fco, E, d, LeX, MyI, Kce, C, MyXML, "xx")
                    Dim PaacsxY As Double = PnRect(Asection, Fco, E, b, LeY, MyI, Kce, C, MyXML, "yy")
                    Paacsx = Math.Min(PaacsxX, PaacsxY)
                End If
            Else
                'tension----------------------------------------------------------------------
                Paacsx = PnTension(Asection, Fto, MyI)
            End If
            'COMP OR TENSION ------------------------------------------------------------
            Dim Sx, Sy, Mnx, Mny, Mu, Vu, VnX, VnY, Rat, SLend As Double
            ' Round-pile branch: a solid circle has Sx = πd³/32 about any axis, so Mny is set
            ' equal to Mnx.
            If SectionType = 0 Then
                Sx = Math.PI * d ^ 3 / 32
                MyXML.Add_FractionTwoByOne("S", "xx", GREEK_PI, "", "", "d", "", "3", "32", "", "", Math.Round(Sx, MyI.RoundSX), " elastic section modulus")
                Mnx = Mn_Section(Sx, Fbo, MyI, MyXML, "xx")
                Mny = Mnx
                ' Dead and live moments are added as absolute values per axis, then combined as a
                ' vector. For example, MxDL = 3, Mx = 1, Myy = 2 and MyDL = 1 give √(16 + 9) = 5.
                Mu = Math.Sqrt((Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx)) ^ 2 + (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) ^ 2)
                MyXML.Add_SimpleEqual("M", "u", "[(Mx.dl + Mx)^2 + (My.dl + My)^2]^0.5 = " & Math.Round(Mu, MyI.RoundM), MyI.UnitM & " combined moment")
                If MyL.P < 0 Then
                    ' For the pile both Mr and Mrr are the same section capacity, since Mny equals
                    ' Mnx.
                    Rat = AASHTO_STR_CHECK_TENSION(d, MyL.P, Mu, Paacsx, Mnx, Mny, MyI, SLend, MyXML)
                Else
                    ' The buckling length is the longer of LeX and LeY, floored at 0.1, so a zero
                    ' length cannot divide by zero inside AASHTO_FcE.
                    Dim Fce As Double = AASHTO_FcE(Kce, E, d, Math.Max(Math.Max(LeX, LeY), 0.1), MyI, MyXML, "", "d")
                    Rat = AASHTO_STR_CHECK_COMP(MyL.P, Mu, Paacsx, Mnx, Fce, Asection, MyI, SLend, MyXML)
                End If
                ' Shears combine as a vector: Vx = 3 and Vy = 4 give Vu = 5.
                Vu = Math.Sqrt((MyL.Vx ^ 2 + MyL.Vy ^ 2))
                VnX = Vn(Asection, Fvo, MyI, MyXML)
                VnY = VnX
                BC.StressCheckV = Vu / VnX
                MyXML.Add_FractionSimple("rat", "v", "V", "u", "V", "cap", Math.Round(BC.StressCheckV, 3), " shear force stress check")
                BC.VcapXX = VnX
                BC.VcapYY = VnY
                BC.StressCheck = Rat
                BC.Pa = Paacsx
                ' Both moment resistances receive the single governing capacity that the
                ' interaction check returned through its ByRef Mcap argument.
                BC.MaX = SLend
                BC.MaY = SLend
                ' Leaving here keeps the rectangular formulas below from overwriting the pile
                ' results.
                Exit Sub
            End If
            'both compression and tension rectangular timber members means we need Sx and Sy:
            Sx = b * d ^ 2 / 6
            Sy = d * b ^ 2 / 6
            MyXML.Add_FractionTwoByOne("S", "xx", "b", "", "", "d", "", "2", "6", "", "", Math.Round(Sx, MyI.RoundSX), MyI.UnitSxx)
            MyXML.Add_FractionTwoByOne("S", "yy", "d", "", "", "b", "", "2", "6", "", "", Math.Round(Sy, MyI.RoundSX), MyI.UnitSxx)
            Mnx = Mn_Section(Sx, Fbo, MyI, MyXML, "xx")
            Mny = Mn_Section(Sy, Fbo, MyI, MyXML, "yy")
            ' Mrx and Mry equal Mnx and Mny. The tension check receives each one both as its
            ' first-equation capacity and as its second-equation capacity.
            Dim Mrx As Double = Mnx
            Dim Mry As Double = Mny
            MyXML.Add_SimpleEqual("M", "rrx", Math.Round(Mrx, MyI.RoundM), MyI.UnitM & " without Cv for piles")
            MyXML.Add_SimpleEqual("M", "rry", Math.Round(Mry, MyI.RoundM), MyI.UnitM & " without Cv for piles")

            ' The buckling stresses use lengths floored at 0.1 and are then capped at Fco, the
            ' factored and size-adjusted compression strength.
            Dim FceX As Double = AASHTO_FcE(Kce, E, d, Math.Max(LeX, 0.1), MyI, MyXML, ".x", "d")
            Dim FceY As Double = AASHTO_FcE(Kce, E, b, Math.Max(LeY, 0.1), MyI, MyXML, ".y", "b")
            FceX = Math.Min(FceX, Fco)
            FceY = Math.Min(FceY, Fco)
            Dim MU1 As Double, MU2 As Double
            If MyL.P < 0 Then
                ' Each axis moment is passed as |dead| + |live|, so opposite signs never cancel.
                Rat = AASHTO_STR_CHECK_TENSION_RECT(d, b, MyL.P, Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx), Math.Abs(MyL.MyDL) + Math.Abs(MyL.Myy), Paacsx, Mnx, Mrx, Mny, Mry, MyI, MU1, MU2, MyXML)
            Else
                ' The yy call swaps d and b, so each axis gets its own slenderness and CL. The
                ' smaller buckling moment becomes MrxBE in the biaxial compression check.
                Dim Kbe As Double = ReturnKbe(SectionType, MyXML)
                Dim MbLx As Double = AASHTO_MnB_Rect(MyXML, "xx", Sx, Fbo, d, b, Math.Max(LeX, 0.1), E, MyI, Kbe)
                Dim MbLy As Double = AASHTO_MnB_Rect(MyXML, "yy", Sy, Fbo, b, d, Math.Max(LeY, 0.1), E, MyI, Kbe)
                Dim Mnby As Double = Math.Min(MbLx, MbLy)
                MyXML.Add_TwoParameterMinComma("M", "rxb", "M", "nb.xx", "M", "nb.yy", Math.Round(Mnby, MyI.RoundM), MyI.UnitM)
                Rat = AASHTO_STR_CHECK_COMP_RECT(MyL.P, Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx), Math.Abs(MyL.MyDL) + Math.Abs(MyL.Myy), Paacsx, Mnx, Mny, FceX, Asection, FceY, MyI, MU1, MU2, Mnby, MyXML)
            End If
            ' When the ratio exceeds 1, the plain section moment capacities are written to the
            ' report beside the failed check.
            If Rat > 1 Then
                BC.MaX = Mnx
                BC.MaY = Mny
                MyXML.Add_SimpleText("Stress check exceeds one, set moment resistances to Mrx, Mry so that stress checks can be expressed")
                MyXML.Add_SimpleEqual("M", "rx", Math.Round(Mnx, MyI.RoundM), MyI.UnitM)
                MyXML.Add_SimpleEqual("M", "ry", Math.Round(Mny, MyI.RoundM), MyI.UnitM)
            End If
            ' Shear is checked against a single capacity for both axes; the same value is stored
            ' in VcapXX and VcapYY.
            Vu = Math.Sqrt((MyL.Vx ^ 2 + MyL.Vy ^ 2))
            MyXML.Add_SimpleEqual("V", "u", "[Vx^2 + Vy^2]^0.5 = " & Math.Round(Vu, MyI.RoundF), MyI.UnitF & " combined shear")
            VnX = Vn(Asection, Fvo, MyI, MyXML)
            VnY = VnX
            BC.StressCheckV = Vu / VnX
            MyXML.Add_FractionSimple("rat", "v", "V", "u", "V", "cap", Math.Round(BC.StressCheckV, 3), " shear force stress check")
            BC.VcapXX = VnX
            BC.VcapYY = VnY
            BC.StressCheck = Rat
            BC.Pa = Paacsx
            ' The stored moment resistances end as MU1 and MU2, the remaining capacities that the
            ' interaction check returns by reference.
            BC.MaX = MU1
            BC.MaY = MU2
        End Sub

        ''' <summary>
        ''' Two ratios are compared. rat1 = |Pu|/Pr + Mu/Mr. The second subtracts the eccentricity
        ''' relief d × ConvDX × |Pu|/6 from |Mu|, divides by Mrr and floors the result at 0. The
        ''' larger ratio is returned, and Mcap is set from the governing equation, floored at 0.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_TENSION(ByRef d As Double, ByRef Pu As Double, ByRef Mu As Double, ByRef Pr As Double, ByRef Mr As Double, ByRef Mrr As Double, ByRef MyI As ProjectInformation, ByRef Mcap As Double, ByRef MyXML As MyXML_Result) As Double
            'INTERACTION EQUATION
            'REFERENCE: AASHTO LRFD Bridge Design Specifications, 8TH EDITION, 2017, SECTION 8.10.1
            Dim V, Mr1, Mr2, M1 As Double
            ' Example: Pu = −10, Pr = 50, Mu = 5 and Mr = 20 give rat1 = 0.2 + 0.25 = 0.45 and Mr1
            ' = 0.8 × 20 = 16.
            Dim rat1 As Double = Math.Abs(Pu) / Pr + Mu / Mr
            MyXML.Add_SimpleEqual("rat", "1", "|Pu|/Pr + Mu/Mr = " & Math.Round(rat1, 3), " Eq. 8.10.1-1")
            Mr1 = (1 - Math.Abs(Pu) / Pr) * Mr
            MyXML.Add_SimpleEqual("M", "cap.1", "(1- |Pu|/Pr) Mr = " & Math.Round(Mr1, MyI.RoundM), MyI.UnitM)
            ' Continuing with d × ConvDX = 12 and Mrr = 20: (5 − 12 × 10/6)/20 is negative, so M1
            ' = 0 and rat1 governs with Mcap = 16.
            M1 = Math.Max((Math.Abs(Mu) - d * MyI.ConvDX * Math.Abs(Pu) / 6) / Mrr, 0) '8.10.1-2
            MyXML.Add_SimpleEqual("rat", "2", "(|Mu| - |Pu| d/6)/Mr = " & Math.Round(M1, 3), " Eq. 8.10.1-2")
            Mr2 = Mrr + d * MyI.ConvDX * Math.Abs(Pu) / 6 '8.10.1-2
            MyXML.Add_SimpleEqual("M", "cap.2", "Mrr + d |Pu|/6 = " & Math.Round(Mr2, MyI.RoundM), MyI.UnitM)

            V = Math.Max(rat1, M1)
            MyXML.Add_TwoParameterMaxComma("rat", "max", "rat", "1", "rat", "2", Math.Round(V, 3), " critical stress check")
            Mcap = Mr1
            If M1 > rat1 Then
                Mcap = Mr2
                Mcap = Math.Max(Mcap, 0)
                MyXML.Add_SimpleEqual("M", "cap", Math.Round(Mcap, MyI.RoundM), MyI.UnitM & " from Eq. 8.10.1-2")
            Else
                Mcap = Math.Max(Mcap, 0)
                MyXML.Add_SimpleEqual("M", "cap", Math.Round(Mcap, MyI.RoundM), MyI.UnitM & " from Eq. 8.10.1-2")
            End If
            Return V
        End Function

        ''' <summary>
        ''' Compression interaction with the moment amplified by 1/(1 − Pu/(Fce × A × ConvFY)). Mcap
        ''' is the moment that would bring the ratio to exactly 1, floored at 0.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_COMP(ByRef Pu As Double, ByRef Mu As Double, ByRef Pr As Double, ByRef Mr As Double, ByRef Fce As Double, ByRef Asection As Double, ByRef MyI As ProjectInformation, ByRef Mcap As Double, ByRef MyXML As MyXML_Result) As Double
            '8.10.2-1
            'REFERENCE: AASHTO LRFD Bridge Design Specifications, 8TH EDITION, 2017, SECTION 8.10.1
            'NOTES: MY = 0 for ONE axis buckling
            Dim V As Double = (Pu / Pr) ^ 2 + Mu / (Mr * (1 - Pu / (Fce * Asection * MyI.ConvFY)))
            ' Example: Pu = 20, Pr = 80, Mu = 5, Mr = 20 and Fce × A × ConvFY = 100 give 0.0625 +
            ' 5/(20 × 0.8) = 0.375. Mcap is then (1 − 0.0625) × 16 = 15.
            MyXML.Add_SimpleEqual("rat", "", "(Pu/Pr)^2 + Mu/[Mr (1 - Pu /(Fce Asection))]=" & Math.Round(V, 3), " EQ. 8.10.2-1")
            Mcap = (1 - (Pu / Pr) ^ 2) * (Mr * (1 - Pu / (Fce * Asection * MyI.ConvFY)))
            Mcap = Math.Max(Mcap, 0)
            Return V
        End Function
        ''' <summary>
        ''' Biaxial version. The x term is amplified through FceX, and the y term's denominator is
        ''' also reduced by (MuX/MrxBE)². McapX is the x moment that leaves room for the axial and y
        ''' terms; McapY mirrors it. Both are floored at 0.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_COMP_RECT(ByRef Pu As Double, ByRef MuX As Double, ByRef MuY As Double, ByRef Pr As Double, ByRef MrX As Double, ByRef MrY As Double, ByRef FceX As Double, ByRef Asection As Double, ByRef FceY As Double, ByRef MyI As ProjectInformation, ByRef McapX As Double, ByRef McapY As Double, ByRef MrxBE As Double, ByRef MyXML As MyXML_Result) As Double
            '8.10.2-1
            'REFERENCE: AASHTO LRFD Bridge Design Specifications, 8TH EDITION, 2017, SECTION 8.10.1

            Dim V As Double = (Pu / Pr) ^ 2 + Math.Abs(MuX) / (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY))) + Math.Abs(MuY) / (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY) - (Math.Abs(MuX) / (MrxBE)) ^ 2))
            ' Example: the x term 5/(20 × 0.8) = 0.3125. The y term with MuY = 2, MrY = 10, FceY ×
            ' A = 50 and MrxBE = 25 is 2/(10 × (1 − 0.4 − 0.04)) = 0.357. Adding the axial 0.0625
            ' gives a ratio of about 0.732.
            MyXML.Add_SimpleEqual("rat", "", "(Pu/Pr)^ 2 + Mux/(Mrx (1 - Pu/(Fcex Asection))) + Muy / (Mry (1 - Pu / (Fcey * Asection) - (Mux/MrxBE)^ 2)) = " & Math.Round(V, 3), " from equation 8.10.2-1")
            McapX = (1 - (Pu / Pr) ^ 2 - (MuY) / (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY)))) * (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY)))
            McapX = Math.Max(McapX, 0)
            MyXML.Add_SimpleEqual("M", "cap.x", "(1 - (Pu/Pr)^2 - |Muy|/(Mry (1 - Pu/(Fce.y Asection)))) (Mrx (1 - Pu/(Fcex  Asection))) = " & Math.Round(McapX, MyI.RoundM), MyI.UnitM)
            McapY = (1 - (Pu / Pr) ^ 2 - (Math.Abs(MuX)) / (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY)))) * (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY)))
            McapY = Math.Max(McapY, 0)
            MyXML.Add_SimpleEqual("M", "cap.y", "(1 - (Pu/Pr)^2 - |Mux|/(Mrx (1 - Pu/(Fce.x Asection)))) (Mry (1 - Pu/(Fcey  Asection))) = " & Math.Round(McapY, MyI.RoundM), MyI.UnitM)
            Return V
        End Function
        ''' <summary>
        ''' Biaxial tension check returning the larger of a linear sum of ratios and an adapted
        ''' eccentricity equation. Capacities come from whichever equation governs.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_TENSION_RECT(ByRef d As Double, ByRef b As Double, ByRef Pu As Double, ByRef MuX As Double, ByRef MuY As Double, ByRef Pr As Double, ByRef MrX As Double, ByRef MrrX As Double, ByRef MrY As Double, ByRef MrrY As Double, ByRef MyI As ProjectInformation, ByRef McapX As Double, ByRef McapY As Double, ByRef MyXML As MyXML_Result) As Double
            'REFERENCE: AASHTO LRFD 8th Edition, 2017, Chapter 8, Section 8.10.1
            'AXIAL RATIO:
            Dim AR, M2, M1X, M1Y, M2X, M2Y, T As Double
            ' When MuY is zero the angle T stays 0, so cos = 1 and sin = 0 and only the d term of
            ' the relief below contributes. The report shows T in degrees.
            If MuY <> 0 Then
                T = FindAnglefromX(MuX, MuY, 0, 0)
            End If
            MyXML.Add_SimpleText("Examine stress checks for tension loading")
            MyXML.Add_SimpleEqual(GREEK_THETA, "loading", Math.Round(DEG(T), 2), " deg moment direction from x axis")
            'FIRST EQUATION
            AR = Math.Abs(Pu) / Pr + Math.Abs(MuX) / MrX + Math.Abs(MuY) / MrY
            MyXML.Add_ThreeFractionsAddSubtract("rat", "1", "", 1, "P", "u", "", "P", "r", "", "+", 1, "M", "ux", "", "M", "rx", "", "+", 1, "M", "uy", "", "M", "ry", "", Math.Round(AR, 1), " AASHTO EQ. 8.10.1-1")

            ' Each capacity leaves room for the axial term and the other axis's term. In the
            ' example M1X = (1 − 0.2 − 0.2) × 20 = 12 and M1Y = 0.6 × 10 = 6.
            M1X = (1 - Math.Abs(Pu) / Pr - Math.Abs(MuY) / MrY) * MrX
            M1Y = (1 - Math.Abs(Pu) / Pr - Math.Abs(MuX) / MrX) * MrY
            MyXML.Add_SimpleEqual("M", "cap1.x", "(1 - |Pu|/Pr - |Muy|/Mry) Mrx = " & Math.Round(M1X, MyI.RoundM), MyI.UnitM)
            MyXML.Add_SimpleEqual("M", "cap1.y", "(1 - |Pu|/Pr - |Mux|/Mrx) Mry = " & Math.Round(M1Y, MyI.RoundM), MyI.UnitM)

            'SECOND EQUATION
            MyXML.Add_SimpleText("Equation 8.10.1-2 adapted for biaxial bending")
            ' Pu enters as |Pu| here. The caller passes the signed axial load. The same tension
            ' relief term lowers the ratio and raises both capacities below.
            Dim PuRelief As Double = MyI.ConvDX * Math.Abs(Pu) * (d * Math.Abs(Math.Cos(T)) / (6 * MrrX) + b * Math.Abs(Math.Sin(T)) / (6 * MrrY))
            ' With T = 0, d = 12, ConvDX = 1, |Pu| = 10 and MrrX = 20, the relief is 10 × 12/120 =
            ' 1.0. With MuY = 0 and MuX = 4, M2 = 0.2 − 1.0 = −0.8, so AR governs.
            M2 = (Math.Abs(MuX) / MrrX + Math.Abs(MuY) / MrrY - PuRelief)
            MyXML.Add_SimpleEqual("rat", "2", "|Mux|/Mrrx + |Muy|/Mrry - Pu (d |Cos(" & GREEK_THETA & ")|)/(6 Mrrx) + b (|Sin(" & GREEK_THETA & ")|)/(6 Mrry))=" & Math.Round(M2, 3), " adapted from 8.10.1-2")

            ' The relief is added rather than subtracted here, so tension raises both
            ' second-equation capacities.
            M2X = MrrX * (1 - Math.Abs(MuY) / MrrY + PuRelief)
            M2Y = MrrY * (1 - Math.Abs(MuX) / MrrX + PuRelief)
            MyXML.Add_SimpleEqual("M", "cap2.x", "Mrrx (1 - |Muy|/Mrry - Pu (d |Cos(" & GREEK_THETA & ")|)/(6 Mrrx) + b |(Sin(" & GREEK_THETA & ")|)/(6 Mrry)) " & Math.Round(M2X, MyI.RoundM), MyI.UnitM)
            MyXML.Add_SimpleEqual("M", "cap2.y", "Mrry (1 - |Mux|/Mrrx - Pu (d |Cos(" & GREEK_THETA & ")|)/(6 Mrrx) + b |(Sin(" & GREEK_THETA & ")|)/(6 Mrry)) " & Math.Round(M2Y, MyI.RoundM), MyI.UnitM)

            ' Assigning to the function name sets the return value without leaving the function;
            ' the capacity selection below still runs.
            AASHTO_STR_CHECK_TENSION_RECT = Math.Max(AR, M2) '8.10.1-1 and 8.10.1-2
            MyXML.Add_TwoParameterMaxComma("rat", "", "rat", "1", "rat", "2", Math.Round(AASHTO_STR_CHECK_TENSION_RECT, 3), " max stress check")
            McapX = M1X
            McapY = M1Y
            ' Capacities come from the equation that gave the larger ratio, floored at 0. When the
            ' two ratios are equal, the first equation is used.
            If M2 > AR Then
                McapX = M2X
                McapY = M2Y
                McapX = Math.Max(McapX, 0)
                McapY = Math.Max(McapY, 0)
                MyXML.Add_SimpleText("Stress check 2 governs, moment capacity set from second check:")
                MyXML.Add_SimpleEqual("M", "cap.x", "Mcap.x2 = " & Math.Round(McapX, MyI.RoundM), MyI.UnitM)
                MyXML.Add_SimpleEqual("M", "cap.y", "Mcap.y2 = " & Math.Round(McapY, MyI.RoundM), MyI.UnitM)
            Else
                McapX = Math.Max(McapX, 0)
                McapY = Math.Max(McapY, 0)
                MyXML.Add_SimpleText("Stress check 1 governs, moment capacity set from first check:")
                MyXML.Add_SimpleEqual("M", "cap.x", "Mcap.x1 = " & Math.Round(McapX, MyI.RoundM), MyI.UnitM)
                MyXML.Add_SimpleEqual("M", "cap.y", "Mcap.y1 = " & Math.Round(McapY, MyI.RoundM), MyI.UnitM)
            End If
        End Function

        ''' <summary>
        ''' Bending size-effect factor. When MyI.UnitSystem is above 1, d and b are first converted
        ''' with DetermineUnitConvertor(…, 1) before being compared with the 12 and 4 thresholds.
        ''' The report prints the unconverted d and b.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFbo(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim dbck As Double = d
            Dim bbck As Double = b
            MyXML.Add_SimpleText("Calculate size effect factor for flexure per AASHTO section 8.4.4.4:")
            If MyI.UnitSystem > 1 Then
                Dim CF As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * CF.Dx
                bbck = bbck * CF.Dx
            End If
            MyXML.Add_SimpleEqual("d", "", Math.Round(d, 3), " inches")
            MyXML.Add_SimpleEqual("b", "", Math.Round(b, 3), " inches")
            Select Case WoodType
                ' For southern pine the factor is 1 only when both dimensions are below 12. A
                ' dimension of exactly 12 already gives 0.9.
                Case WoodType_MixedSouthernPine, WoodType_SouthernPine
                    MyXML.Add_SimpleText("Mixed southern pine or southern pine timber.")
                    If dbck < 12 And bbck < 12 Then
                        MyXML.Add_SimpleEqual("C", "fb", "1", " both d and b smaller than 12 inches")
                        Return 1
                    Else
                        MyXML.Add_SimpleEqual("C", "fb", "0.9", " one dimension 12 inches or greater")
                        Return 0.9
                    End If
                Case Else
                    Dim val As Double = 1.0
                    If WideFaceLoading = True Then
                        MyXML.Add_SimpleText("Timber other than mixed southern pine or southern pine for wideface loading:")
                        ' For a wide-face load the factor depends on grade only. A grade outside
                        ' the three constants returns 1.0 without a report line.
                        Select Case GradeType
                            Case GradeType_SelectStructural
                                val = 0.86
                                MyXML.Add_SimpleEqual("C", "fb", Math.Round(val, 3), " select structural timber")
                            Case GradeType_No1
                                val = 0.74
                                MyXML.Add_SimpleEqual("C", "fb", Math.Round(val, 3), " Grade No.1 timber")
                            Case GradeType_No2
                                val = 1.0
                                MyXML.Add_SimpleEqual("C", "fb", Math.Round(val, 3), " Grade No.2 timber")
                        End Select
                        Return val
                    End If
                    MyXML.Add_SimpleText("Timber other than mixed southern pine or southern pine for narrow face loading:")
                    ' Narrow-face loading checks d only: d = 16 gives (12/16)^(1/9) ≈ 0.969, and d
                    ' ≤ 12 keeps 1.
                    If dbck > 12 Then
                        val = (12 / dbck) ^ (1 / 9)
                        MyXML.Add_TwoParameterFractionExtended("C", "fb", "12 inches", "", "1/9", "d", "inches", "1/9", Math.Round(val, 3), " d greater than 12 inches")
                    Else
                        MyXML.Add_SimpleEqual("C", "fb", "1", "  12 inches or smaller")
                    End If
                    Return val
            End Select
        End Function
        ''' <summary>
        ''' Compression size-effect factor with the same unit conversion and the same southern-pine
        ''' rule. Other species use grade, and No. 2 also uses the larger of d and b. A grade
        ''' outside the constants returns 1.0 without a report line.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFco(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim dbck As Double = d
            Dim bbck As Double = b
            MyXML.Add_SimpleText("Calculate size effect factor for compression per AASHTO section 8.4.4.4:")
            If MyI.UnitSystem > 1 Then
                Dim CF As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * CF.Dx
                bbck = bbck * CF.Dx
            End If
            MyXML.Add_SimpleEqual("d", "", Math.Round(d, 3), " inches")
            MyXML.Add_SimpleEqual("b", "", Math.Round(b, 3), " inches")
            Select Case WoodType
                Case WoodType_MixedSouthernPine, WoodType_SouthernPine
                    MyXML.Add_SimpleText("Mixed southern pine or southern pine timber.")
                    If dbck < 12.0# And bbck < 12 Then
                        MyXML.Add_SimpleEqual("C", "fc", "1", " both d and b smaller than 12 inches")
                        Return 1

                    Else
                        MyXML.Add_SimpleEqual("C", "fc", "0.9", " one dimension 12 inches or greater")
                        Return 0.9
                    End If
                Case Else
                    Dim val As Double = 1.0
                    MyXML.Add_SimpleText("Timber other than mixed southern pine or southern pine:")
                    Select Case GradeType
                        Case GradeType_SelectStructural
                            val = 1.1
                            MyXML.Add_SimpleEqual("C", "fc", "1.1", " for select structural timber")
                        Case GradeType_No1
                            val = 1.1
                            MyXML.Add_SimpleEqual("C", "fc", "1.1", " for Grade 1 timber")
                        Case GradeType_No2
                            ' No. 2 bands: up to 8 gives 1.05, above 8 up to 12 gives 1.0, above
                            ' 12 gives 0.9. A 10 × 14 section therefore gets 0.9.
                            Dim MyLengthd As Double = Math.Max(dbck, bbck)
                            If MyLengthd <= 8.0# Then
                                val = 1.05
                                MyXML.Add_SimpleEqual("C", "fc", "1.05", " for Grade 2 timber with max dimension 8 inches")
                            ElseIf MyLengthd > 8.0# And MyLengthd <= 12 Then
                                val = 1.0
                                MyXML.Add_SimpleEqual("C", "fc", "1.00", " for Grade 2 timber between 8 and 12 inches")
                            Else
                                val = 0.9
                                MyXML.Add_SimpleEqual("C", "fc", "0.9", " for Grade 2 timber larger than 12 inches")
                            End If
                    End Select
                    Return val
            End Select
        End Function

        ''' <summary>
        ''' Tension size-effect factor with the same conversion and southern-pine rule. Select
        ''' structural gives 1.4, No. 1 gives 1.3, and No. 2 goes by its larger dimension.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFto(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer, ByRef MyXML As MyXML_Result) As Double
            Dim dbck As Double = d
            Dim bbck As Double = b
            MyXML.Add_SimpleText("Calculate size effect factor for tension per AASHTO section 8.4.4.4-1:")
            If MyI.UnitSystem > 1 Then
                Dim CF As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * CF.Dx
                bbck = bbck * CF.Dx
            End If
            MyXML.Add_SimpleEqual("d", "", Math.Round(d, 3), " inches")
            MyXML.Add_SimpleEqual("b", "", Math.Round(b, 3), " inches")
            Select Case WoodType
                Case WoodType_MixedSouthernPine, WoodType_SouthernPine
                    MyXML.Add_SimpleText("Mixed southern pine or southern pine timber.")
                    If dbck < 12.0# And bbck < 12 Then
                        MyXML.Add_SimpleEqual("C", "ft", "1", " both d and b smaller than 12 inches")
                        Return 1
                    Else
                        MyXML.Add_SimpleEqual("C", "ft", "0.9", " one dimension 12 inches or greater")
                        Return 0.9
                    End If
                Case Else
                    Dim val As Double = 1.0
                    MyXML.Add_SimpleText("Timber other than mixed southern pine or southern pine:")
                    Select Case GradeType
                        Case GradeType_SelectStructural
                            val = 1.4
                            MyXML.Add_SimpleEqual("C", "ft", "1.4", " for select structural timber")
                        Case GradeType_No1
                            val = 1.3
                            MyXML.Add_SimpleEqual("C", "ft", "1.3", " for Grade 1 timber")
                        Case GradeType_No2
                            ' No. 2 bands: up to 8 gives 1.2, up to 10 gives 1.1, up to 12 gives
                            ' 1.0, above 12 gives 0.9. A 6 × 10 section gets 1.1.
                            Dim MyLengthd As Double = Math.Max(dbck, bbck)
                            If MyLengthd <= 8.0# Then
                                val = 1.2
                                MyXML.Add_SimpleEqual("C", "ft", "1.2", " for Grade 2 timber with max dimension 8 inches")
                            ElseIf MyLengthd > 8.0# And MyLengthd <= 10.0# Then
                                val = 1.1
                                MyXML.Add_SimpleEqual("C", "ft", "1.1", " for Grade 2 timber with max dim. between 8 and 10 inches")
                            ElseIf MyLengthd > 10.0# And MyLengthd <= 12 Then
                                val = 1.0
                                MyXML.Add_SimpleEqual("C", "ft", "1.0", " for Grade 2 timber with max dim. between 10 and 12 inches")
                            Else
                                val = 0.9
                                MyXML.Add_SimpleEqual("C", "ft", "0.9", " for Grade 2 timber larger than 12 inches")
                            End If
                    End Select
                    Return val
            End Select

        End Function
        ''' <summary>
        ''' The strength × Cf product and d are converted when UnitSystem is above 1. A product of
        ''' 1.15 or less returns 1. Above that, d ≤ 4 returns 0.85 and larger d returns 1; for
        ''' example 1.5 with d = 3.5 gives 0.85. The AASHTO_ version below computes the same thing.
        ''' </summary>
        Public Function Cm_WetServiceFactorFbo(ByRef d As Double, ByRef Fbo As Double, ByRef Cf As Double, ByRef MyI As ProjectInformation) As Double
            Dim dbck As Double = d
            Dim fbck As Double = Fbo * Cf
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * UC.Dx
                fbck = fbck * UC.fc
            End If
            If fbck <= 1.15 Then
                Return 1
            Else
                If dbck <= 4.0# Then
                    Return 0.85
                Else
                    Return 1
                End If
            End If
        End Function
        Public Function AASHTO_Cm_WetServiceFactorFbo(ByRef d As Double, ByRef Fbo As Double, ByRef Cf As Double, ByRef MyI As ProjectInformation) As Double
            '8.4.4.2-1 AASHTO LRFD 8th edition 
            Dim dbck As Double = d
            Dim fbck As Double = Fbo * Cf
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * UC.Dx
                fbck = fbck * UC.fc
            End If
            If fbck <= 1.15 Then
                Return 1
            Else
                If dbck <= 4.0# Then
                    Return 0.85
                Else
                    Return 1
                End If
            End If
        End Function
        ''' <summary>
        ''' Four cases: a product of 0.75 or less returns 1 for d ≤ 4 and 0.91 otherwise. Above 0.75
        ''' it returns 0.8 for d ≤ 4 and 0.91 otherwise. For example 1.0 with d = 3.5 gives 0.8.
        ''' </summary>
        Public Function AASHTO_Cm_WetServiceFactorFco(ByRef d As Double, ByRef Fco As Double, ByRef Cf As Double, ByRef MyI As ProjectInformation) As Double
            '8.4.4.2-1 AASHTO LRFD 8th edition 
            'REFERENCE: AASHTO LRFD EQUATION 8.4.4.2-2
            Dim dbck As Double = d
            Dim fbck As Double = Fco * Cf
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                dbck = dbck * UC.Dx
                fbck = fbck * UC.fc
            End If
            If fbck <= 0.75 Then
                If dbck <= 4 Then
                    Return 1
                Else
                    Return 0.91
                End If
            Else
                If dbck <= 4 Then
                    Return 0.8
                Else
                    Return 0.91
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns 2.5/0.85 ≈ 2.941 and writes its report line; Ckf_Comp below does the same with
        ''' 2.5/0.9 ≈ 2.778.
        ''' </summary>
        Public Function Ckf_Flexure(ByRef MyXML As MyXML_Result) As Double
            'REFERENCE: AASHTO LRFD 8th Edition, 2017, Chapter 8, Section 8.5.2.2
            Dim Val As Double = 2.5 / 0.85
            MyXML.Add_FractionSimple("C", "kf.flexure", "2.5", "", "0.85", "", Math.Round(Val, 3), " Per. AASHTO LRFD Sec. 8.5.2.2")
            Return Val
        End Function
        Public Function Ckf_Comp(ByRef MyXML As MyXML_Result) As Double
            'REFERENCE: AASHTO LRFD 8th Edition, 2017, Chapter 8, Section 8.5.2.2
            Dim Val As Double = 2.5 / 0.9
            MyXML.Add_FractionSimple("C", "kf.comp", "2.5", "", "0.9", "", Math.Round(Val, 3), " Per. AASHTO LRFD Sec. 8.5.2.2")
            Return Val
        End Function


        ''' <summary>
        ''' Analyzes every candidate in T1 under the same load, keeps those whose ratio lies in (0,
        ''' 1], and picks the one with the smallest area. When OptAsk is set, a selection form lets
        ''' the user choose instead. The method returns an index into T1, or −1 when nothing
        ''' qualifies or nothing is chosen.
        ''' </summary>
        Public Function Optimize(ByRef T1 As List(Of TimberSection), ByRef SEC As TimberSection, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef TC As TimberDesignCode, ByRef FS_LL As Double, ByRef MyDescribe As String, ByVal OptAsk As Boolean, ByVal IsCompMember As Boolean, ByVal IsTempMember As Boolean, ByRef Timber() As StructuralMaterial) As Integer
            Dim BC2(T1.Count - 1) As Beam_Check
            ' OW is the weight of the current section; dead-load moments are rescaled relative to
            ' it for each candidate.
            Dim OW As Double = SEC.GetWeight(Timber, MyI)
            For I = 0 To T1.Count - 1
                Dim MyLL As BeamLoad = Nothing
                MyLL = MyL
                Dim MyXML As New MyXML_Result
                ' Dead-load moments scale with the candidate's weight over OW. A candidate
                ' weighing 40 against OW = 50 scales an MxDL of 10 to 8; live-load moments are not
                ' changed.
                MyLL.MxDL = MyLL.MxDL * (T1(I).GetWeight(Timber, MyI) / OW)
                MyLL.MyDL = MyLL.MyDL * (T1(I).GetWeight(Timber, MyI) / OW)
                AnalyzePost(T1(I), MyLL, BC2(I), MyI, Timber(T1(I).TimbMatIndex), TC, IsCompMember, IsTempMember, MyXML)
            Next
            ' For factored codes each ratio is multiplied by FS_LL before the pass test; service
            ' codes keep their ratios as computed.
            If TC.IsService = False Then
                For I = 0 To T1.Count - 1
                    BC2(I).StressCheck = BC2(I).StressCheck * FS_LL
                Next
            End If
            Dim CC As Integer = -1
            Dim Mi As Integer = -1
            Dim BP() As Integer = Nothing
            Dim AR() As Double = Nothing
            Dim BT() As String = Nothing
            Dim BTsorted() As String = Nothing
            Dim AI As Double
            For I = 0 To T1.Count - 1
                ' A ratio of exactly 1 passes. A ratio of zero or below is excluded, as is any
                ' ratio above 1.
                If BC2(I).StressCheck <= 1.0# And BC2(I).StressCheck > 0.0# Then
                    CC = CC + 1
                    ' ReDim Preserve grows the index, area and label arrays by one slot per
                    ' passing section, so BP(k), AR(k) and BT(k) describe the same candidate.
                    ReDim Preserve BP(CC), AR(CC), BT(CC)
                    If CC = 0 Then AI = T1(I).A
                    BP(CC) = I
                    AR(CC) = T1(I).A
                    BT(CC) = T1(I).Name & ", Stress check= " & Math.Round(BC2(I).StressCheck, 3)
                    Try
                        ' AI starts at the first passing area, and the ≤ test lets later ties win.
                        ' Passing areas 30, 24, 24 select the third candidate.
                        If T1(I).A <= AI Then
                            AI = T1(I).A
                            Mi = I
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next
            ' Sorting runs only when at least one section passed; the selection form below is
            ' opened only in the same case.
            If Mi >= 0 Then
                Call SortListRedesignList(AR, BP, BT, 10, MyI, BTsorted, False)
            End If
            If OptAsk Then
                If Mi >= 0 Then
                    Dim MT As Integer = 0
                    Dim FX As New FRM_OptimizeSlabsSelect(BP, AR, BTsorted, MT, MyDescribe)
                    ' The form returns a position within BP, which is mapped back to the T1 index.
                    ' A negative selection gives −1.
                    Mi = If(FX.MyVAL >= 0, BP(FX.MyVAL), -1)
                Else
                    ' This message appears only when OptAsk is set and no section passed; Mi is
                    ' still −1 and is returned as such.
                    MsgBox("Optimization failed to find a proper steel section.", , "Optimization: Routine failed to find proper reinforcement")
                End If
            End If
            Return Mi
        End Function
    End Class
End Module
