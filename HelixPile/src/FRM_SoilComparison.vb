''' <summary>
''' Shows two lists of soils side by side so the user can pick which new parameter values to take
''' over, then writes the chosen soils back into the caller's list. Each constructor fills working
''' lists from the two inputs, builds the grid and opens the form modally. Closing by OK or Cancel
''' only hides the form, which ends ShowDialog and returns control to the constructor. The
''' constructor then checks GetVals: only OK sets it, and only then does GetParametersBack run.
''' </summary>
Public Class FRM_SoilComparison
    ''' <summary>
    ''' Working lists filled from the constructor arguments; edits go into these, and the caller's
    ''' list changes only in GetParametersBack.
    ''' </summary>
    Dim v1 As List(Of Soil)
    Dim v2 As List(Of Soil)

    ''' <summary>
    ''' Set only by the OK handler and read by the constructors after ShowDialog returns; False
    ''' means the caller's list is left as it was.
    ''' </summary>
    Public GetVals As Boolean
    Dim soils_GPT_list As List(Of SoilParametersGeneration.Soil_GPT_Out)

    ''' <summary>
    ''' Blocks until the form is hidden, so when it returns val1 already holds any applied soils.
    ''' </summary>
    Friend Sub New(ByRef val1 As List(Of Soil), ByRef val2 As List(Of Soil))
        InitializeComponent()

        Soil.CopyArray(val1, v1, True, True)
        Soil.CopyArray(val2, v2, True, True)

        Call PopulateSoilComparisonTable(v1, v2, dgvSoilComparison)
        WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ShowDialog()
        If GetVals = True Then
            Call GetParametersBack(val1)
        End If


    End Sub
    ''' <summary>
    ''' Same flow as the other constructor, with the extra list passed on so the grid can show a
    ''' reference-project column.
    ''' </summary>
    Friend Sub New(ByRef val1 As List(Of Soil), ByRef val2 As List(Of Soil), ByRef soilsJson As List(Of SoilParametersGeneration.Soil_GPT_Out))
        InitializeComponent()
        soils_GPT_list = soilsJson

        Soil.CopyArray(val1, v1, True, True)
        Soil.CopyArray(val2, v2, True, True)

        Call PopulateSoilComparisonTable(v1, v2, dgvSoilComparison, soilsJson)

        WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ShowDialog()
        If GetVals = True Then
            Call GetParametersBack(val1)
        End If
    End Sub

    ''' <summary>
    ''' Builds three columns per parameter (old, new, percent change), then the optional reference
    ''' column, then the ApplyChange checkbox as the last column; the sizing code at the end and
    ''' GetUpdatedSoilParameters rely on that layout.
    ''' </summary>
    Private Sub PopulateSoilComparisonTable(v1 As List(Of Soil), v2 As List(Of Soil), dgv As DataGridView, Optional ByRef L As List(Of SoilParametersGeneration.Soil_GPT_Out) = Nothing)
        dgv.Columns.Clear()
        dgv.Rows.Clear()

        ' Soil properties to compare
        Dim propertiesToCompare As New List(Of String) From {
    "E", "c", "Su", "FR", "m", "Bond", "RockQu", "ePeak", "eResidual", "RatioResidualReduce"
}

        ' Add headers
        dgv.Columns.Add("Index", "Soil Index")
        dgv.Columns.Add("SoilType", "Soil Type")

        For Each prop In propertiesToCompare
            dgv.Columns.Add(prop & "_v1", prop & " (Old)")
            dgv.Columns.Add(prop & "_v2", prop & " (New)")
            dgv.Columns(prop & "_v1").DefaultCellStyle.Format = "0.###"
            dgv.Columns(prop & "_v2").DefaultCellStyle.Format = "0.###"
            dgv.Columns.Add(prop & "_Diff", "Δ " & prop & " (%)")
        Next
        ' Stays -1 unless the list has more than one entry, and then no reference cell is added to
        ' any row.
        Dim L_col As Integer = -1
        If L IsNot Nothing Then
            If L.Count > 1 Then
                dgv.Columns.Add("COL_REF", "Ref. project")
                L_col = dgv.ColumnCount - 1
            End If
        End If

        dgv.Columns.Add(New DataGridViewCheckBoxColumn With {
    .Name = "ApplyChange",
    .HeaderText = "✔ Apply?"
})

        ' Add data rows
        Dim minCount As Integer = Math.Min(v1.Count, v2.Count)
        ' Grid rows start at soil index 1, so grid row j holds soil j+1; the Index cell stores
        ' that soil index for GetParametersBack.
        For i As Integer = 1 To minCount - 1
            Dim s1 = v1(i)
            Dim s2 = v2(i)

            Dim rowData As New List(Of Object)
            rowData.Add(i)
            rowData.Add(s1.GetSoilTypeDescription(s1.SoilType))

            For Each prop In propertiesToCompare
                ' Visibility follows the old soil's type and flags; hidden parameters get dash
                ' cells, which GetUpdatedSoilParameters skips because they fail to parse as
                ' numbers.
                If ShouldIncludeParam(s1, prop) Then
                    Dim value1 = GetSoilParam(s1, prop)
                    Dim value2 = GetSoilParam(s2, prop)
                    ' Apply reads these cells back, so they hold the full values and only the
                    ' column format shows them to 3 decimals.
                    rowData.Add(value1)
                    rowData.Add(value2)
                    ' For example, old 200 and new 250 give (250-200)/200*100 = 25.0.
                    If value1 <> 0 Then
                        rowData.Add(Math.Round(((value2 - value1) / value1 * 100), 1))
                    Else
                        rowData.Add(If(value2 = 0, 0, 999)) ' Use 999 to indicate significant change from 0
                    End If
                Else
                    rowData.Add("—")
                    rowData.Add("—")
                    rowData.Add("—")
                End If
            Next

            If L_col >= 0 Then
                ' Soil i is paired with entry i-1 of the reference list.
                If L(i - 1).ProjectUsed IsNot Nothing Then
                    rowData.Add(L(i - 1).ProjectUsed)
                Else
                    rowData.Add("—")
                End If
            End If

            ' Every row starts unchecked, so nothing is applied unless the user ticks it or uses
            ' Select All.
            rowData.Add(False)

            dgv.Rows.Add(rowData.ToArray())
        Next

        ' Format columns
        dgv.Columns(0).Width = 45 ' Index
        dgv.Columns(1).Width = 60 ' Soil Type

        ' Stops one short of the end so the checkbox column keeps its own width and centred
        ' alignment.
        For i As Integer = 2 To dgv.Columns.Count - 2
            dgv.Columns(i).Width = 50
            dgv.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Next

        dgv.Columns(dgv.Columns.Count - 1).Width = 40
        dgv.Columns(dgv.Columns.Count - 1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
        dgv.ColumnHeadersHeight = 40 ' Adjust to fit wrapped header
    End Sub

    ''' <summary>
    ''' Copies the edited New-column values of ticked rows into the soils in v2.
    ''' </summary>
    Private Sub GetUpdatedSoilParameters(ByRef v2 As List(Of Soil), ByRef DGV As DataGridView)
        Dim propertiesToCompare As New List(Of String) From {
    "E", "c", "Su", "FR", "m", "Bond", "RockQu", "ePeak", "eResidual", "RatioResidualReduce"
}
        Dim versioning As String = "_v2"

        For Each param In propertiesToCompare
            ' Find the column index based on "param_v2" and use that index 
            Dim apply_col As Integer = -1
            ' The first column in grid order whose name starts with the parameter and contains
            ' "_v2" wins, so "E" finds E_v2 before ePeak_v2 because E is added first.
            For Each column As DataGridViewColumn In DGV.Columns
                If column.Name.ToLower.StartsWith(param.ToLower) AndAlso column.Name.ToLower.Contains(versioning.ToLower) Then
                    apply_col = column.Index
                    Exit For
                End If
            Next

            If apply_col >= 0 Then
                ' Loop through rows in the DataGridView
                For j As Integer = 0 To Math.Min(v2.Count, DGV.Rows.Count - 1)

                    ' Find the column index based on "ApplyChange" and check if it is TRUE
                    Dim IsApplyChangeChecked As Boolean = False
                    If DGV("ApplyChange", j).Value IsNot Nothing Then
                        IsApplyChangeChecked = Convert.ToBoolean(DGV("ApplyChange", j).Value)
                    End If
                    ' Only update if the row is checked for application 
                    If IsApplyChangeChecked Then
                        ' Parse the value and update v2
                        Dim value As Double
                        ' Dash cells fail to parse here, so parameters hidden for a soil are never
                        ' written.
                        If Double.TryParse(DGV(apply_col, j).Value.ToString(), value) Then
                            SetSoilParam(v2(j + 1), param, value)
                        End If
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Maps a parameter name, in any case, to the matching soil property; unknown names give 0.
    ''' </summary>
    Private Function GetSoilParam(s As Soil, paramName As String) As Double
        Select Case paramName.ToLower()
            Case "e" : Return s.E
            Case "c" : Return s.c
            Case "su" : Return s.Su
            Case "fr" : Return s.FR
            Case "m" : Return s.m
            Case "bond" : Return s.Bond
            Case "rockqu" : Return s.RockQu
            Case "epeak" : Return s.ePeak
            Case "eresidual" : Return s.eResidual
            Case "ratioresidualreduce" : Return s.RatioResidualReduce
            Case Else : Return 0
        End Select
    End Function
    ''' <summary>
    ''' Unknown names are ignored, leaving the soil unchanged.
    ''' </summary>
    Private Sub SetSoilParam(ByRef s As Soil, paramName As String, value As Double)
        Select Case paramName.ToLower()
            Case "e" : s.E = value
            Case "c" : s.c = value
            Case "su" : s.Su = value
            Case "fr" : s.FR = value
            Case "m" : s.m = value
            Case "bond" : s.Bond = value
            Case "rockqu" : s.RockQu = value
            Case "epeak" : s.ePeak = value
            Case "eresidual" : s.eResidual = value
            Case "ratioresidualreduce" : s.RatioResidualReduce = value
        End Select
    End Sub
    Private Function GetUnits(paramName As String, ByRef MyI As ProjectInformation) As Double
        Select Case paramName.ToLower()
            Case "e" : Return MyI.UnitS
            Case "c" : Return MyI.UnitC
            Case "su" : Return MyI.UnitC
            Case "fr" : Return CDbl("deg")
            Case "m" : Return CDbl("-")
            Case "bond" : Return MyI.UnitQ
            Case "rockqu" : Return MyI.UnitS
            Case "epeak" : Return CDbl("%")
            Case "eresidual" : Return CDbl("%")
            Case "res.reduce" : Return CDbl("%")
            Case Else : Return 0
        End Select
    End Function
    ''' <summary>
    ''' Su appears only for soil type 1 in the undrained state, Bond and RockQu only for types 4 and
    ''' 5, the peak and residual strains only with strain softening, and every other parameter
    ''' always.
    ''' </summary>
    Private Function ShouldIncludeParam(s As Soil, param As String) As Boolean
        Select Case param.ToLower()
            Case "su"
                Return s.SoilType = 1 AndAlso
                      s.IsUndrainedState(1)
            Case "bond", "rockqu"
                Return (s.SoilType = 5 OrElse s.SoilType = 4)
            Case "epeak", "eresidual", "res.reduce"
                Return s.UseStrainSoftening
            Case Else
                Return True
        End Select
    End Function

    Private Sub btnApplySelected_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Signal to caller that the user asked to apply the changes
        GetVals = True

        ' Hide the comparison window (modal) so the caller can take over
        Hide()
    End Sub


    ''' <summary>
    ''' Runs after the dialog closes: it first pushes edited grid values into v2, then copies each
    ''' ticked soil from v2 into v1 and into the caller's list, using the soil index stored in the
    ''' row.
    ''' </summary>
    Private Sub GetParametersBack(ByRef L As List(Of Soil))
        Call GetUpdatedSoilParameters(v2, dgvSoilComparison)

        For Each row As DataGridViewRow In dgvSoilComparison.Rows
            If Convert.ToBoolean(row.Cells("ApplyChange").Value) Then
                Dim soilIndex As Integer = Convert.ToInt32(row.Cells("Index").Value)
                ' Clone is used so the working list and the caller's list each get their own
                ' object rather than sharing v2's.
                v1(soilIndex) = v2(soilIndex).Clone(True, False)
                L(soilIndex) = v1(soilIndex).Clone(True, False)
            End If
        Next

        MessageBox.Show("Selected soil parameters applied.", "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' GetVals stays False here, so the constructor skips the write-back.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Ticks the checkbox on every grid row; the soils are applied only after OK is pressed.
    ''' </summary>
    Private Sub BTN_SelectAll_Click(sender As Object, e As EventArgs) Handles BTN_SelectAll.Click
        Dim checkboxColIndex As Integer = dgvSoilComparison.Columns("ApplyChange").Index

        For rowIndex As Integer = 0 To dgvSoilComparison.Rows.Count - 1
            dgvSoilComparison.Item(checkboxColIndex, rowIndex).Value = True
        Next
    End Sub
End Class
