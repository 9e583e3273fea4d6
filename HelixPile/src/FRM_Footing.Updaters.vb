' The footing form's remaining fillers (piles, linear loads, shape image, slab strips) and GetMyForm, the reverse of UpdateMyForm.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_3D_Project.MOD_Footings

Partial Friend Class FRM_Footing
    ''' <summary>One row per pile of F, in the column order of DGV_PILES (the 6th column is the edit button).</summary>
    Private Sub UpdatePileGrid(ByRef F As MOD_Footings.Footing, ByRef DGV As DataGridView)
        DGV.Rows.Clear()
        For Each FP In F.Piles
            DGV.Rows.Add(FP.MyPile.MyPile.Name, FP.localX, FP.localY, Math.Round(FP.MyPile.MyPile.GetLength, 3), FP.localROT, Nothing,
                         FP.UserPY.PX, FP.UserPY.PY, FP.UserPY.PZ, FP.EmbedmentIntoCap, FP.UseHeaderPlate, FP.PlateB, FP.PlateT)
        Next
    End Sub

    ''' <summary>One row per linear load of F: its name (the last column is the edit button).</summary>
    Private Sub UpdateLinearLoadGroupGrid(ByRef F As MOD_Footings.Footing, ByRef DGV As DataGridView)
        DGV.Rows.Clear()
        For Each L In F.MyLinearLoads
            DGV.Rows.Add(L.Name)
        Next
    End Sub

    ''' <summary>The shape split button shows the picture of the toggle button of the chosen shape.</summary>
    Private Sub UpdateShapeImg(ByVal MyShape As Integer)
        Dim T As Elegant.Ui.ToggleButton = Nothing
        Select Case MyShape
            Case FootingShape.Rectangular : T = TOG_SHAPE_RECT
            Case FootingShape.Circular : T = TOG_SHAPE_CIRC
            Case FootingShape.Triangular : T = TOG_SHAPE_TRIG
            Case FootingShape.Hexagonal : T = TOG_SHAPE_HEX
            Case FootingShape.Octagonal : T = TOG_SHAPE_OCT
            Case FootingShape.User : T = TOG_SHAPE_USER
        End Select
        If T Is Nothing Then Exit Sub
        SPLT_SHAPE.DefaultLargeImage = T.DefaultLargeImage
        SPLT_SHAPE.DefaultSmallImage = T.DefaultSmallImage
    End Sub

    ''' <summary>
    ''' Shows the preferred slab reinforcements of F (the footing copy tempFT) in the bar options: bars, spacings and
    ''' covers of the three layers that UpdateSlabReinfGeneral does not fill, the top xx cover and the pile strip mode.
    ''' </summary>
    Private Sub UpdateSlabStripFormData(ByRef F As MOD_Footings.Footing)
        Dim PR = F.PreferredReinforcements
        TXT_Ctop_XX.Text = PR.RTOPxx.C
        SetRebarLayer(PR.RTOPyy, CBX_Rtop_yy, TXT_RTOP_S_yy, TXT_Ctop_yy)
        SetRebarLayer(PR.RBOTxx, CBX_Rbot_xx, TXT_RBOT_S_xx, TXT_CBot_XX)
        SetRebarLayer(PR.RBOTyy, CBX_Rbot_yy, TXT_RBOT_S_yy, TXT_Cbot_YY)
        CHK_UseSameBars.Checked = PR.UseSameOnAll
        CBX_PileCapStripMode.SelectedIndex = Math.Max(0, Math.Min(PR.PileCapStripMode, CBX_PileCapStripMode.Items.Count - 1))
        TXT_PileStripSize.Text = PR.PileCapWidthUser
        PAN_UserPileStripSize.Visible = (CBX_PileCapStripMode.SelectedIndex = CBX_PileCapStripMode.Items.Count - 1)
    End Sub
    Private Sub SetRebarLayer(ByRef R As ReinforcementSet, ByRef CBX As ComboBox, ByRef TXT_S As TextBox, ByRef TXT_C As TextBox)
        CBX.Items.Clear()
        UploadARebarCBX(CBX, Rebars(), DesignSections(nSectionCur).SizeStandard, 0)
        If R Is Nothing Then Exit Sub
        If R.R.Name IsNot Nothing Then CBX.SelectedIndex = CBX.Items.IndexOf(R.R.Name)
        TXT_S.Text = R.Space
        TXT_C.Text = R.C
    End Sub

    ''' <summary>One row per slab strip of F: its end points, width, pile-strip flag and the reinforcement of its first segment.</summary>
    Private Sub UpdateDVG_SlabStrips(ByRef DGV As DataGridView, ByRef F As MOD_Footings.Footing)
        DGV.Rows.Clear()
        Dim MyI As ProjectInformation = DesignSections(nSectionCur).ProjectInfo
        For Each S In F.SlabStrips
            Dim Rt As String = "N/A", Rb As String = "N/A", Pt As String = "N/A", Pb As String = "N/A"
            If S.Strips.Count > 0 Then
                With S.Strips(0)
                    Rt = .GetReinfDescribeTop(MyI) : Rb = .GetReinfDescribebot(MyI)
                    Pt = .GetPlacedReinforcementDescribeTop : Pb = .GetPlacedReinforcementDescribeBottom
                End With
            End If
            DGV.Rows.Add(S.N1.X, S.N1.Y, S.N2.X, S.N2.Y, S.Width, If(S.IsPileStrip, "1", "0"), Rt, Rb, Pt, Pb)
        Next
    End Sub

    ''' <summary>
    ''' Writes the form back into F: the reverse of UpdateMyForm. Stage values go to the stages chosen with the
    ''' RB_Prest* options (this stage MyN when none is chosen); the piles, loads, springs and perimeter of the copy
    ''' tempFT (which the editor's buttons change) to F, with the pile rows; the slab strip rows and bar options
    ''' (kept on tempFT) to F's strips and preferred reinforcements.
    ''' </summary>
    Private Sub GetMyForm(ByRef F As MOD_Footings.Footing, ByVal MyN As Integer)
        F.Name = TXT_Name.Text
        F.x = CDbl(TXT_X.Text) : F.y = CDbl(TXT_Y.Text) : F.z = CDbl(TXT_Z.Text)
        F.T = CDbl(TXT_T.Text) : F.L = CDbl(TXT_L.Text)
        F.Bx = CDbl(TXT_Bx.Text) : F.By = CDbl(TXT_By.Text)
        F.r = CDbl(TXT_Radius.Text) : F.chamfer = CDbl(TXT_Chamfer.Text)
        F.Dx = CDbl(TXT_DX.Text) : F.Dy = CDbl(TXT_DY.Text) : F.Dyw = CDbl(TXT_Dyw.Text)
        F.nMin = CDbl(TXT_Nmin.Text)
        F.THETA = CDbl(TXT_Theta.Text)
        F.ElasticityEquation = CBX_ElasticityEQ.SelectedIndex
        F.PileCapLatLoadSharePercent = CDbl(TXT_PercentLatPileCap.Text)
        F.TreatAsPileRaft = CHK_TreatAsPileRaft.Checked
        F.IgnorePileCapWeight = CHK_IgnorePileCapWeight.Checked
        F.RigidPerimeterConnection = CHK_rigidPerimeter.Checked
        F.MaterialType = CBX_MaterialType.SelectedIndex
        F.SteelMatIndex = Math.Max(0, CBX_STEEL_MATERIAL.SelectedIndex)
        F.IsSurface = CHK_Surface.Checked
        F.PilesAreFixed = CHK_PilesAreFixed.Checked

        If TOG_SHAPE_RECT.Pressed Then F.Shape = FootingShape.Rectangular
        If TOG_SHAPE_CIRC.Pressed Then F.Shape = FootingShape.Circular
        If TOG_SHAPE_TRIG.Pressed Then F.Shape = FootingShape.Triangular
        If TOG_SHAPE_HEX.Pressed Then F.Shape = FootingShape.Hexagonal
        If TOG_SHAPE_OCT.Pressed Then F.Shape = FootingShape.Octagonal
        If TOG_SHAPE_USER.Pressed Then F.Shape = FootingShape.User

        ' The group modes are stored one lower than their list position.
        F.VerticalGroupMode = CBX_AxialPfactors.SelectedIndex - 1
        F.LateralGroupMode = CBX_LateralPY.SelectedIndex - 1
        F.ConcMatIndex = Math.Max(0, CBX_ConcreteMat.SelectedIndex)
        F.LoadingMode = Math.Max(0, CBX_LoadingType.SelectedIndex)
        F.PileRaftPileMethod = Math.Max(0, CBX_PileRaftPileMethods.SelectedIndex)
        F.PileRaftSoilSpringMethod = Math.Max(0, CBX_PileRaftSoilSpringMethod.SelectedIndex)
        F.PileRaftLateralResMethod = Math.Max(0, CBX_lateralResMethod.SelectedIndex)
        F.RebarMatIndex = Math.Max(0, CBX_RebarMat.SelectedIndex)
        F.TreatAsSlab = CHK_TreatAsSlab.Checked
        F.Hwalls = CDbl(TXT_SideWall_H.Text) : F.Twalls = CDbl(TXT_SideWall_T.Text)
        F.UseSideWalls = CHK_SideWalls.Checked

        'Stage values
        Dim nMax As Integer = F.IsActive.GetUpperBound(0)
        Dim i1 As Integer = MyN, i2 As Integer = MyN
        If RB_PrestALL.Checked Then
            i1 = 0 : i2 = nMax
        ElseIf RB_PrestFromTo.Checked Then
            i1 = Math.Max(0, CInt(TXT_Pr1.Text)) : i2 = Math.Min(CInt(TXT_Pr2.Text), nMax)
        End If
        If F.Torsion Is Nothing OrElse F.Torsion.GetUpperBound(0) < nMax Then ReDim Preserve F.Torsion(nMax)
        For i As Integer = i1 To i2
            F.P(i) = CDbl(TXT_P.Text)
            F.Vx(i) = CDbl(TXT_Fx.Text) : F.Vy(i) = CDbl(TXT_Fy.Text)
            F.Mx(i) = CDbl(TXT_Mxx.Text) : F.Myy(i) = CDbl(TXT_Myy.Text)
            F.Torsion(i) = CDbl(TXT_Torsion.Text)
            F.IsActive(i) = CHK_Active.Checked
            F.AverageLoad(i) = CHK_Average_Load.Checked
            F.TreatAsPointLoad(i) = CHK_Treat_As_PointLoad.Checked
        Next

        'Piles, loads, springs and the perimeter as the editor's buttons left them on the copy,
        'then the pile rows in grid order
        F.Piles = tempFT.Piles : F.MyLoads = tempFT.MyLoads : F.MyAreaLoads = tempFT.MyAreaLoads
        F.MyLinearLoads = tempFT.MyLinearLoads : F.RestrainSlabSprings = tempFT.RestrainSlabSprings
        F.UserPerimeter = tempFT.UserPerimeter
        GetPileGrid(F)
        F.ResetPileXYZ(Project3D)
        For Each FP In F.Piles
            If FP.MyPile.IsHelical() Then FP.MyPile.MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
        Next

        'Slab strips and preferred bars, from the copy
        GetPreferredBars()
        GetSlabStripGrid()
        F.PreferredReinforcements = tempFT.PreferredReinforcements.Clone
        F.SlabStrips.Clear()
        For Each S In tempFT.SlabStrips
            F.SlabStrips.Add(S.Clone)
        Next
        F.GenerateSlabStripGlobalCoordinates()
    End Sub
    ''' <summary>The pile grid's rows into the piles of F, in grid order.</summary>
    Private Sub GetPileGrid(ByRef F As MOD_Footings.Footing)
        For i As Integer = 0 To Math.Min(DGV_PILES.Rows.Count, F.Piles.Count) - 1
            Dim C = DGV_PILES.Rows(i).Cells, FP = F.Piles(i)
            FP.MyPile.MyPile.Name = CStr(C(COL_NAME.Index).Value)
            FP.localX = CDbl(C(COL_X.Index).Value) : FP.localY = CDbl(C(COL_Y.Index).Value)
            FP.localROT = CDbl(C(COL_ROT.Index).Value)
            FP.UserPY.PX = CDbl(C(COL_Px.Index).Value) : FP.UserPY.PY = CDbl(C(COL_Py.Index).Value) : FP.UserPY.PZ = CDbl(C(COL_Pz.Index).Value)
            FP.EmbedmentIntoCap = CDbl(C(COL_Embed.Index).Value)
            FP.UseHeaderPlate = CBool(C(CHK_USE_PLATE.Index).Value)
            FP.PlateB = CDbl(C(COL_PLATE_B.Index).Value) : FP.PlateT = CDbl(C(COL_PLATE_T.Index).Value)
        Next
    End Sub

    ''' <summary>The bar options (Step 3) into the preferred reinforcements of the copy tempFT.</summary>
    Private Sub GetPreferredBars()
        Dim PR = tempFT.PreferredReinforcements
        GetRebarLayer(PR.RTOPxx, CBX_Rtop_xx, TXT_RTOP_S_xx, TXT_Ctop_XX)
        GetRebarLayer(PR.RTOPyy, CBX_Rtop_yy, TXT_RTOP_S_yy, TXT_Ctop_yy)
        GetRebarLayer(PR.RBOTxx, CBX_Rbot_xx, TXT_RBOT_S_xx, TXT_CBot_XX)
        GetRebarLayer(PR.RBOTyy, CBX_Rbot_yy, TXT_RBOT_S_yy, TXT_Cbot_YY)
        PR.UseSameOnAll = CHK_UseSameBars.Checked
        PR.PileCapStripMode = Math.Max(0, CBX_PileCapStripMode.SelectedIndex)
        PR.PileCapWidthUser = CDbl(TXT_PileStripSize.Text)
    End Sub

    ''' <summary>The slab strip rows (Step 5) into the strips of the copy tempFT, in grid order.</summary>
    Private Sub GetSlabStripGrid()
        For i As Integer = 0 To Math.Min(DGV_R.Rows.Count, tempFT.SlabStrips.Count) - 1
            Dim C = DGV_R.Rows(i).Cells, S = tempFT.SlabStrips(i)
            S.N1.X = CDbl(C(COL_R_x1.Index).Value) : S.N1.Y = CDbl(C(COL_R_y1.Index).Value)
            S.N2.X = CDbl(C(COL_R_x2.Index).Value) : S.N2.Y = CDbl(C(COL_R_y2.Index).Value)
            S.Width = CDbl(C(COL_R_Width.Index).Value)
            S.IsPileStrip = (CStr(C(COR_R_PileStrip.Index).Value) = "1")
        Next
    End Sub

    Private Sub GetRebarLayer(ByRef R As ReinforcementSet, ByRef CBX As ComboBox, ByRef TXT_S As TextBox, ByRef TXT_C As TextBox)
        If CBX.SelectedIndex >= 0 Then R.R = RebarFrom(Rebars(), CBX.Text)
        R.Space = CDbl(TXT_S.Text)
        R.C = CDbl(TXT_C.Text)
    End Sub
End Class
