Partial Module MODsoils
    ''' <summary>
    ''' The project soil named Name (case-insensitive), e.g. "Concrete" or "Grout" for a wall's
    ''' materials; Nothing when the project has no soil of that name.
    ''' </summary>
    Public Function GetLibrarySoil(ByVal Name As String) As Soil
        If Project3D Is Nothing OrElse Project3D.Soils Is Nothing Then Return Nothing
        For Each S As Soil In Project3D.Soils
            If String.Equals(S.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return S
        Next
        Return Nothing
    End Function
End Module
Partial Module MODsoils
    ''' <summary>Soil.SoilType codes by their class letter, as the soil names use them (S1, C1, M1, G1, IGM1, R1).</summary>
    Public Enum SoilClassLetter
        S = 0
        C = 1
        M = 2
        G = 3
        IGM = 4
        R = 5
    End Enum
End Module
