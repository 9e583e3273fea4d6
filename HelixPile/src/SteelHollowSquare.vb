''' <summary>
''' Builds a fiber section for a square steel tube with an optional grout core and an optional outer
''' circular steel tube, summing elastic torsional (GJ) and bending (EI) stiffness as each patch is
''' added. inputSteelHollowSquare must run before SectionRecorder, because it sets GJ, which
''' SectionRecorder then passes to PrintSection. The element recorders emit forceBeamColumn lines
''' that reference sectionid.
''' </summary>
Public Class SteelHollowSquare
    Inherits InelasticSection
    Dim GJ As Single
#Region "Elastic Section"
    Public Overrides Sub inputSteelHollowSquare(steelid, ConfconcId, concId, b, t, Es, Optional Dgrout = 0, Optional Ec = 0, Optional Dexternal = 0, Optional hexternal = 0)
        ' The overall size is the largest outer dimension; for b=0.4 and Dgrout=0.5 it is 0.5.
        d = Math.Max(Math.Max(b, Dgrout), Dexternal)
        d_x = d
        d_y = d

        '钢管
        InputSqPatch(steelid, 20, 10, -b / 2, b / 2 - t, b / 2, b / 2)
        InputSqPatch(steelid, 20, 10, -b / 2, -b / 2, b / 2, -b / 2 + t)
        ' The side walls span only between the top and bottom plates, so the corner fibers are not
        ' counted twice.
        InputSqPatch(steelid, 10, 20, -b / 2, -b / 2 + t, -b / 2 + t, b / 2 - t)
        InputSqPatch(steelid, 10, 20, b / 2 - t, -b / 2 + t, b / 2, b / 2 - t)
        ' GJ is reset here, while EI keeps accumulating across calls.
        GJ = Es / 1.6 * ((b - t) ^ 3 * t)
        EI += Es * (b ^ 4 / 12 - (b - 2 * t) ^ 4 / 12)
        '并入内部普通混凝土
        If Dgrout > 0 Then
            If Dgrout <= Math.Sqrt(2) * b Then
                InputSqPatch(ConfconcId, 20, 10, -Dgrout / 2, -Dgrout / 2, Dgrout / 2, Dgrout / 2)
            End If
            '并入内部约束混凝土
            If Dgrout > (Math.Sqrt(2) * b) Then
                ' Once Dgrout exceeds the tube diagonal (0.566 for b=0.4), ConfconcId fills only
                ' the inner square. A concId ring then runs from the half-diagonal out to
                ' Dgrout/2.
                InputSqPatch(ConfconcId, 20, 10, -(b / 2 - t), -(b / 2 - t), (b / 2 - t), (b / 2 - t))
                InputCirPatch(concId, 20, 10, 0, 0, Math.Sqrt(2) * b / 2, Dgrout / 2)
            End If
            GJ += Ec / 1.4 * (Math.PI * Dgrout ^ 4 / 32)
            EI += Ec * (Math.PI * Dgrout ^ 4 / 64)
        End If
        '并入圆管
        '圆环
        If Dexternal > 0 Then
            InputCirPatch(steelid, 15, 10, 0, 0, Dexternal / 2 - hexternal, Dexternal / 2)
            GJ += Es / 1.6 * ((Math.PI * Dexternal ^ 4) / 64 - (Math.PI * (Dexternal - 2 * hexternal) ^ 4) / 64)
            EI += Es * ((Math.PI * Dexternal ^ 4) / 32 - (Math.PI * (Dexternal - 2 * hexternal) ^ 4) / 32)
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
