Public Class FRM_LateralPileAnalysis

    ''' <summary>
    ''' Loads the chosen stage's lateral assumptions into the controls and adds unit suffixes to the
    ''' labels. It then blocks in ShowDialog until OK or Cancel hides the form. Only after OK are
    ''' the edited values written back and the calculated results reset.
    ''' </summary>
    Public Sub New(ByRef nDES As Integer, ByRef iST As Integer)

        InitializeComponent()

        'constructor
        UpdatePYpileData(MOD_3D_Project.DesignSections(nDES).Stages(iST).HelicalSettings.LateralAssume)

        COL_DX.HeaderText = COL_DX.HeaderText & " (" & MOD_3D_Project.GeneralInfo.UnitD & ")"

        COL_DEPTH.HeaderText = COL_DEPTH.HeaderText & " (" & MOD_3D_Project.GeneralInfo.UnitL & ")"

        LAB_DX1.Text = MOD_3D_Project.GeneralInfo.UnitD

        ShowDialog()

        ' GetValues stays False on Cancel or when the window is closed, so in those cases no
        ' design section is touched.
        If GetValues Then
            ' With apply-to-all, every design section gets the values at the same stage index iST.
            ' Whether other stages are also written depends on CHK_ALLSTAGES inside GetDS_PY.
            If CHK_ApplyToAll.Checked Then
                For i = 0 To MOD_3D_Project.DesignSections.GetUpperBound(0)

                    GetDS_PY(MOD_3D_Project.DesignSections(i), iST)

                Next

                MOD_DesignSection.ResetCalculatedDesignSection(MOD_3D_Project.DesignSections)
            Else

                GetDS_PY(MOD_3D_Project.DesignSections(nDES), iST)

                MOD_DesignSection.ResetCalculatedDesignSection(MOD_3D_Project.DesignSections(nDES), False)


            End If

        End If

    End Sub

    Private Sub CHK_Cyclic_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Cyclic.CheckedChanged

        PAN_CYCLIC.Visible = CHK_Cyclic.Checked

    End Sub

    ''' <summary>
    ''' Copies each stored assumption into its control. The debug box instead shows the shared
    ''' debugLateralAnalysis flag, which is not part of L.
    ''' </summary>
    Private Sub UpdatePYpileData(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions)

        CHK_Cyclic.Checked = L.IsCyclicLoading

        CHK_NonLinearPile.Checked = L.NonLinearPile

        TXT_NoCycles.Text = L.NoCycles

        CHK_ROTATION.Checked = L.HeadIsFixedForRotation

        CHK_UsePYmult.Checked = L.UsePYmultipliers

        CHK_SPT.Checked = L.EstimatePropertiesFromSPTOrCPT

        CHK_ReportDX.Checked = L.ReportAtDXlevel

        TXT_DXreport.Text = L.DXreport

        CHK_IgnoreGeorgiadis.Checked = L.IgnoreGeorgiadisCorrect

        CHK_Pdelta.Checked = L.IncludePdeltaEffects

        CHK_DebugActive.Checked = debugLateralAnalysis

        UpdateDXgrid(L, DGV)

        ' Row adding and deleting are enabled only after the grid is refilled. The resulting
        ' new-row placeholder is what GetDXgrid skips through IsNewRow.
        DGV.AllowUserToAddRows = True
        DGV.AllowUserToDeleteRows = True


        UpdatePYgrid(L, DGV_MULT)

        DGV_MULT.AllowUserToAddRows = True
        DGV_MULT.AllowUserToDeleteRows = True


        TXT_CustomTol.Text = L.CustomTolerancePercent
        CHK_UseCustomTol.Checked = L.UseCustomTolerance

    End Sub

    ''' <summary>
    ''' Builds a string matrix indexed (column, row) and passes it to GenerateGridFromString. Row
    ''' index 0 is left unset. For example, DX = {1.5, 3} gives dx(0,1)=0, dx(1,1)=1.5, dx(0,2)=1,
    ''' dx(1,2)=3.
    ''' </summary>
    Private Sub UpdateDXgrid(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef D As DataGridView)

        D.Rows.Clear()

        ' With no stored DX, the grid is left empty after the Clear above.
        If L.DX Is Nothing Then Exit Sub

        Dim dx(,) As String

        With L
            Dim nrows = .DX.GetUpperBound(0)

            ReDim dx(1, nrows + 1)

            For i = 0 To nrows
                dx(0, i + 1) = i
                dx(1, i + 1) = .DX(i)
            Next

            MOD_DesignSection.GenerateGridFromString(D, dx, False)

        End With


    End Sub

    Private Sub GetDXgrid(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef D As DataGridView)

        ' Clearing first means an empty grid leaves DX as Nothing rather than keeping the earlier
        ' values.
        L.DX = Nothing

        If D.Rows.Count = 0 Then Exit Sub


        With L

            ' i1 is the last filled index, so i1 + 1 is the count. For example, two data rows plus
            ' the new-row placeholder end with i1 = 1 and a two-element DX.
            Dim i1 = -1

            For i = 0 To D.Rows.Count - 1

                If D.Rows(i).IsNewRow Then
                    'nothing
                Else
                    i1 += 1

                    ReDim Preserve .DX(i1)

                    .DX(i1) = D.Item(0, i).Value
                End If

            Next

            ' Sorting is skipped when every row was the placeholder, because DX is still Nothing
            ' in that case.
            If i1 > -1 Then
                Mod_Math.Array_Sort(.DX, False)
            End If

        End With


    End Sub

    Private Sub UpdatePYgrid(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef D As DataGridView)

        D.Rows.Clear()

        If L.PYmult Is Nothing Then Exit Sub

        Dim pym(,) As String

        With L
            Dim nrows = .PYmult.GetUpperBound(0)

            ReDim pym(3, nrows + 1)

            For i = 0 To nrows
                pym(0, i + 1) = i
                pym(1, i + 1) = .PYmult(i).D
                pym(2, i + 1) = .PYmult(i).P
                pym(3, i + 1) = .PYmult(i).y
            Next

            MOD_DesignSection.GenerateGridFromString(D, pym, False)

        End With

    End Sub
    ''' <summary>
    ''' Rebuilds PYmult from columns 0, 1 and 2 of each real row, mapped to D, P and y. It follows
    ''' the same grow-by-one pattern as GetDXgrid.
    ''' </summary>
    Private Sub GetPYgrid(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef D As DataGridView)

        L.PYmult = Nothing

        If D.Rows.Count = 0 Then Exit Sub


        With L

            Dim i1 = -1

            For i = 0 To D.Rows.Count - 1

                If D.Rows(i).IsNewRow Then
                    'nothing
                Else
                    i1 += 1

                    ReDim Preserve .PYmult(i1)

                    .PYmult(i1).D = D.Item(0, i).Value
                    .PYmult(i1).P = D.Item(1, i).Value
                    .PYmult(i1).y = D.Item(2, i).Value

                End If

                .SortPYmult()

            Next


        End With


    End Sub

    ''' <summary>
    ''' Writes the form to one stage (iST), or to every stage when CHK_ALLSTAGES is checked.
    ''' GetPYpileData rereads the grids for each stage, so each stage receives its own newly built
    ''' arrays.
    ''' </summary>
    Private Sub GetDS_PY(ByRef DS As MOD_DesignSection.DesignSection, ByRef iST As Integer)

        Dim i0 = iST
        Dim i1 = iST
        If CHK_ALLSTAGES.Checked Then
            i0 = 0
            i1 = DS.Stages.Count - 1
        End If

        For iStage = i0 To i1
            With DS.Stages(iStage)
                GetPYpileData(.HelicalSettings.LateralAssume)
            End With
        Next

        'copy to all stages
        For i = 0 To DS.Stages.Count - 1
            DS.Stages(i).HelicalSettings.LateralAssume.DXreport = TXT_DXreport.Text
            DS.Stages(i).HelicalSettings.LateralAssume.ReportAtDXlevel = CHK_ReportDX.Checked
        Next

    End Sub

    Private Sub GetPYpileData(ByRef L As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions)

        L.IsCyclicLoading = CHK_Cyclic.Checked

        L.NonLinearPile = CHK_NonLinearPile.Checked

        L.NoCycles = TXT_NoCycles.Text

        L.HeadIsFixedForRotation = CHK_ROTATION.Checked

        L.UsePYmultipliers = CHK_UsePYmult.Checked

        L.EstimatePropertiesFromSPTOrCPT = CHK_SPT.Checked

        L.DXreport = TXT_DXreport.Text

        L.ReportAtDXlevel = CHK_ReportDX.Checked

        L.IgnoreGeorgiadisCorrect = CHK_IgnoreGeorgiadis.Checked

        ' Sets the shared flag rather than a field of L. Every call writes the same value, so
        ' running it once per stage or section makes no difference.
        debugLateralAnalysis = CHK_DebugActive.Checked

        L.CustomTolerancePercent = TXT_CustomTol.Text
        L.UseCustomTolerance = CHK_UseCustomTol.Checked

        L.IncludePdeltaEffects = CHK_Pdelta.Checked

        GetDXgrid(L, DGV)
        GetPYgrid(L, DGV_MULT)

    End Sub


    ''' <summary>
    ''' Set only by OK; the constructor reads it after ShowDialog returns.
    ''' </summary>
    Public GetValues As Boolean
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetValues = True
        ' Hiding ends the modal ShowDialog call started in the constructor.
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Hide()
    End Sub

    ''' <summary>
    ''' Fills the DX grid from a newly constructed assumptions object, replacing the user's edits on
    ''' screen only. Nothing is stored until OK.
    ''' </summary>
    Private Sub BTN_RESET_DX_Click(sender As Object, e As EventArgs) Handles BTN_RESET_DX.Click

        Dim L As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions

        UpdateDXgrid(L, DGV)

    End Sub

    Private Sub CHK_UsePYmult_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UsePYmult.CheckedChanged
        GRB_PY_MULT.Visible = CHK_UsePYmult.Checked
    End Sub

    ''' <summary>
    ''' Loads the default multipliers through SetDefaultPYmult on a temporary object, so the stored
    ''' settings are unchanged until OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_ResetPYmult.Click

        Dim L As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
        L.SetDefaultPYmult()


        UpdatePYgrid(L, DGV_MULT)

    End Sub

    Private Sub CHK_UseCustomTol_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseCustomTol.CheckedChanged
        PAN_TOL.Visible = CHK_UseCustomTol.Checked
    End Sub
End Class
