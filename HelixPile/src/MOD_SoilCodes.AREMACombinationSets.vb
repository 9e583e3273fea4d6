Option Explicit On
Imports System.Math
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Working-stress group. Permanent, earth and water factors are fixed at 1, so only the
    ''' optional arguments shape the case. Every argument defaults to 0 except valI, valSF and
    ''' valCF, which default to 1.
    ''' </summary>
    Public Sub SetAREMAGROUP_I_ASD(ByRef s As SoilCodeCase, Optional valW As Double = 0, Optional valWL As Double = 0,
                                   Optional valI As Double = 1, Optional valCV As Double = 0, Optional valSF As Double = 1,
                                   Optional valF As Double = 0, Optional valOF As Double = 0, Optional valCF As Double = 1,
                                   Optional valICE As Double = 0, Optional valLF As Double = 0, Optional valEQ As Double = 0)

        ' These helper calls run first so the explicit factor assignments below override anything
        ' they set.
        SetAASHTO_TransientLoads(s, 1, 0)
        SetAASHTO_PermanentfactorsToValue(s, 1)
        s.F_DriveEarth = 1
        s.F_RES = 1
        s.F_WaterDR = 1
        s.F_WaterRES = 1

        s.HasOverstress = False
        ' The overstress flag is off and the factor is held at 1, so no allowable-stress increase
        ' applies to this group.
        s.Overstress = 1


        'default zero, set prior asd values
        s.FS_WL.SetValues(valWL, 0)
        ' Order matters: FS_WS is set again below with valSF, and that later call decides its
        ' final values.
        s.FS_WS.SetValues(valW, 0)
        s.FS_CV.SetValues(valCV, 0)
        s.FS_CT.SetValues(valI, 0)
        s.FS_CE.SetValues(valCF, 0)

        'set working stress
        s.FS_WS.SetValues(valSF, valSF)
        s.FS_WV.SetValues(valSF, valSF)


        'default zero, set not used
        s.FS_FR.SetValues(valF, 0)
        ' valOF drives all eight of these load types together, so one argument turns them on or
        ' off as a block.
        s.FS_CR.SetValues(valOF, 0)
        s.FS_DDRAG.SetValues(valOF, 0)
        s.FS_SE.SetValues(valOF, 0)
        s.FS_SH.SetValues(valOF, 0)
        s.FS_EL.SetValues(valOF, 0)
        s.FS_PS.SetValues(valOF, 0)
        s.FS_TG.SetValues(valOF, 0)
        s.FS_TU.SetValues(valOF, 0)
        s.FS_BR.SetValues(valLF, 0)
        s.FS_IC.SetValues(valICE, 0)

        ' F_EQ and FS_EQ both take valEQ and have to be kept in step.
        s.F_EQ = valEQ
        s.FS_EQ.SetValues(valEQ, 0)

    End Sub
    ''' <summary>
    ''' Factored combination: live, impact, driving earth and driving water take 1.4, while
    ''' resistance factors stay at 1.
    ''' </summary>
    Public Sub SetAREMAcombonSet(ByRef s As SoilCodeCase, ByRef MyGroupCase As Integer)
        s.F_C = 1 'take into account via phi
        s.F_Fr = 1
        s.F_Su = 1

        s.F_EQ = 0 'not applicable here


        s.F_LP = 1.4 'load grauping multiplier, * actual MLL
        s.F_LV = 1.4 'impact effects, # end adds beyond 2 rows half of 5%
        s.F_ANCH_P = 1 'permanent loads only, basiclly eq
        s.F_ANCH_T = 1 'temporary loadsd, transient and dead not advised

        s.F_Wall = 1

        s.F_gDSTAB = 1 'default 1., allows dstab to substitute c-Phi and cu values with the mean -/+ stdv multiplier. set to 1 to aoid
        s.F_gSTAB = 1 'atomatic load factor multiplier

        'Water:
        s.F_RES = 1
        ' Only the driving water is factored. The resisting water stays at 1.
        s.F_WaterDR = 1.4
        s.F_WaterRES = 1

        'HYDGEO
        s.F_HYDgDST = 1 'gamma=1 surface only and slope W
        s.F_HYDgSTAB = 1 'gamma=1 surface only and slope W loads

        s.F_DriveEarth = 1.4

        'Paratie definitions
        'self cleanse
        s.UseGlobalMultiplierInParatie = False 'WARNING, CHANGES MORE!!!
        'nedd the least favor (1)  g= 1 for favor a=1
        s.F_LPfavor = 1
        ' Favourable impact gets zero weight, while favourable live load keeps 1.
        s.F_LVfavor = 0

        s.UseWallFS = False
        s.AllowFSgeoUSER = True
        s.IsService = False

        'GEOTEH:
        s.F_Qskin = 1 'AASHTO asks 1.5 to convert to ASD

        'special nails:
        ' self cleanse
        s.F_QskinNails = 1.54
        s.F_QskinNailsTests = 1.39


        s.F_CnailM = 1
        s.F_FrNailM = 1
        s.F_SuNailM = 1

        'group property:
        'self cleanse
        s.F_PL = 1

        s.F_EksB = 1

        'stacked unique phenomena: (favor both, does not matter)
        s.RcombPiles = 0
        s.RcombHelical = 1


        'slope:
        s.F_Slope = 1
        'bearing:
        s.F_Bearing = 1
        s.F_Sliding = 1

        s.F_BearingMSE = 1

        s.UseOnlyInSlope = False
        s.UseInSlope = False

        'extra overall FS
        s.UseFS_STR_Nails = False
        s.FS_STR_NAILS = 1

        s.UseCustomFS_DriveActive = False
        s.FS_DriveActive = 1.4

        s.UseCustomFS_DriveAtRest = False
        s.FS_DriveAtRest = 1.35

        'slope case
        s.LinkCaseToSpecificSlopeCase = False
        s.SlopeLinkCase = 0

        s.HasFSslopeRequirements = False
        s.FS_SlopeMinRequired_0General = 1
        s.FS_SlopeMinRequired_1Excavate = -1
        s.FS_SlopeMinRequired_2Temporary = -1
        s.FS_SlopeMinRequired_3Permanent = -1
        s.FS_SlopeMinRequired_5ExtremeWater = -1
        s.FS_SlopeMinRequired_4ExtremeEQK = -1


        s.DivideRatEnd = False


        s.FS_STR_SoilNailFacing = 1.35
        s.UseFS_STR_SoinNailFacing = True
        s.FS_STR_SoilNailFacingPermanent = 1.5

        s.UseSoilReinf_FS = True

        If s.UseSoilReinf_FS Then
            ' In VB, '/' is floating-point division, so 3 / 4 gives 0.75, not 0.
            s.FS_SteelStrip_Static = 3 / 4
            s.FS_SteelStrip_Eq = 1

            s.FS_SteelGrid_Static = 0.65
            s.FS_SteelGrid_Eq = 0.85

            s.FS_Geosynthetics_Static = 0.9
            s.FS_Geosynthetics_Eq = 1.2
        Else
            s.FS_SteelStrip_Static = 1
            s.FS_SteelStrip_Eq = 1
            s.FS_SteelGrid_Static = 1
            s.FS_SteelGrid_Eq = 1
            s.FS_Geosynthetics_Static = 1
            s.FS_Geosynthetics_Eq = 1
        End If

        s.UseCustomGravityWallFactors = False
        s.F_gWall_Bearing = 1
        s.F_gWall_Sliding = 1

        'all in common gamma
        s.F_gBackFill_Bearing = 1
        s.F_gBackFill_Sliding = 1

        s.UseExtendedAASHTOdefinitions = True
        ' Keep this call last. Any field it sets would otherwise be overwritten by the assignments
        ' above.
        SetAREMALRFDLOADS(s, MyGroupCase)

    End Sub
    ''' <summary>
    ''' Allowable-stress combination. All load factors are 1, and safety comes instead from the wall
    ''' FS, the service flag, skin factor 2, nail factors 2 and 1.5, and FS_STR_NAILS 2.
    ''' </summary>
    Public Sub SetAREMAcomboSetASD(ByRef s As SoilCodeCase, ByRef MyGroupCase As Integer)
        s.F_C = 1 'take into account via phi
        s.F_Fr = 1
        s.F_Su = 1

        s.F_EQ = 0 'not applicable here


        s.F_LP = 1 'load grauping multiplier, * actual MLL
        s.F_LV = 1 'impact effects, # end adds beyond 2 rows half of 5%
        s.F_ANCH_P = 1 'permanent loads only, basiclly eq
        s.F_ANCH_T = 1 'temporary loadsd, transient and dead not advised

        s.F_Wall = 1

        s.F_gDSTAB = 1 'default 1., allows dstab to substitute c-Phi and cu values with the mean -/+ stdv multiplier. set to 1 to aoid
        s.F_gSTAB = 1 'atomatic load factor multiplier

        'Water:
        s.F_RES = 1
        s.F_WaterDR = 1
        s.F_WaterRES = 1

        'HYDGEO
        s.F_HYDgDST = 1 'gamma=1 surface only and slope W
        s.F_HYDgSTAB = 1 'gamma=1 surface only and slope W loads

        s.F_DriveEarth = 1

        'Paratie definitions
        'self cleanse
        s.UseGlobalMultiplierInParatie = False 'WARNING, CHANGES MORE!!!
        'nedd the least favor (1)  g= 1 for favor a=1
        s.F_LPfavor = 1
        s.F_LVfavor = 0

        ' This and IsService are the switches that separate this set from the factored set, where
        ' both are False.
        s.UseWallFS = True
        s.AllowFSgeoUSER = True
        s.IsService = True

        'GEOTEH:
        s.F_Qskin = 2

        'special nails:
        ' self cleanse
        s.F_QskinNails = 2
        ' Test-backed nails get a lower factor (1.5) than untested nails (2).
        s.F_QskinNailsTests = 1.5


        s.F_CnailM = 1
        s.F_FrNailM = 1
        s.F_SuNailM = 1

        'group property:
        'self cleanse
        s.F_PL = 1

        s.F_EksB = 1


        'stacked unique phenomena: (favor both, does not matter)
        s.RcombPiles = 0 'all sum no reduction, see BSI file for lower order development
        s.RcombHelical = 1

        'slope:
        s.F_Slope = 1
        'bearing:
        s.F_Bearing = 1
        s.F_Sliding = 1

        s.F_BearingMSE = 1

        s.UseOnlyInSlope = False
        s.UseInSlope = False

        'extra overall FS (nails)

        s.UseFS_STR_Nails = False
        s.FS_STR_NAILS = 2

        s.UseCustomFS_DriveActive = False
        s.FS_DriveActive = 1

        s.UseCustomFS_DriveAtRest = False
        s.FS_DriveAtRest = 1

        'slope case
        s.LinkCaseToSpecificSlopeCase = False
        s.SlopeLinkCase = 0

        s.HasFSslopeRequirements = False
        s.FS_SlopeMinRequired_0General = 1
        s.FS_SlopeMinRequired_1Excavate = -1
        s.FS_SlopeMinRequired_2Temporary = -1
        s.FS_SlopeMinRequired_3Permanent = -1
        s.FS_SlopeMinRequired_5ExtremeWater = -1
        s.FS_SlopeMinRequired_4ExtremeEQK = -1

        s.DivideRatEnd = False

        s.FS_STR_SoilNailFacing = 1.35
        s.UseFS_STR_SoinNailFacing = True
        s.FS_STR_SoilNailFacingPermanent = 1.5

        s.UseSoilReinf_FS = True

        If s.UseSoilReinf_FS Then
            s.FS_SteelStrip_Static = 3 / 4
            s.FS_SteelStrip_Eq = 1

            s.FS_SteelGrid_Static = 0.65
            s.FS_SteelGrid_Eq = 0.85

            s.FS_Geosynthetics_Static = 0.9
            s.FS_Geosynthetics_Eq = 1.2
        Else
            s.FS_SteelStrip_Static = 1
            s.FS_SteelStrip_Eq = 1
            s.FS_SteelGrid_Static = 1
            s.FS_SteelGrid_Eq = 1
            s.FS_Geosynthetics_Static = 1
            s.FS_Geosynthetics_Eq = 1
        End If

        s.UseCustomGravityWallFactors = False
        s.F_gWall_Bearing = 1
        s.F_gWall_Sliding = 1

        'all in common gamma
        s.F_gBackFill_Bearing = 1
        s.F_gBackFill_Sliding = 1

        s.UseExtendedAASHTOdefinitions = True
        ' Keep this call last, for the same reason as in the factored set.
        SetAREMALRFDLOADS(s, MyGroupCase)


    End Sub
End Module
