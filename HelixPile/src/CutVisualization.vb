Public Class CutVisualization
    Dim cutPlane As FEplane3D
    Dim cutSide As Integer
    Sub New(ByRef plane As FEplane3D, ByRef side As Integer)
        Me.cutPlane = plane
        Me.cutSide = side
    End Sub
    ''' <summary>
    ''' True when SideOfPlane gives 0 or the requested side; any other result hides the point.
    ''' </summary>
    Function Visualize(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        Dim side As Integer = cutPlane.SideOfPlane(x, y, z)
        If side = 0 Or side = cutSide Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
