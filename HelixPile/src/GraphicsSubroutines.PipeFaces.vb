Partial Module GraphicsSubroutines
    ' Colour and side/wire index buffers of a pipe section with Nv vertices per ring (outer ring
    ' first, then inner ring), as SteelVarSec builds them for its fixed 32-vertex pipe.

    ''' <summary>RGB per vertex: Color.Gray (the shaft) is a grey shade, any other colour a lighter shade.</summary>
    Public Function SectionColorsPipe(ByVal color, ByVal Nv) As Single()
        Dim toR(6 * Nv - 1) As Single
        For j As Integer = 1 To Nv
            Dim c As Single = If(color.Equals(System.Drawing.Color.Gray), CSng(105 / 255 + Math.Sin(j * Math.PI / (Nv + 1)) * 0.1), CSng(0.7 - Math.Cos(j * 2 * Math.PI / (Nv + 1)) * 0.15))
            For k As Integer = 0 To 2
                toR(3 * j - 3 + k) = c
                toR(3 * j - 3 + k + 3 * Nv) = c
            Next
        Next
        Return toR
    End Function

    ''' <summary>Wires are drawn black.</summary>
    Public Function WireColorsPipe(ByVal Nv) As Single()
        Dim toR(6 * Nv - 1) As Single
        Return toR
    End Function

    ''' <summary>Quads joining this section (from vertexId) to the previous one (2·Nv vertices before), outer then inner surface.</summary>
    Public Function SideIndicesPipe(ByVal vertexId, ByVal Nv) As Integer()
        Dim toR(8 * Nv - 1) As Integer
        Dim basis As Integer = 2 * Nv
        For j As Integer = 0 To Nv - 1
            Dim j1 As Integer = If(j = Nv - 1, 0, j + 1)
            toR(8 * j) = vertexId + j
            toR(8 * j + 1) = vertexId + j1
            toR(8 * j + 2) = vertexId + j1 - basis
            toR(8 * j + 3) = vertexId + j - basis
            toR(8 * j + 4) = vertexId + Nv + j
            toR(8 * j + 5) = vertexId + Nv + j1
            toR(8 * j + 6) = vertexId + Nv + j1 - basis
            toR(8 * j + 7) = vertexId + Nv + j - basis
        Next
        Return toR
    End Function

    ''' <summary>Line segments around the section's outer ring, the last one closing vertex Nv-1 to 0.</summary>
    Public Function WireSideIndicesPipe(ByVal vertexId, ByVal Nv) As Integer()
        Dim toR(2 * Nv - 1) As Integer
        For j As Integer = 1 To Nv - 1
            toR(2 * (j - 1)) = vertexId + j - 1
            toR(2 * (j - 1) + 1) = vertexId + j
        Next
        toR(2 * Nv - 2) = vertexId
        toR(2 * Nv - 1) = vertexId + Nv - 1
        Return toR
    End Function
End Module
