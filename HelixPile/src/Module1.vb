''' <summary>
''' Holds an empty procedure, oldstaff, that does nothing when called.
''' </summary>
Module Module1

    Sub oldstaff()

    End Sub


End Module
