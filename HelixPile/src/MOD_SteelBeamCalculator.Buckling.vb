' Flexural buckling of members in compression and the second interaction check (EN 1993-1-1 6.3).
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>Non-dimensional slenderness (6.50, classes 1 to 3): Lcr / (i lamda1), with the member
        ''' length Lcr brought to section units by ConvLD.</summary>
        Private Function EC3_Compression_Bucling_LamdaDash(ByRef A As Double, ByRef Lcr As Double, ByRef r As Double, ByRef Lamda1 As Double,
                                                           ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef subsc As String) As Double
            If r <= 0 OrElse Lamda1 <= 0 Then Return 0
            Dim L As Double = Lcr * MyI.ConvLD / r / Lamda1
            MyCalc.Add_SimpleEqual(Mod_Math.GREEK_LAMDA & "' = Lcr / (i " & Mod_Math.GREEK_LAMDA & "1)", subsc, Math.Round(L, 3), "")
            Return L
        End Function

        ''' <summary>Reduction factor (6.49): 1 / (PHI + Sqrt(PHI² - lamda'²)), 1 when lamda' is 0.2 or less.</summary>
        Private Function EC3_Compression_Bucling_Xfactor(ByRef PHI As Double, ByRef LamdaDash As Double, ByRef MyCalc As MyXML_Result, ByRef subsc As String) As Double
            Dim X As Double = 1
            Dim d As Double = PHI * PHI - LamdaDash * LamdaDash
            If LamdaDash > 0.2 AndAlso PHI > 0 Then X = 1 / (PHI + Math.Sqrt(Math.Max(d, 0)))
            MyCalc.Add_SimpleEqual("χ = 1/(" & Mod_Math.GREEK_PHI & " + √(" & Mod_Math.GREEK_PHI & "² - " & Mod_Math.GREEK_LAMDA & "'²))", subsc, Math.Round(X, 3), "")
            Return X
        End Function

        ''' <summary>
        ''' Eq. 6.62 (weak axis): NEd/(Xz NRk/gM1) + Kzy (MyEd + dMyEd)/(XLT MyRk/gM1) + Kzz (MzEd + dMzEd)/(MzRk/gM1).
        ''' Same arguments as EQ_661 with the z factors in their places; MxDES, MyDES and FCAPdes return
        ''' the moments and axial force that use up the check. 100 on error.
        ''' </summary>
        Private Function EC3_CombinedCheck_General_EQ_662(ByRef Ned As Double, ByRef Xz As Double, ByRef Nrk As Double, ByRef Kzy As Double, ByRef MyED As Double, ByRef DMyED As Double,
                                                          ByRef Xlt As Double, ByRef MyRK As Double, ByRef Kzz As Double, ByRef MzEd As Double, ByRef DMzED As Double, ByRef MzRK As Double,
                                                          ByRef GammaM1 As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation,
                                                          ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double) As Double
            Try
                Dim tN As Double = Math.Abs(Ned) / (Xz * Nrk / GammaM1)
                Dim tY As Double = Kzy * Math.Abs(MyED + DMyED) / (Xlt * MyRK / GammaM1)
                Dim tZ As Double = Kzz * Math.Abs(MzEd + DMzED) / (MzRK / GammaM1)
                If Double.IsNaN(tN + tY + tZ) OrElse Double.IsInfinity(tN + tY + tZ) Then Return 100
                MxDES = Math.Max((1 - tN - tZ) * (Xlt * MyRK / GammaM1) / Kzy, 0)
                MyDES = Math.Max((1 - tN - tY) * (MzRK / GammaM1) / Kzz, 0)
                FCAPdes = Math.Max((1 - tY - tZ) * (Xz * Nrk / GammaM1), 0)
                MyCalc.Add_SimpleEqual("Eq. 6.62: NEd/(χz NRk/" & Mod_Math.GREEK_GAMMA & "M1) + kzy My/(χLT MyRk/" & Mod_Math.GREEK_GAMMA & "M1) + kzz Mz/(MzRk/" & Mod_Math.GREEK_GAMMA & "M1)",
                                       "", Math.Round(tN + tY + tZ, 3), "")
                Return tN + tY + tZ
            Catch ex As Exception
                Return 100
            End Try
        End Function
    End Class
End Module
