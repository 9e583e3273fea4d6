' Shows a pile's computed P and y results for one design section and stage, as a two-column table
' and as curves on a graph, inside a modal dialog. The constructor fills the section list and sets
' both combo indices, and each change event rebuilds what depends on it: a section change refills
' the stages and picks stage 0, and a stage change rebuilds the table and redraws the graph. A
' redraw clears the graph and adds response curves (one stage, every stage of the section, or
' every section), then the criteria curves, then an optional load-test curve. GenSymb and CurvI
' are shared by all curve additions and are never reset by a redraw.
Imports TopoMarkMapProjections
Imports ZedGraph
Imports correlationControl
Public Class FRM_PY_Tables
    ''' <summary>
    ''' GenSymb starts at -1 so the first curve, after the increment, gets symbol 0 and red 0.
    ''' </summary>
    Dim GenSymb As Int32 = -1, CurvI As Int32
    Sub New(ByRef DSindex As Int32, ByRef iST As Int32)


        InitializeComponent()
        ' The section list must be filled first, because setting CBX_DES.SelectedIndex fires its
        ' handler, which fills the stages and selects stage 0 before the requested stage is set.
        Call UpdateDS(DesignSections)
        CBX_DES.SelectedIndex = DSindex
        CBX_Stage.SelectedIndex = iST
        ' updates UNITS
        DGV_Py.Columns.Item(0).HeaderText = DGV_Py.Columns.Item(0).HeaderText + "(" + GeneralInfo.UnitF + ")"
        DGV_Py.Columns.Item(1).HeaderText = DGV_Py.Columns.Item(1).HeaderText + "(" + GeneralInfo.UnitD + ")"
        CVP_PY.showCheckVisible(True)
        CVP_PY.showPanel(True)
        ' ShowDialog blocks inside the constructor until the user closes the form.
        Me.ShowDialog()

    End Sub
    Private Sub UpdateDS(ByRef DS() As DesignSection)
        With CBX_DES
            For i = 0 To DS.GetUpperBound(0)
                .Items.Add(DS(i).Name)
            Next
        End With


    End Sub

    Private Sub CBX_DES_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DES.SelectedIndexChanged
        If CBX_DES.SelectedIndex >= 0 Then
            Call UpdateSTG(DesignSections(CBX_DES.SelectedIndex))
            ' Expects the section to have at least one stage, since index 0 is set on the freshly
            ' filled list.
            CBX_Stage.SelectedIndex = 0
        End If


    End Sub

    Private Sub UpdateSTG(ByRef DS As DesignSection)
        CBX_Stage.Items.Clear()
        For i = 0 To (DS.Stages.Count - 1)
            CBX_Stage.Items.Add(DS.Stages(i).Name)
        Next
    End Sub

    Private Sub UpdateMyTable(ByRef MySPT As Pile, ByRef CurStage As Int32)
        ' This updates the table of values of the current design section
        DGV_Py.Rows.Clear()
        ' With no results, or with y set to Nothing, the table is left empty; the row count
        ' follows y's bounds and reads P at the same index.
        If MySPT.MyRes.ResultsExist(CurStage) Then
            If MySPT.MyRes.PYresponse(CurStage).y IsNot Nothing Then
                For i = 0 To MySPT.MyRes.PYresponse(CurStage).y.GetUpperBound(0)
                    DGV_Py.Rows.Add()
                    DGV_Py.Item(0, i).Value = Math.Round(MySPT.MyRes.PYresponse(CurStage).P(i), Project3D.GeneralInfo.RoundF)
                    DGV_Py.Item(1, i).Value = Math.Round(MySPT.MyRes.PYresponse(CurStage).y(i), Project3D.GeneralInfo.RoundDX)
                Next

            End If
        End If

    End Sub
    Private Sub UpdateMyGraph()
        ' Any failure, such as an index of -1 while a list is being refilled, skips only that
        ' statement, so the later curve groups are still attempted.
        On Error Resume Next
        ' This updates the graph
        CVP_PY.clearCurves()
        Dim DSindex = CBX_DES.SelectedIndex
        Dim iST = CBX_Stage.SelectedIndex

        If CHK_ShowAllDS.Checked Then
            Call UpdateMyGraphs(DesignSections)
        Else
            Call UpdateMyGraph(DesignSections(DSindex), iST)
        End If
        ' Criteria and load-test curves always come from the selected section and stage, even when
        ' all sections are drawn.
        Call UpdateCriteria(DesignSections(DSindex).PileSupports(0), iST)

        Call UpdateLoadTests(DesignSections(DSindex), iST)

    End Sub

    Private Sub UpdateMyGraph(ByRef DS As DesignSection, ByRef iST As Int32)
        If CHK_AllStages.Checked Then
            Call UpdateMyGraphs(DS.PileSupports(0), DS)
        Else
            Call UpdateMyGraphs(DS.PileSupports(0), DS, True, iST)
        End If
    End Sub
    Private Sub UpdateMyGraphs(ByRef DS() As DesignSection)
        For i = 0 To DS.GetUpperBound(0)
            Call UpdateMyGraphs(DS(i).PileSupports(0), DS(i))
        Next

    End Sub

    Private Sub UpdateMyGraphs(ByRef MySPT As Pile, ByRef DS As DesignSection)
        ' Runs from 0 through Nstages inclusive; stages without results are dropped by the
        ' ResultsExist check in the called overload.
        For i = 0 To MySPT.Nstages
            Call UpdateMyGraphs(MySPT, DS, True, i)
        Next
    End Sub
    Private Sub UpdateMyGraphs(ByRef MySPT As Pile, ByRef DS As DesignSection, ByRef OptIncludeName As Boolean, ByRef CurStage As Int32)
        ' This adds the P-Y curve of one stage to the graph

        If MySPT.MyRes.ResultsExist(CurStage) Then

            If MySPT.MyRes.PYresponse(CurStage).y IsNot Nothing Then
                Dim Cname As String = "P-Y"
                If OptIncludeName Then
                    Cname = DS.Name + ": " + DS.Stages(CurStage).Name
                End If
                Dim GraphC As GraphCurve
                ' Example: the twelfth curve has GenSymb 11 and CurvI 12, giving RGB(165, 60, 12),
                ' then GenSymb is reset and the curve gets symbol 0. CurvI wraps after 50, so red
                ' stays at most 165 and green at most 250.
                GenSymb += 1 : CurvI += 1
                If CurvI > 50 Then CurvI = 0
                Dim newColor As Color = Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
                If GenSymb = 11 Then
                    GenSymb = 0
                End If
                GraphC = New GraphCurve(Cname, newColor, MySPT.MyRes.PYresponse(CurStage).P, MySPT.MyRes.PYresponse(CurStage).y)
                GraphC.ShowMarker = True
                GraphC.Symbol = GenSymb
                CVP_PY.addCurve(GraphC, True)

                ' The y axis is set reversed after every added curve.
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.IsReverse = True
            End If
        End If


    End Sub

    Private Sub CHK_ShowAllDS_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ShowAllDS.Click

        Call UpdateMyGraph()

    End Sub

    Private Sub CHK_AllStages_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AllStages.Click

        Call UpdateMyGraph()

    End Sub

    Private Sub CBX_Stage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Stage.SelectedIndexChanged
        On Error Resume Next
        ' Clearing the stage list can raise this event with index -1; Resume Next lets the redraw
        ' that follows still run.
        Call UpdateMyTable(DesignSections(CBX_DES.SelectedIndex).PileSupports(0), CBX_Stage.SelectedIndex)
        Call UpdateMyGraph()

    End Sub

    Private Sub BTN_Copy_Click(sender As Object, e As EventArgs) Handles BTN_Copy.Click
        ' Copy table
        Try
            Call CopyDataGridToClipBoard(DGV_Py)
            MessageBox.Show("Data copied to clipboard.", "Note: Table Copied", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MsgBox("Data not copied to clipboard." + vbNewLine + ex.ToString(), , "Warning: Error or Table Empty")
        End Try
    End Sub
    Private Sub UpdateCriteria(ByRef MySPT As Pile, ByRef MyN As Int32)
        ' The first error ends the method, so any remaining criteria curves are not drawn.
        On Error GoTo L0
        If MySPT.MyRes.ResultsExist(MyN) Then
            If MySPT.MyRes.PYcriteria(MyN).PY IsNot Nothing Then
                Dim Cname As String
                For i = 0 To MySPT.MyRes.PYcriteria(MyN).PY.GetUpperBound(0)
                    ' Criterion i in the global list is paired with the i-th computed PY curve, so
                    ' both must keep the same order.
                    Cname = PileSettlementCriteria(i).Name

                    If PileSettlementCriteria(i).IsActive And PileSettlementCriteria(i).IsVisible Then
                        Dim GraphC = New GraphCurve(Cname, PileSettlementCriteria(i).MyColor, MySPT.MyRes.PYcriteria(MyN).PY(i).P, MySPT.MyRes.PYcriteria(MyN).PY(i).y)
                        GraphC.ShowMarker = False
                        CVP_PY.addCurve(GraphC, True)
                    End If

                Next
            End If
        End If
L0:
    End Sub
    Private Sub UpdateLoadTests(ByRef DS As DesignSection, ByRef MyN As Int32)
        On Error GoTo L0
        If CHK_ShowLoadTests.Checked Then
            If Project3D.LoadTestRecords IsNot Nothing Then

                ' Gets the index of the selected load test
                With DS.Stages(MyN)
                    ' A negative LoadTestIndex means the stage has no load test attached.
                    If .LoadTestIndex >= 0 Then


                        Dim GraphC As GraphCurve
                        ' Uses the same counters as the response curves, so the load-test curve
                        ' takes the next colour and symbol.
                        GenSymb += 1 : CurvI += 1
                        If CurvI > 50 Then CurvI = 0
                        Dim newColor As Color = Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
                        If GenSymb = 11 Then
                            GenSymb = 0
                        End If

                        Dim LT = LoadTestRecords(.LoadTestIndex)
                        Dim Cname As String = "Load-test: " + LT.Name

                        GraphC = New GraphCurve(Cname, newColor, LT.PY.P, LT.PY.y)
                        GraphC.ShowMarker = True
                        GraphC.Symbol = GenSymb
                        CVP_PY.addCurve(GraphC, True)

                    End If
                End With
            End If
        End If
L0:
    End Sub

    ''' <summary>
    ''' Unlike the other two check boxes, this one redraws on CheckedChanged, so a change made in
    ''' code also triggers it.
    ''' </summary>
    Private Sub CHK_ShowLoadTests_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ShowLoadTests.CheckedChanged
        Call UpdateMyGraph()
    End Sub
End Class
