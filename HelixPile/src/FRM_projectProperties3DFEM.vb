''' <summary>
''' Dialog that edits a 3D finite-element model's settings: domain bounds, mesh density, minimum
''' cohesion and several solution switches. The constructor fills the controls from the settings
''' object it receives, keeps that object in FEM3dpropertiesREF and shows the project's length and
''' cohesion units beside the inputs. OK writes every control back into the same stored object and
''' rebuilds the project's systematic 3D model. Cancel closes without writing anything. Two checkbox
''' handlers switch the mesh controls and show or hide the cohesion group.
''' </summary>
Public Class FRM_projectProperties3DFEM
    Dim FEM3dpropertiesREF As FEM3D_Model_properties


    Sub New(ByRef FEM3dproperties As FEM3D_Model_properties)

        ' This call is required by the designer
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)

        LAB_L1.Text = Project3D.GeneralInfo.UnitL
        LAB_L2.Text = Project3D.GeneralInfo.UnitL
        LAB_L3.Text = Project3D.GeneralInfo.UnitL
        LAB_L4.Text = Project3D.GeneralInfo.UnitL
        LAB_L5.Text = Project3D.GeneralInfo.UnitL
        LAB_L6.Text = Project3D.GeneralInfo.UnitL
        LAB_c1.Text = Project3D.GeneralInfo.UnitC

        ' Kept so the OK handler can write the edits back into the same settings object.
        FEM3dpropertiesREF = FEM3dproperties

        txt_xmin.Text = FEM3dproperties.Xmin
        txt_ymin.Text = FEM3dproperties.Ymin
        txt_zmin.Text = FEM3dproperties.Zmin
        txt_xmax.Text = FEM3dproperties.Xmax
        txt_ymax.Text = FEM3dproperties.Ymax

        CBX_Coarse.SelectedIndex = FEM3dproperties.FE_MeshDiscritization3D
        CHK_userdefinedmesh.Checked = FEM3dproperties.FE_UserdefinedMesh3D
        WriteTextBox(FEM3dproperties.FE_soilmesh3D, TXT_soilsize, 0, False)

        CHK_UseMinC.Checked = FEM3dpropertiesREF.UseMinimumCohesion
        ' The stored minimum cohesion is loaded even when the checkbox is off, so it survives
        ' being switched off and back on.
        TXT_minC.Text = FEM3dpropertiesREF.MinCohesion

        CBX_HS_MODEL.SelectedIndex = FEM3dproperties.FE_HardeningSoil_Solution
        CHK_KoImposed.Checked = FEM3dproperties.FEMenableK0Conditions
        CHK_WallsAsSinglePanel.Checked = FEM3dproperties.ModelWallSegmentsAsSingleItems
    End Sub

    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click

        FEM3dpropertiesREF.Xmin = txt_xmin.Text
        FEM3dpropertiesREF.Ymin = txt_ymin.Text
        FEM3dpropertiesREF.Zmin = txt_zmin.Text
        FEM3dpropertiesREF.Xmax = txt_xmax.Text
        FEM3dpropertiesREF.Ymax = txt_ymax.Text

        FEM3dpropertiesREF.FE_MeshDiscritization3D = CBX_Coarse.SelectedIndex
        FEM3dpropertiesREF.FE_UserdefinedMesh3D = CHK_userdefinedmesh.Checked
        FEM3dpropertiesREF.FE_soilmesh3D = TXT_soilsize.Text

        ' Runs only after all three mesh fields are stored, so it works from the new mesh settings
        ' and not the old ones.
        FEM3dpropertiesREF.AdjustAutomaticMeshFactors()

        FEM3dpropertiesREF.FE_HardeningSoil_Solution = CBX_HS_MODEL.SelectedIndex
        FEM3dpropertiesREF.FEMenableK0Conditions = CHK_KoImposed.Checked

        FEM3dpropertiesREF.UseMinimumCohesion = CHK_UseMinC.Checked
        FEM3dpropertiesREF.MinCohesion = TXT_minC.Text
        FEM3dpropertiesREF.ModelWallSegmentsAsSingleItems = CHK_WallsAsSinglePanel.Checked

        ' Built only after every setting is stored, and it replaces the project's previous
        ' systematic model.
        Project3D.systematic3d = New systematicFEMmodel3D(Project3D, False, False)
        Project3D.systematic3d.PostProcesstype = enumPostProcesstype.FEM

        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub

    Private Sub CHK_userdefinedmesh_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_userdefinedmesh.CheckedChanged
        ' A user-defined mesh and the preset coarseness list are mutually exclusive: checking the
        ' box enables the manual panel and disables the preset list.
        PAN_MESH_REF.Enabled = CHK_userdefinedmesh.Checked
        CBX_Coarse.Enabled = Not CHK_userdefinedmesh.Checked


    End Sub

    Private Sub CHK_UseMinC_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseMinC.CheckedChanged
        ' The minimum-cohesion inputs are shown only while the option is ticked.
        GRB_MIN_C.Visible = CHK_UseMinC.Checked
    End Sub
End Class
