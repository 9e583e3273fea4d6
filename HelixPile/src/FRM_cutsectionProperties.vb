' A dialog shows and edits the plane cut-section settings held in the project's systematic3d
' object. The constructor loads the show flag, the plane type and the cut value into the controls.
' If systematic3d is Nothing, it disables the whole settings group instead. On OK, the chosen type
' and text become a new PlaneSectionGraphics, then the cut triangles are rebuilt and the post view
' is refreshed for the project's current stage. Cancel closes the dialog without writing anything
' back.
Imports MOD_3D_Project

Public Class FRM_cutsectionProperties
    ''' <summary>
    ''' Holds the project passed to the constructor so that the OK handler writes its changes back
    ''' to that same object.
    ''' </summary>
    Dim projectref As Project3D_Deep

    Friend Sub New(ByRef project3d As Project3D_Deep)

        ' Llamada requerida por el diseñador.
        InitializeComponent()
        projectref = project3d
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        LBL_l1.Text = project3d.GeneralInfo.UnitL
        ' With no systematic3d there is nothing to load, so GroupBox1 is disabled and the OK
        ' handler's own Nothing check skips every write.
        If Not IsNothing(project3d.systematic3d) Then
            CHK_enable.Checked = project3d.systematic3d.ShowPlaneGraphics
            If project3d.systematic3d.ShowPlaneGraphics Then
                ' Plane types 0, 1 and 2 select RadioButton1, 2 and 3; any other value leaves
                ' every radio button as the designer set it.
                If project3d.systematic3d.planeCutGraphics.PLaneType = 0 Then
                    RadioButton1.Checked = True
                ElseIf project3d.systematic3d.planeCutGraphics.PLaneType = 1 Then
                    RadioButton2.Checked = True
                ElseIf project3d.systematic3d.planeCutGraphics.PLaneType = 2 Then
                    RadioButton3.Checked = True
                End If
                txt_vct.Text = project3d.systematic3d.planeCutGraphics.v_ct
            Else
                ' When the graphics are hidden, the stored type and value are still shown but stay
                ' locked until the check box is ticked again.
                GroupBox3.Enabled = False

                If project3d.systematic3d.planeCutGraphics.PLaneType = 0 Then
                    RadioButton1.Checked = True
                ElseIf project3d.systematic3d.planeCutGraphics.PLaneType = 1 Then
                    RadioButton2.Checked = True
                ElseIf project3d.systematic3d.planeCutGraphics.PLaneType = 2 Then
                    RadioButton3.Checked = True
                End If
                txt_vct.Text = project3d.systematic3d.planeCutGraphics.v_ct
            End If
        Else
            GroupBox1.Enabled = False
        End If

    End Sub

    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        'create plane section
        If Not IsNothing(projectref.systematic3d) Then
            ' The flag is written even when the box is unchecked, so hiding the section keeps the
            ' previous planeCutGraphics and does not rebuild it.
            projectref.systematic3d.ShowPlaneGraphics = CHK_enable.Checked
            If CHK_enable.Checked Then
                If RadioButton1.Checked Then
                    ' The raw text is handed over unparsed, so reading the number is left to
                    ' PlaneSectionGraphics.
                    projectref.systematic3d.planeCutGraphics = New PlaneSectionGraphics(0, txt_vct.Text)
                    ' The plane must be assigned before the triangles are rebuilt, and the
                    ' cut-section update for projectref.StageNumber runs after both.
                    projectref.systematic3d.createPlaneCutTriangles()
                    projectref.systematic3d.update3DFEMpost_onlyCutSection(projectref.StageNumber)
                ElseIf RadioButton2.Checked Then
                    projectref.systematic3d.planeCutGraphics = New PlaneSectionGraphics(1, txt_vct.Text)
                    projectref.systematic3d.createPlaneCutTriangles()
                    projectref.systematic3d.update3DFEMpost_onlyCutSection(projectref.StageNumber)
                ElseIf RadioButton3.Checked Then
                    projectref.systematic3d.planeCutGraphics = New PlaneSectionGraphics(2, txt_vct.Text)
                    projectref.systematic3d.createPlaneCutTriangles()
                    projectref.systematic3d.update3DFEMpost_onlyCutSection(projectref.StageNumber)
                End If
            End If
        End If


        Me.Close()

    End Sub

    Private Sub BTN_cancel_Click(sender As Object, e As EventArgs) Handles BTN_cancel.Click
        Me.Close()
    End Sub

    Private Sub CHK_enable_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_enable.CheckedChanged

        ' Keeps GroupBox3 usable only while the section is enabled.
        If CHK_enable.Checked Then
            GroupBox3.Enabled = True
        Else
            GroupBox3.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' One handler serves all three radio buttons, so the label always follows whichever button is
    ''' checked, for example RadioButton2 gives "Yct".
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton1.CheckedChanged
        If RadioButton1.Checked Then
            LBL_vct.Text = "Xct"
        ElseIf RadioButton2.Checked Then
            LBL_vct.Text = "Yct"
        ElseIf RadioButton3.Checked Then
            LBL_vct.Text = "Zct"
        End If
    End Sub

    Private Sub GroupBox2_Enter(sender As Object, e As EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub GroupBox3_Enter(sender As Object, e As EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub LBL_l1_Click(sender As Object, e As EventArgs) Handles LBL_l1.Click

    End Sub

    Private Sub LBL_vct_Click(sender As Object, e As EventArgs) Handles LBL_vct.Click

    End Sub

    Private Sub txt_vct_TextChanged(sender As Object, e As EventArgs) Handles txt_vct.TextChanged

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
