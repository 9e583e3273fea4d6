''' <summary>
''' Modal editor for a positioned steel beam's position, rotation, internal flag and section. The
''' constructor fills the controls from the passed beam, blocks on ShowDialog, and writes the
''' control values back through GetFRM only when OK has set GetVals, then disposes itself. The
''' section buttons open other dialogs that change MyBM.BM directly and refresh the description box,
''' and both import paths also force the internal flag on.
''' </summary>
Public Class FRM_PositionedSteelBeam
    Public GetVals As Boolean
    Dim MyBM As PositionedSteelBeam
    Public Sub New(ByRef BM As Object)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        MyBM = BM
        LAB_DX1.Text = MOD_3D_Project.GeneralInfo.UnitD
        LAB_DX2.Text = MOD_3D_Project.GeneralInfo.UnitD
        Call UpdateFRM(MyBM)
        ' OK and Cancel only hide the form, so ShowDialog returns here with the controls still
        ' readable by GetFRM.
        Me.ShowDialog()
        If GetVals = True Then
            Call GetFRM(BM)
        End If
        Me.Dispose()
    End Sub
    Private Sub UpdateFRM(ByRef B As PositionedSteelBeam)
        ' Errors are skipped line by line, so a property that fails leaves its control at the
        ' designer default while the rest still load.
        On Error Resume Next
        With B
            TXT_HYDinn.Text = .BM.DES
            TXT_Rotation.Text = .BM.Rotation
            TXT_X.Text = .x
            TXT_Y.Text = .y
            CHK_IsInternal.Checked = .IsInternal
        End With

    End Sub
    Private Sub GetFRM(ByRef B As PositionedSteelBeam)
        ' Text that CDbl cannot convert, such as "abc" in TXT_X, skips only that assignment and
        ' keeps the old x, and no error reaches the user.
        On Error Resume Next
        With B
            .x = CDbl(TXT_X.Text)
            .y = CDbl(TXT_Y.Text)
            .BM = MyBM.BM
            ' Rotation is applied after the section assignment, so it lands on the section B now
            ' holds.
            .BM.Rotation = CDbl(TXT_Rotation.Text)
            .IsInternal = CHK_IsInternal.Checked
        End With

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_HYDinner_Click(sender As Object, e As EventArgs) Handles BTN_HYDinner.Click
        ' The section editor works on MyBM.BM itself, and the description box is refreshed only
        ' when that editor reports accepted values.
        Dim MYFrm As New FRM_SteelBeam(MyBM.BM, True, True, True, False)
        If MYFrm.GetValues = True Then
            TXT_HYDinn.Text = MyBM.BM.DES
        End If
        MYFrm.Dispose()

    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        Dim frm As New FRM_AnchorDataBase
        If frm.PassValues Then
            frm.PassToBeam(MyBM.BM)

            TXT_HYDinn.Text = MyBM.BM.Name
            MyBM.IsInternal = True
            CHK_IsInternal.Checked = True

        End If
        frm.Dispose()
    End Sub

    Private Sub BTN_IMPORT_DIP_Click(sender As Object, e As EventArgs) Handles BTN_IMPORT_DIP.Click
        Dim aDIT As New SteelBeam
        Dim frm As New FRM_DuctileIronPiles(aDIT)
        If frm.GetVALS Then
            MyBM.BM = aDIT
            TXT_HYDinn.Text = MyBM.BM.Name
            MyBM.IsInternal = True
            CHK_IsInternal.Checked = True
        End If
        frm.Dispose()
    End Sub
End Class
