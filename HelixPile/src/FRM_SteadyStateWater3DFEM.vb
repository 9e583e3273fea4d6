''' <summary>
''' Edits the steady-state water-flow settings of 3D FEM stages: the flow type and the boundary
''' choice on five faces (both X faces, both Y faces and the lower Z face). The constructor fills
''' the controls from the stage at index Stg and lists stages in three combo boxes. OK copies the
''' controls back into one stage, a range of stages or the whole list. Cancel closes without writing
''' anything.
''' </summary>
Public Class FRM_SteadyStateWater3DFEM
    Private FEM3dpropertiesREF As FEM3D_Model_properties
    Public StagePropsref As List(Of FEM3D_Stage_properties)
    Public MyStageIndex As Integer
    Public Sub New(ByRef StageProps As List(Of FEM3D_Stage_properties), ByRef Stg As Integer)

        InitializeComponent()
        MyStageIndex = Stg
        StagePropsref = StageProps
        ' The stage's stored values are used directly as combo-box indexes, so each must be a
        ' valid item position.
        loadForm(StagePropsref(Stg))
        UpdateStageListComboBox(CBX_ApplyStage)
        UpdateStageListComboBox(CBX_Stage1)
        UpdateStageListComboBox(CBX_Stage2)
        CBX_ApplyStage.SelectedIndex = MyStageIndex
        CBX_Stage1.SelectedIndex = 0
        ' The range selection starts out covering every listed stage, from 0 to the highest stage
        ' number.
        CBX_Stage2.SelectedIndex = MOD_3D_Project.Project3D.MaxNumberOfStages()
    End Sub
    Public Sub UpdateStageListComboBox(ByRef CBX As ComboBox)
        CBX.Items.Clear()
        ' Item i is stage i, so a box's SelectedIndex can be used directly as an index into the
        ' stage list.
        For i = 0 To MOD_3D_Project.Project3D.MaxNumberOfStages()

            Dim str As String = ""

            If str = "" Then
                str = i & ": Stage"
            End If
            CBX.Items.Add(str)
        Next
    End Sub


    Private Sub RB_Apply_ToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_ToStage.CheckedChanged
        CBX_ApplyStage.Enabled = RB_Apply_ToStage.Checked
    End Sub
    Private Sub RB_Apply_FromStageToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_FromStageToStage.CheckedChanged
        PAN_ApplyToStages.Enabled = RB_Apply_FromStageToStage.Checked
    End Sub
    Public Sub loadForm(ByRef ST As FEM3D_Stage_properties)
        ' Mirrors GetForm: each stored value is a combo-box SelectedIndex, not item text.
        CBX_flowtype.SelectedIndex = ST.WaterAnalysis
        cbx_xminB.SelectedIndex = ST.FlowBoundary_Xmin
        cbx_xmaxB.SelectedIndex = ST.FlowBoundary_Xmax
        cbx_YminB.SelectedIndex = ST.FlowBoundary_Ymin
        cbx_YmaxB.SelectedIndex = ST.FlowBoundary_Ymax
        cbx_zminb.SelectedIndex = ST.FlowBoundary_Zmin
    End Sub
    Private Sub GetForm(ByRef ST As FEM3D_Stage_properties)
        ST.WaterAnalysis = CBX_flowtype.SelectedIndex
        ST.FlowBoundary_Xmin = cbx_xminB.SelectedIndex
        ST.FlowBoundary_Xmax = cbx_xmaxB.SelectedIndex
        ST.FlowBoundary_Ymin = cbx_YminB.SelectedIndex
        ST.FlowBoundary_Ymax = cbx_YmaxB.SelectedIndex
        ST.FlowBoundary_Zmin = cbx_zminb.SelectedIndex

    End Sub
    Private Sub GetForm(ByRef ST As List(Of FEM3D_Stage_properties))

        Dim s1, s2 As Integer
        s1 = 0
        ' All stages are the default when neither apply option is checked.
        s2 = ST.Count - 1
        If RB_Apply_ToStage.Checked = True Then
            s1 = CBX_ApplyStage.SelectedIndex
            s2 = s1
        End If
        If RB_Apply_FromStageToStage.Checked = True Then
            s1 = CBX_Stage1.SelectedIndex
            s2 = CBX_Stage2.SelectedIndex
        End If
        ' With Stage1 = 2 and Stage2 = 4, stages 2, 3 and 4 are written; with Stage1 = 4 and
        ' Stage2 = 2, the loop does not run and nothing is written. Both indexes must lie within
        ' the list.
        For i = s1 To s2
            GetForm(ST(i))
        Next


    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_cancel.Click
        Me.Close()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        GetForm(StagePropsref)
        Me.Close()
    End Sub
End Class
