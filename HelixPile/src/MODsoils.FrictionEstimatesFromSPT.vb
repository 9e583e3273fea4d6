Partial Module MODsoils


    ''' <summary>
    ''' Returns a limit pressure in MPa when MyU is 2 and is scaled to MyU otherwise. For example,
    ''' an Nspt of 30 gives 1.5 MPa in sand and 2.0 MPa in silt.
    ''' </summary>
    Public Function EstimatePLfromSPT(ByRef Nspt As Double, ByRef MyU As Integer, ByVal SoilType As Integer) As Double
        ' BASED ON MENARD CORRELATIONS
        Dim PL As Double
        ' Peat and any unlisted soil type leave PL at 0, and 0 stays 0 after unit scaling.
        Select Case SoilType
            Case 1 'SAND
                PL = Nspt / 20 'IN MPa

            Case 2 'SILT
                PL = Nspt / 15 'IN MPa

            Case 3 'CLAY
                PL = Nspt / 20

            Case 4 'PEAT
                'CAN'T BE COMPUTED WITH SPT
        End Select
        Dim U1 As Double = 1 'MPa
        If MyU <> 2 Then
            U1 = UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            PL *= U1
        End If
        Return PL
    End Function

    Public Function EstimateFrictionFromSPT(ByRef N60 As Double, ByRef SVE1 As Double, ByRef MyI As ProjectInformation, ByRef IsRad As Boolean) As Double
        ' With On Error Resume Next, a failing step is skipped instead of stopping the design, so
        ' the returned angle may rest on partial work.
        On Error Resume Next
        'BASE VALUE OF SVE FOR A DATA SET OF SANDY SOILS IN PENN DOT (CPT TESTS)
        Dim SVE2 = SVE1
        Dim SVref As Double = 0.048 '   TSF

        If MyI.UnitSystem > 1 Then SVE2 *= UnitConvert(MyI.UnitSystem - 1).S / UnitConvert(0).S
        SVE2 *= 1000 'CONVERT TO TSF

        'IT IS STANDARD PRACTICE TO JUST SUBTRACT 5 Degrees BECAUSE SPT HAMMERS VARY IN FREE FALL EFFICIENCY
        'METER AND ROBERTSON R&D PERCENTILES FOR SPT, RANGE 45-60% WITH A MEDIAN OF 55%.  NOT VERY MUCH ROOM FOR HAMMER EFFICIENCY VARIATION.
        'MAYNE PRESENTED ANOTHER VERSION OF THIS CORRELATION WITH GLOBAL DATA WITH THE FORM OF PHI=25+15.4*(N1-60)^0.5
        'THE CONSTANT IT HAS BEEN SET TO 25 INSTEAD OF 30 IN ORDER TO ACCOUNT THE EFFECT OF DIFFERENT HAMMERS EFFICIENCIS THAT TEND TO VARY ORDER OF 5 DEGREES

        Dim A1 As Double = 25 + 28 * ((N60 / (SVref * SVE2)) ^ 0.5)
        ' The angle is capped at 55 degrees. For example, N60/(SVref*SVE2) = 0.25 gives 25 +
        ' 28*0.5 = 39 degrees, which is below the cap.
        A1 = Math.Min(A1, 55)
        Dim y = A1

        ' This factor is pi/180. It is applied after the cap, so the cap is always in degrees.
        If IsRad Then y *= 0.017453292519943295
        Return y
    End Function
    Public Function EstimateFrictionFromSPT(ByRef N60 As Double, ByRef SVE1 As Double, ByRef MyI As ProjectInformation, ByRef IsRad As Boolean, ByRef MyXL As MyXML_Result) As Double
        On Error Resume Next
        'BASE VALUE OF SVE FOR A DATA SET OF SANDY SOILS IN PENN DOT (CPT TESTS)
        Dim SVE2 = SVE1
        Dim SVref As Double = 0.048 '   TSF

        If MyI.UnitSystem > 1 Then SVE2 *= UnitConvert(MyI.UnitSystem - 1).S / UnitConvert(0).S
        SVE2 *= 1000 'CONVERT TO TSF

        'IT IS STANDARD PRACTICE TO JUST SUBTRACT 5 Degrees BECAUSE SPT HAMMERS VARY IN FREE FALL EFFICIENCY
        'METER AND ROBERTSON R&D PERCENTILES FOR SPT, RANGE 45-60% WITH A MEDIAN OF 55%.  NOT VERY MUCH ROOM FOR HAMMER EFFICIENCY VARIATION.
        'MAYNE PRESENTED ANOTHER VERSION OF THIS CORRELATION WITH GLOBAL DATA WITH THE FORM OF PHI=25+15.4*(N1-60)^0.5
        'THE CONSTANT IT HAS BEEN SET TO 25 INSTEAD OF 30 IN ORDER TO ACCOUNT THE EFFECT OF DIFFERENT HAMMERS EFFICIENCIS THAT TEND TO VARY ORDER OF 5 DEGREES

        Dim A1 As Double = 25 + 28 * ((N60 / (SVref * SVE2)) ^ 0.5)
        A1 = Math.Min(A1, 55)
        Dim y = A1

        With MyXL
            ' The report always records the angle in degrees, even when the caller asked for
            ' radians.
            .Add_OneParameterMergeTwoParameterFraction(GREEK_PHI, "SPT", "25 + 28", "", "", "N", "60", Math.Round(SVref, 4) & " " & GREEK_Sigma, "ve", Math.Round(A1, 3), "deg but smaller than 55 deg")
        End With

        If IsRad Then y *= 0.017453292519943295
        Return y
    End Function


    Public Function EstimateFrictionFromSPT_Ftc(ByRef N As Double, ByRef SVE1 As Double, ByRef MyI As ProjectInformation, ByRef IsRad As Boolean) As Double
        'BASE VALUE OF SVE FOR A DATA SET OF SANDY SOILS IN PENN DOT (CPT TESTS)
        Dim SVE2 As Double = 100 'KSF
        ' SVE2 is a 100 ksf reference moved into the project unit system, so SVE1 must be in
        ' project units.
        If MyI.UnitSystem <> 2 Then SVE2 *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

        ' For example, N = 20 with SVE1 = 0 gives (20/12.2)^0.34, about 1.18, and atan of that is
        ' about 49.8 degrees.
        Dim A1 As Double = (N / (12.2 + 20.3 * SVE1 / SVE2)) ^ 0.34
        A1 = Math.Atan(A1)
        If Not IsRad Then A1 *= toDEG 'TO DEGREES
        Return A1

    End Function
    Public Function EstimateFrictionFromSPT_Ftc(ByRef N As Double, ByRef SVE1 As Double, ByRef MyI As ProjectInformation, ByRef IsRad As Boolean, ByRef MyXL As MyXML_Result) As Double
        'BASE VALUE OF SVE FOR A DATA SET OF SANDY SOILS IN PENN DOT (CPT TESTS)
        Dim SVE2 As Double = 100 'KSF
        If MyI.UnitSystem <> 2 Then SVE2 *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S

        Dim A1 As Double = (N / (12.2 + 20.3 * SVE1 / SVE2)) ^ 0.34

        With MyXL
            .Add_FractionOneByTwo("a", "1", "N", "SPT", "", "12.2 + 20.3 " & GREEK_Sigma, "ve", "", "/" & Math.Round(SVE2, 3), "", "", Math.Round(N / (12.2 + 20.3 * SVE1 / SVE2), 3), " ")
        End With

        ' Math.Atan returns radians. The report step below converts to degrees itself, so it must
        ' stay before the optional degree conversion.
        A1 = Math.Atan(A1)
        With MyXL
            .Add_ThreeParameterMerge(GREEK_PHI, "SPT.tc", "atan[", "", "", "", "", "a", "1", "0.34", "", ")", "", "", "", Math.Round((A1 * 180) / Math.PI, 2), " degrees (Triaxial compression eq)")
        End With

        If Not IsRad Then A1 *= toDEG 'TO DEGREES
        Return A1
    End Function

    'KULLHAWY & CHEN (2007 METhOD)
    Public Function EstimateFrictionFromSPT_KullhawyChen_2007(ByRef N60 As Double, ByRef IsRAD As Boolean) As Double
        ' For example, N60 = 10 gives 36.7 degrees. N60 = 0 makes Log10 return negative infinity.
        Dim phi As Double = 27.5 + 9.2 * Math.Log10(N60) ' DEG

        If IsRAD Then phi *= 0.017453292519943295
        Return phi
    End Function
    Public Function EstimateFrictionFromSPT_KullhawyChen_2007(ByRef N60 As Double, ByRef IsRAD As Boolean, ByRef MyXL As MyXML_Result) As Double
        Dim phi As Double = 27.5 + 9.2 * Math.Log10(N60) ' DEG

        With MyXL
            .Add_ThreeParameterMerge(GREEK_PHI, "", "27.5", "", "", "+", "", "9.2 log(", "", "", "", "N", "60", "", ")", Math.Round(phi, 3), " deg, Kullhaway-Chen 2007")
        End With


        If IsRAD Then phi *= 0.017453292519943295
        Return phi
    End Function


    Public Function EstimateFrictionFromSPT_Kullhawy_Mayne_1990(ByRef N60 As Double, ByRef IsRAD As Boolean, ByRef MySVE As Double, ByRef MyXL As MyXML_Result, ByRef PA As Double) As Double
        ' Only the ratio MySVE/PA is used, so both must be in the same units.
        Dim PHI As Double = Math.Atan((N60 / (12.2 + 20.3 * (MySVE / PA))) ^ 0.34)
        If IsRAD = False Then PHI *= toDEG 'TO DEGREES
        Dim mystext1 As Double = (12.2 + 20.3 * (MySVE / PA))
        Dim MyText2 As Double = N60 / mystext1
        With MyXL
            ' The rows m1 and m2 print the denominator and the blow-count ratio as separate report
            ' steps.
            .Add_OneParameterMergeTwoParameterFraction("m", "1", "12.2", "", "20.3", GREEK_Sigma, "ve", "p", "a", Math.Round(mystext1, 3), "")
            .Add_ParenthesesTwoParameterFractionExternalPower("m", "2", "N", "60", "m", "1", "", MyText2, "")
        End With
        Dim MyD As String = "deg"
        If IsRAD Then MyD = "rad"
        With MyXL
            .Add_ThreeParameterMerge(GREEK_PHI, "", "[tan", "", "-1", "(", "", "m", "2", "", ")]", "", "", "0.34", "", Math.Round(PHI, 3), MyD)
        End With


        Return PHI
    End Function

    Public Function EstimateFrictionFromSPT_Clays_Perry_1977(ByRef N60 As Double, ByRef SVE As Double, ByRef MyI As ProjectInformation, ByRef IsRAD As Boolean, ByRef MyXL As MyXML_Result) As Double
        'BASE VALUE OF SVE FOR A DATA SET OF SANDY SOILS IN PENN DOT (CPT TESTS)
        Dim SVE2 As Double = 48 'BLOWS/FT/TSF

        If MyI.UnitSystem > 1 Then
            ' The 48 blows/ft/TSF reference is rescaled so that SVE can stay in project units.
            Dim U As Double = UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
            SVE2 *= 1 / U
        End If

        Dim MyphI As Double = 25 + 28 * ((N60 / (SVE2 * SVE)) ^ 0.5)

        With MyXL
            .Add_ThreeParameterMerge(GREEK_PHI, "", "25", "", "", "+", "", "28 (", "", "", "", "N", "60", "", ")", Math.Round(MyphI, 3), " deg, Kullhaway-Chen 2007")

            .Add_OneParameterMergeOneParamTimesOneParameterByTwoFraction(GREEK_PHI, "cv", "25", "", "28", "", "+", "N", "60", GREEK_Lamda, GREEK_PHI, GREEK_Sigma, "ve", "0.5", Math.Round(MyphI, 3), " degrees")
            .Add_SimpleEqual(GREEK_Sigma, "ve", Math.Round(SVE, 3), MyI.UnitS)
            .Add_SimpleEqual(GREEK_Lamda, GREEK_PHI, Math.Round(SVE2, 4), "blows/ft/" & MyI.UnitS)

        End With

        If IsRAD Then MyphI *= 0.017453292519943295
        Return MyphI
    End Function

    'SABATINI, 2006
    Public Function EstimateFrictionFromSPT_Sabatini_2002(ByRef N160 As Double, ByRef IsRAD As Boolean, ByRef MySVE As Double, ByRef MyXL As MyXML_Result, ByRef PA As Double) As Double
        ' For example, N160 = 25 gives sqrt(385) + 20, about 39.6 degrees. N160 = 0 gives 20
        ' degrees.
        Dim phi As Double = ((15.4 * N160) ^ 0.5) + 20
        Dim Deg = "deg"
        If IsRAD Then
            phi *= 0.017453292519943295
            Deg = "rad"
        End If
        With MyXL
            ' The value is converted before the report step, so the report shows radians with the
            ' label "rad" when IsRAD is set.
            .Add_ThreeParameterMerge(GREEK_PHI, "", "15.4", "", "0.5", "", "", "N1", "60", "0.5", "+", "20", "", "", "", Math.Round(phi, 3), Deg)
        End With

        Return phi
    End Function


    Public Function Estimate_KreeseFromFrictionAngle(ByVal FR As Double, ByRef IsRAD As Double, ByRef MyU As Integer) As Double
        Dim K0 As Double

        'SOURCE 'Towards a Robust and Modular Pile-Soil-Structure Interaction Model in STAAD.Pro' Sarper Demirci 2017
        'sourced from 1985 liquefe triaxial test results

        Dim myfr As Double = FR
        ' IsRAD is a Double here, and a value of zero means FR is in degrees.
        If IsRAD = False Then myfr *= 0.017453292519943295 '              Change to radians

        ' For example, 30 degrees gives 320*0.577 - 152.38, about 32.4 t/m2.
        K0 = 320.0 * Math.Tan(myfr) - 152.38   ' in t / m2
        ' Below about 26.9 degrees the formula drops under 10, so the floor applies.
        K0 = Math.Max(K0, 10)   'LARGER THAN .1 BAR


        If MyU > 1 Then K0 *= UnitConvert(0).Fsub / UnitConvert(MyU - 1).Fsub

        Return K0
    End Function


    Public Function Estimate_e50_FromSu(ByRef Su As Double, ByRef MyU As Integer) As Double
        Dim Su2 As Double = Su 'TO ENGLISH
        ' The table is in English units, so Su is converted into them before the lookup.
        If MyU > 1 Then Su2 *= UnitConvert(0).c / UnitConvert(MyU - 1).c

        'THKS 2019
        Dim SU_i(7) As Double
        Dim e50(7) As Double
        SU_i(0) = 0 : e50(0) = 0.03
        SU_i(1) = 200 : e50(1) = 0.03
        SU_i(2) = 500 : e50(2) = 0.02
        SU_i(3) = 800 : e50(3) = 0.01
        SU_i(4) = 1250 : e50(4) = 0.007
        SU_i(5) = 3000 : e50(5) = 0.005
        SU_i(6) = 7250 : e50(6) = 0.004
        ' The huge last breakpoint keeps any Su above 7250 on 0.004 instead of leaving the table.
        SU_i(7) = 7.25E+11 : e50(7) = 0.004

        Dim Y1 As Double
        Dim ii As Integer = 0
        If Not Find_VALatX(SU_i, e50, Su2, Y1, ii) Then
            ' If the lookup fails, the softest strain, 0.03, is used.
            Y1 = 0.03
        End If

        Return Y1
    End Function


    Public Function Estimate_KoOCR_FrictionalSoils_Mayne_SPT(ByRef N160 As Double, ByRef FR As Double, ByRef SL As Soil, ByRef SVeff1 As Double, ByRef IsRAD As Boolean, ByRef MyI As ProjectInformation) As Double
        Dim OCR1 As Double = Estimate_OCR_FrictionalSoils_Mayne_SPT(N160, SL, SVeff1, MyI)

        Return Ko_MayneKullhawy_1982_Sands(OCR1, FR, IsRAD)
    End Function


    'Page 58 Kim-Lee CPT Correlations
    Public Function Estimate_OCR_FrictionalSoils_Mayne_SPT(ByRef N160 As Double, ByRef SL As Soil, ByRef SVeff1 As Double, ByRef MyI As ProjectInformation) As Double
        Dim OCR1 As Double = 1

        Dim Sigp As Double = Estimate_SigmaPast_FromSPT(N160, SL)
        ' With zero or negative effective stress, OCR stays 1. A result below 1 is also raised to
        ' 1.
        If SVeff1 > 0 Then
            OCR1 = Sigp / SVeff1
            OCR1 = Math.Max(OCR1, 1)
        End If
        Return OCR1
    End Function
    Public Function Estimate_OCR_FrictionalSoils_Mayne_SPT(ByRef N160 As Double, ByRef SOILTYPE As Integer, ByRef SVeff1 As Double) As Double
        Dim OCR1 As Double = 1

        Dim Sigp As Double = Estimate_SigmaPast_FromSPT(N160, SOILTYPE)
        If SVeff1 > 0 Then
            OCR1 = Sigp / SVeff1
            OCR1 = Math.Max(OCR1, 1)
        End If
        Return OCR1
    End Function

    Public Function Estimate_SigmaPast_FromSPT(ByRef N160 As Double, ByRef SL As Soil) As Double
        Return Estimate_SigmaPast_FromSPT(N160, SL.SoilType)
    End Function
    Public Function Estimate_SigmaPast_FromSPT(ByRef N160 As Double, ByRef SOILTYPE As Integer) As Double
        'N IS CORRECTED SPT (N160) FOR LOCAL OVERBURDEN PRESSURE (ASTM D4633‐86) and turned into kPa

        'IN FRICTIONAL SOILS W/ N160<30 THE CRITICAL STRESS RATIO FOR SANDS (CSR=0.6) MAY VARY FROM 0.59-0.95 
        'WITH A MEAN OF 0.75, BUT MORE TYPICALLY 0.7-0.8 THKS 2020

        'Schmertmann(1978) mean in clay and silts = 0.8
        'Mayne (2009) Cone Calibration Chambers CSR=0.83 (sand)
        'Mayne (2013) CSR=0.8 (clays and silts)
        Dim Patm As Double = 2.1162 'in ksf
        ' Patm follows the global GeneralInfo unit system, not a passed project, so the result is
        ' in that system.
        If GeneralInfo.UnitSystem <> 1 Then Patm *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S 'UNIT SYSTEM TO TSF

        Dim m1 As Double = 0.6
        ' For example, with m1 = 0.6 and N160 = 10 the result is 0.47*2.1162*10^0.6, about 3.96
        ' ksf.
        If SOILTYPE = 2 Then m1 = 0.8

        'Gravels, N<50 bpf use Gravel equation; otherwise, sand equation
        If SOILTYPE = 3 Then
            ' For example, N160 = 20 gives 0.15*2.1162*20, about 6.35 ksf.
            Return Estimate_SigmaPast_FromSPT_Gravel(N160, Patm)
        ElseIf SOILTYPE = 0 Or SOILTYPE = 2 Then 'Clays and SILTS
            ' Soil types other than 0, 2 and 3 fall through and return 0, which makes the OCR
            ' callers return 1.
            Return Estimate_SigmaPast_FromSPT(N160, m1, Patm)
        End If


    End Function

    Public Function Estimate_SigmaPast_FromSPT(ByRef N160 As Double, ByRef m As Double, ByRef Patm As Double) As Double
        'N IS CORRECTED SPT (N160) FOR LOCAL OVERBURDEN PRESSURE (ASTM D4633‐86) and turned into kPa

        Return 0.47 * Patm * N160 ^ m

    End Function
    Public Function Estimate_SigmaPast_FromSPT_Gravel(ByRef N160 As Double, ByRef Patm As Double) As Double
        'N IS CORRECTED SPT (N160) FOR LOCAL OVERBURDEN PRESSURE (ASTM D4633‐86) and turned into kPa

        Return 0.15 * Patm * N160

    End Function

    'MOST USED EQUATION (ALSO PERRY 1977, BOWLES 1996 ETC) Mayne&Kullhawy 1982

    Public Function SPT_N1_60(ByRef SL As Soil, ByRef N60 As Integer, ByRef SVeff1 As Double, ByRef MyI As ProjectInformation) As Double

        Dim Patm As Double = 2.1162 ' in ksf
        'difference between sand and clay due to grain stress, with N60
        ' For clay, the model exponent is 
        '     CN = 0.5, while for clean sands CN = 1.0.
        Dim Cn_exp As Double = 0.5
        ' The overall exponent is 0.5*Cn_exp. That is 0.5 for type 1 and 0.25 for all other types.
        If SL.SoilType = 1 Then Cn_exp = 1

        ' This is the stress at 7.5 depth units, used as a floor so the correction stays bounded
        ' near the surface.
        Dim VEFF As Double = SL.gd * MyI.ConvG * 7.5

        If MyI.UnitSystem <> 1 Then
            Patm *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S 'UNIT SYSTEM TO TSF
            VEFF *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S 'UNIT SYSTEM TO KSF
        End If

        VEFF = Math.Max(VEFF, SVeff1) 'KSF

        ' For example, N60 = 20 with Patm/VEFF = 0.5 gives 14.1 for sand and 16.8 for other soils.
        Return (N60) * (((Patm / VEFF) ^ 0.5) ^ Cn_exp)
    End Function
    Public Function SPT_N1_60(ByRef SOILTYP As Integer, ByRef N60 As Integer, ByRef SVeff1 As Double, ByRef MyI As ProjectInformation) As Double

        Dim Patm As Double = 2.1162 ' in ksf
        'difference between sand and clay due to grain stress, with N60
        ' For clay, the model exponent is 
        '     CN = 0.5, while for clean sands CN = 1.0.
        Dim Cn_exp As Double = 0.5
        If SOILTYP = 1 Then Cn_exp = 1

        ' This overload uses a fixed unit weight of 0.115 instead of the layer's own value.
        Dim VEFF As Double = 7.5 * 0.115

        If MyI.UnitSystem <> 1 Then
            Patm *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S 'UNIT SYSTEM TO TSF
            VEFF *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S 'UNIT SYSTEM TO KSF
        End If

        VEFF = Math.Max(VEFF, SVeff1) 'KSF

        Return (N60) * (((Patm / VEFF) ^ 0.5) ^ Cn_exp)
    End Function

    Public Function SoilModel_ReturnE(ByRef s As Soil, ByRef sv As Double, Optional ByVal OptConsiderSide As Boolean = False) As Double
        Dim E3 As Double
        ' Soil type 5 always uses s.E directly, whatever its Model is.
        If s.SoilType = 5 Then
            'OK AS LINEAR SOIL MODEL, E
            E3 = s.E
        Else
            Select Case s.Model

                Case MODELS.Gibbs
                    E3 = s.E
                Case MODELS.Janbu '(Poulos & Mattes, 1971)
                    ' For example, E = 500 with sv/Pref = 4 and m = 0.5 gives 1000. An sv of 0
                    ' with m > 0 gives 0.
                    E3 = s.E * (sv / s.Pref) ^ s.m 'definition of internal soil-structure interaction by elasto-plastic spring-wise universal soil interaction model (university Angers - France)

                Case MODELS.Burland ' BURLAND & BURBIDGE (1985) BURLAND LINEAR FAIRHURST MODEL
                    ' An unlisted Model leaves E3 at 0.
                    E3 = s.E * (sv / s.Pref) ^ s.m
            End Select
        End If
        'CONSIDER SOIL SIDE E FOR ROCK
        If OptConsiderSide AndAlso s.SoilType = 5 AndAlso s.RatioErock_Side > 0 Then
            ' The side ratio applies only to type 5 soils with a positive ratio.
            E3 *= s.RatioErock_Side
        End If

        Return E3
    End Function


    Public Sub UsedSoilsInAllDesignSections(ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef Iused() As Integer)
        Dim m2 As Integer = DS.GetUpperBound(0)
        For i = 0 To DS.GetUpperBound(0)
            UsedSoils(DS(i), B, Iused)
        Next
        ' The duplicate removal runs after every section has been appended, so layers shared
        ' between sections appear once.
        Array_removeDuplicates(Iused)
        'remove if -1 or marked as a duplicate
        For i = Iused.GetUpperBound(0) To 0 Step -1
            If Iused(i) = -1 Or Iused(i) = -1000011 Then Array_RemoveItem(Iused, i)
        Next
    End Sub

    Public Sub UsedSoils(ByRef DS As DesignSection, ByRef B As List(Of Boring), ByRef Iused() As Integer)
        Dim m1, m2 As Integer
        Dim i1 As Integer
        ' Nothing is treated as an empty list, so new indices start at 0.
        If Iused Is Nothing Then
            i1 = -1
        Else
            i1 = Iused.GetUpperBound(0)
        End If


        ' The boring layers are used when custom line mode is off or no layer lines exist.
        If Not DS.UseCustomLineMode Or DS.LayerLines Is Nothing Then
            m1 = B(DS.BoringIndex).Nlayers()
            ReDim Preserve Iused(i1 + m1)
            m2 = m1
            ' Boring layers are numbered from 1 up to Nlayers, while the layer lines below are
            ' numbered from 0.
            For i = 1 To m2
                Iused(i1 + i) = B(DS.BoringIndex).MyLayerIndex(i)
            Next
        Else
            m1 = DS.LayerLines.Count - 1
            ReDim Preserve Iused(i1 + m1 + 1)
            m2 = m1
            For i = 0 To m2
                Iused(i1 + i + 1) = DS.LayerLines(i).Index
            Next
        End If
    End Sub

End Module
