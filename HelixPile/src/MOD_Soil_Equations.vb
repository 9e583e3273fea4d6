Public Module MOD_Soil_Equations
    ''' <summary>
    ''' Which soil properties a design section derives from its SPT/CPT logs. The correlations
    ''' themselves live in SPT_Record / CPTlog (SetFrictionAtElevation, SetUndrainedStrengthAtElevation,
    ''' SetOCRatElevation); this holds the choices: the SPT friction equation number (0 = none),
    ''' whether Su, E and Ko/OCR are estimated from the SPT, and the CPT analysis mode.
    ''' </summary>
    Public Class Soil_Equations
        Public SoilFrictionSPT_Equation As Integer
        Public EstimateSu_FromSPT As Boolean
        Public EstimateE_FromSPT As Boolean
        Public EstimateKoOCR_FromSPT As Boolean
        Public CPT_AnalysisMode As EnumCPT_AnalysisMode = EnumCPT_AnalysisMode.none

        ''' <summary>Same value as SoilFrictionSPT_Equation, under the name the pile analysis uses.</summary>
        Public Property SoilFrictionFromSPT As Integer
            Get
                Return SoilFrictionSPT_Equation
            End Get
            Set(value As Integer)
                SoilFrictionSPT_Equation = value
            End Set
        End Property

        Public Sub CopyTo(ByRef E As Soil_Equations)
            If E Is Nothing Then E = New Soil_Equations
            E.SoilFrictionSPT_Equation = SoilFrictionSPT_Equation
            E.EstimateSu_FromSPT = EstimateSu_FromSPT
            E.EstimateE_FromSPT = EstimateE_FromSPT
            E.EstimateKoOCR_FromSPT = EstimateKoOCR_FromSPT
            E.CPT_AnalysisMode = CPT_AnalysisMode
            E.RANGE_PERCENT = RANGE_PERCENT
        End Sub
    End Class
End Module
