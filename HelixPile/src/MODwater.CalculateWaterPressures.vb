' Computes the water pressures on a wall for one construction stage. It chooses a method from the
' stage's water mode: hydrostatic, simplified 1D flow, steady or transient 2D flow net, user
' defined, or balanced. One routine serves the paired-wall analysis and also takes the adjacent
' wall's stage and water levels. The other serves a single wall and switches to a separate flow
' solver when the wall instance sets UseRT_Wall. In the flow-net modes the seepage solve fills
' MyST.Pwp, and soil stresses, surcharge stresses and the hydraulic safety factor are then derived
' from it; each call ends with a hydraulic gradient calculation.
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Imports System.Reflection.Emit
Imports System.Text.Json.Serialization
Imports DeepExCloud
Imports ZedGraph

Partial Module MODwater
#Region "Twin Sheet Pile Walls Analysis"
    ''' <summary>
    ''' Calculates the water pressures developed with the 2WALLS analysis on a construction stage
    ''' </summary>
    ''' <param name="n">Wall index of the current analysis</param>
    ''' <param name="MyW">Input wall instance X,Y coordinates point</param>
    ''' <param name="MyST">Construction stage under investigation</param>
    ''' <param name="MySTR">Construction stage form adjacent wall, used for 2WALLS</param>
    ''' <param name="MyGWT">Water table levels for the stage</param>
    ''' <param name="MYGWTR">Water table levels for the stage</param>
    ''' <param name="MyBR">Boring profile</param>
    ''' <param name="Windex">Index of the wall</param>
    ''' <param name="MyI">Project information</param>
    ''' <param name="MySoils">Soils information of the project</param>
    ''' <param name="UseCustomLineMode">Is the wall using custom lines for he input</param>
    ''' <param name="DS">Current section about to be calculated or modified</param>
    ''' <param name="PlaceWaterPressuresFlowNet">Is the water pressure type Place waters for 2D analysis of type hompel</param>
    ''' <param name="MyScratch">Detailed report log file</param>
    Public Sub Calculate_WaterPressures_2WALLS(ByVal n As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySTR As MOD_StageClass.Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyGWTR As GroundWaterStageData, MyBR As MOD_BoringClass.Boring, ByVal Windex As Integer, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByVal PlaceWaterPressuresFlowNet As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' The graph bounds are taken from the project extents before the Select, because the
        ' flow-net solvers below receive MyRefG as their grid reference.
        Dim MyRefG As MODgraphs.GraphSetting = DS.GlobalXY
        With MyRefG
            .Xmax = MyI.Right
            .Xmin = MyI.Left
            .Ymax = MyI.Top
            .Ymin = MyI.Bottom
        End With
        ' The flow quantity is cleared on both this stage and the adjacent one, so a mode that
        ' does not compute flow leaves zero rather than a value from an earlier call.
        MyST.QwaterFlow = 0
        MySTR.QwaterFlow = 0
        Dim myUnit = DS.MyInfo.UnitSystem
        ' A safety factor of -1 with the flag False marks "not calculated" on both stages until a
        ' flow-net path sets it again.
        MyST.FShyd = -1 : MyST.FShydIsCalculated = False
        MySTR.FShyd = -1 : MySTR.FShydIsCalculated = False
        ' Modes handled are 1, 2, 3, 8, 4, 5 and 6. Any other value computes no pressures here,
        ' and only the hydraulic gradient step at the end runs.
        Select Case MyST.Water.Mode

            Case 1 ' hydrodtatic before and after
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.A Hydrostatic water pressures - 2 walls used")
                MyST.MyXML.Add_SimpleText("Hydrostatic water pressures are assumed for stage: " & MyST.Name)
                Water_Hydrostatic(n, MyW, MyST, MyGWT, DS, MyScratch)
            ' Mode 2 estimates pressures from one-dimensional seepage using separate soil profiles
            ' for the two sides of the wall.
            Case 2 ' Darcian flow


                '1.1 IMPORT PROPERTIES
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.B Simplified flow net water pressures - 2 walls used")
                MyST.MyXML.Add_SimpleText("Water pressures are calculated with 1D flow method for stage: " & MyST.Name)
                ' With every wall inactive there is no cut-off to drive flow around, so
                ' hydrostatic pressures are used instead.
                If MyST.AnyWallIsActive = False Then
                    MyST.MyXML.Add_SimpleText("All walls are inactive on this stage switch to hydrostatic")
                    Water_Hydrostatic(n, MyW, MyST, MyGWT, DS, MyScratch)
                Else
                    ' Two fresh borings are filled from MyBR so that the zone and custom-line
                    ' changes below alter local copies and leave the shared boring unchanged.
                    Dim BR, BL As MOD_BoringClass.Boring
                    BR = New MOD_BoringClass.Boring(False, False)
                    BL = New MOD_BoringClass.Boring(False, False)

                    MyBR.CopyTo(BR, False, False)
                    MyBR.CopyTo(BL, False, False)
                    ' In custom line mode, each profile is rebuilt from the layer lines at its own
                    ' x: BR at the wall result x and BL at the first point of SurfaceR.
                    If DS.UseCustomLineMode = True Then
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, BR, MySoils, P3)
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST.SurfaceR(0).X, DS, BL, MySoils, P3)
                    End If
                    ' Soil zones then override layers in each profile at the same x used to build
                    ' it, so the two sides can differ.
                    If DS.soilzones.Count > 0 Then
                        MOD_SoilZone.SoilZone.AdjustBoringForZones(BR, n, MyW.RES.x, MySoils, DS.soilzones)
                        MOD_SoilZone.SoilZone.AdjustBoringForZones(BL, n, MyST.SurfaceR(0).X, MySoils, DS.soilzones)
                    End If
                    ' BR is passed as the main boring and BL as the last argument. Water levels
                    ' come from the first staging's water data, not from MyST.Water.
                    Water_SimpleFlow(n, MyW, MyST, MyGWT, BR, MySoils, DS.ProjectInfo, DS.Staging(0).Water, MyScratch, BL)
                End If
            Case 3

                ' Chooses the paired-wall flow-net solver when the section reports one wall, and
                ' the multiple-wall solver otherwise.
                If DS.GetNumberOfWalls() = 1 Then
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.C Full flow net water pressures - 2 walls used")
                    MyST.MyXML.Add_SimpleText("Water pressures are calculated with 2D flownet method for stage: " & MyST.Name)
                    ' The wall type is read from the section of wall Windex. Both branches below
                    ' run the same solve, and in each only wall index 0 triggers it, so other
                    ' indexes skip it.
                    Dim MyWallType As Object = DS.GetWallSection(Windex, P3).WallType
                    If MyWallType <> 7 Then
                        If Windex = 0 Then
                            Dim ISFS As Integer
                            ' The iteration count is suggested from the boring, the soils and the
                            ' higher of the two water levels. For example, Z = 10 and Zexc = 8
                            ' passes 10.
                            ISFS = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))
                            ' The seepage solve must come first. The stress calculation that
                            ' follows takes MyST.Pwp as its pore pressure input, together with
                            ' both stages and both water level sets.
                            Solve_FiniteDifferenceFlow_2WALLS(n, ISFS, MyST, MySTR, MyGWT, MyGWTR, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, PlaceWaterPressuresFlowNet, P3)
                            Calculate_GWT_SoilStresses_2WALLS(MyST.Pwp, MyGWT, MyGWTR, n, MyST, MySTR, MyBR, MyI.UnitSystem, MySoils, DS, tempUserCode, P3)
                        End If
                    ElseIf MyWallType = 7 AndAlso Windex = 0 Then
                        Dim ISFS As Integer = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))
                        Solve_FiniteDifferenceFlow_2WALLS(n, ISFS, MyST, MySTR, MyGWT, MyGWTR, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, PlaceWaterPressuresFlowNet, P3)
                        Calculate_GWT_SoilStresses_2WALLS(MyST.Pwp, MyGWT, MyGWTR, n, MyST, MySTR, MyBR, MyI.UnitSystem, MySoils, DS, tempUserCode, P3)
                    End If
                Else
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.C Full flow net water pressures - multiple walls used")
                    MyST.MyXML.Add_SimpleText("Water pressures are calculated with 2D flownet method for stage: " & MyST.Name)
                    ' The shared multiple-wall grid is solved only when Windex is 0.
                    If Windex = 0 Then
                        Dim ISFS As Integer = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))
                        MOD_WaterFlowNet.FlowNetCalculator.Solve_FiniteDifferenceFlowMultipleWalls(n, ISFS, MyST, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, P3)
                        ' Nothing is passed as the final stage argument here, while the transient
                        ' mode below passes MyST.
                        MOD_WaterFlowNet.FlowNetCalculator.Calculate_GWT_SoilStresses_MultWALLS(MyST.Pwp, n, MyBR, MyI.UnitSystem, MySoils, DS, tempUserCode, P3, Nothing)
                    End If
                End If

                ' The surcharge stresses and the safety factor are limited to wall index 0,
                ' matching the solves above. Each has its own Try so that a failure in one does
                ' not stop the other or the gradient step.
                If Windex = 0 Then
                    Try
                        ' Surcharge stresses use the first staging's wall and the section of wall
                        ' 0, whatever Windex is.
                        Calculate_GWT_SurchargeStresses(MyST.Pwp, MyGWT, n, MyST, MyBR, MyW, MyI.UnitSystem, MySoils, DS, tempUserCode, DS.Staging(0).MyWall, DS.GetWallSection(0, P3), P3)
                    Catch ex As Exception

                    End Try
                    Try
                        Calculate_GWT_FShyd(MyST.Pwp, n, DS, MyI.UnitSystem, tempUserCode, P3)
                    Catch ex As Exception

                    End Try
                End If

            ' Mode 8 is the transient variant and always uses the multiple-wall solver. Unlike
            ' mode 3, it computes neither surcharge stresses nor a safety factor here.
            Case 8

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.C2 Full flow net water pressures - multiple walls used")
                MyST.MyXML.Add_SimpleText("Water pressures are calculated with 2D transient flownet method for stage: " & MyST.Name)
                If Windex = 0 Then
                    Dim ISFS As Integer = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))
                    ' Same order as the steady case: solve into the grid first, then derive
                    ' stresses from MyST.Pwp.
                    MOD_WaterFlowNet.FlowNetCalculator.Solve_FiniteDifferenceFlowMultipleWallsTransientFlow(n, ISFS, MyST, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, P3)
                    MOD_WaterFlowNet.FlowNetCalculator.Calculate_GWT_SoilStresses_MultWALLS(MyST.Pwp, n, MyBR, MyI.UnitSystem, MySoils, DS, tempUserCode, P3, MyST)
                End If

            Case 4

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.D User defined water pressures - 2 walls used")
                MyST.MyXML.Add_SimpleText("User defined water pressures are assumed for stage: " & MyST.Name)
                ' Mode 4 applies pressures defined by the user for the stage, with no seepage
                ' calculation.
                Water_Custom(n, MyW, MyST, MyScratch)


            Case 5
                ' No report text or scratch message is written for mode 5 in this routine, unlike
                ' in the single-wall routine.
                Water_Balanced1D(n, MyW, MyST, MyGWT, DS, MyScratch)
            Case 6
                MyST.MyXML.Add_SimpleText("Balanced water pressure with wall thickness (at bottom of wall) analysis for stage: " & MyST.Name)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.E balanced water pressures with wall thickness")
                ' Mode 6 is the balanced method that also takes the wall thickness into account.
                Water_Balanced1D_WithWallThickness(n, MyW, MyST, MyGWT, DS, MyScratch)

        End Select
        ' The gradient calculation runs after every mode. Its exception is discarded, so a failure
        ' leaves the pressures computed above in place.
        Try
            ' The wall used here is the staging wall at Windex, while the single-wall routine
            ' passes the wall instance.
            HydraulicGradient_Calculate(MyW, n, MyGWT, MyI, DS.Staging(Windex).MyWall, MyST, DS)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Calculates the water pressures developed on a construction stage
    ''' </summary>
    ''' <param name="n">Wall index of the current analysis</param>
    ''' <param name="MyW">Wall object containing boring and results information</param>
    ''' <param name="MyGWT">Water table levels for the stage</param>
    ''' <param name="MyST">Construction stage object</param>
    ''' <param name="MyI">project information</param>
    ''' <param name="MySoils">soils information for the project</param>
    ''' <param name="DS">Current section about to be calculated or modified</param>
    ''' <param name="UseCustomLineMode">Is the wall using custom lines for he input</param>
    ''' <param name="MyWinst">Wall result instance object</param>
    ''' <param name="PlaceWaterPressuresFlowNet">Is the water pressure type Place waters for 2D analysis of type hompel</param>
    ''' <param name="MyScratch">Detailed calculation sheet object</param>
    Public Sub Calculate_WaterPressures(ByVal n As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyBR As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                        ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByVal PlaceWaterPressuresFlowNet As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' isTW is True and serves as the Case label that selects the alternative solver when
        ' UseRT_Wall is True.
        Dim isTW As Boolean = True
        ' Windex is fixed at 0, so every check and lookup by Windex below refers to the first
        ' wall.
        Dim Windex As Integer = 0

        Dim MyRefG As MODgraphs.GraphSetting = DS.GlobalXY
        MyST.QwaterFlow = 0

        Dim myUnit = DS.MyInfo.UnitSystem
        With MyRefG
            .Xmax = MyI.Right
            .Xmin = MyI.Left
            .Ymax = MyI.Top
            .Ymin = MyI.Bottom
        End With
        ' Only this stage's safety factor is reset, since this routine has no adjacent stage.
        MyST.FShyd = -1 : MyST.FShydIsCalculated = False
        Dim useLining = MyST.Water.UseLining
        Select Case MyST.Water.Mode

            Case 1 ' hydrodtatic before and after

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.A Hydrostatic water pressures")
                MyST.MyXML.Add_SimpleText("Hydrostatic water pressures are assumed for stage: " & MyST.Name)
                Water_Hydrostatic(n, MyW, MyST, MyGWT, DS, MyScratch)
            Case 2

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.B Simplified flow net water pressures")
                MyST.MyXML.Add_SimpleText("Water pressures are calculated with 1D flow method for stage: " & MyST.Name)

                '1.1 IMPORT PROPERTIES
                If MyST.AnyWallIsActive = False Then
                    ' With every wall inactive, hydrostatic pressures are used, as in the
                    ' paired-wall routine.
                    Water_Hydrostatic(n, MyW, MyST, MyGWT, DS, MyScratch)
                Else

                    If DS.UseCustomLineMode = True Then

                        Dim xx As Double = Math.Round(MyW.RES.x, 3)
                        Dim Ytemp0 As Double = Y_SurfaceGeneral(n, xx, DS, P3)
                        Dim ytemp0A As Double = Y_SurfaceGeneral(n, MyST.SurfaceR(0).X, DS, P3)

                        ' Have to verify which one is up and which one is down
                        If Ytemp0 >= ytemp0A Then
                            xx = Math.Round(MyW.RES.x, 3)
                        Else
                            xx = MyST.SurfaceR(0).X
                        End If

                        Dim BR As MOD_BoringClass.Boring
                        Dim BL As MOD_BoringClass.Boring
                        ' BR is built from the layer lines at the wall result x, and BL at the
                        ' first SurfaceR point, as the two side profiles for the flow calculation.
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, BR, MySoils, P3)
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST.SurfaceR(0).X, DS, BL, MySoils, P3)
                        ' Soil zones override each profile at the same x it was built for.
                        If DS.soilzones.Count > 0 Then
                            MOD_SoilZone.SoilZone.AdjustBoringForZones(BR, n, MyW.RES.x, MySoils, DS.soilzones)
                            MOD_SoilZone.SoilZone.AdjustBoringForZones(BL, n, MyST.SurfaceR(0).X, MySoils, DS.soilzones)
                        End If


                        ' Water levels come from the first staging's water data. BL is passed last
                        ' as the second profile.
                        Water_SimpleFlow(n, MyW, MyST, MyGWT, BR, MySoils, DS.ProjectInfo, DS.Staging(0).Water, MyScratch, BL)

                    Else

                        Dim BR As MOD_BoringClass.Boring
                        MyBR.CopyTo(BR, False, False)
                        Dim BL As MOD_BoringClass.Boring
                        MyBR.CopyTo(BL, False, False)

                        ' Outside custom line mode, the zone changes are applied to the two
                        ' profiles taken from MyBR.
                        If DS.soilzones.Count > 0 Then
                            MOD_SoilZone.SoilZone.AdjustBoringForZones(BR, n, MyW.RES.x, MySoils, DS.soilzones)
                            MOD_SoilZone.SoilZone.AdjustBoringForZones(BL, n, MyST.SurfaceR(0).X, MySoils, DS.soilzones)
                        End If

                        Water_SimpleFlow(n, MyW, MyST, MyGWT, BR, MySoils, DS.ProjectInfo, DS.Staging(0).Water, MyScratch, BL)


                    End If


                End If
            Case 3

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.C Full flow net water pressures")
                MyST.MyXML.Add_SimpleText("Water pressures are calculated with 2D flownet method for stage: " & MyST.Name)

                ' UseRT_Wall picks the solver. False uses the standard finite-difference solve;
                ' True matches the isTW label.
                Select Case MyWinst.UseRT_Wall
                    Case False

                        ' The iteration count uses the higher of Z and Zexc, as in the paired-wall
                        ' routine.
                        Dim ISFS As Integer = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))
                        ' This solve fills the stage pore pressures, which the stress calculation
                        ' on the next line reads, so the two must stay in this order.
                        Solve_FiniteDifferenceFlow(n, ISFS, MyW, MyST, MyST.Water, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, Windex, MyBR, UseCustomLineMode, DS.Staging(Windex).MyWall, PlaceWaterPressuresFlowNet, P3)
                        Calculate_GWT_SoilStresses(MyST.Pwp, MyST.Water, n, MyST, MyBR, MyWinst, MyI.UnitSystem, MySoils, DS, tempUserCode, P3)
                    Case isTW

                        ' This path uses a fixed count of 100 iterations instead of the suggested
                        ' one, and the RT_Wal data of the first staging.
                        Solve_FiniteDifferenceFlow_RT_Wal(n, 100, DS.Staging(0).RT_Wal, MyW, MyST, MyST.Water, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, MyWinst, PlaceWaterPressuresFlowNet, P3)

                        Dim MyWalli As Integer = 0
                        ' Stresses are derived from the same MyST.Pwp using the RT_Wal of staging
                        ' 0, since MyWalli is 0.
                        Calculate_GWT_SoilStresses_RT_Wal(MyST.Pwp, MyST.Water, n, MyST, MyBR, MyWinst, MyI.UnitSystem, MySoils, DS, DS.Staging(MyWalli).RT_Wal, tempUserCode, P3)
                End Select


                ' Surcharge stresses are wrapped on their own, so a failure skips only this step.
                ' The safety factor below still runs.
                Try

                    ' Here the stage's own water data is passed where the paired-wall routine
                    ' passes MyGWT.
                    Calculate_GWT_SurchargeStresses(MyST.Pwp, MyST.Water, n, MyST, MyBR, MyW, MyI.UnitSystem, MySoils, DS, tempUserCode, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), P3)

                Catch ex As Exception


                End Try


                ' The hydraulic safety factor is computed from the solved pore pressures. On
                ' failure, FShyd stays at -1 and FShydIsCalculated stays False from the reset
                ' above, unless the call had already set them before failing.
                Try
                    Calculate_GWT_FShyd(MyST.Pwp, n, DS, MyI.UnitSystem, tempUserCode, P3)


                Catch ex As Exception


                End Try

            Case 8

                ' This check always passes, because Windex is fixed at 0 in this routine.
                If Windex = 0 Then
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            3.1.C2 Full flow net water pressures")


                    MyST.MyXML.Add_SimpleText("Water pressures are calculated with 2D transient flownet method for stage: " & MyST.Name)
                    ' The iteration count is suggested from the higher of the two water levels, as
                    ' in the other flow-net paths.
                    Dim ISFS As Integer = WaterFlowSuggestedIterations(MyBR, MySoils, Math.Max(MyST.Water.Z, MyST.Water.Zexc))


                    MOD_WaterFlowNet.FlowNetCalculator.Solve_FiniteDifferenceFlowMultipleWallsTransientFlow(n, ISFS, MyST, MyRefG, MyI.UnitSystem, MySoils, tempUserCode, DS, MyBR, UseCustomLineMode, P3)
                    ' MyST is passed as the last argument, as in the paired-wall transient path.
                    MOD_WaterFlowNet.FlowNetCalculator.Calculate_GWT_SoilStresses_MultWALLS(MyST.Pwp, n, MyBR, MyI.UnitSystem, MySoils, DS, tempUserCode, P3, MyST)

                    ' An FShyd failure is caught here. A failure in the transient solve or the
                    ' stresses is passed on to the caller, so the stage does not go on with
                    ' partial pressures.
                    Try
                        Calculate_GWT_FShyd(MyST.Pwp, n, DS, MyI.UnitSystem, tempUserCode, P3)
                    Catch ex As Exception
                    End Try

                End If


            Case 4

                MyST.MyXML.Add_SimpleText("User defined water pressures are assumed for stage: " & MyST.Name)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.D User defined water pressures")
                ' Mode 4 applies the user-defined pressures directly, with no seepage calculation.
                Water_Custom(n, MyW, MyST, MyScratch)

            Case 5
                MyST.MyXML.Add_SimpleText("Balanced water pressure (at bottom of wall) analysis for stage: " & MyST.Name)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.E balanced water pressures")
                ' Mode 5 is the balanced method without wall thickness; mode 6 below includes it.
                Water_Balanced1D(n, MyW, MyST, MyGWT, DS, MyScratch)
            Case 6
                MyST.MyXML.Add_SimpleText("Balanced water pressure with wall thickness (at bottom of wall) analysis for stage: " & MyST.Name)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & "3.1.E balanced water pressures with wall thickness")
                Water_Balanced1D_WithWallThickness(n, MyW, MyST, MyGWT, DS, MyScratch)
        End Select
        ' The gradient calculation runs after every mode, using the wall instance, and any
        ' exception from it is discarded.
        Try
            HydraulicGradient_Calculate(MyW, n, MyGWT, MyI, MyWinst, MyST, DS)
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Module
