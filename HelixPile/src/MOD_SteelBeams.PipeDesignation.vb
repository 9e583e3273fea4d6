' Pipe designation strings read back by PipeSectionEnter.
Partial Module MOD_SteelBeams
    ''' <summary>
    ''' Designation of a pipe of outer diameter D and wall TH in section units (MyI.UnitSystem): "PPdxt" in inches for
    ''' unit system 1, otherwise "PMdxt" in mm (the inverse of PipeSectionEnter's conversion), 3 decimals.
    ''' </summary>
    Public Function ConstructPipeDesignation(ByRef MyI As MODprojectInfo.ProjectInformation, ByVal D As Double, ByVal TH As Double) As String
        Dim U As Integer = MyI.UnitSystem
        If U <= 1 Then Return "PP" & Math.Round(D, 3) & "X" & Math.Round(TH, 3)
        Dim f As Double = 10.0 * UnitConvert(U - 1).Dx / UnitConvert(1).Dx
        Return "PM" & Math.Round(D * f, 3) & "X" & Math.Round(TH * f, 3)
    End Function
End Module
