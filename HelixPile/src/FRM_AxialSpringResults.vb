''' <summary>
''' Shows, in a modal dialog, the soil spring results of one design section and stage: axial springs
''' along the shaft, lateral springs, and tip and helix plate bearing curves, each as a table and a
''' graph. The constructor fills the section combo, and setting the section and stage indexes fires
''' the selection handlers. Those handlers rebuild the stage list, the three tables and the three
''' graphs from MOD_3D_Project.Project3D.DesignSections, reading only the first pile support's
''' results. Column 0 of each table is a flag: only rows whose value equals "1" are drawn, and
''' clicking a table redraws its graph. GenSymb and CurvI are shared by every curve-adding method,
''' so symbols and colours keep cycling across all graphs. Lateral curves can be copied to the
''' clipboard as space-separated text.
''' </summary>
Public Class FRM_AxialSpringResults
    ''' <summary>
    ''' Starts at -1 so the first curve added gets symbol 0; the curve methods wrap it back to 0
    ''' after it reaches 11, so symbols stay in 0..10.
    ''' </summary>
    Private GenSymb As Integer = -1
    ''' <summary>
    ''' Counts curves for the green and blue colour parts; it wraps from 51 to 0, so green stays at
    ''' most 250 and blue at most 50, inside the 0..255 range that Color.FromArgb accepts.
    ''' </summary>
    Private CurvI As Integer
    ''' <summary>
    ''' Tracks whether Ctrl is held on the lateral graph; Nothing assigned to a Boolean gives False.
    ''' </summary>
    Public control_pressed As Boolean = Nothing


    ''' <summary>
    ''' nD1 and MyN are the design section and stage indexes to preselect; because the form calls
    ''' ShowDialog itself, New returns only after the dialog is closed.
    ''' </summary>
    Public Sub New(ByRef nD1 As Integer, ByRef MyN As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        DGV.Columns(3).HeaderText = "E (" & MOD_3D_Project.GENERALINFO.UnitE & ")"
        DGV.Columns(4).HeaderText = "tF (" & MOD_3D_Project.GENERALINFO.UnitF & ")"

        ' The section combo must be filled before SelectedIndex is set below, otherwise the
        ' assignment is out of range.
        UpdateDS(MOD_3D_Project.Project3D.DesignSections)

        ' The initial titles put load on X and settlement on Y, and reversing Y makes settlement
        ' grow downward; this matches the unchecked state handled in CHK_AxialOnX_Click.
        CVP_PY.GraphControl.GraphPane.YAxis.Scale.IsReverse = True

        CVP_PY.GraphControl.GraphPane.XAxis.Title.Text = "Side resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"
        CVP_PY.GraphControl.GraphPane.YAxis.Title.Text = "Settlement (" & MOD_3D_Project.GENERALINFO.UnitD & ")"

        CVP_PY_LAT.GraphControl.GraphPane.XAxis.Title.Text = "Lateral Displacement (" & MOD_3D_Project.GENERALINFO.UnitL & ")"
        CVP_PY_LAT.GraphControl.GraphPane.YAxis.Title.Text = "Resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"

        ' Setting the section fires CBX_DES_SelectedIndexChanged, which fills the stage list and
        ' selects stage 0, so everything is drawn once for stage 0 before MyN is applied on the
        ' next line.
        CBX_DES.SelectedIndex = nD1
        CBX_Stage.SelectedIndex = MyN
        Me.ShowDialog()

    End Sub
#Region "Update PY"
    ''' <summary>
    ''' Builds one shaft row per axial spring: flag 0 (not drawn), elevation Z rounded to 3
    ''' decimals, soil layer name, E rounded to RoundF decimals, and the load at the last point of
    ''' the spring curve.
    ''' </summary>
    Private Sub UpdateDGV_PY(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef D As DataGridView)
        D.Rows.Clear()

        If STRP.AxialSpring IsNot Nothing Then
            If STRP.AxialSpring.Count >= 0 Then
                For i = 0 To STRP.AxialSpring.Count - 1
                    DGV.Rows.Add()
                    DGV.Rows(i).HeaderCell.Value = i.ToString
                    DGV.Item(0, i).Value = 0
                    DGV.Item(1, i).Value = Math.Round(STRP.Z(i), 3)
                    DGV.Item(2, i).Value = STRP.SL(i).Name
                    DGV.Item(3, i).Value = Math.Round(STRP.SL(i).E, MOD_3D_Project.PROJECT3D.GeneralInfo.RoundF)

                    Try
                        ' The last element of P is read through GetUpperBound; an empty P gives
                        ' index -1 and a missing P gives a null reference, and both land in the
                        ' Catch and show "N/A".
                        DGV.Item(4, i).Value = Math.Round(STRP.AxialSpring(i).P(STRP.AxialSpring(i).P.GetUpperBound(0)), MOD_3D_Project.PROJECT3D.GeneralInfo.RoundF + 1)
                    Catch ex As Exception
                        DGV.Item(4, i).Value = "N/A"
                    End Try
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds one lateral row per spring with flag 0 and the position POS rounded to 3 decimals; no
    ''' other columns are filled.
    ''' </summary>
    Private Sub UpdateDGV_PY_LAT(ByRef latRes() As MOD_HelicalPileResults.PYresponse)
        DGV_LAT.Rows.Clear()

        If latRes IsNot Nothing Then
            If latRes.Count > 0 Then
                For i = 0 To latRes.Count - 1
                    DGV_LAT.Rows.Add()
                    DGV_LAT.Rows(i).HeaderCell.Value = i.ToString
                    DGV_LAT.Item(0, i).Value = 0
                    DGV_LAT.Item(1, i).Value = Math.Round(latRes(i).POS, 3)

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' All three tables are cleared first, so a stage that is not calculated shows empty tables
    ''' rather than the previous stage's rows.
    ''' </summary>
    Private Sub UpdateMyTable(ByRef DS As MOD_DesignSection.DesignSection, ByRef iST As Integer)
        DGV.Rows.Clear()
        DGV_LAT.Rows.Clear()
        DGV_PLATES.Rows.Clear()

        If DS.Stages(iST).IsCalculated = True Then
            ' Stress points are indexed by stage, so the shaft table changes with the stage combo.
            UpdateDGV_PY(DS.PileSupports(0).MyRes.StressPoints(iST), DGV)

            ' The lateral springs are not indexed by stage here, so the same list is shown for
            ' every stage.
            UpdateDGV_PY_LAT(DS.PileSupports(0).MyRes.PYlateralSprings)

            UpdateDGV_PLATES(DS.PileSupports(0).MyRes, DGV_PLATES, iST)
        End If

    End Sub

    ''' <summary>
    ''' Names are added in array order, so a combo index is also the index into the DesignSections
    ''' array, which every handler relies on.
    ''' </summary>
    Private Sub UpdateDS(ByRef DS() As MOD_DesignSection.DesignSection)

        For i = 0 To DS.GetUpperBound(0)

            CBX_DES.Items.Add(DS(i).Name)

        Next


    End Sub

    Private Sub CBX_DES_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DES.SelectedIndexChanged
        If CBX_DES.SelectedIndex >= 0 Then

            UpdateSTG(MOD_3D_Project.Project3D.DesignSections(CBX_DES.SelectedIndex))

            ' Selecting stage 0 fires the stage handler and redraws everything; a section with no
            ' stages would make this assignment out of range.
            CBX_Stage.SelectedIndex = 0

        End If

    End Sub
    ''' <summary>
    ''' Stages are listed in array order, so the combo index doubles as the index into DS.Stages.
    ''' </summary>
    Private Sub UpdateSTG(ByRef DS As MOD_DesignSection.DesignSection)
        CBX_Stage.Items.Clear()

        For i = 0 To DS.Stages.Count - 1
            CBX_Stage.Items.Add(DS.Stages(i).Name)
        Next

    End Sub
    Private Sub CBX_Stage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Stage.SelectedIndexChanged
        ' Any statement that throws is skipped and execution continues, so the remaining table and
        ' graph updates still run, for example while a combo index is -1 during repopulation.
        On Error Resume Next
        Dim I1 As Integer = CBX_DES.SelectedIndex
        Dim I2 As Integer = CBX_Stage.SelectedIndex


        ' The tables are rebuilt before the graphs because the graph methods read the column 0
        ' flags from these rows.
        UpdateMyTable(MOD_3D_Project.Project3D.DesignSections(I1), I2)

        UpdateMyGraph(MOD_3D_Project.Project3D.DesignSections)

        UpdateMyGraphPlates(MOD_3D_Project.Project3D.DesignSections)
        UpdateMyGraph_lat(MOD_3D_Project.Project3D.DesignSections)

    End Sub
#End Region


    ''' <summary>
    ''' Each table click redraws only its own graph, reading the flags as they stand in the table.
    ''' </summary>
    Private Sub DGV_PLATES_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV_PLATES.CellMouseClick
        UpdateMyGraphPlates(MOD_3D_Project.Project3D.DesignSections)
    End Sub
    Private Sub DGV_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseClick
        UpdateMyGraph(MOD_3D_Project.Project3D.DesignSections)
    End Sub
    Private Sub DGV_lat_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV_LAT.CellMouseClick
        UpdateMyGraph_lat(MOD_3D_Project.Project3D.DesignSections)
    End Sub

    ''' <summary>
    ''' Draws the flagged shaft springs. When CHK_AxialOnX is checked, settlement goes on X with a
    ''' fixed 0..Settlement_Ymax range. Otherwise load goes on X and settlement is fixed on the
    ''' reversed Y axis.
    ''' </summary>
    Private Sub UpdateMyGraph(ByRef DS() As MOD_DesignSection.DesignSection)
        Dim I1 As Integer = CBX_DES.SelectedIndex
        Dim I2 As Integer = CBX_Stage.SelectedIndex

        CVP_PY.clearCurves()

        ' Both the section and the selected stage must be calculated; otherwise the graph stays
        ' cleared.
        If DS(I1).IsCalculated = True AndAlso DS(I1).Stages(I2).IsCalculated = True Then
            If CHK_AxialOnX.Checked = True Then


                ' The loop count comes from Z but the rows come from AxialSpring, so both arrays
                ' are expected to have the same length for the flag lookup to stay in range.
                For i = 0 To DS(I1).PileSupports(0).MyRes.StressPoints(I2).Z.Count - 1

                    If DGV.Item(0, i).Value = "1" Then

                        ' For example, layer "Clay" at Z = -3.14159 gives the legend "Clay, El.
                        ' -3.142".
                        Dim MyName As String = DS(I1).PileSupports(0).MyRes.StressPoints(I2).SL(i).Name & ", El. " & Math.Round(DS(I1).PileSupports(0).MyRes.StressPoints(I2).Z(i), 3)
                        UpdateMyGraphsPY(DS(I1).PileSupports(0).MyRes.StressPoints(I2).AxialSpring(i), MyName)

                    End If

                Next
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.MaxAuto = True

                CVP_PY.GraphControl.GraphPane.XAxis.Scale.MaxAuto = False
                CVP_PY.GraphControl.GraphPane.XAxis.Scale.Min = 0
                CVP_PY.GraphControl.GraphPane.XAxis.Scale.Max = DS(I1).Stages(I2).HelicalSettings.Settlement_Ymax


            Else
                For i = 0 To DS(I1).PileSupports(0).MyRes.StressPoints(I2).Z.Count - 1

                    If DGV.Item(0, i).Value = "1" Then

                        Dim MyName As String = DS(I1).PileSupports(0).MyRes.StressPoints(I2).SL(i).Name & ", El. " & Math.Round(DS(I1).PileSupports(0).MyRes.StressPoints(I2).Z(i), 3)

                        UpdateMyGraphsYP(DS(I1).PileSupports(0).MyRes.StressPoints(I2).AxialSpring(i), MyName)

                    End If

                Next

                CVP_PY.GraphControl.GraphPane.XAxis.Scale.MaxAuto = True

                CVP_PY.GraphControl.GraphPane.YAxis.Scale.MaxAuto = False
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.Min = 0
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.Max = DS(I1).Stages(I2).HelicalSettings.Settlement_Ymax
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.MajorUnit = ZedGraph.DateUnit.Month
                CVP_PY.GraphControl.GraphPane.YAxis.Scale.MinorUnit = ZedGraph.DateUnit.Year
            End If
        End If


    End Sub

    Private Sub UpdateMyGraph_lat(ByRef DS() As MOD_DesignSection.DesignSection)
        Dim I1 As Integer = CBX_DES.SelectedIndex
        Dim I2 As Integer = CBX_Stage.SelectedIndex

        CVP_PY_LAT.clearCurves()
        If DS(I1).IsCalculated = True AndAlso DS(I1).Stages(I2).IsCalculated = True Then
            ' The layer name is taken from the current stage's stress point at the same index i,
            ' so lateral springs and stress points are assumed to line up one to one.
            For i = 0 To DS(I1).PileSupports(0).MyRes.PYlateralSprings.Count - 1

                If DGV_LAT.Item(0, i).Value = "1" Then

                    Dim MyName As String = DS(I1).PileSupports(0).MyRes.StressPoints(I2).SL(i).Name & ", El. " & Math.Round(DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).POS, 3)


                    UpdateMyGraphsPY_lat(DS(I1).PileSupports(0).MyRes.PYlateralSprings(i), MyName)



                End If

            Next


            ' Both lateral axes scale automatically, unlike the axial graphs, which fix the
            ' settlement range.
            CVP_PY_LAT.GraphControl.GraphPane.YAxis.Scale.MaxAuto = True
            CVP_PY_LAT.GraphControl.GraphPane.XAxis.Scale.MaxAuto = True
        End If
    End Sub

    ''' <summary>
    ''' Adds one curve with P passed first. Matching the axis titles, the first array is plotted
    ''' along X, so load lies on X. Colour and symbol come from the shared counters. The first curve
    ''' gets RGB(0,5,1) with symbol 0, and the third gets RGB(30,15,3) with symbol 2.
    ''' </summary>
    Private Sub UpdateMyGraphsYP(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyName As String)

        ' Empty curves are skipped without advancing the counters, so they do not use up a colour.
        If PY.P.Count > 0 Then
            GenSymb += 1
            CurvI += 1
            If CurvI > 50 Then CurvI = 0
            Dim MyColor As Drawing.Color = Drawing.Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
            ' The reset comes after the colour is computed, so the curve that reaches GenSymb 11
            ' gets red 165 but symbol 0.
            If GenSymb = 11 Then GenSymb = 0
            Dim CC As New correlationControl.GraphCurve(MyName, MyColor, PY.P, PY.y)
            CC.ShowMarker = True
            CC.Symbol = GenSymb

            CVP_PY.addCurve(CC, True)
        End If

    End Sub
    ''' <summary>
    ''' Same as UpdateMyGraphsYP, except that y is passed first, putting settlement on X.
    ''' </summary>
    Private Sub UpdateMyGraphsPY(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyName As String)
        If PY.P.Count > 0 Then
            GenSymb += 1
            CurvI += 1
            If CurvI > 50 Then CurvI = 0
            Dim MyColor As Drawing.Color = Drawing.Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
            If GenSymb = 11 Then GenSymb = 0
            Dim CC As New correlationControl.GraphCurve(MyName, MyColor, PY.y, PY.P)
            CC.ShowMarker = True
            CC.Symbol = GenSymb

            CVP_PY.addCurve(CC, True)
        End If

    End Sub
    ''' <summary>
    ''' Same colour and symbol cycling as the axial methods, drawn on the lateral graph with
    ''' displacement first.
    ''' </summary>
    Private Sub UpdateMyGraphsPY_lat(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyName As String)

        If PY.P.Count > 0 Then
            GenSymb += 1
            CurvI += 1
            If CurvI > 50 Then CurvI = 0
            Dim MyColor As Drawing.Color = Drawing.Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
            If GenSymb = 11 Then GenSymb = 0
            Dim CC As New correlationControl.GraphCurve(MyName, MyColor, PY.y, PY.P)
            CC.ShowMarker = True
            CC.Symbol = GenSymb

            CVP_PY_LAT.addCurve(CC, True)
        End If

    End Sub
    ''' <summary>
    ''' Swaps the axis titles to match the orientation UpdateMyGraph will use; Y is reversed only
    ''' while settlement is on Y, so settlement grows downward.
    ''' </summary>
    Private Sub CHK_AxialOnX_Click(sender As Object, e As EventArgs) Handles CHK_AxialOnX.Click
        If CHK_AxialOnX.Checked = True Then

            CVP_PY.GraphControl.GraphPane.YAxis.Scale.IsReverse = False
            CVP_PY.GraphControl.GraphPane.YAxis.Title.Text = "Side resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"
            CVP_PY.GraphControl.GraphPane.XAxis.Title.Text = "Settlement (" & MOD_3D_Project.GENERALINFO.UnitD & ")"

        Else

            CVP_PY.GraphControl.GraphPane.YAxis.Scale.IsReverse = True
            CVP_PY.GraphControl.GraphPane.XAxis.Title.Text = "Side resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"
            CVP_PY.GraphControl.GraphPane.YAxis.Title.Text = "Settlement (" & MOD_3D_Project.GENERALINFO.UnitD & ")"
        End If

        UpdateMyGraph(MOD_3D_Project.Project3D.DesignSections)
    End Sub

    ''' <summary>
    ''' Checked puts bearing load on X and reversed settlement on Y. UpdateMyGraphPlates sets
    ''' IsReverse again in the same way, so the two stay consistent.
    ''' </summary>
    Private Sub CHK_AxialOnPLATES_click(sender As Object, e As EventArgs) Handles CHK_PonXaxisPlates.Click
        If CHK_PonXaxisPlates.Checked = False Then

            CVP_TIP.GraphControl.GraphPane.YAxis.Scale.IsReverse = False
            CVP_TIP.GraphControl.GraphPane.YAxis.Title.Text = "Bearing resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"
            CVP_TIP.GraphControl.GraphPane.XAxis.Title.Text = "Settlement (" & MOD_3D_Project.GENERALINFO.UnitD & ")"

        Else

            CVP_TIP.GraphControl.GraphPane.YAxis.Scale.IsReverse = True
            CVP_TIP.GraphControl.GraphPane.XAxis.Title.Text = "Bearing resistance load (" & MOD_3D_Project.GENERALINFO.UnitF & ")"
            CVP_TIP.GraphControl.GraphPane.YAxis.Title.Text = "Settlement (" & MOD_3D_Project.GENERALINFO.UnitD & ")"
        End If

        UpdateMyGraphPlates(MOD_3D_Project.Project3D.DesignSections)
    End Sub
