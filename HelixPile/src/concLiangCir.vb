''' <summary>
''' Derives confined-concrete parameters for a circular section from fc, ec, steel strength,
''' diameter and hc, then writes them as an OpenSees Concrete04 material; inputconfinedConcrete must
''' run before printmaterial.
''' </summary>
Public Class concLiangCir
    Inherits material
    Dim fcc As Single '''PEdestal concrete compresion strength
    Dim ecc As Single 'pdestal concrete compressive strain at peak strength
    Dim E As Single 'pedestal young modulus
    Dim ecu As Single ''ultimate PEdestal concrete compressive strain
    Public Sub New()

    End Sub
    Public Overrides Sub inputconfinedConcrete(ByVal fc, ByVal ec, ByVal Eyoung, ByVal Fsy, ByVal type, ByVal D, ByVal hc)

        ' K is 1.85*D^-0.135 clamped to [0.85, 1]; D = 100 gives 0.993, and D = 1000 gives 0.728,
        ' which is raised to 0.85.
        Dim K As Single = Math.Max(Math.Min(1.85 * D ^ (-0.135), 1), 0.85)

        Me.E = (3320 * Math.Sqrt(K * fc / 1000) + 6900) * 1000

        Dim ksh As Single
        ' For D/hc up to 47 the cubic fit in xcr is used; above that, ksh falls linearly with
        ' D/hc.
        If D / hc <= 47 Then
            Dim xcr As Single = 8.81E-07 * (D / hc) ^ 3 - 0.000258 * (D / hc) ^ 2 + 0.019530000000000002 * (D / hc) + 0.4011
            Dim xo As Single = 0.5
            ksh = (CSng(0.2312 + 0.3582 * xcr - 0.1524 * fc / Fsy + 4.843 * xcr * fc / Fsy - 9.169 * (fc / Fsy) ^ 2) - xo) * 0.7 * 2 * hc * Fsy / (D - 2 * hc)
        Else
            ksh = (0.006241 - 0.0000357 * D / hc) * Fsy
        End If

        fcc = K * fc + 4.1 * ksh
        ecc = ec * (1 + 20.5 * ksh / K / fc)
        ecu = 0.02

    End Sub

    Public Overrides Sub printmaterial(ByVal id)
        PrintLine(1, "uniaxialMaterial Concrete04 " & id & " " & (-1) * fcc & " " & (-1) * ecc & " " & (-1) * ecu & " " & E) '' por ahora
    End Sub


End Class
