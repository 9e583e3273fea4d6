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

    ' A ribbon control of the main window by its name (the designer's fields are private).
    Private Shared Function Ctl(frm As FRM_Main, name As String) As Object
        Return GetType(FRM_Main).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
    End Function

    ' Raises a control's protected event method (OnLostFocus, OnKeyDown...) as the user's action would.
    Private Shared Sub Raise(c As Object, onEvent As String, e As EventArgs)
        c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    ' The main window with the start's working folders, axial analysis only (the lateral run needs
    ' gmsh.exe and OpenSees.exe, Windows programs not here).
    Private Shared Function Window() As FRM_Main
        Dim frm = HelixPileTests.MainWindow()
        MOD_DesignSection.ExamineTemporaryFileDirectory()
        MOD_PileSettlementAnalysis.EnableLateralPileAnalysis = False
        Return frm
    End Function

    ' The section's pile as a helical pile (anchor section 0) whose plate lies lfix below the head.
    Private Shared Sub MakeHelical(lfix As Double)
        With Project3D.DesignSections(0).PileSupports(0).MyPile
            .GeneralType = 1
            .Index = 0
            .Lfix = lfix
            .Lfree = 0
        End With
    End Sub

    Private Shared ReadOnly Property Stage0 As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings
        Get
            Return Project3D.DesignSections(0).Stages(0).HelicalSettings
        End Get
    End Property

    <Fact>
    Public Sub BearingMethodComboGivesItsCapacity()
        ' The plate of a helical pile 5.5 below the ground bears by Vesic, then by Meyerhof/Hansen.
        Dim frm = Window()
        MakeHelical(6)
        frm.PerformAllCalcs(True)
        Dim vesic = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 1 ' Meyerhof/Hansen
        Assert.Equal(1, Stage0.BearingCapEquation)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        frm.PerformAllCalcs(True)
        Dim meyerhof = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Assert.True(vesic > 0 AndAlso meyerhof > 0)
        Assert.NotEqual(vesic, meyerhof)
    End Sub

    <Fact>
    Public Sub ShaftCombosAndSingleFactorWriteTheStage()
        Dim frm = Window()
        Ctl(frm, "CBX_BearingFormula").SelectedIndex = 3
        Ctl(frm, "CBX_LimitShaftResistance").SelectedIndex = 1
        Ctl(frm, "CBX_Creductions").SelectedIndex = 1 ' single factor
        Dim box = Ctl(frm, "TXT_Cdens")
        box.Text = "0.6"
        Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal(3, Stage0.BearingCapacityFormulation)
        Assert.Equal(1, Stage0.LimitShaftResistanceMode)
        Assert.Equal(1, Stage0.MyTB.Adhesion_Mode)
        Assert.Equal(0.6, Stage0.MyTB.Cmult)
    End Sub

    <Fact>
    Public Sub SingleFactorTextThatIsNoNumberKeepsTheFactorAndTheResults()
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        Dim box = Ctl(frm, "TXT_Cdens")
        box.Text = "abc"
        Raise(box, "OnLostFocus", EventArgs.Empty)
        Assert.Equal("1", box.Text)
        Assert.Equal(1.0, Stage0.MyTB.Cmult)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub ValuesTheProgramShowsAreNotWrittenBack()
        ' While the program fills the ribbon (MyTabsAreUpdatingNow) a combo's change is no user's choice.
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        frm.MyTabsAreUpdatingNow = True
        Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 4
        Ctl(frm, "CBX_Creductions").SelectedIndex = 2
        frm.MyTabsAreUpdatingNow = False
        Assert.Equal(0, Stage0.BearingCapEquation)
        Assert.Equal(0, Stage0.MyTB.Adhesion_Mode)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    ' Cone Uplift Resistance Options: method (0 ignore, 1 PHI/2 cone), cone limit (0 none, 1 times
    ' the plate diameter), then OK or Cancel.
    Private Shared Sub ConeDialog(frm As FRM_Main, method As Integer, limit As Integer, times As String, button As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_ConeUplift")),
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
        Dim frm = Window()
        MakeHelical(6)
        ConeDialog(frm, 0, 0, "1", "OK")
        Assert.Equal(-1, Stage0.UpliftConeMethod)
        frm.PerformAllCalcs(True)
        Dim plate = Project3D.DesignSections(0).PileSupports(0).MyRes.MyPlates(0).CAPGEOULT_TENS(0)
        Dim pile = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEOtension(0)
        ConeDialog(frm, 1, 1, "1", "OK")
        Assert.Equal(0, Stage0.UpliftConeMethod)
        Assert.Equal(1, Stage0.UpliftDiameterMethod)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        frm.PerformAllCalcs(True)
        Dim res = Project3D.DesignSections(0).PileSupports(0).MyRes
        Assert.True(res.MyPlates(0).CAPGEOULT_TENS(0) > 0 AndAlso res.MyPlates(0).CAPGEOULT_TENS(0) < plate / 2)
        Assert.True(res.PultGEOtension(0) < pile)
    End Sub

    <Fact>
    Public Sub UpliftConeCancelKeepsSettingsAndResults()
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        ConeDialog(frm, 0, 1, "2", "Cancel")
        Assert.Equal(0, Stage0.UpliftConeMethod)
        Assert.Equal(0, Stage0.UpliftDiameterMethod)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub TexasConeTogglesSetTheMethodAndOptions()
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        HelixPileTests.ClickOn(Ctl(frm, "TOG_TXDOT_SALMAN"))
        Assert.Equal(1, Stage0.TXdotMethod)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(Ctl(frm, "TOG_TXDOT_SALMAN_2024"))
        Assert.Equal(2, Stage0.TXdotMethod)
        Assert.False(Ctl(frm, "TOG_TXDOT_SALMAN").Pressed)
        For Each name In {"TOG_useTexasConeFriction", "TOG_SalmanForceHardShale", "TOG_SalmanUseRockQU", "TOG_Salman24_NoTCPlimit"}
            HelixPileTests.ClickOn(Ctl(frm, name))
        Next
        Assert.True(Stage0.UseTexasDOTcone And Stage0.ForceHardShale And Stage0.SalmanUseRockQU And Stage0.SalmanDontLimitTCPto2INCH)
        HelixPileTests.ClickOn(Ctl(frm, "TOG_SalmanUseRockQU")) ' a second click takes the option off
        Assert.False(Stage0.SalmanUseRockQU)
    End Sub

    ' Mesh Options: the user's pile mesh (p-y segments) on or off, then OK or Cancel.
    Private Shared Sub MeshDialog(frm As FRM_Main, segments As String, button As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_MeshOptions")),
                                   Sub(f)
                                       Dim d = CType(f, FRM_meshoptions)
                                       d.CHKB_UserMesh.Checked = True
                                       d.TXT_NpilePY.Text = segments
                                       HelixPileTests.Press(f, button)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub MeshOptionsSetThePileSegments()
        Dim frm = Window()
        MeshDialog(frm, "20", "OK")
        Assert.True(Project3D.DesignSections(0).userMesh)
        Assert.Equal(20, Project3D.DesignSections(0).meshNpilePY)
        frm.PerformAllCalcs(True)
        Assert.Equal(21, Project3D.DesignSections(0).PileSupports(0).MyRes.StressPoints(0).X.Length)
    End Sub

    <Fact>
    Public Sub MeshOptionsCancelKeepsTheMeshAndResults()
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        MeshDialog(frm, "20", "Cancel")
        Assert.False(Project3D.DesignSections(0).userMesh)
        Assert.True(Project3D.DesignSections(0).IsCalculated)
    End Sub

    <Fact>
    Public Sub AnalysisMethodTogglesSetTheModelType()
        Dim frm = Window()
        frm.PerformAllCalcs(True)
        HelixPileTests.ClickOn(Ctl(frm, "TOG_ANALYSIS_3D_FEM"))
        Assert.Equal(1, Project3D.DesignSections(0).ModelType)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(Ctl(frm, "TOG_ANALYSIS_WINKLER"))
        Assert.Equal(0, Project3D.DesignSections(0).ModelType)
    End Sub

    <Fact>
    Public Sub TorqueMethodTogglesGiveTheirTorque()
        Dim frm = Window()
        MakeHelical(6)
        HelixPileTests.ClickOn(Ctl(frm, "CHK_TorqueCalculate"))
        frm.PerformAllCalcs(True)
        Dim kt = Project3D.DesignSections(0).PileSupports(0).MyRes.TtorqueCalc
        HelixPileTests.ClickOn(Ctl(frm, "TOG_TORQUE_METHOD_ADVANCED"))
        Assert.Equal(1, Stage0.TorqueMethod)
        frm.PerformAllCalcs(True)
        Dim advanced = Project3D.DesignSections(0).PileSupports(0).MyRes.TtorqueCalc
        Assert.True(kt.Max() > 0 AndAlso advanced.Max() > 0)
        Assert.NotEqual(kt.Max(), advanced.Max())
        HelixPileTests.ClickOn(Ctl(frm, "TOG_TORQUE_KT_USEMAXCAP"))
        Assert.Equal(1, Stage0.TorqueMethodKt_CapacityMode)
    End Sub

    <Fact>
    Public Sub TorqueTableAndStressPointsOpenAfterACalculation()
        Dim frm = Window()
        MakeHelical(6)
        HelixPileTests.ClickOn(Ctl(frm, "CHK_TorqueCalculate"))
        frm.PerformAllCalcs(True)
        Dim rows As New List(Of Integer)
        Dim answer = Sub(f As Form)
                         Dim dgv = If(TypeOf f Is FRM_TorqueTable, CType(f, FRM_TorqueTable).DGV, CType(f, FRM_HelicalTableResults).DGV)
                         rows.Add(dgv.Rows.Count)
                         f.Hide()
                     End Sub
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_TorqueTables")), answer)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_StressPoints")), answer)
        Assert.Equal(2, rows.Count)
        Assert.True(rows(0) > 0 AndAlso rows(1) > 0)
    End Sub

    <Fact>
    Public Sub TorqueProfileIsSetToAllSections()
        Dim frm = Window()
        HelixPileTests.ClickOn(Ctl(frm, "buttonAddBlankDS"))
        Assert.Equal(1, Project3D.DesignSections.GetUpperBound(0))
        frm.PerformAllCalcs(True)
        ModMain.nDesignSection = 0
        Project3D.DesignSections(0).TorqueFactorProfile = 1
        HelixPileTests.ClickOn(Ctl(frm, "BTN_TORQUE_SET_TO_ALL"))
        Assert.Equal(1, Project3D.DesignSections(1).TorqueFactorProfile)
        Assert.False(Project3D.DesignSections(1).IsCalculated)
        ' "Torque Factor Profile" opens the profiles' editor.
        Dim opened As Form = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "Button4")),
                                   Sub(f)
                                       opened = f
                                       HelixPileTests.Press(f, "Cancel")
                                   End Sub)
        Assert.IsType(Of FRM_TorqueProfiles)(opened)
    End Sub

    <Fact>
    Public Sub ThreeDViewOpensWithTheRendererNotice()
        ' The start copies the 3D font and colour bar to the working folder, which the view reads.
        Dim frm = Window()
        frm.CopyGraphics3DfontAndCreateDir()
        Assert.True(File.Exists(Path.Combine(ModMain.graphics3dDIR.Replace("\"c, "/"c), "3dgraphics", "colorbar2.png")))
        HelixPileTests.ClickOn(Ctl(frm, "BTN_PileCap3D"))
        Dim tab = frm.TabControlDesignSection.TabPages.Cast(Of TabPage).Single(Function(t) t.Text = "3D view")
        Assert.IsType(Of FRM_3DVIEW)(tab.Controls(0))
        Assert.Same(tab, frm.TabControlDesignSection.SelectedTab)
    End Sub
End Class
