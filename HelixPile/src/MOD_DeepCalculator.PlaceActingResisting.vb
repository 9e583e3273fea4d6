Option Strict Off
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MODsoils
Imports HelixPile.MODwater
Imports System.Math
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports DevExpress.XtraGrid
Imports HelixPile.MOD_AnchorageElementClass
Imports System.Runtime.InteropServices



Partial Module MOD_DeepCalculator

    Public Sub Place_ActingPressures1(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage,
        ByRef MySTF As MOD_StageClass.Stage, ByVal MyGWTY As MODwater.GroundWaterStageData,
        ByRef MyB As MOD_BoringClass.Boring,
        ByRef MyU As Integer, ByVal DR_Side As Integer,
        ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
        ByRef DS As MOD_DesignSection.DesignSection, ByVal SkipKaCalcs As Boolean, ByRef TXT_UP As TextBox,
        ByRef UseCustomLineMode As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
        ByRef MyFRM As FormMainNew, ByRef OptShowFRM As Boolean, ByRef Windex As Integer,
        ByRef OptAllow3D As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim PassiveSrfc_SingleWedgeAlpha, H As Double
        Dim tempECHO As String
        Dim SRFC_ALPHA_PASS As Boolean
        Dim tempSTR As String
        Dim tempSTR2 As String = vbTab & vbTab
        tempSTR = ""

        'Set H1 and Alpha:
        'Note the active wedge configuration for this stage has already been determined from the previous stage
        Call Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0, MyST, MySTF, DR_Side, MyW.RES.iExc(MyN), MyU,
         MySoils, tempUserCode, DS, TXT_UP, UseCustomLineMode, MyFRM, OptShowFRM, OptAllow3D, MyWinst, MyScratch, P3, Windex)

        'Calculate alpha surface
        If DR_Side <= 0 Then
            ' DR_Side of zero or less passes True; a positive side passes False.
            SRFC_ALPHA_PASS = SingleStageSurfaceAlpha(PassiveSrfc_SingleWedgeAlpha, MyST, True)
        Else
            SRFC_ALPHA_PASS = SingleStageSurfaceAlpha(PassiveSrfc_SingleWedgeAlpha, MyST, False)
        End If

        'Generic passing of calculated spring constants for for driving sand spring (10) with SA input back to SA input:
        'This that method 10 uses as results both Sand and Clay springs
        'Doing so will preserve the user SA input on sand springs throughout the stage iterations
        Call PassSpringSaToSaInitial(MyN, MyW, DR_Side)

        'Select case of calculus:
        Select Case MyST.Drive_PressureMethod

            Case 0

                ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbCrLf
                ModMain.Calc_Message &= "Conventional: Active Driving Pressure Calculations"

                Call Drive_Ka(MyN, MyW, DR_Side)

                If MyST.UseWallFRA Then Call Drive_ReCALC_WallFriction(MyN, DR_Side, MyW, MyST, tempSTR, tempSTR2, False, MyXML, MyWinst, P3.Soils, DS.ProjectInfo)

            Case 3

                ' When the last left-surface point and the first right-surface point share one
                ' elevation there is no excavation base. Control jumps to label 250, so the stage
                ' uses the at-rest branch of Case 1.
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then GoTo 250       'Trapezoidal method changes for excavations with no excavation base (for NYC DEP stiff clays)

                Call Drive_Ka_Trap(MyN, MyW, DR_Side, MyST.Drive_Ka_Mult, MyST.Drive_Ka_HtriBot,
                       MyST.Drive_Ka_Htri, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode,
                       SkipKaCalcs, tempSTR, tempSTR2, MyXML, DS, Windex, MyWinst, True, P3.Soils)  'Calculates proper Ka

            Case 2  'PECK 1969

                Call Drive_Peck(MyN, MyW, DR_Side, MyST.mClay,
                                MyST.Use50PerCentLimitStiffProfiles, tempSTR, tempSTR2,
                                SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha, MyXML, P3.Soils, P3.GeneralInfo,
                                MyST.FHWA_PECK_SOFT_CLAY_METHOD)

            Case 5  'TWO STAGE - TERZAGHI/PECK METHOD

                ' H is the excavation depth for this stage: surface elevation minus excavation
                ' elevation.
                H = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(MyW.RES.iExc(MyN))
                ' tempECHO is cleared before each call so that each scratch write holds only that
                ' call's messages.
                tempECHO = ""
                Call Drive_TwoStep(MyN, DR_Side, MyW, MyST, MyGWTY, H, tempECHO, tempSTR2, MyXML, P3.GeneralInfo)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempECHO)

                'Second stage uses straight line from Sa to Sb
                tempECHO = ""
                Call Drive_ShMIN_Clays(MyN, MyW, DR_Side, MyST, MyB, False,
                               MySoils, tempUserCode, tempECHO, tempSTR2, MyXML, DS.ProjectInfo)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempECHO)

                tempECHO = ""

            Case 12 'TWO STAGE - TERZAGHI/PECK METHOD USER DEFINED

                Call Drive_TwoStepUser(MyN, DR_Side, MyW, MyST, MyGWTY, H, tempECHO, tempSTR2, MyXML, P3.GeneralInfo)

            Case 6  '(FHWA 2005)
                ' Any exception from this method is discarded, and the below-grade options and
                ' multiplier still run on whatever pressures are present.
                Try

                    Call FHWA_PRESSURES(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils,
                    tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML,
                    SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha, DR_Side, MyWinst, MyScratch,
                    P3)

                Catch ex As Exception
                End Try


            Case 14  '(AASHTO)
                Try

                    Call AASHTO_TEMP_WORKS_PRESSURES(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils,
                    tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML,
                    SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha, DR_Side, MyWinst, MyScratch,
                    P3)
                Catch ex As Exception
                End Try


            Case 7  'New NYC DEP (FHWA 2005 - APPARENT - STIFF SOILS)
                Try

                    Call Drive_AdaptiveAparent(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils,
                    tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML,
                    SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha, MyWinst, MyScratch, P3)
                Catch ex As Exception
                End Try

            Case 15

                ' Same no-excavation fallback to at-rest as Case 3.
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then GoTo 250       'Trapezoidal method changes for excavations with no excavation base (for NYC DEP stiff clays)

                ' Fixed values replace the stage's Drive_Ka_Mult, Drive_Ka_HtriBot and
                ' Drive_Ka_Htri inputs that Case 3 uses.
                Call Drive_Ka_Trap(MyN, MyW, DR_Side, 1.4, 20.0, 0.0, MyST.UseWallFRA, MyST,
                                    MyB, MySoils, tempUserCode, SkipKaCalcs, tempSTR, tempSTR2, MyXML,
                                    DS, Windex, MyWinst, True, P3.Soils)  'Calculates proper Ka

            Case 16

                'Note in case of Schnabel method, when excavation depth is 0, method reverts to at-rest method
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then  'Cannot use Schnabel method if there is no excavation
                    tempECHO = ""
                    ' Unlike the Case 3 and 15 fallbacks, this one is logged to the scratch file
                    ' and the XML results before jumping.
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempSTR2 & "* In this stage there is no excavation, Schnabel method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                    MyXML.Add_SimpleText("No excavation in current stage, Schnabel method cannot be applied. Solution automatically reverted to at-rest conditions.")
                    GoTo 250
                End If

                tempECHO = ""
                Call Drive_Schabel1982(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils,
                tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML,
                SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha, MyWinst, MyScratch,
                P3)

            Case 1

