''' <summary>
''' Builds a hollow circular fiber section with three parts: a confined ring from the inner radius
''' to the bar radius (Dout - hc)/2, an unconfined cover ring outside it, and steel as one centre
''' fiber, none, or a ring of bars. It also stores elastic GJ and EI. The recorders then print the
''' section with that GJ and write forceBeamColumn lines that cite sectionid.
''' </summary>
Public Class ConcreteCirHollow
    Inherits InelasticSection
    Dim GJ As Single
    Public Sub New()
    End Sub
    Public Overrides Sub inputConcreteCircularHollow(ByVal ConfinedConcreteID, ByVal UnconfinedConcreteID, ByVal steelId, ByVal Di, ByVal Dout, ByVal hc, ByVal numbars, ByVal bararea, ByVal Ec)

        ' Set first, because the cover patch takes its outer radius from d/2.
        Me.d = Dout
        Me.d_x = Dout
        Me.d_y = Dout

        ''Confined Concrete
        InputCirPatch(ConfinedConcreteID, 10, 10, 0, 0, Di / 2, (Dout - hc) / 2)

        ''Unconfined concrete
        InputCirPatch(UnconfinedConcreteID, 10, 4, 0, 0, (Dout - hc) / 2, d / 2)

        If numbars = 1 Then
            InputFiber(0.0, 0.0, bararea, steelId)
        ElseIf numbars = 0 Then
        Else
            InputCirLayer(steelId, numbars, bararea, 0, 0, (Dout - hc) / 2, "none", "none")
        End If

        ' pi(Dout^4 - Di^4)/64 with Dout = 1 and Di = 0.5 gives about 0.046; GJ is replaced, while
        ' EI is added to.
        GJ = Ec / 1.4 * (Math.PI * (Dout ^ 4) / 64 - Math.PI * (Di ^ 4) / 64)
        Me.EI += Ec * (Math.PI * (Dout ^ 4) / 64 - Math.PI * (Di ^ 4) / 64)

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
