' The maker's DeepEx libraries as this program names them: the undrained-analysis modes of a
' stage, the helical pile general types, and the tieback cone intersection test.
Namespace Global.DeepEx

    ''' <summary>
    ''' How a stage treats cohesive soils (the stage's UndrainedAnalysis value): 0 drained (alpha,
    ''' c' and phi'), 1 all undrained (Su, phi = 0), 2 undrained only for layers flagged
    ''' IsUndrained, 3 drained friction FRu together with Su.
    ''' </summary>
    Public Enum UndrainedAnalysisMethod
        Alpha = 0
        Phi_Equals_Zero = 1
        Undrained_Vars = 2
        Drained_PLUS_Undrained_Vars = 3
    End Enum

    ''' <summary>General type of a pile: 0 plain pile, 1 helical (Helical_Pile.GeneralType).</summary>
    Public Enum eHelicalPileType1
        Pile = 0
        Helical = 1
    End Enum

End Namespace

Namespace Global.DeepEx2

    ''' <summary>
    ''' Tests whether the tolerance cones of two tiebacks meet. Each cone has its apex at the
    ''' anchor start and grows linearly along the anchor axis to the radius rTop at its end.
    ''' </summary>
    Public Class TiebackIntersectionTest

        ''' <summary>
        ''' True when some point lies inside both cones, i.e. when the smallest value of
        ''' |P1(s) - P2(t)| - r1*s - r2*t over s, t in [0, 1] is not positive. That function is
        ''' convex in (s, t), so nested ternary searches find its minimum.
        ''' </summary>
        Public Shared Function ConesIntersect(ByVal a1 As MitaRen.Vertex, ByVal b1 As MitaRen.Vertex, ByVal r1Top As Double,
                                              ByVal a2 As MitaRen.Vertex, ByVal b2 As MitaRen.Vertex, ByVal r2Top As Double) As Boolean
            Dim f = Function(s As Double, t As Double) As Double
                        Dim dx = (a1.x + s * (b1.x - a1.x)) - (a2.x + t * (b2.x - a2.x))
                        Dim dy = (a1.y + s * (b1.y - a1.y)) - (a2.y + t * (b2.y - a2.y))
                        Dim dz = (a1.z + s * (b1.z - a1.z)) - (a2.z + t * (b2.z - a2.z))
                        Return Math.Sqrt(dx * dx + dy * dy + dz * dz) - r1Top * s - r2Top * t
                    End Function
            Dim bestT = Function(s As Double) As Double
                            Return MinOn(Function(t) f(s, t))
                        End Function
            Dim sMin As Double = ArgMinOn(bestT)
            Return bestT(sMin) <= 0
        End Function

        Private Shared Function ArgMinOn(g As Func(Of Double, Double)) As Double
            Dim lo As Double = 0, hi As Double = 1
            For i = 1 To 60
                Dim m1 = lo + (hi - lo) / 3, m2 = hi - (hi - lo) / 3
                If g(m1) <= g(m2) Then hi = m2 Else lo = m1
            Next
            Return (lo + hi) / 2
        End Function

        Private Shared Function MinOn(g As Func(Of Double, Double)) As Double
            Return Math.Min(g(ArgMinOn(g)), Math.Min(g(0), g(1)))
        End Function

    End Class

End Namespace
