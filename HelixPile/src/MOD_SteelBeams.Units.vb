Partial Module MOD_SteelBeams
    ''' <summary>
    ''' Converts a steel section to other units: lengths by U.D, areas by U.A, inertias and the torsion
    ''' constant by U.I, section moduli by U.Sx, the warping constant by U.D^6, moduli of elasticity by
    ''' U.E, stresses by U.fc and the weight per length by U.W; rounded to U's digits when DoRound.
    ''' </summary>
    Public Sub ModifyUnits_SteelBeam(ByRef S As SteelBeam, ByVal U As UnitConversion, ByVal DoRound As Boolean)
        With S
            .D *= U.D : .tP *= U.D : .bf *= U.D : .tf *= U.D : .tw *= U.D : .T *= U.D : .k *= U.D
            .rX *= U.D : .rY *= U.D : .rT *= U.D
            .A *= U.A : .Asr *= U.A : .Ac *= U.A
            .Ixx *= U.I : .Iyy *= U.I : .J *= U.I : .Isr_xx *= U.I : .Isr_yy *= U.I : .Ic_xx *= U.I : .Ic_yy *= U.I
            .Sxx *= U.Sx : .Syy *= U.Sx : .Zxx *= U.Sx : .Zyy *= U.Sx
            .Cw *= U.D ^ 6
            .E *= U.E : .Ec *= U.E
            .Fy *= U.fc : .Fall *= U.fc : .Fmax *= U.fc : .fc *= U.fc
            .W *= U.W
            If DoRound Then
                .D = Math.Round(.D, U.rD) : .tP = Math.Round(.tP, U.rD) : .bf = Math.Round(.bf, U.rD)
                .tf = Math.Round(.tf, U.rD) : .tw = Math.Round(.tw, U.rD)
                .A = Math.Round(.A, U.rA) : .Ixx = Math.Round(.Ixx, U.rI) : .Iyy = Math.Round(.Iyy, U.rI)
                .Sxx = Math.Round(.Sxx, U.rSx) : .Syy = Math.Round(.Syy, U.rSx)
                .Zxx = Math.Round(.Zxx, U.rSx) : .Zyy = Math.Round(.Zyy, U.rSx)
                .E = Math.Round(.E, U.rE) : .Fy = Math.Round(.Fy, U.rfc) : .W = Math.Round(.W, U.rW)
            End If
        End With
    End Sub
End Module
