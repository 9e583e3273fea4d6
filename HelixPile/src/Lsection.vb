''' <summary>
''' Stores a span from Li to Lf with step dL and an index, copies itself field by field, and tests
''' inclusive membership of a position.
''' </summary>
Public Class Lsection
    Public Li As Single = 0
    Public Lf As Single
    Public dL As Single
    Public NonHelicalIndex As Integer
    Public IsTampered As Boolean
    Public PreviousSection As Integer
    ''' <summary>
    ''' With the defaults, the span runs from 0 to 3, and dL equals the whole length.
    ''' </summary>
    Public Sub New(Optional ByVal h = 3, Optional ByVal SecIndex = 0)
        Lf = h
        dL = h
        NonHelicalIndex = SecIndex
    End Sub
    Public Sub New(ByRef li As Double, ByRef lf As Double, ByRef dl As Double, ByRef secindex As Double)
        Me.Li = li
        Me.Lf = lf
        Me.dL = dl
        Me.NonHelicalIndex = secindex
    End Sub
    Public Function clone()
        ' The With initializer overwrites every field, so the 0 passed as h has no effect.
        Return New Lsection(0, 0) With {.Li = Li, .Lf = Lf, .dL = dL, .NonHelicalIndex = NonHelicalIndex,
            .PreviousSection = PreviousSection, .IsTampered = IsTampered}
    End Function
    Public Function isWithIn(ByVal x)
        ' Rounding to six decimals absorbs float noise: with Lf = 3, x = 3.0000001 rounds to 3 and
        ' counts as within.
        If Math.Round(x, 6) >= Math.Round(Li, 6) And Math.Round(x, 6) <= Math.Round(Lf, 6) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
