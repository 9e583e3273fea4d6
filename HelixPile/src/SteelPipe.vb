''' <summary>
''' Builds a fiber section for a circular steel tube with optional grout and an outer steel casing,
''' adding one circular patch per layer and summing each layer's GJ and EI terms. inputSteelPipe
''' must run before SectionRecorder, which prints the GJ it stored.
''' </summary>
Public Class SteelPipe
    Inherits InelasticSection
    Dim GJ As Single
    Sub New()

    End Sub
    Overrides Sub inputSteelPipe(steelid, ConfconcId, concId, Din, Dout, Es, Optional Dgrout = 0, Optional Ec = 0, Optional Dexternal = 0, Optional hexternal = 0)
        ' The widest layer sets the section depth, e.g. Dout 0.2 and Dgrout 0.3 give d = 0.3.
        d = Math.Max(Math.Max(Dout, Dgrout), Dexternal)
        d_x = d
        d_y = d
        InputCirPatch(steelid, 20, 10, 0, 0, Din / 2, Dout / 2) 'patch for section discretisation49 to 11
        GJ = Es / 1.6 * (Math.PI * Dout ^ 4 / 64 - Math.PI * Din ^ 4 / 64)
        ' EI is added to rather than assigned, so each layer's term builds on the inherited value.
        EI += Es * (Math.PI * Dout ^ 4 / 32 - Math.PI * Din ^ 4 / 32)
        If Dgrout > 0 Then
            If Dgrout <= Dout Then
                InputCirPatch(ConfconcId, 15, 10, 0, 0, 0, Dgrout / 2)
            End If
            ' Grout wider than the tube is split into a core of radius Din/2 using ConfconcId and
            ' a ring from Dout/2 to Dgrout/2 using concId.
            If Dgrout > Dout Then
                InputCirPatch(ConfconcId, 20, 20, 0, 0, 0, Din / 2)  ' centra
                InputCirPatch(concId, 20, 10, 0, 0, Dout / 2, Dgrout / 2)  'patch for section discretisation49 to 11
            End If
            GJ = GJ + (Ec / 1.4 * (Math.PI * Dgrout ^ 4 / 32))
            EI += (Ec * (Math.PI * Dgrout ^ 4 / 64))
        End If

        If Dexternal > 0 Then
            InputCirPatch(steelid, 15, 3, 0, 0, Dexternal / 2 - hexternal, Dexternal / 2) 'patch for section discretisation49 to 11
            GJ = GJ + (Es / 1.6 * (Math.PI * Dexternal ^ 4 / 64 - Math.PI * (Dexternal - 2 * hexternal) ^ 4 / 64))
            EI += (Es * (Math.PI * Dexternal ^ 4 / 32 - Math.PI * (Dexternal - 2 * hexternal) ^ 4 / 32))
        End If
    End Sub

    Overrides Sub SectionRecorder(id)
        PrintSection(id, GJ)
    End Sub
    Overrides Sub elementRecorder3D(id, nodei, nodej, geotrid)
        ' Fields follow the OpenSees forceBeamColumn order: tag, end nodes, 2 integration points,
        ' section tag, transformation tag. File number 1 must already be open.
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrid)
    End Sub
    Overrides Sub elementRecorder(id, nodei, nodej)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1")
    End Sub
End Class
