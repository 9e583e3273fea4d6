Partial Class FRM_Main
    Inherits System.Windows.Forms.Form


    Friend WithEvents BTN_CAN_2018_CRANES As Elegant.Ui.Button
    Private WithEvents BTN_MeshOptions As Elegant.Ui.Button
    Private WithEvents BTN_ConeUplift As Elegant.Ui.Button
    Friend WithEvents TOG_CAP_PILE_R_Z As Elegant.Ui.ToggleButton
    Private WithEvents RBTN_Results_Rot As Elegant.Ui.ToggleButton
    Friend WithEvents GRB_REINF As Elegant.Ui.RibbonGroup
    Friend WithEvents TOG_ShowSlabStrips As Elegant.Ui.ToggleButton
    Private WithEvents TOG_STRIPS_Mxx As Elegant.Ui.ToggleButton
    Private WithEvents TOG_STRIP_RES_Vxx As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_STRIP_RES_NONE As Elegant.Ui.ToggleButton
    Friend WithEvents SPLT_FOOT_R As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu22 As Elegant.Ui.PopupMenu
    Friend WithEvents Separator20ss As Elegant.Ui.Separator
    Friend WithEvents TOG_FOOT_VIEW_TOP_REBARS As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_FOOT_VIEW_BOT_REBARS As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_ShowReinforcementNames As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_DRAW_SHOW_LOADS As Elegant.Ui.ToggleButton
    Friend WithEvents Separator20 As Elegant.Ui.Separator
    Friend WithEvents BTN_CAP_OptimizeReinforcement As Elegant.Ui.Button
    Friend WithEvents Separator21 As Elegant.Ui.Separator
    Friend WithEvents TOG_SHOW_PUNCHING_SURFACES As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonGroup38 As Elegant.Ui.RibbonGroup
    Friend WithEvents DropDown1 As Elegant.Ui.DropDown
    Friend WithEvents PopupMenu23 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_TEXAS_CONE_TXDOT As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_TXDOT_SALMAN As Elegant.Ui.ToggleButton
    Friend WithEvents Separator22 As Elegant.Ui.Separator
    Friend WithEvents TOG_SalmanForceHardShale As Elegant.Ui.ToggleButton
    Friend WithEvents Separator23 As Elegant.Ui.Separator
    Friend WithEvents TOG_TXDOT_SALMAN_2024 As Elegant.Ui.ToggleButton
    Friend WithEvents TOG_SalmanUseRockQU As Elegant.Ui.ToggleButton
    Friend WithEvents PopupMenu24 As Elegant.Ui.PopupMenu
    Friend WithEvents Separator24 As Elegant.Ui.Separator
    Friend WithEvents BTN_WaveOptions As Elegant.Ui.Button
    Friend WithEvents TOG_WAVE_IsFlooding As Elegant.Ui.ToggleButton
    Friend WithEvents Separator25 As Elegant.Ui.Separator
    Friend WithEvents BTN_FloodAnalysisSettings As Elegant.Ui.Button
    Friend WithEvents TOG_FLOW_ISFLOODING As Elegant.Ui.ToggleButton
    Friend WithEvents RBTN_Results_WavePressures As Elegant.Ui.ToggleButton
    Friend WithEvents RBTN_Results_FlowPressures As Elegant.Ui.ToggleButton
    Friend WithEvents SPLT_TimberOpts As Elegant.Ui.SplitButton
    Friend WithEvents PopupMenu25 As Elegant.Ui.PopupMenu
    Friend WithEvents TOG_Timber_WetFactor As Elegant.Ui.ToggleButton
End Class
