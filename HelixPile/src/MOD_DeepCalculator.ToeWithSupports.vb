' Toe embedment optimization of a wall braced by supports (the braced counterpart of Optimize_ToeEmbedment_NoSupports).
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Deepens the toe of the braced wall at stage MyN one Toe_DL step per pass (wall length floored to 0.5, metric
        ''' 0.25) and recalculates the stage with supports MySP, until ToeFS reaches the braced target MyR.Toe_FS and the
        ''' axial-geotechnical (ratio at most 1) and hydraulic (FShyd at least 1.5) checks pass when they drive the
        ''' optimization. False after 100 passes, when the toe would come within 5 (metric 1) of the project bottom or when
        ''' the wall cannot be rebuilt. On success the wall length is copied to the stage's wall.
        ''' </summary>
        Public Shared Function Optimize_ToeEmbedment_withSupports(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As List(Of Stage), ByRef GWT As GroundWater, ByRef MyB As Boring,
                ByRef MySP As List(Of Support), ByRef MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByVal ImpactFromWindex1 As Integer, ByVal DSindex As Integer, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar,
                ByRef PBARBASE As Integer, ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
            ' Tin is the clearance kept above the project bottom. It is 1 when MyI.UnitSystem is 2
            ' or more, else 5. Div comes from DS.ProjectInfo.UnitSystem being above 1.
            Dim Tin As Double = If(MyI.UnitSystem >= 2, 1.0, 5.0)
            Dim Div As Double = If(DS.ProjectInfo.UnitSystem > 1, 0.25, 0.5)
            Dim Iter As Integer = 0
            ' One conventional pass runs before the loop. It fills RES.EL, iExc, ToeFS and ReqToe
            ' for the current wall, and the starting bottom is read from them.
            Conventional_Method(MyN, MyW, ST(MyN), MySP, ST(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1,
                                DSindex, 0, Nothing, UseCustomLineMode, ST(MyN).MyXML, MyFRM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
            Dim Bot As Double = MyW.RES.EL(MyW.RES.iExc(MyN))
            ' When the stage already reached FS 1, the search starts below its required toe. For
            ' example, an excavation node at EL -10 with ReqToe 4 starts at -14.
            If ST(MyN).ToeFS >= 1 Then Bot -= ST(MyN).ReqToe
            ST(MyN).ToeFS = 1.0#
            ' ToeFS was just set to 1.0, so a braced target of 1.0 or less returns False before
            ' any pass.
            If ST(MyN).ToeFS >= MyR.Toe_FS Then Return False
            Do
                Iter += 1
                If Iter > 100 Then Exit Do
                ' The step is never smaller than Div, so every pass lowers the floored bottom by
                ' at least one Div.
                Bot = Math.Round(Bot - Math.Max(MyR.Toe_DL, Div), 2)
                ' Rounding to 3 places before dividing stops a length such as 14.4999 from
                ' flooring a whole Div short. Example: Top 0, Bot -14, Toe_DL 0.7, Div 0.5 gives
                ' Bot -14.7, then L = Int(29.4)·0.5 = 14.5.
                MyW.RES.L = Math.Round(Int(Math.Round(MyW.RES.Top - Bot, 3) / Div) * Div, 3)
                ' Bot is rebuilt from the floored length, so in that example it becomes -14.5.
                Bot = MyW.RES.Top - MyW.RES.L
                ' This is set before the bottom check, so an exit still leaves the stage holding
                ' the last bottom tried.
                ST(MyN).WallBottomActive = Bot
                If Bot < MyI.Bottom + Tin Then Exit Do
                Try
                    SetUpWallElevationsNew(MySP, DS.Staging(Windex), MyB, DS, Windex, True, P3)
                Catch ex As Exception
                    ' A wall that cannot be rebuilt ends the search, and the function returns
                    ' False.
                    Exit Do
                End Try
                ' The node set changed, so the results are resized for every stage, not only MyN.
                RedimensionWallParameters(MyW, ST.Count - 1, DS, False, -1, Windex, DS.Staging(Windex).MyWall, P3)
                ' A failure while setting groundwater elevations is ignored, and the pass
                ' continues.
                Try
                    Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.GetNumberOfStages, DS, 0)
                Catch ex As Exception
                End Try
                ' Pressures, spring strengths and the stage-0 at-rest springs are rebuilt in this
                ' order for the new length before the stage is recalculated.
                CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, ST(MyN), GWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, DS.Staging(Windex).MyWall, MyScratch, P3)
                SetUp_SoilSpringStrengths(MyB, MyW, ST, GWT, MySoils, tempUserCode, DS, True, Windex, UseCustomLineMode, True, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
                SetUp_SoilSprings_AtRest(0, MyW)
                Reset_SoilSprings(0, MyW)
                Calc_Message = "Optimizing toe embedment (braced wall) for Stage " & MyN & vbCrLf
                Calc_Message += "Previous Iteration " & Iter - 1 & ", Wall bottom EL= " & Math.Round(Bot, 3) & ", FS= " & Math.Round(ST(MyN).ToeFS, 3) & vbCrLf
                Calc_Message += "Performing iteration " & Iter
                Dim iBase As Integer = PBARBASE
                CalculateStage(MyN, MyW, ST(MyN), MySP, DS.Staging(Windex).S(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1,
                               DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
                ' CalculateStage receives PBARBASE by reference. Restoring it makes each pass
                ' report progress from the same base.
                PBARBASE = iBase
                If ST(MyN).Use_FS_AxialGeotech_ForOpt Then
                    ' Axial forces for stage MyN are refreshed before the capacity check reads
                    ' them. A ratio above 1 skips the FS test and deepens the wall again.
                    MyW.SetMaxMinAxialForces(MyN)
                    PileSettings(0).WallAxialGeotechCapacityCalcs(MyN, DS, Windex, ST(MyN).DR_Side, PileSettings(0), MyB, MySoils, PileSettings(0).UseBonds, MyScratch, P3)
                    If MyW.RAT_PileComp(MyN) > 1.0# Then Continue Do
                End If
                ' The hydraulic limit applies only when FShyd was actually calculated for this
                ' stage.
                If ST(MyN).USE_FS_HYD_ForOpt AndAlso ST(MyN).FShydIsCalculated AndAlso ST(MyN).FShyd < 1.5 Then Continue Do
                If ST(MyN).ToeFS >= MyR.Toe_FS Then
                    ' Only on success is the length copied to the stage's wall. Otherwise
                    ' MyW.RES.L keeps the last tried length, and the stage wall keeps its old one.
                    DS.Staging(Windex).MyWall.L = MyW.RES.L
                    Return True
                End If
            Loop
            Return False
        End Function
    End Class

    Partial Public Class DeepCalculationManager
        ''' <summary>The braced-wall toe optimization of DeepCalculatorSimple.</summary>
        Private Function Optimize_ToeEmbedment_withSupports(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As List(Of Stage), ByRef GWT As GroundWater, ByRef MyB As Boring,
                ByRef MySP As List(Of Support), ByRef MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByVal ImpactFromWindex1 As Integer, ByVal DSindex As Integer, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar,
                ByRef PBARBASE As Integer, ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
            ' All arguments are forwarded unchanged. The ByRef ones pass through, so changes reach
            ' the caller.
            Return DeepCalculatorSimple.Optimize_ToeEmbedment_withSupports(MyN, MyW, ST, GWT, MyB, MySP, MyR, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1,
                                                                          DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, MyScratch, P3)
        End Function
    End Class
End Module
