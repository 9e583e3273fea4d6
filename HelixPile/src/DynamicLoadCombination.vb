''' <summary>
''' Declares load-combination types: a dynamic combination that points to a static one, a
''' user-defined subclass of it, and a static combination storing two loads and their factors.
''' </summary>
Public Class DynamicLoadCombination
    Public StaticCombo As StaticLoadCombination
End Class

Public Class DynaComboUserDefined
    Inherits DynamicLoadCombination
    Sub New(MotionUrl, dir)
    End Sub
End Class

Public Class StaticLoadCombination
    Private q As Double
    Private g1 As Double
    Private qfactor As Double
    Private gfactor As Double

    ''' <summary>
    ''' The arguments are untyped and convert to Double on assignment. Note the order: g1, q,
    ''' gfactor, qfactor.
    ''' </summary>
    Sub New(g1, q, gfactor, qfactor)
        Me.q = q
        Me.g1 = g1
        Me.qfactor = qfactor
        Me.gfactor = gfactor
    End Sub

    Public Sub DeckLoad()
    End Sub

End Class
