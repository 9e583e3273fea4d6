' Handles the events of the support-editing form that switch its input panels on and off to match
' the chosen support type, pile method, base reaction and connection strength options. Most
' handlers turn a combo index or checkbox state into Boolean flags and then assign each flag to a
' control's Visible property. Choosing a support type also drives the per-type RB_*_CheckedChanged
' helpers. A Validating handler can veto the support-type change when the support joins two walls.
' A Load and VisibleChanged pair sets and clears VoiceOffForForm.
Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every flag starts False, so a case sets only the flags for its own controls, and everything
    ''' else is hidden below. An index outside 0–10, such as -1 when nothing is selected, leaves all
    ''' flags False and hides every type-specific control.
    ''' </summary>
    Private Sub CBX_SupportType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SupportType.SelectedIndexChanged
        Dim S1 As Boolean
        Dim S2 As Boolean
        Dim S3 As Boolean
        Dim S4 As Boolean
        Dim S5 As Boolean
        Dim S6 As Boolean
        Dim S7 As Boolean
        Dim S8 As Boolean
        Dim S9 As Boolean
        Dim S10 As Boolean
        Dim s12 As Boolean
        Dim s13 As Boolean

        Dim Shows3D As Boolean = False

        Dim IND As Integer = CBX_SupportType.SelectedIndex

        Select Case IND

            Case 0
                'Tieback
                S1 = True

            Case 1
                'Strut
                S2 = True
                S10 = True
                S8 = True

                ' Strut, raker and slab show the base-slab checkbox only when the current design
                ' section uses springs.
                If Project3D.DesignSections(ModMain.nDesignSection).UseSprings Then
                    s13 = True
                End If

            Case 2
                'Raker
                S3 = True
                S10 = True
                S8 = True

                If Project3D.DesignSections(ModMain.nDesignSection).UseSprings Then
                    s13 = True
                End If

            Case 3
                'Slab
                S4 = True

                If Project3D.DesignSections(ModMain.nDesignSection).UseSprings Then
                    s13 = True
                End If

            Case 4
                'fixed
                S5 = True

            Case 5
                'Spring
                S6 = True

            Case 6
                'wall support
                S7 = True

            Case 7
                'pile
                S9 = True

            Case 8, 9, 10
                'grid
                RB_GRIDS_CheckedChanged(True, CBX_SupportType.SelectedIndex)
                s12 = True
                Shows3D = True

        End Select

        ' Each helper and Visible assignment runs on every selection, so the previous type's
        ' controls are switched off. For example, index 1 (strut) shows the section-type combo,
        ' the secondary P-Y group and the accidental-load group.
        PAN_Width.Visible = s12
        RB_Tieback_CheckedChanged(S1)
        RB_Strut_CheckedChanged(S2)
        RB_Raker_CheckedChanged(S3)
        RB_Slab_CheckedChanged(S4)
        RB_Fixed_CheckedChanged(S5)
        RB_Spring_CheckedChanged(S6)
        RB_WaleSupport_CheckedChanged(S7)
        CBX_SectionType.Visible = S10
        GRB_SecondaryPY.Visible = S2
        GRB_Paccidental.Visible = S8
        CHK_TreatAsBaseSlab.Visible = s13
        RB_Pile_CheckedChanged(S9)

        GRB_MSE_FaceConnection.Visible = Shows3D

    End Sub

    Private Sub CBX_Support_Type_Validated(sender As Object, e As EventArgs) Handles CBX_SupportType.Validated
        ' Clears any error icon left by a rejected change once the combo validates.
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub CHK_AdjustStiffness_Click(sender As Object, e As EventArgs) Handles CHK_AdjustStiffness.Click
        ' The Click and CheckedChanged handlers both keep the stiffness-factor panel in step with
        ' the checkbox.
        PAN_StiffnessFactor.Visible = CHK_AdjustStiffness.Checked
    End Sub

    Private Sub CBX_Support_Type_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_SupportType.Validating

        ' When both wall indexes are set and equal, the support stays on one wall, so no
        ' restriction applies.
        If MySP.WallIndex >= 0 And MySP.WallIndexEnd >= 0 Then
            If MySP.WallIndex = MySP.WallIndexEnd Then Exit Sub
        End If

        Dim ErrText As String = ""

        Try

            ' check if section has right wall
            If Not Project3D.DesignSections(nSectionCur).UseRightWall Then Exit Sub

            Dim nSelect As Integer = sender.SelectedIndex

            ' Indices 2, 4, 5 and 6 (raker, fixed, spring and wall support in the selection
            ' handler) are refused for a two-wall support.
            If nSelect = 2 Or nSelect = 4 Or nSelect = 5 Or nSelect = 6 Then

                ErrText = "Support type cannot be changed to : " & CBX_SupportType.Items(nSelect) & " because support connects two walls"
                MsgBox(ErrText, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Warning")

                ' Throwing sends control to the Catch, which cancels validation so focus stays on
                ' the combo and the error icon shows. Any other exception in the Try also cancels,
                ' with an empty error text.
                Throw New System.Exception(ErrText)

            End If

        Catch ex As Exception

            e.Cancel = True
            ErrorProvider1.SetError(sender, ErrText)

        End Try

    End Sub

    Private Sub CHK_HydraulicStrut_CheckedChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub CHK_AdjustStiffness_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AdjustStiffness.CheckedChanged
        PAN_StiffnessFactor.Visible = CHK_AdjustStiffness.Checked
    End Sub

    Private Sub CHK_ShareLoad_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ShareLoad.CheckedChanged
        Panel_SharedSup.Visible = CHK_ShareLoad.Checked
    End Sub
    Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This flag is set while the form is loaded and cleared again in Form_VisibleChanged when
        ' the form is hidden.
        VoiceOffForForm = True
    End Sub

    Private Sub CBX_BaseReaction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_BaseReaction.SelectedIndexChanged

        ' Only base-reaction index 2 shows the FSUB panel.
        If CBX_BaseReaction.SelectedIndex = 2 Then
            PAN_FSUB.Visible = True
        Else
            PAN_FSUB.Visible = False
        End If
    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then VoiceOffForForm = False
    End Sub

    Private Sub CBX_PileTypeMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PileTypeMethod.SelectedIndexChanged
        Dim Shows As Boolean = False
        Dim ShowVibro As Boolean = False

        ' Only index 1 (driven) shows the driven-types panel.
        If CBX_PileTypeMethod.SelectedIndex = 1 Then
            ' i.e Driven
            Shows = True
        End If

        If CBX_PileTypeMethod.SelectedIndex = 0 Or CBX_PileTypeMethod.SelectedIndex = 2 Then
            ShowVibro = True
        End If

        PAN_DrivenTypes.Visible = Shows

    End Sub

    Private Sub CHK_SecondaryPY_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_SecondaryPY.CheckedChanged
        PAN_MIN_ECC.Visible = CHK_SecondaryPY.Checked
    End Sub


    Private Sub CBX_MSE_ConnectStrengthType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_MSE_ConnectStrengthType.SelectedIndexChanged

        Dim IsPercent As Boolean
        Dim IsUser As Boolean

        ' Index 1 shows the percent panel and index 2 the user panel. Any other index hides both.
        Select Case CBX_MSE_ConnectStrengthType.SelectedIndex
            Case 1
                IsPercent = True
            Case 2
                IsUser = True
        End Select

        PAN_MSE_ConnectPercent.Visible = IsPercent
        PAN_MSE_ConnectUser.Visible = IsUser

    End Sub
    Private Sub UpdateSharedSupList(ByRef MySP As List(Of MOD_Supports.Support), ByRef C As ComboBox)
        C.Items.Clear()
        ' Because entry 0 is "Not connected", support j sits at combo index j+1. For example,
        ' support 0 at Z 12.34567, X 5 is listed as "0: EL 12.346, x= 5".
        C.Items.Add("Not connected")

        For j As Integer = 0 To MySP.Count - 1
            C.Items.Add(j & ": EL " & Math.Round(MySP.Item(j).Z, 3) & ", x= " & Math.Round(MySP.Item(j).X, 3))
        Next

    End Sub

    Private Sub CHK_TreatAsBaseSlab_Click(sender As Object, e As EventArgs) Handles CHK_TreatAsBaseSlab.Click

        ' The base-reaction group is shown only while the slab is treated as a base slab.
        GRB_BaseReaction.Visible = CHK_TreatAsBaseSlab.Checked
    End Sub


End Class
