''' <summary>
''' Line load on a pile-cap slab from (x1, y1) to (x2, y2), intensity q1 at the start and q2 at the
''' end. Like SlabPointLoad, excitationid is kept only for dynamic loads.
''' </summary>
Public Class SlabLineLoad
    Public forcetype As Integer
    Public q1 As Double
    Public q2 As Double
    Public x1 As Double
    Public y1 As Double
    Public x2 As Double
    Public y2 As Double
    Public isdynamic As Boolean
    Public excitationid As Integer
    Sub New(forcetype, q1, q2, x1, y1, x2, y2, isdynamic, Optional excitationid = 0)
        Me.forcetype = forcetype
        Me.q1 = q1
        Me.q2 = q2
        Me.x1 = x1
        Me.y1 = y1
        Me.x2 = x2
        Me.y2 = y2
        Me.isdynamic = isdynamic
        If isdynamic Then Me.excitationid = excitationid
    End Sub
End Class