250:            Call Drive_Ko(MyN, MyW, DR_Side)

                'Check if the state of equilibrium through wedge method should be Ka:
                Call RecheckSKo_ForWedgeSolution(MyN, DR_Side, MyW, MyST, tempSTR, tempSTR2)

            Case 8

                Call Drive_Ko(MyN, MyW, DR_Side)

                'Check if the state of equilibrium through wedge method should be Ka:
                Call RecheckSKo_ForWedgeSolution(MyN, DR_Side, MyW, MyST, tempSTR, tempSTR2)

                ' The Ka/Ko blend runs after Ko and its wedge recheck, so it works from the
                ' rechecked at-rest values.
                Call Drive_KaKo(MyN, MyW, DR_Side, MyST.Drive_KaKoRat)


            Case 10 'EAB GERMAN WORK GROUP 1993

                Try

                    Dim tempEABmethod As New MOD_GermanEAB.EABmethods
                    Call tempEABmethod.Analyze(MyW, Windex, DR_Side, MyN, DS,
                       MyST, tempSTR, SRFC_ALPHA_PASS, PassiveSrfc_SingleWedgeAlpha,
                       MyXML, MySoils, MyWinst, P3.Soils, P3)

                Catch ex As Exception
                End Try


            Case 11  'NORVODEX PRESSURE - THIS USES CUST DISTRB TO CHANGE PRESSURES
                Call MOD_NORVODEX.NORVODEX_METHODS.SetEarthPressures(MyN, MyW, DS, Windex, MyST, MyXML, P3.WallSections, DR_Side, MySoils, MyWinst, P3) 'So that Kas/Ko can be set in this sub


            Case 13 'NYC DEP CRITERIA - THIS USES UNIFORM SURCHARGE
                ' Fixed trapezoid values as in Case 15, but wall friction is always off here.
                ' Messages go to tempECHO so they can be written to the scratch file.
                Call Drive_Ka_Trap(MyN, MyW, DR_Side, 1.36, 10.0, 20.0, False, MyST, MyB, MySoils, tempUserCode, SkipKaCalcs, tempECHO, tempSTR2, MyXML, DS, Windex, MyWinst, True, P3.Soils)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempECHO)
                tempECHO = ""

                ' Must follow Drive_Ka_Trap, because the surcharge is placed on the driving
                ' pressures just established.
                Call MOD_Surcharges.NYC_DEP_MinSurcharge(MyST, MyW, MyN, DS.ProjectInfo, MySoils, MyWinst)  'Must be included after driving pressures are established for the stage to place the surcharge

            Case 4

                MyXML.Add_SimpleText("Driving lateral earth pressures from user defined values:")

                Call Drive_Custom(MyN, DR_Side, MyW, MyST)


        End Select

        ' Runs after the driving method for every method, so these options act on pressures
        ' already set above. Values without a case leave them unchanged.
        Select Case MyST.DriveType_PressuresBelowGrade

            Case 2 'Each segment below the subgrade is defined by Ka with 0 excess, changed on 3/9/2022
                '-----------------------------------------------------------------------------------------

                MyXML.Add_SimpleText("Active lateral driving soil pressures defined below excavation subgrade.")
                ' Spring Ka is updated before the below-subgrade Ka is placed, and the clay
                ' minimum check runs last.
                Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0)
                Call Drive_Ka_BelowSubgrade(MyN, DR_Side, MyW)
                tempECHO = ""
                Call Drive_ShMIN_Clays(MyN, MyW, DR_Side, MyST, MyB, False,
                           MySoils, tempUserCode, tempECHO, tempSTR2, MyXML, DS.ProjectInfo)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(tempECHO)

                tempECHO = ""
            Case 1
                MyXML.Add_SimpleText("Zero lateral driving soil pressures defined below excavation subgrade.")
                Call Drive_Zero_BelowSubgrade(MyN, DR_Side, MyW)
            Case 3 'Each segment below user input value at ToE of wall
                '---------------------------------------------------------------------------
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with user defined pressure and slopes.")

                Call Drive_UserDefinedSlopeMethod(MyN, DR_Side, MyW, MyST, DS, True, MyXML)

            Case 4
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with NYC DEP approach.")
                Call SetActBelowExcNYCDEP(MyW, MyN, PassiveSrfc_SingleWedgeAlpha, DR_Side, MyST, MyWinst)


        End Select

        ' Method 9 matches no case in the first selection, so this multiplier is its only method
        ' step. It runs after the below-grade option.
        If MyST.Drive_PressureMethod = 9 Then
            'Apply uniform Ka multiplier
            Call Drive_KaMult(MyN, MyW, DR_Side, MyST.Drive_Ka_Mult)
        End If


    End Sub
    Public Sub Place_ResistingPressures1(ByRef Windex As Integer, ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage,
        ByRef MySTF As MOD_StageClass.Stage, ByRef MyGWTY As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByVal RS_Side As Integer,
        ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil),
       ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection,
       ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef tempECHO As String,
       ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
       ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptShowFRMB As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbCrLf
        ModMain.Calc_Message &= "Conventional: Resisting Pressure Calculations Slope Check"
        ' The passive slope check runs before any resisting method is chosen, for every method.
        Call Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5.0, MyST, MySTF, RS_Side, MyW.RES.iExc(MyN), MyU,
                                  MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM, OptShowFRMB, Winst, P3, Windex, True)

        Select Case MyST.Resist_PressureMethod

            Case 1 'Standard Kp of soils (User button "Use Passive Resist Pressure From Soil Properties)
                ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbCrLf
                ModMain.Calc_Message &= "Conventional: Passive Resisting Pressure Calculations"
                Call Resist_Kp(MyN, MyW, RS_Side)

                If MyST.UseWallFRP Then
                    Call Resist_ReCALC_WallFriction(MyN, RS_Side, MyW, MyST, MySpaceS, tempECHO, tempUserCode, OptRecordXML, MyXML, Winst, P3.Soils, P3.GeneralInfo)
                End If

                ' The spring update uses a factor of 1.0 here; Case 3 passes Resist_KpDIV so the
                ' springs follow the same divisor.
                Call MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, Winst, 1.0)

            Case 0 'No passive pressure
                ' At-rest resistance with a multiplier of 1.0; Case 2 uses the stage's Resist_Ko_M
                ' instead.
                Call Resist_Ko(MyN, MyW, 1.0, RS_Side)
                Call RecheckSKo_ForWedgeSolution(MyN, RS_Side, MyW, MyST, tempECHO, MySpaceS)


            Case 2 'Minimum passive of soils (user button "Use Minimum of Ko Or ...")
                Call Resist_Ko(MyN, MyW, MyST.Resist_Ko_M, RS_Side)
                Call RecheckSKo_ForWedgeSolution(MyN, RS_Side, MyW, MyST, tempECHO, MySpaceS)

            Case 3 'Minimum passive of soils (user button "Use Passive Resist Pressure From Soil Properties divided by factor of safety (Kp/...)")
                Call Resist_KpDIV(MyN, MyW, RS_Side, MyST.Resist_KpDIV)

                If MyST.UseWallFRP Then
                    Call Resist_ReCALC_WallFriction(MyN, RS_Side, MyW, MyST, MySpaceS, tempECHO, tempUserCode, OptRecordXML, MyXML, Winst, P3.Soils, P3.GeneralInfo)
                End If

                Call MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, Winst, MyST.Resist_KpDIV)

            Case 4 'Custom resist pressures
                Call Resist_Custom(MyN, RS_Side, MyW, MyST)

            Case 5
                Call Resist_UserDefinedSlopeMethod(MyN, RS_Side, MyW, MyST, DS, True, MyXML)


        End Select

        ' The side is passed with its sign reversed. This runs after any resisting method, so it
        ' also overrides custom and slope-method pressures.
        If MyST.Resist_IgnorePassiveForEmbedmentDepth Then
            'Ignore Kp below the user-defined depth at all times
            Call Resist_Kp_IgnorePassiveOverDepth(MyW, MyN, -1 * RS_Side, MyST, MyST.Resist_IgnorePasssiveDepth, True, MyXML, DS.ProjectInfo)
        End If

        ' Applied last, so the cap bounds pressures from every method and from the ignore-depth
        ' step.
        If MyST.UseMaxPassivePressure Then
            'Apply max passive pressure after Kp assigned:
            Call Resist_LimitMaxPressure(MyN, MyW, RS_Side, MyST.PassiveMaxPressure)
        End If

    End Sub
    Public Function FHWA_PER_SINGLE(ByRef H1A As Double, ByRef H As Double, ByRef Hc As Double, ByRef Use50PercentLimit As Boolean) As Double
        ' A negative H1 is treated as 0. The top zone then vanishes, and any Hc between 0 and the
        ' lower zone gets 1.
        Dim H1 As Double = Math.Max(H1A, 0.0)

        Try
            ' A surcharge centre at or above the top gets no share.
            If Hc <= 0.0 Then FHWA_PER_SINGLE = 0.0 : GoTo 10


            ' Zones of H measured down from the top. A centre below the toe gets 0. The lower two
            ' thirds of (H - H1) ramp down from 1 to 0 at the toe. Between 2·H1/3 and that zone
            ' the ratio is 1. Above 2·H1/3 it ramps up from 0. For example, with H = 30 and H1 =
            ' 6, the lower zone starts at 14, so Hc = 22 gives 8 / 16 = 0.5.
            If Hc > H Then
                'This is below the wall toe:
                FHWA_PER_SINGLE = 0.0
            ElseIf Hc >= (2.0 * H1 / 3.0) + (H / 3.0) Then
                'If the center of surcharge is within the lower 1/3 of wall active height:
                FHWA_PER_SINGLE = (H - Hc) / (2.0 * (H - H1) / 3.0)
                If Use50PercentLimit Then
                    ' With the 50% limit the ratio is 0.5 at Hp and rises linearly back to 1.0 at
                    ' the toe. For example, with H = 30 and H1 = 6, Hp = 22 gives 0.5, and Hc = 26
                    ' gives 0.5 + 0.5 × 4 / 8 = 0.75.
                    Dim Hp As Double = H - (((H - H1) / 3.0))
                    If Hc >= Hp Then
                        Dim E As Double = Hp
                        Dim HL As Double = H - E
                        Dim Cur As Double = (H - E) / (2.0 * (H - H1) / 3.0)
                        Dim RatP As Double = (1.0 - Cur) / (HL)
                        FHWA_PER_SINGLE = Cur + (RatP * (Hc - Hp))
                    End If
                ElseIf Hc >= H Then
                    FHWA_PER_SINGLE = 0.0
                End If
            ElseIf Hc >= (2.0 * H1 / 3.0) And Hc <= H - (2.0 * (H - H1) / 3.0) Then
                'If the center of surcharge is above the wall toe and oustide the top 1/3 and bottom 1/3 zones
                FHWA_PER_SINGLE = 1.0
            Else
                'H is in top 1/3:
                FHWA_PER_SINGLE = Hc / (2.0 * H1 / 3.0)
            End If

        Catch ex As Exception

        End Try
