' A dialog that edits the solver settings of the 3D finite element analysis stages. The
' constructor fills three stage pickers, loads one stage's values into the controls and keeps a
' reference to the caller's stage list. On OK, the control values are written back to the stages
' chosen by the radio buttons, along with the model-wide minimum cohesion settings. Cancel closes
' the dialog without writing anything. Change handlers keep panels and text boxes shown or enabled
' to match the current choices.
Imports HelixPile.MOD_3D_Project

Public Class FRM_stageProperties3DfEM
    ''' <summary>
    ''' This is the same list object the caller passed, so writes made on OK change the caller's
    ''' stages directly.
    ''' </summary>
    Public StagePropsref As List(Of FEM3D_Stage_properties)
    Public MyStageIndex As Integer
    Public Sub New(ByRef StageProps As List(Of FEM3D_Stage_properties), ByRef Stg As Integer, ByRef changeToDyna As Boolean)
        InitializeComponent()
        MyStageIndex = Stg
        StagePropsref = StageProps

        ' The pickers must be filled before their selected indexes are set below, or those
        ' assignments would be out of range.
        UpdateStageListComboBox(CBX_ApplyStage)
        UpdateStageListComboBox(CBX_Stage1)
        UpdateStageListComboBox(CBX_Stage2)

        UpdateMyFRM(StageProps(Stg))

        Me.CBX_ApplyStage.SelectedIndex = MyStageIndex
        Me.CBX_Stage1.SelectedIndex = 0
        ' This selects the last item, because the list runs from 0 to MaxNumberOfStages inclusive.
        Me.CBX_Stage2.SelectedIndex = Project3D.MaxNumberOfStages()

        If changeToDyna Then Me.CBX_AnalysisType.SelectedIndex = 2
    End Sub
    Public Sub UpdateStageListComboBox(ByRef CBX As System.Windows.Forms.ComboBox)
        CBX.Items.Clear()
        ' The loop is inclusive, so item index equals stage index: a maximum of 5 gives six items,
        ' "0: Stage" to "5: Stage".
        For i = 0 To Project3D.MaxNumberOfStages()
            Dim txt As String = ""
            If txt = "" Then txt = i & ": Stage"
            CBX.Items.Add(txt)
        Next i
    End Sub
    Private Sub UpdateMyFRM(ByRef ST As FEM3D_Stage_properties)
        Me.CHK_ArcLength.Checked = ST.UseArcLengthControl
        Me.TXT_InitialSubstepIncrement.Text = ST.FE_InitialSubStepIncrement
        Me.TXT_SubstepRelativeTol.Text = ST.FE_SubStepRelativeTolerance

        ' Setting the index raises the change handler, which shows the panel for that analysis
        ' type; setting the substep method below does the same for the iteration boxes.
        Me.CBX_AnalysisType.SelectedIndex = ST.AnalysisType
        Me.TXT_dynaDt.Text = ST.dynaDt
        Me.TXT_dynaN.Text = ST.dynaN
        Me.TXT_consolidationDT.Text = ST.Cons_Duration

        Me.CHK_combineAlgos.Checked = ST.combineAlgos
        Me.CBX_Algorithm.SelectedIndex = ST.Algorithm
        Me.CBX_substepmethod.SelectedIndex = ST.substepMethod
        Me.TXT_DesiredMaxIt.Text = ST.desired_max_it
        Me.TXT_DesiredMinIt.Text = ST.desired_min_it
        Me.TXT_MaxIt.Text = ST.max_iterations
        Me.TXT_overRelaxation.Text = ST.over_relaxation

        If Me.CBX_substepmethod.SelectedIndex = ST.substepMethod_onlyDecrease Then
            Me.TXT_DesiredMaxIt.Enabled = False
            Me.TXT_DesiredMinIt.Enabled = False
        Else
            Me.TXT_DesiredMaxIt.Enabled = True
            Me.TXT_DesiredMinIt.Enabled = True
        End If

        ' These values are model-wide rather than per stage, so every stage shows the same values.
        Me.CHK_UseMinC.Checked = Project3D.FEM3D_modelproperties.UseMinimumCohesion
        Me.TXT_minC.Text = Project3D.FEM3D_modelproperties.MinCohesion
        Me.LAB_c1.Text = Project3D.GeneralInfo.UnitC

    End Sub
    Private Sub GetForm(ByRef ST As FEM3D_Stage_properties)
        ST.UseArcLengthControl = Me.CHK_ArcLength.Checked
        ST.FE_SubStepRelativeTolerance = Me.TXT_SubstepRelativeTol.Text
        ST.FE_InitialSubStepIncrement = Me.TXT_InitialSubstepIncrement.Text
        ST.AnalysisType = Me.CBX_AnalysisType.SelectedIndex
        ST.dynaDt = Me.TXT_dynaDt.Text
        ST.dynaN = Me.TXT_dynaN.Text
        ST.Cons_Duration = Me.TXT_consolidationDT.Text
        ST.combineAlgos = Me.CHK_combineAlgos.Checked
        ST.Algorithm = Me.CBX_Algorithm.SelectedIndex
        ST.substepMethod = Me.CBX_substepmethod.SelectedIndex
        ST.desired_max_it = Me.TXT_DesiredMaxIt.Text
        ST.desired_min_it = Me.TXT_DesiredMinIt.Text
        ST.max_iterations = Me.TXT_MaxIt.Text
        ST.over_relaxation = Me.TXT_overRelaxation.Text

        ' In a range these are written once per stage, with identical values each time, so the net
        ' effect is a single write.
        Project3D.FEM3D_modelproperties.UseMinimumCohesion = Me.CHK_UseMinC.Checked
        Project3D.FEM3D_modelproperties.MinCohesion = Me.TXT_minC.Text
        Project3D.GeneralInfo.UnitC = Me.LAB_c1.Text
    End Sub
    Private Sub GetForm(ByRef ST As List(Of FEM3D_Stage_properties))
        ' These defaults cover every stage in the list and are used when neither radio button is
        ' checked.
        Dim ind1 As Integer = 0
        Dim ind2 As Integer = ST.Count - 1
        If RB_Apply_ToStage.Checked = True Then
            ind1 = Me.CBX_ApplyStage.SelectedIndex
            ind2 = ind1
        End If
        ' This test runs second, so if both radio buttons were checked the from-to range would
        ' take precedence.
        If RB_Apply_FromStageToStage.Checked = True Then
            ind1 = Me.CBX_Stage1.SelectedIndex
            ind2 = Me.CBX_Stage2.SelectedIndex
        End If
        ' For example, Stage1 = 2 and Stage2 = 4 write stages 2, 3 and 4, while a reversed choice
        ' such as 4 to 2 writes nothing.
        For i = ind1 To ind2
            GetForm(ST(i))
        Next i
    End Sub

    Private Sub RB_Apply_ToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_ToStage.CheckedChanged
        Me.CBX_ApplyStage.Enabled = RB_Apply_ToStage.Checked
    End Sub

    Private Sub RB_Apply_FromStageToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_FromStageToStage.CheckedChanged
        Me.PAN_ApplyToStages.Enabled = RB_Apply_FromStageToStage.Checked
    End Sub

    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The shared flag stays True while the dialog is open and is cleared when the form is
        ' hidden.
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub

    Private Sub CBX_AnalysisType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_AnalysisType.SelectedIndexChanged
        ' The combo holds 4 items; with none selected (-1) the panels are left as they are.
        If Me.CBX_AnalysisType.SelectedIndex < 0 Then Exit Sub
        Pnl_consolidation.Visible = (Me.CBX_AnalysisType.SelectedIndex = 1)
        Pnl_dynamic.Visible = (Me.CBX_AnalysisType.SelectedIndex = 3)
    End Sub

    Friend Sub CBX_substepmethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_substepmethod.SelectedIndexChanged
        ' With substep method 0 the desired-iteration bounds are disabled, and any other method
        ' enables them.
        If Me.CBX_substepmethod.SelectedIndex = 0 Then
            Me.TXT_DesiredMaxIt.Enabled = False
            Me.TXT_DesiredMinIt.Enabled = False
        Else
            Me.TXT_DesiredMaxIt.Enabled = True
            Me.TXT_DesiredMinIt.Enabled = True
        End If

    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' No stage is changed until this point, so closing by Cancel leaves the caller's list
        ' untouched.
        GetForm(StagePropsref)
        Me.Close()
    End Sub

    Private Sub CHK_UseMinC_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseMinC.CheckedChanged
        ' The minimum cohesion group is shown only while its check box is ticked.
        Me.GRB_MIN_C.Visible = Me.CHK_UseMinC.Checked
    End Sub
End Class
