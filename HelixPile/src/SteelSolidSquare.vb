''' <summary>
''' Builds a fiber section for a solid square steel bar with optional grout and an outer steel
''' casing. It uses a square patch for the bar and circular patches for the other layers while
''' summing GJ and EI. inputSteelSolidSquare must run before SectionRecorder, which prints the
''' stored GJ.
''' </summary>
Public Class SteelSolidSquare
    Inherits InelasticSection
    Dim GJ As Single
    Sub New()

    End Sub
    Overrides Sub inputSteelSolidSquare(steelid, concId, b, Es, Optional Dgrout = 0, Optional Ec = 0, Optional Dexternal = 0, Optional hexternal = 0)
        d = Math.Max(Math.Max(b, Dgrout), Dexternal)
        d_x = d
        d_y = d
        InputSqPatch(steelid, 20, 20, -b / 2, -b / 2, b / 2, b / 2)
        ' 2.25·(b/2)^4 equals about 0.1406·b^4, e.g. b = 0.1 gives 1.406e-5 before the Es/1.6
        ' factor.
        GJ = Es / 1.6 * (2.25 * (b / 2) ^ 4)
        EI += Es * b ^ 4 / 12
        If Dgrout > 0 Then
            If Dgrout > b Then
                ' Grout fibers are added only outside the bar's circumscribed circle of diameter
                ' √2·b. For b = 0.1 and Dgrout = 0.2 this gives a ring from about 0.0707 to 0.1.
                If Dgrout > Math.Sqrt(2) * b Then
                    InputCirPatch(concId, 20, 10, 0, 0, Math.Sqrt(2) * b / 2, Dgrout / 2)  'patch for section discretisation49 to 11
                End If
            End If
            ' These terms use the diameter difference Dgrout − √2·b and are added even when the
            ' ring patch above was skipped.
            GJ = GJ + (Ec / 1.4 * (Math.PI * (Dgrout - Math.Sqrt(2) * b) ^ 4 / 64))
            EI += (Ec * (Math.PI * (Dgrout - Math.Sqrt(2) * b) ^ 4 / 32))
        End If

        If Dexternal > 0 Then
            InputCirPatch(steelid, 15, 10, 0, 0, Dexternal / 2 - hexternal, Dexternal / 2) 'patch for section discretisation49 to 11
            GJ = GJ + (Es / 1.6 * (Math.PI * Dexternal ^ 4 / 64 - Math.PI * (Dexternal - 2 * hexternal) ^ 4 / 64))
            EI += (Es * (Math.PI * Dexternal ^ 4 / 32 - Math.PI * (Dexternal - 2 * hexternal) ^ 4 / 32))
        End If
    End Sub

    Overrides Sub SectionRecorder(id)
        PrintSection(id, GJ)
    End Sub
    Overrides Sub elementRecorder3D(id, nodei, nodej, geotrid)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrid)
    End Sub
    Overrides Sub elementRecorder(id, nodei, nodej)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1")
    End Sub
End Class
