Partial Module MOD_SteelBeams
    ''' <summary>
    ''' Sets BM to the pipe a designation names, as the steel beam form does: PMdxt or CHSdxt give
    ''' diameter and wall in mm, PPdxt in inches (read in the project's units MyI.UnitSystem).
    ''' Anything unreadable, or a wall thicker than the radius, only stores the designation.
    ''' FillWithConcrete marks the pipe as composite (concrete filled).
    ''' </summary>
    Public Sub PipeSectionEnter(ByVal PipeDesignation As String, ByVal FillWithConcrete As Boolean, ByRef BM As SteelBeam, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim s As String = PipeDesignation.ToUpper.TrimEnd(" "c) & vbCrLf
        Dim D, TH As Double, p As Integer
        BM.Section = PipeDesignation
        BM.DES = PipeDesignation
        Dim U As Integer = MyI.UnitSystem
        If s.StartsWith("PM") OrElse s.StartsWith("CHS") OrElse s.StartsWith("PP") Then
            p = If(s.StartsWith("CHS"), 3, 2)
            Dim t As String = GetTextToChar(s, p, s.Length, "X", True)
            If Not Double.TryParse(t, D) Then Exit Sub
            p += t.Length + 1
            If Not Double.TryParse(GetTextToChar(s, p, s.Length, vbCrLf, True), TH) Then Exit Sub
            If TH > D / 2 OrElse D <= 0 Then Exit Sub
            If s.StartsWith("PP") Then
                If U > 1 Then D = D * UnitConvert(0).Dx / UnitConvert(U - 1).Dx : TH = TH * UnitConvert(0).Dx / UnitConvert(U - 1).Dx
            ElseIf U = 1 Then
                D /= 25.4 : TH /= 25.4
            Else
                D = D / 10.0 * UnitConvert(1).Dx / UnitConvert(U - 1).Dx
                TH = TH / 10.0 * UnitConvert(1).Dx / UnitConvert(U - 1).Dx
            End If
        Else
            Exit Sub
        End If
        BM.Type = SteelBeam_Type_Pipe
        BM.IsCustom = False
        BM.IsComposite = FillWithConcrete
        BM.D = D : BM.tP = TH : BM.tw = TH
        BM.Ixx = PipeI(D, TH, MyI.RoundIX) : BM.Iyy = BM.Ixx
        BM.Sxx = PipeSxx(D, TH, MyI.RoundSX) : BM.Syy = BM.Sxx
        BM.A = PipeA(D, TH, MyI.RoundA)
        BM.rX = Math.Round(Radius_Gyration(BM.Ixx, BM.A), MyI.RoundDX) : BM.rY = BM.rX
        BM.Zxx = PipeZ(D, TH, MyI.RoundSX) : BM.Zyy = BM.Zxx
        BM.J = PipeJ(D, TH, MyI.RoundIX)
        BM.Cw = 1
        BM.W = BM.A / 144.0 * 490.0   ' lb/ft for A in in²
        If U >= 2 Then BM.W *= UnitConvert(U - 1).A / UnitConvert(0).A * UnitConvert(0).W / UnitConvert(U - 1).W
        Dim u1 As UnitConversion = DetermineUnitConvertor(UnitConvert(U - 1), UnitConvert(U - 1))
        If U <> 4 OrElse Math.Round(BM.W, u1.rW) <> 0 Then ModifyUnits_SteelBeam(BM, u1, True)
    End Sub
End Module
