' Classifies steel cross-sections and works out flexural buckling resistance for IS800 design,
' writing each intermediate value into the MyCalc report as it goes. Two functions return a
' section class from 1 to 4: one for a flange under axial force and weak-axis bending, and one for
' a circular pipe based on D/tP. The third returns the compression buckling resistance. The
' functions share no state. Each takes the section S and a yield stress, and uses
' ProjectInformation for the unit system and rounding. Both classifiers rescale their reference
' stress from N/mm² into the project units before forming epsilon, so the ratio to Fy stays
' dimensionless.
Imports HelixPile.ModMain
Imports RenveVo
Imports MathNet.Numerics

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns the flange class by comparing the outstand width-to-thickness ratio with three
        ''' limits in turn. Mxx and N, together with Myy, also feed the stress coefficient kc. Every
        ''' step is appended to MyCalc, so the report follows the order of the calls below.
        ''' </summary>
        Public Function IS800_Classify_FlangeWeakAxialAndBending(
                         ByRef S As SteelBeam,
                         ByRef Fy As Double,
                         ByRef Myy As Double, ByRef Mxx As Double,
                         ByRef N As Double, ByRef MyI As ProjectInformation,
                         ByRef MyCalc As MyXML_Result) As Integer

            ' Read as a Boolean below: a nonzero value selects limits divided by C, and zero
            ' selects limits divided by C to the power 1.5.
            Dim C1st As Integer = 1

            Dim FlangeClassLimit1 As Double
            Dim FlangeClassLimit2 As Double
            Dim FlangeClassLimit3 As Double
            Dim ServicibilityReductioneta As Double


            Dim Alpha As Double
            Dim ClassNA As Double
            Dim C As Double
            Dim ClassEta As Double
            Dim ClassEta1 As Double
            Dim ClassEta2 As Double
            Dim ClassDF As Double
            Dim EtaC As Double
            Dim ClassFC As Integer
            Dim kc As Double
            Dim CT As Double
            Dim DorB As Double
            Dim DorB1 As Double

            MyCalc.Add_SimpleText("Classify flange in axial load and bending:")
            MyCalc.Add_SimpleText("IS800 missing specs, use EC3 classification:")

            'First calculate depth of NA from clause 6.2.9.1.2 & 6.2.9.2
            ClassNA = EC3_Return_Hbeam_WeakNA_Plastic(S, Myy, N, MyI, Alpha)
            MyCalc.Add_SimpleEqual("Approx. location of NA from plastic analysis " & GREEK_ALPHA, "temp",
                      Math.Round(ClassNA, 3), " ")

            'read C the flange length defines in clause 6.2.9.1.1(c) & 6.2.9.1.2(d)
            If ClassNA >= 0.5 Then
                ' C is the share of the flange in compression, taken from the plastic neutral axis
                ' position. For example, ClassNA 0.7 gives C = 1 - 0.7 = 0.3, while ClassNA 0.3
                ' takes the Else branch and gives C = 0.5 - 0.3 = 0.2.
                C = 1 - ClassNA
                MyCalc.Add_TwoParameterSubtract("alphatemp greater than 0.5, flange region in compression " _
                                & GREEK_ALPHA, "c", "1", "", GREEK_ALPHA, "temp", Math.Round(C, 3), " Table 5.2")
            Else
                C = 0.5 - ClassNA
                MyCalc.Add_TwoParameterSubtract("alphatemp 0.5 or smaller, flange region in compression " _
                                & GREEK_ALPHA, "c", "0.5", "", GREEK_ALPHA, "temp", Math.Round(C, 3), " Table 5.2")
            End If

            'Calculate flange class
            ClassFC = 1


            Dim xx As Integer = MyI.UnitSystem
            ' The reference stress is in N/mm². UnitConvert is indexed by unit type minus one, and
            ' scaling by the ratio of the two factors puts 235 into the project's stress units.
            Dim E0 As Double = 235
            'convert
            If xx <> UnitType.N_MM Then
                E0 = E0 * ModMain.UnitConvert(UnitType.N_MM - 1).fc / ModMain.UnitConvert(xx - 1).fc
            End If

            ' Epsilon = sqrt(E0/Fy). With Fy = 355 N/mm² this is sqrt(0.662), about 0.814.
            ClassEta = Math.Sqrt(E0 / Fy)

            If C1st Then
                ' With epsilon 0.814 and C = 0.5, the class 1 and 2 limits are 9 × 0.814 / 0.5 ≈
                ' 14.6 and 10 × 0.814 / 0.5 ≈ 16.3. A smaller compressed share C raises both
                ' limits.
                ClassEta1 = 9 * ClassEta / C
                ClassEta2 = 10 * ClassEta / C

                MyCalc.Add_TwoParameterFractionExtended("Flange class limit 1 LIM", "1F", "9 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "c", "", Math.Round(ClassEta1, 3), " Table 5.2",
                                           Math.Round(9 * ClassEta, 3), 0, 0, Math.Round(C, 4))

                MyCalc.Add_TwoParameterFractionExtended("Flange class limit 2 LIM", "2F", "10 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "c", "", Math.Round(ClassEta2, 3), " Table 5.2",
                                               Math.Round(10 * ClassEta, 3), 0, 0, Math.Round(C, 4))
            Else
                ClassEta1 = 9 * ClassEta / (C * Math.Sqrt(C))
                ClassEta2 = 10 * ClassEta / (C * Math.Sqrt(C))

                MyCalc.Add_FractionOneByTwoExtended("Flange class limit 1 LIM", "1F", "9 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "c", "", GREEK_ALPHA, "c", "0.5", Math.Round(ClassEta1, 3), ", Table 5.2",
                                           Math.Round(9 * ClassEta, 3), 0, 0, Math.Round(C, 3), 0.5, Math.Round(C, 3))

                MyCalc.Add_FractionOneByTwoExtended("Flange class limit 2 LIM", "2F", "10 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "c", "", GREEK_ALPHA, "c", "0.5", Math.Round(ClassEta2, 3), ", Table 5.2",
                                           Math.Round(10 * ClassEta, 3), 0, 0, Math.Round(C, 3), 0.5, Math.Round(C, 3))
            End If

            ' kc comes from the flange stress distribution under N, Myy and Mxx, and its own steps
            ' go into MyCalc. The class 3 limit is 21 epsilon sqrt(kc); for example, kc 0.43 with
            ' epsilon 0.814 gives about 11.2.
            kc = EC3_Return_FlangeKc(S, N, Myy, Mxx, MyI, MyCalc)
            FlangeClassLimit3 = 21 * ClassEta * Math.Sqrt(kc)
            MyCalc.Add_TwoParameterMultiplyLastParenthesesPower("Flange class limit 3 LIM", "3F", "21", "", GREEK_Epsilon, "", "", "", "K", GREEK_Sigma, "0.5", Math.Round(FlangeClassLimit3, 3), " ")


            If S.Type = SteelType.Channel Then
                ' The outstand runs from the web face less the root zone (k - tf). A channel has
                ' one outstand across the whole width bf, whereas an H section has half the width
                ' on each side of the web, as in the Else branch.
                CT = (S.bf - (S.k - S.tf) - S.tw) / S.tf
                MyCalc.Add_SimpleText("Channel flange C/T= (bf - (k-tf) - tw)/tf = " & Math.Round(CT, 3))
            Else
                ' Example: bf 200, tw 10, tf 15 and k 30 give (100 - 15 - 5) / 15 ≈ 5.33.
                CT = (0.5 * S.bf - (S.k - S.tf) - 0.5 * S.tw) / S.tf
                MyCalc.Add_SimpleText("H Section flange C/T= (0.5 bf - (k-tf) - 0.5 tw)/tf = " & Math.Round(CT, 3))
            End If

            ' Bands are tested in this order and the first match wins. A ratio at or below
            ' ClassEta1 falls through to the Else branch and keeps class 1, so the 5.33 example
            ' against a limit of 14.6 is class 1.
            If CT > ClassEta1 And CT <= ClassEta2 Then
                ClassFC = 2
                MyCalc.Add_SimpleText("Flange C/T between class 1 and 2 limits. Flange classified for axial and bending as Class 2")
            ElseIf CT > ClassEta2 And CT <= FlangeClassLimit3 Then
                ClassFC = 3
                MyCalc.Add_SimpleText("Flange C/T between class 2 and 3 limits. Flange classified for axial and bending as Class 3")
            ElseIf CT > FlangeClassLimit3 Then
                ClassFC = 4
                MyCalc.Add_SimpleText("Flange C/T greater than class 3 limit. Flange classified for axial and bending as Class 4")
            Else
                MyCalc.Add_SimpleText("Flange C/T smaller than class limit. Flange classified for axial and bending as Class 1")
            End If

            Return ClassFC

        End Function


        ''' <summary>
        ''' Classifies a circular hollow section by D/tP against limits that scale with epsilon
        ''' squared. When Paxial is positive, the result is replaced by the compression
        ''' classification. MyU is the unit system used to rescale the 250 reference stress.
        ''' </summary>
        Private Function IS800_Classify_Pipe( _
                         ByRef S As SteelBeam, _
                         ByRef Fy As Double, _
                         ByRef MyU As Integer, _
                         ByRef MyCalc As MyXML_Result, _
                         ByRef MyI As ProjectInformation, _
                         ByRef Paxial As Double) As Integer

            Dim Class_PipeLimit1 As Double
            Dim Class_PipeLimit2 As Double
            Dim Class_PipeLimit3 As Double

            Dim ClassEta As Double
            Dim Eta As Double
            Dim CT As Double
            Dim EtaComp As Double

            Dim Epscoeff As Double = 250

            Dim Class_FC As Integer = 1

            If MyU <> UnitType.N_MM Then
                ' Same indexing as elsewhere: UnitConvert takes the unit type minus one, moving
                ' the N/mm² reference into the MyU units.
                Epscoeff = Epscoeff * ModMain.UnitConvert(UnitType.N_MM - 1).fc / ModMain.UnitConvert(MyU - 1).fc
            End If

            ' ClassEta here is epsilon squared (250/Fy, with no root), while the report line shows
            ' its square root as epsilon. Fy = 250 N/mm² gives 1, so the limits below are 42, 52
            ' and 146.
            ClassEta = Epscoeff / Fy

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "250 MPa", "", "", _
                "F", "y", "", Math.Round(Math.Sqrt(ClassEta), 3), " ", Math.Round(Epscoeff, 3), 0, 0, Math.Round(Fy, 3), 1)

            Class_PipeLimit1 = 42 * ClassEta
            Class_PipeLimit2 = 52 * ClassEta
            Class_PipeLimit3 = 146 * ClassEta

            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 1 LIM", "1", "42", "", GREEK_Epsilon, "", "2", Math.Round(Class_PipeLimit1, 3), "")
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 2 LIM", "2", "52", "", GREEK_Epsilon, "", "2", Math.Round(Class_PipeLimit2, 3), "")
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 3 LIM", "3", "146", "", GREEK_Epsilon, "", "2", Math.Round(Class_PipeLimit3, 3), "")

            ' For example, D 219.1 and tP 6 give about 36.5, which is class 1 at Fy 250 because it
            ' lies below 42.
            CT = S.D / S.tP

            MyCalc.Add_TwoParameterFractionExtended("D/tp = C/T", "", "D", "", "", "t", "p", "", _
                                                    Math.Round(CT, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0, 0, Math.Round(S.tP, MyI.RoundDX))

            ' The bands are checked in order, and a ratio at or below Class_PipeLimit1 falls
            ' through to class 1.
            If CT > Class_PipeLimit1 And CT <= Class_PipeLimit2 Then
                Class_FC = 2
                MyCalc.Add_SimpleText("C/T for pipe between class 1 and 2 limits. Pipe section classified as Class 2")
            ElseIf CT > Class_PipeLimit2 And CT <= Class_PipeLimit3 Then
                Class_FC = 3
                MyCalc.Add_SimpleText("Pipe C/T between class 2 and 3 limits. Pipe secction classified as Class 3.")
            ElseIf CT > Class_PipeLimit3 Then
                Class_FC = 4
                MyCalc.Add_SimpleText("Pipe C/T greater than class 3 limit. Pipe section classified as Class 4")
            Else
                MyCalc.Add_SimpleText("Pipe C/T smaller than class 1 limit. Pipe section classified as Class 1")
            End If

            ' A positive Paxial is treated as compression, and the class found above is then
            ' overwritten. Zero or negative Paxial keeps the class from the bending limits. At Fy
            ' 350 the compression limit is 88 × 250/350 ≈ 62.9.
            If Paxial > 0 Then
                'compression - classify it as well
                Class_PipeLimit3 = 88 * ClassEta

                MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 3 LIM", "3", "88", "", GREEK_Epsilon, "", "2", Math.Round(Class_PipeLimit3, 3), " for compression")

                ' Reset to 3 before the test, so the compression check can only yield class 3 or
                ' 4, even when the bending limits gave class 1 or 2.
                Class_FC = 3
                If CT <= Class_PipeLimit3 Then
                    MyCalc.Add_SimpleText("Pipe C/T smaller than class 3 limits for compression (Only class 3 is available)")
                Else
                    Class_FC = 4
                    MyCalc.Add_SimpleText("Pipe C/T greater than class 3 limit. Pipe section classified as Class 4 for compression")
                End If
            End If

            Return Class_FC

        End Function

        ''' <summary>
        ''' Euroo code
        ''' Clasuse 6.3.1.1 
        ''' In the absence of torsion or shear, the buckling resistance of a compression member should be verified as:
        ''' 
        ''' NEd/Nb.Rd <= 1   eq 6.46
        ''' 
        ''' in which NRd = A*Fy for class 1,2 or 3 cross sections
        ''' For class 4 A shall be replaced by A.eff, the reduced area for design.
        ''' Where A.eff=A, as the buckling load calculation takes account of the reductions anyhow (as EC3-1-5)
        ''' 
        ''' This method assumes that all force in the truss is compression. If any block or the truss is in tension then it should use 
        ''' the tension resistance in cl. 6.2.3
        ''' </summary>
        ''' <remarks></remarks>
        Private Function IS800_Design_CompressionBuckling_NbRd(
                                           ByRef S As SteelBeam,
                                           ByRef B As Beam_Check,
                                           ByRef Ned As Double,
                                           ByRef MyFY As Double,
                                           ByRef MyI As ProjectInformation,
                                           ByRef GammaM1 As Double,
                                           ByRef NbRX As Double,
                                           ByRef NbRY As Double,
                                           ByRef LamdaYC As Double,
                                           ByRef LamdaZC As Double,
                                           ByRef XyC As Double,
                                           ByRef XzC As Double,
                                           ByRef MyCalc As MyXML_Result) As Double

            Dim PhiY As Double
            Dim PhiZ As Double
            Dim LamdaYDash As Double
            Dim LamdaZDash As Double
            Dim alpha As Double
            Dim BetaM1 As Double

            ' The Boolean argument picks the axis. False gives the strong-axis curve, whose factor
            ' is alpha; True gives the weak-axis curve, whose imperfection factor is held in
            ' BetaM1.
            Dim curveY As Integer = EC3_ReturnBucklingCurve(S, MyFY, False, MyI, MyCalc)
            Dim curveZ As Integer = EC3_ReturnBucklingCurve(S, MyFY, True, MyI, MyCalc)
            alpha = EC3_ReturnImperfectionFactor_Alpha(curveY)
            MyCalc.Add_SimpleEqual("Based on buckling curve in strong axis imperfection factor " & GREEK_ALPHA, "y", Math.Round(alpha, 3), "")
            BetaM1 = EC3_ReturnImperfectionFactor_Alpha(curveZ)
            MyCalc.Add_SimpleEqual("Based on buckling curve in weak axis imperfection factor " & GREEK_ALPHA, "z", Math.Round(BetaM1, 3), "")

            'Calculate buckling loads in this axis
            Dim LbuckY, LbuckZ As Double
            ' Each buckling length is the member length times the effective length factor for that
            ' axis. The y direction uses the section's X properties (Lx, Kx, Ixx, rX), and z uses
            ' the Y properties (Ly, Ky, Iyy, rY).
            LbuckY = B.Lx * B.Kx
            LbuckZ = B.Ly * B.Ky

            '(1) Buckling Lamda1 
            Dim MyLamda1 As Double

            ' These Euler load calls receive the buckling lengths and MyCalc. The resistance below
            ' is built from lambda1 and the non-dimensional slenderness path.
            Euler_Buckling_Load(S.E, S.Ixx, LbuckY, MyI, MyCalc, "crY", "Y", "yy", "N")
            Euler_Buckling_Load(S.E, S.Iyy, LbuckZ, MyI, MyCalc, "crZ", "z", "zz", "N")
            MyLamda1 = EC3_Compression_FlexuralBuckling_Lamda1(S.E, MyFY, MyI, MyCalc)

            '(2) Buckling nondimensional length, Lambda dash
            LamdaYDash = EC3_Compression_Bucling_LamdaDash(S.A, LbuckY, S.rX, MyLamda1, MyI, MyCalc, "yc")
            LamdaZDash = EC3_Compression_Bucling_LamdaDash(S.A, LbuckZ, S.rY, MyLamda1, MyI, MyCalc, "zc")

            ' Slenderness and reduction factors go back to the caller through the ByRef arguments,
            ' alongside both axis resistances.
            LamdaYC = LamdaYDash
            LamdaZC = LamdaZDash

            '(3) buckling PHI factor
            PhiY = EC3_Compression_Buckling_PHIfactor(alpha, LamdaYDash, MyCalc, "yc")
            PhiZ = EC3_Compression_Buckling_PHIfactor(BetaM1, LamdaZDash, MyCalc, "zc")

            '(4) BucklingX factor
            XyC = EC3_Compression_Bucling_Xfactor(PhiY, LamdaYDash, MyCalc, "yC")
            ' Each reduction factor is capped at 1, so neither axis resistance can exceed A × Fy ×
            ' ConvFY / GammaM1.
            XyC = Math.Min(XyC, 1.0)
            XzC = EC3_Compression_Bucling_Xfactor(PhiZ, LamdaZDash, MyCalc, "zC")
            XzC = Math.Min(XzC, 1.0)

            '(5) Buckling resistance
            NbRX = XyC * S.A * MyFY * MyI.ConvFY / GammaM1
            NbRY = XzC * S.A * MyFY * MyI.ConvFY / GammaM1

            MyCalc.Add_FractionTwoByOneExtended("N", "bRY", "A X", "yC", "", "F", "y", "", GREEK_GAMMA, "M1", "", Math.Round(NbRX, MyI.RoundF),
                                                    MyI.UnitF, Math.Round(XyC * S.A, MyI.RoundA), 1, 1, Math.Round(MyFY, MyI.RoundF), 1, Math.Round(GammaM1, 3))
            MyCalc.Add_FractionTwoByOneExtended("N", "bRZ", "A X", "zC", "", "F", "y", "", GREEK_GAMMA, "M1", "", Math.Round(NbRY, MyI.RoundF),
                                                MyI.UnitF, Math.Round(XzC * S.A, MyI.RoundA), 1, 1, Math.Round(MyFY, MyI.RoundF), 1, Math.Round(GammaM1, 3))

            ' The governing resistance is the smaller of the two axes, while NbRX and NbRY still
            ' carry both values out to the caller.
            Return Math.Min(NbRX, NbRY)

        End Function


    End Class


End Module
