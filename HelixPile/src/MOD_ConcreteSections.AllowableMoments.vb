Partial Module MOD_ConcreteSections
    Partial Class ConcreteSection
        ''' <summary>The envelope moments of this section at axial load Paxial (the SL form applied to Me).</summary>
        Public Sub DetermineAllowableMomentsFromEnvelope(ByRef MallowBot As Double, ByRef MallowTop As Double, Optional ByRef Paxial As Double = 0, Optional ByRef TurnToABS As Boolean = False)
            DetermineAllowableMomentsFromEnvelope(Me, MallowBot, MallowTop, Paxial, TurnToABS)
        End Sub
    End Class
End Module