10:
        ' Exceptions are swallowed, and negative ratios are clamped to 0 on every path, including
        ' the early exit.
        FHWA_PER_SINGLE = Math.Max(FHWA_PER_SINGLE, 0)
    End Function
    Public Function FHWA_PER_MULT(ByRef H1 As Double, ByRef H As Double, ByRef Hn As Double, ByRef Hc As Double, ByRef Use50PercentLimit As Boolean) As Double
        ' Starting value, kept when no zone below assigns one.
        FHWA_PER_MULT = 1.0
        ' The lower ramp length comes from Hn, not from H - H1. H1 still sets the top zone.
        Dim HL As Double = Hn
        Dim Cur_RatP As Double

        Try
            If Hc <= 0.0 Then FHWA_PER_MULT = 0.0 : GoTo 10


            If Hc > H Then
                FHWA_PER_MULT = 0.0
            ElseIf Hc >= H - (2.0 * HL / 3.0) Then
                ' With no lower segment height, the ramp cannot be formed, so the full share is
                ' kept.
                If HL > 0 Then
                    FHWA_PER_MULT = (H - Hc) / (2.0 * HL / 3.0)
                Else
                    FHWA_PER_MULT = 1.0
                End If

                If Use50PercentLimit Then
                    ' In this variant the 50% limit starts at half of Hn above the toe. The ramp
                    ' value there is 0.75, not 0.5. For example, with H = 30 and Hn = 12, Hp = 24
                    ' gives 0.75, and Hc = 27 gives 0.75 + 0.25 × 3 / 6 = 0.875.
                    Dim Hp As Double = H - 0.5 * HL
                    If Hc >= Hp Then
                        Cur_RatP = (H - Hp) / (2.0 * HL / 3.0)
                        FHWA_PER_MULT = (Cur_RatP) + (1.0 - Cur_RatP) * (Hc - Hp) / (H - Hp)
                    End If
                End If
            ElseIf Hc >= 2.0 * H1 / 3.0 And Hc <= H - (2.0 * HL / 3.0) Then
                FHWA_PER_MULT = 1.0
            ElseIf Hc < 2.0 * H1 / 3.0 Then
                'If the center of surcharge is in the top 1/3:
                FHWA_PER_MULT = Hc / (2.0 * H1 / 3.0)
            End If

        Catch ex As Exception

        End Try
10:
        FHWA_PER_MULT = Math.Max(FHWA_PER_MULT, 0)
    End Function

End Module
