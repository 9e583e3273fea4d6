''' <summary>
''' Class form of the structure MOD_ConcreteDetailSection.sNode: a section node (vertex, centroid,
''' strain reference point) shared by reference, with Clone for an independent copy.
''' </summary>
Friend Class sNodeCl
    Public name As String
    Public x As Double
    Public y As Double
    Public z As Double
    Public linkPrev As Integer
    Public linkNext As Integer
    Public sidelinkTo As Integer
    Public usedTimes As Integer
    Public isKorufh As Boolean
    Public e As Double
    Public f As Double
    Public N As Double
    Public d As Double

    Public Function Clone() As sNodeCl
        Return CType(Me.MemberwiseClone(), sNodeCl)
    End Function
End Class
