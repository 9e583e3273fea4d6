Partial Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        Xo = 60
        Zo = 60
        ZB_Tlb = 20
        SCLLOAD = 20.0
        SCLPLATEresults = 20.0
        SCLlineLoad = 20.0
        ClickIs = 0
        ButtonIsLeft = False
        ButtonIsRight = False
        UserDoubleClick = False
        CurrentBuilding = 0
        CurrentItemType = -1
        CurrentItemIndex = -1
        CurrentGenMenuCommand = -1
        UserIsPressingDeleteB = False
        UpdateTabStagesNow = True
        tempSlopeSurface = New MOD_SlopeStabl.SlidingSurface()
        tempSlopeSurfaceList = New List(Of MOD_SlopeStabl.SlidingSurface)()
        doNotRepaint = False
        SEL_T = -1
        Object_Dragging = False
        TempLineLoad = New MOD_LineLoads.LineLoad()
        TempSupport = New MOD_PileClass.Pile()
        tempSurcharge = New MOD_StripSurcharges.Surcharge()
        UserIsZooming = False
        InitializeComponent()
        Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-RIBBON-LICENSE-KEY"
        Dim i As Integer
        MOD_Localization.AddUserControlToXml(Me, xDoc, node)
        Gen_Act.Tag = 1
        Gen_Deact.Tag = 2
        Gen_Edit1.Tag = 3
        Gen_FromAct.Tag = 4
        Gen_FromDeact.Tag = 5
        Gen_BeforeAct.Tag = 6
        Gen_BeforeDeact.Tag = 7
        Gen_AllAct.Tag = 8
        Gen_AllDeact.Tag = 9
        Gen_FromAct.Text = Gen_Act.Text
        Gen_FromDeact.Text = Gen_Deact.Text
        Gen_BeforeAct.Text = Gen_Act.Text
        Gen_BeforeDeact.Text = Gen_Deact.Text
        Gen_AllAct.Text = Gen_Act.Text
        Gen_AllDeact.Text = Gen_Deact.Text
        PassLanguageToMenus()
        Try
            For i = 0 To MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).Stages().Count - 1
                TBC_Stages.TabPages(i).Text = MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).Stages(i).Name
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal nS1 As Integer)
        Xo = 60
        Zo = 60
        ZB_Tlb = 20
        SCLLOAD = 20.0
        SCLPLATEresults = 20.0
        SCLlineLoad = 20.0
        ClickIs = 0
        ButtonIsLeft = False
        ButtonIsRight = False
        UserDoubleClick = False
        CurrentBuilding = 0
        CurrentItemType = -1
        CurrentItemIndex = -1
        CurrentGenMenuCommand = -1
        UserIsPressingDeleteB = False
        UpdateTabStagesNow = True
        tempSlopeSurface = New MOD_SlopeStabl.SlidingSurface()
        tempSlopeSurfaceList = New List(Of MOD_SlopeStabl.SlidingSurface)()
        doNotRepaint = False
        SEL_T = -1
        Object_Dragging = False
        TempLineLoad = New MOD_LineLoads.LineLoad()
        TempSupport = New MOD_PileClass.Pile()
        tempSurcharge = New MOD_StripSurcharges.Surcharge()
        UserIsZooming = False
        InitializeComponent()
        nSectionCur = nS1
        SetMissingNamesToToolstrip()
        InitFormLocale()
        ToolTip1.Active = True
        MODgraphs.DefaultDataSeriesSettings(MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).SurfaceSettings, Color.Black)
        MODgraphs.DefaultDataSeriesSettings(MOD_3D_Project.Project3D.DesignSections(ModMain.nDesignSection).WaterSettings, Color.Blue)
        PointSelectX = New Double(3) {}
        PointSelectY = New Double(3) {}
        UpdateTabStagesNow = True
        Try
            Update_TBstages(MOD_3D_Project.Project3D.DesignSections(nSectionCur), TBC_Stages)
        Catch ex As Exception
        End Try
        UpdateTabStagesNow = False
        MOD_3D_Project.Project3D.DesignSections(nSectionCur).UpdateDetectionPathsNow = True
        Try
            MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Stages().Count - 1
            TBC_Stages.SelectedIndex = MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur
        Catch ex As Exception
        End Try
        Try
            Text = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Name
        Catch ex As Exception
        End Try
        MTXT_Command.Top = StatusStrip1.Location.Y + 3
        MTXT_Command.Width = Me.Width - 25
        MTXT_Command.Top = StatusStrip1.Top + 3
        MOD_3D_Project.Project3D.DesignSections(nSectionCur).UpdateBitmapsNow = True
        MOD_DesignSection.WhatCalledMe = "0: Initial FormMain_New.vb . NEW EVENT"
        Gen_Act.Tag = 1
        Gen_Deact.Tag = 2
        Gen_Edit1.Tag = 3
        Gen_FromAct.Tag = 4
        Gen_FromDeact.Tag = 5
        Gen_BeforeAct.Tag = 6
        Gen_BeforeDeact.Tag = 7
        Gen_AllAct.Tag = 8
        Gen_AllDeact.Tag = 9
        Gen_FromAct.Text = Gen_Act.Text
        Gen_FromDeact.Text = Gen_Deact.Text
        Gen_BeforeAct.Text = Gen_Act.Text
        Gen_BeforeDeact.Text = Gen_Deact.Text
        Gen_AllAct.Text = Gen_Act.Text
        Gen_AllDeact.Text = Gen_Deact.Text
        PassLanguageToMenus()
        Try
            DrawBuffered()
            Me.Show()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, "ERROR DRAWING THE DIALOG")
        End Try
    End Sub

    Private Sub SetMissingNamesToToolstrip()
        MenuItem1.Name = "MenuItem1"
        MenuItem2.Name = "MenuItem2"
        MenuItem3.Name = "MenuItem3"
        MenuItem4.Name = "MenuItem4"
        ActivateSupport.Name = "ActivateSupport"
        DeactivateSupport.Name = "DeactivateSupport"
        EditSupport.Name = "EditSupport"
        PrestressSupport.Name = "PrestressSupport"
        Menu6.Name = "Menu6"
        Menu7.Name = "Menu7"
        ActivateFromStage.Name = "ActivateFromStage"
        DeactivateFromStage.Name = "DeactivateFromStage"
        ActivateBeforeStage.Name = "ActivateBeforeStage"
        DeactivateBeforeStage.Name = "DeactivateBeforeStage"
        ActivateAllStages.Name = "ActivateAllStages"
        DeactivateAllStages.Name = "DeactivateAllStages"
        Menu8.Name = "Menu8"
        EditBoring.Name = "EditBoring"
        MenuItem16.Name = "MenuItem16"
        SUR_Activate.Name = "SUR_Activate"
        SUR_Deactivate.Name = "SUR_Deactivate"
        SUR_Edit.Name = "SUR_Edit"
        SUR_Fr.Name = "SUR_Fr"
        SUR_FromActivate.Name = "SUR_FromActivate"
        SUR_FromDeactivate.Name = "SUR_FromDeactivate"
        SUR_Before.Name = "SUR_Before"
        SUR_BeforeActivate.Name = "SUR_BeforeActivate"
        SUR_BeforeDeactivate.Name = "SUR_BeforeDeactivate"
        SUR_AllActivate.Name = "SUR_AllActivate"
        SUR_AllDeactivate.Name = "SUR_AllDeactivate"
        LineL_Act.Name = "LineL_Act"
        LineL_Deact.Name = "LineL_Deact"
        LineL_Edit.Name = "LineL_Edit"
        LineL_from.Name = "LineL_from"
        LineL_fromAct.Name = "LineL_fromAct"
        LineL_fromDeact.Name = "LineL_fromDeact"
        MenuItem12.Name = "MenuItem12"
        LineL_beforeAct.Name = "LineL_beforeAct"
        LineL_beforeDeact.Name = "LineL_beforeDeact"
        LineL_AllDeact.Name = "LineL_AllDeact"
        LineL_All.Name = "LineL_All"
        LineL_AllAct.Name = "LineL_AllAct"
        MNU_SetLeftEL.Name = "MNU_SetLeftEL"
        MNU_SetRightEL.Name = "MNU_SetRightEL"
        MNU_ResetGlb_Level.Name = "MNU_ResetGlb_Level"
        MenuItem5.Name = "MenuItem5"
        MNU_LeftBench.Name = "MNU_LeftBench"
        MNU_RightBench.Name = "MNU_RightBench"
        MNU_LeftSlope.Name = "MNU_LeftSlope"
        MNU_RightSlope.Name = "MNU_RightSlope"
        Foot_Activate.Name = "Foot_Activate"
        Foot_Deactivate.Name = "Foot_Deactivate"
        Foot_Edit.Name = "Foot_Edit"
        Foot_Fr.Name = "Foot_Fr"
        MenuItem14.Name = "MenuItem14"
        MenuItem18.Name = "MenuItem18"
        Foot_FromActivate.Name = "Foot_FromActivate"
        Foot_FromDeactivate.Name = "Foot_FromDeactivate"
        Foot_BeforeActivate.Name = "Foot_BeforeActivate"
        Foot_BeforeDeactivate.Name = "Foot_BeforeDeactivate"
        Foot_AllActivate.Name = "Foot_AllActivate"
        Foot_AllDeactivate.Name = "Foot_AllDeactivate"
        MNU_Rstat.Name = "MNU_Rstat"
        MenuItem9.Name = "MenuItem9"
        MNU_AddSoilChanges.Name = "MNU_AddSoilChanges"
        MNU_CopyScreen.Name = "MNU_CopyScreen"
        Gen_Act.Name = "Gen_Act"
        Gen_Deact.Name = "Gen_Deact"
        Gen_Edit1.Name = "Gen_Edit1"
        MenuItem10.Name = "MenuItem10"
        MenuItem15.Name = "MenuItem15"
        MenuItem20.Name = "MenuItem20"
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents X As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Y As System.Windows.Forms.StatusBarPanel
    Friend WithEvents STB As System.Windows.Forms.StatusBar
    Friend WithEvents Command As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MouseIsOver As System.Windows.Forms.StatusBarPanel
    Friend WithEvents ExcavationMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents Stage As System.Windows.Forms.StatusBarPanel
    Friend WithEvents SupportMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents WallMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem

    Friend WithEvents BoringsMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ActivateSupport As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateSupport As System.Windows.Forms.MenuItem
    Friend WithEvents EditSupport As System.Windows.Forms.MenuItem
    Friend WithEvents PrestressSupport As System.Windows.Forms.MenuItem
    Friend WithEvents Menu6 As System.Windows.Forms.MenuItem
    Friend WithEvents Menu7 As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateFromStage As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateFromStage As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateBeforeStage As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateBeforeStage As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateAllStages As System.Windows.Forms.MenuItem
    Friend WithEvents Layer_BringFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Layer_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Scale As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MNU_Change_Kwu As System.Windows.Forms.MenuItem
End Class
