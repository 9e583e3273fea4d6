''' <summary>
''' Writes an OpenSees equalDOF command tying degrees of freedom 1–3 of nodej to nodei.
''' </summary>
Public Class equalDOF
    Public nodei As Integer
    Public nodej As Integer

    Sub New(ByVal nodei, ByVal nodej)
        Me.nodei = nodei
        Me.nodej = nodej
    End Sub

    Sub record()
        PrintLine(1, "equalDOF" & " " & nodei & " " & nodej & " " & "1 2 3 ")
    End Sub
End Class
