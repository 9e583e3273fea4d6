Partial Module MOD_Soil_Equations
    Partial Public Class Soil_Equations
        ''' <summary>
        ''' Cumulative probability (percent) at which soil properties averaged from SPT data are
        ''' taken (normal distribution): 50 keeps the mean, 20 (as the CPT profiler) is conservative.
        ''' </summary>
        Public RANGE_PERCENT As Double = 20.0#
    End Class
End Module
