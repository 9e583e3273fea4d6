Partial Public Class FRM_Main

    ''' <summary>
    ''' Runs the analysis of every design section in turn (DesignSection.CalculateDesignSection with
    ''' the project soils), then refreshes the views. With Silent (batch exports) errors are only
    ''' written to the console; otherwise the first failing section is reported in a message box.
    ''' </summary>
    Public Sub PerformAllCalcs(ByVal Silent As Boolean)
        Dim old As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Try
            For i As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
                Try
                    Project3D.DesignSections(i).CalculateDesignSection(Project3D.Soils, i, Project3D)
                Catch ex As Exception
                    Console.WriteLine("Design section " & i & ": " & ex.Message)
                    If Not Silent Then
                        MessageBox.Show("Analysis of " & Project3D.DesignSections(i).Name & " failed: " & ex.Message, ModMain.MyProgName & ": Analysis", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Try
            Next
        Finally
            Me.Cursor = old
        End Try
        refreshViews()
        Invalidate()
    End Sub

    Private Sub btnCalcAll_Click(sender As Object, e As EventArgs) Handles btnCalcAll.Click
        PerformAllCalcs(False)
    End Sub

    ''' <summary>
    ''' Runs the analysis of the current design section only, reporting a failure as PerformAllCalcs does.
    ''' </summary>
    Private Sub btnCalcSelected_Click(sender As Object, e As EventArgs) Handles btnCalcSelected.Click
        Dim old As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Try
            Project3D.DesignSections(nDesignSection).CalculateDesignSection(Project3D.Soils, nDesignSection, Project3D)
        Catch ex As Exception
            MessageBox.Show("Analysis of " & Project3D.DesignSections(nDesignSection).Name & " failed: " & ex.Message, ModMain.MyProgName & ": Analysis", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = old
        End Try
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Opens a section view tab (FormMainNew) for design section nDES, or for the current section
    ''' when nDES is negative, selects it and makes it the current section.
    ''' </summary>
    Public Sub newDesignSectionView(Optional ByVal nDES As Integer = -1)
        If nDES < 0 Then nDES = nDesignSection
        If Project3D.DesignSections Is Nothing OrElse nDES > Project3D.DesignSections.GetUpperBound(0) Then Exit Sub
        nDesignSection = nDES
        Dim F As New FormMainNew(nDES)
        F.Dock = DockStyle.Fill
        Dim tabPage As New TabPage(Project3D.DesignSections(nDES).Name)
        tabPage.Controls.Add(F)
        TabControlDesignSection.TabPages.Add(tabPage)
        TabControlDesignSection.SelectTab(tabPage)
        Project3D.DesignSections(nDES).TabContainer = tabPage
        tabFormHash(tabPage) = F
        F.Show()
        Try
            UpdateNewGUIdesignSection(Project3D.DesignSections(nDES), Project3D.DesignSections(nDES).Stages(Project3D.DesignSections(nDES).StageCur))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the settings of section DS (its parent section for the shared ones) and of stage ST
    ''' in the ribbon: analysis mode toggles, pile analysis profiles, torque and seismic settings,
    ''' the unit system, the stage's safety factors, water and ground levels and its helical settings.
    ''' MyTabsAreUpdatingNow keeps the controls' handlers from writing the values back.
    ''' </summary>
    Friend Sub UpdateNewGUIdesignSection(ByRef DS As MOD_DesignSection.DesignSection, ByRef ST As MOD_StageClass.Stage)
        If DS Is Nothing OrElse ST Is Nothing Then Exit Sub
        Dim wasUpdating As Boolean = MyTabsAreUpdatingNow
        MyTabsAreUpdatingNow = True
        Try
            Dim P As MOD_DesignSection.DesignSection = DS
            Try
                P = Project3D.DesignSections(GetMyDSparent(Project3D.DesignSections, nDesignSection))
            Catch ex As Exception
            End Try
            TOG_ANALYSIS_SINGLE_PILE.Pressed = (P.DaldaDexanalysisMode = 0)
            TOG_ANALYSIS_PILE_CAP.Pressed = (P.DaldaDexanalysisMode = 1)
            TOG_ANALYSIS_STRUCTURE.Pressed = (P.DaldaDexanalysisMode = 2)
            TOG_ANALYSIS_WINKLER.Pressed = (P.ModelType = MOD_DesignSection.DesignSection.ModelType_PY)
            TOG_ANALYSIS_3D_FEM.Pressed = (P.ModelType = MOD_DesignSection.DesignSection.ModelType_FEM)
            CHK_UsePileAnalysisProfiles.Checked = P.UseDefaultPileAnalysisProfiles
            CHK_TorqueCalculate.Checked = P.PerformTorqueAnalysis
            CHK_UseSeismic.Checked = ST.EQ_Use
            PanelEQ.Enabled = ST.EQ_Use
            RTXT_EQ_Ax.Value = ST.EQ_ax
            RTXT_EQ_Ay.Value = ST.EQ_ay
            RTXT_EQ_Az.Value = ST.EQ_az
            listMeasurementUnits.SelectedIndex = GeneralInfo.UnitSystem - 1
            TXT_FS_Bearing.Text = ST.HelicalSettings.FS_HelicalBearing
            TXT_FS_Shaft.Text = ST.HelicalSettings.FS_HelicalShaft
            CHK_Use_Custom_FS_TBSTR.Checked = ST.Use_UserTiebackSTRFS
            TXT_Tieback_FS_STR.Text = ST.FS_TiebackSTR
            CHK_Use_WallFS.Checked = ST.UseWallFS
            RTXT_Wall_STR_FS.Text = ST.FS_STR_Wall
            RTXT_Water_Left.Value = ST.Water.Z
            RTXT_SurfaceEL_EL.Value = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            UpdateHelicalPileAnalysisSettings(ST.HelicalSettings)
        Catch ex As Exception
        Finally
            MyTabsAreUpdatingNow = wasUpdating
        End Try
    End Sub
End Class
