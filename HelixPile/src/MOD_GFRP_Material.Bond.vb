Partial Module MOD_GFRP_Material
    Partial Public Class GFRP_Material
        ''' <summary>
        ''' Bond-dependent coefficient k_b of the FRP bars (AASHTO GFRP-2 / ACI 440.1R): 1.2 when no
        ''' bar-specific test data are given, for glass and carbon bars alike.
        ''' </summary>
        Public Function Get_CB() As Double
            Return 1.2
        End Function
    End Class
End Module
