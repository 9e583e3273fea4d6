Public Class ConcLiangRec
    Inherits material
    Dim fcc As Single '''PEdestal concrete compresion strength
    Dim ecc As Single 'pdestal concrete compressive strain at peak strength
    Dim E As Single 'pedestal young modulus
    Dim ecu As Single ''ultimate PEdestal concrete compressive strain
    Public Sub New()

    End Sub
    Public Overrides Sub inputconfinedConcrete(ByVal fc, ByVal ec, ByVal Eyoung, ByVal Fsy, ByVal type, ByVal D, ByVal hc)

        ' Same size factor as the circular model, clamped between 0.85 and 1.
        Dim K As Single = Math.Max(Math.Min(1.85 * D ^ (-0.135), 1), 0.85)

        Dim actunit = MOD_3D_Project.GeneralInfo.UnitSystem

        Me.E = (3320 * Math.Sqrt(K * fc / 1000) + 6900) * 1000

        ' There is no confinement term, so peak strength is only the size-reduced fc and peak
        ' strain keeps the input ec.
        fcc = K * fc
        ecc = ec
        ecu = 0.02

    End Sub

    Public Overrides Sub printmaterial(ByVal id)
        ' Values are negated because Concrete04 expects compression as negative.
        PrintLine(1, "uniaxialMaterial Concrete04 " & id & " " & (-1) * fcc & " " & (-1) * ecc & " " & (-1) * ecu & " " & E) '' por ahora
    End Sub


End Class
