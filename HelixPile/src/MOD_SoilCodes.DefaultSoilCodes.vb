' Builds the table of built-in design-code presets in the caller's array. Each element is a
' General_SoilCode with a name, mode flags, a pile-resistance table (PileR) and numbered cases,
' and each case carries a full set of multipliers, switches and slope minima. Slots 0 to 6 are
' written inline field by field. A pass then copies F_QskinNails into F_QskinNailsTests for slots
' 1 to 4, and every later slot is handed to its own Set_ routine keyed by a named index constant.
' Order matters: ResetCases must come before a slot's case writes, copied fields only capture
' values already assigned, and the copy pass must follow slots 1 to 4.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' S1 is ByRef and its incoming contents are never read, because the ReDim below replaces
    ''' whatever array the caller passed, so any presets it held are lost. After return, each slot
    ''' from 0 to FactorsCode holds a General_SoilCode. It is filled either by an inline block here
    ''' or by one of the Set_ calls at the end. A slot that no block or call targets keeps the bare
    ''' object made by the creation loop.
    ''' </summary>
    Public Sub Set_DefaultSoilCodes(ByRef S1() As General_SoilCode)
        'SERVISI SU PILI:Qlat = Cnail*Ci*Si*Bg*x*Lai150(den)   ; Ci The modification factor 150 for the shaft area in cohesive soil nail layer, given by Table 10-2 ; The modification factor 150 for the shaft area in cohesionless soil layer i, given by Table 10-3 ; The modification factor 150 for the bearing value under nail point, which is decided using the standard penetration test value or the cone penetration value Table 10-4
        'SERVISI PODPORNE KONSTRUKCIJE + BREZINA + HYDGEO
        'EK7 CASE
        'AASHTO 2010 CASE
        'Fr,u 3x3
        Dim PR1 As New PileResistanceFactors(0)
        '-----------------------------------------------------------
        Dim FactorsCode As Integer = ASCE7_22_7_EQ
        ' ReDim without Preserve allocates FactorsCode + 1 fresh slots, indices 0 to FactorsCode,
        ' with every element Nothing. FactorsCode comes from ASCE7_22_7_EQ, the same constant used
        ' for the last slot written at the end, so that final call lands on the top index. A new
        ' preset placed at a higher index needs this bound moved with it; otherwise the write
        ' throws IndexOutOfRangeException.
        ReDim S1(FactorsCode)
        ' FC is the case index inside the current slot. Every block assigns it before its first
        ' write, so a value left over from the previous block never carries into the next one. The
        ' copy pass near the end reuses it as its loop variable.
        Dim FC As Integer = 0
        Dim i As Integer
        ' Every slot needs an instance before any property is set. After the ReDim the elements
        ' are Nothing, so the first Name or ResetCases access on such a slot would throw
        ' NullReferenceException. The loop runs FactorsCode + 1 times, once per slot, including
        ' the slots later filled by the Set_ helpers.
        For i = 0 To FactorsCode
            S1(i) = New General_SoilCode
        Next i

        ' nIndex selects the slot being filled. In the slot 0 block the code mixes S1(0) and
        ' S1(nIndex); both address the same object only because nIndex is 0 there. Renumbering the
        ' default slot therefore means changing the literal 0 references as well.
        Dim nIndex As Integer
        'Default SOIL CODE
        'First Case Service
        S1(0).ResetCases(0)

        nIndex = 0 'default
        FC = 0
        S1(0).Name = "Default"
        ' Among the inline slots 0 to 5, only slot 0 sets HasGeneralCodeMode to False; slots 1 to
        ' 5 set it True, and slot 6 does not assign it. GeneralCodeMode is 0 in every inline slot
        ' that assigns it, except DM08_ITA, which uses 3.
        S1(nIndex).HasGeneralCodeMode = False
        S1(nIndex).GeneralCodeMode = 0
        S1(0).S(FC).Name = "Service Factors"
        ' The single case of slot 0 sets every F_ and FS_ value to 1 and IsService to True. It is
        ' the baseline that the factored cases of slots 1 to 6 depart from. For example, EC7 DA-1
        ' Comb. 1 raises F_LP to 1.35 and F_LV to 1.5, where this case keeps both at 1.
        S1(0).S(FC).F_C = 1 'service
        S1(0).S(FC).F_Fr = 1 'service
        S1(0).S(FC).F_Su = 1 'service
        S1(0).S(FC).F_EQ = 1
        S1(0).S(FC).F_LP = 1
        S1(0).S(FC).F_LV = 1
        S1(0).S(FC).F_ANCH_P = 1
        S1(0).S(FC).F_ANCH_T = 1
        S1(0).S(FC).F_Wall = 1
        S1(0).S(FC).F_gDSTAB = 1 'ok
        S1(0).S(FC).F_gSTAB = 1 'ok
        S1(0).S(FC).F_RES = 1
        S1(0).S(FC).F_WaterDR = 1
        S1(0).S(FC).F_WaterRES = 1
        S1(0).S(FC).F_HYDgDST = 1
        S1(0).S(FC).F_HYDgSTAB = 1
        S1(0).S(FC).F_DriveEarth = 1
        ' UseGlobalMultiplierInParatie is False here. In the inline slots it is mostly True in
        ' cases that also raise F_DriveEarth above 1: EC7 DA-1 Comb. 1 and DA-2 at 1.35, DM08
        ' Comb. 1 and Comb 3 at 1.3, and DIN GZ 1B_LC1 and LC2. It is not a strict pairing,
        ' though. Greek DA-3 has F_DriveEarth 1.35 with the flag False, and DIN GZ 1B_LC3 has the
        ' flag True with F_DriveEarth 1.
        S1(0).S(FC).UseGlobalMultiplierInParatie = False
        S1(0).S(FC).F_LPfavor = 1
        ' F_LVfavor 1, used here and in DM08 SLE, contrasts with the 0 used by every other inline
        ' case. F_LPfavor is 1 in most cases but 0.9 throughout XP P 94 and in DIN cases 1 to 6.
        S1(0).S(FC).F_LVfavor = 1
        S1(0).S(FC).UseWallFS = False
        S1(0).S(FC).AllowFSgeoUSER = True
        ' Among the inline cases, only this one and DM08 'SLE: (RARA)' set IsService True. DIN
        ' 'GZ2 (SLS)' keeps IsService False, even though all its factors are 1 except F_LVfavor.
        S1(0).S(FC).IsService = True
        S1(0).S(FC).F_Qskin = 1
        S1(0).S(FC).F_QskinNails = 1
        ' Slot 0 writes F_QskinNailsTests directly because the later copy pass only walks slots 1
        ' to 4. XP P 94 and DIN also assign it themselves in each case. For those two slots
        ' F_Qskin is then derived from the test value, the reverse of the EC7-style chain.
        S1(0).S(FC).F_QskinNailsTests = 1
        S1(0).S(FC).F_CnailM = 1
        S1(0).S(FC).F_FrNailM = 1
        S1(0).S(FC).F_SuNailM = 1 'just for nails
        S1(0).S(FC).F_PL = 1 'no checking for punching
        S1(0).S(FC).F_EksB = 1
        ' Slot 0 sets the six strip, grid and geosynthetic FS_ values itself. It is the only
        ' inline slot that does not finish its case with Set_MSE_DefaultParameters. Every case of
        ' slots 1 to 6 makes that call instead and never assigns these six fields inline.
        S1(0).S(FC).FS_SteelStrip_Static = 1
        S1(0).S(FC).FS_SteelStrip_Eq = 1
        S1(0).S(FC).FS_SteelGrid_Static = 1
        S1(0).S(FC).FS_SteelGrid_Eq = 1
        S1(0).S(FC).FS_Geosynthetics_Static = 1
        S1(0).S(FC).FS_Geosynthetics_Eq = 1
        ' PileR is sized with RedimPileResistanceCases(2, 2) before PR1 writes into it. Slot 0
        ' takes SetDefaultServiceUSA; slots 1, 2, 3 and 6 take SetDefaultEC7; slots 4 and 5 make
        ' no pile-table call in this routine. PR1 is one instance created at the top and reused
        ' for every slot, with the target table passed in on each call.
        S1(0).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultServiceUSA(S1(0).PileR)
        ' RcombPiles and RcombHelical differ only here, at 0 and 2; in every other inline case the
        ' two hold the same value. Across the EC7 slots they run 0, 3, 1, 2, 0 for DA-1 Comb. 1,
        ' DA-1 Comb. 2, DA-2, DA-3 and EQU. XP P 94 uses 3 throughout, and DIN uses 3 for GZ2 and
        ' 1 for all GZ 1B and GZ 1C cases.
        S1(0).S(FC).RcombPiles = 0
        S1(0).S(FC).RcombHelical = 2
        S1(0).S(FC).F_Slope = 1 'ok
        S1(0).S(FC).F_Bearing = 1
        ' F_BearingMSE copies F_Bearing at this moment, so it must follow that assignment; here it
        ' takes 1. It is a value copy, not a link, so a later change to F_Bearing leaves
        ' F_BearingMSE at its old value. XP P 94, DIN and two of the Greek cases write the literal
        ' 1 instead of copying.
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing 'default
        S1(0).S(FC).F_Sliding = 1
        S1(0).S(FC).UseOnlyInSlope = False
        S1(0).S(FC).UseInSlope = True
        S1(0).S(FC).UseFS_STR_Nails = False
        S1(0).S(FC).FS_STR_NAILS = 1
        'Add more code cases in form
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        ' The custom drive values stay switched off at 1 in most inline cases. The only inline
        ' cases that switch UseCustomFS_DriveAtRest on are DIN GZ 1B_LC1 (1.2) and GZ 1B_LC2
        ' (1.1). No inline case switches UseCustomFS_DriveActive on.
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        ' LinkCaseToSpecificSlopeCase is paired with SlopeLinkCase, which holds a case number. In
        ' the Greek and DIN blocks that number matches a slope-only case of the same slot. The
        ' flag is False with 0 here, and True only in Greek cases 0 and 1 (both pointing at case
        ' 2) and DIN cases 1 to 3 (pointing at FC + 3).
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = False
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        ' DivideRatEnd is False here. Among the inline cases it is True only in Greek DA-2* and
        ' DIN cases 1 to 4.
        S1(nIndex).S(FC).DivideRatEnd = False

        ' Slot 0 is the only inline slot with the facing values at 1 and the facing switch off.
        ' EC7, Greece, XP P 94 and DIN cases use 1.35 and 1.5 with the switch on. DM08 uses 1.3
        ' and 1.5, and DM08 SLE uses 1 and 1 while still keeping the switch on.
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1


        'ec7,1997
        nIndex = 1
        ' ResetCases(4) comes before any write to this slot's cases and is followed by five case
        ' blocks, FC 0 to 4, mirrored one for one by the 2007 slot below.
        S1(nIndex).ResetCases(4)
        S1(nIndex).Name = "EC7, 1997"
        S1(nIndex).HasGeneralCodeMode = True
        S1(nIndex).GeneralCodeMode = 0
        FC = 0
        S1(nIndex).S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        ' Only case 0 of this slot gets a Description; cases 1 to 4 carry a Name alone, while
        ' every case of the 2007 slot has both.
        S1(nIndex).S(0).Description = "STR case 1 for Eurocode 7, 1997)" ' RC case 1 for Eurocode 7
        S1(nIndex).S(0).F_C = 1
        S1(nIndex).S(0).F_Fr = 1
        S1(nIndex).S(0).F_Su = 1
        ' In both EC7 slots F_EQ is 0.0 in the four DA cases and 1 only in the EQU case, so only
        ' EQU carries this multiplier at a non-zero value.
        S1(nIndex).S(0).F_EQ = 0.0
        ' The first DA-1 combination and DA-2 use F_LP 1.35 and F_LV 1.5, and DA-3 uses the same
        ' pair; DA-1 Comb. 2 uses 1 and 1.3. F_gDSTAB 1.1 and F_gSTAB 0.9 are the same in all five
        ' cases of both EC7 slots.
        S1(nIndex).S(0).F_LP = 1.35
        S1(nIndex).S(0).F_LV = 1.5
        S1(nIndex).S(0).F_ANCH_P = 1.1
        S1(nIndex).S(0).F_ANCH_T = 1.1
        S1(nIndex).S(0).F_Wall = 1

        S1(nIndex).S(0).F_gDSTAB = 1.1
        S1(nIndex).S(0).F_gSTAB = 0.9
        S1(nIndex).S(0).F_RES = 1
        ' F_WaterDR and F_DriveEarth are 1.35 in DA-1 Comb. 1 and DA-2, and 1 in DA-1 Comb. 2,
        ' DA-3 and EQU. F_HYDgDST stays at 1.35 in all five cases of this slot.
        S1(nIndex).S(0).F_WaterDR = 1.35
        S1(nIndex).S(0).F_WaterRES = 1
        S1(nIndex).S(0).F_HYDgDST = 1.35
        S1(nIndex).S(0).F_HYDgSTAB = 0.9
        S1(nIndex).S(0).F_DriveEarth = 1.35
        S1(nIndex).S(0).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(0).F_LPfavor = 1
        S1(nIndex).S(0).F_LVfavor = 0
        S1(nIndex).S(0).UseWallFS = True
        S1(nIndex).S(0).AllowFSgeoUSER = True
        S1(nIndex).S(0).IsService = False
        ' F_Qskin is copied from F_Su and F_QskinNails from F_Qskin, so both lines must come after
        ' F_Su is set. Here 1 becomes 1 and then 1. The copies do not follow later edits of F_Su.
        ' DA-1 Comb. 2 below writes its F_Qskin value, 1.4, as a literal instead.
        S1(nIndex).S(0).F_Qskin = S1(nIndex).S(0).F_Su
        S1(nIndex).S(0).F_QskinNails = S1(nIndex).S(0).F_Qskin 'just for nails
        ' These lines index with FC, which is 0 here, so they write the same case as the S(0)
        ' lines around them.
        S1(nIndex).S(FC).F_CnailM = 1 'default
        S1(nIndex).S(FC).F_FrNailM = 1 'default
        S1(nIndex).S(FC).F_SuNailM = 1 'default
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default

        'ADDED in 20.11.2020'
        S1(nIndex).PileR.Clear()
        S1(nIndex).RedimPileResistanceCases(2, 2)
        ' SetDefaultEC7 fills the slot-level PileR. Although the call sits inside the case 0
        ' block, the table is not tied to any case. Only RcombPiles and RcombHelical below are set
        ' per case.
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        S1(nIndex).S(0).RcombPiles = 0 'Default
        S1(nIndex).S(0).RcombHelical = 0
        S1(nIndex).S(0).F_Slope = 1
        S1(nIndex).S(0).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(0).F_Sliding = 1
        S1(nIndex).S(0).UseOnlyInSlope = False
        S1(nIndex).S(0).UseInSlope = True
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        ' In slots 1 to 6, Set_MSE_DefaultParameters is the last call of each case block, and it
        ' receives the case and False. Anything it writes overrides the same field set earlier in
        ' the block. Anything assigned after it overrides what it wrote, as happens with F_EQ in
        ' DIN GZ 1B_LC3.
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        ' Compared with Comb. 1, DA-1 Comb. 2 raises F_C and F_Fr to 1.25 and F_Su to 1.4, and
        ' lowers F_LP to 1 and F_LV to 1.3. DA-2 keeps F_C, F_Fr and F_Su at 1, while DA-3 and EQU
        ' use the raised 1.25, 1.25 and 1.4.
        S1(nIndex).S(FC).Name = "DA-1, Comb. 2: A2 + M2 + R1"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        ' With F_DriveEarth back at 1, this case also turns UseGlobalMultiplierInParatie and
        ' AllowFSgeoUSER off. In this slot AllowFSgeoUSER is True in DA-1 Comb. 1 and DA-2, and
        ' False in Comb. 2, DA-3 and EQU.
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        ' Here F_Qskin gets the literal 1.4 rather than a copy of F_Su. The value still equals
        ' F_Su, and F_QskinNails then copies it, so both end at 1.4.
        S1(nIndex).S(FC).F_Qskin = 1.4
        ' The nail values F_FrNailM, F_CnailM and F_SuNailM are 1.35, 1.7 and 1.4 in this case and
        ' in DA-3. The 2007 slot uses 1.35, 1.6 and 1.45 for those same two cases. DA-1 Comb. 1
        ' and DA-2 keep all three at 1.
        S1(nIndex).S(FC).F_FrNailM = 1.35
        S1(nIndex).S(FC).F_CnailM = 1.7
        S1(nIndex).S(FC).F_SuNailM = 1.4
        ' F_PL is 1 in this case but 1.9 in this slot's DA-3 and 1.1 in its EQU. In the 2007 slot,
        ' both DA-1 Comb. 2 and DA-3 carry 1.9.
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        ' In this slot, DA-2 is the only case that raises F_Bearing, F_Slope and F_Sliding, to
        ' 1.4, 1.1 and 1.1. Its F_RES of 1.4 is shared with DA-3. The other cases keep all four at
        ' 1.
        FC = 2
        S1(nIndex).S(FC).Name = "DA-2: A1 + M1 + R2"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9  'spremenjeno, stari faktor je 0.95
        S1(nIndex).S(FC).F_RES = 1.4

        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1.1
        S1(nIndex).S(FC).F_Bearing = 1.4
        ' Copied after F_Bearing, F_BearingMSE becomes 1.4 here, the only case in this slot where
        ' it is not 1.
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1.1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default
        ' F_QskinNails is set again from F_Qskin after the nail values. F_Qskin has not changed in
        ' between, so the value stays 1 either way.
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 3
        ' DA-3 combines the Comb. 2 values for F_C, F_Fr and F_Su (1.25, 1.25, 1.4) with the Comb.
        ' 1 loads (1.35, 1.5). It is the only case of either EC7 slot with F_ANCH_P and F_ANCH_T
        ' at 1.0 instead of 1.1.
        S1(nIndex).S(FC).Name = "DA-3: (A1* or A1+) + M2 + R3"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.0
        S1(nIndex).S(FC).F_ANCH_T = 1.0
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9 'spremenjeno, stari faktor je 0.95
        ' F_RES is 1.4 here but 1 in the 2007 DA-3. Across the five matching cases, this is the
        ' only F_RES value on which the two EC7 slots differ.
        S1(nIndex).S(FC).F_RES = 1.4
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        ' Among the inline cases, the value 2 for both combination indices appears only in the
        ' DA-3 case of each EC7 slot, apart from RcombHelical in slot 0.
        S1(nIndex).S(FC).RcombPiles = 2
        S1(nIndex).S(FC).RcombHelical = 2
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.35
        S1(nIndex).S(FC).F_CnailM = 1.7
        S1(nIndex).S(FC).F_SuNailM = 1.4
        ' F_PL is 1.9 in DA-3, against 1 in the three cases before it and 1.1 in EQU.
        S1(nIndex).S(FC).F_PL = 1.9
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 4
        'Equilibrium case
        S1(nIndex).S(FC).Name = "EQU: M2 + R1"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9  'spremenjeno, stari faktor je 0.95
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        ' EQU uses 0 for both combination indices, the same as DA-1 Comb. 1.
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.4
        S1(nIndex).S(FC).F_SuNailM = 1.2
        S1(nIndex).S(FC).F_PL = 1.1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        '--------------------------------
        nIndex = 2
        ' Slot 2 repeats slot 1's five case names. The DA-3 name reads A2+ rather than A1+. Beyond
        ' the differences noted above (DA-3 F_RES, nail values and F_PL, and the EQU load values),
        ' every case here has a Description, and DA-1 Comb. 2 copies F_Qskin from F_Su instead of
        ' writing a literal.
        S1(nIndex).Name = "EC7, 2007"
        S1(nIndex).HasGeneralCodeMode = True
        S1(nIndex).GeneralCodeMode = 0
        ' In this slot Name and the mode flags are assigned before ResetCases(4); all writes to
        ' the cases themselves still come after the reset.
        S1(nIndex).ResetCases(4)
        FC = 0
        S1(nIndex).S(FC).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        S1(nIndex).S(FC).Description = "STR combination 1 for Eurocode 7"

        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        ' The slot-level pile table is sized and filled from within the case 0 block, as in slot
        ' 1, but without the preceding Clear.
        S1(nIndex).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        S1(nIndex).S(FC).Name = "DA-1, Comb. 2: A2 + M2 + R1"
        S1(nIndex).S(FC).Description = "STR combination 2 for Eurocode 7"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.35
        S1(nIndex).S(FC).F_CnailM = 1.6
        S1(nIndex).S(FC).F_SuNailM = 1.45
        S1(nIndex).S(FC).F_PL = 1.9
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 2
        S1(nIndex).S(FC).Name = "DA-2: A1 + M1 + R2"
        S1(nIndex).S(FC).Description = "GEO failure state for design approach 2 according to Eurocode 7"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.4

        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        ' As in slot 1, DA-2 alone raises F_Slope to 1.1, F_Bearing to 1.4 and F_Sliding to 1.1.
        ' F_BearingMSE follows F_Bearing to 1.4 through the copy below.
        S1(nIndex).S(FC).F_Slope = 1.1
        S1(nIndex).S(FC).F_Bearing = 1.4
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1.1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 3
        S1(nIndex).S(FC).Name = "DA-3: (A1* or A2+) + M2 + R3"
        S1(nIndex).S(FC).Description = "Design approach 3 according to Eurocode 7, typically used for global stability analysis."
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.0
        S1(nIndex).S(FC).F_ANCH_T = 1.0
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9  'spremenjeno, stari faktor je 0.95
        ' With F_RES at 1 in this DA-3 case, DA-2 is the only case of the 2007 slot whose F_RES
        ' rises above 1.
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 2
        S1(nIndex).S(FC).RcombHelical = 2
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.35
        S1(nIndex).S(FC).F_CnailM = 1.6
        S1(nIndex).S(FC).F_SuNailM = 1.45
        S1(nIndex).S(FC).F_PL = 1.9
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 4
        S1(nIndex).S(FC).Name = "EQU: M2 + R1"
        S1(nIndex).S(FC).Description = "Design approach for seismic conditions or other extreme cases from Eurocode 8."
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        ' In the 2007 EQU case F_LP and F_LV are both 1.0 and F_HYDgDST is 1, while F_HYDgSTAB
        ' stays at 0.9.
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9  'spremenjeno, stari faktor je 0.95
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.4
        S1(nIndex).S(FC).F_SuNailM = 1.2
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        '--------------------------------
        nIndex = 3
        ' DM08_ITA is the only inline slot with GeneralCodeMode 3. ResetCases(6) prepares cases 0
        ' to 6, and the blocks below write them in the order 0, 1, 2, 3, 4, 6, 5. Each block sets
        ' FC before use, so the order does not change which case receives each value.
        S1(nIndex).Name = "DM08_ITA"
        S1(nIndex).HasGeneralCodeMode = True
        S1(nIndex).GeneralCodeMode = 3
        S1(nIndex).ResetCases(6)

        FC = 0
        S1(nIndex).S(FC).Name = "Comb. 1: A1+M1+R1"
        S1(nIndex).S(FC).Description = "Italian adaptation for EC7 combination 1 (STR)"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        ' DM08 uses 1.3 where the EC7 slots use 1.35 for F_LP, F_WaterDR, F_HYDgDST and
        ' F_DriveEarth. Every DM08 case keeps F_gDSTAB and F_gSTAB at 1. Every case except SLE
        ' splits the anchors as F_ANCH_P 1.2 and F_ANCH_T 1.1; SLE uses 1.0 for both.
        S1(nIndex).S(FC).F_LP = 1.3
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1.3
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.3
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.3
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        ' The slot-level pile table is set here and again in the SLE and Comb 3 blocks. Each
        ' repeat sizes and fills the same PileR of slot 3, so the state left behind is whatever
        ' the last pair, in the Comb 3 block, produces.
        S1(nIndex).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1 'default
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        ' DM08 uses 1.3 for the soil-nail facing value where the EC7 slots use 1.35; the permanent
        ' facing value stays 1.5.
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        ' Comb. 2 raises F_C and F_Fr to 1.25 and F_Su to 1.4, and drops F_LP to 1 and F_LV to
        ' 1.3. Its nail values 1.25, 1.25 and 1.4 equal the case's own F_Fr, F_C and F_Su.
        S1(nIndex).S(FC).Name = "Comb. 2: A2+M2+R1"
        S1(nIndex).S(FC).Description = "Italian adaptation for Eurocode 7 for GEO state."
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.3
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.25
        S1(nIndex).S(FC).F_CnailM = 1.25
        S1(nIndex).S(FC).F_SuNailM = 1.4
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1

        ' This block sets the slope link fields but does not assign UseCustomFS_DriveActive,
        ' FS_DriveActive, UseCustomFS_DriveAtRest or FS_DriveAtRest. Those four keep whatever
        ' values they held after ResetCases.
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 2
        ' EQK - GEO uses the same F_C, F_Fr, F_Su and nail values as Comb. 2. It sets F_EQ to 1.0
        ' and both F_LP and F_LV to 1.0, and it uses combination indices 0 instead of 3.
        S1(nIndex).S(FC).Name = "EQK - GEO"
        S1(nIndex).S(FC).Description = "Italian adaptation for seismic conditions (EC8)"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.3
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.25
        S1(nIndex).S(FC).F_CnailM = 1.25
        S1(nIndex).S(FC).F_SuNailM = 1.4
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 3
        ' ITA: SLOPE has no Description. Its nail values are 1.1, 1.4 and 1.2, unlike the 1.25,
        ' 1.25 and 1.4 of Comb. 2 and EQK - GEO.
        S1(nIndex).S(FC).Name = "ITA: SLOPE"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1.0

        S1(nIndex).S(FC).F_gDSTAB = 1.0
        S1(nIndex).S(FC).F_gSTAB = 1.0
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.3
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        ' Every inline case sets UseInSlope True, so UseOnlyInSlope is the only flag that
        ' separates slope-only cases. It is True here, in Greek DA-3 and in DIN cases 4 to 6.
        S1(nIndex).S(FC).UseOnlyInSlope = True
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.4
        S1(nIndex).S(FC).F_SuNailM = 1.2
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        ' This is the only inline case whose six slope minima are all positive and equal, each
        ' 1.1. The Greek EQU and DA-3 cases also fill all six, but with a mix of 1.0 and 1.1.
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1(nIndex).S(FC).DivideRatEnd = False

        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 4
        ' EQK - STR sets F_C, F_Fr, F_Su and all three nail values to 1, with F_EQ 1.0 and the
        ' anchor pair 1.2 and 1.1. Against EQK - GEO, those values fall to 1, and so do F_HYDgDST
        ' (from 1.3) and F_HYDgSTAB (from 0.9).
        S1(nIndex).S(FC).Name = "EQK - STR"
        S1(nIndex).S(FC).Description = "Italian adaptation for seismic conditions (EC8)"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 1
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        ' Case 6 is written before case 5. SLE sets every factor to 1.0 except F_EQ, which is 0.0,
        ' and F_LVfavor, which is 1.0. It also sets both facing values to 1 while keeping the
        ' facing switch on.
        FC = 6
        S1(nIndex).S(FC).Name = "SLE: (RARA)"
        S1(nIndex).S(FC).Description = "Italian adaptation for EC7 combination SLE"
        S1(nIndex).S(FC).F_C = 1.0
        S1(nIndex).S(FC).F_Fr = 1.0
        S1(nIndex).S(FC).F_Su = 1.0
        S1(nIndex).S(FC).F_EQ = 0.0 'EQK = 0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.0
        S1(nIndex).S(FC).F_ANCH_T = 1.0
        S1(nIndex).S(FC).F_Wall = 1.0

        S1(nIndex).S(FC).F_gDSTAB = 1.0
        S1(nIndex).S(FC).F_gSTAB = 1.0
        S1(nIndex).S(FC).F_RES = 1.0

        S1(nIndex).S(FC).F_WaterDR = 1.0
        S1(nIndex).S(FC).F_WaterRES = 1.0
        S1(nIndex).S(FC).F_HYDgDST = 1.0
        S1(nIndex).S(FC).F_HYDgSTAB = 1.0
        S1(nIndex).S(FC).F_DriveEarth = 1.0
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 1.0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        ' Within DM08 only this case sets IsService True, and it pairs that with F_LVfavor 1.0
        ' where every other DM08 case uses 0.
        S1(nIndex).S(FC).IsService = True
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        ' This is the second of three pile-table calls for slot 3; the table belongs to the slot,
        ' so it does not depend on FC being 6 here.
        S1(nIndex).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.0
        S1(nIndex).S(FC).F_CnailM = 1.0
        S1(nIndex).S(FC).F_SuNailM = 1.0
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 5
        ' Every value assigned in this block equals the one Comb. 1 assigns, including
        ' F_DriveEarth 1.3 with UseGlobalMultiplierInParatie True and combination indices 0. Only
        ' the Name and Description tell the two apart, and the block repeats the slot's pile-table
        ' call.
        S1(nIndex).S(FC).Name = "Comb 3: A1+M1+R3"
        S1(nIndex).S(FC).Description = "Italian adaptation for EC7 combination 3"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.3
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.2
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1

        S1(nIndex).S(FC).F_WaterDR = 1.3
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.3
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.3
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.3
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        '--------------------------------
        nIndex = 4
        ' EC7-Greece has three cases, prepared by ResetCases(2): DA-2*, an EQU case and a
        ' slope-only DA-3 case that the first two reference through SlopeLinkCase 2.
        S1(nIndex).Name = "EC7-Greece"
        S1(nIndex).HasGeneralCodeMode = True
        S1(nIndex).GeneralCodeMode = 0
        S1(nIndex).ResetCases(2)

        FC = 0
        S1(nIndex).S(FC).Name = "DA-2*: A1 + M1 + R2"
        S1(nIndex).S(FC).Description = "Greek adaptation for excavations and EC7 (slope stability analysis must be performed with DA-3"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.4
        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True 'just to make soil wall check
        S1(nIndex).S(FC).AllowFSgeoUSER = True
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su 'just for case  as in footing
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        ' DA-2* matches EC7 DA-2 in its loads, anchors, F_RES 1.4, F_Slope 1.1, F_Bearing 1.4 and
        ' F_Sliding 1.1. It also uses combination index 1 for piles and helical, as EC7 DA-2 does.
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1.1
        S1(nIndex).S(FC).F_Bearing = 1.4  'STRENGTH
        S1(nIndex).S(FC).F_BearingMSE = S1(nIndex).S(FC).F_Bearing
        S1(nIndex).S(FC).F_Sliding = 1.1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        ' Case 0 links to case 2, 'DA-3: A1-A2+M2+R1', whose UseOnlyInSlope is True. It is also
        ' the only Greek case with DivideRatEnd True.
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = True
        S1(nIndex).S(FC).SlopeLinkCase = 2
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        ' This block indexes with the literal 1 for most fields and with FC for the rest. FC is 1,
        ' so both forms address the same case.
        S1(nIndex).S(1).Name = "EQU: M1 + R1 (GR)"
        S1(nIndex).S(1).F_C = 1
        S1(nIndex).S(1).F_Fr = 1
        S1(nIndex).S(1).F_Su = 1
        ' The Greek EQU case keeps F_C, F_Fr and F_Su at 1, and F_LP and F_LV at 1. The EC7 EQU
        ' cases use 1.25, 1.25 and 1.4 for the first three.
        S1(nIndex).S(1).F_EQ = 1.0
        S1(nIndex).S(1).F_LP = 1
        S1(nIndex).S(1).F_LV = 1
        S1(nIndex).S(1).F_ANCH_P = 1.1
        S1(nIndex).S(1).F_ANCH_T = 1.1
        S1(nIndex).S(1).F_Wall = 1

        S1(nIndex).S(1).F_gDSTAB = 1.1
        S1(nIndex).S(1).F_gSTAB = 0.9
        S1(nIndex).S(1).F_RES = 1
        S1(nIndex).S(1).F_WaterDR = 1
        S1(nIndex).S(1).F_WaterRES = 1
        S1(nIndex).S(1).F_HYDgDST = 1
        S1(nIndex).S(1).F_HYDgSTAB = 0.9
        S1(nIndex).S(1).F_DriveEarth = 1
        S1(nIndex).S(1).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(1).F_LPfavor = 1
        S1(nIndex).S(1).F_LVfavor = 0
        S1(nIndex).S(1).UseWallFS = True  'just to make soil wall check
        S1(nIndex).S(1).AllowFSgeoUSER = False
        S1(nIndex).S(1).IsService = False
        S1(nIndex).S(1).F_Qskin = S1(nIndex).S(1).F_Su
        S1(nIndex).S(1).F_QskinNails = S1(nIndex).S(1).F_Qskin
        S1(nIndex).S(1).RcombPiles = 0
        S1(nIndex).S(1).RcombHelical = 0
        S1(nIndex).S(1).F_Slope = 1
        S1(nIndex).S(1).F_Bearing = 1  'STR
        ' F_BearingMSE gets the literal 1 instead of a copy of F_Bearing; the two agree only
        ' because F_Bearing is also 1.
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(1).F_Sliding = 1
        S1(nIndex).S(1).UseOnlyInSlope = False
        S1(nIndex).S(1).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        ' Case 1 also links to case 2. Its slope minima are 1.0 for General, Permanent and both
        ' Extreme entries, and 1.1 for Excavate and Temporary, the same set that case 2 writes
        ' below.
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = True
        S1(nIndex).S(FC).SlopeLinkCase = 2
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = 1.0
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)


        FC = 2
        ' This is the link target for Greek cases 0 and 1. It combines F_C, F_Fr and F_Su of 1.25,
        ' 1.25 and 1.4 with loads of 1.35 and 1.5 and F_EQ 1. Its own LinkCaseToSpecificSlopeCase
        ' is False.
        S1(nIndex).S(FC).Name = "DA-3: A1-A2+M2+R1"
        S1(nIndex).S(FC).Description = "EQU state adaptation only for slope stability analysis"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1
        S1(nIndex).S(FC).F_LP = 1.35
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        ' Greek DA-3 keeps F_WaterDR and F_DriveEarth at 1.35 but sets F_HYDgDST to 1. That is the
        ' reverse of the EC7 DA-3 cases, which use 1, 1 and 1.35.
        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True 'just water loads and Ko earth loads
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_Su
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin
        S1(nIndex).S(FC).RcombPiles = 0
        S1(nIndex).S(FC).RcombHelical = 0
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1 ' STATIC CASE WITH OVERTURNING CHECK
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = True
        S1(nIndex).S(FC).UseInSlope = True

        S1(nIndex).S(FC).F_FrNailM = 1.25
        S1(nIndex).S(FC).F_CnailM = 1.25
        S1(nIndex).S(FC).F_SuNailM = 1.4
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).F_QskinNails = S1(nIndex).S(FC).F_Qskin

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = 1.1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = 1.0
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        'change all qskin NAILS for tests
        For nIndex = 1 To 4
            ' The inner bound reads S.Count - 1 rather than a fixed number. Each slot's own case
            ' count therefore drives the pass, and adding cases to slots 1 to 4 needs no change
            ' here.
            For FC = 0 To S1(nIndex).S.Count - 1
                S1(nIndex).S(FC).F_QskinNailsTests = S1(nIndex).S(FC).F_QskinNails
            Next FC
        Next nIndex

        '--------------------------------
        nIndex = 5
        ' XP P 94 gets eight case blocks, FC 0 to 7, after ResetCases(7), and no pile-table call
        ' is made for this slot. In every case F_C, F_Fr and F_Su are 1.25, 1.25 and 1.4, F_EQ is
        ' 1.0, F_LPfavor is 0.9 and both combination indices are 3. The cases differ in F_LV,
        ' F_Slope, the nail values, the Qskin values and F_PL.
        S1(nIndex).ResetCases(7)
        S1(nIndex).Name = "XP P 94"
        S1(nIndex).HasGeneralCodeMode = True
        S1(nIndex).GeneralCodeMode = 0 'just Pile case  as from EC7

        FC = 0
        S1(nIndex).S(FC).Name = "240 fundamental 1-2a (stand)" 'RC_16a
        S1(nIndex).S(FC).Description = "Basic combination for structures with typical importance"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        ' F_EQ is 1.0 in every XP P 94 case, fundamental ones included. In the EC7 slots only EQU
        ' carries 1.
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.33
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1.0

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.0
        S1(nIndex).S(FC).F_WaterDR = 1.0
        S1(nIndex).S(FC).F_WaterRES = 1.0
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.0
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0.0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False


        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1.0
        S1(nIndex).S(FC).F_Bearing = 1.0
        S1(nIndex).S(FC).F_BearingMSE = 1.0
        S1(nIndex).S(FC).F_Sliding = 1.0
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.35
        S1(nIndex).S(FC).F_CnailM = 1.7
        S1(nIndex).S(FC).F_SuNailM = 1.45
        ' Here the Qskin chain runs the other way. F_QskinNails gets its own literal 1.8,
        ' F_QskinNailsTests gets 1.4, and F_Qskin is then copied from the test value, giving 1.4.
        ' The copy must follow the F_QskinNailsTests assignment; placed earlier, it would pick up
        ' whatever that field held before.
        S1(nIndex).S(FC).F_QskinNails = 1.8
        S1(nIndex).S(FC).F_QskinNailsTests = 1.4
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1.9
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        ' The sens variant of the 240 fundamental case raises the nail values over the stand
        ' variant: 1.45, 1.85 and 1.6 against 1.35, 1.7 and 1.45. It also uses F_QskinNailsTests
        ' 1.5 against 1.4 and F_PL 2.0 against 1.9. F_QskinNails stays 1.8 in both, so F_Qskin
        ' becomes 1.5 here.
        S1(nIndex).S(FC).Name = "240 fundamental 2b (sens)" 'RC_17a
        S1(nIndex).S(FC).Description = "Basic combination for structures with greater importance"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.33
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False

        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.45
        S1(nIndex).S(FC).F_CnailM = 1.85
        S1(nIndex).S(FC).F_SuNailM = 1.6
        S1(nIndex).S(FC).F_QskinNails = 1.8
        S1(nIndex).S(FC).F_QskinNailsTests = 1.5
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 2.0
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 2
        ' The 240 accidental cases lower F_LV to 1.0 and F_QskinNails to 1.6. The stand case uses
        ' nail values 1.1, 1.4 and 1.2, F_QskinNailsTests 1.3 and F_PL 1.0, so F_Qskin ends at
        ' 1.3.
        S1(nIndex).S(FC).Name = "240 accidental 1-2a (stand)" 'RC_19a
        S1(nIndex).S(FC).Description = "Accidental (EQK, etc) combination for structures with typical importance"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1.0

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.0
        S1(nIndex).S(FC).F_WaterDR = 1.0
        S1(nIndex).S(FC).F_WaterRES = 1.0
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.0
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0.0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False


        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.4
        S1(nIndex).S(FC).F_SuNailM = 1.2
        S1(nIndex).S(FC).F_QskinNails = 1.6
        S1(nIndex).S(FC).F_QskinNailsTests = 1.3
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1.0
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)


        FC = 3
        ' Accidental sens raises those to 1.2, 1.5 and 1.3, with F_QskinNailsTests 1.4 and F_PL
        ' 1.1, so F_Qskin ends at 1.4. The two slope link fields are assigned here and again
        ' further down, with the same values.
        S1(nIndex).S(FC).Name = "240 accidental 2b (sens)" 'RC_22b
        S1(nIndex).S(FC).Description = "Accidental combination for sensitive structures"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.0
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1.0

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.0
        S1(nIndex).S(FC).F_WaterDR = 1.0
        S1(nIndex).S(FC).F_WaterRES = 1.0
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.0
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0.0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA

        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.2
        S1(nIndex).S(FC).F_CnailM = 1.5
        S1(nIndex).S(FC).F_SuNailM = 1.3
        S1(nIndex).S(FC).F_QskinNails = 1.6
        S1(nIndex).S(FC).F_QskinNailsTests = 1.4
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1.1
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)


        FC = 4
        ' The 220 fundamental cases bring F_LV back to 1.33 and are the only XP P 94 cases with
        ' F_Slope 1.1. The stand case uses nail values 1.2, 1.5 and 1.3, F_QskinNailsTests 1.4 and
        ' F_PL 1.9. The sens case uses 1.3, 1.65, 1.4, 1.5 and 2.0. Both keep F_QskinNails at 1.8.
        S1(nIndex).S(FC).Name = "220 Fundamental (stand)" 'RC_14a
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.33
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA

        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1.1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.2
        S1(nIndex).S(FC).F_CnailM = 1.5
        S1(nIndex).S(FC).F_SuNailM = 1.3
        S1(nIndex).S(FC).F_QskinNails = 1.8
        S1(nIndex).S(FC).F_QskinNailsTests = 1.4
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1.9
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 5
        S1(nIndex).S(FC).Name = "220 Fundamental (sens)" 'RC_15a
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 1.33
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1


        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False

        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1.1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.3
        S1(nIndex).S(FC).F_CnailM = 1.65
        S1(nIndex).S(FC).F_SuNailM = 1.4
        S1(nIndex).S(FC).F_QskinNails = 1.8
        S1(nIndex).S(FC).F_QskinNailsTests = 1.5
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 2.0
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 6
        ' The 220 accidental cases are the only XP P 94 cases with F_LV 0.0. Stand and sens then
        ' repeat the nail, test and F_PL values of the matching 240 accidental cases: 1.1/1.4/1.2,
        ' 1.3 and 1, and 1.2/1.5/1.3, 1.4 and 1.1.
        S1(nIndex).S(FC).Name = "220 Accidental (stand)" 'RC_16a
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 0.0
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.4
        S1(nIndex).S(FC).F_SuNailM = 1.2
        S1(nIndex).S(FC).F_QskinNails = 1.6
        S1(nIndex).S(FC).F_QskinNailsTests = 1.3
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 7
        S1(nIndex).S(FC).Name = "220 Accidental (sens)" 'RC_20b
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.4
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1.0
        S1(nIndex).S(FC).F_LV = 0.0
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1.1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.0
        S1(nIndex).S(FC).F_WaterDR = 1.0
        S1(nIndex).S(FC).F_WaterRES = 1.0
        S1(nIndex).S(FC).F_HYDgDST = 1.35
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1.0
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0.0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        ' UseFS_STR_Nails and FS_STR_NAILS are written here and again below with the same values,
        ' so the later pair has the final say.
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.2
        S1(nIndex).S(FC).F_CnailM = 1.5
        S1(nIndex).S(FC).F_SuNailM = 1.3
        S1(nIndex).S(FC).F_QskinNails = 1.6
        S1(nIndex).S(FC).F_QskinNailsTests = 1.4
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1.1
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        '--------------------------------
        nIndex = 6
        ' DIN 1054 has seven cases: GZ2 as case 0, three GZ 1B load cases (1 to 3) and three GZ 1C
        ' slope-only cases (4 to 6). The pile table is sized and filled before any case is
        ' written. This block does not assign HasGeneralCodeMode or GeneralCodeMode.
        S1(nIndex).ResetCases(6)
        S1(nIndex).Name = "DIN 1054 (2005)"
        S1(nIndex).RedimPileResistanceCases(2, 2)
        PR1.SetDefaultEC7(S1(nIndex).PileR)
        FC = 0
        ' GZ2 (SLS) sets every factor to 1 except F_LVfavor, which is 0, and keeps IsService
        ' False. Its nail and test values are all 1, so the copy F_Qskin = F_QskinNailsTests below
        ' gives 1.
        S1(nIndex).S(FC).Name = "GZ2 (SLS)"
        S1(nIndex).S(FC).Description = "Service combination"
        S1(nIndex).S(FC).F_C = 1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1
        S1(nIndex).S(FC).F_EQ = 1
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1
        S1(nIndex).S(FC).F_ANCH_P = 1
        S1(nIndex).S(FC).F_ANCH_T = 1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 1
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 1
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 1
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        ' FS_STR_SoilNailFacing is assigned here and again next to the facing switch further down;
        ' both writes use 1.35.
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).RcombPiles = 3
        S1(nIndex).S(FC).RcombHelical = 3
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1
        S1(nIndex).S(FC).F_SuNailM = 1
        S1(nIndex).S(FC).F_QskinNails = 1
        S1(nIndex).S(FC).F_QskinNailsTests = 1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default

        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = False
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 1
        S1(nIndex).S(FC).Name = "GZ 1B_LC1"
        S1(nIndex).S(FC).Description = "(STR-GE02). General combination CA 1 with Safety Class SC 1. Persistent design situation according to DIN 1055-100:2001 (1) 1st indent. EQU, UPL, and HYD safety factors obtained from GZ1A."
        S1(nIndex).S(FC).F_C = 1.25
        ' The GZ 1B cases raise F_C and F_Su but leave F_Fr at 1: 1.25/1/1.25 in LC1, 1.15/1/1.15
        ' in LC2 and 1.1/1/1.1 in LC3. Each links to the GZ 1C case three places on, which uses
        ' one number for all three. So LC1 (1.25, 1, 1.25) pairs with case 4 (1.25, 1.25, 1.25).
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1.25
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.5
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1.4
        S1(nIndex).S(FC).F_WaterDR = 1.35
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        ' F_WaterDR and F_DriveEarth are both 1.35 in LC1 but do not step down together. LC2 uses
        ' 1 and 1.2, and LC3 uses 1.2 and 1.
        S1(nIndex).S(FC).F_DriveEarth = 1.35
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1

        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1.25
        S1(nIndex).S(FC).F_SuNailM = 1.25
        ' F_QskinNails 1.4 and F_QskinNailsTests 1.1 give F_Qskin 1.1 through the copy below. The
        ' test value is 1.1 in every GZ 1B and GZ 1C case, while F_QskinNails steps 1.4, 1.3, 1.2
        ' from LC1 to LC3.
        S1(nIndex).S(FC).F_QskinNails = 1.4
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        ' GZ 1B_LC1 switches UseCustomFS_DriveAtRest on with FS_DriveAtRest 1.2. LC2 uses 1.1, and
        ' LC3 switches it off again at 1.
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = True
        S1(nIndex).S(FC).FS_DriveAtRest = 1.2
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = True
        ' SlopeLinkCase is computed as FC + 3, so case 1 points to case 4, 'GZ 1C(GE0-3)', case 2
        ' to case 5 and case 3 to case 6. Renumbering either group of cases breaks this offset
        ' unless both groups move together.
        S1(nIndex).S(FC).SlopeLinkCase = FC + 3 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = False
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 2
        S1(nIndex).S(FC).Name = "GZ 1B_LC2"
        S1(nIndex).S(FC).Description = "(STR-GE02). Rare combination CA 2 with Safety Class SC 1 or General Combination CA1 with condition Safety Class SC2. Transient design situation according to DIN 1055-100:2001 (1), second indent. EQU, UPL, and HYD safety factors obtained from GZ1A."
        S1(nIndex).S(FC).F_C = 1.15
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1.15
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        ' LC2 lowers F_gSTAB and F_HYDgSTAB to 0.95 instead of 0.9, F_RES to 1.3 and F_DriveEarth
        ' to 1.2. GZ 1C LC2 repeats the 0.95 pair.
        S1(nIndex).S(FC).F_gSTAB = 0.95
        S1(nIndex).S(FC).F_RES = 1.3
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.95
        S1(nIndex).S(FC).F_DriveEarth = 1.2
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1.15
        S1(nIndex).S(FC).F_SuNailM = 1.15
        S1(nIndex).S(FC).F_QskinNails = 1.3
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = True
        S1(nIndex).S(FC).FS_DriveAtRest = 1.1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = True
        S1(nIndex).S(FC).SlopeLinkCase = FC + 3 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = False
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 3
        S1(nIndex).S(FC).Name = "GZ 1B_LC3"
        S1(nIndex).S(FC).Description = "(STR-GE02). Accidental combination CA 3 with Safety Class SC 2 or Rare Combination CA 2 with condition of Safety Class SC 3. Accidental design situation or seismic loading according to DIN 1055-100:2001 (1) third and fourth indent. EQU, UPL, and HYD safety factors obtained from GZ1A."
        S1(nIndex).S(FC).F_C = 1.1
        S1(nIndex).S(FC).F_Fr = 1
        S1(nIndex).S(FC).F_Su = 1.1
        ' LC3 writes F_EQ 0.0 here, but the assignment after Set_MSE_DefaultParameters at the end
        ' of this block sets it to 1.
        S1(nIndex).S(FC).F_EQ = 0.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        ' F_RES 1.2 completes the 1.4, 1.3, 1.2 step across the three GZ 1B cases.
        S1(nIndex).S(FC).F_RES = 1.2
        S1(nIndex).S(FC).F_WaterDR = 1.2
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = True
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = False
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1
        S1(nIndex).S(FC).F_CnailM = 1.1
        S1(nIndex).S(FC).F_SuNailM = 1.1
        S1(nIndex).S(FC).F_QskinNails = 1.2
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = False
        S1(nIndex).S(FC).FS_STR_NAILS = 1
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = True
        S1(nIndex).S(FC).SlopeLinkCase = FC + 3 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = False
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)
        ' This is the last write to F_EQ for GZ 1B_LC3, so the case leaves this routine with 1
        ' rather than the 0.0 set above. LC1 and LC2 keep 0.0.
        S1(nIndex).S(FC).F_EQ = 1

        FC = 4
        ' The GZ 1C cases are slope-only and are the only inline cases with UseFS_STR_Nails True,
        ' each with FS_STR_NAILS 1.15. Each applies one number to F_C, F_Fr, F_Su and the three
        ' nail values: 1.25 here, 1.15 in LC2 and 1.1 in LC3.
        S1(nIndex).S(FC).Name = "GZ 1C(GE0-3)"
        S1(nIndex).S(FC).Description = "Limit state of loss of overall stability in association with GZ1B load combination 1"
        S1(nIndex).S(FC).F_C = 1.25
        S1(nIndex).S(FC).F_Fr = 1.25
        S1(nIndex).S(FC).F_Su = 1.25
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.3
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        ' F_RES is 1.4 in GZ 1C LC1, as in GZ 1B_LC1, while GZ 1C LC2 and LC3 keep F_RES at 1.
        S1(nIndex).S(FC).F_RES = 1.4
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = True
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.25
        S1(nIndex).S(FC).F_CnailM = 1.25
        S1(nIndex).S(FC).F_SuNailM = 1.25
        S1(nIndex).S(FC).F_QskinNails = 1.4
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = True
        S1(nIndex).S(FC).FS_STR_NAILS = 1.15
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        ' DivideRatEnd is True in GZ 1C LC1 but False in LC2 and LC3.
        S1(nIndex).S(FC).DivideRatEnd = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 5
        ' LC2 uses 1.15 throughout its soil and nail values and F_LV 1.2, one step below the 1.3
        ' of LC1.
        S1(nIndex).S(FC).Name = "GZ 1C LC2(GEO-3)"
        S1(nIndex).S(FC).Description = "(GE0-3). Limit state of loss of overall stability in association with GZ1B load combination 2"
        S1(nIndex).S(FC).F_C = 1.15
        S1(nIndex).S(FC).F_Fr = 1.15
        S1(nIndex).S(FC).F_Su = 1.15
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1.2
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 0.95
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.95
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = True
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.15
        S1(nIndex).S(FC).F_CnailM = 1.15
        S1(nIndex).S(FC).F_SuNailM = 1.15
        S1(nIndex).S(FC).F_QskinNails = 1.3
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = True
        S1(nIndex).S(FC).FS_STR_NAILS = 1.15
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)

        FC = 6
        ' LC3 uses 1.1 for its soil and nail values and leaves F_LV at 1, the same F_LV as GZ
        ' 1B_LC3, which links to this case.
        S1(nIndex).S(FC).Name = "GZ 1C LC3 (GEO-3)"
        S1(nIndex).S(FC).Description = "(GE0-3). Limit state of loss of overall stability for seismic condtions in association with GZ1B load combination 3"
        S1(nIndex).S(FC).F_C = 1.1
        S1(nIndex).S(FC).F_Fr = 1.1
        S1(nIndex).S(FC).F_Su = 1.1
        S1(nIndex).S(FC).F_EQ = 1.0
        S1(nIndex).S(FC).F_LP = 1
        S1(nIndex).S(FC).F_LV = 1
        S1(nIndex).S(FC).F_ANCH_P = 1.1
        S1(nIndex).S(FC).F_ANCH_T = 1.1
        S1(nIndex).S(FC).F_Wall = 1

        S1(nIndex).S(FC).F_gDSTAB = 1
        S1(nIndex).S(FC).F_gSTAB = 0.9
        S1(nIndex).S(FC).F_RES = 1
        S1(nIndex).S(FC).F_WaterDR = 1
        S1(nIndex).S(FC).F_WaterRES = 1
        S1(nIndex).S(FC).F_HYDgDST = 1
        S1(nIndex).S(FC).F_HYDgSTAB = 0.9
        S1(nIndex).S(FC).F_DriveEarth = 1
        S1(nIndex).S(FC).UseGlobalMultiplierInParatie = False
        S1(nIndex).S(FC).F_LPfavor = 0.9
        S1(nIndex).S(FC).F_LVfavor = 0
        S1(nIndex).S(FC).UseWallFS = True
        S1(nIndex).S(FC).AllowFSgeoUSER = False
        S1(nIndex).S(FC).IsService = False
        S1(nIndex).S(FC).RcombPiles = 1
        S1(nIndex).S(FC).RcombHelical = 1
        S1(nIndex).S(FC).F_Slope = 1
        S1(nIndex).S(FC).F_Bearing = 1
        S1(nIndex).S(FC).F_BearingMSE = 1
        S1(nIndex).S(FC).F_Sliding = 1
        S1(nIndex).S(FC).UseOnlyInSlope = True
        S1(nIndex).S(FC).UseInSlope = True
        S1(nIndex).S(FC).F_FrNailM = 1.1
        S1(nIndex).S(FC).F_CnailM = 1.1
        S1(nIndex).S(FC).F_SuNailM = 1.1
        S1(nIndex).S(FC).F_QskinNails = 1.2
        S1(nIndex).S(FC).F_QskinNailsTests = 1.1
        S1(nIndex).S(FC).F_Qskin = S1(nIndex).S(FC).F_QskinNailsTests
        S1(nIndex).S(FC).F_PL = 1
        S1(nIndex).S(FC).F_EksB = 1 'default
        S1(nIndex).S(FC).UseFS_STR_Nails = True
        S1(nIndex).S(FC).FS_STR_NAILS = 1.15
        S1(nIndex).S(FC).UseCustomFS_DriveActive = False
        S1(nIndex).S(FC).FS_DriveActive = 1
        S1(nIndex).S(FC).UseCustomFS_DriveAtRest = False
        S1(nIndex).S(FC).FS_DriveAtRest = 1
        S1(nIndex).S(FC).LinkCaseToSpecificSlopeCase = False
        S1(nIndex).S(FC).SlopeLinkCase = 0 'CA
        'FS slope requirements
        S1(nIndex).S(FC).HasFSslopeRequirements = True
        S1(nIndex).S(FC).FS_SlopeMinRequired_0General = 1.0
        S1(nIndex).S(FC).FS_SlopeMinRequired_1Excavate = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_2Temporary = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_3Permanent = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(nIndex).S(FC).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1(nIndex).S(FC).DivideRatEnd = False
        S1(nIndex).S(FC).FS_STR_SoilNailFacing = 1.35
        S1(nIndex).S(FC).UseFS_STR_SoinNailFacing = True
        S1(nIndex).S(FC).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1(nIndex).S(FC), False)


        '------------override some AASHTO default!!
        nIndex = 7
        ' From here on, each slot is filled by a dedicated setter that takes the slot object, and
        ' nothing inline touches it afterwards. Slot 7 uses Set_AASHTO_LRFD8 with "" and True. The
        ' same routine fills three more slots further down, each time with a different label.
        Set_AASHTO_LRFD8(S1(nIndex), "", True)

        nIndex = 8
        ' S1(8) is written with a literal index even though nIndex was just set to 8; both address
        ' the same slot.
        Set_BS_EC7_Standard(S1(8))

        '#Default-PENNDOT AASHTO _LRFD_2010_5010-TSM
        nIndex = 9
        ' Slot 9 is the last slot given by a literal number; all later slots take their index from
        ' named constants.
        Set_Default_PENDOT_AASHTO(S1(nIndex))

        ' From here on, the slot index is a named constant defined outside this routine, and the
        ' slot's content comes only from the setter called. To change what a slot holds, change
        ' the call; to move a preset, change the constant on the nIndex line.
        nIndex = AASHTO_2010_ServiceIII
        Set_Default_CALTRANS_2012(S1(nIndex))

        nIndex = AASHTO_2010_ServiceIV
        Set_Default_CALTRANS_2012_MODIFIED(S1(nIndex))

        nIndex = AASHTO_2010_FatigueI
        ' The three CHINA setters are separate routines for Level1, Level2 and Level3, and each
        ' receives only the slot object.
        Set_Default_CHINA_Combs_Level1(S1(nIndex))

        nIndex = AASHTO_2010_FatigueII
        Set_Default_CHINA_Combs_Level2(S1(nIndex))

        nIndex = CANADIAN_CASE_1
        Set_Default_CHINA_Combs_Level3(S1(nIndex))

        nIndex = CANADIAN_CASE_2
        ' Set_Default_AASHTO_GSBWT2_LRFD and Set_Default_AASHTO_GFRP_17_2 take only the slot
        ' object, with no label or mode argument, like the CALTRANS 2012 and CHINA setters above.
        Set_Default_AASHTO_GSBWT2_LRFD(S1(nIndex))

        nIndex = CANADIAN_CASE_3
        Set_Default_AASHTO_GFRP_17_2(S1(nIndex))

        nIndex = CANADIAN_CASE_4
        Set_Default_BS6349_Combs(S1(nIndex))

        nIndex = CANADIAN_CASE_5
        ' This is the second use of Set_AASHTO_LRFD8, here with the label "AASHTO LRFD 9th
        ' (2020)". The same routine also fills slot 7, CANADIAN_CASE_2_CRANE and AREMA_GROUP_IV,
        ' always with True as the third argument.
        Set_AASHTO_LRFD8(S1(nIndex), "AASHTO LRFD 9th (2020)", True)

        nIndex = CANADIAN_CASE_1_CRANE
        ' Set_AASHTO_LRFD6 takes the slot and a label but, unlike Set_AASHTO_LRFD8, no third flag.
        Set_AASHTO_LRFD6(S1(nIndex), "")

        nIndex = CANADIAN_CASE_2_CRANE
        Set_AASHTO_LRFD8(S1(nIndex), "", True)

        nIndex = CANADIAN_CASE_3_CRANE
        ' The two Canadian 2018 setters are separate routines for the variants without and with
        ' cranes, and each is passed "".
        Set_Canadian_2018_WithoutCranes(S1(nIndex), "")

        nIndex = CANADIAN_CASE_4_CRANE
        Set_Canadian_2018_WitCranes(S1(nIndex), "")

        nIndex = CANADIAN_CASE_5_CRANE
        ' Set_Canadian_CSA_S6_19 fills three slots, chosen by its second argument: 0, 1 and 2, in
        ' that order. The third call, on AREMA_GROUP_I, carries the existing note about the EU
        ' scheme.
        Set_Canadian_CSA_S6_19(S1(nIndex), 0, "")

        nIndex = CANADIAN_CASE_6_CRANE
        Set_Canadian_CSA_S6_19(S1(nIndex), 1, "")

        nIndex = AREMA_GROUP_I
        Set_Canadian_CSA_S6_19(S1(nIndex), 2, "")  'The EU scheme

        nIndex = AREMA_GROUP_IA
        ' Slots AREMA_GROUP_IA to AREMA_GROUP_III take three BS EC7 routines: accidental, standard
        ' with updated ground anchors, and standard plus accidental. Slot 8 above holds
        ' Set_BS_EC7_Standard.
        Set_BS_EC7_Accidental(S1(nIndex))

        nIndex = AREMA_GROUP_II
        Set_BS_EC7_Standard_UpdatedGroundAnchors(S1(nIndex))

        nIndex = AREMA_GROUP_III
        Set_BS_EC7_Standard_AndAccidental(S1(nIndex))

        nIndex = AREMA_GROUP_IV
        Set_AASHTO_LRFD8(S1(nIndex), "AASHTO LRFD 9 (Extended)", True)

        nIndex = AREMA_GROUP_V
        Set_PAS8810_2016_Standard(S1(nIndex))

        nIndex = AREMA_GROUP_VI
        Set_AREMA_2020_Combs(S1(nIndex), "")

        nIndex = AREMA_GROUP_VII
        ' Set_ASCE7_22_FACTOREDCOMBS runs twice. Here it gets "", False and -1.0; for
        ' AREMA_GROUP_VIII it gets a label, False and 1.0, where the existing note ties the 1.0 to
        ' groundwater. Set_ASCE7_22_SLSCOMBS below takes True and -1.0.
        Set_ASCE7_22_FACTOREDCOMBS(S1(nIndex), "", False, -1.0)

        nIndex = AREMA_GROUP_VIII
        Set_ASCE7_22_FACTOREDCOMBS(S1(nIndex), "ASCE 7-22 (Groundwater)", False, 1.0) 'GW counts

        nIndex = AREMA_GROUP_IX
        Set_ASCE7_22_SLSCOMBS(S1(nIndex), "", True, -1.0)

        nIndex = ASCE7_22_2A
        ' AREMA 2020 has two setters: the factored one fills AREMA_GROUP_VI and the ASD one fills
        ' this slot, each passed "".
        Set_AREMA_2020_Combs_ASD(S1(nIndex), "")


        nIndex = ASCE7_22_3A
        Set_AASHTO_LRFD9_WITH_WIND_SEPARATE(S1(nIndex), "", True)


        nIndex = ASCE7_22_4A
        ' The two HK2020 setters take only the slot, with GFM filling ASCE7_22_4A and PFM filling
        ' ASCE7_22_5A.
        Set_Default_HK2020_GFM_Combs(S1(nIndex))

        nIndex = ASCE7_22_5A
        Set_Default_HK2020_PFM_Combs(S1(nIndex))


        nIndex = ASCE7_22_4A_FLOOD
        ' Set_AS_Standard is called with 1 for ASCE7_22_4A_FLOOD and with 0 for ASCE7_22_5A_FLOOD;
        ' that argument is the only difference between the two calls.
        Set_AS_Standard(S1(nIndex), 1)

        nIndex = ASCE7_22_5A_FLOOD
        Set_AS_Standard(S1(nIndex), 0)

        nIndex = ASCE7_22_6_EQ
        ' The two CALTRANS 2019 setters, the separate-wind one and the abutments one, both take
        ' the slot, "" and True.
        Set_CALTRANS_2019_SEPARATE_WIND(S1(nIndex), "", True)

        nIndex = ASCE7_22_7_EQ
        ' ASCE7_22_7_EQ is also the value of FactorsCode, so this call fills the top slot of the
        ' array. Any setter added after it needs an index at or below that bound, or FactorsCode
        ' must be moved to match.
        Set_CALTRANS_2019_ABUTMENTS(S1(nIndex), "", True)

    End Sub

End Module
