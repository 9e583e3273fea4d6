' Moves AS1170 load factor settings between a MOD_SoilCodes.SoilCodeCase and this form's controls,
' with one method for each direction. UpdateAS1170_Parameters fills the check box and fifteen
' max/min text box pairs from the case, and GetAS1170_Parameters reads the same controls back into
' the same fields. Each direction uses a two-line helper that handles one AASHTO_LoadFactor. The
' two lists pair controls and fields identically, so a pair added to one method must also be added
' to the other.
Partial Public Class FRM_UserLoadComb
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The text boxes are filled whether or not HasAS1170Factors is set, so unchecking the box does
    ''' not clear the factor values shown.
    ''' </summary>
    Private Sub UpdateAS1170_Parameters(ByRef s As MOD_SoilCodes.SoilCodeCase)
        Me.CHK_HasAS1170.Checked = s.HasAS1170Factors
        UpdateLoadFactorTextBoxes(Me.TXT_LL_FDD_Max, Me.TXT_LL_FDD_Min, s.FS_AS1170_FLOORS_DISTRIBUTED)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_FDSO_Max, Me.TXT_LL_FDSO_Min, s.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_RDFL_Max, Me.TXT_LL_RDFL_Min, s.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_RDO_Max, Me.TXT_LL_RDO_Min, s.FS_AS1170_ROOFS_DISTRIBUTED_OTHER)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_FC_Max, Me.TXT_LL_FC_Min, s.FS_AS1170_FLOORS_CONCENTRATED)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_FCD_Max, Me.TXT_LL_FCD_Min, s.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_RCFL_Max, Me.TXT_LL_RCFL_Min, s.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_RCO_Max, Me.TXT_LL_RCO_Min, s.FS_AS1170_ROOFS_CONCENTRATED_OTHER)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_RCB_Max, Me.TXT_LL_RCB_Min, s.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES)
        UpdateLoadFactorTextBoxes(Me.TXT_LL_MTW_Max, Me.TXT_LL_MTW_Min, s.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT)

        ' These five pairs come after the ten live-load pairs, in the same order used by
        ' GetAS1170_Parameters.
        UpdateLoadFactorTextBoxes(Me.TXT_Feu_Max, Me.TXT_Feu_Min, s.FS_AS1170_FeU)
        UpdateLoadFactorTextBoxes(Me.TXT_FE_max, Me.TXt_FE_Min, s.FS_AS1170_Fe)
        UpdateLoadFactorTextBoxes(Me.TXT_FPND_Max, Me.TXT_FPND_Min, s.FS_AS1170_FPND)
        UpdateLoadFactorTextBoxes(Me.TXT_FLPW_Max, Me.TXT_FLPW_Min, s.FS_AS1170_Flp_WellDefined)
        UpdateLoadFactorTextBoxes(Me.TXT_FLPn_MAX, Me.TXT_FLPn_Min, s.FS_AS1170_Flp_NotWellDefined)
    End Sub


    ''' <summary>
    ''' The ByRef on L has no effect here because only the text boxes are written.
    ''' </summary>
    Private Sub UpdateLoadFactorTextBoxes(ByRef TMAX As TextBox, ByRef TMIN As TextBox, ByRef L As MOD_SoilCodes.AASHTO_LoadFactor)
        TMAX.Text = L.ValMax
        TMIN.Text = L.ValMin
    End Sub

    ''' <summary>
    ''' Fields are written one at a time, so an exception in a later pair leaves the earlier fields
    ''' of s already updated.
    ''' </summary>
    Private Sub GetAS1170_Parameters(ByRef s As MOD_SoilCodes.SoilCodeCase)
        s.HasAS1170Factors = Me.CHK_HasAS1170.Checked
        GetLoadFactorTextBoxes(Me.TXT_LL_FDD_Max, Me.TXT_LL_FDD_Min, s.FS_AS1170_FLOORS_DISTRIBUTED)
        GetLoadFactorTextBoxes(Me.TXT_LL_FDSO_Max, Me.TXT_LL_FDSO_Min, s.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER)
        GetLoadFactorTextBoxes(Me.TXT_LL_RDFL_Max, Me.TXT_LL_RDFL_Min, s.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT)
        GetLoadFactorTextBoxes(Me.TXT_LL_RDO_Max, Me.TXT_LL_RDO_Min, s.FS_AS1170_ROOFS_DISTRIBUTED_OTHER)
        GetLoadFactorTextBoxes(Me.TXT_LL_FC_Max, Me.TXT_LL_FC_Min, s.FS_AS1170_FLOORS_CONCENTRATED)
        GetLoadFactorTextBoxes(Me.TXT_LL_FCD_Max, Me.TXT_LL_FCD_Min, s.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC)
        GetLoadFactorTextBoxes(Me.TXT_LL_RCFL_Max, Me.TXT_LL_RCFL_Min, s.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT)
        GetLoadFactorTextBoxes(Me.TXT_LL_RCO_Max, Me.TXT_LL_RCO_Min, s.FS_AS1170_ROOFS_CONCENTRATED_OTHER)
        GetLoadFactorTextBoxes(Me.TXT_LL_RCB_Max, Me.TXT_LL_RCB_Min, s.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES)
        GetLoadFactorTextBoxes(Me.TXT_LL_MTW_Max, Me.TXT_LL_MTW_Min, s.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT)

        GetLoadFactorTextBoxes(Me.TXT_Feu_Max, Me.TXT_Feu_Min, s.FS_AS1170_FeU)
        GetLoadFactorTextBoxes(Me.TXT_FE_max, Me.TXt_FE_Min, s.FS_AS1170_Fe)
        GetLoadFactorTextBoxes(Me.TXT_FPND_Max, Me.TXT_FPND_Min, s.FS_AS1170_FPND)
        GetLoadFactorTextBoxes(Me.TXT_FLPW_Max, Me.TXT_FLPW_Min, s.FS_AS1170_Flp_WellDefined)
        GetLoadFactorTextBoxes(Me.TXT_FLPn_MAX, Me.TXT_FLPn_Min, s.FS_AS1170_Flp_NotWellDefined)
    End Sub

    ''' <summary>
    ''' The ByRef on L lets the assignments reach the field of s even if AASHTO_LoadFactor is a
    ''' value type.
    ''' </summary>
    Private Sub GetLoadFactorTextBoxes(ByRef TMAX As TextBox, ByRef TMIN As TextBox, ByRef L As MOD_SoilCodes.AASHTO_LoadFactor)
        ' Text goes through Visual Basic's implicit conversion, so if ValMax is numeric, text that
        ' cannot be parsed, including empty text, throws InvalidCastException.
        L.ValMax = TMAX.Text
        L.ValMin = TMIN.Text
    End Sub


End Class
