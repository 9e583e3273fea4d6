' Reader of the per-time-step element forces of one pile of a group in a dynamic run.
Partial Module OpenSeesOperator
    ''' <summary>
    ''' Time step t of pile pindex: reads stressPile{pindex}dyn{t}.txt (the layout getPileStressPilegroup reads)
    ''' into PYpileRESDyn(t). Nothing is read when the file is missing.
    ''' </summary>
    Function getPileStressGroupdyna(url As String, ByRef pindex As String, ByRef t As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint)
        Dim stressloc As String = url & "/stressPile" & pindex & "dyn" & t & ".txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then Return Nothing
        Dim R() As PYpileResult = stress.PYpileRESDyn(t)
        Using file2 As New System.IO.StreamReader(stressloc)
            Dim i2 As Integer = 0
            Do While Not file2.EndOfStream
                Dim l As String() = file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                If l.Length < 12 Then Continue Do
                R(i2).Paxial = CDbl(l(0))
                R(i2).PaxialBot = -CDbl(l(6))
                R(i2).MBOT_XX = Math.Round(CDbl(l(5)), 8)
                R(i2 + 1).MTOP_XX = Math.Round(-CDbl(l(11)), 8)
                R(i2).MBOT_YY = Math.Round(CDbl(l(4)), 8)
                R(i2 + 1).MTOP_YY = Math.Round(-CDbl(l(10)), 8)
                R(i2).VBOT_XX = Math.Round(CDbl(l(1)), 8)
                R(i2 + 1).VTOP_XX = Math.Round(-CDbl(l(7)), 8)
                R(i2).VBOT_YY = Math.Round(CDbl(l(2)), 8)
                R(i2 + 1).VTOP_YY = Math.Round(-CDbl(l(8)), 8)
                i2 += 1
            Loop
        End Using
        Return Nothing
    End Function
End Module
