Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress
Imports DevExpress.LookAndFeel
Imports DevExpress.UserSkins
Imports DevExpress.Skins

Partial Public Class FRM_HelicalAnalysisSettings
    Inherits System.Windows.Forms.Form

    Public Sub New(ByRef H As Object, ByRef nDES As Integer, ByRef iST As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Htemp is a fresh instance and a separate object from H.
        Htemp = New Helical_Analysis_Settings(MOD_3D_Project.GeneralInfo())

        'fix 7/26/2024 that was setting temp to H if htemp was passed to this routine
        'if htemp was forgotten and h was used where h is later copied to htemp the errors are properly trapped
        Dim X = H
        X.CopyTo(Htemp, MOD_3D_Project.GeneralInfo())
        UpdateMyUnits(MOD_3D_Project.GeneralInfo())


        UpdateForm(H)
        Update_PileAcceptanceCriteria(LST_Sections, PileSettlementCriteria)

        If Enable2019 = False Then
            ' Items are removed from the highest index down, so each removal leaves the lower
            ' indices still to be removed in place. Removing in ascending order would shift later
            ' items and take out the wrong entries.
            Me.CBX_BearingCapEquation.Items.RemoveAt(6)
            Me.CBX_BearingCapEquation.Items.RemoveAt(5)
            Me.CBX_BearingCapEquation.Items.RemoveAt(4)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(11)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(10)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(9)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(8)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(7)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(6)
            Me.CBX_Adhesion_Mode.Items.RemoveAt(5)
        End If

        ' The constructor shows the dialog modally and blocks here. Values are stored only after
        ' it closes with GetValues set to True.
        Me.ShowDialog()
        If Me.GetValues = True Then
            ' A negative nDES skips the single-section store. Apply-to-all can still run.
            If nDES >= 0 Then
                ' The stage index iST is applied to the parent section that nDES resolves to, so
                ' it must be valid for that parent's Stages.
                nSectionCur = GetMyDSparent(DesignSections, nDES)
                GetFormValues(DesignSections(nSectionCur), DesignSections(nSectionCur).Stages(iST).HelicalSettings)
                ExamineAllLinks(nSectionCur, DesignSections)
            End If
            ' This runs after and independently of the single-section store, so a confirmed
            ' section is written twice when both apply. Here the target is Htemp rather than the
            ' stage's own HelicalSettings.
            If Me.CHK_ApplyToAll.Checked = True Then
                ResetCalculatedDesignSection(DesignSections)
                ' GetUpperBound is inclusive, so every element of DesignSections is visited.
                For i = 0 To DesignSections.GetUpperBound(0)
                    GetFormValues(DesignSections(i), Htemp)
                Next
            End If
        End If
    End Sub

End Class
