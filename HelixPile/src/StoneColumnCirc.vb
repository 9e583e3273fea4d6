''' <summary>
''' Fibre section of a circular stone column for the pile model file: one circular patch of the
''' stone material (StoneColumnMultiLinear, built from the column's tension/compression springs),
''' with stiffness terms added the way concreteCirc adds them.
''' </summary>
Public Class StoneColumnCirc
    Inherits InelasticSection
    Public Overrides Sub inputStoneCircular(ByVal stoneMatID As Integer, D As Double, Ec As Double)
        Me.d = D
        Me.d_x = D
        Me.d_y = D
        InputCirPatch(stoneMatID, 10, 10, 0, 0, 0, D / 2)
        Me.GJ += Ec / 1.4 * (Math.PI * (D ^ 4) / 64)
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
