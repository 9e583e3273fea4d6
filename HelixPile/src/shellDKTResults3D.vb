''' <summary>
''' Stores eight parallel arrays of shell results and computes their ranges in one scan, plus
''' displacement ranges taken from a list of nodes. redimResults must size the arrays before they
''' are filled. CalculateMinMax reads several arrays at each index of s11, so those arrays need at
''' least as many entries as s11.
''' </summary>
Public Class shellDKTResults3D
    Public s11() As Double
    Public s22() As Double
    Public s12() As Double
    Public m11() As Double
    Public m22() As Double
    Public m12() As Double
    Public q1() As Double
    Public q2() As Double
    Public s11Max As Double
    Public S11min As Double
    Public S22max As Double
    Public s22min As Double
    Public m11max As Double
    Public m11min As Double
    Public m22max As Double
    Public m22min As Double
    Public q1max As Double
    Public q1min As Double
    Public q2max As Double
    Public q2min As Double
    Public uxMax As Double
    Public uxmin As Double
    Public uymax As Double
    Public uymin As Double
    Public uzmax As Double
    Public uzmin As Double


    Public Sub CalculateMinMax()
        ' Bounds are seeded from entry 0 rather than from sentinels, so they always equal actual
        ' values; when s11 has no entries the block is skipped and the previous bounds are kept.
        If s11.GetUpperBound(0) >= 0 Then
            s11Max = s11(0)
            S11min = s11(0)
            S22max = s22(0)
            s22min = s22(0)
            m11max = m11(0)
            m11min = m11(0)
            m22max = m22(0)
            m22min = m22(0)
            m11max = m11(0)
            m11min = m11(0)
            m22max = m22(0)
            m22min = m22(0)
            q1max = q1(0)
            q1min = q1(0)
            q2max = q2(0)
            q2min = q2(0)
            ' Starts at 1 because entry 0 already seeded the bounds; with a single entry, each min
            ' equals its max.
            For i As Integer = 1 To s11.Count - 1

                s11Max = Math.Max(s11(i), s11Max)
                S11min = Math.Min(s11(i), S11min)
                S22max = Math.Max(s22(i), S22max)
                s22min = Math.Min(s22(i), s22min)
                m11max = Math.Max(m11(i), m11max)
                m11min = Math.Min(m11(i), m11min)
                m22max = Math.Max(m22(i), m22max)
                m22min = Math.Min(m22(i), m22min)
                q1max = Math.Max(q1(i), q1max)
                q1min = Math.Min(q1(i), q1min)
                q2max = Math.Max(q2(i), q2max)
                q2min = Math.Min(q2(i), q2min)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same seeding scheme over the nodes' ux, uy and uz; an empty list leaves the stored
    ''' displacement bounds unchanged.
    ''' </summary>
    Public Sub CalculateMinMaxDisp(ByRef nodes As List(Of FEnode3D))
        If nodes.Count >= 1 Then
            uxMax = nodes(0).ux
            uxmin = nodes(0).ux
            uymax = nodes(0).uy
            uymin = nodes(0).uy
            uzmax = nodes(0).uz
            uzmin = nodes(0).uz
            For i As Integer = 1 To nodes.Count - 1

                uxMax = Math.Max(uxMax, nodes(i).ux)
                uxmin = Math.Min(uxmin, nodes(i).ux)
                uymax = Math.Max(uymax, nodes(i).uy)
                uymin = Math.Min(uymin, nodes(i).uy)
                uzmax = Math.Max(uzmax, nodes(i).uz)
                uzmin = Math.Min(uzmin, nodes(i).uz)
            Next
        End If
    End Sub
    ''' <summary>
    ''' ReDim with N creates indices 0 to N, so each array gets N + 1 entries, all zero, and earlier
    ''' contents are discarded; N = 3 gives four entries.
    ''' </summary>
    Public Sub redimResults(ByRef N As Integer)
        ReDim s11(N)
        ReDim s22(N)
        ReDim s12(N)
        ReDim m11(N)
        ReDim m22(N)
        ReDim m12(N)
        ReDim q1(N)
        ReDim q2(N)
    End Sub
End Class
