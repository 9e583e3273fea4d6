''' <summary>
''' Edits a working copy of a ground motion selection and writes it back to the caller's object only
''' when Ok is pressed, so Cancel leaves that object unchanged. Button1 rebuilds the target spectrum
''' from the soil type and importance class and sets the motions per PGA. UpdateForm then refreshes
''' the PGA list and fields once the selection is completed. Picking a PGA interval plots the target
''' spectrum with that interval's spectra.
''' </summary>
Public Class Form_GroundMotionSelection

    Private TempGMselection As New GMselection
    Private ActualGMselection As GMselection

    Public Sub New(ByRef groundmotionSelection As GMselection)

        ' This call is required by the designer.
        InitializeComponent()

        ActualGMselection = groundmotionSelection
        ' Edits go to the copyMe result. The caller's object changes only through ModifyTo in
        ' Ok_Click.
        TempGMselection = groundmotionSelection.copyMe

        UpdateForm()

        SoilType.SelectedIndex = 1
        ImportanceClass.SelectedIndex = 1
        portfolio.Checked = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' The combo indices are passed straight through, so the list order must match what
        ' EurocodeSpectrum expects. The spectrum is rebuilt even when the count check below fails.
        TempGMselection.responseSpectrum.EurocodeSpectrum(SoilType.SelectedIndex, 0, ImportanceClass.SelectedIndex)

        ' The count box must hold a number; otherwise the user is told and the count is left as it was.
        Dim gmCount As Double
        If Not Double.TryParse(numGMs.Text, gmCount) Then
            MessageBox.Show("Please enter a numeric number of ground motions.")
            Exit Sub
        End If
        TempGMselection.NumberofGMsPerPga = gmCount

        UpdateForm()

    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        ActualGMselection.ModifyTo(TempGMselection)
        Me.Close()

    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click

        Me.Close()

    End Sub

    Public Sub UpdateForm()

        If TempGMselection.SelectionCompleted Then
            Me.Plotbuttons.Enabled = True
            Combo_PgaInterval.Items.Clear()
            For ii = 0 To TempGMselection.PgaIntervals.Count - 1
                Combo_PgaInterval.Items.Add(CStr(TempGMselection.PgaIntervals(ii)) + "g")
            Next
            ' Items.Clear leaves the index at -1, so setting 0 raises SelectedIndexChanged and
            ' plots the first interval. An empty PgaIntervals would fail here.
            Combo_PgaInterval.SelectedIndex = 0
            MinPga.Text = CStr(TempGMselection.PgaIntervals(0))
            MaxPga.Text = CStr(TempGMselection.PgaIntervals(TempGMselection.PgaIntervals.Count - 1))

            ' Shows entries minus one: PGAs 0.1, 0.2, 0.3 give 2.
            pgaIntervals.Text = CStr(TempGMselection.PgaIntervals.Count - 1)
            numGMs.Text = CStr(TempGMselection.NumberofGMsPerPga)
        Else
            Me.Plotbuttons.Enabled = False
        End If

    End Sub

    Private Sub Combo_PgaInterval_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Combo_PgaInterval.SelectedIndexChanged

        If TempGMselection.SelectionCompleted Then
            Chart2.Series.Clear()

            'Plot Response Spectrum Generated
            TempGMselection.responseSpectrum.chartPlot(Chart2, TempGMselection.PgaIntervals(Combo_PgaInterval.SelectedIndex), "Target Spectrum", False, Color.Black)

            'Plot Selection of Spectra
            TempGMselection.GMbuckets(Combo_PgaInterval.SelectedIndex).PlotInChart(Chart2)

        End If

    End Sub

End Class
