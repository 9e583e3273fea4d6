Partial Module MODsoils
    ' Plasticity types as Soil's SoilPlasticity_* codes, and the sand Type of Soil_EST_GT_Nspt.
    Public Const SoilPlasticityType_NA As Integer = Soil.SoilPlasticity_NA
    Public Const SoilPlasticityType_LP As Integer = Soil.SoilPlasticity_LP
    Public Const Soil_EST_GT_Nspt_Sands As Integer = 1
End Module
