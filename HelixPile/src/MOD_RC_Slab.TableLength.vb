Partial Module MOD_RC_Slab
    Partial Public Class Slab_RC
        ''' <summary>
        ''' Grows the bar table for a run of n spacings: n + 1 bars, one at each end. nFull_prev takes
        ''' the old last index, nFull the new one; Slab_Reinf keeps earlier bars, new slots are empty.
        ''' </summary>
        Sub Define_Slab_reinforcement_table_length(ByVal n As Integer, ByRef nFull As Integer, ByRef nFull_prev As Integer)
            nFull_prev = nFull
            nFull = nFull + n + 1
            ReDim Preserve Slab_Reinf(nFull)
        End Sub
    End Class
End Module
