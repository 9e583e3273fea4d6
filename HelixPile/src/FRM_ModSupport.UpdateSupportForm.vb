' Fills the support-editing form's controls from one Support object at a given construction stage.
' UpdateSupportForm first copies general flags and values into controls, then branches on the
' support's Type code to decide which inputs are enabled or visible. It hides the prestress and
' stiffness panels when the current design section uses neither springs nor FE. Stage-indexed
' arrays are read at CurStage, and some reads sit in Try blocks that fall back to defaults.
' Project-wide state comes from MOD_3D_Project.Project3D, indexed by ModMain.nDesignSection and
' nSectionCur.
Imports DeepEx
Imports GeometryCore
Imports HelixPile.MOD_SoilStatic
Imports HelixPile.MOD_Supports

Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

#Region "private declarations"

#End Region

#Region "Parameters"

#End Region

#Region "Controls"

#End Region

#Region "Display Support Info"
    ''' <summary>
    ''' CurStage must be a valid index into the support's stage arrays (IsActive, TreatSlabAsPlug,
    ''' AutoLength, IsPrestressed, Prestress, PaccidentY, PaccidentH), because those reads are not
    ''' guarded. A ComboBox raises an exception if SelectedIndex is set outside -1 to the item count
    ''' minus one, so the stored indexes must fit each list.
    ''' </summary>
    Private Sub UpdateSupportForm(MySPT As Support, CurStage As Integer)
#Region "Check Box Active"
        CHK_Active.Checked = MySPT.IsActive(CurStage)
