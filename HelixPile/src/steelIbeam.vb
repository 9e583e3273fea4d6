''' <summary>
''' Builds a fiber section for a steel I-beam with an optional solid circular concrete core, then
''' writes it out. inputSteelIbeam sets the section extents, adds three steel patches and the core
''' patch, and sums GJ and EI. It must run before SectionRecorder, which prints the section with GJ.
''' The element recorders emit forceBeamColumn lines that use sectionid.
''' </summary>
Public Class steelIbeam
    Inherits InelasticSection
    Dim GJ As Single
#Region "Elastic Section"
    Public Overrides Sub inputSteelIbeam(steelid, ConfconcId, concId, bf, tf, H, tw, Es, J, I, Optional Dgrout = 0, Optional Ec = 0)
        d = Math.Max(bf, Dgrout)
        d_x = d
        d_y = Math.Max(H, Dgrout)
        '钢管
        GJ = Es / 1.6 * J
        ' GJ is reset on each call, but EI adds onto its existing value.
        EI += Es * I

        ' Flanges span the full width bf; the web runs only between inner flange faces, so no area
        ' is counted twice.
        InputSqPatch(steelid, 10, 20, (H / 2 - tf), -bf / 2, H / 2, bf / 2)
        InputSqPatch(steelid, 10, 20, -H / 2, -bf / 2, -H / 2 + tf, bf / 2)
        InputSqPatch(steelid, 20, 10, -H / 2 + tf, -tw / 2, H / 2 - tf, tw / 2)

        '并入内部普通混凝土

        If Dgrout > 0 Then
            ' An inner radius of 0 makes a solid disc; for example, Dgrout=300 gives radius 150.
            InputCirPatch(concId, 15, 10, 0, 0, 0, Dgrout / 2)
            GJ += Ec / 1.4 * (Math.PI * Dgrout ^ 4 / 32)
            EI += Ec * (Math.PI * Dgrout ^ 4 / 64)
        End If
    End Sub
#End Region

    Public Overrides Sub SectionRecorder(id)
        PrintSection(id, GJ)
    End Sub
    Public Overrides Sub elementRecorder3D(id, nodei, nodej, geotrid)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrid) '采用非线性梁柱
    End Sub

    Public Overrides Sub elementRecorder(id, nodei, nodej)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1") '采用非线性梁柱
    End Sub

End Class
