' Picks the AutoCAD colour index whose screen colour from getDXFcolor is nearest to an RGB colour,
' by squared distance over indices 1 to 255.
Namespace CalnotoCad
    Partial Module dxfColors
        ''' <summary>The ACI (1-255) whose screen colour (getDXFcolor) is nearest to C in RGB.</summary>
        Public Function getClosestDXFcolorByRGB(ByVal C As System.Drawing.Color) As Integer
            Dim best As Integer = 7, bd As Integer = Integer.MaxValue
            For aci As Integer = 1 To 255
                Dim k As System.Drawing.Color = getDXFcolor(aci)
                ' Squared distance keeps the same order as true distance, so no square root is
                ' needed; the largest value, 3 × 255², fits in an Integer.
                Dim d As Integer = (CInt(k.R) - C.R) ^ 2 + (CInt(k.G) - C.G) ^ 2 + (CInt(k.B) - C.B) ^ 2
                ' The strict comparison keeps the lowest index when two indices tie.
                If d < bd Then bd = d : best = aci
            Next
            Return best
        End Function
    End Module
End Namespace
