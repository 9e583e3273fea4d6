' Estimates soil parameters from SPT blow counts, and also holds command handlers that adjust or
' optimize design sections. EstimateSoilFromSPT turns one blow count at one elevation into a soil
' record, using a three-point SPT record, groundwater and an SVE value at that point.
' EstimateSoilLayerFromSPT and AddSPTsoilsToList pick the SPT points whose depth falls inside a
' boring layer and run EstimateSoilFromSPT on each. SetAverageSoilFromList then merges those
' results into one soil. SetBoringAndAverageSoilsSPT does this layer by layer, while
' EstimateSoilsForLayersFromSPT does it once per soil index. Voice-command results enter through
' HandlePerformCommands and go either to a wall-embedment optimization that writes through a
' scratch writer, or to a full redesign whose notes are written to a text file and opened in
' Notepad.
#Region "Imports"

Imports DevExpress.Utils
Imports DevExpress.XtraReports.Parameters
Imports GMap.NET
Imports Microsoft.Office.Interop
Imports Microsoft.SqlServer
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

#End Region 'Imports


Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters
        ''' <summary>
        ''' With OptCheckIfApplicable on, only conventional sections are changed, and only walls
        ''' that have a stage using ToeFixity_AASHTO_2020 drive pressure. With it off, every wall is
        ''' checked. In both branches a wall whose DFrictionType is 0 keeps its settings, and a
        ''' changed wall gets the same three settings.
        ''' </summary>
        Public Sub Apply_AASHTO17_GSBTW2_WallFriction(ByRef DS As MOD_DesignSection.DesignSection, OptCheckIfApplicable As Boolean)

            If OptCheckIfApplicable Then
                If DS.UseConventional Then
                    Dim HasGS_BTW As Boolean
                    For nWALL As System.Int32 = 0 To DS.GetNumberOfWalls()
                        ' The flag is cleared for each wall so that a match found on one wall does
                        ' not carry over to the next.
                        HasGS_BTW = False
                        For nS As System.Int32 = 0 To DS.GetNumberOfStages()
                            If DS.Staging(nWALL).S(nS).Drive_PressureMethod = LateralPressureMethods.ToeFixity_AASHTO_2020 Then
                                HasGS_BTW = True
                                Exit For
                            End If
                        Next
                        If DS.Staging(nWALL).MyWall.DFrictionType > 0 And HasGS_BTW Then
                            DS.Staging(nWALL).MyWall.DFrictionType = 1
                            DS.Staging(nWALL).MyWall.DFR_AP = 0
                            DS.Staging(nWALL).MyWall.OptUseDifferentActiveDelta = True
                        End If
                    Next
                End If
            Else
                For nWALL As System.Int32 = 0 To DS.GetNumberOfWalls()
                    If DS.Staging(nWALL).MyWall.DFrictionType > 0 Then
                        DS.Staging(nWALL).MyWall.DFrictionType = 1
                        DS.Staging(nWALL).MyWall.DFR_AP = 0
                        DS.Staging(nWALL).MyWall.OptUseDifferentActiveDelta = True
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Sets STAT_Use on section nDES and on every other section that links straight to it
        ''' (LinkToDesignSection true and LinkIndex equal to nDES). A section linked only through
        ''' another linked section is not changed.
        ''' </summary>
        Public Sub ApplyStatistical(nDES As Integer, ByRef DS() As MOD_DesignSection.DesignSection, VAL As Boolean)
            DS(nDES).STAT_Use = VAL
            For n As Integer = 0 To DS.GetUpperBound(0)
                If n <> nDES Then
                    If DS(n).LinkToDesignSection Then
                        If DS(n).LinkIndex = nDES Then DS(n).STAT_Use = VAL
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Reason code -98 is tested before -100, so a command that carries both codes goes to
        ''' HandleOptimize.
        ''' </summary>
        Public Sub HandlePerformCommands(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult,
                                         ByRef DS() As MOD_DesignSection.DesignSection,
                                         ByRef DSindex As Int32,
                                         ByRef MyN As Int32,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If MyVC.MyReasonActs.Contains(-98) Then
                HandleOptimize(MyVC, DS, DSindex, P3)
            ElseIf MyVC.MyReasonActs.Contains(-100) Then
            End If
        End Sub
        Public Sub HandleOptimize(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult,
                                         ByRef DS() As MOD_DesignSection.DesignSection,
                                         ByRef DSindex As Int32,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Code -50 selects the embedment optimization of the current section. Without it, the
            ' whole parent section is redesigned.
            If MyVC.MyReasonActs.Contains(-50) Then
                HandleOptimizeWallEmbedment(MyVC, DS, DSindex, P3)
            Else
                OptimizeDesignSections(DS, DSindex, P3)
            End If
        End Sub
        Public Sub OptimizeDesignSections(ByRef DS() As MOD_DesignSection.DesignSection,
                                              ByRef DSindex As Int32,
                                              ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' The redesign works on the parent section resolved by GetMyDSparent, not on DSindex
            ' itself. The index, the notes and the results file name all use that parent.
            Dim DSparent As Int32 = GetMyDSparent(DS, DSindex)
            Dim str1 As String
            Dim str2 As String
            Dim MyID As Int32
            Dim MyNotes As String
            MyID = 5221
            ' str1 and str2 become the prompt and caption of the Yes/No box below. MyNotes starts
            ' with a header that holds the parent index and its name.
            str1 = lstr(MyID)
            MyID = 5000
            str2 = lstr(MyID)
            MyNotes = lstr(5222) & DSparent & lstr(5223) & P3.DesignSections(DSparent).Name & vbCrLf
            Dim C As MsgBoxResult = MsgBox(str1, MsgBoxStyle.YesNo, str2)
            If C = MsgBoxResult.Yes Then
                ' Runs only when the user answers Yes; otherwise nothing is redesigned or written.
                Call MOD_Redesign.Redesign_DesignSection_All(DS(DSparent), DS(DSparent).DEEP_RED, DSparent, MyNotes, P3, False)
                ' Closes anything still open on file number 195 first, since FileOpen on a number
                ' already in use raises an error.
                FileClose(195)
                Dim FILE As String
                FILE = GetDeepEXDocumentsFolder()
                ' For parent 3 the file is OptimizationResults_3.TXT inside the temporary folder
                ' under the documents folder. OpenMode.Output replaces any earlier file of that
                ' name.
                FILE = FILE & "\" & TemporaryFilesDirectory & "OptimizationResults_" & DSparent & ".TXT"
                FileOpen(195, FILE, OpenMode.Output)
                PrintLine(195, MyNotes)
                FileClose(195)
                ' Notepad is started without waiting, so this method returns while the file is
                ' still open in the editor.
                Dim PROG As New Process With {.StartInfo = New ProcessStartInfo("notepad.exe", FILE)}
                PROG.Start()
            End If
        End Sub
        Public Sub HandleOptimizeWallEmbedment(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult,
                                         ByRef DS() As MOD_DesignSection.DesignSection,
                                         ByRef DSindex As Int32,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' wINDEX starts at -1. Code 125 picks wall 0 and code 126 picks wall 1, and 126 wins
            ' when both are present because it is tested last. Math.Max turns the -1 into 0, so
            ' with neither code wall 0 is optimized.
            Dim wINDEX As Int32 = -1
            Dim MyScratch As MOD_ScratchWriter.ScratchWriter
            If MyVC.MyReasonActs.Contains(125) Then
                wINDEX = 0
            End If
            If MyVC.MyReasonActs.Contains(126) Then
                wINDEX = 1
            End If
            wINDEX = Math.Max(wINDEX, 0)
            ' The scratch file is opened for DSindex before the optimization and closed after it,
            ' and the optimization gets the same writer.
            MyScratch = New MOD_ScratchWriter.ScratchWriter
            MyScratch.StartFile(DSindex)
            OptimizeWallEmbedment(DS(DSindex), wINDEX, DSindex, MyScratch, P3)
            MyScratch.CloseFile()
        End Sub
        ''' <summary>
        ''' Does nothing unless the section uses the conventional method.
        ''' </summary>
        Public Sub OptimizeWallEmbedment(ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef wINDEX As Int32,
                                         ByRef DSindex As Int32,
                                         ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'INITIALIZE VALUES AND OBJECTS.
            If DS.UseConventional Then
                Dim DM As New MOD_DeepCalculator.DeepCalculationManager
                Dim RESULTADO As Int32 = 0
                Dim nWalls As Int32 = DS.GetNumberOfWalls()
                Dim wIndexAux As Int32 = -1
                ' NV gets one slot per stage index from 0 to GetNumberOfStages, and every slot
                ' starts at -1.
                Dim NV(DS.GetNumberOfStages()) As Int32
                For n As Int32 = 0 To NV.GetUpperBound(0)
                    NV(n) = -1
                Next
                Dim SL_orig As List(Of MODsoils.Soil)
                Dim SOILINIT_CODE As MOD_SoilCodes.General_SoilCode
                Dim CURV As TextBox
                Dim TBVOL As TextBox
                Dim PROG As ProgressBar
                ' SL_orig holds copies of the project soils made through CopyTo, and the same list
                ' is handed to Optimize_ToeEmbedment in two argument positions.
                SL_orig = New List(Of MODsoils.Soil)
                For n As Int32 = 0 To P3.Soils.Count - 1
                    SL_orig.Add(New MODsoils.Soil(False))
                    P3.Soils(n).CopyTo(SL_orig(n), False, False)
                Next
                SOILINIT_CODE = New MOD_SoilCodes.General_SoilCode()
                Reset_SoilCode(SOILINIT_CODE)
                ' The text boxes and the progress bar are new controls that belong to no form, so
                ' whatever the optimizer writes to them is not shown.
                CURV = New TextBox()
                TBVOL = New TextBox()
                PROG = New ProgressBar()
                DM.Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, wINDEX, SL_orig, SOILINIT_CODE, DS,
                                         CURV, wIndexAux, DSindex, TBVOL, PROG, RESULTADO, DS.UseCustomLineMode, Nothing, NV,
                                         SL_orig, MyScratch, P3)

            End If

        End Sub

        ''' <summary>
        ''' Builds a new soil from a copy of SOILinit at elevation MyEL, then applies each SPT
        ''' estimate that SL_EQ turns on: friction, undrained strength, OCR, and stiffness with unit
        ''' weights. Properties that no enabled estimate touches keep the values from SOILinit.
        ''' </summary>
        Public Function EstimateSoilFromSPT(ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef B As MOD_BoringClass.Boring,
                                            ByRef SoilType As Int32,
                                            ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations,
                                            ByRef SPTval As Double,
                                            ByRef MyEL As Double,
                                            ByRef SOILinit As MODsoils.Soil,
                                            ByRef MySoils As List(Of MODsoils.Soil),
                                            ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                            ByRef P3 As MOD_3D_Project.Project3D_Deep) As MODsoils.Soil
            Dim NUEVO As New MODsoils.Soil(False)
            NUEVO.SoilType = SoilType
            ' Depth is measured below the general ground surface at B.X, e.g. a surface at 100
            ' and MyEL 92 gives 8.
            Dim MySPTel As Double = Y_SurfaceGeneral(0, B.X, DS, P3) - MyEL
            SOILinit.CopyTo(NUEVO, False, False)
            NUEVO.Model = 1
            Dim SOILINIT_CODE = New MOD_SoilCodes.General_SoilCode()
            Reset_SoilCode(SOILINIT_CODE)
            Dim DP_REC As New MOD_SPT.SPT_Record
            ' Three points 0.5 apart with the same blow count surround the target depth, e.g.
            ' depth 8 gives 7.5, 8 and 8.5, all with the same SPT. A lookup at MySPTel therefore
            ' sees a uniform value.
            ReDim DP_REC.DP(2)
            DP_REC.DP(0).Z = MySPTel - 0.5
            DP_REC.DP(1).Z = MySPTel
            DP_REC.DP(2).Z = MySPTel + 0.5
            DP_REC.DP(0).SPT = SPTval
            DP_REC.DP(1).SPT = SPTval
            DP_REC.DP(2).SPT = SPTval
            ' Water pressure is the head of groundwater above MyEL times the stage-0 water unit
            ' weight and ConvG. For water at 95 and MyEL 92 the head is 3; water below MyEL gives
            ' 0.
            Dim WaterElevation As Double = Water_EL(0, B.X, DS, 0, Nothing)
            Dim WaterPressure As Double = Math.Max(WaterElevation - MyEL, 0.0) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            ' The SVE result at this point is the y_StraightLine value passed to every SPT
            ' correlation below.
            Dim y_StraightLine As Double = SVE(Slabs, 0, B.X, MyEL, WaterElevation, WaterPressure, B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SOILINIT_CODE, False, P3)
            ' Friction is estimated only when an SPT friction equation is chosen (index above 0),
            ' and here it is always requested in degrees (IsRad False).
            If SL_EQ.SoilFrictionSPT_Equation > 0 Then
                Dim XMLres As New MOD_XmlResults.MyXML_Result
                Dim Out1 As Double
                Dim Out2 As Double
                Dim Out3 As Double
                NUEVO.FR = DP_REC.SetFrictionAtElevation(MySPTel, NUEVO, y_StraightLine, SOILINIT_CODE, SL_EQ.SoilFrictionSPT_Equation, False, DS.ProjectInfo, XMLres, Out1, Out2, Out3, 0)
            End If
            If SL_EQ.EstimateSu_FromSPT Then
                ' Only soil type 1 gets Su, and it is also reclassed as alluvial clay. This
                ' reclassing decides the later branches, e.g. the loess test for SoilClay and the
                ' class picked in EstimateSoilE_GTfromSPT.
                If SoilType = 1 Then
                    Dim XMLres As New MOD_XmlResults.MyXML_Result
                    NUEVO.SoilType = SoilClass.Soil_Clay_Alluvium
                    ' The strength from SetUndrainedStrengthAtElevation is divided by ConvC before
                    ' it is stored.
                    NUEVO.Su = DP_REC.SetUndrainedStrengthAtElevation(MySPTel, NUEVO, y_StraightLine, SOILINIT_CODE, XMLres, DS.ProjectInfo) / DS.ProjectInfo.ConvC
                    Dim IP As Double = DP_REC.PlasticityIndexClaySPT(SPTval)
                    NUEVO.FRcv = Math.Round(Soil_EST_FRcvClays(IP, True), 1)
                    ' Peak friction is atan(tan(FRcv)/1.5) in degrees. For FRcv 30, tan gives
                    ' 0.577, dividing by 1.5 gives 0.385, and atan gives 21.1.
                    NUEVO.FRpeak = Math.Round(Math.Atan(Math.Tan(NUEVO.FRcv * Math.PI / 180) / 1.5) * 180 / Math.PI, 1)
                End If
            End If
            Dim OCRfromSPT As Boolean = False
            If SL_EQ.EstimateKoOCR_FromSPT Then
                ' OCR is estimated only for sand, silt and clay. OCRfromSPT records that it was
                ' set here so the stiffness step can keep it.
                If SoilType = SoilClass.Soil_Sand Or
                        SoilType = SoilClass.Soil_Silt Or SoilType = SoilClass.SoilClay Then
                    Dim XMLres As New MOD_XmlResults.MyXML_Result
                    Dim Ko0_ref As Double
                    NUEVO.OCR = DP_REC.SetOCRatElevation(MySPTel, NUEVO, y_StraightLine, Ko0_ref, y_StraightLine, P3.GeneralInfo)
                    OCRfromSPT = True
                    Ko_MayneKullhawy_1982_Sands(NUEVO.OCR, NUEVO.FR, False)
                End If
            End If
            If SL_EQ.EstimateE_FromSPT Then
                ' OCR is saved because the E routine sets it to 1.0. If OCR did not come from the
                ' SPT here, that 1.0 stays.
                Dim OCRsave As Double = NUEVO.OCR
                EstimateSoilE_GTfromSPT(NUEVO, SPTval, DS.ProjectInfo.UnitSystem)
                If OCRfromSPT Then NUEVO.OCR = OCRsave
                ' Clay whose description contains "loess" in any case has both unit weights cut by
                ' 10% and rounded to RoundF decimals, e.g. 18.0 becomes 16.2.
                If NUEVO.SoilType = SoilClass.SoilClay AndAlso NUEVO.Description.ToLower.Contains("loess") Then
                    'LOESS
                    NUEVO.gd *= 0.9
                    NUEVO.gt *= 0.9
                    NUEVO.gd = Math.Round(NUEVO.gd, DS.ProjectInfo.RoundF)
                    NUEVO.gt = Math.Round(NUEVO.gt, DS.ProjectInfo.RoundF)
                End If

            End If
            Return NUEVO
        End Function
        ''' <summary>
        ''' Follows the same steps as EstimateSoilFromSPT but at MyX instead of the boring's X, and
        ''' returns only friction, in radians when IsRad is set. At or above the general surface
        ''' (depth 0 or less), and when no friction equation is chosen, it returns the friction
        ''' copied from SOILinit.
        ''' </summary>
        Public Function EstimateSoilFrictionFromSPT(ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef B As MOD_BoringClass.Boring,
                                            ByRef SoilType As Int32,
                                            ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations,
                                            ByRef SPTval As Double,
                                            ByRef MyEL As Double,
                                            ByRef SOILinit As MODsoils.Soil,
                                            ByRef MySoils As List(Of MODsoils.Soil),
                                            ByRef MyX As Double,
                                            ByRef IsRad As Boolean,
                                            ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                            ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim NUEVO As New MODsoils.Soil(False)
            NUEVO.SoilType = SoilType
            Dim MySPTel As Double = Y_SurfaceGeneral(0, MyX, DS, P3) - MyEL
            SOILinit.CopyTo(NUEVO, False, False)
            If MySPTel <= 0 Then
                Return NUEVO.FR
            End If
            NUEVO.Model = 1
            Dim SOILINIT_CODE = New MOD_SoilCodes.General_SoilCode()
            Reset_SoilCode(SOILINIT_CODE)
            Dim DP_REC As New MOD_SPT.SPT_Record
            ReDim DP_REC.DP(2)
            DP_REC.DP(0).Z = MySPTel - 0.5
            DP_REC.DP(1).Z = MySPTel
            DP_REC.DP(2).Z = MySPTel + 0.5
            DP_REC.DP(0).SPT = SPTval
            DP_REC.DP(1).SPT = SPTval
            DP_REC.DP(2).SPT = SPTval
            Dim WaterElevation As Double = Water_EL(0, MyX, DS, 0, Nothing)
            Dim WaterPressure As Double = Math.Max(WaterElevation - MyEL, 0.0) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Dim y_StraightLine As Double = SVE(Slabs, 0, MyX, MyEL, WaterElevation, WaterPressure, B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SOILINIT_CODE, False, P3)
            If SL_EQ.SoilFrictionSPT_Equation > 0 Then
                Dim XMLres As New MOD_XmlResults.MyXML_Result
                Dim Out1 As Double
                Dim Out2 As Double
                Dim Out3 As Double
                NUEVO.FR = DP_REC.SetFrictionAtElevation(MySPTel, NUEVO, y_StraightLine, SOILINIT_CODE, SL_EQ.SoilFrictionSPT_Equation, IsRad, DS.ProjectInfo, XMLres, Out1, Out2, Out3, 0)
            End If

            Return NUEVO.FR
        End Function

        ''' <summary>
        ''' Each of the four handled soil classes gets its own relative density for the E estimate
        ''' and its own index for the unit-weight estimate (0 for sand and silt, 1 for clay, 2 for
        ''' alluvial clay), and gd is set equal to gt. Clay also gets c as one tenth of the SPT Su
        ''' estimate. Other classes keep E, c and unit weights unchanged.
        ''' </summary>
        Public Sub EstimateSoilE_GTfromSPT(ByRef SL As MODsoils.Soil, ByRef nSPT As Double, UnitSystem As Int32)

            Dim UnitSystemSave As Int32 = UnitSystem
            Dim RelativeDensity As Double
            Select Case SL.SoilType
                Case SoilClass.Soil_Sand
                    RelativeDensity = 0.4
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, RelativeDensity, UnitSystemSave)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 0, UnitSystemSave)
                    SL.gd = SL.gt
                Case SoilClass.Soil_Silt
                    RelativeDensity = 0.35
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, RelativeDensity, UnitSystemSave)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 0, UnitSystemSave)
                    SL.gd = SL.gt
                Case SoilClass.SoilClay
                    RelativeDensity = 0.45
                    SL.c = Soil_EST_Su_Nspt(nSPT, UnitSystemSave) * 0.1
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, RelativeDensity, UnitSystemSave)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 1, UnitSystemSave)
                    SL.gd = SL.gt
                Case SoilClass.Soil_Clay_Alluvium
                    RelativeDensity = 0.5
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, RelativeDensity, UnitSystemSave)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 2, UnitSystemSave)
                    SL.gd = SL.gt
            End Select
            ' rEur and OCR are set for every class, including classes the Select does not handle.
            SL.rEur = 3.0
            ' When EstimateSoilFromSPT runs this with its E option on, it puts back any OCR it
            ' set earlier from the SPT after this call.
            SL.OCR = 1.0
        End Sub
        ''' <summary>
        ''' Uses the SPT points whose depth lies in the window from yS-EL1 (inclusive) to yS-EL2
        ''' (exclusive), so EL1 is the higher elevation. For yS 100, EL1 95 and EL2 88, depths from
        ''' 5 up to just under 12 count. With no point in the window, the result is a plain copy of
        ''' MySLinitial that keeps its TAG.
        ''' </summary>
        Public Function EstimateSoilLayerFromSPT(ByRef MySLinitial As MODsoils.Soil,
                                                 ByRef EL1 As Double,
                                                 ByRef EL2 As Double,
                                                 ByRef SPT_REC As MOD_SPT.SPT_Record,
                                                 ByRef DS As MOD_DesignSection.DesignSection,
                                                 ByRef B As MOD_BoringClass.Boring,
                                                 ByRef SoilType As Int32,
                                                 ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations,
                                                 ByRef MySoils As List(Of MODsoils.Soil),
                                                 ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                                 ByRef P3 As MOD_3D_Project.Project3D_Deep) As MODsoils.Soil
            EstimateSoilLayerFromSPT = New MODsoils.Soil(False)
            MySLinitial.CopyTo(EstimateSoilLayerFromSPT, False, False)
            Dim SL As New List(Of MODsoils.Soil)
            Dim yS As Double = Y_SurfaceGeneral(0, B.X, DS, P3)
            For N As Int32 = 0 To SPT_REC.DP.GetUpperBound(0)
                If SPT_REC.DP(N).Z >= yS - EL1 And SPT_REC.DP(N).Z < yS - EL2 Then
                    Dim SL1 As New MODsoils.Soil(False)
                    ' The elevation is rebuilt as yS minus the record depth, and
                    ' EstimateSoilFromSPT measures depth below the same general surface, so the
                    ' record depth is kept.
                    SL1 = EstimateSoilFromSPT(DS, B, SoilType, SL_EQ, SPT_REC.DP(N).SPT, yS - SPT_REC.DP(N).Z, MySLinitial, MySoils, Slabs, P3)
                    SL.Add(SL1)
                End If
            Next
            If SL.Count > 0 Then
                ' The averaged soil is a new record, so it gets a fresh tag.
                EstimateSoilLayerFromSPT = SetAverageSoilFromList(SL, SL_EQ, SoilType, MySLinitial)
                EstimateSoilLayerFromSPT.TAG = MODsoils.Soil.GetNextTag
            End If
            Return EstimateSoilLayerFromSPT
        End Function
        ''' <summary>
        ''' Starts from a copy of SOILINIT, so every property other than FR, c, Su, E, gd and gt
        ''' keeps SOILINIT's value. FR, c and E (and Su for alluvial clay) are moved from their mean
        ''' to the value at RANGE_PERCENT of a distribution with the list's mean and standard
        ''' deviation; unit weights stay at their mean. An empty list returns the unchanged copy.
        ''' </summary>
        Public Function SetAverageSoilFromList(ByRef SL As List(Of MODsoils.Soil), ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef SOILTYPE As Int32, ByRef SOILINIT As MODsoils.Soil) As MODsoils.Soil
            SetAverageSoilFromList = New MODsoils.Soil(False)
            SOILINIT.CopyTo(SetAverageSoilFromList, False, False)
            If SL.Count > 0 Then
                ' N is an upper bound, so each array holds exactly SL.Count values.
                Dim N As Int32 = SL.Count - 1
                Dim E(N) As Double
                Dim F(N) As Double
                Dim S(N) As Double
                Dim C(N) As Double
                Dim gt(N) As Double
                Dim gd(N) As Double
                For d As Int32 = 0 To SL.Count - 1
                    E(d) = SL(d).E
                    F(d) = SL(d).FR
                    C(d) = SL(d).c
                    S(d) = SL(d).Su
                    gt(d) = SL(d).gt
                    gd(d) = SL(d).gd

                Next
                SetAverageSoilFromList.FR = MOD_Statistics.GetAverage(F)
                SetAverageSoilFromList.c = MOD_Statistics.GetAverage(C)
                SetAverageSoilFromList.Su = MOD_Statistics.GetAverage(S)
                SetAverageSoilFromList.E = MOD_Statistics.GetAverage(E)
                SetAverageSoilFromList.gd = MOD_Statistics.GetAverage(gd)
                SetAverageSoilFromList.gt = MOD_Statistics.GetAverage(gt)
                Dim std_E As Double = MOD_Statistics.GetStandardDeviation(E)
                Dim std_FR As Double = MOD_Statistics.GetStandardDeviation(F)
                Dim std_C As Double = MOD_Statistics.GetStandardDeviation(C)
                Dim std_S As Double = MOD_Statistics.GetStandardDeviation(S)
                Dim std_gt As Double = MOD_Statistics.GetStandardDeviation(gt)
                Dim std_gd As Double = MOD_Statistics.GetStandardDeviation(gd)
                Dim CDF As Double
                ' RANGE_PERCENT is a percentage; 20 gives a cumulative probability of 0.2.
                CDF = SL_EQ.RANGE_PERCENT / 100

                SetAverageSoilFromList.FR = CDbl(MOD_Statistics.xAtCumulativeDensityFunction(SetAverageSoilFromList.FR, std_FR, CDF))
                SetAverageSoilFromList.FR = Math.Max(0.0, SetAverageSoilFromList.FR)
                SetAverageSoilFromList.c = CDbl(MOD_Statistics.xAtCumulativeDensityFunction(SetAverageSoilFromList.c, std_C, CDF))
                SetAverageSoilFromList.c = Math.Max(0.0, SetAverageSoilFromList.c)
                If SOILTYPE = SoilClass.Soil_Clay_Alluvium Then
                    SetAverageSoilFromList.Su = CDbl(MOD_Statistics.xAtCumulativeDensityFunction(SetAverageSoilFromList.Su, std_S, CDF))
                    ' Su for alluvial clay never falls below one third of the mean, e.g. a mean of
                    ' 60 gives a floor of 20. Su for other types stays at the plain mean.
                    SetAverageSoilFromList.Su = Math.Max(SetAverageSoilFromList.Su, MOD_Statistics.GetAverage(S) / 3)
                End If
                SetAverageSoilFromList.E = CDbl(MOD_Statistics.xAtCumulativeDensityFunction(SetAverageSoilFromList.E, std_E, CDF))
                ' E, like FR and c, is clamped at zero after the shift.
                SetAverageSoilFromList.E = Math.Max(0.0, SetAverageSoilFromList.E)

            End If
            Return SetAverageSoilFromList
        End Function
        ''' <summary>
        ''' B_out and MySoilsOut are rebuilt from B_in by SetBoringWithIndependentLayers. Then each
        ''' 1-based layer replaces its soil in MySoilsOut with an SPT estimate over its elevation
        ''' range. Location and SVE context come from B_in and MySoilsIn, and a later layer sharing
        ''' a LayerIndx overwrites the earlier result.
        ''' </summary>
        Public Sub SetBoringAndAverageSoilsSPT(ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef B_in As MOD_BoringClass.Boring,
                                               ByRef B_out As MOD_BoringClass.Boring,
                                               ByRef SPT_REC As MOD_SPT.SPT_Record,
                                               ByRef MySoilsIn As List(Of MODsoils.Soil),
                                               ByRef MySoilsOut As List(Of MODsoils.Soil),
                                               ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                               ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim BOTEL As Double = DS.ProjectInfo.Bottom
            B_out = B_in.SetBoringWithIndependentLayers(MySoilsIn, MySoilsOut)
            Dim DC As New DeepCommandCenters
            Dim nL As Int32 = B_out.Nlayers()
            ' A layer's bottom is the top of the next layer, and the last layer ends at the
            ' project bottom elevation.
            For L As Int32 = 1 To nL
                Dim E1 As Double = B_out.MyLayers(L).EL
                Dim E2 As Double
                If L < nL Then
                    E2 = B_out.MyLayers(L + 1).EL
                Else
                    E2 = BOTEL
                End If
                MySoilsOut(B_out.MyLayers(L).LayerIndx) = DC.EstimateSoilLayerFromSPT(MySoilsOut(B_out.MyLayers(L).LayerIndx), E1, E2, SPT_REC, DS, B_in,
                                                                                      MySoilsOut(B_out.MyLayers(L).LayerIndx).SoilType,
                                                                                      DS.Soil_Equation,
                                                                                      MySoilsIn, Slabs, P3)

            Next
        End Sub

        ''' <summary>
        ''' Unlike SetBoringAndAverageSoilsSPT, this gathers SPT estimates from every layer that
        ''' uses the same soil index and averages them into one soil, which replaces MySoils at that
        ''' index. A soil with no SPT points in any of its layers is left unchanged.
        ''' </summary>
        Public Sub EstimateSoilsForLayersFromSPT(ByRef B As MOD_BoringClass.Boring,
                                                 ByRef DS As MOD_DesignSection.DesignSection,
                                                 ByRef MySoils As List(Of MODsoils.Soil),
                                                 ByRef SPT_REC As MOD_SPT.SPT_Record,
                                                 ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations,
                                                 ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                                 ByRef p3 As MOD_3D_Project.Project3D_Deep)
            Dim NOTYPES As New List(Of Int32)
            Dim BOTEL As Double = DS.ProjectInfo.Bottom
            B.AddSoilTypesToSoilList(NOTYPES)
            Dim yS As Double = Y_SurfaceGeneral(0, B.X, DS, p3)

            For n As Int32 = 0 To NOTYPES.Count - 1
                Dim SLLout As New List(Of MODsoils.Soil)
                For L As Int32 = 1 To B.Nlayers()
                    ' NOTYPES is filled by AddSoilTypesToSoilList, and each entry is compared with
                    ' LayerIndx and used as an index into MySoils.
                    If B.MyLayers(L).LayerIndx = NOTYPES(n) Then
                        AddSPTsoilsToList(SLLout, B, DS, yS, L, MySoils, NOTYPES(n), SL_EQ, BOTEL, SPT_REC, Slabs, p3)
                    End If
                Next
                If SLLout.Count > 0 Then
                    ' The current MySoils entry serves as the base, so properties not averaged
                    ' keep their values.
                    MySoils(NOTYPES(n)) = SetAverageSoilFromList(SLLout, SL_EQ, MySoils(NOTYPES(n)).SoilType,
                                                             MySoils(NOTYPES(n)))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Appends one estimated soil for each SPT point in layer iL, using the same depth window
        ''' as EstimateSoilLayerFromSPT, with the layer bottom taken from the next layer or BOTel.
        ''' Nothing is appended when no point falls in the window.
        ''' </summary>
        Public Sub AddSPTsoilsToList(ByRef SL As List(Of MODsoils.Soil),
                                         ByRef B As MOD_BoringClass.Boring,
                                         ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef yS1 As Double,
                                         ByRef iL As Int32,
                                         ByRef MySoils As List(Of MODsoils.Soil),
                                         ByRef MySLindx As Int32,
                                         ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations,
                                         ByRef BOTel As Double,
                                         ByRef SPT_REC As MOD_SPT.SPT_Record,
                                         ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim E1 As Double = B.MyLayers(iL).EL
            Dim E2 As Double
            Dim SLnew As MODsoils.Soil
            If iL < B.Nlayers() Then
                E2 = B.MyLayers(iL + 1).EL
            Else
                E2 = BOTel
            End If
            For sp As Int32 = 0 To SPT_REC.DP.GetUpperBound(0)
                If SPT_REC.DP(sp).Z >= yS1 - E1 And SPT_REC.DP(sp).Z < yS1 - E2 Then
                    SLnew = New MODsoils.Soil(False)
                    ' The soil at MySLindx gives both the soil type and the base record for each
                    ' estimate.
                    SLnew = EstimateSoilFromSPT(DS, B, MySoils(MySLindx).SoilType,
                                                SL_EQ, SPT_REC.DP(sp).SPT, yS1 - SPT_REC.DP(sp).Z, MySoils(MySLindx), MySoils, Slabs, P3)
                    ' Each estimate gets its own tag before it is added to the list.
                    SLnew.TAG = MODsoils.Soil.GetNextTag
                    SL.Add(SLnew)
                End If
            Next

        End Sub

    End Class

End Module
