''' <summary>
''' Il punto usato per definire le superfici in ambiente grafico.
''' Per esportarlo in chiave DEFPOINT si usa l'ID come NAME.
''' Si è fatta la scelta di non usare come NAME proprio X, Y O Z per 
''' ridurre al minimo l'occupazione in memoria di questo dato, anche
''' a fronte di una sicura più lenta tempistica di ricostruzione, visto
''' il continuo uso che se ne fa.
''' </summary>
Public Class surfacePoint
    Public id As Integer
    Public x As Double
    Public y As Double
    Public z As Double
    Public Sub New(ByVal id As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Returns a separate surfacePoint with the same id and coordinates. The function has no
    ''' declared type, so callers receive an Object.
    ''' </summary>
    Public Function copyme()
        Return New surfacePoint(Me.id, Me.x, Me.y, Me.z)
    End Function
End Class