#End Region

        ' These locals start as False and are set only by particular Type branches. PrestressOK is
        ' set only for Type 0, UnbracedOK for Types 0, 1, 2, 3 and 7, and PermanentTreatment only
        ' for Type 3.
        Dim GetSection As Integer
        Dim PrestressOK As Boolean
        Dim UnbracedOK As Boolean
        Dim PermanentTreatment As Boolean

        'Editing general data
        Dim GeneralInfo = MOD_3D_Project.Project3D.GeneralInfo
        CHK_IsHelical.Visible = EnableHelicalAnchors
        CHK_IsHelical.Enabled = EnableHelicalAnchors
        CHK_ReleaseVerticalReaction.Checked = MySPT.ReleaseSlabVerticalEnds
        CHK_ReleaseEndReaction.Checked = MySPT.ReleaseEndReaction
        CHK_IsHelical.Checked = MySPT.IsHelicalAnchor
        CHK_AllowTension.Checked = MySPT.AllowTension
        CHK_IsSlave.Checked = MySPT.IsSlave
        CHK_TreatAsBaseSlab.Checked = MySPT.TreatSlabAsPlug(CurStage)
        CHK_NonLinear.Checked = MySPT.UseElastoPlastic
        CBX_SectionType.SelectedIndex = MySPT.StrutSectionType
        CBX_SupportType.SelectedIndex = MySPT.Type
        TXT_BetaTemp.Text = MySPT.BetaTemp
        CHK_AdjustStiffness.Checked = MySPT.AdjustStiffness
        TXT_MinEccentricity.Text = MySPT.MinEccentricity
        TXT_MinEccentricityY.Text = MySPT.MinEccentricityY


        'Editing specific data according to support type
        Select Case MySPT.Type
            ' Prestress input is offered only when no end wall is linked (WallIndexEnd < 0) and
            ' the section uses springs or FE. Together with the check further down, PrestressOK
            ' ends up as UseSprings Or UseFE for such supports.
            Case 0

                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False

                CBX_Index.SelectedIndex = MySPT.Index
                If MySPT.WallIndexEnd < 0 Then
                    PrestressOK = MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).UseSprings
                    If MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).UseFE Then
                        PrestressOK = True
                    End If
                End If
                UnbracedOK = True

            Case 1

                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False
                CBX_Index.SelectedIndex = MySPT.Index
                UnbracedOK = True
                CBX_SectionType.Visible = True

            Case 2

                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False
                CBX_Index.SelectedIndex = MySPT.Index
                UnbracedOK = True
                CBX_SectionType.Visible = True

            Case 3

                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False
                CBX_Index.SelectedIndex = MySPT.Index
                UnbracedOK = True
                PermanentTreatment = True


            Case 4

                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False

            Case 5

                TXT_K.Enabled = True
                CHK_NonLinear.Enabled = True
                ' A Type 5 index that does not fit the combo list clears the selection to -1
                ' instead of failing the whole form update.
                Try
                    CBX_Index.SelectedIndex = MySPT.Index
                Catch ex As Exception
                    CBX_Index.SelectedIndex = -1
                End Try
                EfgGroupBox7.Visible = True

            ' This branch leaves TXT_K and CHK_NonLinear as they already were. Position is shifted
            ' by one, so Position -1 selects item 0 and Position 0 selects item 1.
            Case 6
                CBX_Index.SelectedIndex = MySPT.Index
                CBX_Position2.SelectedIndex = MySPT.Position + 1
                Button1N.Visible = True

            Case 7
                TXT_K.Enabled = False
                CHK_NonLinear.Enabled = False
                CBX_Index.SelectedIndex = MySPT.Index
                UnbracedOK = True
                CBX_SectionType.Visible = False
        End Select

        ' Without springs or FE there is nothing for these panels to act on, so both flags are
        ' forced off whatever the Type branch set.
        If MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).UseSprings = False And
           MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).UseFE = False Then
            PrestressOK = False
            UnbracedOK = False
        End If
        PAN_StiffnessOptions.Visible = UnbracedOK
        PAN_Rfix.Visible = PrestressOK

        TXT_StiffnessAdjustPercent.Text = MySPT.StiffAdjustPercent
        TXT_Krot.Text = MySPT.kROT
        TXT_K.Text = MySPT.kt
        TXT_FSP_MAX.Text = MySPT.FSP_MAX
        TXT_FSP_MIN.Text = MySPT.FSP_MIN
        CHK_TreatAsBaseSlab.Visible = PermanentTreatment

        CHK_ELPL_UseMaterial.Checked = MySP.UseMaterialStiff
        TXT_ELPL_Stiff.Text = MySPT.ELPL_stiff
        CBX_MatType.SelectedIndex = MySPT.MatType
        CBX_ELPL_MatIndex.SelectedIndex = MySPT.MatIndex

        ' Maps the Boolean onto the two-item list: True selects item 1 and False selects item 0.
        If MySPT.IsPermanent = True Then CBX_Permanent.SelectedIndex = 1 Else CBX_Permanent.SelectedIndex = 0
        TXT_Lfix.Text = MySPT.Lfix
        TXT_Lfree.Text = MySPT.Lfree
        TXT_Rfix.Text = MySPT.Rfix

        TXT_X.Text = MySPT.X
        TXT_Z.Text = MySPT.Z
        TXT_Angle.Text = MySPT.Angle
        TXT_AngleB.Text = MySPT.AnglePlane
        TXT_S.Text = MySPT.S

        CHK_AutoLength.Checked = MySPT.AutoLength(CurStage)
        ' If wL is too short for CurStage, it is resized to upper bound Nstages of the current
        ' section (old values kept), and the box shows 0.
        Try
            TXT_LLslab.Text = MySPT.wL(CurStage)
        Catch ex As Exception
            ReDim Preserve MySPT.wL(MOD_3D_Project.Project3D.DesignSections(nSectionCur).Nstages)
            TXT_LLslab.Text = 0
        End Try


        CHK_AdjustPrestress.Checked = MySPT.IsPrestressed(CurStage)
        TXT_Prestress.Text = MySPT.Prestress(CurStage)


        ' Shows a stage range of 1 to Nstages when a section is current and has at least one
        ' stage. Without a current section, the range runs from 0 to the upper bound of
        ' MySP.IsActive.
        If nSectionCur >= 0 Then
            If MOD_3D_Project.Project3D.DesignSections(nSectionCur).Nstages >= 1 Then
                TXT_Pr1.Text = 1
                TXT_Pr2.Text = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Nstages
            End If
        Else
            TXT_Pr1.Text = 0
            TXT_Pr2.Text = MySP.IsActive.GetUpperBound(0)
        End If

        If MySPT.IsPrestressed(CurStage) = True Then
            TXT_Prestress.Enabled = True
            GRB_PrestressOptions.Enabled = True
        Else
            TXT_Prestress.Enabled = False
            GRB_PrestressOptions.Enabled = False
        End If

        ' These blocks run after the IsPrestressed check above. The options group's final Enabled
        ' state therefore follows IsActive for the stage, while TXT_Prestress keeps following
        ' IsPrestressed.
        If MySPT.IsActive(CurStage) = False Then

            GRB_PrestressOptions.Enabled = False

            GRB_PrestressOptions.Enabled = False
        End If

        If MySPT.IsActive(CurStage) = True Then

            GRB_PrestressOptions.Enabled = True

            GRB_PrestressOptions.Enabled = True
        End If


        If MySPT.UseCustomUnbraced Then
            CHK_UserUnbraced.Checked = True
            TXT_LuH.Enabled = True
            TXT_LuV.Enabled = True
        Else
            CHK_UserUnbraced.Checked = False
            TXT_LuH.Enabled = False
            TXT_LuV.Enabled = False

        End If
        TXT_LuH.Text = MySPT.LuH
        TXT_LuV.Text = MySPT.LuV

        ' Type 6 matches no case here, so the unbraced controls keep whatever state they already
        ' had.
        Select Case MySPT.Type
            Case 0
                GRB_Unbraced.Enabled = False
                CHK_UserUnbraced.Enabled = False
            Case 1
                GRB_Unbraced.Enabled = True
                CHK_UserUnbraced.Enabled = True
            Case 2
                GRB_Unbraced.Enabled = True
                CHK_UserUnbraced.Enabled = True
            Case 3
                GRB_Unbraced.Enabled = True
                CHK_UserUnbraced.Enabled = True
            Case 4
                GRB_Unbraced.Enabled = False
                CHK_UserUnbraced.Enabled = False
            Case 5
                GRB_Unbraced.Enabled = False
                CHK_UserUnbraced.Enabled = False
            Case 7
                GRB_Unbraced.Enabled = False
                CHK_UserUnbraced.Enabled = False

        End Select
        ' If either thermal array is too short for CurStage, the error is ignored and the boxes
        ' keep their previous text.
        Try
            TXT_ThermalE.Text = MySPT.ThermalE(CurStage)
            TXT_Temperature.Text = MySPT.Temperature(CurStage)
        Catch ex As Exception
        End Try

        SLAB_EffectI.Value = MySP.MomentEffective

        'heel blocks
        Try
            ' If the stored heel-block index does not fit the list, the connection is shown
            ' unchecked and both heel-block controls are disabled. The support's own values are
            ' not changed.
            CHK_ConnectToHeelBlock.Checked = MySPT.IsConnectedToHeelBlock
            CBX_HeelBlocks.SelectedIndex = MySPT.HeelBlockConnectionIndex
        Catch ex As Exception
            CHK_ConnectToHeelBlock.Checked = False
            CHK_ConnectToHeelBlock.Enabled = False
            CBX_HeelBlocks.Enabled = False
        End Try

        CHK_SecondaryPY.Checked = MySPT.IncludeSecondaryPY

        ' For a Type 0 support with no end wall and a valid heel-block link, the heel-block panel
        ' replaces the fixed-length input and its labels.
        If MySPT.Type = 0 Then
            If MySPT.WallIndexEnd < 0 Then
                If MySPT.IsConnectedToHeelBlock = True And MySPT.HeelBlockConnectionIndex >= 0 Then
                    PAN_HeelBlock.Visible = True
                    TXT_Lfix.Visible = False
                    Label5.Visible = False
                    LAB_L6.Visible = False
                End If
            End If

        End If

        TXT_PyAcc.Text = MySPT.PaccidentY(CurStage)
        TXT_PhAcc.Text = MySPT.PaccidentH(CurStage)

        CHK_ShareLoad.Checked = MySPT.ShareReactionload

        Try
            ' The stored index is shifted by one, so -1 selects item 0. On failure, item 0 is
            ' chosen only when a section is current.
            CBX_SharedSuppIndx.SelectedIndex = MySPT.SharedSupportIndex + 1
        Catch ex As Exception
            If nSectionCur >= 0 Then CBX_SharedSuppIndx.SelectedIndex = 0
        End Try

        ' Sets the section type again with the same value as earlier, after the Type branches have
        ' changed the control's visibility.
        CBX_SectionType.SelectedIndex = MySPT.StrutSectionType

        CBX_BaseReaction.SelectedIndex = MySPT.BaseSpringMethod
        TXT_BaseReactModulus.Text = MySPT.BaseSubgradeReaction

        GetSection = MySPT.MyPile.MyPile.MyPile.PileInstallMethod
        ' The install method is clamped to at least 1 and then made zero-based. Values 0 and 1
        ' both select item 0, and 3 selects item 2.
        GetSection = Math.Max(GetSection, 1)
        CBX_PileTypeMethod.SelectedIndex = GetSection - 1
        CBX_DrivenConcType.SelectedIndex = MySPT.MyPile.MyPile.MyPile.PrecastTypeDriven
        CHK_TipIsPlugged.Checked = MySPT.MyPile.MyPile.MyPile.PileTipIsPlugged


        WriteTextBox(MySPT.MyWidth, TXT_Width, 0, False)
        TXT_MSE_ConnectionStrengthPercent.Text = MySPT.MSE_ConnectionPercent
        TXT_MSE_ConnectionStrengthUser.Text = MySPT.MSE_ConnectionStrengthUser
        CBX_MSE_ConnectStrengthType.SelectedIndex = MySPT.MSE_ConnectionStrengthType
    End Sub
#End Region

End Class
