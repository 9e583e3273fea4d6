' Copies a design section's helical pile analysis settings onto the ribbon and panel controls, and
' handles the ribbon, list and menu events that change layers, water, wave and flood, start, code
' and structural settings. Most handlers first map the current section index nDesignSection to its
' parent through GetMyDSparent and write into Project3D.DesignSections. They then call
' ExamineAllLinks, refreshViews and Invalidate in that order, and those calls sit outside the Try
' blocks so they still run when the edit fails. UpdateHelicalPileAnalysisSettings hands its
' sub-objects to UpdateForRiskSettings, UpdateEXPbutton, UpdateDragMethodButton and UpdateDCPopts,
' so those helpers must match the same stored codes.
Imports Elegant.Ui
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils.Drawing
Imports DeepCore.GeoMath
Imports HelixPile.MOD_3D_Project
Imports DeepCore.GeometryDef
Imports DeepCore.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports DeepCore.WinForms
Imports DeepCore.Graphics
Imports DevExpress.XtraGrid.Views.Grid
Imports DeepCore.MathTools
Imports HelixPile.MOD_HelicalPilePileGrouping
Imports DevExpress.Utils
Imports HelixPile.MOD_HelicalPile
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Pushes every stored setting in H onto a control. Integer codes go straight into
    ''' SelectedIndex, so each stored code must match the item order of its combo box. Numbers reach
    ''' text boxes through implicit conversion to string.
    ''' </summary>
    Private Sub UpdateHelicalPileAnalysisSettings(ByRef H As Helical_Analysis_Settings)

        Me.CBX_BearingCapacityEQ.SelectedIndex = H.BearingCapEquation
        Me.CBX_BearingFormula.SelectedIndex = H.BearingCapacityFormulation
        Me.TOG_ConsideDisturbance.Pressed = H.ConsiderDisturbanceEffects
        Me.TOG_tipBearingFactors.Pressed = H.ConsiderCustomTipResponse
        Me.CHK_IncludeShaftResistance.Checked = H.IncludeShaftFriction
        Me.TXT_DFRP.Text = H.DFRP
        Me.TXT_DFRC.Text = H.DFRC
        Me.CHK_ADD_MULTIPLIERS.Checked = H.Use_AdditionalMultipliersOnShaft
        ' The panel follows the same flag as the checkbox, so the multiplier boxes appear only
        ' while additional shaft multipliers are in use.
        Me.PANEL_SHAFT_MULTIPLIERS.Visible = H.Use_AdditionalMultipliersOnShaft
        Me.TXT_MULT_COHESION.Text = H.MULT_Shaft_Cohesion
        Me.TXT_MULT_Friction.Text = H.MULT_Shaft_Friction
        Me.TXT_Cdens.Text = H.MyTB.Cmult
        Me.CHK_UseShaftDisturb.Checked = H.UseShaftDisturbanceFactor
        Me.TXT_ShaftDisturbC.Text = H.ShaftDistrurbanceFactor

        ' Adhesion mode 1 shows the single-factor panel, and modes 0 and 2 hide it. Any other
        ' value leaves Temp at its default False, so the panel is hidden then too.
        Me.CBX_Creductions.SelectedIndex = H.MyTB.Adhesion_Mode
        Dim Temp As Boolean
        Select Case H.MyTB.Adhesion_Mode
            Case 1
                Temp = True
            Case 0, 2
                Temp = False
        End Select
        Me.PAN_SingleFactorC.Visible = Temp
        Me.CBX_CylinderMethod.SelectedIndex = H.Shaft_Friction_Method
        Me.CBX_DrilledPile_MethodSideRock.SelectedIndex = H.DrilledPile_MethodSideRock

        Me.TXT_DesignTime.Text = H.TimeDesign
        Me.CBX_CORMETHOD.SelectedIndex = H.CorrosionApproach
        Me.CHK_ExamineCorrosion.Checked = H.ExamineDesignLife
        Me.TOG_Timber_WetFactor.Pressed = H.TimberPilesUseCMI

        Me.CHK_PerformSettlement.Checked = H.PerformSettlementAnalysis
        Me.CHK_SETTLE_USEOPT.Checked = H.Settlement_UseForOptimization
        Me.CHK_DefineCapfromPY.Checked = H.DefineCapFromSettlement
        Me.CHK_Settlement_IncludeCorrosion.Checked = H.Settlement_IncludeCorrosion
        Me.TXT_Rm.Text = H.Settlement_Shaft_RM
        Me.TXT_Settlement_Aeff.Text = H.Settlement_Aeffect
        Me.TXT_yMax.Text = H.Settlement_Ymax
        Me.LAB_DX1.Text = GeneralInfo.UnitD


        ' A head that is fixed for rotation maps to index 1, and a free head maps to index 0.
        If H.LateralAssume.HeadIsFixedForRotation = True Then
            Me.CBX_LAT_FIXITY.SelectedIndex = 1
        Else
            Me.CBX_LAT_FIXITY.SelectedIndex = 0
        End If

        ' Directions are stored one below the combo index, so a direction of -1 selects item 0, 0
        ' selects item 1 and 1 selects item 2.
        Me.CBX_MomentXX.SelectedIndex = H.LateralAssume.MomentDirectionXX + 1
        Me.CBX_MomentYY.SelectedIndex = H.LateralAssume.MomentDirectionYY + 1

        ' Types 0, 1 and 2 press their toggle and copy its caption and images onto the split
        ' button. Type 2 enables dynamic post-processing only when the section is already
        ' calculated. For any other type the split button and ribbon keep their previous state.
        If H.LateralAssume.AnalysisType = 0 Then
            Me.TOG_LAT_DEFINED.Pressed = True
            Me.SPLT_LAT_ANALYSIS_TYPE.Text = Me.TOG_LAT_DEFINED.Text
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultLargeImage = Me.TOG_LAT_DEFINED.DefaultLargeImage
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultSmallImage = Me.TOG_LAT_DEFINED.DefaultSmallImage
            Me.Ribbon_Dynamic_PostProcess.Enabled = False
        ElseIf H.LateralAssume.AnalysisType = 1 Then
            Me.TOG_LAT_PUSHOVER.Pressed = True
            Me.SPLT_LAT_ANALYSIS_TYPE.Text = Me.TOG_LAT_PUSHOVER.Text
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultLargeImage = Me.TOG_LAT_PUSHOVER.DefaultLargeImage
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultSmallImage = Me.TOG_LAT_PUSHOVER.DefaultSmallImage
            Me.Ribbon_Dynamic_PostProcess.Enabled = False


        ElseIf H.LateralAssume.AnalysisType = 2 Then
            Me.TOG_LAT_DYNAMIC.Pressed = True

            Me.SPLT_LAT_ANALYSIS_TYPE.Text = Me.TOG_LAT_DYNAMIC.Text
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultLargeImage = Me.TOG_LAT_DYNAMIC.DefaultLargeImage
            Me.SPLT_LAT_ANALYSIS_TYPE.DefaultSmallImage = Me.TOG_LAT_DYNAMIC.DefaultSmallImage
            ' The calculated flag is read from the current section nDesignSection, not from H. An
            ' uncalculated dynamic section leaves the post-process ribbon in whatever state it had
            ' before.
            If Project3D.DesignSections(nDesignSection).IsCalculated = True Then
                Me.Ribbon_Dynamic_PostProcess.Enabled = True
                updateDynamicPropertieS()
            End If
        End If
        ' Cyclic loading selects item 1 and static loading selects item 0. The cycle count box is
        ' shown only for cyclic loading.
        If H.LateralAssume.IsCyclicLoading = True Then
            CBX_LAT_LOADTYPE.SelectedIndex = 1
        Else
            CBX_LAT_LOADTYPE.SelectedIndex = 0
        End If
        TXT_LAT_NoCycles.Visible = H.LateralAssume.IsCyclicLoading
        TXT_LAT_NoCycles.Text = H.LateralAssume.NoCycles

        Try
            ' The stored code is shifted up by one and clamped at zero, so -1 or lower selects
            ' item 0 and code 0 selects item 1. An index past the item count throws and is
            ' swallowed, which keeps the previous selection.
            Me.CBX_PileSTRmethod.SelectedIndex = Math.Max(H.PileSTRcode + 1, 0)
        Catch ex As Exception

        End Try

        Me.CHK_EST_Esoil_From_SPT.Checked = H.Soil_EstimateE_FromSPT
        Me.CHK_Est_OCR_Ko_SPT.Checked = H.Soil_EstimateOCR_FromSPT
        Me.CHK_EST_SU_From_SPT.Checked = H.Soil_EstimateSu_FromSPT
        Me.CBX_SPT_Friction.SelectedIndex = H.SoilFrictionFromSPT

        Me.CBX_SoilEst_RQD.SelectedIndex = H.Soil_EstimateRQD_FromRecord

        Me.CBX_CPT_SideMethod.SelectedIndex = H.CPT_fsSideMethod
        Me.TXT_CPT_fs_PercentToUpper.Text = H.CPT_fs_PercentToUpper
        CHK_CPT_EstTipProp.Pressed = H.CPT_EstTipProperties
        TOG_CPT_IgnoreSamplePoints.Pressed = H.IgnoreCPTsoilStrengths
        CBX_CPT_TipMethod.SelectedIndex = H.CPT_TipMethod


        UpdateForRiskSettings(H.RiskSettings)


        UpdateEXPbutton(H.ExposureClassification)
        ' The exposure classification button is visible only when the corrosion approach is 2.
        If H.CorrosionApproach = 2 Then
            Me.SPLT_EXPOSURE.Visible = True
        Else
            Me.SPLT_EXPOSURE.Visible = False
        End If

        ' Curve set 0 takes the default images and 1 takes the O'Neil images. Any other value
        ' keeps the current images.
        Select Case H.SettlementAnalysisCurves
            Case 0
                Me.SPLT_SETTLEMENT_METHOD.DefaultLargeImage = Me.TOG_SETTLE_DEFAULT.DefaultLargeImage
                Me.SPLT_SETTLEMENT_METHOD.DefaultSmallImage = Me.TOG_SETTLE_DEFAULT.DefaultSmallImage
            Case 1
                Me.SPLT_SETTLEMENT_METHOD.DefaultLargeImage = Me.TOG_SETTLE_ONEIL.DefaultLargeImage
                Me.SPLT_SETTLEMENT_METHOD.DefaultSmallImage = Me.TOG_SETTLE_ONEIL.DefaultSmallImage
        End Select

        Select Case H.TorqueMethod
            Case 0
                Me.SPLT_TORQUE_METHOD.DefaultLargeImage = Me.TOG_TORQUE_METHOD_Kt.DefaultLargeImage
                Me.SPLT_TORQUE_METHOD.DefaultSmallImage = Me.TOG_TORQUE_METHOD_Kt.DefaultSmallImage
            Case 1
                Me.SPLT_TORQUE_METHOD.DefaultLargeImage = Me.TOG_TORQUE_METHOD_ADVANCED.DefaultLargeImage
                Me.SPLT_TORQUE_METHOD.DefaultSmallImage = Me.TOG_TORQUE_METHOD_ADVANCED.DefaultSmallImage
            Case 2
                Me.SPLT_TORQUE_METHOD.DefaultLargeImage = Me.TOG_TORQUE_METHOD_Kt_Perko.DefaultLargeImage
                Me.SPLT_TORQUE_METHOD.DefaultSmallImage = Me.TOG_TORQUE_METHOD_Kt_Perko.DefaultSmallImage
        End Select
        ' Capacity mode 1 presses the maximum-capacity toggle and 0 releases it. Other values
        ' leave the toggle unchanged.
        Select Case H.TorqueMethodKt_CapacityMode
            Case 0
                TOG_TORQUE_KT_USEMAXCAP.Pressed = False
            Case 1
                TOG_TORQUE_KT_USEMAXCAP.Pressed = True
        End Select
        TOG_TORQUE_METHOD_Kt.Pressed = (H.TorqueMethod = 0)
        TOG_TORQUE_METHOD_ADVANCED.Pressed = (H.TorqueMethod = 1)
        TOG_TORQUE_METHOD_Kt_Perko.Pressed = (H.TorqueMethod = 2)


        UpdateDragMethodButton(H.DownDragSettings.ANALYSIS_TYPE)
        TOG_useTexasConeFriction.Pressed = H.UseTexasDOTcone
        ' Each TxDOT toggle is pressed only when the stored method equals its index, so at most
        ' one of the three is pressed.
        TOG_TEXAS_CONE_TXDOT.Pressed = (H.TXdotMethod = 0)
        TOG_TXDOT_SALMAN.Pressed = (H.TXdotMethod = 1)
        TOG_TXDOT_SALMAN_2024.Pressed = (H.TXdotMethod = 2)
        TOG_SalmanForceHardShale.Pressed = H.ForceHardShale
        TOG_SalmanUseRockQU.Pressed = H.SalmanUseRockQU
        TOG_Salman24_NoTCPlimit.Pressed = H.SalmanDontLimitTCPto2INCH
        Me.CBX_LimitShaftResistance.SelectedIndex = H.LimitShaftResistanceMode
        UpdateDCPopts(H.DCP_Method)


    End Sub
    ''' <summary>
    ''' Shows the chosen DCP method on the split button by copying that toggle's images and a fixed
    ''' caption. Values other than 0 and 1 leave the button as it was.
    ''' </summary>
    Private Sub UpdateDCPopts(ByRef DCP_METHOD As Integer)
        Select Case DCP_METHOD
            Case 0
                Me.SPLT_DCP_Methods.DefaultLargeImage = Me.TOG_DCP_IGNORE.DefaultLargeImage
                Me.SPLT_DCP_Methods.DefaultSmallImage = Me.TOG_DCP_IGNORE.DefaultSmallImage
                Me.SPLT_DCP_Methods.Text = "DCP: Ignore"
            Case 1
                Me.SPLT_DCP_Methods.DefaultLargeImage = Me.TOG_DCP_TRM.DefaultLargeImage
                Me.SPLT_DCP_Methods.DefaultSmallImage = Me.TOG_DCP_TRM.DefaultSmallImage
                Me.SPLT_DCP_Methods.Text = "DCP: TRM 22"
        End Select

    End Sub
    ''' <summary>
    ''' The DCP method toggles of SPLT_DCP_Methods: each one's Tag holds its DCP_Method, a stage
    ''' setting of the parent section.
    ''' </summary>
    Private Sub TOG_DCP_Click(sender As Object, e As EventArgs) Handles TOG_DCP_IGNORE.Click, TOG_DCP_TRM.Click
        Dim n As Integer = CInt(sender.Tag)
        SetDesignStageSettings(Sub(H) H.DCP_Method = n)
        ' The same n that was just stored refreshes the split button, so the caption agrees with
        ' the new setting.
        UpdateDCPopts(n)
    End Sub
    ''' <summary>
    ''' Selects the risk method and sets the visibility of the factor-of-safety boxes. Method 0
    ''' shows both boxes, method 1 hides both, and other values leave them as they were.
    ''' </summary>
    Private Sub UpdateForRiskSettings(ByRef r As HelixPile.PileRiskRating)
        Me.CBX_RiskMethod.SelectedIndex = r.RiskMethod

        Select Case r.RiskMethod
            Case 0
                Me.TXT_FS_Bearing.Visible = True
                Me.TXT_FS_Shaft.Visible = True
            Case 1

                Me.TXT_FS_Bearing.Visible = False
                Me.TXT_FS_Shaft.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Shows or hides the torque table button and both torque result toggles together.
    ''' </summary>
    Private Sub EnableTorqueResults(ByRef tempB As Boolean)
        '---------------------Torque Analysis----------------------------------
        Me.BTN_TorqueTables.Visible = tempB
        Me.TOG_RES_Torque.Visible = tempB
        Me.TOG_RES_TorqueCAP.Visible = tempB
        '--------------------------------------------------------------------
    End Sub

    Private Sub LST_Sections_MouseUp(sender As Object, e As MouseEventArgs) Handles LST_Sections.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Mouse coordinates are relative to the list, so PointToScreen converts them before
            ' the context menu opens at the cursor.
            CNTM_Sections.Show(LST_Sections.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
        End If
    End Sub

    Private Sub ListDesignSections_KeyPressed(sender As Object, e As KeyEventArgs) Handles LST_Sections.KeyDown

        Try
            ' Key value 46 is the Delete key. Delete removes the selected design section and
            ' redraws the list images, and any error from either call is swallowed.
            If e.KeyValue.ToString = "46" Then
                deleteDesignSection()
                updateSectionListImages()
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Reuses an open tab for the section when one exists. Tabs are matched by caption against the
    ''' section name, strcount tracks the matching tab's index, and the matching tab is selected
    ''' before the method exits. Only when no tab matches is a new view created. A negative index
    ''' does nothing, and lookup errors are swallowed.
    ''' </summary>
    Private Sub AddNewViewForDS(ByVal nDES As Integer)
        Dim SectionCheckForExist As String
        If nDES >= 0 Then
            Try
                SectionCheckForExist = Project3D.DesignSections(nDES).Name
                Dim strcount As Integer = -1
                For Each atp As System.Windows.Forms.TabPage In TabControlDesignSection.TabPages
                    strcount += 1
                    If atp.Text = SectionCheckForExist Then
                        atp.Focus()
                        TabControlDesignSection.SelectTab(strcount)
                        Exit Sub
                    End If
                Next
                newDesignSectionView(nDES)
            Catch ex As Exception

            End Try

        End If
    End Sub

    '--------------------------------------------------


#Region "Layer Definition"


    Private Sub TOG_customLayers_Click(sender As Object, e As EventArgs) Handles TOG_customLayers.Click


        ' Custom layer mode is stored on the parent section, not on the selected child.
        Dim nDS As Integer = nDesignSection
        nDS = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDS)
        Dim temp As Boolean
        Try

            temp = TOG_customLayers.Pressed
            Project3D.DesignSections(nDS).UseCustomLineMode = temp
            ' Drawing custom layer lines is possible only while custom mode is on.
            Me.TOG_DrawCustomLayerLine.Enabled = temp

            ' Sections without layer lines get surface lines generated first. When lines exist and
            ' the mode is being switched off, the first layer line re-checks the section against
            ' its boring and the project soils.
            If Project3D.DesignSections(nDS).LayerLines Is Nothing Then
                MOD_DesignSection.GenerateSurfaceLines(Project3D.DesignSections(nDS), 0)
            Else
                If temp = False Then
                    Project3D.DesignSections(nDS).LayerLines(0).CheckBoringWhenCustomLayerIsDeselected(Project3D.DesignSections(nDS), Project3D, Project3D.Soils)
                End If
            End If


        Catch ex As Exception

        End Try
        ' Link checks and redraws run even if the steps above threw.
        ExamineAllLinks(nDS, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub BTN_ResetCustomLayers_Click(sender As Object, e As EventArgs) Handles BTN_ResetCustomLayers.Click

        Dim nDS As Integer = nDesignSection
        nDS = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDS)

        Try
            Dim ProgramTitle As String
            ProgramTitle = MyProgName & ": Warning"
            ' The warning names the parent section's boring, whose horizontal layers replace the
            ' custom lines. Only a Yes answer regenerates the lines.
            If MsgBox("This action will permanently erase the current custom defined layer data and replace with horizontal layers from boring : " & Project3D.Borings(Project3D.DesignSections(nDS).BoringIndex).Name & vbNewLine & _
                      "Do you want to proceed?", MsgBoxStyle.YesNo, ProgramTitle) = MsgBoxResult.Yes Then

                MOD_DesignSection.GenerateSurfaceLines(Project3D.DesignSections(nDS), 0)

            End If

        Catch ex As Exception

        End Try
        ' Link checks and the redraw run whether the user confirmed or cancelled.
        MOD_DesignSection.ExamineAllLinks(nDS, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub
    Private Sub TOG_DrawCustomLayerLine_Click(sender As Object, e As EventArgs) Handles TOG_DrawCustomLayerLine.Click

        ' Passes the toggle's pressed state to the command manager under the "PushDrawCustomLayer"
        ' key, which decides how the drawing command reacts.
        DeepCommandManager.PushButton("PushDrawCustomLayer", Me.TOG_DrawCustomLayerLine.Pressed)
    End Sub


    ''' <summary>
    ''' Checks the current section itself, not its parent. Custom lines count as available only when
    ''' custom mode is on and LayerLines exist. Otherwise a warning appears, in Italian when
    ''' LangNumber is 1 and in English for any other value.
    ''' </summary>
    Private Sub BTN_CustomLayers_ButtonClick(sender As Object, e As EventArgs) Handles BTN_CustomLayers.ButtonClick
        Dim flag As Boolean
        If Project3D.DesignSections(nDesignSection).UseCustomLineMode = False Then
            flag = False
        Else
            If Project3D.DesignSections(nDesignSection).LayerLines Is Nothing Then
                flag = False
            Else
                flag = True
            End If
        End If
        If flag Then
            Try
                Dim stage As Integer = Project3D.DesignSections(nDesignSection).StageCur

            Catch exception As Exception
            End Try
            Invalidate()
        Else
            Dim msg As String
            Dim Title As String
            If (LangNumber = 1) Then
                msg = "Opzione non disponibile. Modalità personalizzata non selezionata o nessuna linea di definizione degli strati definita."
                Title = MyProgName & ": Avviso"
            Else
                msg = "Custom layer lines are not available or custom layer line mode is not selected. Options not available."
                Title = MyProgName & ": Warning"
            End If
            MsgBox(msg, MsgBoxStyle.OkOnly, Title)
        End If
    End Sub

#End Region

#Region "Define Custom water table"


    Private Sub TLSTR_WaterOpt_Click(sender As Object, e As EventArgs) Handles btnWater.ButtonClick

        Dim K As Double
        Dim DummyDouble As Double
        Dim NoStageError As Boolean = False
        ' Reading the first stage's water level probes whether stage water exists. Any failure
        ' sets NoStageError, which triggers the copy of water data below.
        Try
            DummyDouble = Project3D.DesignSections(nDesignSection).Stages(0).Water.Z


        Catch ex As Exception
            NoStageError = True
        End Try

        Dim nDS As Integer = nDesignSection
        nDS = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDS)

        Dim WaterAccepted As Boolean = True
        Try
            If NoStageError = True Then

                ' The section at the upper bound is the source of the copy, so it is excluded by
                ' comparing nDesignSection against the upper bound. The water comes from that last
                ' section into the parent, and the stage water status comes from section 0.
                If nDesignSection < Project3D.DesignSections.GetUpperBound(0) Then
                    Dim NumStages_Maximum As Double = Project3D.DesignSections(0).GetNumberOfStages
                    Dim NumStages_Current As Double = Project3D.DesignSections(nDS).GetNumberOfStages
                    Dim GrandParentWater As MODwater.GroundWater
                    GrandParentWater = Project3D.DesignSections(Project3D.DesignSections.GetUpperBound(0)).Water
                    Dim CurWater As MODwater.GroundWater
                    CurWater = Project3D.DesignSections(nDS).Water
                    MODwater.CopyWater(GrandParentWater, CurWater, True, True)
                    MODwater.CopyWaterStageStatus(Project3D.DesignSections(0), Project3D.DesignSections(nDS))

                End If

            End If
            ' The water dialog edits the parent section at the current section's stage. On
            ' acceptance the general tree is flagged for update and the stage assumptions are
            ' rebuilt.
            If (New WaterData(False, 0, nDS, Project3D.DesignSections(nDesignSection).StageCur, "TLSTR_Water").GetValues = True) Then
                UpdateGenTreeNow = True
                UpdateTreeItem = 0
                MOD_DesignSection.Update_GenTreeStageAssumptions(nDS, Project3D.DesignSections(nDesignSection).StageCur, Project3D.DesignSections, TREE_ALL)
            Else
                WaterAccepted = False
            End If
        Catch ex As Exception
            ' A failure here is reported, but WaterAccepted stays True, so the GUI refresh below
            ' is still attempted.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "DEEP: Water Table Error - Water Does not Exist")
        End Try

        If WaterAccepted = True Then
            Try
                ' Refreshes the GUI from the parent section at the stage that is current in the
                ' selected section. Errors here are swallowed.
                UpdateNewGUIdesignSection(Project3D.DesignSections(nDS), Project3D.DesignSections(nDS).Stages(Project3D.DesignSections(nDesignSection).StageCur))
            Catch ex As Exception

            End Try
        End If
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The wave pressure settings (FRM_WaveOptions) and the water stream and flood settings
    ''' (FRM_FloodAnalysisSettings) of the current section's parent, opened on the current stage.
    ''' </summary>
    Private Sub BTN_WaveOptions_Click(sender As Object, e As EventArgs) Handles BTN_WaveOptions.Click, BTN_FloodAnalysisSettings.Click
        ' One handler serves both buttons. The sender picks the dialog, and both dialogs get the
        ' parent index with the current section's stage.
        Dim nDS As Integer = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDesignSection)
        Dim nStage As Integer = Project3D.DesignSections(nDesignSection).StageCur
        If sender Is BTN_WaveOptions Then
            ' A cancelled dialog returns before anything is reset, so calculated results are kept.
            If Not New FRM_WaveOptions(nDS, 0, nStage).GetVals Then Exit Sub
        Else
            If Not New FRM_FloodAnalysisSettings(Project3D.DesignSections(nDS), 0, nStage).GetVals Then Exit Sub
        End If
        ' Accepted changes clear the parent's calculated state before links and views are
        ' refreshed.
        ResetCalculatedDesignSection(Project3D.DesignSections(nDS), False)
        ExamineAllLinks(nDS, Project3D.DesignSections)
        refreshViews()
    End Sub


#End Region


    Private Sub BTN_StartSettings_Click(sender As Object, e As EventArgs) Handles BTN_StartSettings.Click

        ' Any error, including a failed file write, jumps to the end, closes the settings file,
        ' shows the error and skips the tree and view updates.
        On Error GoTo 10
        ' The default country choice lives in CountrySettings.TXT, inside the Settings folder
        ' under TemporaryFilesDirectory in the user's Documents folder.
        Dim CountrySettingsPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments).ToString & "\" & TemporaryFilesDirectory & "Settings\CountrySettings.TXT"

        ' The fixed file number 98 is the handle used by the FileOpen, PrintLine and FileClose
        ' calls below, including the close in the error branch.
        Dim ChosenCountryFIle As Integer = 98
        Dim CheckDefault As Boolean = False
        Dim CodeOptions = New FRM_StartSettings(CheckDefault)
        If CodeOptions.GetVals = True Then
            ' Only a Yes answer writes the chosen country case as a single line. Output mode
            ' replaces any earlier contents of the file.
            If MsgBox("Would you like to set these settings to default?", MsgBoxStyle.YesNo, MyProgName & ": Option") = MsgBoxResult.Yes Then
                FileOpen(ChosenCountryFIle, CountrySettingsPath, OpenMode.Output)
                PrintLine(ChosenCountryFIle, CodeOptions.CountryCase)
                FileClose(ChosenCountryFIle)
            End If
            ' The trees and the section GUI are rebuilt after every accepted dialog, whether or
            ' not the choice was saved as default.
            MOD_DesignSection.Update_TreeALL(TREE_ALL, True, -1, True)
            MOD_DesignSection.Update_GenTreeStages(TREE_ALL, nDesignSection, Project3D.DesignSections(nDesignSection).StageCur, Project3D.DesignSections)
            UpdateNewGUIdesignSection(Project3D.DesignSections(nDesignSection), Project3D.DesignSections(nDesignSection).Stages(Project3D.DesignSections(nDesignSection).StageCur))
            refreshViews()
        End If
        Exit Sub
10:
        FileClose(ChosenCountryFIle)
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, MyProgName & ": Error")
    End Sub


    Private Sub SPL_CodeOptions_ButtonClick(sender As Object, e As EventArgs) Handles SPL_CodeOptions.ButtonClick

        ' Accepting the code options resets the calculated state of all design sections before the
        ' views redraw.
        Dim CodeOptions = New FRM_CodeOptions(nDesignSection)
        If CodeOptions.GetValues = True Then

            ResetALLDesignSections(MOD_3D_Project.DesignSections)

            refreshViews()
        End If


    End Sub


    Private Sub BTN_STRC_EUR_Click(sender As Object, e As EventArgs) Handles BTN_STRC_EUR_ALLOW.Click, BTN_STRC_US_LRFD.Click, BTN_STRC_US_AASHTO.Click, BTN_STRC_US_ALLOW.Click, BTN_STRC_EUR.Click, BTN_STRC_ITA.Click, BTN_STRC_AS_2159.Click

        Dim nDS As Integer = nDesignSection
        nDS = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDS)
        Dim i, KEYI As Integer
        Dim I_Stage As Integer = -1 'assume all stages updated
        Try
            ' Each structural code button carries its code key in Tag. The key is passed to every
            ' design section with a stage index of -1, and each section's results are reset. Only
            ' the parent of the current section gets its links examined afterwards.
            KEYI = sender.tag
            For i = 0 To Project3D.DesignSections.GetUpperBound(0)
                Project3D.DesignSections(i).PassStructuralCodeSettingsToDS(KEYI, True, I_Stage, Project3D)
                ResetCalculatedDesignSection(Project3D.DesignSections(i), False)
            Next i
        Catch ex As Exception

        End Try
        MOD_DesignSection.ExamineAllLinks(nDS, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' The steel design code of every design section (as Code options sets it), shown on the drop-down.
    ''' </summary>
    Private Sub RBTM_ALL_SteelCode_Click(sender As Object, e As EventArgs) Handles RBTM_ALL_ASD9.Click, RBTM_ALL_LRFD13th.Click, RBTM_ALLother_AASHTO_ULT00.Click, RBTM_ALLother_AASHTO_ASD.Click, RBTM_ALL_NTC_2008.Click, RBTM_ALL_EC3_2007.Click
        ' Select Case True takes the first branch whose sender matches. RBTM_ALL_EC3_2007 falls
        ' through to Case Else and selects the CEN Eurocode 3 code.
        Dim iCode As Integer
        Select Case True
            Case sender Is RBTM_ALL_ASD9 : iCode = STEELCODE_ASD
            Case sender Is RBTM_ALL_LRFD13th : iCode = STEELCODE_LRFD13th
            Case sender Is RBTM_ALLother_AASHTO_ULT00 : iCode = STEELCODE_AASHTO2000_STRENGTH
            Case sender Is RBTM_ALLother_AASHTO_ASD : iCode = STEELCODE_AASHTO2000_SERVICE
            Case sender Is RBTM_ALL_NTC_2008 : iCode = STEELCODE_EC3_ITALY_NTC
            Case Else : iCode = STEELCODE_EC3_CEN
        End Select
        For Each DS In Project3D.DesignSections
            DS.SteelCodeIndex = iCode
        Next
        ' The drop-down caption is its Tag text followed by the chosen code's name. All sections
        ' are then reset because their steel code changed.
        RibbonDrop_SteelCode_Allow.Text = RibbonDrop_SteelCode_Allow.Tag & SteelCodes(iCode).Name
        ResetALLDesignSections(Project3D.DesignSections)
        refreshViews()
    End Sub
    Private Sub TOG_BoringSide_PressedChanged(sender As Object, e As EventArgs) Handles TOG_BoringSide.PressedChanged
        Try
            ' The pressed state becomes the global flag for drawing the boring beside the section,
            ' and the views redraw to show it. Errors in either step are swallowed.
            ShowBoringOnSide = TOG_BoringSide.Pressed
        Catch ex As Exception

        End Try
        Try
            refreshViews()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sets which ribbon groups and section menu items are enabled for code mode. With code mode
    ''' on, both ribbon groups are disabled and adding sections depends on the chosen code mode's
    ''' AllowUserToDeleteAddDS. With it off, both groups are enabled and adding stays allowed. The
    ''' parameters are Object and compared late-bound, so a conversion or index error keeps whatever
    ''' values were set before the error.
    ''' </summary>
    Private Sub EnableSetCodeModeItems(ByVal UseCodeMode As Object, ByVal CodeModeIndex As Object)
        Dim BO_SEC_DEPEND As Boolean = False
        Dim BO_SETTINGS As Boolean = False
        Dim BO_ADDSEC As Boolean = True
        Try

            If UseCodeMode = True Then
                BO_SEC_DEPEND = False
                BO_SETTINGS = False
                BO_ADDSEC = GeneralCodeModes(CodeModeIndex).AllowUserToDeleteAddDS
            Else
                BO_SEC_DEPEND = True
                BO_SETTINGS = True
            End If
        Catch ex As Exception

        End Try
        Me.RibbonGroup29.Enabled = BO_SEC_DEPEND 'dependent UI items
        Me.RibbonGroup54.Enabled = BO_SETTINGS 'code settings
        Me.MNU_Section_Add.Enabled = BO_ADDSEC
        Me.MNU_Sections_AddAsNew.Enabled = BO_ADDSEC
        Me.btnDesignSectionAdd.Enabled = BO_ADDSEC
        ' Deleting sections stays enabled in every mode.
        Me.MNU_Section_DEL.Enabled = True
    End Sub






End Class
