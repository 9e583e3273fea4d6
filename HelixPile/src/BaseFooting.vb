''' <summary>Footing at the base of a wall: its width across the wall and its thickness T.</summary>
Public Class BaseFooting
    Public Width As Double
    Public T As Double
    Public Function Clone() As BaseFooting
        Return New BaseFooting With {.Width = Width, .T = T}
    End Function
End Class
