' Constructor and page buttons of the pile wizard. It shows itself modally; on the last page "Next"
' builds the current design section from the inputs (SetWizardDesignSection) and reports GetVals and
' PerformCalcs (the "Analyze all scenarios" box) to the caller.
Partial Public Class FRM_HelicalWizard
    ''' <summary>OptUseStartUpPileType preselects the pile family and method saved at start-up
    ''' (MyStartUpPileSettings.StartupPileType: -1 helical, else 1-based DRILLED, DRIVEN, CAISSON,
    ''' MICROPILE, CFA, drilled-in-displacement as in FRM_StartPileType).</summary>
    Public Sub New(ByVal OptUseStartUpPileType As Boolean)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        MyInfo = GeneralInfo()
        UpdateProjectInfo(MyInfo)
        MOD_Helical.Helical_Anchor.Copy(Project3D.HelicalAnchors, Htemp)
        If Htemp Is Nothing OrElse Htemp.Length = 0 Then Htemp = {New MOD_Helical.Helical_Anchor}
        For Each H As MOD_Helical.Helical_Anchor In Htemp
            CBX_PILE_SECTION.Items.Add(H.Name)
        Next
        CBX_PILE_SECTION.SelectedIndex = 0
        TempNonHelicalSections = New List(Of Object)
        MyPile1 = New MOD_PileClass.Pile
        BM = New MOD_SteelBeams.SteelBeam
        MyBMP = New Bitmap(Math.Max(PBX.Width, 1), Math.Max(PBX.Height, 1))
        ' Boring 0 is not listed: row n is boring n + 1 (SetWizardDesignSection adds the 1 back).
        For BI As Integer = 1 To Project3D.Borings.Count - 1
            CBX_Borings.Items.Add(BI & ": " & Project3D.Borings(BI).Name)
        Next
        If CBX_Borings.Items.Count > 0 Then CBX_Borings.SelectedIndex = 0
        Update_TorqueProfileListElegant(CBX_TorqueProfile, TorqueInstallationProfiles)
        CBX_TorqueProfile.SelectedIndex = 0
        Update_CPTListElegant(CBX_CPTs, Project3D.CPTlogs)
        FRM_Main.Update_SPTListElegant(CBX_SPTS, Project3D.SPT_Records)
        FRM_Main.Update_DCPListElegant(CBX_DCP, Project3D.DCP_Records)
        CBX_PileSTRmethod.Items.Add("Default settings")
        For Each C As PileResistanceSTR In PileSTRCodes
            CBX_PileSTRmethod.Items.Add(C.Decribe)
        Next
        UpdateNH_Labels(MyInfo)
        UpdateNHtypeInitialProp()
        ' A helical pile unless the start-up type says otherwise (its handler sets the method lists);
        ' the other lists start at their first entry: a new stage's code 0, no record, default code.
        RB_Type_HelicalPile.Checked = True
        For Each L As Object In New Object() {CBX_SPTS, CBX_DCP, CBX_CPTs, CBX_PileSTRmethod, CBX_CORMETHOD, CBX_CPT_SideMethod, CBX_CPT_TipMethod, CBX_CODE, CBX_RiskBased, CBX_TXCONE}
            If L.SelectedIndex < 0 AndAlso L.Items.Count > 0 Then L.SelectedIndex = 0
        Next
        If OptUseStartUpPileType AndAlso MyStartUpPileSettings IsNot Nothing Then
            Dim T As Integer = MyStartUpPileSettings.StartupPileType
            RB_Type_HelicalPile.Checked = (T = -1) : RB_TYPE_COMMON.Checked = (T <> -1)
            Select Case T
                Case 2 : RB_PT_DRIVEN_H.Checked = True
                Case 3 : RB_PT_CAISSON_RC.Checked = True
                Case 4 : RB_PT_MICROPILE.Checked = True
                Case 1, 5, 6
                    RB_PT_DRILL_RC.Checked = True
                    CHK_IsCFA.Checked = (T = 5) : CHK_IsDrilledInDisp.Checked = (T = 6)
            End Select
        End If
        TAB_WIZ.SelectedIndex = 0
        ShowDialog()
    End Sub

    ''' <summary>Next page; on the last page the design section is built and the wizard closes.
    ''' Bad input (e.g. a non-numeric load) is reported and the wizard stays open.</summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        If TAB_WIZ.SelectedIndex < TAB_WIZ.TabPages.Count - 1 Then TAB_WIZ.SelectedIndex += 1 : Return
        Try
            SetWizardDesignSection(DesignSections(nDesignSection))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, MyProgName) : Return
        End Try
        GetVals = True
        PerformCalcs = CHK_Calculate.Checked
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        If TAB_WIZ.SelectedIndex > 0 Then TAB_WIZ.SelectedIndex -= 1
    End Sub
End Class
