' The classical (limit-equilibrium) assumptions of a stage as one text, as Draw_ClassicalAssumptions draws them.
Partial Module MOD_DesignSection
    ''' <summary>
    ''' "Classic Assumptions: -Drained", then "Drive: ..." (driving earth pressure, with the last set flag winning in the
    ''' order Ka, Ka trapezoid, FHWA, Ko, Peck, two-step, custom, plus wall friction) and "Resist: ..." (Ko, Ko custom, Kp,
    ''' Kp divided, plus wall friction method), the three parts joined by Sep.
    ''' </summary>
    Public Function GET_ClassicalAssumptions(ByRef ST As Stage, ByVal Sep As String) As String
        Dim s As String = "Classic Assumptions:"
        Select Case ST.UndrainedAnalysis
            Case DeepEx.UndrainedAnalysisMethod.Alpha : s &= " -Drained"
            Case DeepEx.UndrainedAnalysisMethod.Phi_Equals_Zero : s &= " -Undrained"
            Case DeepEx.UndrainedAnalysisMethod.Undrained_Vars : s &= " -Undr par."
        End Select
        Dim s3 As String = ""
        If ST.Drive_Ka Then s3 = "Ka"
        If ST.Drive_KaTrapezoid Then s3 = "Ka-Trap, Km= " & CStr(Math.Round(ST.Drive_Ka_Mult, 3)) & ", Htr(%)= " & CStr(Math.Round(ST.Drive_Ka_Htri, 0)) & "/" & CStr(Math.Round(ST.Drive_Ka_HtriBot, 0))
        If ST.Drive_FHWA Then s3 = "FHWA, Km= " & CStr(Math.Round(ST.Drive_Ka_Mult, 3)) & ", m= " & CStr(Math.Round(ST.mClay, 3))
        If ST.Drive_Ko Then s3 = "Ko"
        If ST.Drive_Peck Then s3 = "Peck 1969, m= " & CStr(Math.Round(ST.mClay, 3))
        If ST.Drive_TwoStep_Rect Then s3 = "2 Step Rect, RM1= " & CStr(Math.Round(ST.Drive_TwoStep_RM1, 3)) & "x H, RM2= " & CStr(Math.Round(ST.Drive_TwoStep_RM2, 3)) & "x H"
        If ST.Drive_Custom Then s3 = "User Def."
        If ST.UseWallFRA Then s3 &= ", + d-Coul"
        Dim s4 As String = ""
        If ST.Resist_Ko Then s4 = "Ko"
        If ST.Resist_Ko_Custom Then s4 = "Ko x " & CStr(Math.Round(ST.Resist_Ko_M, 3))
        If ST.Resist_Kp Then s4 = "Kp"
        If ST.Resist_KpMult Then s4 = "Kp/" & CStr(Math.Round(ST.Resist_KpDIV, 3))
        If ST.UseWallFRP Then s4 &= ",+ d" & If(ST.Resist_UseCaquot, "-Caquot", If(ST.Resist_UseLancellotta, "-Lancellotta", "-Coul."))
        Return s & Sep & "Drive: " & s3 & Sep & "Resist: " & s4
    End Function
End Module
