' Tests of the main window's Design tab through its own controls: the pile structural method and the
' structural codes and sizes, the load combination (pick, edit, generate a code's set), corrosion and
' exposure, the risk method and its settings, timber piles, and the location dialog's Cancel; then the
' rules and error paths these rest on.
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class DesignTests

    <Fact>
    Public Sub StructuralMethodFromTheRibbonSetsTheStructuralCapacity()
        ' The new project's pile uses building code 3's stress factors; "Default settings" (code -1)
        ' divides the section's structural capacity by the safety factor instead.
        Dim frm = HelixPileTests.MainWindow()
        Dim coded As Double = HelixPileTests.Calculate(frm).PallSTR(0)
        Dim cbx = HelixPileTests.Ctl(frm, "CBX_PileSTRmethod")
        cbx.SelectedIndex = 0
        Assert.Equal(-1, HelixPileTests.Settings.PileSTRcode)
        Assert.NotEqual(coded, HelixPileTests.Calculate(frm).PallSTR(0), 3)
        cbx.SelectedIndex = cbx.Items.IndexOf("AASHTO LRFD 6th")
        Assert.Equal("AASHTO LRFD 6th", MOD_PileStrFactors.PileSTRCodes(HelixPileTests.Settings.PileSTRcode).Decribe)
        Assert.Equal(coded, HelixPileTests.Calculate(frm).PallSTR(0), 6)
    End Sub

    <Fact>
    Public Sub SteelCodeAndSizeItemsApplyToEverySection()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_ALL_EC3_2007"))
        Assert.Equal(MOD_SteelCodes.STEELCODE_EC3_CEN, Project3D.DesignSections(0).SteelCodeIndex)
        Assert.Equal("Steel-Design: EC3 2005-CEN", HelixPileTests.Ctl(frm, "RibbonDrop_SteelCode_Allow").Text)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_STR_Standard_1_CAN"))
        Assert.Equal(1, Project3D.DesignSections(0).SizeStandard)
        Assert.True(ModMain.ReadCanadianSteelMemberDatabase)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_STR_Standard_2"))
        Assert.Equal(2, Project3D.DesignSections(0).SizeStandard)
        Assert.False(ModMain.ReadCanadianSteelMemberDatabase)
        Assert.Equal("Members: EUR Sizes (Steel-Rebar)", HelixPileTests.Ctl(frm, "RDROP_STR_Standard").Text)
    End Sub

    <Fact>
    Public Sub SelectedLoadCombinationIsUsedAndNoneDropsIt()
        Dim frm = HelixPileTests.MainWindow()
        Dim before As Double = HelixPileTests.Calculate(frm).PallGEO(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SelectSoilCode")),
            Sub(f)
                Dim d = DirectCast(f, FRM_Select_SoilCode)
                HelixPileTests.ClickOn(d.RB_Code_OneCase)
                d.CBX_SoilCode.SelectedIndex = 2
                d.CBX_SoilCodeCase.SelectedIndex = 1
                HelixPileTests.Press(d, "OK")
            End Sub)
        Dim st = Project3D.DesignSections(0).Stages(0)
        Assert.True(st.SoilCode_Use)
        Assert.Equal(2, st.SoilCode_Index)
        Assert.Equal(1, st.SoilCode_Case)
        ' EC7 2007 case 1's pile resistance factors instead of the section's safety factor.
        Assert.NotEqual(before, HelixPileTests.Calculate(frm).PallGEO(0), 3)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTM_SCODE_None"))
        Assert.False(st.SoilCode_Use)
        Assert.Equal(before, HelixPileTests.Calculate(frm).PallGEO(0), 6)
    End Sub

    <Fact>
    Public Sub LoadCombinationStageRangeThatIsNotANumberIsRefused()
        Dim frm = HelixPileTests.MainWindow()
        Dim warned As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SelectSoilCode")),
            Sub(f)
                If TypeOf f Is FRM_Select_SoilCode Then
                    Dim d = DirectCast(f, FRM_Select_SoilCode)
                    HelixPileTests.ClickOn(d.RB_Code_OneCase)
                    d.RB_PrestFromTo.Checked = True
                    d.TXT_Pr2.Text = ""
                    HelixPileTests.Press(d, "OK")
                    If d.Visible Then HelixPileTests.Press(d, "Cancel")
                Else
                    warned = HelixPileTests.MessageText(f)
                    HelixPileTests.Press(f, "OK")
                End If
            End Sub)
        Assert.Contains("as numbers", warned)
        Assert.False(Project3D.DesignSections(0).Stages(0).SoilCode_Use)
    End Sub

    <Fact>
    Public Sub EditedLoadCombinationIsUsedByTheSection()
        Dim frm = HelixPileTests.MainWindow()
        Dim before As Double = HelixPileTests.Calculate(frm).PallGEO(0) ' ultimate / 2
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_SCODES_EDIT")),
            Sub(f)
                Dim d = DirectCast(f, FRM_UserLoadComb)
                d.TXT_F_LP.Text = "1.5"
                d.CHK_HasAS1170.Checked = True
                HelixPileTests.Press(d, "OK")
            End Sub)
        Dim DS = Project3D.DesignSections(0)
        Assert.True(DS.Stages(0).UseMultipleCodes)
        Dim tmp As New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(0, DS.Return_UserCodeIndex(), tmp)
        Assert.Equal(1.5, tmp.S(0).F_LP)
        Assert.True(MOD_SoilCodes.UserSoilCodes(0).S(0).HasAS1170Factors)
        ' The user combination's pile resistance factors (1.0) replace the section's safety factor (2).
        Dim r = HelixPileTests.Calculate(frm)
        Assert.Equal(2 * before, r.PultGEO(0), 6)
        Assert.Equal(r.PultGEO(0), r.PallGEO(0), 6)
    End Sub

    <Fact>
    Public Sub GeneratedCodeCasesBecomeLinkedSections()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SCODES_GEN_AASHTO2012"))
        Dim code = MOD_SoilCodes.SoilCodes(19)
        Assert.Equal(1 + code.S.Count, Project3D.DesignSections.Length)
        For k As Integer = 0 To code.S.Count - 1
            Dim D = Project3D.DesignSections(1 + k)
            Assert.True(D.LinkToDesignSection)
            Assert.Equal(0, D.LinkIndex)
            Assert.True(D.Stages(0).SoilCode_Use)
            Assert.Equal(19, D.Stages(0).SoilCode_Index)
            Assert.Equal(k, D.Stages(0).SoilCode_Case)
            Assert.EndsWith(code.S(k).Name, D.Name)
        Next
        Assert.Equal(1 + code.S.Count, HelixPileTests.Ctl(frm, "LST_Sections").Items.Count)
    End Sub

    <Fact>
    Public Sub RiskMethodAndItsSettingsSetTheAllowableCapacity()
        Dim frm = HelixPileTests.MainWindow()
        Dim before As Double = HelixPileTests.Calculate(frm).PallGEO(0)
        HelixPileTests.Ctl(frm, "CBX_RiskMethod").SelectedIndex = 1
        Assert.Equal(MOD_RiskRatingClass.PileRiskRating.Risk_Method_AS2159_2009, HelixPileTests.Settings.RiskSettings.RiskMethod)
        ' AS 2159: the geotechnical reduction factor of the risk rating instead of the safety factor.
        Dim risk As Double = HelixPileTests.Calculate(frm).PallGEO(0)
        Assert.Equal(24.6, before, 2)
        Assert.Equal(23.62, risk, 2)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_RiskSettings")),
            Sub(f)
                Dim d = DirectCast(f, FRM_RiskSettings)
                d.TXT_GeoComplex.Text = "5"
                HelixPileTests.Press(d, "OK")
            End Sub)
        Assert.Equal(5.0, CDbl(HelixPileTests.Settings.RiskSettings.GeologicalComplexity))
        ' A higher geological complexity rating lowers the reduction factor.
        Assert.True(HelixPileTests.Calculate(frm).PallGEO(0) < risk)
    End Sub

    <Fact>
    Public Sub CorrosionSettingsAndExposureSetTheSteelLoss()
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = Helical_Pile.GeneralType_HELICAL ' as the start's default file holds
        Dim plain As Double = HelixPileTests.Calculate(frm).PallSTR(0)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_ExamineCorrosion"))
        Assert.True(HelixPileTests.Settings.ExamineDesignLife)
        Dim t = HelixPileTests.Ctl(frm, "TXT_DesignTime")
        t.Text = "50"
        HelixPileTests.Raise(t, "LostFocus")
        Assert.Equal(50.0, HelixPileTests.Settings.TimeDesign)
        HelixPileTests.Ctl(frm, "CBX_CORMETHOD").SelectedIndex = 2
        Assert.Equal(2, HelixPileTests.Settings.CorrosionApproach)
        ' The steel loss over the design time, as a helical pile's calculation (CalculateCapacitiesBase)
        ' works it out for each stage before its capacities.
        Dim SP = Project3D.DesignSections(0).PileSupports(0).MyPile
        Dim RES = HelixPileTests.Calculate(frm)
        ' The pipe's structural capacity is scaled by the area ratio ((D - loss/2) / D)^2.
        Dim D = Project3D.HelicalAnchors(SP.Index).Dp
        Assert.True(RES.TlossSteel(0) > 0)
        Assert.Equal(plain * ((D - RES.TlossSteel(0) / 2) / D) ^ 2, RES.PallSTR(0), 6)
        Dim loss = Function() As Double
                       Call New PileAnalysisCalculator().CalculateCorrosionThickness(0, Project3D.HelicalAnchors(SP.Index), HelixPileTests.Settings, SP, RES)
                       Return RES.TlossSteel(0)
                   End Function
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_EXPOSURE_SEVERE"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.Exposure_Severe, HelixPileTests.Settings.ExposureClassification)
        Dim severe As Double = loss()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_EXPOSURE_NON"))
        Dim non As Double = loss()
        ' AS 2159 rates: 0.1 (severe) and 0.01 (non aggressive) per year.
        Assert.True(non > 0)
        Assert.Equal(10 * non, severe, 9)
    End Sub

    <Fact>
    Public Sub TimberWetFactorToggleSetsTheSetting()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_Timber_WetFactor"))
        Assert.True(HelixPileTests.Settings.TimberPilesUseCMI)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_Timber_WetFactor"))
        Assert.False(HelixPileTests.Settings.TimberPilesUseCMI)
    End Sub

    <Fact>
    Public Sub LocationDialogCancelClosesItWithoutSettings()
        Dim stillOpen As Boolean
        Dim d As FRM_StartSettings = Nothing
        HelixPileTests.WithDialogs(Sub() d = New FRM_StartSettings(False),
            Sub(f)
                HelixPileTests.Press(f, "Cancel")
                stillOpen = f.Visible
                If stillOpen Then f.Close()
            End Sub)
        Assert.False(stillOpen)
        Assert.False(d.GetVals)
    End Sub

    <Fact>
    Public Sub CancelledEditKeepsTheCombinationAndTheSectionsCode()
        Dim frm = HelixPileTests.MainWindow()
        Dim F_LP As Double = MOD_SoilCodes.UserSoilCodes(0).S(0).F_LP
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_SCODES_EDIT")),
            Sub(f)
                DirectCast(f, FRM_UserLoadComb).TXT_F_LP.Text = "9"
                HelixPileTests.Press(f, "Cancel")
            End Sub)
        Assert.Equal(F_LP, MOD_SoilCodes.UserSoilCodes(0).S(0).F_LP)
        Assert.False(Project3D.DesignSections(0).Stages(0).UseMultipleCodes)
    End Sub

    <Fact>
    Public Sub GeneratingAgainAppendsAfterTheCasesAlreadyMade()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SCODES_GEN_AASHTO2012"))
        Dim names = Project3D.DesignSections.Select(Function(d) d.Name).ToList()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SCODES_GEN_DM08"))
        Dim n As Integer = MOD_SoilCodes.SoilCodes(3).S.Count
        Assert.Equal(names.Count + n, Project3D.DesignSections.Length)
        For k As Integer = 0 To names.Count - 1
            Assert.Equal(names(k), Project3D.DesignSections(k).Name)
        Next
        Assert.Equal(19, Project3D.DesignSections(1).Stages(0).SoilCode_Index)
        Assert.Equal(3, Project3D.DesignSections(names.Count).Stages(0).SoilCode_Index)
        Assert.Equal(n - 1, Project3D.DesignSections(names.Count + n - 1).Stages(0).SoilCode_Case)
    End Sub

    <Fact>
    Public Sub GeneratingFromALinkedSectionIsRefused()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SCODES_GEN_AASHTO2012"))
        Dim n As Integer = Project3D.DesignSections.Length
        Dim warned As String = Nothing
        ModMain.nDesignSection = 1 ' a generated case, linked to section 0
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_SCODES_GEN_DM08")),
                Sub(f)
                    warned = f.Text
                    HelixPileTests.Press(f, "OK")
                End Sub)
        Finally
            ModMain.nDesignSection = 0
        End Try
        Assert.Contains("Cannot Perform Operation", warned)
        Assert.Equal(n, Project3D.DesignSections.Length)
    End Sub

    <Fact>
    Public Sub DesignTimeThatIsNotANumberIsRefused()
        Dim frm = HelixPileTests.MainWindow()
        Dim t = HelixPileTests.Ctl(frm, "TXT_DesignTime")
        t.Text = "ten"
        HelixPileTests.Raise(t, "LostFocus")
        Assert.Equal(0.0, HelixPileTests.Settings.TimeDesign)
        Assert.Equal("0", t.Text)
    End Sub

    <Fact>
    Public Sub Aisc360_10WeakAxisMomentOfCompactWAndHollowSections()
        ' Weak-axis plastic moment, Eq. F6-1 and F7-1, in k-ft: a W12X26 (bf/2tf = 8.54 under 0.38 (E/Fy)^0.5
        ' = 9.15) and a compact HSS8X4X1/2 take Fy Zyy, for the W capped at 1.6 Fy Syy.
        HelixPileTests.NewProject()
        Dim C = MOD_SteelCodes.SteelCodes(MOD_SteelCodes.STEELCODE_AISC_360_10)
        Dim Check = Function(S As MOD_SteelBeams.SteelBeam) As Double
                        Dim B As New MOD_SteelBeams.Beam_Check With {.Lx = 5, .Ly = 5, .Lb = 5, .Kx = 1, .Ky = 1, .Cb = 1, .CmX = 1, .CmY = 1}
                        Dim L As New MOD_Loads.BeamLoad With {.P = 10, .Mx = 5, .Myy = 5}
                        Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(S, L, B, "", C, 1, 0, False, New MOD_XmlResults.MyXML_Result, Project3D.DesignSections(0).ProjectInfo)
                        Return B.MaY
                    End Function
        Dim W As New MOD_SteelBeams.SteelBeam
        Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W12X26", W, False, 1, False))
        W.Fy = 50 : W.E = 29000
        Assert.Equal(C.RbY * Math.Min(50 * 8.17, 1.6 * 50 * 5.34) / 12, Check(W), 6)
        Dim H As New MOD_SteelBeams.SteelBeam With {.DES = "HSS8X4X1/2", .Section = "HSS8X4X1/2", .Type = MOD_SteelBeams.SteelBeam_Type_HS, .D = 8, .bf = 4, .tf = 0.465, .tw = 0.465, .tP = 0.465,
            .A = 9.74, .Ixx = 70.9, .Sxx = 17.7, .Zxx = 22.1, .rX = 2.7, .Iyy = 23.6, .Syy = 11.8, .Zyy = 13.4, .rY = 1.56, .rT = 1.56, .J = 62.1, .Fy = 50, .E = 29000}
        Assert.Equal(C.RbY * 50 * 13.4 / 12, Check(H), 6)
    End Sub

    ' AS/NZS 4100 check of a UC 254x254x73 (metric units: cm, kN, MPa) under axial force P (kN,
    ' tension negative) and moment Mx (kN-m), with effective length factor K over length L (m),
    ' as a wall or strut design passes it to the steel beam calculator.
    Private Shared Function AS4100Check(K As Double, L As Double, P As Double, Mx As Double) As MOD_SteelBeams.Beam_Check
        HelixPileTests.NewProject()
        Dim S As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Beam, .DES = "UC254x254x73", .E = 200000, .Fy = 350, .A = 93.1,
            .D = 25.4, .bf = 25.4, .tf = 1.42, .tw = 0.86, .Ixx = 11410, .Iyy = 3908, .Sxx = 898, .Syy = 307.6,
            .Zxx = 990, .Zyy = 465, .rX = 11.1, .rY = 6.48, .J = 57.6, .Cw = 562000}
        Dim B As New MOD_SteelBeams.Beam_Check With {.Kx = K, .Ky = K, .Lx = L, .Ly = L, .Lb = L, .Cb = 1, .CmX = 1, .CmY = 1}
        Dim Ld As New MOD_Loads.BeamLoad With {.P = P, .Mx = Mx}
        Dim I As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(I, 2)
        Dim text As String = ""
        Dim calc As New MOD_SteelBeamCalculator.SteelBeamCalculator
        calc.Analyze_SteelBeamComb(S, Ld, B, text,
            MOD_SteelCodes.SteelCodes(MOD_SteelCodes.STEELCODE_AS4100), 2, 0, False, New MOD_XmlResults.MyXML_Result, I)
        Return B
    End Function

    <Fact>
    Public Sub AS4100MemberCapacityUsesTheEffectiveLength()
        ' Only K times L sets the member's buckling capacity: K = 2 over 3 m is 6 m of K = 1.
        Dim k2 = AS4100Check(2, 3, 10, 0).Pa, long6 = AS4100Check(1, 6, 10, 0).Pa, short3 = AS4100Check(1, 3, 10, 0).Pa
        Assert.Equal(long6, k2, 1)
        Assert.True(k2 < 0.8 * short3, k2 & " kN against " & short3 & " kN")
    End Sub

    <Fact>
    Public Sub AS4100TensionAddsToTheBendingRatio()
        ' 900 kN of tension with 220 kN-m: both ratios add up (AS 4100 8.3.4), and the member fails.
        Dim B = AS4100Check(1, 3, -900, 220)
        Assert.Equal(900 / B.Pa + 220 / B.MaX, B.StressCheck, 2)
        Assert.True(B.StressCheck > 1, "stress check " & B.StressCheck)
    End Sub

    <Fact>
    Public Sub Lrfd2ndNoncompactHPileKeepsItsBendingCapacityPastLr()
        ' LRFD 2nd, HP10X42 at Fy 50 ksi: bf/2tf = 12.02 makes the flange noncompact (65/sqrt(50) = 9.19).
        ' Checked as the pile job sets its options: Cb, K and Cm 1, Lb = Lx = Ly. Strong axis, Lb 20 ft
        ' (between Lp' 12.2 and Lr 25.6 ft): lateral buckling 163.28 < flange buckling 189.02 k-ft;
        ' Lb 40 ft: elastic buckling 82.64 k-ft. Weak axis, no lateral buckling: flange 81.43 k-ft.
        HelixPileTests.MainWindow()
        Dim beam As New MOD_SteelBeams.SteelBeam
        Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("HP10X42", beam, False, 1, False))
        beam.Fy = 50 : beam.E = 29000
        Dim check = Function(Lb As Double)
                        Dim B As New MOD_SteelBeams.Beam_Check With {.Lb = Lb, .Lx = Lb, .Ly = Lb, .Ltotal = Lb, .Kx = 1, .Ky = 1, .Cb = 1, .CmX = 1, .CmY = 1}
                        Dim text As String = ""
                        Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(beam, New MOD_Loads.BeamLoad, B, text,
                            MOD_SteelCodes.SteelCodes(MOD_SteelCodes.STEELCODE_LRFD2ND), 1, 0, False, New MOD_XmlResults.MyXML_Result, Project3D.GeneralInfo)
                        Return B
                    End Function
        Dim mid = check(20), far = check(40)
        Assert.Equal(0.9 * 163.283, mid.MaX, 2)
        Assert.Equal(0.9 * 82.645, far.MaX, 2)
        Assert.Equal(0.9 * 81.432, mid.MaY, 2)
        Assert.Equal(0.9 * 81.432, far.MaY, 2)
    End Sub

    ' A steel member check as the pile's structural check runs it (Analyze_SteelBeamComb), US units:
    ' 10 ft unbraced, K = 1, Cb = 1, shear v both ways; returns the check with the capacities the program reports.
    Private Shared Function SteelCheck(code As Integer, s As MOD_SteelBeams.SteelBeam, p As Double, mx As Double, my As Double, Optional v As Double = 0) As MOD_SteelBeams.Beam_Check
        HelixPileTests.NewProject()
        Dim info As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(info, 1)
        Dim b As New MOD_SteelBeams.Beam_Check With {.Lx = 10, .Ly = 10, .Lb = 10, .Ltotal = 10, .Kx = 1, .Ky = 1, .Cb = 1, .CmX = 1, .CmY = 1}
        Dim l As New MOD_Loads.BeamLoad With {.P = p, .Mx = mx, .Myy = my, .Vx = v, .Vy = v}
        Dim text As String = ""
        Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(s, l, b, text, MOD_SteelCodes.SteelCodes(code), 1, 0, False, New MOD_XmlResults.MyXML_Result, info)
        Return b
    End Function

    <Fact>
    Public Sub CsaPipeUnderBiaxialMomentsIsAlsoCheckedForTheMomentsAlone()
        ' CSA S16-19 13.8, class 1-2 pipe (a helical pile's shaft), 10.75 x 0.5 in, Fy 50 ksi:
        ' Mr = 0.9 Z Fy = 0.9 * 64.15 * 50 / 12 = 240.56 k-ft. Cf 20 k, Mx = My = 100 k-ft: the
        ' ratio is the larger of Mx/Mr + My/Mr = 0.831 and Cf/Cr + 0.85 (Mx^2 + My^2)^0.5 / Mr = 0.53,
        ' and the usable Mx is what the moments-only check leaves: (1 - 100/240.56) 240.56 = 140.56.
        Dim pipe As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Pipe, .DES = "PIPE 10 XS", .D = 10.75, .tP = 0.5, .A = 16.1, .Ixx = 212, .Iyy = 212,
            .Sxx = 39.4, .Syy = 39.4, .Zxx = 64.15, .Zyy = 64.15, .rX = 3.63, .rY = 3.63, .J = 424, .Fy = 50, .E = 29000}
        Dim b = SteelCheck(MOD_SteelCodes.STEELCODE_CSA_16_2019, pipe, 20, 100, 100)
        Assert.Equal(0.831, b.StressCheck, 3)
        Assert.Equal(140.56, b.MaX, 2)
    End Sub

    <Fact>
    Public Sub Aashto2000GirderWithANoncompactWebTakesItsUnbracedMomentFromLpAndLr()
        ' AASHTO 2000 strength, welded girder: 58 x 0.375 in web, 1 in flanges, Fy 50 ksi, Lb 10 ft, Cb 1.
        ' The web (29/0.375 = 77.3 > 15400/50000^0.5 = 68.9) is not compact, so Lp = 9500 rt/Fy^0.5 and
        ' Lr = (5.77E8 Iyc d/(Fy Sxc))^0.5 bound the unbraced moment. 16 in flanges: Lb 120 in < Lp 151.4,
        ' Mn = Fy Sxx = 4714.62 k-ft. 8 in flanges: Lp 64.0 < 120 < Lr 210.7, Mn = Cb Fy Sxx (1 - 0.5 (120 -
        ' Lp)/(Lr - Lp)) = 2249.85 k-ft.
        Dim maX = Function(bf As Double) As Double
                      Dim ixx = 2 * bf * 29.5 ^ 2 + 0.375 * 58 ^ 3 / 12, iyy = bf ^ 3 / 6, a = 2 * bf + 21.75
                      Dim g As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Beam, .IsCustom = True, .DES = "GIRDER", .Section = "GIRDER", .D = 60, .bf = bf, .tf = 1, .tw = 0.375,
                          .A = a, .Ixx = ixx, .Sxx = ixx / 30, .Zxx = 59 * bf + 315.375, .Iyy = iyy, .Syy = iyy * 2 / bf, .Zyy = bf ^ 2 / 2, .rX = Math.Sqrt(ixx / a), .rY = Math.Sqrt(iyy / a),
                          .J = (2 * bf + 58 * 0.375 ^ 3) / 3, .Fy = 50, .E = 29000}
                      Return SteelCheck(MOD_SteelCodes.STEELCODE_AASHTO2000_STRENGTH, g, 0, 100, 0).MaX
                  End Function
        Assert.Equal(4714.62, maX(16), 2)
        Assert.Equal(2249.85, maX(8), 2)
    End Sub

    <Fact>
    Public Sub SlenderWebOfABuiltUpColumnIsReducedWithTheWebLimit()
        ' AISC 360-22 E7, welded W36x135 column, Fy 50 ksi, P 500 k: web h/tw = 32.5/0.6 = 54.2 is
        ' slender (web lambda r = 1.49 (E/Fy)^0.5 = 35.9), the flange 7.6 is not (13.5). Fcr = 41.52 ksi
        ' (E3-2, KL/r 50.4); E7-3 with the web's limit keeps 28.07 of its 34.02 in, Ae = 28.07 * 0.6 +
        ' 2 * 12 * 0.79 = 35.80 in2, phi Pn = 0.9 * 41.52 * 35.80 = 1337.8 k (the flange's limit
        ' would keep 12.6 in of web and give 991 k).
        Dim w As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Beam, .IsCustom = True, .IsWelded = True, .DES = "W36X135", .D = 35.6, .bf = 12, .tf = 0.79,
            .tw = 0.6, .T = 32.5, .k = 1.54, .A = 39.9, .Ixx = 7800, .Iyy = 225, .Sxx = 439, .Syy = 37.7, .Zxx = 509, .Zyy = 59.7,
            .rX = 14, .rY = 2.38, .J = 7, .Cw = 68100, .Fy = 50, .E = 29000}
        Dim b = SteelCheck(MOD_SteelCodes.STEELCODE_AISC_360_22, w, 500, 0, 0)
        Assert.Equal(1337.79, b.Pa, 2)
    End Sub

    ' An EC3 check of a UC254x254x73, S355 (metric units: cm, kN, MPa), 4 m long with K = 1 and Cm 1,
    ' under NEd 500 kN and My 50 kN-m, its report written to report.
    Private Shared Function EC3Check(code As Integer, report As MOD_XmlResults.MyXML_Result) As MOD_SteelBeams.Beam_Check
        HelixPileTests.NewProject()
        Dim S As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Beam, .DES = "UC254x254x73", .E = 200000, .Fy = 350, .A = 93.1, .D = 25.4, .bf = 25.4,
            .tf = 1.42, .tw = 0.86, .T = 20.03, .k = 2.69, .Ixx = 11410, .Iyy = 3908, .Sxx = 898, .Syy = 307.6, .Zxx = 990, .Zyy = 465, .rX = 11.1, .rY = 6.48, .J = 57.6, .Cw = 562000}
        Dim B As New MOD_SteelBeams.Beam_Check With {.Kx = 1, .Ky = 1, .Lx = 4, .Ly = 4, .Lb = 4, .Cb = 1, .CmX = 1, .CmY = 1}
        Dim I As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(I, 2)
        Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(S, New MOD_Loads.BeamLoad With {.P = 500, .Mx = 50}, B, "",
            MOD_SteelCodes.SteelCodes(code), 2, 0, False, report, I)
        Return B
    End Function

    <Fact>
    Public Sub Ec3Lamda0IsTheLateralTorsionalSlendernessUnderUniformBending()
        ' EN 1993-1-1 Annex A (method 1): lamda0 is taken under uniform bending, psi = 1, so the moment
        ' factor of its critical moment is Cm0 = 0.79 + 0.21 + 0.36 (1 - 0.33) NEd/NcrY = 1.009 for a
        ' UC254x254x73, S355, 4 m, NEd 500 kN (NcrY = pi^2 E Iy/L^2 = 14076.5 kN).
        Dim report As New MOD_XmlResults.MyXML_Result
        EC3Check(MOD_SteelCodes.STEELCODE_EC3_SWEDEN, report)
        Assert.EndsWith("<x v='= 1.009  Table A.2'/></c></row>", report.MyRow.First(Function(r) r.Contains("<s v='m0'/>")))
    End Sub

    <Fact>
    Public Sub Ec3Method2WeakAxisCheckTakesCmLTFromTheStrongAxisMomentFactor()
        ' EN 1993-1-1 Annex B (method 2), UC254x254x73 S355 (class 2), 4 m, NEd 500 kN, My 50 kN-m, Cm 1:
        ' chi_z = 0.648 and n = 500/(0.648 * 3258.5) = 0.2367, so kzy = 1 - 0.1 lamda_z n/(CmLT - 0.25) = 1 -
        ' 0.1 * 0.822 * 0.2367/0.75 = 0.974 (Table B.2). Eq. 6.62 is 0.2367 + 0.974 * 50/346.5 = 0.377 and
        ' leaves My = (1 - 0.2367) 346.5/0.974 = 271.5 kN-m.
        Dim B = EC3Check(MOD_SteelCodes.STEELCODE_EC3_UK, New MOD_XmlResults.MyXML_Result)
        Assert.Equal(0.377, B.StressCheck, 3)
        Assert.Equal(271.5, B.MaX, 1)
    End Sub

    <Fact>
    Public Sub Hk2021BucklingStrengthOfAUsProjectIsTheMetricOneInKsi()
        ' HK 2021 buckling strength at slenderness 50 is tabulated for 235 to 460 MPa grades; a US project's
        ' Fy in ksi must give the metric result over the MPa per ksi factor, below, inside and above them.
        HelixPileTests.NewProject()
        Dim US, SI As MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(US, 1) : MODprojectInfo.ResetProjectInfo(SI, 2)
        Dim k As Double = ModMain.UnitConvert(0).fc, calc As New MOD_SteelBeamCalculator.SteelBeamCalculator
        For Each ksi As Double In {30.0, 50.0, 70.0}
            Assert.Equal(calc.HK2021_Return_Buckling_Fy(50.0, ksi * k, SI) / k, calc.HK2021_Return_Buckling_Fy(50.0, ksi, US), 6)
        Next
    End Sub

    <Fact>
    Public Sub CsaBoxWebIsClassifiedByItsOwnDepthAndThickness()
        ' CSA S16-19 Table 2, 500 x 150 mm welded box, 12 mm flanges, 6 mm webs, 350 MPa: the flanges
        ' (150/12 = 12.5 < 525/350^0.5 = 28.1) are class 1, the webs (476/6 = 79.3 > 670/350^0.5 = 35.8)
        ' class 4, in a metric project (cm, MPa) and in a US one (in, ksi).
        HelixPileTests.NewProject()
        Dim cm As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_HS, .DES = "BOX500x150", .E = 200000, .Fy = 350, .D = 50, .bf = 15, .tf = 1.2, .tw = 0.6,
            .A = 93.1, .Ixx = 32222, .Iyy = 3638, .Sxx = 1289, .Syy = 485, .Zxx = 1558, .Zyy = 546, .rX = 18.6, .rY = 6.25, .J = 10580}
        Dim inch As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_HS, .DES = "BOX500x150", .E = 29000, .Fy = 50.75, .D = 19.69, .bf = 5.906, .tf = 0.4724, .tw = 0.2362,
            .A = 14.43, .Ixx = 774.1, .Iyy = 87.4, .Sxx = 78.66, .Syy = 29.6, .Zxx = 95.07, .Zyy = 33.32, .rX = 7.32, .rY = 2.46, .J = 254.2}
        For Each units In {2, 1}
            Dim S = If(units = 2, cm, inch)
            Dim B As New MOD_SteelBeams.Beam_Check With {.Kx = 1, .Ky = 1, .Lx = 10, .Ly = 10, .Lb = 10, .Cb = 1, .CmX = 1, .CmY = 1}
            Dim I As New MODprojectInfo.ProjectInformation
            MODprojectInfo.ResetProjectInfo(I, units)
            Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(S, New MOD_Loads.BeamLoad With {.P = 100, .Mx = 30}, B, "",
                MOD_SteelCodes.SteelCodes(MOD_SteelCodes.STEELCODE_CSA_16_2019), units, 0, False, New MOD_XmlResults.MyXML_Result, I)
            Assert.Equal(1, S.FlangeIsCompact)
            Assert.Equal(4, S.WebIsCompact)
        Next
    End Sub

    <Fact>
    Public Sub SinglySymmetricBeamColumnIsAlsoCheckedForFlexuralTorsionalBuckling()
        ' AISC 360-16 and 360-22 E4, a singly symmetric I (W12X26 plates), Fy 50 ksi, 10 ft, P 50 k:
        ' KL/r = 120/1.51 = 79.5, Fe = Fey = 45.32 ksi, Fcr = 0.658^(50/45.32) 50 = 31.51 ksi (E3-2).
        ' Fez = (pi^2 E Cw/120^2 + G J)/(A ro^2) = 69.70 ksi, so the E4 Fe is 45.32 and does not govern:
        ' phi Pn = 0.9 * 31.51 * 7.65 = 216.93 k.
        Dim s As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Beam_Asymetric, .DES = "I12", .Section = "I12", .D = 12.2, .bf = 6.49, .tf = 0.38, .tw = 0.23,
            .T = 10.4, .k = 0.68, .A = 7.65, .Ixx = 204, .Iyy = 17.3, .Sxx = 33.4, .Syy = 5.34, .Zxx = 37.2, .Zyy = 8.17, .rX = 5.17, .rY = 1.51, .rT = Math.Sqrt(221.3 / 7.65),
            .J = 0.3, .Cw = 607, .Fy = 50, .E = 29000}
        Assert.Equal(216.93, SteelCheck(MOD_SteelCodes.STEELCODE_AISC_360_16, s, 50, 0, 0).Pa, 2)
        Assert.Equal(216.93, SteelCheck(MOD_SteelCodes.STEELCODE_AISC_360_22, s, 50, 0, 0).Pa, 2)
    End Sub

    <Fact>
    Public Sub ImportedSteelHPileGetsTheSectionPropertiesOfItsPlates()
        ' A driven steel H pile from Dingo (D 30 cm, bf 20 cm, tf = tw 1 cm) is built by the
        ' program's I-section property routine: weak axis from the flange width, Z = b h^2/4,
        ' J from the plates.
        HelixPileTests.NewProject()
        Dim p As New MOD_ImportDingo.DingoPile With {.Id = "H", .Material = "Steel", .InstallationMethod = "Driven", .Shape = "H", .Dimension = 0.3, .BaseDimension = 0.2, .ShaftArea = 0.0068, .WallThickness = 0.01, .GroundLevel = 0}
        Dim made = CType(New MOD_ImportDingo.DingoImporter().ImportPileNonHelicalSection(p, New MOD_PileClass.Pile, Project3D.Borings(1), 0), List(Of Object))
        Dim bm = CType(made(0), SteelVarSec).steelbeam
        Assert.Equal(20.0 * 30 ^ 2 / 4 - 19.0 * 28 ^ 2 / 4, bm.Zxx, 6)          ' 776 cm3
        Assert.Equal(2 * 20.0 ^ 3 / 12 + 28.0 / 12, bm.Iyy, 6)                  ' 1335.7 cm4
        Assert.Equal(2 * 20.0 ^ 2 / 4 + 28.0 / 4, bm.Zyy, 6)                    ' 207 cm3
        Assert.Equal((2 * 20.0 + 28.0) / 3, bm.J, 6)                            ' 22.7 cm4
    End Sub

    <Fact>
    Public Sub EndPlateWithOverstressedBoltsIsNotAdequateOnAThickPlate()
        ' Four bolt lines of 3/4 in A325N bolts under 100 k-ft: about 59 ksi of bolt tension against
        ' some 44 ksi allowed, on a 2 in end plate that needs about 1.3 in.
        Dim calc As New MOD_SteelConnectionCalculator.SteelConnectionCalculator
        Dim C As New MOD_SteelConnectionData.SteelConnection With {.tWelds = 0.375}
        C.Strut.Fy = 50
        C.BasePlate.Fu = 58
        Dim RES As New MOD_SteelConnectionData.SteelConnectionResults
        calc.Check4TensionBasePlateBoltsASD(C, 0.75, 3, 2, 4, 20, 10, 2, 36, 8, 12, 0.5, 8, 0.3, 0.25, 100, 0, 0, 0, 0, RES)
        Assert.Contains(RES.TextWarnings, Function(t) t.StartsWith("WARNING: Base Plate Bolts NOT Adequate"))
        Assert.Contains(RES.TextWarnings, Function(t) t.StartsWith("NOTE: End Plate Adequate"))
        Assert.False(C.BasePlate.OK)
    End Sub

    <Fact>
    Public Sub En1993BoltCheckReturnsTheShearOnlyRatioWhenItGoverns()
        ' Fu 800, Ast 245, GammaM2 1.25: Fv,Rd = 0.6 * 800 * 245 / 1.25 = 94080. A shear of 100000
        ' on a bolt in compression: the combined ratio is below 1, the shear-only ratio 1.063 is not.
        Dim b As New MOD_Bolts.Bolt With {.Fu = 800, .Ast = 245}
        Dim sc As New MOD_SteelCodes.Steel_Code With {.GammaM2 = 1.25}
        Dim info As New MODprojectInfo.ProjectInformation With {.ConvFY = 1}
        Dim allowT As Double
        Assert.Equal(100000 / 94080, b.BS_EN1993_Check(info, sc, -50000, 100000, allowT, New MOD_XmlResults.MyXML_Result), 6)
    End Sub

    <Fact>
    Public Sub StrutWeldsSwitchedOffDoNotCountInTheWeldGroup()
        ' A W12 strut on a wide beam flange: switching off the four inner flange welds gives the
        ' same weld group as leaving them out.
        Dim calc As New MOD_SteelConnectionCalculator.SteelConnectionCalculator
        Dim Group = Function(sides As Integer(), off As Integer())
                        Dim C As New MOD_SteelConnectionData.SteelConnection With {.StrutAlignment = 1}
                        C.Beam.bf = 12
                        C.Strut.D = 12 : C.Strut.bf = 10 : C.Strut.tf = 0.5 : C.Strut.tw = 0.3 : C.Strut.T = 10
                        For Each i In sides
                            C.Welds.Add(New MOD_SteelConnectionData.Weld With {.SideIndex = i, .Use = Not off.Contains(i)})
                        Next
                        Dim RES As New MOD_SteelConnectionData.SteelConnectionResults
                        calc.DetermineWeldProperties(C, 0.25, RES)
                        Return RES
                    End Function
        Dim switchedOff = Group({1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12}, {3, 5, 9, 11})
        Dim leftOut = Group({1, 2, 4, 6, 7, 8, 10, 12}, {})
        Assert.Equal(leftOut.WeldsLength, switchedOff.WeldsLength, 9)
        Assert.Equal(leftOut.Ixwelds, switchedOff.Ixwelds, 6)
        Assert.Equal(leftOut.Iywelds, switchedOff.Iywelds, 6)
    End Sub

    <Fact>
    Public Sub DefaultConnectionHasAWeldOnEachSideAndWeldsBothOuterFlangesAndTheWeb()
        ' SetDefault makes one weld per side (SideIndex 1 to 12) and switches on sides 1, 4 and 7.
        Dim C As New MOD_SteelConnectionData.SteelConnection
        C.SetDefault()
        Assert.Equal(Enumerable.Range(1, 12), C.Welds.Select(Function(w) w.SideIndex))
        Assert.Equal({1, 4, 7}, Enumerable.Range(1, 12).Where(Function(i) C.UseWelds(i)))
    End Sub

    <Fact>
    Public Sub AsdAndLrfdSecondEditionConnectionDesignsEndWithThePanelWebShearCheck()
        ' A strut on a W12 beam designed by ASD 1989 (DesignASD) and LRFD 2nd edition (DesignLRFD) runs
        ' every stiffener equation, the last being panel web shear K1-9 on the beam web 12 x 0.4 of
        ' Fy 50: 0.4 Fy d tw = 96 for ASD and 0.9 x 0.6 Fy d tw = 129.6 for LRFD.
        Dim design = Function(code As Integer)
                         Dim calc As New MOD_SteelConnectionCalculator.SteelConnectionCalculator With {.DesignCode = code}
                         Dim C As New MOD_SteelConnectionData.SteelConnection
                         C.SetDefault()
                         C.Beam.D = 12 : C.Beam.bf = 12 : C.Beam.tf = 0.6 : C.Beam.tw = 0.4 : C.Beam.T = 10 : C.Beam.k = 1 : C.Beam.Fy = 50 : C.Beam.E = 29000
                         C.Strut.D = 12 : C.Strut.bf = 10 : C.Strut.tf = 0.5 : C.Strut.tw = 0.3 : C.Strut.T = 10 : C.Strut.k = 1 : C.Strut.Fy = 50 : C.Strut.E = 29000 : C.Strut.A = 13.1
                         Dim RES As New MOD_SteelConnectionData.SteelConnectionResults
                         calc.CalculateConnection(C, RES, New MOD_Loads.BeamLoad With {.P = 100}, New MODprojectInfo.ProjectInformation With {.UnitSystem = 1})
                         Return RES.STIFFEQ.Last
                     End Function
        Dim asd = design(0), lrfd = design(1)
        Assert.Equal("Panel Web Shear K1-9", asd.EquationName)
        Assert.Equal(96.0, asd.ResistanceProvided, 6)
        Assert.Equal("Panel Web Shear K1-9", lrfd.EquationName)
        Assert.Equal(129.6, lrfd.ResistanceProvided, 6)
    End Sub

    <Fact>
    Public Sub SlenderPipeColumnIsReducedByTheRoundHssFactor()
        ' The pile's structural check (Analyze_SteelBeamComb, ANSI/AISC 360-10) of a pipe as
        ' PassToSteelBeam builds it, in kips and inches: D/t = 100 > 0.11 E/Fy = 63.8 is slender, so
        ' Fcr = Q 0.658^(Q Fy/Fe) Fy with Q = 0.038 E/(Fy D/t) + 2/3 = 0.887, and Fa = 0.9 Fcr.
        Dim S As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Pipe, .D = 20, .tP = 0.2, .E = 29000, .Fy = 50}
        S.A = MOD_Struts.PipeA(20, 0.2, 10) : S.Ixx = MOD_Struts.PipeI(20, 0.2, 10) : S.Iyy = S.Ixx
        S.Sxx = S.Ixx / 10 : S.Syy = S.Sxx : S.Zxx = MOD_Struts.PipeZ(20, 0.2, 10) : S.Zyy = S.Zxx
        S.rX = Math.Sqrt(S.Ixx / S.A) : S.rY = S.rX : S.rT = S.rX : S.J = 2 * S.Ixx
        Dim B = SteelCheck(MOD_SteelCodes.STEELCODE_AISC_360_10, S, 100, 0, 0)
        Dim Q As Double = 0.038 * 29000 / (50 * 100) + 2 / 3
        Dim Fe As Double = Math.PI ^ 2 * 29000 / (120 / S.rX) ^ 2
        Assert.Equal(0.9 * Q * 0.658 ^ (Q * 50 / Fe) * 50, B.Fa, 6)
        Assert.Equal(B.Fa * S.A, B.Pa, 6)
    End Sub

    <Fact>
    Public Sub RectangularTubeShearCapacityUsesEachDirectionsWalls()
        ' A strut's check (Analyze_SteelBeamComb, ANSI/AISC 360-10) of a 12 x 4 x 1/4 in tube, in kips
        ' and inches: V = 2 t h 0.6 Fy with h = D - 2t = 11.5 along the depth and bf - 2t = 3.5 across.
        Dim S As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_HS, .D = 12, .bf = 4, .tP = 0.25, .tf = 0.25, .tw = 0.25, .E = 29000, .Fy = 50}
        S.A = 7.75 : S.Ixx = 132.4 : S.Sxx = 22.07 : S.Zxx = 28.28 : S.rX = 4.13 : S.J = 62.6
        S.Iyy = 22.9 : S.Syy = 11.46 : S.Zyy = 12.78 : S.rY = 1.72 : S.rT = 1.72
        Dim B = SteelCheck(MOD_SteelCodes.STEELCODE_AISC_360_10, S, 10, 0, 0, 20)
        Assert.Equal(2 * 0.25 * 11.5 * 0.6 * 50, B.VcapXX, 6)
        Assert.Equal(2 * 0.25 * 3.5 * 0.6 * 50, B.VcapYY, 6)
        Assert.Equal(20 / B.VcapYY, B.StressCheckV, 6)
    End Sub

    <Fact>
    Public Sub AsdCombinedCheckOfThePileSectionFollowsH13AndH12()
        ' ASD 1989 on the pile's own section, as its structural check builds it, with 1 k-ft about x. Below
        ' fa/Fa = 0.15, H1-3 is fa/Fa + fbx/Fbx (no amplification) and leaves (1 - fa/Fa) Fbx Sxx; a short member
        ' with Cmx 0.85 is governed by H1-2, which leaves (1 - fa/0.6Fy) Fbx Sxx (k-in / 12 = k-ft).
        Dim frm = HelixPileTests.MainWindow()
        Dim DS = Project3D.DesignSections(0), SP = DS.PileSupports(0).MyPile, RES = HelixPileTests.Calculate(frm)
        Dim S As New MOD_SteelBeams.SteelBeam, B As New MOD_SteelBeams.Beam_Check, fa As Double, fbx As Double
        Dim run = Sub(P As Double, Lb As Double, Cm As Double)
                      Dim pile As New PileAnalysisCalculator, L As New MOD_Loads.BeamLoad With {.P = P, .Mx = 1}
                      pile.PassToSteelBeam(S, Project3D.HelicalAnchors(SP.Index), 0, RES, SP)
                      pile.PassBeamCheckOptions(B, 0, DS, RES)
                      B.Lb = Lb : B.Lx = Lb : B.Ly = Lb : B.CmX = Cm
                      Call New MOD_SteelBeamCalculator.SteelBeamCalculator().Analyze_SteelBeamComb(S, L, B, "", MOD_SteelCodes.SteelCodes(MOD_SteelCodes.STEELCODE_ASD), DS.ProjectInfo.UnitSystem, 0, False, New MOD_XmlResults.MyXML_Result, DS.ProjectInfo)
                      fa = P / S.A : fbx = 12 / S.Sxx
                  End Sub
        run(1.5, 8, 1) ' kips, ft
        Assert.True(fa / B.Fa < 0.15)
        Assert.Equal(Math.Round(fa / B.Fa + fbx / B.Fbx, 3), B.StressCheck)
        Assert.Equal((1 - fa / B.Fa) * B.Fbx * S.Sxx / 12, B.MaX, 6)
        run(13, 0.5, 0.85)
        Assert.True(fa / B.Fa >= 0.15)
        Assert.Equal(Math.Round(fa / (0.6 * S.Fy) + fbx / B.Fbx, 3), B.StressCheck)
        Assert.Equal((1 - fa / (0.6 * S.Fy)) * B.Fbx * S.Sxx / 12, B.MaX, 6)
    End Sub

    <Fact>
    Public Sub Bs5950DesignStrengthsOfAUsProjectAreTheMetricOnesInKsi()
        ' BS 5950 compressive strength pc (Table 24) and buckling strength (Table 16) are worked in MPa; a US
        ' project's Fy in ksi must give the metric result over the MPa per ksi factor, below, inside and above
        ' the tabulated grades (235 to 460 MPa).
        HelixPileTests.NewProject()
        Dim US, SI As MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(US, 1) : MODprojectInfo.ResetProjectInfo(SI, 2)
        Dim k As Double = ModMain.UnitConvert(0).fc, calc As New MOD_SteelBeamCalculator.SteelBeamCalculator
        For Each ksi As Double In {30.0, 50.0, 70.0}
            Assert.Equal(calc.BS5950_Return_pc(80.0, ksi * k, 2, SI) / k, calc.BS5950_Return_pc(80.0, ksi, 2, US), 6)
            Assert.Equal(calc.BS5950_Return_Buckling_Fy(120.0, ksi * k, SI) / k, calc.BS5950_Return_Buckling_Fy(120.0, ksi, US), 6)
        Next
    End Sub

    <Fact>
    Public Sub PipePileKeepsItsUltimateStructuralCapacityUnderAs4100()
        ' AS 4100 (Code options) checks the helical pile's pipe (SteelBeam.Type 1) by its pipe branch.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = Helical_Pile.GeneralType_HELICAL
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPL_CodeOptions")),
            Sub(f)
                Dim d = DirectCast(f, FRM_CodeOptions)
                d.CBX_SteelCode.SelectedIndex = MOD_SteelCodes.STEELCODE_AS4100
                HelixPileTests.ClickOn(d.BTN_OK)
            End Sub)
        Assert.Equal(MOD_SteelCodes.STEELCODE_AS4100, Project3D.DesignSections(0).SteelCodeIndex)
        Dim RES = HelixPileTests.Calculate(frm)
        ' The unloaded short compact pipe's capacity is phi Nc, just under 0.9 A fy.
        Dim H = Project3D.HelicalAnchors(Project3D.DesignSections(0).PileSupports(0).MyPile.Index)
        Assert.InRange(RES.PultSTR(0), 0.99 * 0.9 * H.A * H.Fy, 0.9 * H.A * H.Fy)
    End Sub

    <Fact>
    Public Sub Is800PipeUnderCompressionAndBendingIsCheckedAgainstItsBucklingResistance()
        ' IS 800 9.3.2.2 divides P by the design buckling strength (N_bRd = 632 k for this pipe
        ' over 10 ft): 100 k and 40 k-ft are well within a 10.75 x 0.5 in pipe of Fy 50 ksi.
        Dim pipe As New MOD_SteelBeams.SteelBeam With {.Type = MOD_SteelBeams.SteelBeam_Type_Pipe, .DES = "PIPE 10 XS", .D = 10.75, .bf = 10.75, .tP = 0.5, .tw = 0.5, .tf = 0.5, .A = 16.1,
            .Ixx = 212, .Iyy = 212, .Sxx = 39.4, .Syy = 39.4, .Zxx = 51.6, .Zyy = 51.6, .rX = 3.63, .rY = 3.63, .J = 424, .Fy = 50, .E = 29000}
        Dim b = SteelCheck(MOD_SteelCodes.STEELCODE_IS800_2007, pipe, 100, 40, 0)
        Assert.InRange(b.StressCheck, 0.3, 0.6)
    End Sub

    <Fact>
    Public Sub MetricStrandsOfAnInchProjectAreSizedInInches()
        ' The new project works in inches (unit system 1); its 15.2 mm strand is 0.6 in across, not
        ' 1.524 (its size in cm taken as inches), and its area follows.
        HelixPileTests.NewProject()
        Assert.Equal(1, Project3D.GeneralInfo.UnitSystem)
        Dim st = Project3D.SteelStrands.Find(Function(x) x.R.Name = "15.2 mm")
        Assert.Equal(0.6, st.R.D, 3)
        Assert.Equal(Math.PI / 4 * 0.6 ^ 2 * 0.76748, st.R.Ast, 3)
    End Sub

    <Fact>
    Public Sub As3600StressBlockOfAUsProjectTakesTheStrengthInMpa()
        ' AS 3600:2018 5.4.4.2 gives alpha2 = 0.85 - 0.0015 f'c and gamma = 0.97 - 0.0025 f'c in MPa; a US
        ' project's 5.8 ksi is 40 MPa: 0.79 and 0.87.
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Dim US As MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(US, 1)
        Dim sec As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Assert.Equal(0.79, sec.AS3600_2018_Alpha2(5.8, US, 0), 3)
        Assert.Equal(0.87, sec.AS3600_2018_gamma(5.8, US), 3)
    End Sub

    <Fact>
    Public Sub ConcreteChecksRateEveryLoadCaseByTheFactoredAxialCapacityAtItsMoment()
        ' Envelope (M, N) through (0, 1000), (100, 0), (0, -200), (-100, 0): at M = 20 the axial capacities
        ' are 800 and -160, halved by the factor 2. Each of the two cases gets its own check.
        Dim sec As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        sec.Menv = {0.0, 100.0, 0.0, -100.0, 0.0}
        sec.Nenv = {1000.0, 0.0, -200.0, 0.0, 1000.0}
        Dim loads(1) As MOD_Loads.BeamLoad
        loads(0).P = 500 : loads(0).Mx = 20
        loads(1).P = -100 : loads(1).Mx = 20
        Dim checks = CType(sec.GetChecks(loads, 2.0), MOD_Concrete.Concrete_Check())
        Assert.Equal(2, checks.Length)
        Assert.Equal(400.0, checks(0).Pcap, 6)
        Assert.Equal(-80.0, checks(1).Pcap, 6)
    End Sub

    <Fact>
    Public Sub PrestressLossesOfAThickMemberUseTheLeastSizeFactorOfOne()
        ' AASHTO LRFD 5.4.2.3.2: ks = 1.45 - 0.13 V/S, not less than 1.0. A 24 in square pile (V/S = 6)
        ' and the same pile drying on half its faces (V/S = 12) both take ks = 1.0 and lose the same.
        Dim sec As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim loss6 = CDbl(sec.CalculatePrestressLossesLRFDaxial(1, 3, 90, 10000, 0, 2.0, 576, 4000, 3600, 28500, 4, 189, 270, 27648, 70, 96, 24, 12, True))
        Dim loss12 = CDbl(sec.CalculatePrestressLossesLRFDaxial(1, 3, 90, 10000, 0, 2.0, 576, 4000, 3600, 28500, 4, 189, 270, 27648, 70, 48, 24, 12, True))
        Assert.Equal(loss6, loss12, 9)
    End Sub

    <Fact>
    Public Sub PipeFilledToItsInsideHoldsOnlyItsCoreConcrete()
        ' A 24 in pipe with a 0.5 in wall, filled with a 24 in concrete diameter: no concrete lies outside
        ' it, so the concrete area is the 23 in core alone, not the core plus the whole 24 in circle.
        HelixPileTests.NewProject()
        Dim cs As New MOD_ConcreteSections.ConcreteSection(1)
        cs.H = 24
        Dim pb As New MOD_ConcreteSections.PositionedSteelBeam
        pb.BM.Type = MOD_SteelBeams.SteelBeam_Type_Pipe : pb.BM.D = 24 : pb.BM.tP = 0.5
        cs.SteelBMS.Add(pb)
        Assert.Equal(0.0, cs.SteelSection_ExternalConcreteArea(), 9)
        Assert.Equal(Math.PI * 23 ^ 2 / 4, cs.SteelSection_ExternalConcreteArea() + cs.SteelSection_InternalConcreteArea(), 9)
    End Sub

    <Fact>
    Public Sub GfrpShearBarsBelowTheLeastSizeFailTheSizeCheckAndLargerOnesPass()
        ' Under 24 deep the least GFRP shear bar is 0.25 across: a 0.2 bar fails, a 0.5 bar passes.
        HelixPileTests.NewProject()
        Dim cs As New MOD_ConcreteSections.ConcreteSection(1) With {.H = 12}
        Dim info As New MODprojectInfo.ProjectInformation With {.UnitSystem = 1}
        Dim dmin As Double
        cs.Rv.D = 0.2
        Assert.False(MOD_GRPD_Design_Codes.GFRP_DesignCode.MeetsMinShearReinfSize(cs, info, dmin))
        Assert.Equal(0.25, dmin, 9)
        cs.Rv.D = 0.5
        Assert.True(MOD_GRPD_Design_Codes.GFRP_DesignCode.MeetsMinShearReinfSize(cs, info, dmin))
    End Sub

    <Fact>
    Public Sub SlabSummaryGivesTheGapBetweenEvenlyPlacedBarsAsTheirSpacing()
        ' Five bars of one name from 0 to 1000 lie 250 apart.
        HelixPileTests.NewProject()
        Dim sec As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim rb As New MOD_Concrete.Rebar With {.Name = "#4"}
        sec.Add_ReinforcementLine(0.0, 1000.0, 5.0, 5.0, rb, 5, "X", sec.MyRB, 0)
        Assert.Contains(" bars #4/250 ", sec.ReturnSectionInfoSlab(0))
    End Sub

    <Fact>
    Public Sub PileStartingOnASlabSupportIsAPileOnASlab()
        ' A pile element whose start is tied to a slab support; tied to a tieback instead, it is not.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Supports.Add(New MOD_Supports.Support With {.Type = MOD_Supports.SupportType.Slab, .Tag = "SUP_SLAB"})
        ds.SupportElements.Add(New MOD_SupportElement.SupportElement With {.Type = iSupportElements.Pile, .ConnectionTypeStart = 0, .ConnectStartItemTag = "SUP_SLAB"})
        Assert.True(ds.HasPilesOnSlabSupport())
        ds.Supports.Last().Type = MOD_Supports.SupportType.Tieback
        Assert.False(ds.HasPilesOnSlabSupport())
    End Sub

    <Fact>
    Public Sub SteelCodeTableShowsTheSteelCodeAndTheWallSafetyFactorOfTheStages()
        ' Every stage with the wall factor 1.5: one row of the section's steel code and "FS= 1.5". A
        ' stage at 1.7 instead splits the table into one row per stage.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.AddStage(Project3D)
        For Each st In ds.Stages()
            st.UseWallFS = True : st.FS_STR_Wall = 1.5
        Next
        Dim S(,) As String = Nothing, code() As Integer = Nothing, cse() As Integer = Nothing, dsi() As Integer = Nothing, sti() As Integer = Nothing
        MOD_DesignSection.GenerateSteelCodeTableAllDesignSections({ds}, S, False, code, cse, dsi, sti)
        Assert.Equal(0, S.GetUpperBound(1))
        Assert.Equal(MOD_SteelCodes.SteelCodes(ds.SteelCodeIndex).Name, S(2, 0))
        Assert.Equal("FS= 1.5", S(3, 0))
        ds.Stages(1).FS_STR_Wall = 1.7
        MOD_DesignSection.GenerateSteelCodeTableAllDesignSections({ds}, S, False, code, cse, dsi, sti)
        Assert.Equal(1, S.GetUpperBound(1))
        Assert.Equal("FS= 1.7", S(3, 1))
    End Sub

    <Fact>
    Public Sub GfrpStrengthFactorFallsFromPoint7ToPoint55AcrossTheLastFifthOfTheRuptureStrain()
        ' The factor is 0.7 up to 0.8 of the design rupture strain and 0.55 at it, linear between:
        ' 0.625 at 0.9.
        Dim sec As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim cc As MOD_ConcreteCode.ConcreteCode = Nothing
        Assert.Equal(0.625, sec.ReturnPHI_GFRP(0.009, 0.01, cc), 9)
        Assert.Equal(0.7, sec.ReturnPHI_GFRP(0.008000001, 0.01, cc), 5)
    End Sub

    <Fact>
    Public Sub StoneColumnCasingCurvePassesThroughItsThreeStrainPoints()
        ' The typical casing curve (J = 1000) is the cubic through the origin and the points at half
        ' the reference strain, the reference strain and the ultimate strain: (0.05, 62.5), (0.1, 100)
        ' and (0.2, 280).
        Dim an As New MOD_StoneColumnAnalyzer.StoneColumnAnalyzer
        Dim a, b, c As Double
        an.SetGeotextileTypicalPolyTypical(1000.0, a, b, c)
        Assert.Equal(62.5, CDbl(Mod_Math.PolyThirdOrderValue(0.05, a, b, c, 0.0)), 6)
        Assert.Equal(100.0, CDbl(Mod_Math.PolyThirdOrderValue(0.1, a, b, c, 0.0)), 6)
        Assert.Equal(280.0, CDbl(Mod_Math.PolyThirdOrderValue(0.2, a, b, c, 0.0)), 6)
    End Sub

    <Fact>
    Public Sub BuriedFootingCellsTakeTheSameMindlinVerticalStressAsASingleLoad()
        ' A load 1 below the ground (a cell of a buried footing, IntegrateFootingLoad_SZ), at a point
        ' 2 below it and 1 aside: the same Mindlin stress as the single-load path (DeepCalculatorSimple)
        ' gives.
        Dim cell = MOD_Footings.Point_Load_Mindlin_Sz_3D(100.0, 0.0, 0.0, 0.0, -1.0, 1.0, 0.0, -3.0, 0.3, 0.0)
        Dim one = MOD_DeepCalculator.DeepCalculatorSimple.Point_Load_Mindlin_Sz_3D(100.0, 0.0, 0.0, 0.0, -1.0, 1.0, 0.0, -3.0, 0.3, 0.0)
        Assert.True(one > 0)
        Assert.Equal(one, cell, 9)
    End Sub

    <Fact>
    Public Sub BuriedFootingLoadsTheSliceOnlyWhereTheRisingSliceBaseLiesBelowIt()
        ' A slice from x -1 to 1 whose base rises from 2 to 0.5 below the ground meets the base level
        ' of a 2 x 2 footing 1 deep (P = 40, q = 10) at x = 1/3. The footing bears on the slice left
        ' of that point: 10 x 4 x (4/3) / 2.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim g As Double = MOD_SVE.Y_SurfaceGeneral(0, 0.0, ds)
        Dim f As New MOD_Footings.Footing(True) With {.x = 0, .y = 0, .Bx = 2, .By = 2, .z = g - 1}
        f.RedimStages(0, False)
        f.IsActive(0) = True : f.P(0) = 40
        Dim p = MOD_Footings.P_FootingWithinSlice(f, 0, -1.0, 1.0, -1.0, 1.0, ds, g - 2, g - 0.5, Project3D)
        Assert.Equal(40 * 2 / 3.0, p, 6)
    End Sub

    <Fact>
    Public Sub FootingPressureUnderItsLeftEdgeLineMirrorsTheRightOne()
        ' A 2 x 2 surface footing of 40 at the origin, at points 2 down on its edge lines x = 1 and
        ' x = -1, 3 aside: the same stress on both.
        Dim f As New MOD_Footings.Footing(True) With {.x = 0, .y = 0, .Bx = 2, .By = 2, .z = 0}
        f.RedimStages(0, False)
        f.P(0) = 40
        Dim right = f.qX_Footing_Rect_AtXYZ(0, 1.0, 3.0, -2.0)
        Assert.True(right > 0)
        Assert.Equal(right, f.qX_Footing_Rect_AtXYZ(0, -1.0, 3.0, -2.0), 9)
    End Sub

    <Fact>
    Public Sub PointLoadKeepsItsYCoordinateThroughAProjectFile()
        ' A pile head load at y = 2.5 is written with its y; reading the file back must give 2.5, not 0.
        Dim ld As New MOD_LoadGroup.BasicLoad With {.y = 2.5}
        Dim sb As New System.Text.StringBuilder
        Using w = System.Xml.XmlWriter.Create(sb)
            ld.WriteToXML(w, "0")
        End Using
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml(sb.ToString)
        Dim back As New MOD_LoadGroup.BasicLoad
        back.ReadFromXML(doc.DocumentElement)
        Assert.Equal(2.5, back.y, 9)
    End Sub

    <Fact>
    Public Sub DelftFracturePressureOfAnUndrainedClayIsItsFrictionlessLimit()
        ' With no friction angle (an undrained clay, c = 50) the Delft cavity pressure is
        ' u + So + c - c ln((Ro/Rpmax)^2 + c/G): 10 + 100 + 50 - 50 ln(0.01 + 0.01) here.
        Dim clay As New MODsoils.Soil With {.FR = 0.0, .c = 50.0}
        Dim calc As New MOD_MicroTunnelHYDcalculator.MicroTunnelHydraulicFractureCalculator
        Dim info As New MODprojectInfo.ProjectInformation
        Dim p As Double = calc.DelftEquation(clay, 100.0, info, 5000.0, False, 0.1, 1.0, 10.0)
        Assert.Equal(160.0 - 50.0 * Math.Log(0.02), p, 6)
    End Sub

    <Fact>
    Public Sub MaterialStiffnessChangeOfALaterStageLeavesEarlierStagesAtTheirBaseModulus()
        ' Concrete 0's modulus drops from 3000 to 1500 at stage 2: stage 0 keeps 3000 and stage 2
        ' takes 1500.
        Dim changes = {New MOD_Materials.MaterialChange("0", 2, 1, 0, 1500.0)}
        Assert.Equal(3000.0, CDbl(changes(0).MaterialE(0, 3000.0, 1, 0, changes)), 9)
        Assert.Equal(1500.0, CDbl(changes(0).MaterialE(2, 3000.0, 1, 0, changes)), 9)
    End Sub

    <Fact>
    Public Sub TwoWaySlabSpacesEachDirectionForItsOwnBar()
        ' A two-way slab (Calculate_Provided_Reinf_slabs_Two_Way), 8 in thick with 0.75 in cover, ACI,
        ' Mx 10 and Myy 12.5: the Y-Y bars (#5, Ry) take the same spacing whether the X-X bars are #5
        ' or #6, and the larger #6 X-X bar alone spaces the X-X bars wider.
        HelixPileTests.NewProject()
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim rc As New RCsolver
        Dim cc = MOD_Concrete.ConcreteCodes(rc.CurrentConcreteCode)
        Dim spaced = Function(barX As Integer) As MOD_RC_Slab.Slab_Section
                         Dim sl As New MOD_RC_Slab.Slab_RC
                         sl.Sections(0).h = 8 : sl.Sections(0).C = 0.75
                         sl.Sections(0).Rx(0) = Rebars(barX) : sl.Sections(0).Ry(0) = Rebars(2)
                         sl.Mx(1) = 10 : sl.Myy(1) = 12.5
                         rc.Calculate_Provided_Reinf_slabs_Two_Way(sl, 0, "", 1.5, Project3D.GeneralInfo, New MyXML_Result, cc, Project3D.RebarSteel)
                         Return sl.Sections(0)
                     End Function
        Dim same = spaced(2), mixed = spaced(3)
        Assert.Equal("#5", same.Ry(0).Name)
        Assert.Equal("#6", mixed.Rx(0).Name)
        Assert.Equal(same.S_y(0), mixed.S_y(0), 9)
        Assert.True(mixed.S_x(0) > same.S_x(0))
    End Sub

    <Fact>
    Public Sub Ec2BeamNeedsShearLinksOnlyWhenTheShearExceedsTheConcreteResistance()
        ' EC2 beam shear (Calculate_Shear_Reinforcement_for_Beam_Section): links are needed only above
        ' VRd,c = Max(VRd,c1, VRD2), 17 k for a 12 x 20 in beam of 4 ksi concrete with two #8 bars at d 18 in.
        HelixPileTests.NewProject()
        Dim info = Project3D.DesignSections(0).ProjectInfo
        Dim code = MOD_Concrete.ConcreteCodes.First(Function(c) c IsNot Nothing AndAlso c.IsEC2)
        Dim rc As New RCsolver
        Dim report = Function(v As Double)
                         Dim sec As New MOD_ConcreteSections.ConcreteSection(0)
                         sec.Type = 3 : sec.Bf = 12 : sec.Tw = 12 : sec.H = 20 : sec.Fc = 4 : sec.Fy = 60 : sec.Theta = 45 : sec.Rv.Ast = 0.11
                         For Each rs In {sec.RStop(0), sec.RSbot(0)}
                             rs.N = 2 : rs.R.Ast = 0.79 : rs.Ast = 1.58 : rs.C = 2
                         Next
                         Dim temps As String = ""
                         rc.Calculate_Shear_Reinforcement_for_Beam_Section(sec, temps, info, code, New MOD_XmlResults.MyXML_Result, False, True, 0.0, v, v, 1, 0.0)
                         Return temps
                     End Function
        Assert.Contains("Shear reinforcement is not needed", report(10.0))
        Assert.Contains("Shear reinforcement is needed", report(30.0))
    End Sub

    <Fact>
    Public Sub BeamShearAtTheCriticalDistanceIsReadOffTheShearDiagram()
        ' EC8 beam middle section (Calc_shear_reinf_beam_one_section_EC8): the shear 0.5 from the end
        ' of a 3 long beam with 10 there and -5 at the far end lies on the straight diagram,
        ' 10 - 15 x 0.5 / 3 = 7.5, and 0.5 from the far end it is -2.5.
        Dim rc As New RCsolver
        Assert.Equal(7.5, rc.Return_V_in_Lcrit_distance_from_shear_diagram(10.0, -5.0, 0.5, 3.0), 9)
        Assert.Equal(2.5, rc.Return_V_in_Lcrit_distance_from_shear_diagram(-5.0, 10.0, 0.5, 3.0), 9)
    End Sub

    <Fact>
    Public Sub AciBeamWhoseEndZonesMeetGetsItsStirrupTable()
        ' ACI beam shear (CLS_RCsolver): when the two end zones meet, Lcrit_Start and Lcrit_End stay 0
        ' and the stirrup table is laid out with no left critical length. It starts at the first bar,
        ' 0.05 from the face.
        HelixPileTests.NewProject()
        Dim library = MOD_ConcreteSections.Sections_Beams
        MOD_ConcreteSections.Sections_Beams = {New MOD_ConcreteSections.ConcreteSection(ENUM_BEAM_ELEMENT)}
        Dim beam As New MOD_ConcreteElements.ConcreteElement(ENUM_BEAM_ELEMENT)
        MOD_ConcreteSections.Sections_Beams = library
        beam.Sections(1).Shear_Spacing = 6
        Dim rc As New RCsolver
        rc.Calculate_Shear_reinf_possitions_Table_Beams(beam, 3.0, 0.0, 0.0, 0.0, Project3D.GeneralInfo)
        Assert.Equal(0.05, beam.ShearReinfPosition(0), 9)
        Assert.All(beam.ShearReinfPosition, Sub(x) Assert.True(x >= 0.05))
    End Sub

    <Fact>
    Public Sub PassiveWedgeSkipsAStrengthLayerWithNoPlaneSteepEnoughToTry()
        ' Passive wedge of a discrete strength profile (phi 30, sv 100): a layer for planes 20 to 40
        ' degrees below horizontal, and a near-flat one for 1 to 2 degrees, where no plane dips the
        ' 2.9 degrees needed to be tried. The flat layer must not count.
        Dim info As New MODprojectInfo.ProjectInformation
        Dim steep As New MODsoils.StrengthAnisotropyLayer(-40.0, -20.0, 0.0, 0.0, 30.0)
        Dim flat As New MODsoils.StrengthAnisotropyLayer(-2.0, -1.0, 0.0, 0.0, 30.0)
        Dim kp = Function(L As List(Of MODsoils.StrengthAnisotropyLayer)) MOD_SlopeActivePassive.ActivePassivePressureCalculator.PassiveSoilPressureWedgeDiscreteStrengthProfs(L, -1, 0.0, 0.0, 0, 0.0, 100.0, 0.0, 0.0, False, 1.0, 1.0, 1.0, info)
        Dim alone As Double = kp(New List(Of MODsoils.StrengthAnisotropyLayer) From {steep})
        Assert.True(alone > 0)
        Assert.Equal(alone, kp(New List(Of MODsoils.StrengthAnisotropyLayer) From {steep, flat}), 9)
    End Sub

    <Fact>
    Public Sub PassiveWedgeOfAStrengthLayerIsItsLeastResistantPlane()
        ' Downhill on the left (RS_SIDE 1), a layer for planes 20 to 40 degrees below horizontal
        ' (angles -160 to -140): the passive resistance is that of its weakest plane, so no plane
        ' of the range, e.g. 30 degrees (-150), resists less.
        Dim info As New MODprojectInfo.ProjectInformation
        Dim kp = Function(a1 As Double, a2 As Double) MOD_SlopeActivePassive.ActivePassivePressureCalculator.PassiveSoilPressureWedgeDiscreteStrengthProfs(
            New List(Of MODsoils.StrengthAnisotropyLayer) From {New MODsoils.StrengthAnisotropyLayer(a1, a2, 0.0, 0.0, 30.0)}, 1, 0.0, 0.0, 0, 0.0, 100.0, 0.0, 0.0, False, 1.0, 1.0, 1.0, info)
        Dim range As Double = kp(-160.0, -140.0)
        Assert.True(range > 0)
        Assert.True(range <= kp(-150.0, -150.0))
    End Sub

    <Fact>
    Public Sub InterslicePointsChainedFromTheRightStartAtTheLastSlicesRightPoint()
        ' Downhill on the left (DR_Side 1) the interslice points are chained from the last slice's
        ' right face. A level slice 1 wide and 10 high with 100 on both faces and no shear or moment
        ' balances them at one height: the right one at 3 puts the left one at 3.
        Dim slices = {New MOD_SlopeStabl.SlopeSlice(0) With {.Xs1 = 0, .Xs2 = 1, .ZT1 = 10, .ZT2 = 10, .EiL = 100, .EiR = 100, .ZeiR = 3}}
        Dim sf As New MOD_SlopeStabl.SlidingSurface
        sf.GenerateIntersliceLocations(slices, 1)
        Assert.Equal(3.0, slices(0).ZeiL, 9)
    End Sub
End Class
