''' <summary>
''' Holds unconfined concrete values, writes them as an OpenSees Concrete04 line and builds a
''' FEuniaxialParkKentConcrete from the same values.
''' </summary>
Public Class concPopovic
    Inherits material
    Dim fc As Single
    Friend ec As Single
    Dim E As Single
    Friend ecu As Single
    Public Sub New()

    End Sub
    Public Overrides Sub inputconcrete(ByVal fc, ByVal ec, ByVal Eyoung)
        Me.fc = fc
        Me.ec = ec
        Me.E = Eyoung
        ' Ultimate strain is fixed at 15 times peak strain, so 0.002 gives 0.03.
        ecu = ec * 15
    End Sub

    Public Overrides Sub printmaterial(ByVal id)
        PrintLine(1, "uniaxialMaterial Concrete04 " & id & " " & (-1) * fc & " " & (-1) * ec & " " & (-1) * ecu & " " & E) '' por ahora
    End Sub

    Public Overrides Function MatDEEPFEM()
        Dim fcNeg As Double = -Me.fc
        Dim Emod As Double = Me.E
        ' Works out to 8*fc/E, so fc = 30 and E = 30000 give 0.008.
        Dim ftu As Double = -(4) * (2 * fcNeg / Emod)
        Dim mat As New FEuniaxialParkKentConcrete(0, Me.fc, Emod, 0, 0.5 * Me.fc, ftu, False)
        Return mat
    End Function
End Class
