' Tests of the Analysis and Torque tabs of the main window and of its 3D view, through the program's
' own handlers: one test per job (bearing method, cone uplift, Texas cone, mesh options and FE
' method, torque method, torque table, torque profile for all sections, 3D view), then the rules and
' error paths these rest on.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class AnalysisTests

    ' The section's pile as a helical pile (anchor section 0) whose plate lies lfix below the head.
    Private Shared Sub MakeHelical(lfix As Double)
        With Project3D.DesignSections(0).PileSupports(0).MyPile
            .GeneralType = Helical_Pile.GeneralType_HELICAL
            .Index = 0
            .Lfix = lfix
            .Lfree = 0
        End With
    End Sub

    <Fact>
    Public Sub BearingMethodComboGivesItsCapacity()
        ' The plate of a helical pile 5.5 below the ground bears by Vesic, then by Meyerhof/Hansen.
        Dim frm = HelixPileTests.MainWindow()
        MakeHelical(6)
        Dim vesic = HelixPileTests.Calculate(frm).PultGEO(0)
        HelixPileTests.Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 1 ' Meyerhof/Hansen
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.BearingEq_MeyerhoffHansen, HelixPileTests.Settings.BearingCapEquation)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        Dim meyerhof = HelixPileTests.Calculate(frm).PultGEO(0)
        Assert.True(vesic > 0 AndAlso meyerhof > 0)
        Assert.NotEqual(vesic, meyerhof)
    End Sub

    <Fact>
    Public Sub CptBearingMethodBearsByThePickedLog()
        ' A strong and a weak CPT log (depths below the ground) entered in the CPT editor: with the
        ' CPT method the plate 5.5 below the ground bears by the log picked for the section.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.CPTlogs.Clear()
        MakeHelical(6)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CPT")),
            Sub(f)
                Dim g = CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView)
                For Each qc In {"300", "30"}
                    HelixPileTests.Press(f, "BTN_New")
                    For Each d In {"5", "10", "20"}
                        g.Rows.Add(d, qc, "1", "0")
                    Next
                Next
                HelixPileTests.Press(f, "OK")
            End Sub)
        HelixPileTests.Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 3 ' CPT
        HelixPileTests.Ctl(frm, "CBX_CPTs").SelectedIndex = 1
        Dim strong = HelixPileTests.Calculate(frm).PultGEO(0)
        HelixPileTests.Ctl(frm, "CBX_CPTs").SelectedIndex = 2
        Assert.True(strong > HelixPileTests.Calculate(frm).PultGEO(0))
    End Sub

    <Fact>
    Public Sub ShaftCombosAndSingleFactorWriteTheStage()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.Ctl(frm, "CBX_BearingFormula").SelectedIndex = 3
        HelixPileTests.Ctl(frm, "CBX_LimitShaftResistance").SelectedIndex = 1
        HelixPileTests.Ctl(frm, "CBX_Creductions").SelectedIndex = 1 ' single factor
        Dim box = HelixPileTests.Ctl(frm, "TXT_Cdens")
        box.Text = "0.6"
        HelixPileTests.Raise(box, "KeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.BearingCAPFORM_FHWA_GEC8_CFA, HelixPileTests.Settings.BearingCapacityFormulation)
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.LimitShaftResistanceMode_AASHTO_2010, HelixPileTests.Settings.LimitShaftResistanceMode)
        Assert.Equal(MOD_Tiebacks.Tieback.Adhesion_Mode_SingleFactor, HelixPileTests.Settings.MyTB.Adhesion_Mode)
        Assert.Equal(0.6, HelixPileTests.Settings.MyTB.Cmult)
    End Sub

    <Fact>
    Public Sub SingleFactorTextThatIsNoNumberKeepsTheFactorAndTheResults()
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        Dim box = HelixPileTests.Ctl(frm, "TXT_Cdens")
        box.Text = "abc"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal("1", box.Text)
        Assert.Equal(1.0, HelixPileTests.Settings.MyTB.Cmult)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub ValuesTheProgramShowsAreNotWrittenBack()
        ' While the program fills the ribbon (MyTabsAreUpdatingNow) a combo's change is no user's choice.
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        frm.MyTabsAreUpdatingNow = True
        HelixPileTests.Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 4
        HelixPileTests.Ctl(frm, "CBX_Creductions").SelectedIndex = 2
        frm.MyTabsAreUpdatingNow = False
        Assert.Equal(0, HelixPileTests.Settings.BearingCapEquation)
        Assert.Equal(0, HelixPileTests.Settings.MyTB.Adhesion_Mode)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    ' Cone Uplift Resistance Options: method (0 ignore, 1 PHI/2 cone), cone limit (0 none, 1 times
    ' the plate diameter), then OK or Cancel.
    Private Shared Sub ConeDialog(frm As FRM_Main, method As Integer, limit As Integer, times As String, button As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_ConeUplift")),
                                   Sub(f)
                                       Dim d = CType(f, FRM_UpliftConeMethods)
                                       d.CBX_METHOD.SelectedIndex = method
                                       d.CBX_LIMIT.SelectedIndex = limit
                                       d.TXT_LIM.Text = times
                                       HelixPileTests.Press(f, button)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub UpliftConeLimitsThePlateUplift()
        ' A plate 5.5 below the ground: with the cone ignored its uplift comes from the plate method;
        ' a cone no wider than the plate weighs less, and the uplift falls to it.
        Dim frm = HelixPileTests.MainWindow()
        MakeHelical(6)
        ConeDialog(frm, 0, 0, "1", "OK")
        Assert.Equal(-1, HelixPileTests.Settings.UpliftConeMethod)
        Dim before = HelixPileTests.Calculate(frm)
        Dim plate = before.MyPlates(0).CAPGEOULT_TENS(0)
        Dim pile = before.PultGEOtension(0)
        ConeDialog(frm, 1, 1, "1", "OK")
        Assert.Equal(0, HelixPileTests.Settings.UpliftConeMethod)
        Assert.Equal(1, HelixPileTests.Settings.UpliftDiameterMethod)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        Dim res = HelixPileTests.Calculate(frm)
        Assert.True(res.MyPlates(0).CAPGEOULT_TENS(0) > 0 AndAlso res.MyPlates(0).CAPGEOULT_TENS(0) < plate / 2)
        Assert.True(res.PultGEOtension(0) < pile)
    End Sub

    <Fact>
    Public Sub UpliftConeCancelKeepsSettingsAndResults()
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        ConeDialog(frm, 0, 1, "2", "Cancel")
        Assert.Equal(0, HelixPileTests.Settings.UpliftConeMethod)
        Assert.Equal(0, HelixPileTests.Settings.UpliftDiameterMethod)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub TexasConeTogglesSetTheMethodAndOptions()
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_TXDOT_SALMAN"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.TexasConeMethod_Salman_2021, HelixPileTests.Settings.TXdotMethod)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_TXDOT_SALMAN_2024"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.TexasConeMethod_Salman_2024, HelixPileTests.Settings.TXdotMethod)
        Assert.False(HelixPileTests.Ctl(frm, "TOG_TXDOT_SALMAN").Pressed)
        For Each name In {"TOG_useTexasConeFriction", "TOG_SalmanForceHardShale", "TOG_SalmanUseRockQU", "TOG_Salman24_NoTCPlimit"}
            HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, name))
        Next
        Assert.True(HelixPileTests.Settings.UseTexasDOTcone And HelixPileTests.Settings.ForceHardShale And HelixPileTests.Settings.SalmanUseRockQU And HelixPileTests.Settings.SalmanDontLimitTCPto2INCH)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_SalmanUseRockQU")) ' a second click takes the option off
        Assert.False(HelixPileTests.Settings.SalmanUseRockQU)
    End Sub

    ' Mesh Options: the user's pile mesh (p-y segments) on or off, then OK or Cancel.
    Private Shared Sub MeshDialog(frm As FRM_Main, segments As String, button As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_MeshOptions")),
                                   Sub(f)
                                       Dim d = CType(f, FRM_meshoptions)
                                       d.CHKB_UserMesh.Checked = True
                                       d.TXT_NpilePY.Text = segments
                                       HelixPileTests.Press(f, button)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub MeshOptionsSetThePileSegments()
        Dim frm = HelixPileTests.MainWindow()
        MeshDialog(frm, "20", "OK")
        Assert.True(Project3D.DesignSections(0).userMesh)
        Assert.Equal(20, Project3D.DesignSections(0).meshNpilePY)
        Assert.Equal(21, HelixPileTests.Calculate(frm).StressPoints(0).X.Length)
    End Sub

    <Fact>
    Public Sub MeshOptionsCancelKeepsTheMeshAndResults()
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        MeshDialog(frm, "20", "Cancel")
        Assert.False(Project3D.DesignSections(0).userMesh)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub AnalysisMethodTogglesSetTheModelType()
        Dim frm = HelixPileTests.MainWindow()
        frm.PerformAllCalcs(True)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_ANALYSIS_3D_FEM"))
        Assert.Equal(MOD_DesignSection.DesignSection.ModelType_FEM, Project3D.DesignSections(0).ModelType)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_ANALYSIS_WINKLER"))
        Assert.Equal(MOD_DesignSection.DesignSection.ModelType_PY, Project3D.DesignSections(0).ModelType)
    End Sub

    <Fact>
    Public Sub TorqueMethodTogglesGiveTheirTorque()
        Dim frm = HelixPileTests.MainWindow()
        MakeHelical(6)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_TorqueCalculate"))
        Dim kt = HelixPileTests.Calculate(frm).TtorqueCalc
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_TORQUE_METHOD_ADVANCED"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.TorqueMethod_Advanced, HelixPileTests.Settings.TorqueMethod)
        Dim advanced = HelixPileTests.Calculate(frm).TtorqueCalc
        Assert.True(kt.Max() > 0 AndAlso advanced.Max() > 0)
        Assert.NotEqual(kt.Max(), advanced.Max())
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_TORQUE_KT_USEMAXCAP"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.TorqueMethodKt_CapacityMode_MAX, HelixPileTests.Settings.TorqueMethodKt_CapacityMode)
    End Sub

    <Fact>
    Public Sub TorqueTableAndStressPointsOpenAfterACalculation()
        Dim frm = HelixPileTests.MainWindow()
        MakeHelical(6)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_TorqueCalculate"))
        frm.PerformAllCalcs(True)
        Dim rows As New List(Of Integer)
        Dim answer = Sub(f As Form)
                         Dim dgv = If(TypeOf f Is FRM_TorqueTable, CType(f, FRM_TorqueTable).DGV, CType(f, FRM_HelicalTableResults).DGV)
                         rows.Add(dgv.Rows.Count)
                         f.Hide()
                     End Sub
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_TorqueTables")), answer)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_StressPoints")), answer)
        Assert.Equal(2, rows.Count)
        Assert.True(rows(0) > 0 AndAlso rows(1) > 0)
    End Sub

    <Fact>
    Public Sub TorqueProfileIsSetToAllSections()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "buttonAddBlankDS"))
        Assert.Equal(1, Project3D.DesignSections.GetUpperBound(0))
        frm.PerformAllCalcs(True)
        ModMain.nDesignSection = 0
        Project3D.DesignSections(0).TorqueFactorProfile = 1
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_TORQUE_SET_TO_ALL"))
        Assert.Equal(1, Project3D.DesignSections(1).TorqueFactorProfile)
        Assert.False(Project3D.DesignSections(1).IsCalculated)
        ' "Torque Factor Profile" opens the profiles' editor.
        Dim opened As Form = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "Button4")),
                                   Sub(f)
                                       opened = f
                                       HelixPileTests.Press(f, "Cancel")
                                   End Sub)
        Assert.IsType(Of FRM_TorqueProfiles)(opened)
    End Sub

    <Fact>
    Public Sub TorqueProfilePickedForTheOnlySectionResetsItsResults()
        Dim frm = HelixPileTests.MainWindow()
        Dim cbx = HelixPileTests.Ctl(frm, "CBX_TorqueProfile")
        ' The profiles' list, as FRM_Main.New fills it ("Not assigned", then each profile).
        GetType(FRM_Main).GetMethod("Update_TorqueProfileListElegant", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {cbx, MOD_Helical.TorqueInstallationProfiles})
        Project3D.DesignSections(0).TorqueFactorProfile = 0
        frm.PerformAllCalcs(True)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
        cbx.SelectedIndex = 2 ' the second profile
        Assert.Equal(1, Project3D.DesignSections(0).TorqueFactorProfile)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub ThreeDViewOfAnUncalculatedCapOpensWithTheDeformedMeshOn()
        ' View > Deformed mesh on, then the pile cap's 3D button: a cap whose section is not yet
        ' calculated has no cap mesh results, and its 3D view opens all the same.
        Dim frm = HelixPileTests.MainWindow()
        frm.CopyGraphics3DfontAndCreateDir()
        MakeHelical(10)
        Dim ds = Project3D.DesignSections(0)
        Dim cap = ds.PileCapWizard(0, 5, 20, 20, 0, 2, 2, 0, 3, 0, 0, True, 40, 0, 0, 0, False)
        ds.Footings.Clear() : ds.Footings.Add(cap) : ds.DaldaDexanalysisMode = 1
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_DeformedMesh"))
        Try
            Assert.True(ModMain.SlabDeformedMeshIsVisible)
            HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PileCap3D"))
        Finally
            HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_DeformedMesh"))
        End Try
        Dim tab = frm.TabControlDesignSection.TabPages.Cast(Of TabPage).Single(Function(t) t.Text = "3D view")
        Assert.IsType(Of FRM_3DVIEW)(tab.Controls(0))
    End Sub

    <Fact>
    Public Sub ThreeDViewOpensWithTheRendererNotice()
        ' The start copies the 3D font and colour bar to the working folder, which the view reads.
        Dim frm = HelixPileTests.MainWindow()
        frm.CopyGraphics3DfontAndCreateDir()
        Assert.True(File.Exists(Path.Combine(ModMain.graphics3dDIR.Replace("\"c, "/"c), "3dgraphics", "colorbar2.png")))
        MakeHelical(10) ' the helical pile's shaft and plate (pipe sections) are built for the view
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PileCap3D"))
        Dim tab = frm.TabControlDesignSection.TabPages.Cast(Of TabPage).Single(Function(t) t.Text = "3D view")
        Assert.IsType(Of FRM_3DVIEW)(tab.Controls(0))
        Assert.Same(tab, frm.TabControlDesignSection.SelectedTab)
    End Sub

    <Fact>
    Public Sub SladenAdhesionFollowsTheStrengthRatio()
        ' The analysis settings' adhesion by Sladen (1992): c/sv 0.5 gives 0.4 x 0.5^-0.45 = 0.546.
        HelixPileTests.NewProject()
        Dim tb = HelixPileTests.Settings.MyTB
        tb.Adhesion_Mode = MOD_Tiebacks.Tieback.Adhesion_Mode_Sladen_1992
        Dim c As Double = 1, sv As Double = 2, lbyd As Double = 30, method As Integer = 0
        Assert.Equal(0.546, MOD_Tiebacks.Tieback.TB_AdhesionTB(tb, c, sv, lbyd, method), 3)
    End Sub

    <Fact>
    Public Sub ONeillReeseAdhesionUsesAtmosphericPressureInKsf()
        ' O'Neill-Reese (1987) in US units: c = 4.18 ksf is twice pa (100 kPa = 2.09 ksf), which gives 0.5.
        HelixPileTests.NewProject()
        Assert.Equal(1, GeneralInfo().UnitSystem)
        Dim tb = HelixPileTests.Settings.MyTB
        tb.Adhesion_Mode = MOD_Tiebacks.Tieback.Adhesion_Mode_Oneil_Reise_Drilled_1987
        Dim c As Double = 4.18, sv As Double = 2, lbyd As Double = 30, method As Integer = 0
        Assert.Equal(0.5, MOD_Tiebacks.Tieback.TB_AdhesionTB(tb, c, sv, lbyd, method), 2)
    End Sub

    <Fact>
    Public Sub Salman2024TipInRockUsesTheSoilQuWhenAsked()
        ' Texas cone 2024 tip in sandstone with "use rock qu" and the 2-inch TCP limit on (the
        ' defaults): the qu correlation gives 2.5 qu = 2.5 x 200 = 500 ksf.
        HelixPileTests.NewProject()
        Dim rock As New MODsoils.Soil(False)
        rock.SoilType = MODsoils.SOIL_TYPE_ROCK : rock.RockExactType = MOD_ImportDingo.SoilProperties.enumRockType.sandstone
        rock.RockQu = 200 : rock.RQD = 80 : rock.REC = 90 : rock.MC = 5 : rock.gd = 0.14
        Dim n As Double = 150, conv As Double = 1, rqd As Double = 80, rec As Double = 90
        Dim q = MOD_TexasDotPiles.TXDOTpileCap.PointBearingSalman2024(rock, n, conv, New MOD_XmlResults.MyXML_Result, rqd, rec, True, GeneralInfo(), False)
        Assert.Equal(500, q, 3)
    End Sub

    <Fact>
    Public Sub AashtoSteelPileAdhesionKeepsItsRatioAboveTheSteelCurves()
        ' AASHTO driven piles, smooth steel, L/D 10, US units: the steel curves end at 3.1 ksf with
        ' 0.805 ksf (ratio 0.260); at c = 3.45 ksf the adhesion grows with c, so the ratio stays 0.260.
        HelixPileTests.NewProject()
        Assert.Equal(1, GeneralInfo().UnitSystem)
        Dim tb = HelixPileTests.Settings.MyTB
        tb.Adhesion_Mode = MOD_Tiebacks.Tieback.Adhesion_Mode_AASHTO_DrivenPiles
        Dim c As Double = 3.45, mat As Integer = MatType.Steel, lbyd As Double = 10, depth As Double = 10
        Dim sv As Double = 1, method As Integer = 0, igm As Boolean
        Assert.Equal(0.26, MOD_Tiebacks.Tieback.TB_AdhesionTB(tb, c, mat, lbyd, New MODsoils.Soil(False), depth, sv, method, igm), 3)
    End Sub

    <Fact>
    Public Sub WallMomentAboutTheSupportTakesEachSegmentOverItsOwnLength()
        ' A pressure of 10 on the 2 of wall above a support at EL 8 (nodes at EL 10, 9.5 and 8)
        ' turns about the support with 10 x 2 x 1 = 20, whatever the node spacing.
        Dim w As New WallResults
        w.RES.EL = {10.0, 9.5, 8.0}
        w.WI = New Double(2, 0) {} : w.WJ = New Double(2, 0) {} : w.QL = New Double(2, 0) {}
        For i = 0 To 2
            w.WI(i, 0) = 10 : w.WJ(i, 0) = 10
        Next
        Assert.Equal(20, MOD_DeepCalculator.Mtop_about_i_WallResults(2, 0, w, 0, -1, New WallInstance, 0), 6)
    End Sub

    <Fact>
    Public Sub FixedEndMomentCorrectionLeavesTheWallAboveTheSpan()
        ' The span from node 1 (EL 9) to node 3 (EL 7) takes its bottom end moment 6 along a
        ' straight line: 0 at the top, 3 in the middle, 6 at the bottom. Node 0 above keeps 0.
        Dim w As New WallResults
        w.RES.EL = {10.0, 9.0, 8.0, 7.0}
        Dim m(3) As Double
        MOD_DeepCalculator.Recorrect_Fixed_FEM_M(m, w, 1, 3, 0.0, 6.0)
        Assert.Equal({0.0, 0.0, 3.0, 6.0}, m)
    End Sub

    <Fact>
    Public Sub UnbracedLengthBetweenWholeElevationsIsTakenAtTheExactElevation()
        ' Wall top 10, supports at 8 and 4, excavation at 1: a point at 3.6 lies in the span from 4
        ' to the excavation, 3 long (not the span 8 to 4 of 3.6 taken as 4), and its elevation
        ' stays 3.6.
        Dim w As New WallResults
        w.RES.Top = 10 : w.RES.EL = {10.0, 3.6, 1.0} : w.RES.iExc = {2}
        Dim sp As New List(Of MOD_Supports.Support)
        For Each z In {8.0, 4.0}
            sp.Add(New MOD_Supports.Support With {.Z = z, .IsActive = {True}})
        Next
        Assert.Equal(3.0, MOD_Walls.Lu_Wall_At_I_wSupports(0, w, sp, Nothing, w.RES.EL(1), 0.0, 0, True), 6)
        Assert.Equal(3.6, w.RES.EL(1))
    End Sub

    <Fact>
    Public Sub HoopBucklingOfACircularWallUsesTheWallsModulus()
        ' A tremie concrete wall 0.5 thick (I = 0.0104167) of concrete E 3600 ksi (518400 ksf) on a
        ' circle of radius 20 with a compressive hoop force of 10: the buckling load 95 E I / r^2 =
        ' 1282.5 gives a safety factor of 128.25 (not 0 from a modulus never set).
        HelixPileTests.NewProject()
        Dim wall As New MOD_Walls.Wall With {.WallType = 7, .W = 0.5, .Econc = 3600}
        Dim st As New MOD_StageClass.Stage
        st.SurfaceL = {New MODgraphs.Dpoint With {.X = 0}} : st.SurfaceR = {New MODgraphs.Dpoint With {.X = 20}}
        Dim w As New WallResults
        w.RedimWallResults(0, 0)
        MOD_Walls.Calculate_MinFShoop(wall, Nothing, 0, st, 10, -10, 10, w, New WallInstance With {.X = 20}, Project3D)
        Assert.True(st.HasFS_Buckling_Hoop)
        Assert.Equal(128.25, st.FS_BucklingHoop, 3)
    End Sub

    <Fact>
    Public Sub AnchorStartingOnAWalerKeepsItsStartAndEndNodes()
        ' An anchor from the start (node 0) of a waler running from node 0 to node 1, ending at node 5.
        Dim p3 As New Project3D_Deep
        Dim wp As New MOD_WallPerimeters.WallPerimeter(False, p3)
        wp.SEGS.Add(New MOD_WallPerimeters.WallSegment(""))
        p3.WallPerimeters.Add(wp)
        Dim wale As New MOD_Wales3D.WaleSegment(False, p3) With {.SP_Index = -1}
        wale.StartPT.N1 = 0 : wale.EndPT.N1 = 1
        p3.WaleSegments.Add(wale)
        Dim nn As New List(Of MOD_NodeClass.NODE) From {New MOD_NodeClass.NODE With {.X = 0}, New MOD_NodeClass.NODE With {.X = 10}}
        Dim a As New MOD_Anchors3D.Anchor3D With {.ConnectedAtStartType = MOD_Anchors3D.Anchor3D.ConnectionType_Wale, .N1 = 0, .N2 = 5}
        a.SetStartNode(nn, p3.WaleSegments, p3.WallPerimeters, Nothing, 0, p3)
        Assert.Equal((0, 5), (a.N1, a.N2))
    End Sub

    <Fact>
    Public Sub PinJointSolvesLeaveTheWalerPinJointsAsEntered()
        ' A steel waler with a pin joint at 3, solved with extensions whose offset is 2: each solve
        ' shifts its own joint list by 2, and the waler keeps 3 for the next stage. The bare waler
        ' has no supports, so each solve stops after that step.
        HelixPileTests.NewProject()
        Dim p3 As New Project3D_Deep
        p3.HydraulicWalers.Add(New MOD_HydraulicWales.HydraulicWale(0, False) With {.JointCapMout_ALL = 1})
        Dim wale As New MOD_Wales3D.WaleSegment(False, p3) With {.WL_Index = 0}
        wale.MC_L.Add(3)
        For Each name In {"FEM_SolutionWithPinJoints", "FEM_SolutionWithPinJointsNewTest"}
            Try
                GetType(MOD_Wales3D.WaleSegment).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wale,
                    New Object() {0, False, New MOD_XmlResults.MyXML_Result, 0, p3.NODES, p3.NODES_VAR, p3.WallPerimeters, p3, True, -1, -1, 2.0, 0, 0})
            Catch ex As TargetInvocationException
            End Try
            Assert.Equal({3.0}, wale.MC_L)
        Next
    End Sub

    <Fact>
    Public Sub HydraulicWalerAxialStiffnessComesFromTheWalerSection()
        ' A hydraulic waler (section type 1) of area 10 and E 200 in a project with no hydraulic
        ' strut: EA = 10 x 200 x ConvFY.
        HelixPileTests.NewProject()
        Dim p3 As New Project3D_Deep
        Dim hw As New MOD_HydraulicWales.HydraulicWale(0, False)
        hw.MainSection.A = 10 : hw.MainSection.E = 200
        p3.HydraulicWalers.Add(hw)
        Dim wale As New MOD_Wales3D.WaleSegment(False, p3) With {.WalerSectionType = 1, .WL_Index = 0}
        Assert.Equal(2000 * GeneralInfo().ConvFY, wale.Return_EA(GeneralInfo(), p3), 6)
    End Sub

    <Fact>
    Public Sub WalerTextRecordReadsBackItsBracingLineEnds()
        ' A waler on a bracing line from x 1 to x 4, written as text and read back at version 20.06.
        Dim p3 As New Project3D_Deep
        Dim wale As New MOD_Wales3D.WaleSegment(False, 0, p3) With {.ConnectToBracingLine = True, .ConnectedBracingLineTag = "BL1", .Tag = "W1"}
        wale.X_START.X = 1 : wale.X_END.X = 4
        Dim back As New MOD_Wales3D.WaleSegment(False, p3)
        back.FromString(wale.ToString(";", 20.06), 0, ";", 20.06, p3)
        Assert.Equal((1.0, 4.0, "W1"), (back.X_START.X, back.X_END.X, back.Tag))
    End Sub

    <Fact>
    Public Sub WalerStressOfTheEnvelopeAndTheGlobalEnvelopeTakesTheBendingCheckToo()
        ' A waler whose bending check 0.9 governs over its combined 0.5 and shear 0.3: the stress
        ' shown for the stage envelope and for the global envelope is 0.9, as for a single stage.
        Dim w As New MOD_WaleBeams.WaleBeam
        w.StressCheckmax = 0.5 : w.StressCheckMmax = 0.9 : w.StressCheckVmax = 0.3
        w.StressCheckmaxGlobal = 0.5 : w.StressCheckMmaxGlobal = 0.9 : w.StressCheckVmaxGlobal = 0.3
        Assert.Equal(0.9, w.ReturnMaxSTR(0, True, False))
        Assert.Equal(0.9, w.ReturnMaxSTR(0, False, True))
    End Sub

    <Fact>
    Public Sub PeckStiffClayWithTheHalfLimitHoldsHalfThePeakNearTheBase()
        ' Stiff clay (gH / c = 100 / 50 = 2) with m = 0.3 peaks at p = 30 over an excavation of 10.
        ' With the 50% limit on, the pressure at 9.5 (below 0.875 H) holds at 0.5 x 30 = 15.
        HelixPileTests.NewProject()
        Dim s As New MOD_SoilSpringDeepEX.SoilSpring
        s.c = {50.0} : s.Fr = {0.0}
        Dim m As Double = 0.3, limit As Boolean = True, echo As String = "", space As String = ""
        Dim mangle As Double = 1, alpha As Double = 0, xml As Boolean = False, ghTot As Double = 100, soft As Integer = 0
        Assert.Equal(15, MOD_DeepCalculator.Ppeck(s, 0, 100, 9.5, 10, 0, m, limit, echo, space, mangle, alpha, xml, New MOD_XmlResults.MyXML_Result, GeneralInfo(), ghTot, soft), 6)
    End Sub

    <Fact>
    Public Sub ActiveWallFrictionScalesTheLeftJSpringLikeTheRightOne()
        ' Vertical wall, FR 30 deg, active wall friction 20 deg: Ka = 0.2973 x sin 70 = 0.2794, so
        ' Sa and R of 10 (Rankine Ka 1/3) become 8.38 on the J spring of either side.
        Dim w As New WallResults
        w.RedimWallResults(0, 0)
        w.BL(0) = Math.PI / 2 : w.BR(0) = Math.PI / 2
        Dim st As New MOD_StageClass.Stage With {.UseWallFRA = True}
        Dim wi As New WallInstance With {.DFrictionType = 2, .DFR = 20}
        Dim soils As New List(Of MODsoils.Soil) From {New MODsoils.Soil(False)}
        Dim echo As String = ""
        For Each side In {-1, 1}
            Dim sp = If(side < 0, w.SpLJ(0), w.SpRJ(0))
            sp.IsActive(0) = True : sp.Fr(0) = Math.PI / 6 : sp.Sa(0) = 10 : sp.R(0) = 10
            MOD_DeepCalculator.Drive_ReCALC_WallFriction_With_Bwall(0, side, w, st, False, True, echo, "", wi, soils)
            Assert.Equal(8.38, sp.Sa(0), 2)
            Assert.Equal(8.38, sp.R(0), 2)
        Next
    End Sub

    <Fact>
    Public Sub PassiveSlopeMethodGrowsFromItsStartPressureByTheSlopeAboveAndBelowWater()
        ' Right-side excavation at -2, start 1 below it (-3) with 5, slope 10 above water and 4
        ' below, wall nodes every 1 down to -10. At -8: water at -6 gives 5 + 3 x 10 + 2 x 4 = 43,
        ' water at 0 gives 5 + 5 x 4 = 25, and water at -20 gives 5 + 5 x 10 = 55.
        Dim ds As New MOD_DesignSection.DesignSection
        Dim holder As New MOD_StageHolders.StageHolder
        ds.Staging.Add(holder)
        Dim st As New MOD_StageClass.Stage With {.WallBottomActive = -10}
        st.SurfaceR = {New MODgraphs.Dpoint With {.X = 0, .Y = -2}}
        st.RES_PassiveSlopeSettings.DepthToStart = 1 : st.RES_PassiveSlopeSettings.PressureStart = 5
        st.RES_PassiveSlopeSettings.PassiveSlope = 10 : st.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = 4
        holder.S.Add(st)
        For Each water In {(-6.0, 43.0), (0.0, 25.0), (-20.0, 55.0)}
            st.Water.Z = water.Item1
            Dim w As New WallResults
            w.RedimWallResults(0, 10)
            w.RES.EL = Enumerable.Range(0, 11).Select(Function(i) -1.0 * i).ToArray()
            MOD_DeepCalculator.Resist_UserDefinedSlopeMethod(0, 1, w, st, ds, True, New MOD_XmlResults.MyXML_Result)
            Assert.Equal(water.Item2, w.SpRI(8).R(0), 6)
            Assert.Equal(water.Item2, w.SpRJ(8).R(0), 6)
        Next
    End Sub

    <Fact>
    Public Sub EabKaKoApparentPressureRampsToTheTopAndBottomSupports()
        ' Left ground at 0, excavation at -10, supports at -2 and -7, a blended pressure of 10
        ' (F = 100): the trapezoid ramps over 2 and 3, so q = 2 x 100 / (20 - 2 - 3) = 13.33,
        ' 6.67 at -1 and 4.44 at -9.
        Dim ds As New MOD_DesignSection.DesignSection
        For Each z In {-2.0, -7.0}
            ds.Supports.Add(New MOD_Supports.Support With {.Z = z, .IsActive = {True}})
        Next
        Dim st As New MOD_StageClass.Stage
        st.SurfaceL = {New MODgraphs.Dpoint With {.X = -10, .Y = 0}, New MODgraphs.Dpoint With {.X = 0, .Y = 0}}
        st.SurfaceR = {New MODgraphs.Dpoint With {.X = 0, .Y = -10}, New MODgraphs.Dpoint With {.X = 10, .Y = -10}}
        Dim w As New WallResults
        w.RedimWallResults(0, 12)
        w.RES.EL = Enumerable.Range(0, 13).Select(Function(i) -1.0 * i).ToArray()
        w.RES.iExc(0) = 10
        For i = 0 To 10
            w.SpLI(i).R(0) = 10 : w.SpLJ(i).R(0) = 10
        Next
        Dim args As Object() = {w, 0, -1, 0, ds, st, "", True, 0.0, New MOD_XmlResults.MyXML_Result}
        GetType(MOD_GermanEAB.EABmethods).GetMethod("SetApparentBetweenKaKo", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New MOD_GermanEAB.EABmethods, args)
        Assert.Equal(6.667, w.SpLI(1).R(0), 3)
        Assert.Equal(13.333, w.SpLI(5).R(0), 3)
        Assert.Equal(4.444, w.SpLI(9).R(0), 3)
    End Sub

    <Fact>
    Public Sub TrainEmbankmentBehindAWallAddsItsPressureToTheWall()
        ' A train embankment 3 high on level ground left of a wall (base from -18 to -2, crest
        ' 4 wide at -10), elastic load type: its strips press on the wall's retained face below
        ' the ground, as any strip surcharge does.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim g As Double = MOD_SVE.Y_SurfaceGeneral(0, 0.0, ds)
        Dim pt = Function(x As Double) New MODgraphs.Dpoint With {.X = x, .Y = g}
        Dim st As New MOD_StageClass.Stage With {.mElasticLoads = 1}
        st.SurfaceL = {pt(-30), pt(0)}
        st.SurfaceR = {pt(1), pt(30)}
        Dim w As New WallResults
        w.RedimWallResults(0, 10)
        w.RES.EL = Enumerable.Range(0, 11).Select(Function(i) g - i).ToArray()
        Dim wi As New WallInstance With {.X = 0, .Top = g, .L = 10}
        Dim t As New MOD_TrainLoads.TrainTrackLoad With {.HasEmbankment = True, .x = -10, .EL = g + 3, .Embank_TopWidth = 4,
            .Embank_SlopeHtoV = 2, .gammaBallast = 120, .EmbankmentLoadType = MOD_TrainLoads.TrainTrackLoad.EmbankmentLoad_Elastic}
        t.EmbankBasePT = {New MOD_TrainLoads.TrainEmbBase With {.PT = New List(Of MODgraphs.Dpoint) From {pt(-18), pt(-12), pt(-8), pt(-2)}}}
        MOD_TrainLoadCalculator.TrainLoadCalculator.CalculateTrainEmbankmentLoad(t, 0, w, st, 0, ds, MOD_SoilCodes.UserSoilCodes(0), 0, "", -1, False, 1.0, False, False,
            New MOD_XmlResults.MyXML_Result, 0, Project3D.Borings(0), Project3D.Soils, wi, 1.0, Nothing, Project3D)
        Assert.True(w.QpresI(5, 0) > 0)
    End Sub

    ' A stage's three runs with Dmin -10, -20 and -30, its settlements asked for but not calculated.
    Private Shared Function RunsWithoutSettlements() As MOD_StageClass.Stage
        Dim st As New MOD_StageClass.Stage With {.SETTL_Calc = True, .SETTL_Calculated = False}
        ReDim st.STAT(2)
        For i = 0 To 2
            st.STAT(i).Dmin = -10 * (i + 1)
        Next
        Return st
    End Function

    <Fact>
    Public Sub SpringConfidenceLeavesDvmaxWhenSettlementsAreNotCalculated()
        ' Springs, three runs with Dmin -10, -20 and -30 and no settlements calculated: at 90% the
        ' Dmin pass gives -10, which Dvmax must not take; Dvmax stays 0.
        Dim ds As New MOD_DesignSection.DesignSection With {.UseSprings = True}
        Dim st = RunsWithoutSettlements()
        MOD_DeepCalculator.CALC_StageConfidenceLevels(0, st, New WallResults, New List(Of MOD_Supports.Support), 90, ds)
        Assert.Equal(0, st.STAT_ConfidenceParameters.Dvmax)
    End Sub

    <Fact>
    Public Sub FEConfidenceLeavesDvmaxWhenSettlementsAreNotCalculated()
        ' The same three runs by the FE method: Dvmax stays 0, not the Dmin pass's -10.
        Dim ds As New MOD_DesignSection.DesignSection With {.ModelType = MOD_DesignSection.DesignSection.ModelType_FEM}
        Dim st = RunsWithoutSettlements()
        Dim fem = ModMain.Enable_FEM
        ModMain.Enable_FEM = True
        Try
            MOD_DeepCalculator.CALC_StageConfidenceLevels(0, st, New WallResults, New List(Of MOD_Supports.Support), 90, ds)
        Finally
            ModMain.Enable_FEM = fem
        End Try
        Assert.Equal(0, st.STAT_ConfidenceParameters.Dvmax)
    End Sub

    <Fact>
    Public Sub DingoCptRowWithoutConeReadingsIsLeftOutOfTheLog()
        ' Dingo CPT import (ImportCPTrecordsToDaldaDex, as the Excel import runs it): a log read at
        ' 1, 2 and 3 m whose 2 m row has sleeve friction but no qc or qt gives a log of the other two rows.
        HelixPileTests.NewProject()
        Dim d As New MOD_ImportDingo.DingoFile With {.CPTPoints = New List(Of MOD_ImportDingo.CPTDataPointDingo)}
        For Each z In {1.0, 2.0, 3.0}
            d.CPTPoints.Add(New MOD_ImportDingo.CPTDataPointDingo With {.LocationId = "CPT1", .Depth = z, .FsValue = 0.05, .QcValue = If(z = 2.0, Nothing, CType(5.0, Double?))})
        Next
        Call New MOD_ImportDingo.DingoImporter().ImportCPTrecordsToDaldaDex(d, Project3D)
        Dim log = Project3D.CPTlogs.Single()
        Assert.Equal(2, log.Samples.Length)
        Assert.Equal(log.Samples(1).StartDepth, log.Samples(0).EndDepth, 6) ' the 1 m row runs down to the 3 m row
    End Sub

    <Fact>
    Public Sub DingoLoadTestsWithOneTestIdPerPileTakeTheirOwnPileTestType()
        ' Dingo load tests (ImportDingoLoadTests): piles P1 and P2 each have a test T1, a static test
        ' on P1 and a capacity test on P2; each pile's load test takes the type of its own test.
        HelixPileTests.NewProject()
        Dim d As New MOD_ImportDingo.DingoFile
        For Each p In {"P1", "P2"}
            d.PileTests.Add(New MOD_ImportDingo.DingoPileTest With {.PileId = p, .TestId = "T1", .LoadingType = If(p = "P1", "Static", "Capacity")})
            For Each q In {0.0, 1000.0, 2000.0}
                d.StaticLoadTests.Add(New MOD_ImportDingo.DingoStaticLoadTestResult With {.PileId = p, .TestId = "T1", .Load = q, .Settlement = q / 500})
            Next
        Next
        Call New MOD_ImportDingo.DingoImporter().ImportDingoLoadTests(d.StaticLoadTests, d, Project3D)
        Assert.Equal(LoadTypesSelection.StaticLoadTest, Project3D.LoadTestRecords.Single(Function(t) t.PileID = "P1").LoadTestType)
        Assert.Equal(LoadTypesSelection.CapacityStaticLoadTest, Project3D.LoadTestRecords.Single(Function(t) t.PileID = "P2").LoadTestType)
    End Sub

    <Fact>
    Public Sub FhwaSteelPipeWithoutWallThicknessTakesItFromItsArea()
        ' FHWA import of a steel pipe (CreateSteelPipeSection) whose record gives the outer diameter
        ' (323.9 mm) and the cross-section area (9852 mm2) but no wall thickness: the wall is 1.0 cm.
        HelixPileTests.NewProject()
        Dim f As New MOD_ImportFHWAdatabase.FHWAFoundation
        f.SectionProperties("OuterDiameter") = 323.9
        f.SectionProperties("CrossSectionArea") = 9852.0
        Dim sec = GetType(MOD_ImportFHWAdatabase).GetMethod("CreateSteelPipeSection", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {f, 2})
        Assert.Equal(1.0, CType(sec, MOD_ConcreteSections.ConcreteSection).SteelBMS(0).BM.tP, 2)
    End Sub

    <Fact>
    Public Sub DrivenCasedConcreteWithTheCasingIgnoredTakesItsOwnStressFactorNotTheTimberOne()
        ' NYC 2014, a driven 12-inch pile of cast-in-place concrete (fc 4) in a permanent casing that
        ' carries no load: 0.4 fc = 1.6 (timber piles' 0.36 is no factor of concrete).
        HelixPileTests.NewProject()
        Dim pile As New Helical_Pile With {.GeneralType = 0, .PileInstallMethod = MOD_PileStrFactors.PILETYPE_DRIVEN}
        Dim code = MOD_PileStrFactors.PileSTRCodes(MOD_PileStrFactors.PileResistanceSTR.ID_NYC_2014)
        Dim xml As New MOD_XmlResults.MyXML_Result
        Dim fc = code.ReturnDesignFy_Material(MOD_Loading.LoadType_Compression, GeneralInfo(), 4.0, pile, 12.0,
                                              MOD_PileStrFactors.PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING, True, "f", "c", xml)
        Assert.Equal(1.6, fc, 6)
        ' A driven timber pile (fc 1.2) under AASHTO LRFD 6th takes the timber factor, 0.36 x 1.2.
        code = MOD_PileStrFactors.PileSTRCodes(MOD_PileStrFactors.PileResistanceSTR.ID_AASHTO_LRFD_6)
        Assert.Equal(0.432, code.ReturnDesignFy_Material(MOD_Loading.LoadType_Compression, GeneralInfo(), 1.2, pile, 12.0,
                                                         MOD_PileStrFactors.PILETYPE_MAT_TIMBER, False, "f", "c", xml), 6)
    End Sub

    <Fact>
    Public Sub AashtoCorrosionTakesTheBareSteelLossOverTheDesignTime()
        ' AASHTO corrosion (approach 1) of a bare steel pile (protection type 1) over 50 years: the
        ' steel loses 12 a year on each face, 2 x 12 x 50 = 1200 in the rate table's units (halved for
        ' section type 1).
        Dim frm = HelixPileTests.MainWindow()
        Dim SP = Project3D.DesignSections(0).PileSupports(0).MyPile
        Dim RES = HelixPileTests.Calculate(frm)
        HelixPileTests.Settings.CorrosionApproach = 1
        HelixPileTests.Settings.TimeDesign = 50
        SP.ProtectionType = 1
        Dim H = Project3D.HelicalAnchors(SP.Index)
        Dim calc As New MOD_PileSettlementAnalysis.PileAnalysisCalculator
        calc.CalculateCorrosionThickness(0, H, HelixPileTests.Settings, SP, RES)
        Dim expected = 1200 * calc.ConvertFactorThicknessLossToProperUnits(GeneralInfo()) / If(H.SectionType = 1, 2, 1)
        Assert.True(expected > 0)
        Assert.Equal(expected, RES.TlossSteel(0), 9)
    End Sub

    <Fact>
    Public Sub SettlementCurveTakesTheFrictionOfTheOnlyShaftSegment()
        ' A base plate taking 10 per unit of displacement under one shaft segment taking 5 (no
        ' shortening, no free length): at a displacement of 1 the head carries 10 + 5 = 15.
        Dim plates = {New MOD_HelicalPileResults.PYresponse With {.P = {0.0, 10.0, 20.0}, .y = {0.0, 1.0, 2.0}}}
        Dim shaft = {New MOD_HelicalPileResults.PYresponse With {.P = {0.0, 5.0, 10.0}, .y = {0.0, 1.0, 2.0}, .POS = 1}}
        Dim k = {0.0}, kfree As Double = 0, yIn = {0.0, 1.0}
        Dim head As New MOD_HelicalPileResults.PYresponse
        Call New MOD_PileSettlementAnalysis.PileAnalysisCalculator().IterateSettlementsDetailedMethod(head, plates, shaft, k, kfree, yIn)
        Assert.Equal(15, head.P(1), 9)
    End Sub

    <Fact>
    Public Sub RetainingWallRebarSetsGrowToOnePerLine()
        ' A retaining wall with one rebar set (cover 3) asked for sets up to index 2, as the wall
        ' capacity does for three lines (RT_Wall_RedimREB): it gets three sets, each a copy of the first.
        Dim R As New MOD_RT_WALL.RT_Wall
        R.RebarSets.Add(New MOD_ConcreteSections.ReinforcementSet With {.N = 4, .C = 3, .Ast = 2})
        MOD_RT_WALL.RT_Wall_RedimREB(R, 2)
        Assert.Equal(3, R.RebarSets.Count)
        Assert.All(R.RebarSets, Sub(s) Assert.Equal(3.0, s.C))
    End Sub

    <Fact>
    Public Sub WallSectionCopyKeepsEverySlabOfTheSourcePastAnEmptyOne()
        ' A wall with slabs A, an empty entry and C (as a file with fewer slabs than its count
        ' leaves it) copied to a new wall: the source keeps its three slabs and the copy gets C.
        HelixPileTests.NewProject()
        Dim w1 As New MOD_Walls.Wall
        w1.Diaphragm = {New MOD_ConcreteSections.ConcreteSection(0) With {.Name = "A"}, Nothing, New MOD_ConcreteSections.ConcreteSection(0) With {.Name = "C"}}
        w1.Lslabsection = {1.0, 1.0, 1.0}
        Dim w2 As MOD_Walls.Wall = Nothing
        MOD_Walls.CopyWallSection(w1, w2, True)
        Assert.Equal(2, w1.Diaphragm.GetUpperBound(0))
        Assert.Equal("C", w2.Diaphragm(2).Name)
    End Sub

    <Fact>
    Public Sub RightWallFrictionAboveItsLimitRaisesTheWarningForTheRightWall()
        ' A section with a right wall of wall friction 40 (type 2) over warning 18's limit of 30.
        Dim ds As New MOD_DesignSection.DesignSection
        ds.SetNumberOfWalls(1)
        ds.UseRightWall = True
        ds.Staging(1).MyWall.DFrictionType = 2 : ds.Staging(1).MyWall.DFR = 40
        Dim stw = Enumerable.Range(0, 19).Select(Function(i) New MOD_Warnings.Warning With {.Comparison = "1", .ValueRec = "30"}).ToList()
        Dim raised As New List(Of MOD_Warnings.Warning)
        MOD_Warnings.Warnings_WallFriction(ds, raised, stw, 0)
        Assert.Equal(1, raised.Single().WLindex)
    End Sub

    <Fact>
    Public Sub WarningsFollowedWithTheFormFlagOnApplyTheirValueWithoutAForm()
        ' Warnings 0 and 18 followed with the launch-form flag on: 18 puts its wall friction of 25
        ' on the section's wall and is resolved.
        Dim ds As New MOD_DesignSection.DesignSection
        ds.SetNumberOfWalls(0)
        Dim w As MOD_Warnings.Warning = Nothing
        For Each id In {0, 18}
            w = New MOD_Warnings.Warning With {.BaseID = id, .ValueRec = "25"}
            w.FollowAction(w, {ds}, Nothing, Nothing, Nothing, Nothing, True, False, Nothing)
        Next
        Assert.Equal(25.0, ds.Staging(0).MyWall.DFR)
        Assert.True(w.IsResolved)
    End Sub

    <Fact>
    Public Sub StrainSofteningKeepsThePeakAndEndsAtTheResidualLoad()
        ' A shaft curve rising 10 per unit to y = 4, softened (AdjustPYresponseSoftening) with a peak
        ' of 30 at y = 1.5, half lost by y = 3 in two steps: the curve holds (1.5, 30), then decays to
        ' 15 and ends at (4, 15).
        Dim py As New MOD_HelicalPileResults.PYresponse With {.P = {0.0, 10.0, 20.0, 30.0, 40.0}, .y = {0.0, 1.0, 2.0, 3.0, 4.0}}
        Dim args As Object() = {py, 30.0, 0.5, 1.5, 3.0, 1.0, 2}
        GetType(MOD_PileSettlementAnalysis.PileAnalysisCalculator).GetMethod("AdjustPYresponseSoftening", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New MOD_PileSettlementAnalysis.PileAnalysisCalculator, args)
        py = CType(args(0), MOD_HelicalPileResults.PYresponse)
        Assert.Equal(1.5, py.y(2), 9)
        Assert.Equal(30, py.P(2), 9)
        Assert.Equal(30, py.P.Max(), 9)
        Assert.Equal(4, py.y(py.y.GetUpperBound(0)), 9)
        Assert.Equal(15, py.P(py.P.GetUpperBound(0)), 9)
    End Sub

    <Fact>
    Public Sub SoilChangeEndsWhereTheNextChangeOfItsPropertyStarts()
        ' Three changes of one soil property start at stages 1, 3 and 5 of 8, in that order: each
        ' ends the stage before the next one starts, the last one runs to the end.
        Dim L As New List(Of MOD_SoilChanges.SOIL_CHANGE)
        For Each n In {1, 3, 5}
            L.Add(New MOD_SoilChanges.SOIL_CHANGE With {.nACT = n})
        Next
        MOD_SoilChanges.SOIL_CHANGE.Set_SoilChange_nFIN(L, 8)
        Assert.Equal({2, 4, 9}, L.Select(Function(c) c.nFIN).ToArray())
    End Sub

    <Fact>
    Public Sub CsaS6UltimateCombinationSixTakesItsOwnLoadFactors()
        ' ULS 6 sits at index 7 and gets the factors of combination 6: dead load 1.25 and water
        ' 1.3, not the 1.4 and 0 of ULS 1.
        Dim code As New MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Set_Canadian_CSA_S6_19(code, 1)
        Assert.Equal("ULS 6", code.S(7).Name)
        Assert.Equal(1.25, code.S(7).F_LP)
        Assert.Equal(1.3, code.S(7).FS_WA.ValMax)
    End Sub

    <Fact>
    Public Sub PileResistanceFactorListKeepsItsSizeThroughSaveAndLoad()
        ' Three rows written and read back are three rows, with their values.
        Dim f As New MOD_SoilCodes.Pile_ResistaceFactorsAASHTO(2)
        f.Sets(1).TipResist = 0.45
        Dim sb As New System.Text.StringBuilder
        Dim w = System.Xml.XmlWriter.Create(sb)
        f.WriteToXML(w)
        w.Close()
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml(sb.ToString())
        Dim g As New MOD_SoilCodes.Pile_ResistaceFactorsAASHTO
        g.ReadFromXML(doc.DocumentElement)
        Assert.Equal(3, g.Sets.Count)
        Assert.Equal(0.45, g.TipResist(1))
    End Sub
End Class
