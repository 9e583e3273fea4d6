' Tests of the soil types editor (SoilData) as the ribbon opens it: its write-back to the project
' and the calculation, its estimator forms and preset menus, the soils import from another project
' and the Su profile lists; then the rules and error paths these rest on.
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports Xunit

Public Class SoilsTests

    ' Sets every layer of the first design section's boring to soil s.
    Private Shared Sub LayersTo(s As Integer)
        For Each L In Project3D.Borings(Project3D.DesignSections(0).BoringIndex).MyLayers.Skip(1)
            L.LayerIndx = s
        Next
    End Sub

    <Fact>
    Public Sub SoilTypesEditorAddsTwoSoilsThatTheCalculationUses()
        ' Soil types (SPLT_SOILS): add two soils, type a friction angle, set a preset (saturated
        ' unit weight 1.90 gw), estimate N60 with its form, OK; then the pile capacity follows them.
        Dim frm = HelixPileTests.MainWindow()
        Dim n0 = Project3D.Soils.Count, enabledAfter As Boolean
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.SPLT_SOILS),
                                   Sub(f)
                                       If TypeOf f Is ESTform_Base Then HelixPileTests.Press(f, "Accept") : Return
                                       Dim sd = DirectCast(f, SoilData)
                                       HelixPileTests.ClickOn(sd.BTN_New)
                                       HelixPileTests.TypeInto(sd.TXTname, "Dense A") : HelixPileTests.TypeInto(sd.TXTfr, "40")
                                       HelixPileTests.ClickOn(sd.SandStandardOttawaX20GwToolStripMenuItem)
                                       HelixPileTests.ClickOn(sd.BTN_New)
                                       HelixPileTests.TypeInto(sd.TXTname, "Loose B") : HelixPileTests.TypeInto(sd.TXTfr, "26")
                                       HelixPileTests.TypeInto(sd.TXT_SPTave, "10") : HelixPileTests.TypeInto(sd.TXT_SVeff, "1") : HelixPileTests.TypeInto(sd.TXT_nHammer, "65")
                                       HelixPileTests.ClickOn(sd.Tool_n60Calc)
                                       Application.RaiseIdle(EventArgs.Empty)
                                       enabledAfter = sd.Enabled ' the estimator form ends by hiding
                                       HelixPileTests.Press(sd, "OK")
                                   End Sub)
        Assert.Equal(n0 + 2, Project3D.Soils.Count)
        Assert.True(enabledAfter)
        Dim A = Project3D.Soils(n0), B = Project3D.Soils(n0 + 1)
        Assert.Equal("Dense A", A.Name) : Assert.Equal(40.0, A.FR)
        Assert.Equal(1.9 * 9.81 / 0.157, A.gt, 2) ' US: 1.90 x 62.48 pcf
        ' (N1)60 = 10 (65/60) (2.0459 ksf / 1 ksf)^0.58 = 16.41 (Liao and Whitman).
        Assert.Equal(16.41, B.N60, 2)
        Assert.False(String.IsNullOrEmpty(B.TAG))
        LayersTo(n0)
        Dim QA = HelixPileTests.Calculate(frm).PultGEO(0)
        LayersTo(n0 + 1)
        ResetCalculatedDesignSection(Project3D.DesignSections)
        Dim QB = HelixPileTests.Calculate(frm).PultGEO(0)
        Assert.True(QB > 0)
        Assert.True(QA > 1.5 * QB, $"capacity in the 40 degree soil {QA}, in the 26 degree soil {QB}")
    End Sub

    <Fact>
    Public Sub EstimatorFormsPutTheirEstimateInTheBox()
        ' Peak friction angle from Bolton's chart form (its CorrelationValuePicker): FRpeak = FRcv +
        ' (FRpeak - FRcv) accepted, with the DR it shows; Jamiolkowski's DR from qc through ESTform_DR_qC.
        HelixPileTests.NewProject()
        Dim sd As New SoilData(0, 1, False)
        HelixPileTests.TypeInto(sd.TXT_FRcv, "30") : HelixPileTests.TypeInto(sd.TXT_ConeQtip, "200") : HelixPileTests.TypeInto(sd.TXT_SVeff, "2")
        HelixPileTests.WithDialogs(Sub()
                                       HelixPileTests.ClickOn(sd.MN_FRpeak_Bolton)
                                       HelixPileTests.ClickOn(sd.MN_DR_EstNCqc)
                                   End Sub,
                                   Sub(f)
                                       If TypeOf f Is ESTform_FpeakFromDR_Bolton Then
                                           Dim b = DirectCast(f, ESTform_FpeakFromDR_Bolton)
                                           b.TXT_DR.Text = "70" : b.TXT_DFR.Text = "7.5"
                                           HelixPileTests.Press(f, "BTN_Accept")
                                       Else
                                           HelixPileTests.Press(f, "Accept")
                                       End If
                                   End Sub)
        Assert.Equal("37.5", sd.TXT_FRpeak.Text)
        ' US: pa = 98.07 kPa = 2.0474 ksf; 68 (log10(200 / sqrt(2.0474 x 2)) - 1) = 68 (1.99492 - 1) = 67.65 %.
        Assert.Equal(67.65, CDbl(sd.TXT_DR.Text), 2)
        HelixPileTests.ClickOn(sd.BTNOk)
        Assert.Equal(37.5, Project3D.Soils(1).FRpeak)
        Assert.Equal(67.65, Project3D.Soils(1).DR, 2)
        sd.Dispose()
    End Sub

    <Fact>
    Public Sub EstimatorChartsHoldDRAndPIToTheirRange()
        ' Bolton's DR box and the PI box of the FRcv-from-PI chart take 0 to 100; 150 is refused.
        HelixPileTests.NewProject()
        Dim sd As New SoilData(0, 1, False)
        Dim refused As New List(Of Boolean)
        HelixPileTests.WithDialogs(Sub()
                                       HelixPileTests.ClickOn(sd.MN_FRpeak_Bolton)
                                       HelixPileTests.ClickOn(sd.CNTM_FrCV_Clay1)
                                   End Sub,
                                   Sub(f)
                                       If TypeOf f Is ESTform_FpeakFromDR_Bolton Then
                                           refused.Add(Not HelixPileTests.TypeInto(DirectCast(f, ESTform_FpeakFromDR_Bolton).TXT_DR, "150"))
                                       Else
                                           refused.Add(Not HelixPileTests.TypeInto(DirectCast(f, ESTform_FRcv_from_PI).TXT_PI, "150"))
                                       End If
                                       HelixPileTests.Press(f, "BTN_EXIT")
                                   End Sub)
        Assert.Equal({True, True}, refused)
        sd.Dispose()
    End Sub

    <Fact>
    Public Sub PresetsSetTheValueTheirTextGivesInProjectUnits()
        ' US project: permeability in ft/day (0.1 cm/sec = 86.4 m/day = 283.46 ft/day), Kx = 3 Kz,
        ' subgrade modulus in pci, Pref 1 atm = 101.325 kPa = 2.1153 ksf, exponent m, Poisson ratio.
        HelixPileTests.NewProject()
        Dim sd As New SoilData(0, 1, False)
        For Each item In {sd.Gravel001CmsecToolStripMenuItem, sd.Kx3KzToolStripMenuItem, sd.SubmergedSandloose20PciToolStripMenuItem,
                          sd.AtmToolStripMenuItem, sd.LooseSand05ToolStripMenuItem, sd.SandDenseV030ToolStripMenuItem}
            HelixPileTests.ClickOn(item)
        Next
        HelixPileTests.ClickOn(sd.BTNOk)
        Dim s = Project3D.Soils(1)
        Assert.Equal(283.465, s.Kz, 3)
        Assert.Equal(850.395, s.Kx, 3)
        Assert.Equal(20.0, s.kReese)
        Assert.Equal(2.1153, s.Pref, 4)
        Assert.Equal(0.5, s.m)
        Assert.Equal(0.3, s.v)
        sd.Dispose()
    End Sub

    <Fact>
    Public Sub MetricPresetsAndKaKpFollowTheSoil()
        ' Metric project: 1.90 gw = 18.639 kN/m3, 20 pci = 5431 kN/m3; clays take their Poisson menu
        ' and KaP/KpP from FRpeak, KaCV from FRcv (Rankine: FRpeak 30 gives Kp 3, FRcv 20 gives Ka 0.49).
        HelixPileTests.NewProject()
        Project3D.GeneralInfo.UnitSystem = 2
        Dim sd As New SoilData(0, 1, False)
        sd.CBX_SoilType.SelectedIndex = 1
        HelixPileTests.TypeInto(sd.TXT_FRpeak, "30") : HelixPileTests.TypeInto(sd.TXT_FRcv, "20")
        HelixPileTests.ClickOn(sd.SandStandardOttawaX20GwToolStripMenuItem)
        HelixPileTests.ClickOn(sd.SubmergedSandloose20PciToolStripMenuItem)
        HelixPileTests.ClickOn(sd.BTN_Est_KpP) : HelixPileTests.ClickOn(sd.MN_Kp_Est_Rankine)
        HelixPileTests.ClickOn(sd.BTN_KaCV_Est) : HelixPileTests.ClickOn(sd.MN_EstKa_Rankine)
        For Each m As ContextMenuStrip In {sd.CNTM_EstKp, sd.CNTM_EstKa} : m.Close() : Next
        Assert.Equal(18.639, CDbl(sd.TXTgt.Text), 3)
        Assert.Equal(5431.11, CDbl(sd.TXT_Kreese.Text), 1)
        Assert.Equal("3", sd.TXT_KpP.Text)
        Assert.Equal("0.49", sd.TXT_KaCV.Text)
        sd.Dispose()
    End Sub

    <Fact>
    Public Sub BadTextAndMissingInputsChangeNothing()
        ' "abc" is refused by the box (it keeps its error); an estimate whose input is not given
        ' (E = 2.5 Nspt with no blow count) says so and leaves the value; Cancel writes nothing.
        HelixPileTests.NewProject()
        Dim E0 = Project3D.Soils(1).E, FR0 = Project3D.Soils(1).FR
        Dim sd As New SoilData(0, 1, False)
        Assert.False(HelixPileTests.TypeInto(sd.TXTfr, "abc"))
        Assert.Equal("Enter a numeric value", sd.ErrorProvider1.GetError(sd.TXTfr))
        HelixPileTests.TypeInto(sd.TXT_SPTave, "0")
        Dim told As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(sd.E25NsptMPaToolStripMenuItem),
                                   Sub(f)
                                       told = f.Text
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Contains("Estimate", told)
        Assert.Equal(E0, CDbl(sd.TXT_Eload.Text))
        HelixPileTests.TypeInto(sd.TXTfr, "41")
        HelixPileTests.ClickOn(sd.BTNCancel)
        Assert.Equal(FR0, Project3D.Soils(1).FR)
        Assert.False(sd.UserHasClickedOK)
        sd.Dispose()
    End Sub

    <Fact>
    Public Sub DeletedSoilsTakeTheirLayersWithThem()
        ' Delete soil 2: layers of soil 3 follow it to number 2, those of soil 2 take soil 1. Clone
        ' adds a copy at the end; Paste gives the selected soil the copied soil's properties, not its
        ' name. Delete all leaves one new soil, and every layer on it.
        HelixPileTests.NewProject()
        Dim B = Project3D.Borings(Project3D.DesignSections(0).BoringIndex)
        B.MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = 90, .OCR = 1})
        B.MyLayers(1).LayerIndx = 2 : B.MyLayers(2).LayerIndx = 3
        Dim n0 = Project3D.Soils.Count, third = Project3D.Soils(3)
        Dim sd As New SoilData(0, 2, False)
        HelixPileTests.ClickOn(sd.BTN_Delete)
        sd.SoilsList.SelectedIndex = 0
        HelixPileTests.ClickOn(sd.BTN_CLONE)
        sd.SoilsList.SelectedIndex = 1
        HelixPileTests.ClickOn(sd.BTN_Copy)
        sd.SoilsList.SelectedIndex = 0
        HelixPileTests.ClickOn(sd.BTN_Paste)
        Dim firstName = Project3D.Soils(1).Name
        HelixPileTests.ClickOn(sd.BTNOk)
        Assert.Equal(n0, Project3D.Soils.Count)
        Assert.Same(third, Project3D.Soils(2))
        Assert.Equal(1, B.MyLayers(1).LayerIndx)
        Assert.Equal(2, B.MyLayers(2).LayerIndx)
        Assert.Equal(firstName, Project3D.Soils(1).Name)
        Assert.Equal(third.FR, Project3D.Soils(1).FR)
        Assert.Equal(firstName & " (copy)", Project3D.Soils(n0 - 1).Name)
        sd.Dispose()
        Dim sd2 As New SoilData(0, 1, False)
        HelixPileTests.ClickOn(sd2.BTN_DeleteALl)
        HelixPileTests.ClickOn(sd2.BTNOk)
        Assert.Equal(2, Project3D.Soils.Count)
        Assert.True(B.MyLayers.Skip(1).All(Function(L) L.LayerIndx = 1))
        sd2.Dispose()
    End Sub

    <Fact>
    Public Sub ImportedLayersKeepTheirSoils()
        ' Import soils (BTN_ImportSoils), appending: the file's layer of IMPSOIL_A shows IMPSOIL_A,
        ' not the soil before it (the file's placeholder soil 0 is not appended).
        HelixPileTests.NewProject()
        Project3D.Soils(1).Name = "IMPSOIL_A" : Project3D.Soils(2).Name = "IMPSOIL_B"
        Dim src = Project3D.Borings(1)
        src.MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = 90, .LayerIndx = 2, .OCR = 1})
        Dim file = HelixPileTests.TempFile(".HELX")
        SaveXMLFileProject(file)
        Try
            Dim frm = HelixPileTests.MainWindow()
            Dim nS = Project3D.Soils.Count, nB = Project3D.Borings.Count
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_ImportSoils),
                                       Sub(f)
                                           If Not HelixPileTests.AllControls(f).OfType(Of ComboBox).Any() Then HelixPileTests.Press(f, "No") : Return
                                           HelixPileTests.FileDialog(f, file, "Open")
                                       End Sub)
            Assert.Equal(nS + nS - 1, Project3D.Soils.Count)
            Assert.Equal(nB + nB - 1, Project3D.Borings.Count)
            Dim imported = Project3D.Borings(nB)
            Assert.Equal("IMPSOIL_A", Project3D.Soils(imported.MyLayers(1).LayerIndx).Name)
            Assert.Equal("IMPSOIL_B", Project3D.Soils(imported.MyLayers(2).LayerIndx).Name)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SuProfileListsKeepTwoProfiles()
        ' User defined Su Profile Lists (BTN_SuProfileLists): two new profiles, OK.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.SuProfiles.Clear()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_SuProfileLists),
                                   Sub(f)
                                       Dim p = DirectCast(f, FRM_SuProfile)
                                       HelixPileTests.ClickOn(p.RBTN_New1) : HelixPileTests.ClickOn(p.RBTN_New1)
                                       HelixPileTests.Press(f, "BTNOk")
                                   End Sub)
        Assert.Equal(2, Project3D.SuProfiles.Count)
        Assert.Equal({"Su 1", "Su 2"}, Project3D.SuProfiles.Select(Function(s) s.Name))
        Assert.NotEqual(Project3D.SuProfiles(0).TAG, Project3D.SuProfiles(1).TAG)
    End Sub

    <Fact>
    Public Sub SuProfileOfASectionIsUsedAfterTheProjectIsReopened()
        ' A section names its Su profile by tag; the saved project must read the tag back, or the
        ' clay keeps its own strength. Profile 100 -> 80 ft: Su 500 -> 1500 psf, at 90 ft 1000 psf.
        HelixPileTests.NewProject()
        Dim su As New MOD_SuProfile.SuProfile(True) With {.Name = "Su A"}
        su.PT.Add(New MOD_SuProfile.SuProfilePoint With {.EL = 100, .Su = 500, .OCR = 1})
        su.PT.Add(New MOD_SuProfile.SuProfilePoint With {.EL = 80, .Su = 1500, .OCR = 2})
        Project3D.SuProfiles = New List(Of MOD_SuProfile.SuProfile) From {su}
        Project3D.DesignSections(0).SuProfileTags = New List(Of String) From {su.TAG}
        Dim file = HelixPileTests.TempFile(".HELX")
        Try
            SaveXMLFileProject(file)
            Project3D.SuProfiles = New List(Of MOD_SuProfile.SuProfile)
            GetFromXML(file)
        Finally
            System.IO.File.Delete(file)
        End Try
        Dim clay = Project3D.Soils(2).Clone(False, False)
        clay.SoilType = MODsoils.SOIL_TYPE_CLAY
        ModMain.AdjustForSoilSuProfiles(clay, 2, 0, Project3D.Borings(1), Project3D.DesignSections(0), 90.0, Project3D.SuProfiles)
        Assert.Equal(1000.0, clay.c, 6)
        Assert.Equal(1.5, clay.OCR, 6)
        ' A profile made after the reopening gets a tag of its own.
        Assert.NotEqual(su.TAG, New MOD_SuProfile.SuProfile(True).TAG)
    End Sub

    <Fact>
    Public Sub LayerOverconsolidationRatioKeepsItsFraction()
        ' Every layer of the section's boring with OCR 1.5: the OCR 1 below the surface is 1.5,
        ' not a whole number.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim b = Project3D.Borings(ds.BoringIndex)
        For Each L In b.MyLayers : L.OCR = 1.5 : Next
        Dim z = MOD_SVE.Y_SurfaceNoWalls(0, 0, ds.Stages(0)) - 1
        Assert.Equal(1.5, ModMain.LayerOCR_At_XYZ(0, 0, z, ds.Stages(0), b, ds, False), 6)
    End Sub

    <Fact>
    Public Sub UnloadingRatioOfASoilIsKeptWhenTheProjectIsReopened()
        ' The soil's unloading/reloading ratio rEur is saved with the project and must be read back,
        ' not replaced by the default 3.
        HelixPileTests.NewProject()
        Project3D.Soils(1).rEur = 5.0
        Dim file = HelixPileTests.TempFile(".HELX")
        Try
            SaveXMLFileProject(file)
            Project3D.Soils(1).rEur = 1.5
            GetFromXML(file)
        Finally
            System.IO.File.Delete(file)
        End Try
        Assert.Equal(5.0, Project3D.Soils(1).rEur)
    End Sub

    <Fact>
    Public Sub CodeCaseTableShowsTheCraneLiveFactorOnTheCraneLiveRow()
        ' Load type 38 (ASCE7_22_5A) is the crane live load and shows FS_CRANE_LL; type 39 after it
        ' is the crane dead load and shows FS_CRANE_DL.
        Dim sc As New MOD_SoilCodes.SoilCodeCase With {.RiskBasedMethodForPileCapacity = 1}
        sc.FS_CRANE_LL.SetValues(1.6, 0.5) : sc.FS_CRANE_DL.SetValues(1.2, 0.9)
        Dim t(,) As String = Nothing
        MOD_SoilCodes.GenerateSoilCodeCaseTableVerticalAASHTO_DaldaDex(t, sc, False, "", True, New MOD_LoadGroup.LoadGroup, 0,
                                                                      New MOD_SoilCodes.Pile_ResistaceFactorsAASHTO, 0, 0, False)
        Dim row = Function(type As Integer) Enumerable.Range(0, t.GetLength(1)).First(Function(j) t(0, j) = LoadType.LoadType_Describe(type))
        Assert.Equal(MOD_SoilCodes.AASHTO_LoadFactor.ReturnAASHTOfactorString(sc.FS_CRANE_LL), t(1, row(MOD_SoilCodes.ASCE7_22_5A)))
        Assert.Equal(MOD_SoilCodes.AASHTO_LoadFactor.ReturnAASHTOfactorString(sc.FS_CRANE_DL), t(1, row(MOD_SoilCodes.ASCE7_22_4A_FLOOD)))
    End Sub

    <Fact>
    Public Sub AREMAWorkingStressGroupTakesTheIceFactorItIsGiven()
        ' The ice factor passed to the working-stress group setter is the case's ice load factor
        ' (FS_IC), as the other AREMA groups set it.
        Dim sc As New MOD_SoilCodes.SoilCodeCase
        MOD_SoilCodes.SetAREMAGROUP_I_ASD(sc, valICE:=0.5)
        Assert.Equal(0.5, sc.FS_IC.ValMax)
        Assert.Equal(0.0, sc.FS_IC.ValMin)
    End Sub

    <Fact>
    Public Sub ActiveEarthThrustActsAtAThirdOfTheWallHeight()
        ' Active pressure from 0 at the top of a 10 high wall (EL 10) to 10 at its base (EL 0): a
        ' triangle, so the thrust acts H/3 = 3.333 above the base. The slab's at-rest point load
        ' takes its moment about this centre (TotalForceMomentCenter).
        Dim w As New WallResults
        w.RedimWallResults(0, 2)
        w.RES.EL = {10.0, 5.0, 0.0}
        For i = 0 To 2
            w.SpLI(i).Sa(0) = 10.0 - w.RES.EL(i)
            w.SpLJ(i).Sa(0) = 10.0 - w.RES.EL(i)
        Next
        Assert.Equal(10.0 / 3, w.TotalForceMomentCenter(0, False, 0), 6)
    End Sub

    <Fact>
    Public Sub CorrosionShrinksASteelGridReinforcement()
        ' A steel grid soil reinforcement (Anet 0.5) of 0.5 bars losing 0.05 per side keeps
        ' (0.4 / 0.5)^2 = 64 % of its area, the area its capacity is taken from.
        Dim grid As New MOD_Geogrids.SteelStrip
        grid.SteelStripType = MOD_Geogrids.SteelStrip.TypeSteelGrid
        grid.R.D = 0.5
        Assert.Equal(0.32, grid.GetAreaWithLoss(0.05), 6)
        ' Bars eaten through leave no area.
        Assert.Equal(0.0, grid.GetAreaWithLoss(0.25), 6)
    End Sub

    <Fact>
    Public Sub CorrosionOverTheDesignLifeThinsASteelStripReinforcement()
        ' With the corrosion check on and no zinc, a steel strip (Ac 0.5, Ec 0.25) loses rate x design
        ' life = 0.001 x 50 = 0.05 per side, keeping 0.15 / 0.25 = 60 % of its structural capacity.
        HelixPileTests.NewProject()
        Project3D.SteelStrips.Add(New MOD_Geogrids.SteelStrip)
        Dim sr As New MOD_SoilReinforcement.SoilReinforcement(0, 0, 0, 0, 5, 0, 0, 0, 2)
        sr.Index = Project3D.SteelStrips.Count - 1
        Dim sup As New MOD_Supports.Support With {.Type = 8, .Index = sr.Index}
        Dim ds = Project3D.DesignSections(0), st = ds.Staging(0).S(0), code = MOD_SoilCodes.UserSoilCodes(0)
        st.SoilReinforcementOpts.UseZincProtection = False
        st.SheetPileCorrosionSettings.DesignLife = 50
        st.SheetPileCorrosionSettings.CorrosionRateSoil = 0.001
        ' The calculation and the support's report of the same strip.
        Dim capacity = Function(check As Boolean) As Double()
                           st.SheetPileCorrosionSettings.ExamineCorrosion = check
                           Return {sr.CalculateSTR_OneStage_OneSoilReinf(0, sr, ds, code, Project3D),
                                   sup.CalculateSTR_OneStage_OneSoilReinf(0, ds, code, Project3D, st.SoilReinforcementOpts, 0, New MOD_XmlResults.MyXML_Result)}
                       End Function
        Dim full = capacity(False), corroded = capacity(True)
        Assert.True(full(0) > 0 AndAlso full(1) > 0)
        Assert.Equal(0.6 * full(0), corroded(0), 9)
        Assert.Equal(0.6 * full(1), corroded(1), 9)
    End Sub

    <Fact>
    Public Sub PlanOfAHelicalPileWithAnExternalPipeIsDrawn()
        ' The cap plan draws a helical pile whose anchor is driven inside an external pipe: the pipe
        ' outline is the plan's detection path, and the shaft inside is drawn too.
        HelixPileTests.NewProject()
        Dim pile = Project3D.DesignSections(0).PileSupports(0).MyPile
        With pile : .GeneralType = Helical_Pile.GeneralType_HELICAL : .Index = 0 : End With
        Dim H = Project3D.HelicalAnchors(0)
        H.HasExternalPipe = True
        H.ExternalPipe.Dp = 2 * H.Dp : H.ExternalPipe.Tp = H.Tp
        pile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
        Dim detect As New DetectionPath(0, 0, 0, 0)
        Using bmp As New Drawing.Bitmap(300, 300), g = Drawing.Graphics.FromImage(bmp)
            pile.DrawPlanHelicalPile(g, 0, 150, 150, New MODgraphs.GraphSetting With {.ScaleX = 20, .ScaleY = 20},
                                     Project3D.GeneralInfo, H, 0, 0, 0, detect)
        End Using
        Assert.True(detect.GRP.PointCount > 0)
    End Sub
End Class
