' Buckling curve factors of EN 1993-1-1 6.3.1.2 used by the EC, BS 5950, HK and IS 800 compression checks.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>Imperfection factor alpha of table 6.1; curve index 0 to 4 = a0, a, b, c, d (as EC3_ReturnBucklingCurve).</summary>
        Private Function EC3_ReturnImperfectionFactor_Alpha(ByVal BucklingCurve As Integer) As Double
            Select Case BucklingCurve
                Case 0 : Return 0.13
                Case 1 : Return 0.21
                Case 2 : Return 0.34
                Case 3 : Return 0.49
                Case Else : Return 0.76
            End Select
        End Function

        ''' <summary>PHI = 0.5 [1 + alpha (lamda' - 0.2) + lamda'²] (6.49).</summary>
        Private Function EC3_Compression_Buckling_PHIfactor(ByVal Alpha As Double, ByVal LamdaDash As Double, ByRef MyCalc As MyXML_Result, ByVal subsc As String) As Double
            Dim PHI As Double = 0.5 * (1 + Alpha * (LamdaDash - 0.2) + LamdaDash ^ 2)
            MyCalc.Add_SimpleEqual(Mod_Math.GREEK_PHI & " = 0.5 [1 + " & Mod_Math.GREEK_ALPHA & " (" & Mod_Math.GREEK_LAMDA & "' - 0.2) + " & Mod_Math.GREEK_LAMDA & "'²]", subsc, Math.Round(PHI, 3), "")
            Return PHI
        End Function

        ''' <summary>lamda1 = PI Sqrt(E / fy) (6.50); E and fy in the same stress units.</summary>
        Private Function EC3_Compression_FlexuralBuckling_Lamda1(ByVal E As Double, ByVal Fy As Double, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            If Fy <= 0 Then Return 0
            Dim L1 As Double = Math.PI * Math.Sqrt(E / Fy)
            MyCalc.Add_SimpleEqual(Mod_Math.GREEK_LAMDA & "1 = " & Mod_Math.GREEK_PI & " √(E/F" & "y)", "", Math.Round(L1, 3), "")
            Return L1
        End Function

        ''' <summary>Flexural buckling resistance of 6.3.1.1 (both axes); the IS 800 routine carries the same EN 1993-1-1 equations. Its outputs come in the order that EC3 and IS 800 read them: reduction factors X, resistances, slendernesses.</summary>
        Private Function EC3_FlexuralBuckling_NbRd(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef Ned As Double, ByRef MyFY As Double, ByRef MyI As ProjectInformation, ByRef GammaM1 As Double,
                                                   ByRef XyC As Double, ByRef XzC As Double, ByRef NbRX As Double, ByRef NbRY As Double, ByRef LamdaYC As Double, ByRef LamdaZC As Double, ByRef MyCalc As MyXML_Result) As Double
            Return IS800_Design_CompressionBuckling_NbRd(S, B, Ned, MyFY, MyI, GammaM1, NbRX, NbRY, LamdaYC, LamdaZC, XyC, XzC, MyCalc)
        End Function
    End Class
End Module
