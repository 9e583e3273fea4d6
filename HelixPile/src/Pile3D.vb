' Builds fiber cross-sections for rectangular and circular concrete members from confined core
' patches, unconfined cover patches and steel bar layers, and adds elastic bending and torsional
' stiffness estimates. Each class first fills its section through its input routine, then writes
' the section with GJ and forceBeamColumn element lines; GJ stays unset until the input routine
' has run.
Option Explicit On
Imports HelixPile.HelixForMath
Imports GeoLib

Public Class ConcreteRec
Inherits InelasticSection
Dim GJ As Single
Public Overrides Sub inputConcreteRectangular(ConfinedConcreteID, UnconfinedConcreteID, steelId, h, b, hc, numbarsx, numbarsy, barArea, Ec )
    d = h
    d_x = h
    d_y=b
    ' The core spans inside the cover hc with an 8 by 8 fiber grid; the top and bottom cover
    ' strips run the full width, while the side strips cover only the core height, so no area is
    ' counted twice.
    InputSqPatch(ConfinedConcreteID, 8, 8, -(b / 2 - hc), -(h / 2 - hc), (b / 2 - hc), (h / 2 - hc))
    InputSqPatch(UnconfinedConcreteID, 8, 2, -(b / 2), +(h / 2 - hc), b/2, h/2)
    InputSqPatch(UnconfinedConcreteID, 8, 2, -(b / 2), -h / 2, b/2, -(h / 2 - hc))
    InputSqPatch(UnconfinedConcreteID, 2, 8, -(b / 2), -(h / 2 - hc), -(b / 2 - hc),(h / 2 - hc))
    InputSqPatch(UnconfinedConcreteID, 2, 8, +(b / 2 - hc), -(h / 2 - hc), b/2, (h / 2 - hc) )
    InputstraightLayer(steelId, numbarsx, barArea, -(b / 2 - hc), -(h / 2 - hc), -(b / 2 - hc), (h / 2 - hc))
    InputstraightLayer(steelId, numbarsx, barArea, (b / 2 - hc), -(h / 2 - hc), (b / 2 - hc), (h / 2 - hc))
    If numbarsy > 0 Then
        ' Spacing s pushes the top and bottom bars in from the corners, which the side layers
        ' already hold; for example b=1, hc=0.1, numbarsy=3 gives s=0.2 and bars at x=-0.2, 0,
        ' 0.2.
        Dim s As Single = (b - 2 * hc) / (numbarsy + 1)
        InputstraightLayer(steelId, numbarsy, barArea, -(b / 2 - hc) + s, -(h / 2 - hc), (b / 2 - hc) - s, -(h / 2 - hc))
        InputstraightLayer(steelId, numbarsy, barArea, -(b / 2 - hc) + s, (h / 2 - hc), (b / 2 - hc) - s, (h / 2 - hc))
    End If
    Dim Cover As Single
    Cover = (h - 2 * hc) / (numbarsy + 1)

    Dim a As Single = Math.Max(h, b)
    Dim c As Single = Math.Min(h, b)
    ' Torsion constant for a rectangle, with a the longer and c the shorter side, scaled by
    ' Ec/1.4; GJ is assigned here, while EI is added to the inherited value.
    GJ = Ec / 1.4 * (a * c ^ 3 * (1 / 3 - 0.21 * c / a * (1 - c ^ 4 / 12 / ( a ^ 4))))
    EI += Ec * (b * h ^ 3 / 12)

End Sub
Public Overrides Sub SectionRecorder(id)
    PrintSection(id, GJ)
End Sub
Public Overrides Sub elementRecorder3D(id, nodei, nodej, geotrId)
    Call PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrId)
End Sub
Public Overrides Sub elementRecorder(id, nodei, nodej)
    Call PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1")
End Sub

End Class

Public Class ConcreteOct
Inherits InelasticSection
Public Overrides Sub inputConcreteCircular(ConfinedConcreteID, UnconfinedConcreteID, steelId, D, hc, numbars, bararea, Ec ) 
Me.d = D
d_x = D
d_y = D

    ' The core radius is (D-hc)/2, so the cover ring is hc/2 thick.
    InputCirPatch(ConfinedConcreteID, 10, 10, 0, 0, 0, (D - hc) / 2)
    InputCirPatch(UnconfinedConcreteID, 10, 4, 0, 0, (D - hc) / 2, D / 2)
    ' A single bar becomes one fiber at the centre, zero bars adds no steel, and any other count
    ' is spread on a circle at the core radius.
    If numbars = 1 Then
        InputFiber(0, 0, bararea, steelId)
    ElseIf numbars = 0 Then
    Else
        InputCirLayer(steelId, numbars, bararea, 0, 0, (D - hc) / 2, "none", "none")
    End If
    GJ += Ec / 1.4 * (Math.PI * D ^ 4 / 32)
    EI += Ec * (Math.PI * D ^ 4 / 64)
End Sub
Public Overrides Sub SectionRecorder(id)
    PrintSection(id, GJ)
End Sub
Public Overrides Sub elementRecorder3D(id, nodei, nodej, geotrId)
    Call PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrId)
End Sub
Public Overrides Sub elementRecorder(id, nodei, nodej)
    Call PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1")
End Sub
End Class
Public Class ConcreteOctHollow


End Class
