''' <summary>
''' Bilinear steel with strain-hardening ratio b fixed at 0.1, written as an OpenSees Steel01 line
''' or returned as an FEuniaxialSteelbilinear; inputsteel must set Fy and Es first.
''' </summary>
Public Class steel01
    Inherits material
    Friend Es As Single
    Friend Fy As Single
    Dim b As Single
    Public Sub New()

    End Sub
    Public Overrides Sub inputsteel(ByVal Fy, ByVal Es)
        Me.Es = Es
        Me.Fy = Fy
        b = 0.1
    End Sub

    Public Overrides Sub printmaterial(ByVal id)
        PrintLine(1, "uniaxialMaterial Steel01 " & id & " " & Fy & " " & Es & " " & b)
    End Sub

    Public Overrides Function MatDEEPFEM()
        Return New FEuniaxialSteelbilinear(0, Fy, Es, b)
    End Function
End Class
