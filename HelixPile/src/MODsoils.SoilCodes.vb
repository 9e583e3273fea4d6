' Soil type codes as Soil.SoilType holds them (0 granular, 1 clay/cohesive, 5 rock), the
' plasticity types of GetSoilPlasticityCode (NA 0, LP 1, HP 2) and the Type argument of
' Soil_EST_GT_Nspt (0 silt, 1 sand/granular, 2 cohesive).
Partial Module MODsoils
    Public Const SoilClay As Integer = 1
    Public Const soilCohesivePlastic As Integer = 1
    Public Const HardRock As Integer = 5
    Public Const SoilPlasticityType_HP As Integer = 2
    Public Const Soil_EST_GT_Nspt_Gravels As Integer = 1
    Public Const Soil_EST_GT_Nspt_clays As Integer = 2
End Module
