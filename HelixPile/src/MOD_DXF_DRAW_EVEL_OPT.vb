''' <summary>
''' Holds two shared Boolean drawing options, False until something assigns them.
''' </summary>
Module MOD_DXF_DRAW_EVEL_OPT
    Public Class DXF_ELEV_DRAW_OPT
        Public Shared SECANT_HideExternalConc As Boolean

        Public Shared SECANT_HideUnreinforced As Boolean

    End Class
End Module
