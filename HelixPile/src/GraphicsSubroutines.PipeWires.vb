' Wire (outline) geometry of a pipe section of Nv vertices per ring, as SteelVarSec builds it for 32.
Partial Module GraphicsSubroutines
    ''' <summary>Outer then inner ring, the same points as the faces (offset is not used, as in SteelVarSec).</summary>
    Public Function SectionWireVerticesPipe(ByVal D, ByVal D0, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal offset, ByVal Nv) As Single()
        Return SectionVerticesPipe(D, D0, xc, yc, zc, thetax, thetay, thetaz, Nv)
    End Function

    ''' <summary>Line pairs around the outer ring, then the inner ring, each closed back to its first vertex.</summary>
    Public Function WireIndicesPipe(ByVal vertexId, ByVal Nv) As Integer()
        Dim n As Integer = CInt(Nv), v As Integer = CInt(vertexId)
        Dim toR(4 * n - 1) As Integer
        For j As Integer = 0 To n - 1
            Dim k As Integer = (j + 1) Mod n
            toR(4 * j) = v + j : toR(4 * j + 1) = v + k
            toR(4 * j + 2) = v + n + j : toR(4 * j + 3) = v + n + k
        Next
        Return toR
    End Function
End Module
