Partial Public Module MOD_BasalFSmethods
    Partial Public Class BasalFSmethod
        ''' <summary>Equation code of the circular (slope) basal check.</summary>
        Public Const EQ_CIRCULAR As Integer = 2
        ''' <summary>
        ''' True when one of the methods M uses the circular equation; FS then returns its safety
        ''' factor (the lowest, if several do).
        ''' </summary>
        Public Function HasBASALFS_Equation_Circular(ByVal M As IEnumerable(Of BasalFSmethod), ByRef FS As Double) As Boolean
            Dim found As Boolean = False
            If M Is Nothing Then Return False
            For Each B As BasalFSmethod In M
                If B IsNot Nothing AndAlso B.BasalFS_equation = EQ_CIRCULAR Then
                    FS = If(found, Math.Min(FS, B.FSbasal), B.FSbasal)
                    found = True
                End If
            Next
            Return found
        End Function
    End Class
End Module
