' Tests of the main window's jobs through its own controls: File Open / Save / Save As, move model,
' the borings editor and the boring in use, loads from SAP2000 and ETABS tab files, stages, the
' analysis settings dialog, the water level, wave and flood settings, plate disturbance, plugging,
' clay behaviour, country settings, safety factors, p-y tables, program settings and the language
' list, and the refusals of the licence form and of the start's licence check; then the rules and
' error paths these rest on.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class ProgramJobsTests

    ' The main window with the language list and the program settings as the start sets them up
    ' (FRM_Main.New: Language\Lang.xml, the result series, then the settings CreateNewProject reads).
    Private Shared Function WindowWithLanguages() As FRM_Main
        Dim frm = HelixPileTests.MainWindow()
        MOD_Localization.Lang.initialize(ModMain.ParentDirectory)
        MOD_DesignSection.ResetResultDataSeriesSettings(ModMain.DrawResultsSettings, ModMain.DrawMyResults, 75)
        Dim list = HelixPileTests.Ctl(frm, "listLanguages")
        list.Items.Clear()
        For Each L In MOD_Localization.Lang.GetLangaugesOrderedById()
            list.Items.Add(L)
        Next
        MOD_Settings.ReadSettingsFromFile(False)
        Return frm
    End Function

    ' The section's pile made a helical pile (the new project's anchor has one plate).
    Private Shared Sub MakePileHelical()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = Helical_Pile.GeneralType_HELICAL
    End Sub

    <Fact>
    Public Sub SaveAsThenOpenFromTheFileMenuBringsTheProjectBack()
        Dim frm = HelixPileTests.MainWindow()
        Dim file = HelixPileTests.TempFile(".HELX")
        Try
            Project3D.DesignSections(0).Name = "Pier 7"
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SaveAs")), Sub(f) HelixPileTests.FileDialog(f, file, "Save"))
            Assert.True(IO.File.Exists(file))
            Assert.EndsWith(file, frm.Text)
            Project3D.DesignSections(0).Name = "changed"
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Open")), Sub(f) HelixPileTests.FileDialog(f, file, "Open"))
            Assert.Equal("Pier 7", Project3D.DesignSections(0).Name)
            Assert.EndsWith(file, frm.Text)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsksForANameOnlyUntilTheProjectHasOne()
        Dim frm = HelixPileTests.MainWindow()
        Dim file = HelixPileTests.TempFile(".HELX")
        Dim asked As Integer = 0
        Try
            MOD_DesignSection.MyProjectFilename = ""
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Save")),
                Sub(f)
                    asked += 1
                    HelixPileTests.FileDialog(f, file, "Save")
                End Sub)
            Assert.Equal(1, asked)
            Assert.Equal(file, MOD_DesignSection.MyProjectFilename)
            Project3D.DesignSections(0).Name = "saved again"
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Save")),
                Sub(f)
                    asked += 1
                    HelixPileTests.Press(f, "Cancel")
                End Sub)
            Assert.Equal(1, asked)
            Assert.Contains("saved again", IO.File.ReadAllText(file))
        Finally
            MOD_DesignSection.MyProjectFilename = ""
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub MoveModelElevationMovesSurfaceWaterAndPile()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        Dim water As Double = DS.Stages(0).Water.Z
        Dim pile As Double = DS.PileSupports(0).MyPile.Z
        Dim boring As Double = Project3D.Borings(1).MyLayers(1).EL
        Dim warned As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_MoveModel")),
            Sub(f)
                If TypeOf f Is FRM_LEVEL Then
                    DirectCast(f, FRM_LEVEL).TXT_EL.Text = "5"
                Else
                    warned = HelixPileTests.MessageText(f)
                End If
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Contains("READJUST ALL COORDINATES BY 5", warned)
        Assert.Equal(5.0, DS.Stages(0).SurfaceL(0).Y)
        Assert.Equal(water + 5, DS.Stages(0).Water.Z)
        Assert.Equal(pile + 5, DS.PileSupports(0).MyPile.Z)
        ' The section's boring moves with it (its soil layers are among the items moved by default).
        Assert.Equal(boring + 5, Project3D.Borings(1).MyLayers(1).EL)
        Assert.Equal(CDec(water + 5), HelixPileTests.Ctl(frm, "RTXT_Water_Left").Value)
    End Sub

    <Fact>
    Public Sub MoveModelCancelledAtTheWarningMovesNothing()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        Dim water As Double = DS.Stages(0).Water.Z
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_MoveModel")),
            Sub(f)
                If TypeOf f Is FRM_LEVEL Then
                    DirectCast(f, FRM_LEVEL).TXT_EL.Text = "5"
                    HelixPileTests.Press(f, "OK")
                Else
                    HelixPileTests.Press(f, "Cancel")
                End If
            End Sub)
        Assert.Equal(0.0, DS.Stages(0).SurfaceL(0).Y)
        Assert.Equal(water, DS.Stages(0).Water.Z)
    End Sub

    <Fact>
    Public Sub MoveModelOfAllSectionsCancelledAtEachWarningLeavesTheBorings()
        ' Two sections, "move the coordinates for all the design sections": each section's warning
        ' cancelled moves no section, and so no boring either.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "buttonAddBlankDS"))
        Dim boring As Double = Project3D.Borings(1).MyLayers(1).EL
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_MoveModel")),
            Sub(f)
                If TypeOf f Is FRM_LEVEL Then
                    DirectCast(f, FRM_LEVEL).TXT_EL.Text = "5"
                    HelixPileTests.Press(f, "OK")
                Else
                    HelixPileTests.Press(f, If(HelixPileTests.MessageText(f).Contains("all the design sections"), "Yes", "Cancel"))
                End If
            End Sub)
        Assert.Equal(0.0, Project3D.DesignSections(0).Stages(0).SurfaceL(0).Y)
        Assert.Equal(boring, Project3D.Borings(1).MyLayers(1).EL)
    End Sub

    <Fact>
    Public Sub BoringEditorAddsALayerAndASecondBoringThatTheSectionCanUse()
        Dim frm = HelixPileTests.MainWindow()
        Dim layers As Integer = Project3D.Borings(1).MyLayers.Count
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_EditBoring2")),
            Sub(f)
                Dim d = DirectCast(f, LayerData)
                HelixPileTests.ClickOn(d.BTN_AddLayer)
                HelixPileTests.ClickOn(d.BTN_AddBoring)
                HelixPileTests.Press(d, "OK")
            End Sub)
        Assert.Equal(layers + 1, Project3D.Borings(1).MyLayers.Count)
        ' The new layer starts 10 ft below the lowest one, with its soil.
        Dim B = Project3D.Borings(1).MyLayers
        Assert.Equal(B(B.Count - 2).EL - 10, B(B.Count - 1).EL)
        Assert.Equal(B(B.Count - 2).LayerIndx, B(B.Count - 1).LayerIndx)
        Assert.Equal(3, Project3D.Borings.Count)
        Dim list = HelixPileTests.Ctl(frm, "ListBoringDS")
        Assert.Equal(2, list.Items.Count)
        list.SelectedIndex = 1
        Assert.Equal(2, Project3D.DesignSections(0).BoringIndex)
    End Sub

    <Fact>
    Public Sub BoringLayerWithoutASoilIsRefused()
        Dim frm = HelixPileTests.MainWindow()
        Dim layers As Integer = Project3D.Borings(1).MyLayers.Count
        Dim warned As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_EditBoring2")),
            Sub(f)
                If TypeOf f Is LayerData Then
                    Dim d = DirectCast(f, LayerData)
                    d.DGV_Layers.Rows.Add(-50, Nothing, 1, "")
                    HelixPileTests.Press(d, "OK")
                    If d.Visible Then HelixPileTests.Press(d, "Cancel")
                Else
                    warned = HelixPileTests.MessageText(f)
                    HelixPileTests.Press(f, "OK")
                End If
            End Sub)
        Assert.Contains("Select a soil", warned)
        Assert.Equal(layers, Project3D.Borings(1).MyLayers.Count)
    End Sub

    ' A tab-delimited joint reaction table as SAP2000 exports it: a title line, the header, the units.
    Private Const SapTable As String =
        "TABLE:  Joint Reactions" & vbLf &
        "Joint" & vbTab & "OutputCase" & vbTab & "CaseType" & vbTab & "F1" & vbTab & "F2" & vbTab & "F3" & vbTab & "M1" & vbTab & "M2" & vbTab & "M3" & vbLf &
        "Text" & vbTab & "Text" & vbTab & "Text" & vbTab & "Kip" & vbTab & "Kip" & vbTab & "Kip" & vbTab & "Kip-ft" & vbTab & "Kip-ft" & vbTab & "Kip-ft" & vbLf &
        "3507" & vbTab & "DEAD" & vbTab & "LinStatic" & vbTab & "1.5" & vbTab & "2" & vbTab & "80" & vbTab & "3" & vbTab & "0" & vbTab & "0" & vbLf &
        "3507" & vbTab & "LIVE" & vbTab & "LinStatic" & vbTab & "0.5" & vbTab & "1" & vbTab & "40" & vbTab & "1" & vbTab & "0" & vbTab & "0" & vbLf &
        "3508" & vbTab & "DEAD" & vbTab & "LinStatic" & vbTab & "0" & vbTab & "0" & vbTab & "60" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbLf &
        "3508" & vbTab & "LIVE" & vbTab & "LinStatic" & vbTab & "0" & vbTab & "0" & vbTab & "30" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbLf

    ' Runs a tab-file import item: the importer form reads the file (Import), OK, then the answer
    ' to "Import loads to design sections?".
    Private Shared Sub ImportTabFile(frm As FRM_Main, item As String, file As String, toSections As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, item)),
            Sub(f)
                If TypeOf f Is FRM_ExternalLoadImporter Then
                    Dim d = DirectCast(f, FRM_ExternalLoadImporter)
                    d.TXT_FILENAME.Text = file
                    HelixPileTests.ClickOn(d.BTN_IMPORT)
                    HelixPileTests.Press(d, "OK")
                Else
                    HelixPileTests.Press(f, toSections)
                End If
            End Sub)
    End Sub

    <Fact>
    Public Sub Sap2000TabFileLoadsBecomeSectionsWithAStagePerCase()
        Dim frm = HelixPileTests.MainWindow()
        Dim file = HelixPileTests.TempFile(".TXT")
        IO.File.WriteAllText(file, SapTable)
        Dim importers As Integer = Project3D.LoadImports.Count
        Try
            ImportTabFile(frm, "BTN_ImportSAP2000_TAB", file, "Yes")
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Equal(importers + 1, Project3D.LoadImports.Count)
        Assert.Equal(MOD_ExternalLoadImporter.ExternalLoadImporter.TYPE_SAP2000_TABFILE, Project3D.LoadImports.Last().TYPE)
        ' Joint 3507 takes the new project's section, joint 3508 a new one; the pile carries the
        ' joint's load, one value per case and a stage named after each case.
        Assert.Equal(2, Project3D.DesignSections.Length)
        Dim DS = Project3D.DesignSections(0)
        Assert.Equal("Joint 3507", DS.Name)
        Assert.Equal("Joint 3508", Project3D.DesignSections(1).Name)
        Dim L = DS.PileSupports(0).MyLoads.MyLoads.Single()
        Assert.Equal(80.0, L.VAL(0).FZ)
        Assert.Equal(40.0, L.VAL(1).FZ)
        Assert.Equal(3.0, L.VAL(0).Mxx)
        Assert.Equal({"DEAD", "LIVE"}, DS.Stages.Select(Function(s) s.Name).ToArray())
        Assert.Equal(30.0, Project3D.DesignSections(1).PileSupports(0).MyLoads.MyLoads.Single().VAL(1).FZ)
    End Sub

    <Fact>
    Public Sub EtabsTabFileLoadsAreConvertedToProjectUnitsAndKeptWhenNotImported()
        ' ETABS tables name the joint in the second column and give the units under the values:
        ' kN and kN-m into the new project's kips and kip-ft.
        Dim frm = HelixPileTests.MainWindow()
        Dim file = HelixPileTests.TempFile(".TXT")
        IO.File.WriteAllText(file,
            "TABLE:  Joint Reactions" & vbLf &
            "Story" & vbTab & "Joint" & vbTab & "Output Case" & vbTab & "Case Type" & vbTab & "FX" & vbTab & "FY" & vbTab & "FZ" & vbTab & "MX" & vbTab & "MY" & vbTab & "MZ" & vbLf &
            "" & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "kN" & vbTab & "kN" & vbTab & "kN" & vbTab & "kN-m" & vbTab & "kN-m" & vbTab & "kN-m" & vbLf &
            "Base" & vbTab & "12" & vbTab & "DEAD" & vbTab & "LinStatic" & vbTab & "0" & vbTab & "0" & vbTab & "100" & vbTab & "10" & vbTab & "0" & vbTab & "0" & vbLf)
        Dim loads = Project3D.DesignSections(0).PileSupports(0).MyLoads.MyLoads.Count
        Dim importers As Integer = Project3D.LoadImports.Count
        Try
            ImportTabFile(frm, "BTN_IMPORT_LOADS_ETABS_TAB", file, "No")
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Equal(importers + 1, Project3D.LoadImports.Count)
        Dim o = Project3D.LoadImports.Last()
        Assert.Equal(MOD_ExternalLoadImporter.ExternalLoadImporter.TYPE_ETABS_TABFILE, o.TYPE)
        Assert.Equal("12", o.Items.Single().JointName)
        Dim v = o.Items.Single().MyLoad.VAL.Single()
        Assert.Equal(22.5, v.FZ, 1)   ' 100 kN
        Assert.Equal(7.4, v.Mxx, 1)   ' 10 kN-m
        Assert.Equal("DEAD", v.OutputCase)
        ' Not imported to the design sections: the section keeps its own loads.
        Assert.Equal(1, Project3D.DesignSections.Length)
        Assert.Equal(loads, Project3D.DesignSections(0).PileSupports(0).MyLoads.MyLoads.Count)
    End Sub

    <Fact>
    Public Sub StagesAreAddedCopiedAndDeletedFromTheRibbon()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Add")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal(2, DS.Stages.Count)
        Assert.Equal(1, DS.StageCur) ' the new stage is the current one
        ' Copy stage 0 (with its water level) onto stage 1.
        DS.Stages(0).Water.Z = -7
        DS.StageCur = 0
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Copy"))
        DS.StageCur = 1
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Paste")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal(-7.0, DS.Stages(1).Water.Z)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Delete")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal(1, DS.Stages.Count)
        Assert.Equal(0, DS.StageCur)
    End Sub

    <Fact>
    Public Sub StageDeleteAnsweredNoKeepsTheStages()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Add")), Sub(f) HelixPileTests.Press(f, "Yes"))
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Delete")), Sub(f) HelixPileTests.Press(f, "No"))
        Assert.Equal(2, DS.Stages.Count)
    End Sub

    <Fact>
    Public Sub AnalysisSettingsDialogWritesTheStageAndTheCalculationUsesIt()
        Dim frm = HelixPileTests.MainWindow()
        MakePileHelical()
        Dim before As Double = HelixPileTests.Calculate(frm).PultGEO(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_AnalysisSettings")),
            Sub(f)
                If TypeOf f Is FRM_HelicalAnalysisSettings Then
                    HelixPileTests.ClickOn(DirectCast(f, FRM_HelicalAnalysisSettings).CHK_IncludeShaftFriction)
                    HelixPileTests.Press(f, "OK")
                Else
                    HelixPileTests.Press(f, "OK") ' the results are reset
                End If
            End Sub)
        Assert.True(Project3D.DesignSections(0).Stages(0).HelicalSettings.IncludeShaftFriction)
        ' The shaft adds its friction to the plate's capacity.
        Assert.True(HelixPileTests.Calculate(frm).PultGEO(0) > before)
    End Sub

    <Fact>
    Public Sub AnalysisSettingsForOneStageOrCancelledLeaveTheOthers()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Add")), Sub(f) HelixPileTests.Press(f, "Yes"))
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_AnalysisSettings")),
            Sub(f)
                Dim d = DirectCast(f, FRM_HelicalAnalysisSettings)
                HelixPileTests.ClickOn(d.CHK_IncludeShaftFriction)
                HelixPileTests.Press(d, "Cancel")
            End Sub)
        Assert.False(DS.Stages(0).HelicalSettings.IncludeShaftFriction)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_AnalysisSettings")),
            Sub(f)
                Dim d = DirectCast(f, FRM_HelicalAnalysisSettings)
                HelixPileTests.ClickOn(d.CHK_IncludeShaftFriction)
                d.CHK_ALLSTAGES.Checked = False
                HelixPileTests.Press(d, "OK")
            End Sub)
        ' Only the current stage, the new one.
        Assert.True(DS.Stages(1).HelicalSettings.IncludeShaftFriction)
        Assert.False(DS.Stages(0).HelicalSettings.IncludeShaftFriction)
    End Sub

    <Fact>
    Public Sub RockCFactorFromTheAnalysisSettingsComesBackWithTheSavedProject()
        Dim frm = HelixPileTests.MainWindow()
        Dim file = HelixPileTests.TempFile(".HELX")
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_AnalysisSettings")),
                Sub(f)
                    If TypeOf f Is FRM_HelicalAnalysisSettings Then DirectCast(f, FRM_HelicalAnalysisSettings).TXT_Drilled_Cfactor.Text = "0.8"
                    HelixPileTests.Press(f, "OK")
                End Sub)
            Assert.Equal(0.8, HelixPileTests.Settings.DrilledPile_Cfactor_Rock)
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SaveAs")), Sub(f) HelixPileTests.FileDialog(f, file, "Save"))
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Open")), Sub(f) HelixPileTests.FileDialog(f, file, "Open"))
            Assert.Equal(0.8, HelixPileTests.Settings.DrilledPile_Cfactor_Rock)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub AssumptionsTableHasTheTorqueRowForKtAtMaximumCapacity()
        ' Torque analysis with the Kt method at "max. plate-cylinder" capacity: the assumptions
        ' table beside the section (Draw_GeneralAssumptionTableOnSide) holds its torque method row.
        Dim frm = HelixPileTests.MainWindow()
        MakePileHelical()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_TorqueCalculate"))
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_TORQUE_KT_USEMAXCAP"))
        Dim DS = Project3D.DesignSections(0)
        Dim S As String(,) = Nothing
        DS.Stages(0).HelicalSettings.Generate_AssumptionsQuickTable(S, 0, DS, ModMain.MyFontSmall, DS.PileSupports(0))
        Assert.Contains("Max. Plate-Cylinder", Enumerable.Range(0, S.GetLength(1)).Select(Function(k) S(1, k)))
    End Sub

    <Fact>
    Public Sub WaterLevelBoxShowsTheStageAndSetsIt()
        Dim frm = HelixPileTests.MainWindow()
        Dim ST = Project3D.DesignSections(0).Stages(0)
        Dim box = HelixPileTests.Ctl(frm, "RTXT_Water_Left")
        ' The box shows the open project's level.
        Assert.Equal(CDec(ST.Water.Z), box.Value)
        Dim before As Double = HelixPileTests.Calculate(frm).PultGEO(0)
        box.Value = 0D
        Assert.Equal(0.0, ST.Water.Z)
        Assert.Equal(0.0, ST.Water.Zexc)
        ' Water up to the surface lowers the effective stress, so the capacity of the sand.
        Assert.True(HelixPileTests.Calculate(frm).PultGEO(0) < before)
    End Sub

    <Fact>
    Public Sub WaterOptionsDialogSetsTheLevelThatTheBoxThenShows()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnWater")),
            Sub(f)
                Dim d = DirectCast(f, WaterData)
                d.TXBhydrostaticWater.Text = "-8"
                HelixPileTests.Press(d, "OK")
            End Sub)
        Assert.Equal(-8.0, Project3D.DesignSections(0).Stages(0).Water.Z)
        Assert.Equal(-8D, HelixPileTests.Ctl(frm, "RTXT_Water_Left").Value)
    End Sub

    <Fact>
    Public Sub UserPressuresOfTheSecondSectionKeepTheFirstSectionsResults()
        ' Two calculated sections, the second current: in its water options, "Define" user
        ' pressures and OK there. The second section's results go, the first section's stay.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnDesignSectionAdd"))
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcAll"))
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnWater")),
            Sub(f)
                If TypeOf f Is WaterData Then
                    HelixPileTests.ClickOn(DirectCast(f, WaterData).BTN_UserNew)
                    HelixPileTests.Press(f, "Cancel")
                Else
                    HelixPileTests.Press(f, "OK") ' the user pressures
                End If
            End Sub)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
        Assert.False(Project3D.DesignSections(1).IsCalculated)
    End Sub

    <Fact>
    Public Sub WaterOptionsRefuseAFromStageAboveTheToStage()
        ' Three stages; in the water options "From ... To" with To stage 1, a From stage of 2 is
        ' refused: taken, the stage loop would run from 2 to 1 and the level would go to no stage.
        Dim frm = HelixPileTests.MainWindow()
        For i = 1 To 2
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Add")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Next
        Dim taken As Boolean = True
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnWater")),
            Sub(f)
                Dim d = DirectCast(f, WaterData)
                d.RB_PrestFromTo.Checked = True
                Assert.True(HelixPileTests.TypeInto(d.TXT_Pr2, "1"))
                taken = HelixPileTests.TypeInto(d.TXT_Pr1, "2")
                HelixPileTests.Press(d, "Cancel")
            End Sub)
        Assert.Equal(3, Project3D.DesignSections(0).Stages.Count)
        Assert.False(taken)
    End Sub

    <Fact>
    Public Sub WaveAndFloodSettingsGoToTheCurrentStage()
        Dim frm = HelixPileTests.MainWindow()
        Dim ST = Project3D.DesignSections(0).Stages(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_WaveOptions")),
            Sub(f)
                DirectCast(f, FRM_WaveOptions).TXT_H1_3.Text = "4"
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(4.0, ST.WaveSettings.H1_3)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_FloodAnalysisSettings")),
            Sub(f)
                DirectCast(f, FRM_FloodAnalysisSettings).CBX_CalcMode.SelectedIndex = 1 ' ASCE/SEI 7-22
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(1, ST.FloodSettings.CalculationMode)
    End Sub

    <Fact>
    Public Sub WaveOptionsOkWithAnEmptyBoxKeepsTheDialogAndTheStageSettings()
        ' OK with the Hs box empty says why and leaves the dialog open; Cancel then keeps the
        ' stage's settings, the changed wall angle too.
        Dim frm = HelixPileTests.MainWindow()
        Dim ST = Project3D.DesignSections(0).Stages(0)
        Dim beta As Double = ST.WaveSettings.BETA
        Dim said As New List(Of String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_WaveOptions")),
            Sub(f)
                If TypeOf f IsNot FRM_WaveOptions Then said.Add(HelixPileTests.MessageText(f)) : HelixPileTests.Press(f, "OK") : Return
                Dim w = DirectCast(f, FRM_WaveOptions)
                w.TXT_BETA.Text = CStr(beta + 10)
                w.TXT_Hs.Text = ""
                HelixPileTests.Press(w, "OK")
                HelixPileTests.Press(w, "Cancel")
            End Sub)
        Assert.Single(said)
        Assert.Equal(beta, ST.WaveSettings.BETA)
    End Sub

    <Fact>
    Public Sub DisturbanceToggleAndPlateFactorsScaleThePlateCapacity()
        Dim frm = HelixPileTests.MainWindow()
        MakePileHelical()
        Dim before As Double = HelixPileTests.Calculate(frm).PultGEO(0)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_ConsideDisturbance"))
        Assert.True(Project3D.DesignSections(0).Stages(0).HelicalSettings.ConsiderDisturbanceEffects)
        ' The pile's one plate is the lead plate, whose default factor is 1.
        Assert.Equal(before, HelixPileTests.Calculate(frm).PultGEO(0), 6)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_DistrurbFactors2")),
            Sub(f)
                Dim d = DirectCast(f, FRM_PlateDistrurbanceEffectsvb)
                d.DGV.Item(0, 0).Value = "0.5"
                HelixPileTests.Press(d, "OK")
            End Sub)
        Assert.Equal(0.5, MOD_Helical.PlateInstallationDisturb.m(0))
        Assert.Equal(before / 2, HelixPileTests.Calculate(frm).PultGEO(0), 6)
    End Sub

    <Fact>
    Public Sub PluggingSettingsGoToTheStageOnOkOnly()
        Dim frm = HelixPileTests.MainWindow()
        Dim H = Project3D.DesignSections(0).Stages(0).HelicalSettings
        Dim method As Integer = H.PlugAnalysisMethod
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PilePlugging")),
            Sub(f)
                DirectCast(f, FRM_PilePlugging).CBX_ANALYSIS.SelectedIndex = 2
                HelixPileTests.Press(f, "Cancel")
            End Sub)
        Assert.Equal(method, H.PlugAnalysisMethod)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PilePlugging")),
            Sub(f)
                DirectCast(f, FRM_PilePlugging).CBX_ANALYSIS.SelectedIndex = 2
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(2, H.PlugAnalysisMethod)
    End Sub

    <Fact>
    Public Sub ClayItemsSetHowTheStageTreatsClays()
        Dim frm = HelixPileTests.MainWindow()
        ' The boring's soil made a clay with an undrained strength well below its drained one.
        Dim soil = Project3D.Soils(Project3D.Borings(1).MyLayers(1).LayerIndx)
        soil.SoilType = MODsoils.SOIL_TYPE_CLAY : soil.c = 0.5 : soil.Su = 0.2
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_Drained_Drained"))
        Assert.Equal(0, Project3D.DesignSections(0).Stages(0).UndrainedAnalysis)
        Dim drained As Double = HelixPileTests.Calculate(frm).PultGEO(0)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_Drained_Undrained"))
        Assert.Equal(1, Project3D.DesignSections(0).Stages(0).UndrainedAnalysis)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        Assert.True(HelixPileTests.Calculate(frm).PultGEO(0) < drained)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_Drained_SelectUndrained"))
        Assert.Equal(2, Project3D.DesignSections(0).Stages(0).UndrainedAnalysis)
    End Sub

    <Fact>
    Public Sub ClayItemAppliesToAllStagesOnlyWhenTheUserAgrees()
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Stage_Add")), Sub(f) HelixPileTests.Press(f, "Yes"))
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_Drained_Undrained")), Sub(f) HelixPileTests.Press(f, "No"))
        ' Only the current stage, the new one.
        Assert.Equal({2, 1}, DS.Stages.Select(Function(s) s.UndrainedAnalysis).ToArray())
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_Drained_Drained")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal({0, 0}, DS.Stages.Select(Function(s) s.UndrainedAnalysis).ToArray())
    End Sub

    <Fact>
    Public Sub GeneralSettingsApplyTheCountryAndKeepItAsTheDefault()
        Dim frm = HelixPileTests.MainWindow()
        ' The code modes of each country, as FRM_Main.New sets them up.
        GetType(FRM_Main).GetMethod("SetCodeModesTemp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
        Dim file = ModMain.FullTemporaryFilesDirectory & "Settings\CountrySettings.TXT"
        Dim kept As String = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_StartSettings")),
                Sub(f)
                    If TypeOf f Is FRM_StartSettings Then
                        DirectCast(f, FRM_StartSettings).TOG_EC7.Pressed = True
                        HelixPileTests.Press(f, "OK")
                    Else
                        HelixPileTests.Press(f, "Yes")
                    End If
                End Sub)
            ' Europe: European member sizes, and the start reads the country back from the file.
            Assert.Equal(2, Project3D.DesignSections(0).SizeStandard)
            Assert.Equal("2", IO.File.ReadAllText(file).Trim())
        Finally
            If kept Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, kept)
        End Try
    End Sub

    <Fact>
    Public Sub SafetyFactorBoxesDivideTheCapacity()
        Dim frm = HelixPileTests.MainWindow()
        Dim H = Project3D.DesignSections(0).Stages(0).HelicalSettings
        Dim box = HelixPileTests.Ctl(frm, "TXT_FS_Shaft")
        box.Text = "3"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal(3.0, H.FS_HelicalShaft)
        ' The new project's pile (not helical) carries its load on the shaft.
        Dim R = HelixPileTests.Calculate(frm)
        Assert.Equal(R.PultGEO(0) / 3, R.PallGEO(0), 6)
    End Sub

    <Fact>
    Public Sub SafetyFactorBelowOneOrNotANumberIsNotTaken()
        Dim frm = HelixPileTests.MainWindow()
        Dim H = Project3D.DesignSections(0).Stages(0).HelicalSettings
        Dim box = HelixPileTests.Ctl(frm, "TXT_FS_Bearing")
        box.Text = "0.5"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal(1.0, H.FS_HelicalBearing)
        Assert.Equal("1", box.Text)
        box.Text = "two"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal(1.0, H.FS_HelicalBearing)
        Assert.Equal("1", box.Text)
    End Sub

    <Fact>
    Public Sub PyTableShowsTheCalculatedResponse()
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).Stages(0).HelicalSettings.PerformSettlementAnalysis = True
        Dim PY = HelixPileTests.Calculate(frm).PYresponse(0)
        Dim rows As Integer = -1
        Dim first As Object = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PY_Table")),
            Sub(f)
                Dim d = DirectCast(f, FRM_PY_Tables)
                rows = d.DGV_Py.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)
                first = d.DGV_Py.Item(1, rows - 1).Value
                d.Close()
            End Sub)
        Assert.True(PY.y.Length > 1)
        Assert.Equal(PY.y.Length, rows)
        Assert.Equal(Math.Round(PY.y(PY.y.Length - 1), Project3D.GeneralInfo.RoundDX), CDbl(first))
    End Sub

    <Fact>
    Public Sub ProgramSettingsSetTheDefaultsAndTheAutosave()
        Dim frm = WindowWithLanguages()
        Dim company = ModMain.DefaultCompany, autoSave = ModMain.AutoSave, time = ModMain.AutoSaveTime
        Dim file = MOD_Settings.settingsPath
        Dim kept As String = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnSettings")),
                Sub(f)
                    Dim d = DirectCast(f, FRM_Settings)
                    d.TXT_Company.Text = "Acme Foundations"
                    d.CHK_AutoSave.Checked = True
                    d.NUM_AutoSaveTime.Value = 10
                    HelixPileTests.Press(d, "OK")
                End Sub)
            Assert.Equal("Acme Foundations", ModMain.DefaultCompany)
            Dim timer = DirectCast(HelixPileTests.Ctl(frm, "autosaveTimer"), Timer)
            Assert.True(timer.Enabled)
            Assert.Equal(600000, timer.Interval)
            timer.Enabled = False
        Finally
            ModMain.DefaultCompany = company : ModMain.AutoSave = autoSave : ModMain.AutoSaveTime = time
            If kept Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, kept)
        End Try
    End Sub

    <Fact>
    Public Sub LanguageListSetsTheLanguageAndKeepsTheTitle()
        Dim frm = WindowWithLanguages()
        Dim list = HelixPileTests.Ctl(frm, "listLanguages")
        ' Language\Lang.xml ships English only.
        Assert.Equal(1, CInt(list.Items.Count))
        ModMain.LangNumber = 5
        ' Its last step reads the report strings from Language\ beside the running exe, which here
        ' is the test runner.
        Dim ex = Record.Exception(Sub() list.SelectedIndex = 0)
        Assert.True(ex Is Nothing OrElse TypeOf ex Is DirectoryNotFoundException, CStr(If(ex Is Nothing, "", ex.ToString())))
        Assert.Equal(0, ModMain.LangNumber)
        ' The title is the language's title of the window, the version and the project, once.
        Assert.StartsWith("HelixPile 2026 (", frm.Text)
        Assert.EndsWith("): New Project", frm.Text)
        Assert.Single(frm.Text.Split("("c).Skip(1))
    End Sub

    <Fact>
    Public Sub LicenceFormRefusesWithoutADongle()
        Dim said As New List(Of String)
        Dim status As String = Nothing
        Dim form As FRM_Marks = Nothing
        Dim helicals As Boolean = ModMain.VersionEnableHelicals
        HelixPileTests.WithDialogs(Sub() form = New FRM_Marks(),
            Sub(f)
                If TypeOf f Is FRM_Marks Then
                    Dim d = DirectCast(f, FRM_Marks)
                    status = d.TXT_Status.Text
                    HelixPileTests.ClickOn(d.BTN_Check_MainLicense)
                    HelixPileTests.ClickOn(d.BTN_CheckModule1)
                    d.Close()
                Else
                    said.Add(HelixPileTests.MessageText(f))
                    HelixPileTests.Press(f, "OK")
                End If
            End Sub)
        Dim refused As Boolean = ModMain.VersionEnableHelicals
        ModMain.VersionEnableHelicals = helicals
        Assert.Equal({"USB key does not match software", "Helical piles is not active"}, said.ToArray())
        Assert.False(refused)
        Assert.False(String.IsNullOrEmpty(status))
    End Sub

    <Fact>
    Public Sub StartLicenceCheckIsRefusedByTheLicenceServer()
        ' The check FRM_Main.New runs (the licence server's stand-in refuses every login).
        HelixPileTests.MainWindow()
        Dim said As New List(Of String)
        Dim granted As Boolean = True
        Dim node As Object = "not run"
        HelixPileTests.WithDialogs(Sub() node = MOD_DeepCalculator.InitialStructuralCodeSettings(0, "", MOD_ScratchWriter.AppLog, granted),
            Sub(f)
                said.Add(f.Text & ": " & HelixPileTests.MessageText(f))
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Null(node)
        Assert.False(granted)
        Assert.Contains("License Error", said.First())
        Assert.Contains("License not found", said.Last())
    End Sub
    <Fact>
    Public Sub NetWaterOnTheDrivingLeftSideIsAddedToThePressure()
        ' One node above the passive level, spacing 1, no soil or surface load; net water method with
        ' water 30 on the left and 10 on the right, left side driving with factor 1.2: the left side
        ' carries (30 - 10) x 1.2 = 24 in both the effective and the total pressure routines.
        Dim w As New WallResults
        w.RedimWallResults(0, 0)
        w.RES.EL(0) = 5.0
        w.S = 1.0 : w.Sact = 1.0 : w.Spass = 1.0 : w.Swater = 1.0
        w.WpresL(0, 0) = 30.0 : w.WpresR(0, 0) = 10.0
        Dim wi(0) As Double, wj(0) As Double
        MOD_DeepCalculator.Place_SidePresRES_Effective(0, w, wi, wj, 0.0, -1, -1, 1.2, 1.0, True)
        Assert.Equal(24.0, wi(0), 9)
        Assert.Equal(24.0, wj(0), 9)
        Dim ti(0) As Double, tj(0) As Double
        MOD_DeepCalculator.Place_SidePresRES_TOTAL(0, w, ti, tj, 0.0, -1, -1, 1.2, 1.0, True)
        Assert.Equal(24.0, ti(0), 9)
        Assert.Equal(24.0, tj(0), 9)
    End Sub

    <Fact>
    Public Sub NetPressureRotationSafetyFactorCountsTheExtraResistingMoment()
        ' Wall nodes at EL 10, 5 and 0 below a support at the top, a net driving pressure of 10 on
        ' the left side all the way down and no resisting pressure: the driving moment about the
        ' support is 10 x 10 x 10 / 2 = 500. An extra resisting moment of 750 (as the caller passes
        ' a stability force) gives FSrot = 750 / 500 = 1.5.
        Dim w As New WallResults
        w.RedimWallResults(0, 2)
        w.RES.EL = {10.0, 5.0, 0.0}
        For i = 0 To 2
            w.WI(i, 0) = 10.0 : w.WJ(i, 0) = 10.0
        Next
        Dim st As New MOD_StageClass.Stage
        st.Use_FS_ROT_NETMETHOD = True
        st.WallBottomActive = 0.0
        Dim ql(2) As Double
        Dim reqToe As Double, fdr As Double = 1.0, fres As Double = 1.0, net As Boolean = True
        Dim mdr As Double, mres As Double, mtop As Double, echo As String = "", space As String = ""
        Dim xml As Boolean = False, total As Boolean = False
        Dim fs = MOD_DeepCalculator.FS_Toe_MULTI(0, w, st, -1, 0, ql, 10.0, reqToe, fdr, fres, net, mdr, mres, mtop, echo, space,
                                                 xml, New MOD_XmlResults.MyXML_Result, total, New WallInstance, New MODprojectInfo.ProjectInformation, 750.0)
        Assert.Equal(500.0, mdr, 6)
        Assert.Equal(750.0, mres, 6)
        Assert.Equal(1.5, fs, 6)
    End Sub

    <Fact>
    Public Sub SptAveragedClayAlluviumSuIsFlooredAtAThirdOfTheMean()
        ' Two SPT estimates of a clay alluvium with Su 10 and 110 (mean 60, deviation 50) taken at
        ' the 5% level fall below zero (60 - 1.645 x 50); the layer's Su is held at 60 / 3 = 20.
        Dim a As New MODsoils.Soil(False), b As New MODsoils.Soil(False)
        a.Su = 10.0 : b.Su = 110.0
        Dim eq As New MOD_Soil_Equations.Soil_Equations
        eq.RANGE_PERCENT = 5.0
        Dim list As New List(Of MODsoils.Soil) From {a, b}
        Dim clay As Integer = SoilClass.Soil_Clay_Alluvium
        Dim result = New MOD_DeepCommandCenter.DeepCommandCenters().SetAverageSoilFromList(list, eq, clay, New MODsoils.Soil(False))
        Assert.Equal(20.0, result.Su, 6)
    End Sub

    <Fact>
    Public Sub SecantPileWallAxisymmetricThicknessIsTheChordOfTwoPilesOfTheGivenDiameter()
        ' Piles of diameter 1.0 at spacing 0.8 overlap in a chord of (1.0^2 - 0.8^2)^0.5 = 0.6, the
        ' same as the tangent wall's formula; piles of diameter 1.0 at spacing 1.5 do not overlap.
        Dim w As New MOD_Walls.Wall
        w.WallType = WallTypes.SecantPileWall
        w.W = 1.0 : w.S = 0.8
        Dim e As Double = 0, echo As String = ""
        Assert.Equal(0.6, MOD_NL.ReturnEffectiveWallAxisymThick(w, e, False, 10.0, echo, New WallInstance, New MODprojectInfo.ProjectInformation), 9)
        w.S = 1.5
        Assert.Equal(0.0, MOD_NL.ReturnEffectiveWallAxisymThick(w, e, False, 10.0, echo, New WallInstance, New MODprojectInfo.ProjectInformation), 9)
        Assert.Contains("DO NOT intersect", echo)
    End Sub

    <Fact>
    Public Sub DirectShearAreaFactorIsTheShareOfTheSampleStillInContact()
        ' Samples 100 across sheared by 10: a circular one keeps the overlap of two circles 10
        ' apart, (2/pi)(acos 0.1 - 0.1 sqrt 0.99) = 0.8729, and a rectangular one 90 of its 100.
        Dim t As New MOD_DirectShear.DirectShearTest With {.SampleShape = MOD_DirectShear.DirectShearTest.Sample_Circular}
        Assert.Equal(1.0, t.AreaFactor(0.0), 6)
        Assert.Equal(0.8729, t.AreaFactor(10.0), 4)
        t.SampleShape = MOD_DirectShear.DirectShearTest.Sample_Rect
        Assert.Equal(0.9, t.AreaFactor(10.0), 6)
    End Sub

    <Fact>
    Public Sub HydFractureStageMaximaAreRebuiltFromThePoints()
        ' A stage whose point was recalculated down to a pore pressure of 5 keeps no maximum from
        ' an earlier pass (40): u.max comes from the points again.
        Dim st As New MOD_MicroTunnelHYDcalculator.HydFractureStageResults
        Dim pt As New MOD_MicroTunnelHYDcalculator.HYDfractureResultPoint
        pt.u = 40.0
        st.PT.Add(pt)
        st.SetMaxValues()
        pt.u = 5.0
        st.SetMaxValues()
        Assert.Equal(5.0, st.uMax, 9)
    End Sub

    <Fact>
    Public Sub WallCostedOverAUserLengthHasItsQuantitiesTimesThatLength()
        ' A sheet pile wall of the new project costed over a user length of 10 has ten times the
        ' sheet weight of its unit run.
        HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0)
        Dim W As New MOD_Walls.Wall With {.WallType = 1}
        W.Sheet.A = 0.01
        Dim C As New MOD_COST.COST
        C.C_WALL.SHP_MAT = {100.0, 100.0} : C.C_WALL.SHP_INST = {50.0, 50.0}
        Dim sheetWeight = Function(useLength As Boolean)
                              Dim SC As New MOD_COST.StageCost
                              MOD_COST.CostCalc_Wall(1.0, 1.0, W, C, SC, DS.Staging(0).S, 0, Project3D.Borings(0), DS.ProjectInfo, Nothing,
                                                     False, useLength, 10.0, New WallResults, 5.0, New WallInstance, Project3D)
                              Return SC.Qwall_Sheet_W
                          End Function
        Assert.True(sheetWeight(False) > 0)
        Assert.Equal(10.0, sheetWeight(True) / sheetWeight(False), 9)
    End Sub

    <Fact>
    Public Sub StageBackfillCostIsItsInstallationPlusItsMaterialOnEverySum()
        ' A stage whose backfill installation costs 100 and whose backfill material costs 50, with no
        ' contamination surcharge: its backfill cost is 150, and summing the stages again keeps 150.
        Dim ST As New List(Of MOD_StageClass.Stage) From {New MOD_StageClass.Stage, New MOD_StageClass.Stage}
        Dim sc = ST(1).Cost_S
        sc.Cexc_BackI = 100.0 : sc.Cexc_BackM = 50.0
        ST(1).Cost_S = sc
        Dim C As New MOD_COST.COST
        C.C_EXC.MC = {1.0}
        MOD_ProjectManagement.SUM_EXC_COSTS_1(ST, C)
        Assert.Equal(150.0, ST(1).Cost_S.Cexc_Back, 9)
        MOD_ProjectManagement.SUM_EXC_COSTS_1(ST, C)
        Assert.Equal(150.0, ST(1).Cost_S.Cexc_Back, 9)
        Assert.Equal(150.0, ST(1).Cost_S.CexcT, 9)
    End Sub

    <Fact>
    Public Sub BuildingClassificationCloneKeepsTheExistingStructuralCondition()
        ' A building scored with existing structural condition 2: its clone has condition 2 too.
        Dim score As New MOD_BuildingClassification.BuildingScoreClassification With {.ExistingStructuralCondition = 2}
        Assert.Equal(2, score.Clone().ExistingStructuralCondition)
    End Sub

    <Fact>
    Public Sub SlabBarTableKeepsItsHeaderAboveTheBarSets()
        ' A slab with one X bar set (3 m) and one Y bar set (4 m): the table with headers has the
        ' header row, then set 1 (X) and set 2 (Y).
        HelixPileTests.MainWindow()
        MOD_RC_Slab.SetDefaultSlabReinfStrings(MOD_RC_Slab.SlabReinforcementDescritions)
        Dim x As New MOD_RC_Slab.Slab_Reinforcement With {.Group = 0, .L = 3.0}
        Dim y As New MOD_RC_Slab.Slab_Reinforcement With {.Group = 2, .L = 4.0, .Is_X_direction = False}
        Dim table(,) As String = Nothing
        Dim slab As New MOD_RC_Slab.Slab_RC
        slab.PopulateLongBarTable(table, {x, y}, True, Nothing)
        Assert.Equal(2, table.GetUpperBound(1))
        Assert.Equal("Set", table(0, 0))
        Assert.Equal("Length (mm)", table(4, 0))
        Assert.Equal("1", table(0, 1))
        Assert.Equal("3000", table(4, 1))
        Assert.Equal("2", table(0, 2))
        Assert.Equal("4000", table(4, 2))
    End Sub

    <Fact>
    Public Sub ExcavationCrewDensityCountsItsOwnCrewsWhenTheTiebackCrewsAreIdle()
        ' One excavation crew on 20 of area, with the density ramp from 10 to 30 and the tieback
        ' crews idle in this stage: 20 per crew gives a factor of 0.5, and the area per crew comes back.
        Dim T As New MOD_ProjectManagement.ConstructionTeam
        ReDim T.Crews(2)
        T.Crews(1).UseEFF = True : T.Crews(1).EF0 = 10 : T.Crews(1).EF1 = 30
        T.Crews(1).IsActive = {True}
        T.Crews(2).IsActive = {False}
        ReDim T.Crews(1).SubCrews(0)
        ReDim T.Crews(1).SubCrews(0).Crews(0)
        T.Crews(1).SubCrews(0).Ncrews = {1}
        Dim area As Double = 20.0
        Dim eff = MOD_ProjectManagement.CrewDensityEff(0, 1, 0, T, Nothing, Nothing, 0, Nothing, area, False)
        Assert.Equal(0.5, eff, 9)
        Assert.Equal(20.0, area, 9)
    End Sub

    <Fact>
    Public Sub ProgramSettingsKeepACompanyNameWithAnAmpersand()
        ' A company name such as "Smith & Sons" is saved with the program settings and read back
        ' as it was typed.
        WindowWithLanguages()
        Dim company = ModMain.DefaultCompany, kept = MOD_Settings.settingsPath
        Dim file = HelixPileTests.TempFile(".xml")
        Try
            MOD_Settings.settingsPath = file
            ModMain.DefaultCompany = "Smith & Sons"
            MOD_Settings.WriteSettingsToFile()
            ModMain.DefaultCompany = "changed"
            MOD_Settings.ReadSettingsFromFile(False)
            Assert.Equal("Smith & Sons", ModMain.DefaultCompany)
        Finally
            ModMain.DefaultCompany = company : MOD_Settings.settingsPath = kept
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SheetPileBeamTorsionConstantIsTwiceTheWallIxx()
        ' A sheet pile with Ixx 100 per unit length on a wall length of 2: the equivalent beam has
        ' Ixx 200 and J = 2 x 200 = 400.
        Dim sh As New MOD_SheetPiles.SheetPile With {.A = 10.0, .Ixx = 100.0, .Sxx = 20.0, .h = 10.0, .Tf = 0.5, .Tw = 0.5}
        Dim bm As New MOD_SteelBeams.SteelBeam
        MOD_SheetPiles.Transfer_Sheet_To_Beam(sh, bm, 29000.0, 50.0, 1, 2.0)
        Assert.Equal(200.0, bm.Ixx, 9)
        Assert.Equal(400.0, bm.J, 9)
    End Sub

    <Fact>
    Public Sub SlabStirrupVolumeTakesBothCoversOffTheHeight()
        ' A rectangular slab section H 20, Tw 12, top and bottom covers 2 and stirrup area 0.2:
        ' the stirrup runs 20 + 12 - (2 + 2) = 28, so its volume is 2 x 0.2 x 28 = 11.2.
        HelixPileTests.MainWindow()
        Dim S As New MOD_ConcreteSections.ConcreteSection With {.H = 20.0, .Tw = 12.0}
        S.RStop = {New MOD_ConcreteSections.ReinforcementSet With {.C = 2.0}}
        S.RSbot = {New MOD_ConcreteSections.ReinforcementSet With {.C = 2.0}}
        S.Rv.Ast = 0.2
        Assert.Equal(11.2, MOD_Slabs.Slab_ShearAreaVolume(S, False), 9)
    End Sub
End Class
