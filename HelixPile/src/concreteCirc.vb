''' <summary>
''' Builds a solid circular fiber section with three parts: a confined core disc out to the bar
''' radius (D - hc)/2, an unconfined cover ring out to D/2, and steel as one centre fiber, none, or
''' a ring of bars on the core boundary. It then adds elastic GJ and EI. SectionRecorder prints the
''' section with GJ, and the element recorders emit forceBeamColumn lines that point at sectionid.
''' </summary>
Public Class concreteCirc
    Inherits InelasticSection
    Public Sub New()
    End Sub
    Public Overrides Sub inputConcreteCircular(ByVal ConfinedConcreteID, ByVal UnconfinedConcreteID, ByVal steelId, ByVal D, ByVal hc, ByVal numbars, ByVal bararea, ByVal Ec)

        Me.d = D
        Me.d_x = D
        Me.d_y = D

        ''Confined Concrete
        InputCirPatch(ConfinedConcreteID, 10, 10, 0, 0, 0, (D - hc) / 2)

        ''Unconfined concrete
        InputCirPatch(UnconfinedConcreteID, 10, 4, 0, 0, (D - hc) / 2, D / 2)

        If numbars = 1 Then
            InputFiber(0.0, 0.0, bararea, steelId)
        ElseIf numbars = 0 Then
        Else
            InputCirLayer(steelId, numbars, bararea, 0, 0, (D - hc) / 2, "none", "none")
        End If

        ' Both stiffnesses add to what the object already holds, e.g. D = 1 gives pi/32 ≈ 0.098
        ' for the first term.
        Me.GJ += Ec / 1.4 * (Math.PI * (D ^ 4) / 32)
        ' Uses the solid-disc moment pi*D^4/64, so D = 1 gives about 0.049.
        Me.EI += Ec * (Math.PI * (D ^ 4) / 64)

    End Sub

    Public Overrides Sub SectionRecorder(ByVal id)
        PrintSection(id, Me.GJ)

    End Sub
    Public Overrides Sub elementRecorder3D(ByVal id, ByVal nodei, ByVal nodej, ByVal geotrid)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " " & geotrid)
    End Sub
    Public Overrides Sub elementRecorder(ByVal id, ByVal nodei, ByVal nodej)
        PrintLine(1, "element forceBeamColumn " & id & " " & nodei & " " & nodej & " " & 2 & " " & sectionid & " 1")
    End Sub


End Class
