' Compression buckling resistance of EN 1993-1-1 6.3.1.1-6.3.1.3 with the buckling curves of table 6.2.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Nb,Rd = X A fy / gM1 about both axes (Lcr = K L), X from curve a0..d of table 6.2 (EC3_ReturnBucklingCurve); returns
        ''' the smaller, NbRX/NbRY, lamda' and X of each axis through the ByRef arguments.
        ''' </summary>
        Private Function EC3_Design_CompressionBuckling_NbRd(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef Ned As Double, ByRef MyFY As Double, ByRef MyI As ProjectInformation,
                                                             ByRef GammaM1 As Double, ByRef NbRX As Double, ByRef NbRY As Double, ByRef LamdaYC As Double, ByRef LamdaZC As Double,
                                                             ByRef XyC As Double, ByRef XzC As Double, ByRef MyCalc As MyXML_Result) As Double
            Dim L1 As Double = EC3_Compression_FlexuralBuckling_Lamda1(S.E, MyFY, MyI, MyCalc)
            XyC = EC3_BucklingReduction(S, MyFY, False, B.Lx * B.Kx, S.rX, L1, LamdaYC, MyI, MyCalc, "y")
            XzC = EC3_BucklingReduction(S, MyFY, True, B.Ly * B.Ky, S.rY, L1, LamdaZC, MyI, MyCalc, "z")
            NbRX = XyC * S.A * MyFY * MyI.ConvFY / GammaM1
            NbRY = XzC * S.A * MyFY * MyI.ConvFY / GammaM1
            MyCalc.Add_SimpleEqual("N", "bRY = X.y A f.y / " & GREEK_GAMMA & "M1", Math.Round(NbRX, MyI.RoundF), MyI.UnitF)
            MyCalc.Add_SimpleEqual("N", "bRZ = X.z A f.y / " & GREEK_GAMMA & "M1", Math.Round(NbRY, MyI.RoundF), MyI.UnitF)
            Return Math.Min(NbRX, NbRY)
        End Function

        ''' <summary>X (6.49, at most 1) for one axis: curve, lamda' = Lcr/(i lamda1), PHI.</summary>
        Private Function EC3_BucklingReduction(ByRef S As SteelBeam, ByRef MyFY As Double, ByVal Weak As Boolean, ByVal Lcr As Double, ByVal r As Double, ByVal L1 As Double,
                                               ByRef LamdaD As Double, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByVal ax As String) As Double
            Dim Alpha As Double = EC3_ReturnImperfectionFactor_Alpha(EC3_ReturnBucklingCurve(S, MyFY, Weak, MyI, MyCalc))
            MyCalc.Add_SimpleEqual("Imperfection factor " & GREEK_ALPHA, ax, Math.Round(Alpha, 3), "")
            LamdaD = EC3_Compression_Bucling_LamdaDash(S.A, Lcr, r, L1, MyI, MyCalc, ax & "c")
            Dim PHI As Double = EC3_Compression_Buckling_PHIfactor(Alpha, LamdaD, MyCalc, ax & "c")
            Return Math.Min(EC3_Compression_Bucling_Xfactor(PHI, LamdaD, MyCalc, ax & "C"), 1.0)
        End Function
    End Class
End Module
