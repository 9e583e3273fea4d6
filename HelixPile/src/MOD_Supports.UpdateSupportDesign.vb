' Sizes each support's per-stage result storage and then, for one construction stage, resets and
' recomputes the design results of every support in a list. REDIM_Support_Parameters grows or
' trims the per-stage arrays and the soil reinforcement stage list to upper bound N, so a stage
' index used later must not exceed it. Update_SupportDesign first obtains load and resistance
' factors from SetDesignFactorsForSupport. It then clears the stage's report rows and result
' fields on each support and hands active supports to type-specific checks on Support_New, the
' wale support objects, the pile calculator or the support's own reinforcement routine. Inactive
' supports get their capacities, stress check, moments and Rnormal for the stage set to zero.
Option Explicit On
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MODsoils
Imports System.Math
Imports System.Security.Cryptography
Imports Clipper2Lib
Imports MathNet.Numerics

Partial Module MOD_Supports

    ''' <summary>
    ''' Resizes each per-stage array of MySP to upper bound N, so each holds N + 1 stages. ReDim
    ''' Preserve keeps the values already stored up to the smaller of the old and new bounds, and
    ''' new slots start at the type default.
    ''' </summary>
    Public Sub REDIM_Support_Parameters(ByVal N As Integer, ByRef MySP As Support)

        ReDim Preserve MySP.IsActive(N)
        ReDim Preserve MySP.Prestress(N)
        ReDim Preserve MySP.IsFixedatEnd(N)
        ReDim Preserve MySP.IsFixedatWall(N)
        ReDim Preserve MySP.IsPrestressed(N)
        ReDim Preserve MySP.wL(N)
        ReDim Preserve MySP.ThermalE(N)
        ReDim Preserve MySP.Temperature(N)
        ReDim Preserve MySP.PaccidentH(N)
        ReDim Preserve MySP.PaccidentY(N)
        ReDim Preserve MySP.TreatSlabAsPlug(N)
        ReDim Preserve MySP.AutoLength(N)
        ReDim Preserve MySP.Fx(N)
        ReDim Preserve MySP.FxBasic(N)
        ReDim Preserve MySP.RmaxDYNAMIC(N)
        ReDim Preserve MySP.RminDYNAMIC(N)
        ReDim Preserve MySP.FxST(N)
        ReDim Preserve MySP.FxEND(N)
        ReDim Preserve MySP.M(N)
        ReDim Preserve MySP.Flat(N)

        ReDim Preserve MySP.Pall(N)
        ReDim Preserve MySP.Pthermal(N)
        ReDim Preserve MySP.PallGEO(N)
        ReDim Preserve MySP.PallSTR(N)
        ReDim Preserve MySP.Pult(N)
        ReDim Preserve MySP.PultGEO(N)
        ReDim Preserve MySP.PultSTR(N)
        ReDim Preserve MySP.ResultsExist(N)

        ReDim Preserve MySP.StressCheck(N)
        ReDim Preserve MySP.StressCheckGEO(N)
        ReDim Preserve MySP.StressCheckSTR(N)

        '' results -beam/relling!!
        ReDim Preserve MySP.MxALL(N)
        ReDim Preserve MySP.MxULT(N)
        ReDim Preserve MySP.MyALL(N)
        ReDim Preserve MySP.MyULT(N)
        ReDim Preserve MySP.FS_ULT(N)
        ReDim Preserve MySP.FS_GEO(N)
        ReDim Preserve MySP.ML(N)
        ReDim Preserve MySP.MR(N)
        ReDim Preserve MySP.MCFactored(N)
        ReDim Preserve MySP.MLfactored(N)
        ReDim Preserve MySP.MRfactored(N)

        ReDim Preserve MySP.MxULTtop(N)
        ReDim Preserve MySP.VL(N)
        ReDim Preserve MySP.VR(N)
        ReDim Preserve MySP.VLfactored(N)
        ReDim Preserve MySP.VRfactored(N)
        ReDim Preserve MySP.VultL(N)
        ReDim Preserve MySP.VultR(N)
        ReDim Preserve MySP.uBottom(N)


        ReDim Preserve MySP.CapGEOcalc(N)
        ReDim Preserve MySP.CapSTRcalc(N)

        ReDim Preserve MySP.Rnormal(N)
        ReDim Preserve MySP.MyXML(N)
        ' Unlike the arrays above, every report entry from 0 to N is replaced, so report content
        ' from earlier calls is discarded for all stages, not only for the added ones.
        For i = 0 To N
            MySP.MyXML(i) = New MyXML_Result
        Next


        ' Keeps the list at exactly N + 1 entries. For example, Count 3 with N = 5 adds entries at
        ' indices 3, 4 and 5, and Count 8 with N = 5 removes index 7 and then index 6.
        If MySP.SoilReinfStageParam.Count - 1 < N Then
            For i = MySP.SoilReinfStageParam.Count To N
                MySP.SoilReinfStageParam.Add(New SoilReinforcementStageParameters)
            Next
        ElseIf MySP.SoilReinfStageParam.Count - 1 > N Then
            ' Removing from the highest index downward keeps the indices still to be removed
            ' valid.
            For i = MySP.SoilReinfStageParam.Count - 1 To N + 1 Step -1
                MySP.SoilReinfStageParam.RemoveAt(i)
            Next
        End If

    End Sub
    '' OK
    Public Sub Update_SupportDesign(ByVal MyN As Integer, ByRef MySP As List(Of Support), ByRef MyW As WallInstance, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef P3 As Project3D_Deep)

        ' Works on stage MyN only and indexes each support's arrays at MyN, so they must already
        ' reach that stage, as REDIM_Support_Parameters arranges. With an empty list nothing is
        ' reset.
        If MySP.Count = 0 Then Exit Sub

        Dim N As Integer = MySP.Count - 1


        ' SetDesignFactorsForSupport overwrites all of these defaults except UseDA_FS_STR, which
        ' changes only when user-defined factors apply.
        Dim M_Anch As Double = 1.0#
        Dim M_AnchT As Double = 1.0#
        Dim M_AnchP As Double = 1.0#
        Dim Use_MfactorsB As Boolean = False


        ''Global
        Dim FS_LiveLoad As Double = 1.6
        Dim FS_DeadLoad As Double = 1.2
        Dim FS_GeoTB As Double = 1.0#
        Dim FS_ShaftHelical As Double = 1.0#

        ''EC7
        Dim FS_GeoBond As Double = 1.0# 'Qskin
        Dim FS_Bearing As Double = 1.0# 'qbase

        Dim MyDesignApproachFSTR As Double = 1.0#
        Dim UseDA_FS_STR = False

        ' The factors depend only on the section and stage, so they are resolved once and shared
        ' by every support in the loop.
        SetDesignFactorsForSupport(DS, MyN, tempUserCode, M_Anch, M_AnchT, M_AnchP, Use_MfactorsB, FS_LiveLoad, FS_DeadLoad, FS_GeoTB, FS_ShaftHelical, FS_GeoBond, FS_Bearing, MyDesignApproachFSTR, UseDA_FS_STR)


        For i = 0 To N
            ' The stage's report rows are emptied before any type-specific routine writes new
            ' ones.
            MySP(i).MyXML(MyN).MyRow.Clear()

            ' Supports created without these arrays get them here, sized to the same upper bound
            ' as IsActive, so MyN is in range wherever IsActive reaches it.
            If MySP(i).uBottom Is Nothing Then
                ReDim Preserve MySP(i).uBottom(MySP(i).IsActive.GetUpperBound(0))
            End If
            MySP(i).uBottom(MyN) = 0

            ' The -1 stays in place for types whose routines do not set the GEO or STR checks, and
            ' for inactive supports; StressCheck itself starts at 0.
            MySP(i).StressCheckGEO(MyN) = -1
            MySP(i).StressCheckSTR(MyN) = -1
            MySP(i).StressCheck(MyN) = 0
            If MySP(i).CapGEOcalc Is Nothing Then
                ReDim Preserve MySP(i).CapGEOcalc(MySP(i).IsActive.GetUpperBound(0))
            End If
            If MySP(i).CapSTRcalc Is Nothing Then
                ReDim Preserve MySP(i).CapSTRcalc(MySP(i).IsActive.GetUpperBound(0))
            End If

            MySP(i).CapGEOcalc(MyN) = " "
            MySP(i).CapSTRcalc(MyN) = " "


            If MySP(i).IsActive(MyN) = True Then

                ' The 1.6 start value is replaced right away; the anchor factor is 1 unless
                ' user-defined factors apply.
                Dim MnChor As Double = 1.6


                Dim ECHO As String = ""

                MnChor = 1.0#
                ECHO = ""

                ' With user-defined factors, temporary supports take M_AnchT and permanent ones
                ' take M_AnchP. The ECHO note records the choice and is passed to the tieback
                ' checks only.
                If Use_MfactorsB = True Then

                    If MySP(i).IsPermanent = False Then
                        MnChor = M_AnchT
                        ECHO = "* Support is temporary, code specified factor M_Anch = " & Round(MnChor, 3)
                    Else
                        MnChor = M_AnchP
                        ECHO = "* Support is permanent, code specified factor M_Anch = " & Round(MnChor, 3)
                    End If

                End If

                ' Types not listed below keep only the reset values written above.
                Select Case MySP(i).Type
                    Case tSupport.TIEBACK

                        Dim MyS As New Support_New
                        ' Tiebacks are the only case that uses the anchor factor, the bond, shaft
                        ' and bearing factors, and the wall selected by the support's WallIndex.
                        MyS.PerformTiebackChecks(MySP(i), i, MyN, DS, FS_GeoBond, tempUserCode, UseSlopeCodeB, MnChor, FS_ShaftHelical, FS_Bearing, DS.MyWall(MySP(i).WallIndex), MySoils, MyB, UseCustomLineMode, tempECHO, MySpaceS, ECHO, P3)

                    Case tSupport.STRUT
                        Dim MyS As New Support_New
                        ' Struts, and rakers below, receive only the design-approach structural
                        ' factor and its switch.
                        MyS.PerformStrutSTRchecks(MySP(i), MyN, i, DS, UseDA_FS_STR, MyDesignApproachFSTR, P3)


                    Case tSupport.RAKERS
                        Dim MyS As New Support_New
                        MyS.PerformRakerSTRchecks(MySP(i), MyN, i, DS, UseDA_FS_STR, MyDesignApproachFSTR, P3)


                    Case tSupport.SLAB
                        ''November 2025 - slab factoring!!
                        Dim MyIND As Integer = MySP(i).Index
                        MySP(i).ResultsExist(MyN) = True
                        MySP(i).uBottom(MyN) = 0
                        Dim MyFS_C As Double = 1

                        ' The structural factor is 1 by default, then the wall factor from staging
                        ' 0 when enabled, then the design-approach factor, which wins when
                        ' UseDA_FS_STR is set. For example, a wall factor of 1.5 with a
                        ' design-approach factor of 1.35 gives 1.35.
                        If DS.Staging(0).S(MyN).UseWallFS Then
                            MyFS_C = DS.Staging(0).S(MyN).FS_STR_Wall
                        End If
                        If UseDA_FS_STR = True Then
                            MyFS_C = MyDesignApproachFSTR
                        End If

                        MySP(i).FS_ULT(MyN) = MyFS_C

                        ''calculation for factored moment!
                        Dim hct = P3.Slabs(MyIND).Bf / DS.ProjectInfo.ConvLD  ''taken in [MOD_Supports.bas]

                        Dim UseFEMslabSupport As Boolean = False
                        ' The finite element route is taken only when the section uses it and the
                        ' support holds at least two result points for this stage (upper bound
                        ' above 0); otherwise the slab routine works from the slab list.
                        If DS.UseFE() Then
                            If MySP(i).FEMres IsNot Nothing Then
                                If MySP(i).FEMres(MyN).x.GetUpperBound(0) > 0 Then
                                    UseFEMslabSupport = True
                                End If
                            End If
                        End If

                        If UseFEMslabSupport = True Then
                            SlabSupportFactoredMomentsShearsFEM(MySP(i), MyN, P3.Slabs(MySP(i).Index), FS_LiveLoad, FS_DeadLoad, DS.ProjectInfo, P3.Concrete)
                        Else
                            SlabSupportFactoredMomentsShears(MySP(i), MyN, P3.Slabs(MySP(i).Index), FS_LiveLoad, FS_DeadLoad, DS.ProjectInfo, P3.Slabs, P3.Concrete)
                        End If

                        Dim SlabECHO As String
                        Dim SlabTempECHO As String

                        Dim MyS As New Support_New
                        ' Report generation runs after the factored moments and shears have been
                        ' stored on the support, and it writes into this stage's report entry.
                        MyS.GenerateFiles_SlabSupportOneStage(DS, i, P3.Concrete, P3.RebarSteel, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), SlabECHO, DSindex, SlabTempECHO, MyN, True, MyFS_C, MySP(i).MyXML(MyN), P3.Slabs, MySP(i))

                    Case tSupport.SLAB_DS
                        ' Slab DS supports, and pile cap supports below, get no capacity design
                        ' here; their results are flagged present with zero capacities, check and
                        ' moment.
                        MySP(i).ResultsExist(MyN) = 1

                        MySP(i).PultGEO(MyN) = 0
                        MySP(i).PallGEO(MyN) = 0

                        MySP(i).PallSTR(MyN) = 0
                        MySP(i).PultSTR(MyN) = 0

                        MySP(i).StressCheck(MyN) = 0
                        MySP(i).M(MyN) = 0

                    Case tSupport.PilecapSupport
                        MySP(i).ResultsExist(MyN) = 1

                        MySP(i).PultGEO(MyN) = 0
                        MySP(i).PallGEO(MyN) = 0

                        MySP(i).PallSTR(MyN) = 0
                        MySP(i).PultSTR(MyN) = 0

                        MySP(i).StressCheck(MyN) = 0
                        MySP(i).M(MyN) = 0

                    Case tSupport.WALES
                        MySP(i).ResultsExist(MyN) = True

                        MySP(i).PultGEO(MyN) = 0
                        MySP(i).PallGEO(MyN) = 0

                        MySP(i).PallSTR(MyN) = 0
                        MySP(i).PultSTR(MyN) = 0
                        MySP(i).StressCheck(MyN) = 0
                        ' Unlike the other types, the wale's STR check is set to 0 rather than
                        ' left at -1 before the wale routines run.
                        MySP(i).StressCheckSTR(MyN) = 0

                        MySP(i).M(MyN) = 0

                        '' prior February 2024
                        Dim QFS_STR As Double = 1.0 '' February 2024
                        ' Same factor precedence as for slabs.
                        If DS.Staging(0).S(MyN).UseWallFS Then
                            QFS_STR = DS.Staging(0).S(MyN).FS_STR_Wall
                        End If
                        If UseDA_FS_STR = True Then
                            QFS_STR = MyDesignApproachFSTR
                        End If

                        MySP(i).FS_ULT(MyN) = QFS_STR
                        ' Loads and moments are computed before capacity, which uses them and the
                        ' same factor.
                        WaleSupports(MySP(i).Index).CalculateSupportLoadsAndMoments(MySP(i), MyN, P3.WaleSections, QFS_STR, DS)
                        WaleSupports(MySP(i).Index).CalculateCapacity(MySP(i), P3.WaleSections, MyN, DSindex, i, SteelCodes(DS.MySupportSteelCodeALL), MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), P3.Concrete, P3.Steel, P3.RebarSteel, DS.ProjectInfo, DS, QFS_STR, P3.HydraulicWalers)


                    Case tSupport.PILE_INCLINED
                        ' The wall's DR_Side for this stage is passed with its sign reversed.
                        Dim DRind As Integer = -DS.Staging(MySP(i).WallIndex).S(MyN).DR_Side
                        Dim res As HelicalPileResults = SupportElementCalculator.PerformSupportPileAnalysisOneStage(DS, MySP(i), MySoils, MyN, DS.UseFE, P3, DRind)

                        ' A non-negative Fx takes the compression geotechnical capacities and a
                        ' negative Fx takes the tension ones; the structural values do not depend
                        ' on the sign.
                        If MySP(i).Fx(MyN) >= 0 Then
                            MySP(i).PallGEO(MyN) = res.PallGEO(MyN)
                            MySP(i).PultGEO(MyN) = res.PultGEO(MyN)
                        Else
                            MySP(i).PallGEO(MyN) = res.PallGEOtension(MyN)
                            MySP(i).PultGEO(MyN) = res.PultGEOtension(MyN)
                        End If

                        MySP(i).PultSTR(MyN) = res.PultSTR(MyN)
                        MySP(i).PallSTR(MyN) = res.PallSTR(MyN)
                        MySP(i).StressCheck(MyN) = res.StressCheck(MyN)
                        MySP(i).StressCheckGEO(MyN) = res.StressCheckGEO(MyN)
                        MySP(i).StressCheckSTR(MyN) = res.StressCheckSTR(MyN)
                        MySP(i).ResultsExist(MyN) = res.ResultsExist(MyN)
                        ' The allowable x moment is taken from the first p-y result point of the
                        ' stage.
                        MySP(i).MxALL(MyN) = res.StressPoints(MyN).PYpileRES(0).McapXX
                        MySP(i).MyALL(MyN) = res.MyALL(MyN)
                        ' The full stage results are also copied into the support's own pile
                        ' result store.
                        res.CopyStageResults(MySP(i).MyPileRes, MyN)


                    Case tSupport.TIEBACK_GEWI_DESIGN, tSupport.STRUT_GEWI_DESIGN, tSupport.RAKER_GEWI_DESIGN

                        ' Reinforcement types compute their capacities through the support itself,
                        ' writing into this stage's report entry, and are always flagged as having
                        ' results.
                        MySP(i).SetSoilReinforcementCapacities(MyN, DS, tempUserCode, P3, MyB, MySP(i).MyXML(MyN))
                        MySP(i).ResultsExist(MyN) = True

                End Select


            Else
                ' Inactive supports keep the -1 GEO and STR checks set above.
                MySP(i).Pall(MyN) = 0
                MySP(i).Pult(MyN) = 0

                MySP(i).PultGEO(MyN) = 0
                MySP(i).PallGEO(MyN) = 0

                MySP(i).PallSTR(MyN) = 0
                MySP(i).PultSTR(MyN) = 0

                MySP(i).StressCheck(MyN) = 0
                MySP(i).M(MyN) = 0

                ''beam  = rakers
                MySP(i).MxALL(MyN) = 0
                MySP(i).MxULT(MyN) = 0
                MySP(i).MyALL(MyN) = 0
                MySP(i).MyULT(MyN) = 0

                MySP(i).Rnormal(MyN) = 0
            End If

        Next


    End Sub

    ''' <summary>
    ''' Resolves the anchor, load and resistance factors for stage MyN and returns them through the
    ''' ByRef parameters. Defaults are set first, then the live and dead load factors come from the
    ''' section's concrete code. User-defined factors replace them when staging 0 at this stage uses
    ''' multiple codes or a soil code.
    ''' </summary>
    Public Sub SetDesignFactorsForSupport(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef M_Anch As Double, ByRef M_AnchT As Double, ByRef M_AnchP As Double, ByRef Use_MfactorsB As Boolean, ByRef FS_LiveLoad As Double, ByRef FS_DeadLoad As Double, ByRef FS_GeoTB As Double, ByRef FS_ShaftHelical As Double, ByRef FS_GeoBond As Double, ByRef FS_Bearing As Double, ByRef MyDesignApproachFSTR As Double, ByRef UseDA_FS_STR As Double)

        M_Anch = 1.0#
        M_AnchT = 1.0#
        M_AnchP = 1.0#
        Use_MfactorsB = False


        ''Global
        FS_LiveLoad = 1.6
        FS_DeadLoad = 1.2
        FS_GeoTB = 1.0#
        FS_ShaftHelical = 1.0#

        ''EC7
        FS_GeoBond = 1.0# 'Qskin
        FS_Bearing = 1.0# 'qbase

        FS_LiveLoad = MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).FS_Live
        FS_DeadLoad = MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).FS_Dead

        ' Stays 1 unless the user factors below supply a positive wall factor.
        MyDesignApproachFSTR = 1.0 ''  ec7 - others as well!!!

        '''''''''''''''
        ' USER DEFINED !!!
        If DS.Staging(0).S(MyN).UseMultipleCodes = True Or DS.Staging(0).S(MyN).SoilCode_Use = True Then

            ' Only the first case of the user code is read.
            M_AnchT = tempUserCode.S(0).F_ANCH_T
            M_AnchP = tempUserCode.S(0).F_ANCH_P
            FS_LiveLoad = tempUserCode.S(0).F_LV
            FS_DeadLoad = tempUserCode.S(0).F_LP
            Use_MfactorsB = True

            '#WALL FS#
            UseDA_FS_STR = tempUserCode.S(0).UseWallFS
            MyDesignApproachFSTR = tempUserCode.S(0).F_Wall
            FS_GeoBond = tempUserCode.S(0).F_Qskin

            ' A zero or negative wall factor falls back to 1, so it is not applied as a zero or
            ' negative multiplier.
            If MyDesignApproachFSTR <= 0 Then
                MyDesignApproachFSTR = 1.0#
            End If


        End If


        '' Download factors for bearing
        Try
            ' The soil code's pile combination index for the current case selects the base and
            ' compression shaft factors. When multiple codes are used, entry 0 of the user code's
            ' factors replaces them. Any exception in these lookups is swallowed, which leaves
            ' each factor at whatever it held when the exception occurred.
            If DS.Staging(0).S(MyN).SoilCode_Use = True Then
                FS_Bearing = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).PileR(PileResistanceFactors.BASE).GammaB(MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).RcombPiles)
                FS_ShaftHelical = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).PileR(PileResistanceFactors.COMPRESSION).GammaST(MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).RcombPiles)
            End If

            If DS.Staging(0).S(MyN).UseMultipleCodes Then
                FS_Bearing = tempUserCode.PileR(PileResistanceFactors.BASE).GammaB(0)
                FS_ShaftHelical = tempUserCode.PileR(PileResistanceFactors.COMPRESSION).GammaST(0)
            End If
        Catch ex As Exception

        End Try


    End Sub

End Module
