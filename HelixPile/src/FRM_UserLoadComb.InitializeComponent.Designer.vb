' The controls of FRM_UserLoadComb that its code fills and reads (UpdateFRM, GetFRM, the FS requirement and
' AS 1170 pieces, the load-type grids), one captioned row each on a tab page, with OK and Cancel below.
Partial Class FRM_UserLoadComb

    Private TBL_TabPage1 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TAB_SOILNAILS As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage3 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage4 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage5 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage6 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage7 As System.Windows.Forms.TableLayoutPanel
    Private TBL_TabPage8 As System.Windows.Forms.TableLayoutPanel

    Private Sub InitializeComponent()
        Me.TXT_NAME = New System.Windows.Forms.TextBox()
        Me.TXT_F_Fr = New System.Windows.Forms.TextBox()
        Me.TXT_F_C = New System.Windows.Forms.TextBox()
        Me.TXT_F_Su = New System.Windows.Forms.TextBox()
        Me.TXT_F_LV = New System.Windows.Forms.TextBox()
        Me.TXT_F_LP = New System.Windows.Forms.TextBox()
        Me.TXT_F_LVfavor = New System.Windows.Forms.TextBox()
        Me.TXT_F_LPfavor = New System.Windows.Forms.TextBox()
        Me.TXT_F_EQ = New System.Windows.Forms.TextBox()
        Me.TXT_FanchT = New System.Windows.Forms.TextBox()
        Me.TXT_FanchP = New System.Windows.Forms.TextBox()
        Me.TXT_F_Wall = New System.Windows.Forms.TextBox()
        Me.TXT_F_gStab = New System.Windows.Forms.TextBox()
        Me.TXT_F_gDstab = New System.Windows.Forms.TextBox()
        Me.TXT_F_RES = New System.Windows.Forms.TextBox()
        Me.TXT_F_WaterDR = New System.Windows.Forms.TextBox()
        Me.TXT_F_WaterRES = New System.Windows.Forms.TextBox()
        Me.TXT_F_HYDgSTAB = New System.Windows.Forms.TextBox()
        Me.TXT_F_HYDgDSTAB = New System.Windows.Forms.TextBox()
        Me.TXT_F_DriveEarth = New System.Windows.Forms.TextBox()
        Me.TXT_F_Qskin = New System.Windows.Forms.TextBox()
        Me.CHK_UseWallFS = New System.Windows.Forms.CheckBox()
        Me.CHK_UseGlobalMultNL = New System.Windows.Forms.CheckBox()
        Me.CBX_FEMmode = New System.Windows.Forms.ComboBox()
        Me.CHK_UseGlobalMultLEM = New System.Windows.Forms.CheckBox()
        Me.PAN_FS_EffectActionsLEM = New System.Windows.Forms.Panel()
        Me.CHK_AllowFSgeoUSER = New System.Windows.Forms.CheckBox()
        Me.CHK_IsService = New System.Windows.Forms.CheckBox()
        Me.CHK_DoNotUseNetWaterMethod = New System.Windows.Forms.CheckBox()
        Me.TXT_F_QskinNails = New System.Windows.Forms.TextBox()
        Me.TXT_F_QskinNailsTests = New System.Windows.Forms.TextBox()
        Me.TXT_FRNailM = New System.Windows.Forms.TextBox()
        Me.TXT_F_CnailM = New System.Windows.Forms.TextBox()
        Me.TXT_FSuNailM = New System.Windows.Forms.TextBox()
        Me.TXT_F_PL = New System.Windows.Forms.TextBox()
        Me.TXT_F_EksB = New System.Windows.Forms.TextBox()
        Me.CHK_UseFS_STR_Nails = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_STR_NAILS = New System.Windows.Forms.TextBox()
        Me.CHK_UseFS_STR_SoinNailFacing = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_STR_SoilNailFacing = New System.Windows.Forms.TextBox()
        Me.TXT_FS_STR_SoilNailFacingPermanent = New System.Windows.Forms.TextBox()
        Me.CHK_UseCustomGravityWallFactors = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_Slope = New System.Windows.Forms.TextBox()
        Me.TXT_F_Bearing = New System.Windows.Forms.TextBox()
        Me.TXT_F_BearingMSE = New System.Windows.Forms.TextBox()
        Me.TXT_F_Sliding = New System.Windows.Forms.TextBox()
        Me.TXT_F_gWall_Bearing = New System.Windows.Forms.TextBox()
        Me.TXT_F_gWall_Sliding = New System.Windows.Forms.TextBox()
        Me.TXT_F_gBackFill_Bearing = New System.Windows.Forms.TextBox()
        Me.TXT_F_gBackFill_Sliding = New System.Windows.Forms.TextBox()
        Me.CHK_UseOnlyInSlope = New System.Windows.Forms.CheckBox()
        Me.CHK_UseInSlope = New System.Windows.Forms.CheckBox()
        Me.CHK_UseCustomFS_DriveActive = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_DriveActiv = New System.Windows.Forms.TextBox()
        Me.CHK_FS_DriveAtRest = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_DriveAtRest = New System.Windows.Forms.TextBox()
        Me.CHK_UseSlopeFactorForTiebackShear = New System.Windows.Forms.CheckBox()
        Me.CHK_IgnoreNormalTiebackAtWall = New System.Windows.Forms.CheckBox()
        Me.TXT_SlopeFactorForTiebackShear = New System.Windows.Forms.TextBox()
        Me.CHK_UseActiveFactorBelowExcavation = New System.Windows.Forms.CheckBox()
        Me.CHK_HasFSslopeRequirements = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_SlopeMinRequired_0General = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SlopeMinRequired_1Excavate = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SlopeMinRequired_2Temporary = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SlopeMinRequired_3Permanent = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SlopeMinRequired_4ExtremeEQK = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SlopeMinRequired_5ExtremeWater = New System.Windows.Forms.TextBox()
        Me.CHK_UseSoilReinf_FS = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_SteelStrip_Static = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SteelStrip_Eq = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SteelGrid_Static = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SteelGrid_EQ = New System.Windows.Forms.TextBox()
        Me.TXT_FS_Geosynthetics_Static = New System.Windows.Forms.TextBox()
        Me.TXT_FS_Geosynthetics_EQ = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SoilReinforcementGeo = New System.Windows.Forms.TextBox()
        Me.TXT_FS_SoilReinforcementGeo_EQ = New System.Windows.Forms.TextBox()
        Me.CHK_DivideRatEnd = New System.Windows.Forms.CheckBox()
        Me.CHK_HasFSrecommendations = New System.Windows.Forms.CheckBox()
        Me.CHK_FS_Toe = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_TOE = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Toe_Length = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Length = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Toe_Rotation = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Rotation = New System.Windows.Forms.TextBox()
        Me.CHK_FS_toe_Passive = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Passive = New System.Windows.Forms.TextBox()
        Me.CHK_FS_toe_Cantilever = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Cantilever = New System.Windows.Forms.TextBox()
        Me.CHK_FS_toe_Cantilever_L = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Cantilever_L = New System.Windows.Forms.TextBox()
        Me.CHK_FS_toe_Circular = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_toe_Circular = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Basal = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_Basal = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Basal_Prandtl = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_Basal_Prandtl = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Basal_PrandtlCN = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_Basal_PrandtlCN = New System.Windows.Forms.TextBox()
        Me.CHK_FS_Basal_Circular = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_Basal_Circular = New System.Windows.Forms.TextBox()
        Me.CHK_FS_HYD = New System.Windows.Forms.CheckBox()
        Me.TXT_FS_HYD = New System.Windows.Forms.TextBox()
        Me.CHK_UseExtendedAASHTOdefinitions = New System.Windows.Forms.CheckBox()
        Me.DGV_AASHTO = New System.Windows.Forms.DataGridView()
        Me.CHK_HasExtendedBS_6349_definitions = New System.Windows.Forms.CheckBox()
        Me.DGV_BS6349 = New System.Windows.Forms.DataGridView()
        Me.DGV_OTHER = New System.Windows.Forms.DataGridView()
        Me.CHK_HasAdditionalPHIforNonRedundantPiles = New System.Windows.Forms.CheckBox()
        Me.PAN_PHI_NON_REDUNDANT_PILES = New System.Windows.Forms.Panel()
        Me.CHK_HasAccidentalEC7 = New System.Windows.Forms.CheckBox()
        Me.TXT_FSACCIDENTAL_EC7 = New System.Windows.Forms.TextBox()
        Me.TXT_FSACCIDENTAL_EC7_Favor = New System.Windows.Forms.TextBox()
        Me.CHK_FloodFactors = New System.Windows.Forms.CheckBox()
        Me.TXT_Flood_Coastal_MAX = New System.Windows.Forms.TextBox()
        Me.TXT_Flood_Coastal_MIN = New System.Windows.Forms.TextBox()
        Me.TXT_Flood_NonCoastal_MAX = New System.Windows.Forms.TextBox()
        Me.TXT_Flood_NonCoastal_MIN = New System.Windows.Forms.TextBox()
        Me.CHK_HasAS1170 = New System.Windows.Forms.CheckBox()
        Me.TXT_LL_FDD_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FDD_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FDSO_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FDSO_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RDFL_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RDFL_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RDO_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RDO_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FC_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FC_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FCD_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_FCD_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCFL_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCFL_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCO_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCO_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCB_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_RCB_Min = New System.Windows.Forms.TextBox()
        Me.TXT_LL_MTW_Max = New System.Windows.Forms.TextBox()
        Me.TXT_LL_MTW_Min = New System.Windows.Forms.TextBox()
        Me.TXT_Feu_Max = New System.Windows.Forms.TextBox()
        Me.TXT_Feu_Min = New System.Windows.Forms.TextBox()
        Me.TXT_FE_max = New System.Windows.Forms.TextBox()
        Me.TXt_FE_Min = New System.Windows.Forms.TextBox()
        Me.TXT_FPND_Max = New System.Windows.Forms.TextBox()
        Me.TXT_FPND_Min = New System.Windows.Forms.TextBox()
        Me.TXT_FLPW_Max = New System.Windows.Forms.TextBox()
        Me.TXT_FLPW_Min = New System.Windows.Forms.TextBox()
        Me.TXT_FLPn_MAX = New System.Windows.Forms.TextBox()
        Me.TXT_FLPn_Min = New System.Windows.Forms.TextBox()
        Me.TXT_FS_EffectActionsLEM = New System.Windows.Forms.TextBox()
        Me.TXT_PHI_NON_REDUNDANT_PILES = New System.Windows.Forms.TextBox()
        Me.COL_DESCRIBE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_MAX_VAL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_MIN_VAL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TAB_SOILNAILS = New System.Windows.Forms.TabPage()
        Me.TBL_TAB_SOILNAILS = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage3 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage4 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage5 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage6 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage7 = New System.Windows.Forms.TableLayoutPanel()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.TBL_TabPage8 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        Me.TXT_NAME.Name = "TXT_NAME"
        Me.TXT_NAME.Width = 200
        Me.TXT_F_Fr.Name = "TXT_F_Fr"
        Me.TXT_F_C.Name = "TXT_F_C"
        Me.TXT_F_Su.Name = "TXT_F_Su"
        Me.TXT_F_LV.Name = "TXT_F_LV"
        Me.TXT_F_LP.Name = "TXT_F_LP"
        Me.TXT_F_LVfavor.Name = "TXT_F_LVfavor"
        Me.TXT_F_LPfavor.Name = "TXT_F_LPfavor"
        Me.TXT_F_EQ.Name = "TXT_F_EQ"
        Me.TXT_FanchT.Name = "TXT_FanchT"
        Me.TXT_FanchP.Name = "TXT_FanchP"
        Me.TXT_F_Wall.Name = "TXT_F_Wall"
        Me.TXT_F_gStab.Name = "TXT_F_gStab"
        Me.TXT_F_gDstab.Name = "TXT_F_gDstab"
        Me.TXT_F_RES.Name = "TXT_F_RES"
        Me.TXT_F_WaterDR.Name = "TXT_F_WaterDR"
        Me.TXT_F_WaterRES.Name = "TXT_F_WaterRES"
        Me.TXT_F_HYDgSTAB.Name = "TXT_F_HYDgSTAB"
        Me.TXT_F_HYDgDSTAB.Name = "TXT_F_HYDgDSTAB"
        Me.TXT_F_DriveEarth.Name = "TXT_F_DriveEarth"
        Me.TXT_F_Qskin.Name = "TXT_F_Qskin"
        Me.CHK_UseWallFS.Name = "CHK_UseWallFS"
        Me.CHK_UseWallFS.Text = "UseWallFS"
        Me.CHK_UseWallFS.AutoSize = True
        Me.CHK_UseGlobalMultNL.Name = "CHK_UseGlobalMultNL"
        Me.CHK_UseGlobalMultNL.Text = "UseGlobalMultiplierInParatie"
        Me.CHK_UseGlobalMultNL.AutoSize = True
        Me.CBX_FEMmode.Name = "CBX_FEMmode"
        Me.CBX_FEMmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_FEMmode.Items.AddRange(New Object() {"0: none", "1: global multiplier"})
        Me.CHK_UseGlobalMultLEM.Name = "CHK_UseGlobalMultLEM"
        Me.CHK_UseGlobalMultLEM.Text = "UseGlobalMultiplierInLEM"
        Me.CHK_UseGlobalMultLEM.AutoSize = True
        Me.PAN_FS_EffectActionsLEM.Name = "PAN_FS_EffectActionsLEM"
        Me.PAN_FS_EffectActionsLEM.Size = New System.Drawing.Size(86, 26)
        Me.PAN_FS_EffectActionsLEM.Visible = False
        Me.CHK_AllowFSgeoUSER.Name = "CHK_AllowFSgeoUSER"
        Me.CHK_AllowFSgeoUSER.Text = "AllowFSgeoUSER"
        Me.CHK_AllowFSgeoUSER.AutoSize = True
        Me.CHK_IsService.Name = "CHK_IsService"
        Me.CHK_IsService.Text = "IsService"
        Me.CHK_IsService.AutoSize = True
        Me.CHK_DoNotUseNetWaterMethod.Name = "CHK_DoNotUseNetWaterMethod"
        Me.CHK_DoNotUseNetWaterMethod.Text = "DoNotUseNetWaterMethod"
        Me.CHK_DoNotUseNetWaterMethod.AutoSize = True
        Me.TXT_F_QskinNails.Name = "TXT_F_QskinNails"
        Me.TXT_F_QskinNailsTests.Name = "TXT_F_QskinNailsTests"
        Me.TXT_FRNailM.Name = "TXT_FRNailM"
        Me.TXT_F_CnailM.Name = "TXT_F_CnailM"
        Me.TXT_FSuNailM.Name = "TXT_FSuNailM"
        Me.TXT_F_PL.Name = "TXT_F_PL"
        Me.TXT_F_EksB.Name = "TXT_F_EksB"
        Me.CHK_UseFS_STR_Nails.Name = "CHK_UseFS_STR_Nails"
        Me.CHK_UseFS_STR_Nails.Text = "UseFS_STR_Nails"
        Me.CHK_UseFS_STR_Nails.AutoSize = True
        Me.TXT_FS_STR_NAILS.Name = "TXT_FS_STR_NAILS"
        Me.CHK_UseFS_STR_SoinNailFacing.Name = "CHK_UseFS_STR_SoinNailFacing"
        Me.CHK_UseFS_STR_SoinNailFacing.Text = "UseFS_STR_SoinNailFacing"
        Me.CHK_UseFS_STR_SoinNailFacing.AutoSize = True
        Me.TXT_FS_STR_SoilNailFacing.Name = "TXT_FS_STR_SoilNailFacing"
        Me.TXT_FS_STR_SoilNailFacingPermanent.Name = "TXT_FS_STR_SoilNailFacingPermanent"
        Me.CHK_UseCustomGravityWallFactors.Name = "CHK_UseCustomGravityWallFactors"
        Me.CHK_UseCustomGravityWallFactors.Text = "UseCustomGravityWallFactors"
        Me.CHK_UseCustomGravityWallFactors.AutoSize = True
        Me.TXT_FS_Slope.Name = "TXT_FS_Slope"
        Me.TXT_F_Bearing.Name = "TXT_F_Bearing"
        Me.TXT_F_BearingMSE.Name = "TXT_F_BearingMSE"
        Me.TXT_F_Sliding.Name = "TXT_F_Sliding"
        Me.TXT_F_gWall_Bearing.Name = "TXT_F_gWall_Bearing"
        Me.TXT_F_gWall_Sliding.Name = "TXT_F_gWall_Sliding"
        Me.TXT_F_gBackFill_Bearing.Name = "TXT_F_gBackFill_Bearing"
        Me.TXT_F_gBackFill_Sliding.Name = "TXT_F_gBackFill_Sliding"
        Me.CHK_UseOnlyInSlope.Name = "CHK_UseOnlyInSlope"
        Me.CHK_UseOnlyInSlope.Text = "UseOnlyInSlope"
        Me.CHK_UseOnlyInSlope.AutoSize = True
        Me.CHK_UseInSlope.Name = "CHK_UseInSlope"
        Me.CHK_UseInSlope.Text = "UseInSlope"
        Me.CHK_UseInSlope.AutoSize = True
        Me.CHK_UseCustomFS_DriveActive.Name = "CHK_UseCustomFS_DriveActive"
        Me.CHK_UseCustomFS_DriveActive.Text = "UseCustomFS_DriveActive"
        Me.CHK_UseCustomFS_DriveActive.AutoSize = True
        Me.TXT_FS_DriveActiv.Name = "TXT_FS_DriveActiv"
        Me.CHK_FS_DriveAtRest.Name = "CHK_FS_DriveAtRest"
        Me.CHK_FS_DriveAtRest.Text = "UseCustomFS_DriveAtRest"
        Me.CHK_FS_DriveAtRest.AutoSize = True
        Me.TXT_FS_DriveAtRest.Name = "TXT_FS_DriveAtRest"
        Me.CHK_UseSlopeFactorForTiebackShear.Name = "CHK_UseSlopeFactorForTiebackShear"
        Me.CHK_UseSlopeFactorForTiebackShear.Text = "UseSlopeFactorForTiebackShear"
        Me.CHK_UseSlopeFactorForTiebackShear.AutoSize = True
        Me.CHK_IgnoreNormalTiebackAtWall.Name = "CHK_IgnoreNormalTiebackAtWall"
        Me.CHK_IgnoreNormalTiebackAtWall.Text = "IgnoreNormalTiebackAtWall"
        Me.CHK_IgnoreNormalTiebackAtWall.AutoSize = True
        Me.TXT_SlopeFactorForTiebackShear.Name = "TXT_SlopeFactorForTiebackShear"
        Me.CHK_UseActiveFactorBelowExcavation.Name = "CHK_UseActiveFactorBelowExcavation"
        Me.CHK_UseActiveFactorBelowExcavation.Text = "UseActiveFactorBelowExcavation"
        Me.CHK_UseActiveFactorBelowExcavation.AutoSize = True
        Me.CHK_HasFSslopeRequirements.Name = "CHK_HasFSslopeRequirements"
        Me.CHK_HasFSslopeRequirements.Text = "HasFSslopeRequirements"
        Me.CHK_HasFSslopeRequirements.AutoSize = True
        Me.TXT_FS_SlopeMinRequired_0General.Name = "TXT_FS_SlopeMinRequired_0General"
        Me.TXT_FS_SlopeMinRequired_1Excavate.Name = "TXT_FS_SlopeMinRequired_1Excavate"
        Me.TXT_FS_SlopeMinRequired_2Temporary.Name = "TXT_FS_SlopeMinRequired_2Temporary"
        Me.TXT_FS_SlopeMinRequired_3Permanent.Name = "TXT_FS_SlopeMinRequired_3Permanent"
        Me.TXT_FS_SlopeMinRequired_4ExtremeEQK.Name = "TXT_FS_SlopeMinRequired_4ExtremeEQK"
        Me.TXT_FS_SlopeMinRequired_5ExtremeWater.Name = "TXT_FS_SlopeMinRequired_5ExtremeWater"
        Me.CHK_UseSoilReinf_FS.Name = "CHK_UseSoilReinf_FS"
        Me.CHK_UseSoilReinf_FS.Text = "UseSoilReinf_FS"
        Me.CHK_UseSoilReinf_FS.AutoSize = True
        Me.TXT_FS_SteelStrip_Static.Name = "TXT_FS_SteelStrip_Static"
        Me.TXT_FS_SteelStrip_Eq.Name = "TXT_FS_SteelStrip_Eq"
        Me.TXT_FS_SteelGrid_Static.Name = "TXT_FS_SteelGrid_Static"
        Me.TXT_FS_SteelGrid_EQ.Name = "TXT_FS_SteelGrid_EQ"
        Me.TXT_FS_Geosynthetics_Static.Name = "TXT_FS_Geosynthetics_Static"
        Me.TXT_FS_Geosynthetics_EQ.Name = "TXT_FS_Geosynthetics_EQ"
        Me.TXT_FS_SoilReinforcementGeo.Name = "TXT_FS_SoilReinforcementGeo"
        Me.TXT_FS_SoilReinforcementGeo_EQ.Name = "TXT_FS_SoilReinforcementGeo_EQ"
        Me.CHK_DivideRatEnd.Name = "CHK_DivideRatEnd"
        Me.CHK_DivideRatEnd.Text = "DivideRatEnd"
        Me.CHK_DivideRatEnd.AutoSize = True
        Me.CHK_HasFSrecommendations.Name = "CHK_HasFSrecommendations"
        Me.CHK_HasFSrecommendations.Text = "HasFSrecommendations"
        Me.CHK_HasFSrecommendations.AutoSize = True
        Me.CHK_FS_Toe.Name = "CHK_FS_Toe"
        Me.CHK_FS_Toe.Text = "FS_toe"
        Me.CHK_FS_Toe.AutoSize = True
        Me.TXT_FS_TOE.Name = "TXT_FS_TOE"
        Me.CHK_FS_Toe_Length.Name = "CHK_FS_Toe_Length"
        Me.CHK_FS_Toe_Length.Text = "FS_toe_Length"
        Me.CHK_FS_Toe_Length.AutoSize = True
        Me.TXT_FS_toe_Length.Name = "TXT_FS_toe_Length"
        Me.CHK_FS_Toe_Rotation.Name = "CHK_FS_Toe_Rotation"
        Me.CHK_FS_Toe_Rotation.Text = "FS_toe_Rotation"
        Me.CHK_FS_Toe_Rotation.AutoSize = True
        Me.TXT_FS_toe_Rotation.Name = "TXT_FS_toe_Rotation"
        Me.CHK_FS_toe_Passive.Name = "CHK_FS_toe_Passive"
        Me.CHK_FS_toe_Passive.Text = "FS_toe_Passive"
        Me.CHK_FS_toe_Passive.AutoSize = True
        Me.TXT_FS_toe_Passive.Name = "TXT_FS_toe_Passive"
        Me.CHK_FS_toe_Cantilever.Name = "CHK_FS_toe_Cantilever"
        Me.CHK_FS_toe_Cantilever.Text = "FS_toe_Cantilever"
        Me.CHK_FS_toe_Cantilever.AutoSize = True
        Me.TXT_FS_toe_Cantilever.Name = "TXT_FS_toe_Cantilever"
        Me.CHK_FS_toe_Cantilever_L.Name = "CHK_FS_toe_Cantilever_L"
        Me.CHK_FS_toe_Cantilever_L.Text = "FS_toe_Cantilever_L"
        Me.CHK_FS_toe_Cantilever_L.AutoSize = True
        Me.TXT_FS_toe_Cantilever_L.Name = "TXT_FS_toe_Cantilever_L"
        Me.CHK_FS_toe_Circular.Name = "CHK_FS_toe_Circular"
        Me.CHK_FS_toe_Circular.Text = "FS_toe_Circular"
        Me.CHK_FS_toe_Circular.AutoSize = True
        Me.TXT_FS_toe_Circular.Name = "TXT_FS_toe_Circular"
        Me.CHK_FS_Basal.Name = "CHK_FS_Basal"
        Me.CHK_FS_Basal.Text = "FS_Basal"
        Me.CHK_FS_Basal.AutoSize = True
        Me.TXT_FS_Basal.Name = "TXT_FS_Basal"
        Me.CHK_FS_Basal_Prandtl.Name = "CHK_FS_Basal_Prandtl"
        Me.CHK_FS_Basal_Prandtl.Text = "FS_Basal_Prandtl"
        Me.CHK_FS_Basal_Prandtl.AutoSize = True
        Me.TXT_FS_Basal_Prandtl.Name = "TXT_FS_Basal_Prandtl"
        Me.CHK_FS_Basal_PrandtlCN.Name = "CHK_FS_Basal_PrandtlCN"
        Me.CHK_FS_Basal_PrandtlCN.Text = "FS_Basal_PrandtlCN"
        Me.CHK_FS_Basal_PrandtlCN.AutoSize = True
        Me.TXT_FS_Basal_PrandtlCN.Name = "TXT_FS_Basal_PrandtlCN"
        Me.CHK_FS_Basal_Circular.Name = "CHK_FS_Basal_Circular"
        Me.CHK_FS_Basal_Circular.Text = "FS_Basal_Circular"
        Me.CHK_FS_Basal_Circular.AutoSize = True
        Me.TXT_FS_Basal_Circular.Name = "TXT_FS_Basal_Circular"
        Me.CHK_FS_HYD.Name = "CHK_FS_HYD"
        Me.CHK_FS_HYD.Text = "FS_HYD"
        Me.CHK_FS_HYD.AutoSize = True
        Me.TXT_FS_HYD.Name = "TXT_FS_HYD"
        Me.CHK_UseExtendedAASHTOdefinitions.Name = "CHK_UseExtendedAASHTOdefinitions"
        Me.CHK_UseExtendedAASHTOdefinitions.Text = "UseExtendedAASHTOdefinitions"
        Me.CHK_UseExtendedAASHTOdefinitions.AutoSize = True
        Me.DGV_AASHTO.Name = "DGV_AASHTO"
        Me.DGV_AASHTO.Size = New System.Drawing.Size(380, 150)
        Me.DGV_AASHTO.AllowUserToAddRows = False
        Me.CHK_HasExtendedBS_6349_definitions.Name = "CHK_HasExtendedBS_6349_definitions"
        Me.CHK_HasExtendedBS_6349_definitions.Text = "HasExtendedBS_6349_definitions"
        Me.CHK_HasExtendedBS_6349_definitions.AutoSize = True
        Me.DGV_BS6349.Name = "DGV_BS6349"
        Me.DGV_BS6349.Size = New System.Drawing.Size(380, 150)
        Me.DGV_BS6349.AllowUserToAddRows = False
        Me.DGV_OTHER.Name = "DGV_OTHER"
        Me.DGV_OTHER.Size = New System.Drawing.Size(380, 150)
        Me.DGV_OTHER.AllowUserToAddRows = False
        Me.CHK_HasAdditionalPHIforNonRedundantPiles.Name = "CHK_HasAdditionalPHIforNonRedundantPiles"
        Me.CHK_HasAdditionalPHIforNonRedundantPiles.Text = "HasAdditionalPHIforNonRedundantPiles"
        Me.CHK_HasAdditionalPHIforNonRedundantPiles.AutoSize = True
        Me.PAN_PHI_NON_REDUNDANT_PILES.Name = "PAN_PHI_NON_REDUNDANT_PILES"
        Me.PAN_PHI_NON_REDUNDANT_PILES.Size = New System.Drawing.Size(86, 26)
        Me.PAN_PHI_NON_REDUNDANT_PILES.Visible = False
        Me.CHK_HasAccidentalEC7.Name = "CHK_HasAccidentalEC7"
        Me.CHK_HasAccidentalEC7.Text = "HasAccidentalEC7"
        Me.CHK_HasAccidentalEC7.AutoSize = True
        Me.TXT_FSACCIDENTAL_EC7.Name = "TXT_FSACCIDENTAL_EC7"
        Me.TXT_FSACCIDENTAL_EC7_Favor.Name = "TXT_FSACCIDENTAL_EC7_Favor"
        Me.CHK_FloodFactors.Name = "CHK_FloodFactors"
        Me.CHK_FloodFactors.Text = "HasFloodFactor"
        Me.CHK_FloodFactors.AutoSize = True
        Me.TXT_Flood_Coastal_MAX.Name = "TXT_Flood_Coastal_MAX"
        Me.TXT_Flood_Coastal_MIN.Name = "TXT_Flood_Coastal_MIN"
        Me.TXT_Flood_NonCoastal_MAX.Name = "TXT_Flood_NonCoastal_MAX"
        Me.TXT_Flood_NonCoastal_MIN.Name = "TXT_Flood_NonCoastal_MIN"
        Me.CHK_HasAS1170.Name = "CHK_HasAS1170"
        Me.CHK_HasAS1170.Text = "HasAS1170Factors"
        Me.CHK_HasAS1170.AutoSize = True
        Me.TXT_LL_FDD_Max.Name = "TXT_LL_FDD_Max"
        Me.TXT_LL_FDD_Min.Name = "TXT_LL_FDD_Min"
        Me.TXT_LL_FDSO_Max.Name = "TXT_LL_FDSO_Max"
        Me.TXT_LL_FDSO_Min.Name = "TXT_LL_FDSO_Min"
        Me.TXT_LL_RDFL_Max.Name = "TXT_LL_RDFL_Max"
        Me.TXT_LL_RDFL_Min.Name = "TXT_LL_RDFL_Min"
        Me.TXT_LL_RDO_Max.Name = "TXT_LL_RDO_Max"
        Me.TXT_LL_RDO_Min.Name = "TXT_LL_RDO_Min"
        Me.TXT_LL_FC_Max.Name = "TXT_LL_FC_Max"
        Me.TXT_LL_FC_Min.Name = "TXT_LL_FC_Min"
        Me.TXT_LL_FCD_Max.Name = "TXT_LL_FCD_Max"
        Me.TXT_LL_FCD_Min.Name = "TXT_LL_FCD_Min"
        Me.TXT_LL_RCFL_Max.Name = "TXT_LL_RCFL_Max"
        Me.TXT_LL_RCFL_Min.Name = "TXT_LL_RCFL_Min"
        Me.TXT_LL_RCO_Max.Name = "TXT_LL_RCO_Max"
        Me.TXT_LL_RCO_Min.Name = "TXT_LL_RCO_Min"
        Me.TXT_LL_RCB_Max.Name = "TXT_LL_RCB_Max"
        Me.TXT_LL_RCB_Min.Name = "TXT_LL_RCB_Min"
        Me.TXT_LL_MTW_Max.Name = "TXT_LL_MTW_Max"
        Me.TXT_LL_MTW_Min.Name = "TXT_LL_MTW_Min"
        Me.TXT_Feu_Max.Name = "TXT_Feu_Max"
        Me.TXT_Feu_Min.Name = "TXT_Feu_Min"
        Me.TXT_FE_max.Name = "TXT_FE_max"
        Me.TXt_FE_Min.Name = "TXt_FE_Min"
        Me.TXT_FPND_Max.Name = "TXT_FPND_Max"
        Me.TXT_FPND_Min.Name = "TXT_FPND_Min"
        Me.TXT_FLPW_Max.Name = "TXT_FLPW_Max"
        Me.TXT_FLPW_Min.Name = "TXT_FLPW_Min"
        Me.TXT_FLPn_MAX.Name = "TXT_FLPn_MAX"
        Me.TXT_FLPn_Min.Name = "TXT_FLPn_Min"
        Me.TXT_FS_EffectActionsLEM.Name = "TXT_FS_EffectActionsLEM"
        Me.TXT_PHI_NON_REDUNDANT_PILES.Name = "TXT_PHI_NON_REDUNDANT_PILES"
        Me.PAN_FS_EffectActionsLEM.Controls.Add(Me.TXT_FS_EffectActionsLEM)
        Me.PAN_PHI_NON_REDUNDANT_PILES.Controls.Add(Me.TXT_PHI_NON_REDUNDANT_PILES)
        Me.TXT_FS_EffectActionsLEM.Width = 80
        Me.TXT_PHI_NON_REDUNDANT_PILES.Width = 80
        Me.COL_DESCRIBE.HeaderText = "Load"
        Me.COL_MAX_VAL.HeaderText = "Max"
        Me.COL_MIN_VAL.HeaderText = "Min"
        Me.DGV_AASHTO.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DESCRIBE, Me.COL_MAX_VAL, Me.COL_MIN_VAL})
        Me.DataGridViewTextBoxColumn1.HeaderText = "Load"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Max"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Min"
        Me.DGV_BS6349.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3})
        Me.DataGridViewTextBoxColumn4.HeaderText = "Load"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Max"
        Me.DataGridViewTextBoxColumn6.HeaderText = "Min"
        Me.DGV_OTHER.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        '
        'TabControl1
        '
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.TabPage1, Me.TAB_SOILNAILS, Me.TabPage3, Me.TabPage4, Me.TabPage5, Me.TabPage6, Me.TabPage7, Me.TabPage8})
        '
        'TabPage1
        '
        Me.TabPage1.Text = "Factors"
        Me.TabPage1.Controls.Add(Me.TBL_TabPage1)
        Me.TBL_TabPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage1.AutoScroll = True
        Me.TBL_TabPage1.ColumnCount = 3
        AddRow(Me.TBL_TabPage1, "Name", Me.TXT_NAME)
        AddRow(Me.TBL_TabPage1, "F_Fr", Me.TXT_F_Fr)
        AddRow(Me.TBL_TabPage1, "F_C", Me.TXT_F_C)
        AddRow(Me.TBL_TabPage1, "F_Su", Me.TXT_F_Su)
        AddRow(Me.TBL_TabPage1, "F_LV", Me.TXT_F_LV)
        AddRow(Me.TBL_TabPage1, "F_LP", Me.TXT_F_LP)
        AddRow(Me.TBL_TabPage1, "F_LVfavor", Me.TXT_F_LVfavor)
        AddRow(Me.TBL_TabPage1, "F_LPfavor", Me.TXT_F_LPfavor)
        AddRow(Me.TBL_TabPage1, "F_EQ", Me.TXT_F_EQ)
        AddRow(Me.TBL_TabPage1, "F_ANCH_T", Me.TXT_FanchT)
        AddRow(Me.TBL_TabPage1, "F_ANCH_P", Me.TXT_FanchP)
        AddRow(Me.TBL_TabPage1, "F_Wall", Me.TXT_F_Wall)
        AddRow(Me.TBL_TabPage1, "F_gSTAB", Me.TXT_F_gStab)
        AddRow(Me.TBL_TabPage1, "F_gDSTAB", Me.TXT_F_gDstab)
        AddRow(Me.TBL_TabPage1, "F_RES", Me.TXT_F_RES)
        AddRow(Me.TBL_TabPage1, "F_WaterDR", Me.TXT_F_WaterDR)
        AddRow(Me.TBL_TabPage1, "F_WaterRES", Me.TXT_F_WaterRES)
        AddRow(Me.TBL_TabPage1, "F_HYDgSTAB", Me.TXT_F_HYDgSTAB)
        AddRow(Me.TBL_TabPage1, "F_HYDgDST", Me.TXT_F_HYDgDSTAB)
        AddRow(Me.TBL_TabPage1, "F_DriveEarth", Me.TXT_F_DriveEarth)
        AddRow(Me.TBL_TabPage1, "F_Qskin", Me.TXT_F_Qskin)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_UseWallFS)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_UseGlobalMultNL)
        AddRow(Me.TBL_TabPage1, "FEM_GlobalMultiplierMode", Me.CBX_FEMmode)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_UseGlobalMultLEM)
        AddRow(Me.TBL_TabPage1, "FS_EffectActionsLEM", Me.PAN_FS_EffectActionsLEM)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_AllowFSgeoUSER)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_IsService)
        AddRow(Me.TBL_TabPage1, "", Me.CHK_DoNotUseNetWaterMethod)
        '
        'TAB_SOILNAILS
        '
        Me.TAB_SOILNAILS.Text = "Soil nails"
        Me.TAB_SOILNAILS.Controls.Add(Me.TBL_TAB_SOILNAILS)
        Me.TBL_TAB_SOILNAILS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TAB_SOILNAILS.AutoScroll = True
        Me.TBL_TAB_SOILNAILS.ColumnCount = 3
        AddRow(Me.TBL_TAB_SOILNAILS, "F_QskinNails", Me.TXT_F_QskinNails)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_QskinNailsTests", Me.TXT_F_QskinNailsTests)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_FrNailM", Me.TXT_FRNailM)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_CnailM", Me.TXT_F_CnailM)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_SuNailM", Me.TXT_FSuNailM)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_PL", Me.TXT_F_PL)
        AddRow(Me.TBL_TAB_SOILNAILS, "F_EksB", Me.TXT_F_EksB)
        AddRow(Me.TBL_TAB_SOILNAILS, "", Me.CHK_UseFS_STR_Nails)
        AddRow(Me.TBL_TAB_SOILNAILS, "FS_STR_NAILS", Me.TXT_FS_STR_NAILS)
        AddRow(Me.TBL_TAB_SOILNAILS, "", Me.CHK_UseFS_STR_SoinNailFacing)
        AddRow(Me.TBL_TAB_SOILNAILS, "FS_STR_SoilNailFacing", Me.TXT_FS_STR_SoilNailFacing)
        AddRow(Me.TBL_TAB_SOILNAILS, "FS_STR_SoilNailFacingPermanent", Me.TXT_FS_STR_SoilNailFacingPermanent)
        '
        'TabPage3
        '
        Me.TabPage3.Text = "Walls and slopes"
        Me.TabPage3.Controls.Add(Me.TBL_TabPage3)
        Me.TBL_TabPage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage3.AutoScroll = True
        Me.TBL_TabPage3.ColumnCount = 3
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseCustomGravityWallFactors)
        AddRow(Me.TBL_TabPage3, "F_Slope", Me.TXT_FS_Slope)
        AddRow(Me.TBL_TabPage3, "F_Bearing", Me.TXT_F_Bearing)
        AddRow(Me.TBL_TabPage3, "F_BearingMSE", Me.TXT_F_BearingMSE)
        AddRow(Me.TBL_TabPage3, "F_Sliding", Me.TXT_F_Sliding)
        AddRow(Me.TBL_TabPage3, "F_gWall_Bearing", Me.TXT_F_gWall_Bearing)
        AddRow(Me.TBL_TabPage3, "F_gWall_Sliding", Me.TXT_F_gWall_Sliding)
        AddRow(Me.TBL_TabPage3, "F_gBackFill_Bearing", Me.TXT_F_gBackFill_Bearing)
        AddRow(Me.TBL_TabPage3, "F_gBackFill_Sliding", Me.TXT_F_gBackFill_Sliding)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseOnlyInSlope)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseInSlope)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseCustomFS_DriveActive)
        AddRow(Me.TBL_TabPage3, "FS_DriveActive", Me.TXT_FS_DriveActiv)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_FS_DriveAtRest)
        AddRow(Me.TBL_TabPage3, "FS_DriveAtRest", Me.TXT_FS_DriveAtRest)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseSlopeFactorForTiebackShear)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_IgnoreNormalTiebackAtWall)
        AddRow(Me.TBL_TabPage3, "SlopeFactorForTiebackShear", Me.TXT_SlopeFactorForTiebackShear)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_UseActiveFactorBelowExcavation)
        AddRow(Me.TBL_TabPage3, "", Me.CHK_HasFSslopeRequirements)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_0General", Me.TXT_FS_SlopeMinRequired_0General)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_1Excavate", Me.TXT_FS_SlopeMinRequired_1Excavate)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_2Temporary", Me.TXT_FS_SlopeMinRequired_2Temporary)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_3Permanent", Me.TXT_FS_SlopeMinRequired_3Permanent)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_4ExtremeEQK", Me.TXT_FS_SlopeMinRequired_4ExtremeEQK)
        AddRow(Me.TBL_TabPage3, "FS_SlopeMinRequired_5ExtremeWater", Me.TXT_FS_SlopeMinRequired_5ExtremeWater)
        '
        'TabPage4
        '
        Me.TabPage4.Text = "Soil reinforcement"
        Me.TabPage4.Controls.Add(Me.TBL_TabPage4)
        Me.TBL_TabPage4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage4.AutoScroll = True
        Me.TBL_TabPage4.ColumnCount = 3
        AddRow(Me.TBL_TabPage4, "", Me.CHK_UseSoilReinf_FS)
        AddRow(Me.TBL_TabPage4, "FS_SteelStrip_Static", Me.TXT_FS_SteelStrip_Static)
        AddRow(Me.TBL_TabPage4, "FS_SteelStrip_Eq", Me.TXT_FS_SteelStrip_Eq)
        AddRow(Me.TBL_TabPage4, "FS_SteelGrid_Static", Me.TXT_FS_SteelGrid_Static)
        AddRow(Me.TBL_TabPage4, "FS_SteelGrid_Eq", Me.TXT_FS_SteelGrid_EQ)
        AddRow(Me.TBL_TabPage4, "FS_Geosynthetics_Static", Me.TXT_FS_Geosynthetics_Static)
        AddRow(Me.TBL_TabPage4, "FS_Geosynthetics_Eq", Me.TXT_FS_Geosynthetics_EQ)
        AddRow(Me.TBL_TabPage4, "FS_SoilReinforcementGeo", Me.TXT_FS_SoilReinforcementGeo)
        AddRow(Me.TBL_TabPage4, "FS_SoilReinforcementGeo_EQ", Me.TXT_FS_SoilReinforcementGeo_EQ)
        AddRow(Me.TBL_TabPage4, "", Me.CHK_DivideRatEnd)
        '
        'TabPage5
        '
        Me.TabPage5.Text = "Stability requirements"
        Me.TabPage5.Controls.Add(Me.TBL_TabPage5)
        Me.TBL_TabPage5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage5.AutoScroll = True
        Me.TBL_TabPage5.ColumnCount = 3
        AddRow(Me.TBL_TabPage5, "", Me.CHK_HasFSrecommendations)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Toe, Me.TXT_FS_TOE)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Toe_Length, Me.TXT_FS_toe_Length)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Toe_Rotation, Me.TXT_FS_toe_Rotation)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_toe_Passive, Me.TXT_FS_toe_Passive)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_toe_Cantilever, Me.TXT_FS_toe_Cantilever)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_toe_Cantilever_L, Me.TXT_FS_toe_Cantilever_L)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_toe_Circular, Me.TXT_FS_toe_Circular)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Basal, Me.TXT_FS_Basal)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Basal_Prandtl, Me.TXT_FS_Basal_Prandtl)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Basal_PrandtlCN, Me.TXT_FS_Basal_PrandtlCN)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_Basal_Circular, Me.TXT_FS_Basal_Circular)
        AddRow(Me.TBL_TabPage5, "", Me.CHK_FS_HYD, Me.TXT_FS_HYD)
        '
        'TabPage6
        '
        Me.TabPage6.Text = "Load types"
        Me.TabPage6.Controls.Add(Me.TBL_TabPage6)
        Me.TBL_TabPage6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage6.AutoScroll = True
        Me.TBL_TabPage6.ColumnCount = 3
        AddRow(Me.TBL_TabPage6, "", Me.CHK_UseExtendedAASHTOdefinitions)
        AddRow(Me.TBL_TabPage6, "AASHTO", Me.DGV_AASHTO)
        AddRow(Me.TBL_TabPage6, "", Me.CHK_HasExtendedBS_6349_definitions)
        AddRow(Me.TBL_TabPage6, "BS 6349", Me.DGV_BS6349)
        AddRow(Me.TBL_TabPage6, "Other loads", Me.DGV_OTHER)
        '
        'TabPage7
        '
        Me.TabPage7.Text = "Piles, accidental, flood"
        Me.TabPage7.Controls.Add(Me.TBL_TabPage7)
        Me.TBL_TabPage7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage7.AutoScroll = True
        Me.TBL_TabPage7.ColumnCount = 3
        AddRow(Me.TBL_TabPage7, "", Me.CHK_HasAdditionalPHIforNonRedundantPiles)
        AddRow(Me.TBL_TabPage7, "PHI_NON_REDUNDANT_PILES", Me.PAN_PHI_NON_REDUNDANT_PILES)
        AddRow(Me.TBL_TabPage7, "", Me.CHK_HasAccidentalEC7)
        AddRow(Me.TBL_TabPage7, "FS_AccidentalEC7 (max, min)", Me.TXT_FSACCIDENTAL_EC7, Me.TXT_FSACCIDENTAL_EC7_Favor)
        AddRow(Me.TBL_TabPage7, "", Me.CHK_FloodFactors)
        AddRow(Me.TBL_TabPage7, "FS_FLOOD_COASTAL (max, min)", Me.TXT_Flood_Coastal_MAX, Me.TXT_Flood_Coastal_MIN)
        AddRow(Me.TBL_TabPage7, "FS_FLOOD_NONCOASTAL (max, min)", Me.TXT_Flood_NonCoastal_MAX, Me.TXT_Flood_NonCoastal_MIN)
        '
        'TabPage8
        '
        Me.TabPage8.Text = "AS 1170"
        Me.TabPage8.Controls.Add(Me.TBL_TabPage8)
        Me.TBL_TabPage8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBL_TabPage8.AutoScroll = True
        Me.TBL_TabPage8.ColumnCount = 3
        AddRow(Me.TBL_TabPage8, "", Me.CHK_HasAS1170)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FLOORS_DISTRIBUTED (max, min)", Me.TXT_LL_FDD_Max, Me.TXT_LL_FDD_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER (max, min)", Me.TXT_LL_FDSO_Max, Me.TXT_LL_FDSO_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT (max, min)", Me.TXT_LL_RDFL_Max, Me.TXT_LL_RDFL_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_ROOFS_DISTRIBUTED_OTHER (max, min)", Me.TXT_LL_RDO_Max, Me.TXT_LL_RDO_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FLOORS_CONCENTRATED (max, min)", Me.TXT_LL_FC_Max, Me.TXT_LL_FC_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC (max, min)", Me.TXT_LL_FCD_Max, Me.TXT_LL_FCD_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT (max, min)", Me.TXT_LL_RCFL_Max, Me.TXT_LL_RCFL_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_ROOFS_CONCENTRATED_OTHER (max, min)", Me.TXT_LL_RCO_Max, Me.TXT_LL_RCO_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES (max, min)", Me.TXT_LL_RCB_Max, Me.TXT_LL_RCB_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT (max, min)", Me.TXT_LL_MTW_Max, Me.TXT_LL_MTW_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FeU (max, min)", Me.TXT_Feu_Max, Me.TXT_Feu_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_Fe (max, min)", Me.TXT_FE_max, Me.TXt_FE_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_FPND (max, min)", Me.TXT_FPND_Max, Me.TXT_FPND_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_Flp_WellDefined (max, min)", Me.TXT_FLPW_Max, Me.TXT_FLPW_Min)
        AddRow(Me.TBL_TabPage8, "FS_AS1170_Flp_NotWellDefined (max, min)", Me.TXT_FLPn_MAX, Me.TXT_FLPn_Min)
        '
        'Panel2: OK and Cancel
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Height = 36
        Me.Panel2.Controls.Add(Me.BTNOk)
        Me.Panel2.Controls.Add(Me.BTNCancel)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Text = "OK"
        Me.BTNOk.Location = New System.Drawing.Point(300, 6)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.Location = New System.Drawing.Point(390, 6)
        '
        'FRM_UserLoadComb
        '
        Me.ClientSize = New System.Drawing.Size(480, 560)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel2)
        Me.AcceptButton = Me.BTNOk
        Me.CancelButton = Me.BTNCancel
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_UserLoadComb"
        Me.Text = "Load combination"
        Me.ResumeLayout(False)
    End Sub

    ' One row of a page's table: the caption (empty for a check box, which carries its own) and the controls.
    Private Shared Sub AddRow(ByVal T As System.Windows.Forms.TableLayoutPanel, ByVal Caption As String, ParamArray C() As System.Windows.Forms.Control)
        T.RowCount += 1
        T.Controls.Add(New System.Windows.Forms.Label With {.Text = Caption, .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left}, 0, T.RowCount - 1)
        For i As Integer = 0 To C.Length - 1
            T.Controls.Add(C(i), i + 1, T.RowCount - 1)
        Next
    End Sub

End Class
