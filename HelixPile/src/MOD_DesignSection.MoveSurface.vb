' Module-level entry to DesignSection.MoveSurfaceEL for the command and optimiser modules.
Partial Module MOD_DesignSection
    Public Sub MoveSurfaceEL(ByRef S() As Dpoint, ByRef DZ As Double)
        DesignSection.MoveSurfaceEL(S, DZ)
    End Sub
End Module
