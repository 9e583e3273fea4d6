Partial Class meshElement
    ''' <summary>Writes the pile beam element (2D, transformation 1) through its section's recorder.</summary>
    Sub recordElement(ByVal sec As Section)
        sec.elementRecorder(id, Nodei, Nodej)
    End Sub
    ''' <summary>Writes the pile beam element in 3D with geometric transformation geotrid.</summary>
    Sub recordElement3D(ByVal sec As Section, ByVal geotrid As Integer)
        sec.elementRecorder3D(id, Nodei, Nodej, geotrid)
    End Sub
End Class
