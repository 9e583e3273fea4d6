Partial Public Class FEnode3D
    ''' <summary>Writes the Tcl node command to file number 1, which must already be open.</summary>
    Public Sub recordOpensees()
        PrintLine(1, "node " & id & " " & x & " " & y & " " & z)
    End Sub
End Class
