' AREMA (Chapter 8, concrete structures) load factors of groups I to IX: the load factor design groups
' (AREMA_GROUP_I..IX) and the service load groups with their allowable stress increase (AREMA_GROUP_I_ASD..IX_ASD).
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Sets name, description and the AASHTO-style load factors of one AREMA group on s.
    ''' D, E, B, SF carry the group factor; L+I+CF the live factor (5/3 of it in group I);
    ''' W, WL, LF, F, OF, EQ and ICE only in the groups that list them. ASD groups get factor 1
    ''' and the allowable stress increase as overstress.
    ''' </summary>
    Public Sub SetAREMALRFDLOADS(ByRef s As SoilCodeCase, ByRef MyGroupCase As Integer)
        Dim asd As Boolean = MyGroupCase >= AREMA_GROUP_I_ASD
        Dim k As Integer = If(asd, MyGroupCase - AREMA_GROUP_I_ASD, MyGroupCase - AREMA_GROUP_I)
        If asd AndAlso k > 0 Then k += 1 ' the service groups have no IA
        If k < 0 OrElse k > 9 Then Exit Sub
        Dim GN() As String = {"I", "IA", "II", "III", "IV", "V", "VI", "VII", "VIII", "IX"}
        Dim OS() As Double = {1, 1, 1.25, 1.25, 1.25, 1.4, 1.4, 1.33, 1.4, 1.5}
        Dim hasL As Boolean = Array.IndexOf({0, 1, 3, 4, 6, 8}, k) >= 0
        Dim hasLF As Boolean = (k = 3 OrElse k = 6) ' + WL + LF + F and part of W
        Dim kW As Double = If(hasLF, If(asd, 0.3, 0.5), If(Array.IndexOf({2, 5, 9}, k) >= 0, 1, 0))
        Dim hasOF As Boolean = (k >= 4 AndAlso k <= 6)
        Dim g As Double = If(asd, 1, If(k = 1, 1.8, If(k = 9, 1.2, 1.4)))
        Dim gL As Double = If(hasL, g * If(k = 0 AndAlso Not asd, 5 / 3, 1), 0)
        Dim Zo As Func(Of Boolean, Double) = Function(b) If(b, g, 0)

        s.Name = "AREMA Group " & GN(k) & If(asd, " (ASD)", "")
        s.Description = If(asd, "", g & "(") & "D" & If(hasL, If(gL > g, " + 5/3(L + I)", " + L + I") & " + CF", "") & " + E + B + SF" &
            If(kW > 0, " + " & If(kW < 1, kW & "W", "W"), "") & If(hasLF, " + WL + LF + F", "") & If(hasOF, " + OF", "") &
            If(k = 7, " + EQ", "") & If(k >= 8, " + ICE", "") & If(asd, ", allowable stress " & OS(k) * 100 & "%", ")")

        SetAASHTO_PermanentfactorsToValue(s, g)
        SetAASHTO_TransientLoads(s, gL, 0)
        SetAASHTO_OtherLoads(s, 0, 0)
        s.FS_WA.SetValues(g, g) ' buoyancy and stream flow
        s.FS_BR.SetValues(Zo(hasLF), 0)
        s.FS_WL.SetValues(Zo(hasLF), 0)
        s.FS_FR.SetValues(Zo(hasLF), 0)
        s.FS_WS.SetValues(g * kW, 0)
        For Each F As AASHTO_LoadFactor In {s.FS_CR, s.FS_SH, s.FS_TU, s.FS_TG, s.FS_SE}
            F.SetValues(Zo(hasOF), 0)
        Next
        s.FS_EQ.SetValues(Zo(k = 7), 0)
        s.F_EQ = s.FS_EQ.ValMax
        s.FS_IC.SetValues(Zo(k >= 8), 0)

        s.F_DriveEarth = g
        s.F_WaterDR = g
        s.F_LP = Math.Max(gL, g)
        s.F_LV = s.F_LP
        s.HasOverstress = asd AndAlso OS(k) > 1
        s.Overstress = If(asd, OS(k), 1)
    End Sub
End Module
