''' <summary>
''' Shows calculated result tables for one design section and stage in a modal dialog, then returns
''' the last selected stage to the caller through the ByRef iST argument. Selecting the section in
''' the constructor sets off the SelectedIndexChanged handlers in turn: section, then stage list,
''' then cap list, then pile list. Each of these ends in UpdateTablesGen, which redraws the
''' stress-point, lateral and axial grids from the current combobox indices. In YieldFromPYcurves
''' mode the first pile support supplies all tables and the axial tab is shown. In other modes the
''' chosen footing and pile supply them and the axial tab is removed.
''' </summary>
Public Class FRM_HelicalTableResults
    ''' <summary>
    ''' Index of the design section shown, refreshed from CBX_DS on each table update.
    ''' </summary>
    Dim nDES As Integer
    ''' <summary>
    ''' Stage index shown; after the dialog closes it is copied back to the caller's iST.
    ''' </summary>
    Dim MyN As Integer

    Public Sub New(MynDES As Integer, ByRef iST As Integer)
        InitializeComponent()
        Me.MyN = iST
        ' Clamps a negative requested stage to 0, so the value handed back is not negative even
        ' before any table update runs.
        Me.MyN = Math.Max(Me.MyN, 0)
        MynDES = MynDES
        nDES = MynDES
        'populate design sectionc ombobox 
        For i As Integer = 0 To DesignSections.GetUpperBound(0)
            CBX_DS.Items.Add(CStr(i) + ": " + DesignSections(i).Name)
        Next
        ' Setting the index fires CBX_DS_SelectedIndexChanged, which fills the stages and caps and
        ' draws the first tables before the dialog opens.
        CBX_DS.SelectedIndex = nDES
        ' That cascade has already selected stage 0, so only a positive, in-range request needs
        ' reapplying; for example, iST = 5 with three stages keeps stage 0.
        If iST > 0 AndAlso iST < CBX_StageN.Items.Count Then CBX_StageN.SelectedIndex = iST
        ' Blocks until the user closes the form, so MyN holds the final stage choice.
        ShowDialog()
        iST = MyN
    End Sub

    Private Sub CBX_DS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DS.SelectedIndexChanged
        CBX_StageN.Items.Clear()
        Me.CBX_PIle.Items.Clear()
        Me.CBX_PileCap.Items.Clear()
        For n = 0 To DesignSections(CBX_DS.SelectedIndex).Stages.Count - 1
            CBX_StageN.Items.Add(DesignSections(CBX_DS.SelectedIndex).Stages(n).Name)
        Next
        ' Fills the cap list only after the stage is selected, so in foundation-beam mode the
        ' first refresh runs with cap and pile indices of -1 and draws no pile tables.
        CBX_StageN.SelectedIndex = 0
        UpdateCBXpileCaps(DesignSections(CBX_DS.SelectedIndex))
    End Sub
    Private Sub UpdateCBXpileCaps(ByRef DS As DesignSection)
        Me.CBX_PIle.Items.Clear()
        Me.CBX_PileCap.Items.Clear()
        If DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.YieldFromPYcurves Then
            PAN_CAPS.Visible = False
            ' The axial tab is present only in this mode, matching Update_DGV_AXIAL, which fills
            ' its grid only here.
            If Not TabControl1.TabPages.Contains(TAB_AXIAL) Then TabControl1.TabPages.Add(TAB_AXIAL)
        Else
            PAN_CAPS.Visible = True
            If TabControl1.TabPages.Contains(TAB_AXIAL) Then TabControl1.TabPages.Remove(TAB_AXIAL)
            Dim iCNT As Integer = 0
            For Each F As Footing In DS.Footings
                ' Counts from 1, so the labels are 1-based while the item indices used for lookup
                ' stay 0-based.
                iCNT += 1
                Me.CBX_PileCap.Items.Add(CStr(iCNT) + ": " + F.Name)
            Next
            ' Selecting the first cap fires its handler, which fills the pile list and selects the
            ' first pile.
            If iCNT > 0 Then Me.CBX_PileCap.SelectedIndex = 0
        End If
    End Sub

    Private Sub CBX_StageN_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_StageN.SelectedIndexChanged
        ' Skips the -1 index that a cleared list reports.
        If CBX_StageN.SelectedIndex >= 0 Then
            UpdateTablesGen()
        End If
    End Sub
    Private Sub UpdateTablesGen()
        nDES = CBX_DS.SelectedIndex
        MyN = CBX_StageN.SelectedIndex
        Dim nPC As Integer = CBX_PileCap.SelectedIndex
        Dim nPIL As Integer = CBX_PIle.SelectedIndex
        ' All three grids read the same indices, so every tab shows the same section, stage and
        ' pile.
        Update_DGV_StressPoints(DesignSections(nDES), DGV, MyN, nPC, nPIL)
        Update_DGV_LAT(DesignSections(nDES), DGV_LAT, MyN, nPC, nPIL)
        Update_DGV_AXIAL(DesignSections(nDES), DGV_Axial, MyN)
    End Sub
    Private Sub Update_DGV_StressPoints(ByRef DS As DesignSection, ByRef D As DataGridView, ByRef iST As Integer, ByRef iFT As Integer, ByRef iPile As Integer)
        D.Rows.Clear()
        D.Columns.Clear()
        Dim Str(,) As String
        ' Sections that are not calculated leave the grid cleared.
        If DS.IsCalculated Then
            If DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.YieldFromPYcurves Then
                DS.PileSupports(0).MyRes.GenerateStressPointTable(DS.PileSupports(0).MyRes.StressPoints(iST), Str, True, DS.ProjectInfo, DS.PileSupports(0).MyPile)
                GenerateGridFromString(DGV, Str, True, True)
            ElseIf DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.DeepFoundation_FoundationBeam Then
                ' The pile tables need both a cap and a pile selected; -1 in either leaves the
                ' grid empty.
                If iFT >= 0 Then
                    If iPile >= 0 Then
                        DS.Footings(iFT).Piles(iPile).MyPile.MyRes.GenerateStressPointTable(DS.Footings(iFT).Piles(iPile).MyPile.MyRes.StressPoints(iST), Str, True, DS.ProjectInfo, DS.Footings(iFT).Piles(iPile).MyPile.MyPile)
                        GenerateGridFromString(DGV, Str, True, True)
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub Update_DGV_LAT(ByRef DS As DesignSection, ByRef D As DataGridView, ByRef iST As Integer, ByRef iFT As Integer, ByRef iPile As Integer)
        ' Any failing lookup is skipped and the method goes on, so a missing stress point leaves
        ' the grid empty instead of raising an error.
        On Error Resume Next
        D.Rows.Clear()
        D.Columns.Clear()
        Dim Str(,) As String
        If DS.IsCalculated Then
            If DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.YieldFromPYcurves Then
                DS.PileSupports(0).MyRes.GenerateLateralResultTableForSingleLoad(Str, DS.PileSupports(0).MyRes.StressPoints(iST).PYpileRES)
                GenerateGridFromString(DGV_LAT, Str, True, True)
            ElseIf DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.DeepFoundation_FoundationBeam Then
                If iFT >= 0 Then
                    If iPile >= 0 Then
                        DS.Footings(iFT).Piles(iPile).MyPile.MyRes.GenerateLateralResultTableForSingleLoad(Str, DS.Footings(iFT).Piles(iPile).MyPile.MyRes.StressPoints(iST).PYpileRES)
                        GenerateGridFromString(DGV_LAT, Str, True, True)
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub Update_DGV_AXIAL(ByRef DS As DesignSection, ByRef D As DataGridView, ByRef iST As Integer, Optional ByRef iFT As Integer = Nothing, Optional ByRef iPile As Integer = Nothing)
        ' Errors jump to AxialFail and show a message box instead of reaching the caller.
        On Error GoTo AxialFail
        D.Rows.Clear()
        D.Columns.Clear()
        Dim Str(,) As String
        If DS.IsCalculated Then
            If DS.DaldaDexanalysisMode = DeepFoundationAnalysisMode.YieldFromPYcurves Then
                ' Draws a single depth-capacity table from the first pile support, whatever stage
                ' is selected.
                DS.PileSupports(0).MyRes.GenerateDepthCapacityTable(Str, DS.PileSupports(0).MyPile)
                ' Str stays Nothing when the section has no depth results, which leaves the grid empty.
                If Str IsNot Nothing Then GenerateGridFromString(DGV_Axial, Str, True, True)
            End If
        End If
        ' Keeps the success path from falling into the error handler.
        Exit Sub
AxialFail:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation)
    End Sub
    Private Sub CopyTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyTableToolStripMenuItem.Click
        CopyDataGridToClipBoard(DGV)
    End Sub
    Private Sub DGR_Rclick(sender As Object, e As MouseEventArgs) Handles DGV.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim pnt As Drawing.Point = e.Location
            ' e.Location is relative to the grid but the menu is placed relative to the form, so
            ' the point is moved down 80 pixels.
            pnt.Y += 80
            CopyTableToolStripMenuItem.Tag = sender.Tag
            CNTM_Right.Show(Me, pnt)
        End If
    End Sub
    Private Sub CBX_PileCap_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PileCap.SelectedIndexChanged
        Me.CBX_PIle.Items.Clear()
        Dim iDS As Integer = CBX_DS.SelectedIndex
        If iDS >= 0 Then
            Dim iPileC As Integer = CBX_PileCap.SelectedIndex
            If iPileC >= 0 Then
                Dim iCNT As Integer = 0
                ' The cap index is used directly as an index into the selected section's Footings.
                For Each PIL As FootingPile In MOD_3D_Project.DesignSections(iDS).Footings(iPileC).Piles
                    iCNT += 1
                    Me.CBX_PIle.Items.Add(CStr(iCNT) + ": " + PIL.MyPile.MyPile.Name)
                Next
                If iCNT > 0 Then
                    ' Selecting the first pile fires CBX_PIle_SelectedIndexChanged, which redraws
                    ' the tables for that pile.
                    Me.CBX_PIle.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    Private Sub CBX_PIle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PIle.SelectedIndexChanged
        ' This handler has no guard, so the -1 index from a cleared list also reaches
        ' UpdateTablesGen, and the pile-specific grids stay empty.
        UpdateTablesGen()
    End Sub
End Class