#Region "WIP Plates"
    ''' <summary>
    ''' Row 0 is the tip when a tip plate exists, followed by one row per plate labelled from 1.
    ''' UpdateMyGraphPlates walks the rows in the same order, so each flag maps back to its plate.
    ''' </summary>
    Private Sub UpdateDGV_PLATES(ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef D As DataGridView, ByRef MyN As Integer)
        D.Rows.Clear()
        Dim IrowCounter As Integer = -1

        'first add row for tip

        If RES.MyTipPlate IsNot Nothing Then
            D.Rows.Add()
            IrowCounter += 1
            UpdatePlateRow(RES.MyTipPlate, IrowCounter, MyN, DGV_PLATES, True, 0)

        End If
        If RES.MyPlates IsNot Nothing Then
            If RES.MyPlates.GetUpperBound(0) > -1 Then
                For i = 0 To RES.MyPlates.GetUpperBound(0)
                    D.Rows.Add()
                    IrowCounter += 1
                    UpdatePlateRow(RES.MyPlates(i), IrowCounter, MyN, DGV_PLATES, False, i + 1)
                Next
            End If
        End If


    End Sub

    Private Sub UpdateMyGraphsYP_PLATES(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyName As String)
        If PY.P.Count > 0 Then
            GenSymb += 1
            CurvI += 1
            If CurvI > 50 Then CurvI = 0
            Dim MyColor As Drawing.Color = Drawing.Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
            If GenSymb = 11 Then GenSymb = 0
            Dim CC As New correlationControl.GraphCurve(MyName, MyColor, PY.y, PY.P)
            CC.ShowMarker = True
            CC.Symbol = GenSymb

            CVP_TIP.addCurve(CC, True)
        End If

    End Sub

    ''' <summary>
    ''' Unlike the shaft and lateral tables, plate rows start with flag 1, so every plate is drawn
    ''' by default. MySL and MyPY are indexed by stage MyN, and the final load falls back to "N/A"
    ''' on the same errors as the shaft rows.
    ''' </summary>
    Private Sub UpdatePlateRow(ByRef p As MOD_Helical.HelicPlateResults, ByRef i As Integer, ByRef MyN As Integer, ByRef D As DataGridView, ByVal IsTip As Boolean, ByRef iPL As Integer)
        If IsTip = True Then
            D.Rows(i).HeaderCell.Value = "Tip"
        Else
            D.Rows(i).HeaderCell.Value = "Plate " & iPL.ToString
        End If
        D.Item(0, i).Value = 1
        D.Item(1, i).Value = Math.Round(p.Z, 3)
        D.Item(2, i).Value = p.MySL(MyN).Name
        D.Item(3, i).Value = Math.Round(p.MySL(MyN).E, MOD_3D_Project.PROJECT3D.GeneralInfo.RoundF)

        Try
            D.Item(4, i).Value = Math.Round(p.MyPY(MyN).P(p.MyPY(MyN).P.GetUpperBound(0)), MOD_3D_Project.PROJECT3D.GeneralInfo.RoundF + 1)
        Catch ex As Exception
            D.Item(4, i).Value = "N/A"
        End Try
    End Sub


    ''' <summary>
    ''' Row indexes are rebuilt with the same counter logic as UpdateDGV_PLATES. With a tip and two
    ''' plates, row 0 is "Tip bearing", row 1 is "Plate 1" and row 2 is "Plate 2". The flags must
    ''' therefore come from a table built for the same section and stage.
    ''' </summary>
    Private Sub UpdateMyGraphPlates(ByRef DS() As MOD_DesignSection.DesignSection)
        Dim iDS As Integer = CBX_DES.SelectedIndex
        Dim iSTG As Integer = CBX_Stage.SelectedIndex

        CVP_TIP.clearCurves()
        If DS(iDS).IsCalculated = True AndAlso DS(iDS).Stages(iSTG).IsCalculated = True Then
            Dim IrowCounter As Integer
            If CHK_PonXaxisPlates.Checked = True Then
                IrowCounter = -1
                If DS(iDS).PileSupports(0).MyRes.MyTipPlate IsNot Nothing Then

                    IrowCounter += 1
                    If DGV_PLATES.Item(0, IrowCounter).Value = "1" Then
                        UpdateMyGraphsPY_PLATE(DS(iDS).PileSupports(0).MyRes.MyTipPlate.MyPY(iSTG), "Tip bearing")
                    End If

                End If

                If DS(iDS).PileSupports(0).MyRes.MyPlates IsNot Nothing Then
                    Dim NP As Integer = DS(iDS).PileSupports(0).MyRes.MyPlates.GetUpperBound(0)


                    If NP >= 0 Then
                        For i = 0 To NP
                            IrowCounter += 1
                            If DGV_PLATES.Item(0, IrowCounter).Value = "1" Then
                                UpdateMyGraphsPY_PLATE(DS(iDS).PileSupports(0).MyRes.MyPlates(i).MyPY(iSTG), "Plate " & i + 1)
                            End If

                        Next
                    End If
                End If

                ' With load on X, the settlement axis Y is fixed to 0..Settlement_Ymax and
                ' reversed, so larger settlement is drawn lower.
                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.MaxAuto = False

                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.MaxAuto = True
                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.Min = 0
                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.Max = DS(iDS).Stages(iSTG).HelicalSettings.Settlement_Ymax
                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.IsReverse = True
            Else
                IrowCounter = -1
                If DS(iDS).PileSupports(0).MyRes.MyTipPlate IsNot Nothing Then

                    IrowCounter += 1
                    If DGV_PLATES.Item(0, IrowCounter).Value = "1" Then
                        UpdateMyGraphsYP_PLATES(DS(iDS).PileSupports(0).MyRes.MyTipPlate.MyPY(iSTG), "Tip bearing")
                    End If

                End If

                If DS(iDS).PileSupports(0).MyRes.MyPlates IsNot Nothing Then
                    Dim NP As Integer = DS(iDS).PileSupports(0).MyRes.MyPlates.GetUpperBound(0)

                    If NP >= 0 Then
                        For i = 0 To NP
                            IrowCounter += 1
                            If DGV_PLATES.Item(0, IrowCounter).Value = "1" Then
                                UpdateMyGraphsYP_PLATES(DS(iDS).PileSupports(0).MyRes.MyPlates(i).MyPY(iSTG), "Plate " & i + 1)
                            End If

                        Next
                    End If
                End If

                ' With settlement on X, that axis is fixed to 0..Settlement_Ymax and Y is no
                ' longer reversed.
                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.MaxAuto = False

                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.MaxAuto = True
                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.Min = 0
                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.Max = DS(iDS).Stages(iSTG).HelicalSettings.Settlement_Ymax

                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.MajorUnit = ZedGraph.DateUnit.Month
                CVP_TIP.GraphControl.GraphPane.XAxis.Scale.MinorUnit = ZedGraph.DateUnit.Year
                CVP_TIP.GraphControl.GraphPane.YAxis.Scale.IsReverse = False
            End If
            CVP_TIP.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Puts P first, so load is on X, matching the checked branch of UpdateMyGraphPlates.
    ''' </summary>
    Private Sub UpdateMyGraphsPY_PLATE(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef MyName As String)
        If PY.P.Count > 0 Then
            GenSymb += 1
            CurvI += 1
            If CurvI > 50 Then CurvI = 0
            Dim MyColor As Drawing.Color = Drawing.Color.FromArgb(GenSymb * 15, CurvI * 5, CurvI)
            If GenSymb = 11 Then GenSymb = 0
            Dim CC As New correlationControl.GraphCurve(MyName, MyColor, PY.P, PY.y)
            CC.ShowMarker = True
            CC.Symbol = GenSymb

            CVP_TIP.addCurve(CC, True)
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Ctrl and C arrive as separate KeyDown events, so Ctrl is remembered in control_pressed until
    ''' its KeyUp, and C copies only while that flag is set.
    ''' </summary>
    Private Sub CVP_PY_LAT_KeyDown(sender As Object, e As KeyEventArgs) Handles CVP_PY_LAT.KeyDown
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.RControlKey Then
            control_pressed = True
        End If

        If e.KeyCode = Keys.C And control_pressed = True Then

            pastetoClipboard_Lat(MOD_3D_Project.Project3D.DesignSections)
        End If

    End Sub

    Private Sub CVP_PY_LAT_Keyup(sender As Object, e As KeyEventArgs) Handles CVP_PY_LAT.KeyUp
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.RControlKey Then
            control_pressed = False
        End If

    End Sub

    Private Sub pastetoClipboard_Lat(ByRef DS() As MOD_DesignSection.DesignSection)
        Dim I1 As Integer = CBX_DES.SelectedIndex
        Dim I2 As Integer = CBX_Stage.SelectedIndex
        ' The flag is cleared here so the next copy needs a fresh Ctrl press.
        control_pressed = False

        Dim maxNumPoint As Integer = 0
        If DS(I1).IsCalculated = True AndAlso DS(I1).Stages(I2).IsCalculated = True Then
            ' One list per lateral spring; unflagged springs keep empty lists and add nothing to
            ' any line.
            Dim lista(DS(I1).PileSupports(0).MyRes.PYlateralSprings.Count - 1) As List(Of String)
            For i = 0 To DS(I1).PileSupports(0).MyRes.PYlateralSprings.Count - 1
                lista(i) = New List(Of String)

                If DGV_LAT.Item(0, i).Value = "1" Then

                    Dim MyName As String = "El" & Math.Round(DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).POS, 3)
                    lista(i).Add("u" & MyName & "    " & "F" & MyName & "    ")

                    ' Counts only data points; the header is the extra entry, which is why the
                    ' join loop runs to maxNumPoint inclusive.
                    maxNumPoint = Math.Max(maxNumPoint, DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).P.Count)

                    For k = 0 To DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).P.GetUpperBound(0)
                        lista(i).Add(DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).y(k) & "    " & DS(I1).PileSupports(0).MyRes.PYlateralSprings(i).P(k) & "    ")

                    Next

                End If
            Next
            Dim string1 As String = ""
            For k = 0 To maxNumPoint
                For i = 0 To lista.Count - 1
                    ' A flagged spring that has run out of points is padded with spaces, keeping
                    ' later columns roughly aligned. An unflagged spring's empty list adds
                    ' nothing.
                    If k <= lista(i).Count - 1 Then
                        string1 = string1 & lista(i).Item(k)
                    ElseIf lista(i).Count > 0 Then
                        string1 = string1 & "        "
                    End If
                Next
                string1 = string1 & Environment.NewLine
            Next
            Clipboard.SetText(string1)

        End If
    End Sub

    ''' <summary>
    ''' Runs the same clipboard copy as Ctrl+C on the lateral graph.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        pastetoClipboard_Lat(MOD_3D_Project.Project3D.DesignSections)
    End Sub
End Class
