' Section data of the checked steel member written to the calculation report.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>Writes the section's dimensions, properties and steel to MyCalc, axes named y/z (EU) or xx/yy.</summary>
        Public Sub InsertBeamDataToCalcs(ByRef MyCalc As MyXML_Result, ByRef S As SteelBeam, ByRef MyI As ProjectInformation, ByVal IsEU As Boolean)
            ' The axis labels are passed as the second argument of Add_SimpleEqual, the same slot
            ' that carries the "f", "w" and "y" suffixes elsewhere, so only the suffix changes
            ' between the two naming styles.
            Dim x As String = If(IsEU, "y", "xx"), y As String = If(IsEU, "z", "yy")
            ' The caller may run this twice, once with the input units and again after conversion
            ' with reset project info, so rounding and units always come from MyI.
            With MyCalc
                .Add_SimpleText("Section properties of " & S.DES & ":")
                .Add_SimpleEqual("Depth D", "", Math.Round(S.D, MyI.RoundDX), MyI.UnitD)
                .Add_SimpleEqual("Flange width b", "f", Math.Round(S.bf, MyI.RoundDX), MyI.UnitD)
                .Add_SimpleEqual("Flange thickness t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD)
                .Add_SimpleEqual("Web thickness t", "w", Math.Round(S.tw, MyI.RoundDX), MyI.UnitD)
                ' Area, inertia and modulus each use their own rounding places from MyI.
                .Add_SimpleEqual("Area A", "", Math.Round(S.A, MyI.RoundA), MyI.UnitA)
                .Add_SimpleEqual("Moment of inertia I", x, Math.Round(S.Ixx, MyI.RoundIX), MyI.UnitI)
                .Add_SimpleEqual("Moment of inertia I", y, Math.Round(S.Iyy, MyI.RoundIX), MyI.UnitI)
                ' The elastic and plastic moduli share RoundSX and UnitSxx on both axes.
                .Add_SimpleEqual("Elastic section modulus S", x, Math.Round(S.Sxx, MyI.RoundSX), MyI.UnitSxx)
                .Add_SimpleEqual("Elastic section modulus S", y, Math.Round(S.Syy, MyI.RoundSX), MyI.UnitSxx)
                .Add_SimpleEqual("Plastic section modulus Z", x, Math.Round(S.Zxx, MyI.RoundSX), MyI.UnitSxx)
                .Add_SimpleEqual("Plastic section modulus Z", y, Math.Round(S.Zyy, MyI.RoundSX), MyI.UnitSxx)
                ' Radii of gyration are lengths, so they reuse the depth rounding and unit.
                .Add_SimpleEqual("Radius of gyration r", x, Math.Round(S.rX, MyI.RoundDX), MyI.UnitD)
                .Add_SimpleEqual("Radius of gyration r", y, Math.Round(S.rY, MyI.RoundDX), MyI.UnitD)
                .Add_SimpleEqual("Yield stress F", "y", Math.Round(S.Fy, MyI.RoundF), MyI.UnitFy)
                ' E ignores the project rounding and is rounded to a whole number, so 29000.4
                ' prints as 29000.
                .Add_SimpleEqual("Elastic modulus E", "", Math.Round(S.E, 0), MyI.UnitE)
            End With
        End Sub
    End Class
End Module
