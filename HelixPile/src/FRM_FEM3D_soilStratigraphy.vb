''' <summary>
''' Dialog for choosing how the 3D FEM soil stratigraphy is built: from one selected boring (type 0)
''' or from a geological model interpolated across the borings (type 1). The constructor loads the
''' combo boxes from Project3D.SoilStratigraphy3DFEM, and OK writes the choices back before calling
''' update3DFEM. The type combo drives which tab page is shown.
''' </summary>
Public Class FRM_FEM3D_soilStratigraphy
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        CBX_soilStratType.SelectedIndex = 0
        CBX_soilStratType.Enabled = True
        ' A 0×1 fixed tab size hides the tab headers, so pages change only through the type combo.
        Me.TAB_stratTypes.ItemSize = New System.Drawing.Size(0, 1)
        TAB_stratTypes.SizeMode = TabSizeMode.Fixed
        For i As Integer = 1 To Project3D.Borings.Count - 1 Step 1
            CBX_singleBoring.Items.Add(Project3D.Borings(i).Name)
        Next
        CBX_singleBoring.SelectedIndex = Project3D.SoilStratigraphy3DFEM.BoringIndex - 1
        CBX_soilStratType.SelectedIndex = Project3D.SoilStratigraphy3DFEM.StratigraphyType
        CBX_restructInt.SelectedIndex = Project3D.SoilStratigraphy3DFEM.RestructureType
        CBX_extrap.SelectedIndex = Project3D.SoilStratigraphy3DFEM.ExtrapolationType


    End Sub

    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        If CBX_soilStratType.SelectedIndex = 0 Then
            Project3D.SoilStratigraphy3DFEM.StratigraphyType = 0
            Project3D.SoilStratigraphy3DFEM.BoringIndex = CBX_singleBoring.SelectedIndex + 1
            Project3D.SoilStratigraphy3DFEM.AdjustBoringToMax()
            Project3D.update3DFEM(ToUpdateTask.SoilStratigraphy)
        ElseIf CBX_soilStratType.SelectedIndex = 1 Then
            Project3D.SoilStratigraphy3DFEM.StratigraphyType = 1
            'Interpoliamo boreholes
            Project3D.SoilStratigraphy3DFEM.GEOmodel = New geologicalModel3D(Project3D, Project3D.Borings, CBX_extrap.SelectedIndex, CBX_restructInt.SelectedIndex)
            Project3D.SoilStratigraphy3DFEM.RestructureType = CBX_restructInt.SelectedIndex
            Project3D.SoilStratigraphy3DFEM.ExtrapolationType = CBX_extrap.SelectedIndex


            Project3D.SoilStratigraphy3DFEM.GEOmodel.CreateVolumes()

            Project3D.update3DFEM(ToUpdateTask.SoilStratigraphy)
        End If

        Me.Close()
    End Sub

    Private Sub BTN_cancel_Click(sender As Object, e As EventArgs) Handles BTN_cancel.Click

        'La prima e l'ultima boring averanno la stessa profondità delle ultime boring 
        Project3D.SoilStratigraphy3DFEM.AdjustBoringToMax()
        Me.Close()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Rebuild the boring list afterwards, since editing may change the borings.
        Dim thisLayerData As New LayerData(CBX_singleBoring.SelectedIndex + 1, 0, True, True)
        If thisLayerData.GetVals = True Then
            Project3D.update3DFEM(ToUpdateTask.SoilStratigraphy)
        End If

        Dim selIndex As Integer = CBX_singleBoring.SelectedIndex
        CBX_singleBoring.Items.Clear()
        For i As Integer = 1 To Project3D.Borings.Count - 1 Step 1
            CBX_singleBoring.Items.Add(Project3D.Borings(i).Name)
        Next
        ' Clamp to the last item, Count−2: with 3 borings left, a previous index of 2 becomes 1.
        CBX_singleBoring.SelectedIndex = Math.Min(selIndex, Project3D.Borings.Count - 2)


    End Sub

    Private Sub CBX_soilStratType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_soilStratType.SelectedIndexChanged

        TAB_stratTypes.SelectedIndex = CBX_soilStratType.SelectedIndex
    End Sub
End Class
