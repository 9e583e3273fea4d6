''' <summary>
''' Un quadrangolo chiuso (quindi 4 lati) usato per definire le superfici, definito
''' dai suoi 4 punti p1, p2, p3 e p4.
''' </summary>
Public Class surfaceQuad
    Public id As Integer
    Public p1 As surfacePoint
    Public p2 As surfacePoint
    Public p3 As surfacePoint
    Public p4 As surfacePoint
    ''' <summary>
    ''' Stores the four point references as given, without copying. Corner order p1 to p4 is kept as
    ''' passed.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal p1 As surfacePoint, ByVal p2 As surfacePoint, ByVal p3 As surfacePoint, ByVal p4 As surfacePoint)
        Me.id = id
        Me.p1 = p1
        Me.p2 = p2
        Me.p3 = p3
        Me.p4 = p4
    End Sub
    Public Sub New()
    End Sub
End Class
