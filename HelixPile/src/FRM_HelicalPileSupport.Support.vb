' The pile routines of FRM_HelicalPileSupport: filling the form from a pile
' (UpdateSupportForm, UpdateResults, UpdateDataGridsFromPileType) and reading it back (GetSupport).
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileResults
Partial Public Class FRM_HelicalPileSupport

    ' GeneralType of each HsectionType position: helix, non-helical, stone column.
    Private Shared ReadOnly TypeOfPosition() As Integer = {Helical_Pile.GeneralType_HELICAL, Helical_Pile.GeneralType_PILE, Helical_Pile.GeneralType_STONECOLUMN}

    ' Selects item i of C, clamped to the list; an empty list stays unselected.
    Private Shared Sub SelectClamped(C As ComboBox, i As Integer)
        If C.Items.Count > 0 Then C.SelectedIndex = Math.Min(Math.Max(i, 0), C.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' Fills the form from pile P at stage CurStage. MySPTemp takes P's settings (the grids and the
    ''' drawings work on it); the FHWA codes are kept there because their lists write only to it.
    ''' </summary>
    Private Sub UpdateSupportForm(ByVal P As Helical_Pile, ByVal CurStage As Integer, ByVal MyRes As Object)
        If MyRes IsNot Nothing Then MyresRef = MyRes
        P.CopySupport(P, MySPTemp, False, True)
        MySPTemp.MyFins = P.MyFins
        LAB_Windex.Text = P.Name
        Try
            CHK_Active.Checked = P.IsActive(CurStage)
            CHK_IncludePostTensioning.Checked = P.IsPrestressed(CurStage)
            TXT_postTensionedF.Text = P.Prestress(CurStage)
            TXT_Pr2.Text = P.IsActive.GetUpperBound(0)
        Catch ex As Exception
            CHK_Active.Checked = True
            TXT_postTensionedF.Text = 0
        End Try
        TXT_Pr1.Text = 0
        TXT_postTensionedF.Enabled = CHK_IncludePostTensioning.Checked
        CBX_Permanent.SelectedIndex = If(P.IsPermanent, 1, 0)
        CHK_IsNonRedundant.Checked = P.IsNotRedundant
        ' The head, angle and lengths are shown on all three type pages.
        For Each T As TextBox In {TXT_X, NH_TXT_X, TXT_X3} : T.Text = P.X : Next
        For Each T As TextBox In {TXT_Z, NH_TXT_Z, TXT_Z3} : T.Text = P.Z : Next
        For Each T As TextBox In {TXT_Angle, NH_TXT_Angle, TXT_alphaSC} : T.Text = P.Angle : Next
        For Each T As TextBox In {TXT_Lfree, NH_TXT_Lfree, TXT_LfreeSC} : T.Text = P.Lfree : Next
        TXT_Lfix.Text = P.Lfix : NH_TXT_Lfix.Text = P.Lfix
        SelectClamped(CBX_Index, P.Index)
        TXT_Lexternal.Text = P.Lexternal
        TXT_Lrc.Text = P.LrcONLY
        CHK_ShaftIsGrouted.Checked = P.ShaftIsGrouted
        CHK_ShaftGroutLimitLength.Checked = P.ShaftGroutLimitLength
        TXT_Dgrout.Text = P.ShaftGroutDiameter
        TXT_ShaftGrout_Offset.Text = P.ShaftGrout_Offset
        ' The install method is stored one higher than the list index.
        SelectClamped(CBX_PileTypeMethod, Math.Max(P.PileInstallMethod, 1) - 1)
        SelectClamped(CBX_DrivenConcType, P.PrecastTypeDriven)
        SelectClamped(CBX_PlugCondition, P.PileTipPlugCondition)
        SelectClamped(CBX_PileTypeDD, P.PileTypeDD)
        CHK_UseBell.Checked = P.UseBelledCaisson
        SelectClamped(CBX_FHWA_DBCODE, P.DeepFoundationTypeCode)
        SelectClamped(CBX_TipTreatment, P.PileTipTreatment)
        SelectClamped(CBX_DriveSequence, P.DriveSequenceCode)
        SelectClamped(CBX_DriveSequence2, P.DriveSequence2Code)
        SelectClamped(CBX_ConcretePlacement, P.ConcretePlacementMethod)
        SelectClamped(CBX_BottomCleanOut, P.BottomCleanOutMethod)
        CHK_UserUnbraced.Checked = P.UseCustomUnbraced
        TXT_LuH.Enabled = P.UseCustomUnbraced : TXT_LuV.Enabled = P.UseCustomUnbraced
        TXT_LuH.Text = P.LuH : TXT_LuV.Text = P.LuV
        TXT_kUnbraced.Text = P.kUnbraced
        CHK_UnbracedMainShaft.Checked = P.UnbracedMainShaftDoNotUse
        CHK_IncludeCorrosion.Checked = P.UseProtection
        SelectClamped(CBX_ProtectType, P.ProtectionType)
        TXT_Tprotect.Text = P.Tgalvanize
        If Not P.IsHelical Then UpdateDataGridsFromPileType(P.GeneralType, MySPTemp)
        GraphicsUpdate()
    End Sub

    ''' <summary>
    ''' Rebuilds the section grid of pile type GType (non-helical: DataGridView1, stone column:
    ''' DGV_SC) from P.Li: one row per section with its length, section name and taper flag.
    ''' Helical piles have no section grid.
    ''' </summary>
    Friend Sub UpdateDataGridsFromPileType(ByVal GType As Integer, ByRef P As Helical_Pile)
        If GType = Helical_Pile.GeneralType_HELICAL Then Exit Sub
        Dim SC As Boolean = (GType = Helical_Pile.GeneralType_STONECOLUMN)
        Dim D As DataGridView = If(SC, DGV_SC, DataGridView1)
        Dim C As DataGridViewComboBoxColumn = If(SC, COL_STONEC, DGV_Section)
        enableChanges = False
        D.Rows.Clear()
        For Each L As Lsection In P.Li
            Dim sec As Object = Nothing
            If C.Items.Count > 0 Then sec = C.Items(Math.Min(Math.Max(L.NonHelicalIndex, 0), C.Items.Count - 1))
            D.Rows.Add(L.dL, sec, "Edit", L.IsTampered)
        Next
        enableChanges = True
        If SC Then UpdateCheckboxStatusStoneC(D) Else UpdateCheckboxStatus()
    End Sub

    ''' <summary>
    ''' Shows the stage results of MyRes (a HelicalPileResults). With no results for the stage the
    ''' fields keep their "N/C" text.
    ''' </summary>
    Private Sub UpdateResults(ByVal P As Helical_Pile, ByVal CurStage As Integer, ByVal MyRes As Object)
        Dim R As HelicalPileResults = TryCast(MyRes, HelicalPileResults)
        If R Is Nothing Then Exit Sub
        Dim rF As Integer = Project3D.GeneralInfo.RoundF, rM As Integer = Project3D.GeneralInfo.RoundM
        Try
            If Not R.ResultsExist(CurStage) Then Exit Sub
            TXT_Paxial.Text = Math.Round(R.Fx(CurStage), rF)
            TXT_M.Text = Math.Round(R.M(CurStage), rM)
            TXT_Flat.Text = Math.Round(R.Flat(CurStage), rF)
            If P.S > 0 Then TXT_FlatLF.Text = Math.Round(R.Flat(CurStage) / P.S, rF)
            TXT_Pult.Text = Math.Round(R.Pult(CurStage), rF)
            TXT_Pall.Text = Math.Round(R.Pall(CurStage), rF)
            TXT_StressCheck.Text = Math.Round(R.StressCheck(CurStage), 3)
            TXT_PultGEO.Text = Math.Round(R.PultGEO(CurStage), rF)
            TXT_PallGEO.Text = Math.Round(R.PallGEO(CurStage), rF)
            TXT_PultGEOten.Text = Math.Round(R.PultGEOtension(CurStage), rF)
            TXT_PallGEOten.Text = Math.Round(R.PallGEOtension(CurStage), rF)
            TXT_PultSTR.Text = Math.Round(R.PultSTR(CurStage), rF)
            TXT_PallSTR.Text = Math.Round(R.PallSTR(CurStage), rF)
            TXT_PultSTR_T.Text = Math.Round(R.PultSTRtension(CurStage), rF)
            TXT_PallSTR_T.Text = Math.Round(R.PallSTRtension(CurStage), rF)
            TXT_MxULT.Text = Math.Round(R.MxULT(CurStage), rM)
            TXT_MxALL.Text = Math.Round(R.MxALL(CurStage), rM)
            LAB_FSgeoUSED.Text = Math.Round(R.FS_GEO(CurStage), 2)
            LAB_FS_STRused.Text = Math.Round(R.FS_ULT(CurStage), 2)
            TXT_GeoCalc.Text = R.CapGEOcalc(CurStage)
            TXT_STR_Calc.Text = R.CapSTRcalc(CurStage)
            TXT_lossZinc.Text = Math.Round(R.TlossProtect(CurStage), 3)
            TXT_lossSteel.Text = Math.Round(R.TlossSteel(CurStage), 3)
            TXT_LuResult.Text = Math.Round(R.Lunbraced(CurStage), 2)
            If R.TorqueIsCalculated Then TXT_Torque.Text = Math.Round(R.TorqueRequired, rM)
            ' Capacity against depth.
            DGV.Rows.Clear()
            For i As Integer = 0 To R.Zdepth.GetUpperBound(0)
                DGV.Rows.Add(Math.Round(R.Zdepth(i), 2), Math.Round(R.FdepthCOMP(i), rF), Math.Round(R.FdepthTEN(i), rF))
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the form into pile P for stage MyN. The head, angle and lengths come from the page of
    ''' the chosen pile type; sections, bell and FHWA codes come from MySPTemp. CDbl throws on text
    ''' that is not numeric.
    ''' </summary>
    Private Sub GetSupport(ByRef P As Helical_Pile, ByVal MyN As Integer)
        Dim k As Integer = Math.Max(HsectionType.SelectedIndex, 0)
        Dim tX As TextBox() = {TXT_X, NH_TXT_X, TXT_X3}, tZ As TextBox() = {TXT_Z, NH_TXT_Z, TXT_Z3}
        Dim tA As TextBox() = {TXT_Angle, NH_TXT_Angle, TXT_alphaSC}, tL As TextBox() = {TXT_Lfree, NH_TXT_Lfree, TXT_LfreeSC}
        P.GeneralType = TypeOfPosition(k)
        P.X = CDbl(tX(k).Text) : P.Z = CDbl(tZ(k).Text) : P.Angle = CDbl(tA(k).Text) : P.Lfree = CDbl(tL(k).Text)
        Select Case k
            Case 0
                P.Lfix = CDbl(TXT_Lfix.Text)
                P.Index = Math.Max(CBX_Index.SelectedIndex, 0)
                P.Lexternal = CDbl(TXT_Lexternal.Text)
                P.LrcONLY = CDbl(TXT_Lrc.Text)
                P.ShaftIsGrouted = CHK_ShaftIsGrouted.Checked
                P.ShaftGroutLimitLength = CHK_ShaftGroutLimitLength.Checked
                P.ShaftGroutDiameter = CDbl(TXT_Dgrout.Text)
                P.ShaftGrout_Offset = CDbl(TXT_ShaftGrout_Offset.Text)
            Case 1
                P.Lfix = CDbl(NH_TXT_Lfix.Text)
            Case 2
                ' A stone column is as long as its sections; Lfix is what lies below Lfree.
                P.Lfix = Math.Max(MySPTemp.Li.Sum(Function(L) CDbl(L.dL)) - P.Lfree, 0)
        End Select
        If k > 0 Then
            P.Li.Clear()
            For Each L As Lsection In MySPTemp.Li
                P.Li.Add(L.clone)
            Next
        End If
        P.UseBelledCaisson = MySPTemp.UseBelledCaisson
        P.BelledDiam = MySPTemp.BelledDiam : P.BelledHeight = MySPTemp.BelledHeight : P.BelledTbase = MySPTemp.BelledTbase
        If P IsNot MySP Then P.MyFins = PileFinArrangement.CloneList(MySP.MyFins)
        P.IsPermanent = (CBX_Permanent.SelectedIndex = 1)
        P.IsNotRedundant = CHK_IsNonRedundant.Checked
        ' A stored 0 shows as entry 0 too, so it is kept unless the user picks another entry.
        If CBX_PileTypeMethod.SelectedIndex >= 0 AndAlso CBX_PileTypeMethod.SelectedIndex <> Math.Max(P.PileInstallMethod, 1) - 1 Then P.PileInstallMethod = CBX_PileTypeMethod.SelectedIndex + 1
        If CBX_DrivenConcType.SelectedIndex >= 0 Then P.PrecastTypeDriven = CBX_DrivenConcType.SelectedIndex
        P.PileTipPlugCondition = Math.Max(CBX_PlugCondition.SelectedIndex, 0)
        P.PileTypeDD = Math.Max(CBX_PileTypeDD.SelectedIndex, 0)
        P.DeepFoundationTypeCode = MySPTemp.DeepFoundationTypeCode
        P.PileTipTreatment = MySPTemp.PileTipTreatment
        P.DriveSequenceCode = MySPTemp.DriveSequenceCode
        P.DriveSequence2Code = MySPTemp.DriveSequence2Code
        P.ConcretePlacementMethod = MySPTemp.ConcretePlacementMethod
        P.BottomCleanOutMethod = MySPTemp.BottomCleanOutMethod
        P.UseCustomUnbraced = CHK_UserUnbraced.Checked
        P.LuH = CDbl(TXT_LuH.Text) : P.LuV = CDbl(TXT_LuV.Text)
        P.kUnbraced = CDbl(TXT_kUnbraced.Text)
        P.UnbracedMainShaftDoNotUse = CHK_UnbracedMainShaft.Checked
        P.UseProtection = CHK_IncludeCorrosion.Checked
        P.ProtectionType = Math.Max(CBX_ProtectType.SelectedIndex, 0)
        P.Tgalvanize = CDbl(TXT_Tprotect.Text)
        ' Activation and post-tensioning go to this stage, all stages or the stage range chosen.
        Dim nMax As Integer = P.IsActive.GetUpperBound(0)
        If P.IsPrestressed Is Nothing OrElse P.IsPrestressed.GetUpperBound(0) < nMax Then ReDim Preserve P.IsPrestressed(nMax)
        If P.Prestress Is Nothing OrElse P.Prestress.GetUpperBound(0) < nMax Then ReDim Preserve P.Prestress(nMax)
        Dim n1 As Integer = MyN, n2 As Integer = MyN
        If RB_PrestALL.Checked Then n1 = 0 : n2 = nMax
        If RB_PrestFromTo.Checked Then n1 = Math.Max(CInt(TXT_Pr1.Text), 0) : n2 = Math.Min(CInt(TXT_Pr2.Text), nMax)
        For s As Integer = n1 To n2
            P.IsActive(s) = CHK_Active.Checked
            P.IsPrestressed(s) = CHK_IncludePostTensioning.Checked
            P.Prestress(s) = If(CHK_IncludePostTensioning.Checked, CDbl(TXT_postTensionedF.Text), 0)
        Next
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetValues = True
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Hide()
    End Sub

    ''' <summary>As in the support dialog: the pile's calculation report of this stage, once the section is calculated.</summary>
    Private Sub BTN_ShowCalcs_Click(sender As Object, e As EventArgs) Handles BTN_ShowCalcs.Click
        If DesignSections(nSectionCur).IsCalculated Then
            Try
                Dim CalcForm As New FRM_XMLcalcReview(nSectionCur, MyresRef.MyXML(MyStage1), XMLcalcDirectory, "calc.html")
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ":  Error generating report")
            End Try
        End If
    End Sub

    ''' <summary>The helical section editor on the pile's section; the list then shows the edited sections.</summary>
    Private Sub RBTN_EditSection_Click(sender As Object, e As EventArgs) Handles RBTN_EditSection.Click
        Dim FRM As New FRM_Helical(Math.Max(CBX_Index.SelectedIndex, 0), nSectionCur)
        UpdateHelicalAnchorList()
    End Sub

    Private Sub BTN_ToolLuV_Click(sender As Object, e As EventArgs) Handles BTN_ToolLuV.Click
        CNTM_LuV.Show(BTN_ToolLuV, BTN_ToolLuV.Width, 0)
    End Sub

    ''' <summary>The preset's Tag is Lu in ft; a metric project takes it in m.</summary>
    Private Sub VerySoftSoilLu20FtToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VerySoftSoilLu20FtToolStripMenuItem.Click, SoftSoilLu15FtToolStripMenuItem.Click,
        MediumSoilLuToolStripMenuItem.Click, VeryStiffSoilLu5FtToolStripMenuItem.Click
        Dim mydim As Double = sender.tag
        If GeneralInfo.UnitSystem > 1 Then mydim = Math.Round(mydim * ft_m, 3)
        TXT_LuV.Text = mydim
    End Sub
End Class
