' Builds default soil design codes and cases, applies a single factor to a case's load, water and
' drive factors, sets reinforcement factors, draws a table of the selected codes and turns codes
' into delimited text. The three Reset_SoilCode overloads do the same work on an array, a single
' object or a list: ResetCases(0), then the defaults on case S(0), then
' RedimPileResistanceCases(2, 3), then an empty ConsequenceFactors list. The overloads do not
' write exactly the same members, so members one of them skips keep whatever ResetCases leaves.
' SoilCodesToString writes fields in a fixed order, with blocks gated by a version number, so any
' reader must use the same order and version. Option Strict Off allows the Double values below to
' be stored straight into a String table.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic

Partial Module MOD_SoilCodes

#Region "Cases and Methods"

    ''' <summary>
    ''' ReDim S1(0) drops whatever array the caller held and leaves exactly one slot. S1 is ByRef,
    ''' so the caller's variable now points to this new one-element array.
    ''' </summary>
    Public Sub Reset_SoilCode(ByRef S1() As General_SoilCode)
        'resets everything in case no soil code is defined
        ReDim S1(0)
        S1(0) = New General_SoilCode
        ' The writes to S(0) below rely on this call leaving a case at index 0, so it must run
        ' before them.
        S1(0).ResetCases(0)
        S1(0).Name = "Default"

        S1(0).S(0).Name = "Service Factors"
        S1(0).S(0).F_C = 1.0#
        S1(0).S(0).F_Fr = 1.0#
        S1(0).S(0).F_Su = 1.0#
        S1(0).S(0).F_EQ = 1.0#
        S1(0).S(0).F_LP = 1.0#
        S1(0).S(0).F_LV = 1.0#

        S1(0).S(0).F_ANCH_P = 1.0#
        S1(0).S(0).F_ANCH_T = 1.0#

        S1(0).S(0).F_gDSTAB = 1.0#
        S1(0).S(0).F_gSTAB = 1.0#
        S1(0).S(0).F_RES = 1.0#
        S1(0).S(0).F_WaterDR = 1.0#
        S1(0).S(0).F_WaterRES = 1.0#
        S1(0).S(0).F_HYDgDST = 1.0#
        S1(0).S(0).F_HYDgSTAB = 1.0#

        S1(0).S(0).F_DriveEarth = 1.0#
        S1(0).S(0).UseGlobalMultiplierInParatie = False
        S1(0).S(0).F_LPfavor = 1.0#
        S1(0).S(0).F_LVfavor = 1.0#
        S1(0).S(0).F_Wall = 1.0#
        S1(0).S(0).UseWallFS = False
        ' AllowFSgeoUSER is the only flag the defaults set to True. Every other flag is False and
        ' every factor is 1.0, so a default case scales nothing.
        S1(0).S(0).AllowFSgeoUSER = True
        S1(0).S(0).IsService = False
        S1(0).S(0).F_Qskin = 1.0#
        S1(0).S(0).F_QskinNails = 1.0#
        S1(0).S(0).F_Slope = 1.0#
        S1(0).S(0).F_Bearing = 1.0#
        S1(0).S(0).F_BearingMSE = 1.0#
        S1(0).S(0).F_Sliding = 1.0#
        S1(0).S(0).F_CnailM = 1.0#
        S1(0).S(0).F_FrNailM = 1.0#
        S1(0).S(0).F_SuNailM = 1.0#
        S1(0).S(0).F_PL = 1.0#
        S1(0).S(0).F_EksB = 1.0#
        S1(0).S(0).F_QskinNailsTests = 1.0#
        S1(0).S(0).UseFS_STR_Nails = False
        S1(0).S(0).FS_STR_NAILS = 1.0#
        S1(0).S(0).UseCustomFS_DriveActive = False : S1(0).S(0).FS_DriveActive = 1.0#
        S1(0).S(0).UseCustomFS_DriveAtRest = False : S1(0).S(0).FS_DriveAtRest = 1.0#

        S1(0).S(0).HasFSslopeRequirements = False

        S1(0).S(0).UseSoilReinf_FS = False
        S1(0).S(0).FS_SteelStrip_Static = 1.0#
        S1(0).S(0).FS_SteelStrip_Eq = 1.0#
        S1(0).S(0).FS_SteelGrid_Static = 1.0#
        S1(0).S(0).FS_SteelGrid_Eq = 1.0#
        S1(0).S(0).FS_Geosynthetics_Static = 1.0#
        S1(0).S(0).FS_Geosynthetics_Eq = 1.0#

        S1(0).S(0).UseSoilReinf_FS_GEO = False
        S1(0).S(0).FS_SoilReinforcementGeo = 1.0#
        S1(0).S(0).FS_SoilReinforcementGeo_EQ = 1.0#

        ' The pile resistance cases are sized on the code object itself, not on case S(0).
        S1(0).RedimPileResistanceCases(2, 3)
        S1(0).S(0).DivideRatEnd = False
        S1(0).S(0).FS_STR_SoilNailFacing = 1.0#
        S1(0).S(0).FS_STR_SoilNailFacingPermanent = 1.0#
        S1(0).S(0).UseFS_STR_SoinNailFacing = False

        S1(0).S(0).UseCustomGravityWallFactors = False
        S1(0).S(0).F_gWall_Bearing = 1.0#
        S1(0).S(0).F_gWall_Sliding = 1.0#
        S1(0).S(0).F_gBackFill_Bearing = 1.0#
        S1(0).S(0).F_gBackFill_Sliding = 1.0#

        ' A fresh empty list means no consequence factors carry over from a previous code.
        S1(0).ConsequenceFactors = New List(Of MOD_SoilCodes.ConsequenceFactor)

    End Sub

    ''' <summary>
    ''' When S1 already exists the same instance is reset in place, so other references to it see
    ''' the defaults. Unlike the array and list overloads, F_BearingMSE, UseFS_STR_Nails and
    ''' FS_STR_NAILS are not written here. The tieback slope factor and AS 1170 settings are written
    ''' here but not in the array overload.
    ''' </summary>
    Public Sub Reset_SoilCode(ByRef S1 As General_SoilCode)
        'resets everything in case no soil code is defined

        If S1 Is Nothing Then S1 = New General_SoilCode
        S1.ResetCases(0)
        S1.Name = "Default"

        S1.S(0).Name = "Service Factors"
        S1.S(0).F_C = 1.0#
        S1.S(0).F_Fr = 1.0#
        S1.S(0).F_Su = 1.0#
        S1.S(0).F_EQ = 1.0#
        S1.S(0).F_LP = 1.0#
        S1.S(0).F_LV = 1.0#

        S1.S(0).F_ANCH_P = 1.0#
        S1.S(0).F_ANCH_T = 1.0#

        S1.S(0).F_gDSTAB = 1.0#
        S1.S(0).F_gSTAB = 1.0#
        S1.S(0).F_RES = 1.0#
        S1.S(0).F_WaterDR = 1.0#
        S1.S(0).F_WaterRES = 1.0#
        S1.S(0).F_HYDgDST = 1.0#
        S1.S(0).F_HYDgSTAB = 1.0#

        S1.S(0).F_DriveEarth = 1.0#
        S1.S(0).UseGlobalMultiplierInParatie = False
        S1.S(0).F_LPfavor = 1.0#
        S1.S(0).F_LVfavor = 1.0#
        S1.S(0).F_Wall = 1.0#
        S1.S(0).UseWallFS = False
        S1.S(0).AllowFSgeoUSER = True
        S1.S(0).IsService = False
        S1.S(0).F_CnailM = 1.0#
        S1.S(0).F_FrNailM = 1.0#
        S1.S(0).F_SuNailM = 1.0#
        S1.S(0).F_PL = 1.0#
        S1.S(0).F_EksB = 1.0#
        S1.S(0).F_Qskin = 1.0#
        S1.S(0).F_QskinNails = 1.0#
        S1.S(0).F_Slope = 1.0#
        S1.S(0).F_Bearing = 1.0#
        S1.S(0).F_Sliding = 1.0#
        S1.S(0).F_QskinNailsTests = 1.0#

        S1.S(0).UseCustomFS_DriveActive = False : S1.S(0).FS_DriveActive = 1.0#
        S1.S(0).UseCustomFS_DriveAtRest = False : S1.S(0).FS_DriveAtRest = 1.0#

        S1.S(0).HasFSslopeRequirements = False

        S1.S(0).DivideRatEnd = False
        S1.S(0).FS_STR_SoilNailFacing = 1.0#
        S1.S(0).FS_STR_SoilNailFacingPermanent = 1.0#
        S1.S(0).UseFS_STR_SoinNailFacing = False

        S1.S(0).UseSoilReinf_FS = False
        S1.S(0).FS_SteelStrip_Static = 1.0#
        S1.S(0).FS_SteelStrip_Eq = 1.0#
        S1.S(0).FS_SteelGrid_Static = 1.0#
        S1.S(0).FS_SteelGrid_Eq = 1.0#
        S1.S(0).FS_Geosynthetics_Static = 1.0#
        S1.S(0).FS_Geosynthetics_Eq = 1.0#

        S1.S(0).UseSoilReinf_FS_GEO = False
        S1.S(0).FS_SoilReinforcementGeo = 1.0#
        S1.S(0).FS_SoilReinforcementGeo_EQ = 1.0#

        S1.RedimPileResistanceCases(2, 3)

        S1.S(0).UseCustomGravityWallFactors = False
        S1.S(0).F_gWall_Bearing = 1.0#
        S1.S(0).F_gWall_Sliding = 1.0#
        S1.S(0).F_gBackFill_Bearing = 1.0#
        S1.S(0).F_gBackFill_Sliding = 1.0#

        S1.S(0).UseSlopeFactorForTiebackShear = False
        S1.S(0).SlopeFactorForTiebackShear = 1.0#

        S1.ConsequenceFactors = New List(Of ConsequenceFactor)

        ' The flag is cleared after the call, so any value the call gives HasAS1170Factors is
        ' overridden to False.
        S1.S(0).Set_AS_1170_DistributedAndConcentratedFactors(-1)
        S1.S(0).HasAS1170Factors = False

    End Sub

    ''' <summary>
    ''' The caller's list instance is emptied and refilled in place. Calling Clear on Nothing throws
    ''' a NullReferenceException, so the list must already exist.
    ''' </summary>
    Public Sub Reset_SoilCode(ByRef S1 As List(Of General_SoilCode))
        'resets everything in case no soil code is defined

        S1.Clear()
        S1.Add(New General_SoilCode)
        S1(0).ResetCases(0)
        S1(0).Name = "Default"

        S1(0).S(0).Name = "Service Factors"
        S1(0).S(0).F_C = 1.0#
        S1(0).S(0).F_Fr = 1.0#
        S1(0).S(0).F_Su = 1.0#
        S1(0).S(0).F_EQ = 1.0#
        S1(0).S(0).F_LP = 1.0#
        S1(0).S(0).F_LV = 1.0#

        S1(0).S(0).F_ANCH_P = 1.0#
        S1(0).S(0).F_ANCH_T = 1.0#

        S1(0).S(0).F_gDSTAB = 1.0#
        S1(0).S(0).F_gSTAB = 1.0#
        S1(0).S(0).F_RES = 1.0#
        S1(0).S(0).F_WaterDR = 1.0#
        S1(0).S(0).F_WaterRES = 1.0#
        S1(0).S(0).F_HYDgDST = 1.0#
        S1(0).S(0).F_HYDgSTAB = 1.0#

        S1(0).S(0).F_DriveEarth = 1.0#
        S1(0).S(0).UseGlobalMultiplierInParatie = False
        S1(0).S(0).F_LPfavor = 1.0#
        S1(0).S(0).F_LVfavor = 1.0#
        S1(0).S(0).F_Wall = 1.0#
        S1(0).S(0).UseWallFS = False
        S1(0).S(0).AllowFSgeoUSER = True
        S1(0).S(0).IsService = False
        S1(0).S(0).F_Qskin = 1.0#
        S1(0).S(0).F_QskinNails = 1.0#
        S1(0).S(0).F_Slope = 1.0#
        S1(0).S(0).F_Bearing = 1.0#
        S1(0).S(0).F_BearingMSE = 1.0#
        S1(0).S(0).F_Sliding = 1.0#
        S1(0).S(0).F_CnailM = 1.0#
        S1(0).S(0).F_FrNailM = 1.0#
        S1(0).S(0).F_SuNailM = 1.0#
        S1(0).S(0).F_PL = 1.0#
        S1(0).S(0).F_EksB = 1.0#
        S1(0).S(0).F_QskinNailsTests = 1.0#
        S1(0).S(0).UseFS_STR_Nails = False
        S1(0).S(0).FS_STR_NAILS = 1.0#
        S1(0).S(0).UseCustomFS_DriveActive = False : S1(0).S(0).FS_DriveActive = 1.0#
        S1(0).S(0).UseCustomFS_DriveAtRest = False : S1(0).S(0).FS_DriveAtRest = 1.0#

        S1(0).S(0).HasFSslopeRequirements = False

        S1(0).S(0).UseSoilReinf_FS = False
        S1(0).S(0).FS_SteelStrip_Static = 1.0#
        S1(0).S(0).FS_SteelStrip_Eq = 1.0#
        S1(0).S(0).FS_SteelGrid_Static = 1.0#
        S1(0).S(0).FS_SteelGrid_Eq = 1.0#
        S1(0).S(0).FS_Geosynthetics_Static = 1.0#
        S1(0).S(0).FS_Geosynthetics_Eq = 1.0#

        S1(0).S(0).UseSoilReinf_FS_GEO = False
        S1(0).S(0).FS_SoilReinforcementGeo = 1.0#
        S1(0).S(0).FS_SoilReinforcementGeo_EQ = 1.0#

        S1(0).RedimPileResistanceCases(2, 3)
        S1(0).S(0).DivideRatEnd = False
        S1(0).S(0).FS_STR_SoilNailFacing = 1.0#
        S1(0).S(0).FS_STR_SoilNailFacingPermanent = 1.0#
        S1(0).S(0).UseFS_STR_SoinNailFacing = False

        S1(0).S(0).UseCustomGravityWallFactors = False
        S1(0).S(0).F_gWall_Bearing = 1.0#
        S1(0).S(0).F_gWall_Sliding = 1.0#
        S1(0).S(0).F_gBackFill_Bearing = 1.0#
        S1(0).S(0).F_gBackFill_Sliding = 1.0#

        S1(0).ConsequenceFactors = New List(Of MOD_SoilCodes.ConsequenceFactor)

        S1(0).S(0).Set_AS_1170_DistributedAndConcentratedFactors(-1)
        S1(0).S(0).HasAS1170Factors = False

    End Sub


    ''' <summary>
    ''' Copies FS into six factors: F_LP, F_LV, F_WaterDR, F_DriveEarth, F_LPfavor and F_LVfavor.
    ''' Every other factor is set to 1.0. For example, FS = 1.3 gives those six the value 1.3, while
    ''' F_C, F_Fr and F_Su stay 1.0. The name is "Service Factors" whatever FS is. Because S is
    ''' ByRef, the changes reach the caller even if SoilCodeCase is a value type. This routine also
    ''' clears UseOnlyInSlope, which the Reset_SoilCode overloads do not touch.
    ''' </summary>
    Public Sub Set_SoilCodeCase(ByRef S As SoilCodeCase, ByRef FS As Double, ByRef StandardizeParatieB As Boolean)

        S.Name = "Service Factors"
        S.F_C = 1.0#
        S.F_Fr = 1.0#
        S.F_Su = 1.0#
        S.F_EQ = 1.0#
        S.F_LP = FS
        S.F_LV = FS

        S.F_ANCH_P = 1.0#
        S.F_ANCH_T = 1.0#

        S.F_gDSTAB = 1.0#
        S.F_gSTAB = 1.0#
        S.F_RES = 1.0#
        S.F_WaterDR = FS
        S.F_WaterRES = 1.0#
        S.F_HYDgDST = 1.0#
        S.F_HYDgSTAB = 1.0#

        S.F_DriveEarth = FS
        S.UseGlobalMultiplierInParatie = StandardizeParatieB
        S.F_LPfavor = FS
        S.F_LVfavor = FS
        S.F_Wall = 1.0#
        S.UseWallFS = False
        S.AllowFSgeoUSER = True
        S.IsService = False
        S.F_Qskin = 1.0#
        S.F_QskinNails = 1.0#
        S.F_Slope = 1.0#
        S.F_Bearing = 1.0#
        S.F_Sliding = 1.0#
        S.F_QskinNailsTests = 1.0#
        S.F_CnailM = 1.0#
        S.F_FrNailM = 1.0#
        S.F_SuNailM = 1.0#
        S.F_PL = 1.0#
        S.F_EksB = 1.0#
        S.UseFS_STR_Nails = False
        S.FS_STR_NAILS = 1.0#
        S.UseOnlyInSlope = False
        S.UseCustomFS_DriveActive = False : S.FS_DriveActive = 1.0#
        S.UseCustomFS_DriveAtRest = False : S.FS_DriveAtRest = 1.0#

        S.HasFSslopeRequirements = False

        S.DivideRatEnd = False
        S.FS_STR_SoilNailFacing = 1.0#
        S.FS_STR_SoilNailFacingPermanent = 1.0#
        S.UseFS_STR_SoinNailFacing = False

        S.F_BearingMSE = 1.0#

        S.UseSoilReinf_FS = False
        S.FS_SteelStrip_Static = 1.0#
        S.FS_SteelStrip_Eq = 1.0#
        S.FS_SteelGrid_Static = 1.0#
        S.FS_SteelGrid_Eq = 1.0#
        S.FS_Geosynthetics_Static = 1.0#
        S.FS_Geosynthetics_Eq = 1.0#

        S.UseSoilReinf_FS_GEO = False
        S.FS_SoilReinforcementGeo = 1.0#
        S.FS_SoilReinforcementGeo_EQ = 1.0#

        S.UseCustomGravityWallFactors = False
        S.F_gWall_Bearing = 1.0#
        S.F_gWall_Sliding = 1.0#
        S.F_gBackFill_Bearing = 1.0#
        S.F_gBackFill_Sliding = 1.0#

        S.UseSlopeFactorForTiebackShear = False
        S.SlopeFactorForTiebackShear = 1.0#

        S.Set_AS_1170_DistributedAndConcentratedFactors(-1)
        S.HasAS1170Factors = False

    End Sub

    ''' <summary>
    ''' One argument drives both UseSoilReinf_FS and UseSoilReinf_FS_GEO. True loads the fixed table
    ''' of strip, grid, geosynthetic and geo factors. False puts all nine factors back to 1.0.
    ''' Earlier values are always overwritten either way.
    ''' </summary>
    Public Sub Set_MSE_DefaultParameters(ByRef s As MOD_SoilCodes.SoilCodeCase, Optional UseSoilReinfFS As Boolean = False)

        s.UseSoilReinf_FS = UseSoilReinfFS
        If s.UseSoilReinf_FS Then
            s.FS_SteelStrip_Static = 0.75
            s.FS_SteelStrip_Eq = 1.0
            s.FS_SteelGrid_Static = 0.65
            s.FS_SteelGrid_Eq = 0.85
            s.FS_Geosynthetics_Static = 0.9
            s.FS_Geosynthetics_Eq = 1.2

            s.UseSoilReinf_FS_GEO = True
            s.FS_SoilReinforcementGeo = 1.2
            s.FS_SoilReinforcementGeo_EQ = 1.0
        Else
            s.FS_SteelStrip_Static = 1.0
            s.FS_SteelStrip_Eq = 1.0
            s.FS_SteelGrid_Static = 1.0
            s.FS_SteelGrid_Eq = 1.0
            s.FS_Geosynthetics_Static = 1.0
            s.FS_Geosynthetics_Eq = 1.0

            s.UseSoilReinf_FS_GEO = False
            s.FS_SoilReinforcementGeo = 1.0
            s.FS_SoilReinforcementGeo_EQ = 1.0
        End If


    End Sub


    ''' <summary>
    ''' MyStr is indexed (column, row): twelve columns (0 to 11), two header rows (0 and 1), then
    ''' one row per selected code. Only the first case S(0) of each code is shown.
    ''' </summary>
    Public Sub Draw_UserDesignCodesG(ByRef g As Graphics, ByRef ST As Stage, ByRef U As List(Of MOD_SoilCodes.General_SoilCode), MyFsize As Integer, Xo As Integer, Yo As Integer, ByRef MyPGwidth As Integer, MyFontTitle As Font, MyFontCells As Font)

        If ST.UseMultipleCodes = False Then Exit Sub

        ' ST.Mult_Codes is read with the same index as U, so it needs at least U.Count entries.
        Dim i2 As Integer = U.Count - 1
        Dim Fn3 As Integer = -1
        Dim i, j As Integer
        Dim MyStr(11, 1) As String


        MyStr(0, 0) = "Comb."
        MyStr(1, 0) = "  Design Code  "
        MyStr(2, 0) = "  Design Case  "
        MyStr(3, 0) = "FS"
        MyStr(4, 0) = "FS"
        MyStr(5, 0) = "FS"
        MyStr(6, 0) = "FS EQ"
        MyStr(7, 0) = "x Loads"
        MyStr(8, 0) = "x Loads"
        MyStr(9, 0) = "FS"
        ' AASHTO_2010_ServiceIII and AASHTO_2010_ServiceIV serve as column indices here, so their
        ' values must lie within 0 to 11.
        MyStr(AASHTO_2010_ServiceIII, 0) = "FS Anch"
        MyStr(AASHTO_2010_ServiceIV, 0) = "FS Anch"

        MyStr(0, 1) = "Number"
        MyStr(1, 1) = " - "
        MyStr(2, 1) = " - "
        MyStr(3, 1) = "tanFR"
        MyStr(4, 1) = "c'"
        MyStr(5, 1) = "Su"
        MyStr(6, 1) = " - "
        MyStr(7, 1) = "Perm."
        MyStr(8, 1) = "Temp."
        MyStr(9, 1) = "Wall"
        MyStr(AASHTO_2010_ServiceIII, 1) = "Perm."
        MyStr(AASHTO_2010_ServiceIV, 1) = "Temp."

        For i = 0 To i2

            If ST.Mult_Codes(i) Then

                Fn3 = Fn3 + 1
                ' ReDim Preserve can only grow the last dimension, which is why rows are the
                ' second index. Example: if codes 0 and 2 are selected, Fn3 becomes 0 then 1,
                ' filling rows 2 and 3. Their column 0 holds "0" and "2", the code's position in
                ' U, not a running count.
                ReDim Preserve MyStr(11, Fn3 + 2)
                MyStr(0, Fn3 + 2) = CStr(i)
                MyStr(1, Fn3 + 2) = U(i).Name
                MyStr(2, Fn3 + 2) = U(i).S(0).Name
                ' With Option Strict Off, these Doubles are converted to strings using the current
                ' culture's number format.
                MyStr(3, Fn3 + 2) = U(i).S(0).F_Fr
                MyStr(4, Fn3 + 2) = U(i).S(0).F_C
                MyStr(5, Fn3 + 2) = U(i).S(0).F_Su
                MyStr(6, Fn3 + 2) = U(i).S(0).F_EQ
                MyStr(7, Fn3 + 2) = U(i).S(0).F_LP
                MyStr(8, Fn3 + 2) = U(i).S(0).F_LV
                MyStr(9, Fn3 + 2) = U(i).S(0).F_Wall
                MyStr(AASHTO_2010_ServiceIII, Fn3 + 2) = U(i).S(0).F_ANCH_P
                MyStr(AASHTO_2010_ServiceIV, Fn3 + 2) = U(i).S(0).F_ANCH_T

            End If

        Next i

        Try

            ' Fn3 is the last data row index, and it stays -1 when no code is selected. Any
            ' exception from drawing is caught and ignored, so the page goes on without this
            ' table.
            Call DrawTableGR(g, True, 0, Fn3, 1, Xo, Yo, MyStr, True, "Multiple/Strength Design Codes", MyFsize, MyPGwidth, MyFontTitle, MyFontCells, False)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Output layout: the first line holds the highest code index. Each code then writes its name
    ''' and its highest case index. Each case then writes its fields in the fixed order below, with
    ''' newlines inside the case where shown. Booleans appear as "True" or "False". Numbers use the
    ''' current culture's format.
    ''' </summary>
    Function SoilCodesToString(ByRef U As List(Of MOD_SoilCodes.General_SoilCode), DIVS As String, ByRef MyVER As Double) As String

        ' Concatenating onto Nothing with & treats it as an empty string, so the first append
        ' needs no special case.
        Dim myS As String = Nothing
        Dim i, j, max_j, max_i As Integer


        max_i = U.Count - 1
        ' The count is written as the highest index, so an empty list writes "-1" and a single
        ' code writes "0".
        myS = myS & CStr(max_i) & vbNewLine
        For i = 0 To max_i

            max_j = U(i).S.Count - 1
            myS = myS & U(i).Name & DIVS & CStr(max_j) & vbNewLine

            For j = 0 To max_j

                myS = myS & U(i).S(j).Name & DIVS & U(i).S(j).F_ANCH_P & DIVS & U(i).S(j).F_ANCH_T & DIVS & U(i).S(j).F_C & DIVS
                myS = myS & U(i).S(j).F_EQ & DIVS & U(i).S(j).F_Fr & DIVS & U(i).S(j).F_LP & DIVS & U(i).S(j).F_LV & DIVS

                ' Below 8.0785 the first case line has ten fields, ending with F_Wall. From 8.0785
                ' on it has thirteen, with F_gDSTAB, F_gSTAB and F_RES inserted before F_Wall. For
                ' example, at version 8.1 each case produces just this one thirteen-field line,
                ' since 8.1 is below 8.103.
                If MyVER < 8.0785 Then
                    myS = myS & U(i).S(j).F_Su & DIVS & U(i).S(j).F_Wall & vbNewLine
                Else

                    myS = myS & U(i).S(j).F_Su & DIVS & U(i).S(j).F_gDSTAB & DIVS & U(i).S(j).F_gSTAB & DIVS & U(i).S(j).F_RES & DIVS & U(i).S(j).F_Wall & vbNewLine

                End If

                ' Versions are compared as Doubles, so 8.12 counts as later than 8.116. The checks
                ' are cumulative, so a given version writes every block whose threshold it
                ' reaches.
                If MyVER >= 8.103 Then
                    myS = myS & U(i).S(j).F_DriveEarth & DIVS & U(i).S(j).F_HYDgDST & DIVS & U(i).S(j).F_HYDgSTAB & DIVS & U(i).S(j).F_WaterDR & DIVS & U(i).S(j).F_WaterRES & vbNewLine
                End If

                If MyVER >= 8.108 Then
                    myS = myS & U(i).S(j).F_LPfavor & DIVS & U(i).S(j).F_LVfavor & vbNewLine
                End If
                If MyVER >= 8.116 Then
                    myS = myS & U(i).S(j).UseWallFS & vbNewLine
                End If
                If MyVER >= 8.12 Then
                    myS = myS & U(i).S(j).AllowFSgeoUSER & vbNewLine
                End If
                If MyVER >= 8.125 Then
                    myS = myS & U(i).S(j).IsService & vbNewLine
                End If

                If MyVER >= 8.134 Then
                    myS = myS & U(i).S(j).F_Qskin & vbNewLine
                End If

                If MyVER >= 8.15 Then
                    myS = myS & U(i).S(j).F_Bearing & DIVS & U(i).S(j).F_Sliding & DIVS & U(i).S(j).F_Slope & vbNewLine
                End If

                If MyVER >= 8.18 Then
                    myS = myS & U(i).S(j).F_QskinNails & vbNewLine
                End If


                If MyVER >= 8.182 Then
                    myS = myS & U(i).S(j).F_PL & DIVS & U(i).S(j).F_EksB & DIVS & U(i).S(j).F_FrNailM & DIVS
                    myS = myS & U(i).S(j).F_CnailM & DIVS & U(i).S(j).F_SuNailM & vbNewLine
                End If

                If MyVER >= 8.189 Then
                    myS = myS & U(i).S(j).UseFS_STR_Nails & DIVS & U(i).S(j).FS_STR_NAILS & vbNewLine
                End If

                If MyVER >= 8.19 Then
                    myS = myS & U(i).S(j).UseCustomFS_DriveActive & DIVS & U(i).S(j).UseCustomFS_DriveAtRest & DIVS & U(i).S(j).FS_DriveActive & DIVS & U(i).S(j).FS_DriveAtRest & vbNewLine
                End If

                If MyVER >= 9.042 Then
                    myS = myS & U(i).S(j).DivideRatEnd & DIVS & U(i).S(j).UseFS_STR_SoinNailFacing & DIVS & U(i).S(j).FS_STR_SoilNailFacing & DIVS & U(i).S(j).FS_STR_SoilNailFacingPermanent & DIVS
                    myS = myS & U(i).S(j).UseSoilReinf_FS & DIVS & U(i).S(j).FS_SteelStrip_Static & DIVS & U(i).S(j).FS_SteelStrip_Eq & DIVS & U(i).S(j).FS_SteelGrid_Static & DIVS & U(i).S(j).FS_SteelGrid_Eq & DIVS & U(i).S(j).FS_Geosynthetics_Static & DIVS & U(i).S(j).FS_Geosynthetics_Eq & vbNewLine
                End If

                ' This block ends with DIVS, not a newline. Any version at 12.6 or above also
                ' passes the 9.044 check below, so DoNotUseNetWaterMethod and
                ' UseGlobalMultiplierInParatie share one line. Between 9.044 and 12.6, only
                ' UseGlobalMultiplierInParatie is on that line.
                If MyVER >= 12.6 Then
                    myS = myS & U(i).S(j).DoNotUseNetWaterMethod & DIVS
                End If


                ' This check comes after the 12.6 block, so in the text
                ' UseGlobalMultiplierInParatie follows DoNotUseNetWaterMethod even though its
                ' threshold is lower.
                If MyVER >= 9.044 Then
                    myS = myS & U(i).S(j).UseGlobalMultiplierInParatie & vbNewLine
                End If


            Next j

        Next i

        Return myS

    End Function

#End Region

End Module
