''' <summary>
''' Records which of a node's six degrees of freedom (three translations, three rotations) are
''' restrained. record writes them as one "fix" line to file number 1, which must already be open.
''' </summary>
Public Class fixityFEM
    Public nodeI As Integer
    Public fixX As Boolean
    Public fixY As Boolean
    Public fixZ As Boolean
    Public fixRX As Boolean
    Public fixRY As Boolean
    Public fixRZ As Boolean
    Public Sub New(ByRef nodeIndex As Integer, ByRef fixX As Boolean, ByRef fixY As Boolean, ByRef fixZ As Boolean, ByRef fixRX As Boolean, ByRef fixRY As Boolean, ByRef fixRZ As Boolean)
        Me.nodeI = nodeIndex
        Me.fixX = fixX
        Me.fixY = fixY
        Me.fixZ = fixZ
        Me.fixRX = fixRX
        Me.fixRY = fixRY
        Me.fixRZ = fixRZ


    End Sub

    Sub record()
        ' Booleans print as True or False, space-separated after the node index.
        PrintLine(1, "fix " & nodeI & " " & fixX & " " & fixY & " " & fixZ & " " & fixRX & " " & fixRY & " " & fixRZ)
    End Sub
End Class
