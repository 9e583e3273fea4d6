''' <summary>
''' Edits the four parallel arrays of MOD_Helical.PlateInstallationDisturb in a four-column grid,
''' one row per index. The constructor fills the grid, shows itself modally, and copies the grid
''' back only when OK set GetVals. Cancel leaves the data untouched.
''' </summary>
Public Class FRM_PlateDistrurbanceEffectsvb
    Public GetVals As Boolean
    Public Sub New()
        InitializeComponent()


        UpdateFrm(MOD_Helical.PlateInstallationDisturb)

        Me.ShowDialog()

        ' GetVals is set only by the OK button, so Cancel or closing the window skips the
        ' write-back.
        If GetVals Then
            GetFRM(MOD_Helical.PlateInstallationDisturb)
        End If
    End Sub

    Private Sub UpdateFrm(ByRef P As MOD_Helical.PlateDisturbanceFactors)

        DGV.Rows.Clear()
        If P IsNot Nothing AndAlso P.m IsNot Nothing Then
            Dim ROW(3) As String

            ' The loop runs over the bounds of P.m, so the other three arrays must be at least as
            ' long.
            For I As Int32 = 0 To P.m.GetUpperBound(0)
                ROW(0) = P.m(I)
                ROW(1) = P.mEL(I)
                ROW(2) = P.mTension(I)
                ROW(3) = P.mEL_Tension(I)

                DGV.Rows.Add(ROW)
                DGV.Rows(I).HeaderCell.Value = (I + 1).ToString()


            Next

            DGV.RowHeadersVisible = True
        End If

    End Sub

    Private Sub GetFRM(ByRef P As MOD_Helical.PlateDisturbanceFactors)
        ' P is ByRef, so a new object created here reaches the caller's variable.
        If P Is Nothing Then P = New MOD_Helical.PlateDisturbanceFactors

        If DGV.Rows.Count = 0 Then
            P.m = Nothing
            P.mEL = Nothing
            P.mTension = Nothing
            P.mEL_Tension = Nothing
            Exit Sub
        Else
            ' Cnt counts data rows. With two data rows plus the new-row placeholder, Rows.Count is
            ' 3, Cnt ends at 1, and each array gets 2 items.
            Dim Cnt As Int32 = -1
            For I As Int32 = 0 To DGV.Rows.Count - 1
                If DGV.Rows(I).IsNewRow = False Then
                    Cnt += 1
                    ReDim Preserve P.m(Cnt)
                    ReDim Preserve P.mEL(Cnt)
                    ReDim Preserve P.mTension(Cnt)
                    ReDim Preserve P.mEL_Tension(Cnt)
                    P.m(Cnt) = DGV.Item(0, I).Value
                    P.mEL(Cnt) = DGV.Item(1, I).Value
                    P.mTension(Cnt) = DGV.Item(2, I).Value
                    P.mEL_Tension(Cnt) = DGV.Item(3, I).Value
                End If
            Next
            ' Cnt stays -1 when only the placeholder row exists, so the arrays are cleared.
            If Cnt = -1 Then
                P.m = Nothing
                P.mEL = Nothing
                P.mTension = Nothing
                P.mEL_Tension = Nothing
            End If
        End If



    End Sub


    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hiding ends ShowDialog and returns control to the constructor.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


End Class
