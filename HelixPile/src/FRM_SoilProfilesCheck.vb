' Builds a modal dialog that lists candidate projects, lets the user choose which to keep, and
' returns the chosen ones with their soil values rescaled where needed. The constructor does all
' of this in order: it fills the grid, blocks on ShowDialog, and after OK copies the ticked rows
' into the shared SoilProfilesReturn list and converts it. Each row keeps its project object in
' Tag, so the grid's buttons and the final collection both work on that same object. Callers read
' SoilProfilesReturn once New returns, and it stays empty after Cancel.
Imports System.ComponentModel.Design
Public Class FRM_SoilProfilesCheck
    Public Shared SoilProfilesReturn As New List(Of SoilParametersGeneration.ProjectInputForGpt)
    Public GetVals As Boolean = False
    ''' <summary>
    ''' How many leading rows start ticked. Any rows after these start unticked.
    ''' </summary>
    Private Checked_Projects = 10
    Friend Sub New(ByRef SoilProfiles As List(Of SoilParametersGeneration.ProjectInputForGpt))

        ' Clearing first means a cancelled dialog leaves an empty result, not the previous
        ' dialog's selection.
        SoilProfilesReturn.Clear()
        ' This call is required by the designer.
        InitializeComponent()
        createGrid(SoilProfiles)
        ' Blocks until BTNOk or BTNCancel hides the form, so GetVals is read only after the user
        ' has chosen.
        ShowDialog()
        If GetVals Then
            getSoilProfiles(SoilProfiles)
            MakeAllSoilsSI()
            'check if all variables are in SI Units
        End If
    End Sub
    Private Sub createGrid(ByRef SoilProfiles As List(Of SoilParametersGeneration.ProjectInputForGpt))
        ProjectSoilsGrid.Rows.Clear()
        ProjectSoilsGrid.Columns.Clear()

        ' A local copy is counted down, so the field keeps its value for the next grid build. With
        ' 12 projects, rows 0 to 9 start ticked and rows 10 and 11 do not.
        Dim ChecksProjects = Checked_Projects
        ' Add columns to the grid.
        ProjectSoilsGrid.Columns.Add(CreateColumnCheckBox("Use Project", 75))
        ProjectSoilsGrid.Columns.Add(CreateColumnText("Project Name"))
        ProjectSoilsGrid.Columns.Add(CreateColumnText("Location", 350))
        ProjectSoilsGrid.Columns.Add(CreateColumnText("Distance from Project", 150))
        ProjectSoilsGrid.Columns.Add(CreateColumnText("Similarity Value", 150))
        ProjectSoilsGrid.Columns.Add(CreateColumnButton("Check Soil Profiles", 250))

        For Each SoilProj In SoilProfiles
            ProjectSoilsGrid.Rows.Add(GenerateSoilRow(SoilProj, ChecksProjects > 0))
            ChecksProjects -= 1
        Next
    End Sub
    Private Function GenerateSoilRow(SoilInProject As SoilParametersGeneration.ProjectInputForGpt, Optional useProject As Boolean = True) As DataGridViewRow
        Dim row As DataGridViewRow = New DataGridViewRow()
        row.CreateCells(ProjectSoilsGrid)
        row.Cells(0).Value = useProject
        row.Cells(1).Value = SoilInProject.Name
        Try
            ' Distances above 99999999, or any failure while reading Distance, show as "N/A"
            ' rather than a number.
            If SoilInProject.Distance > 99999999 Then
                row.Cells(3).Value = "N/A"
            Else
                row.Cells(3).Value = SoilInProject.Distance
            End If
        Catch ex As Exception
            row.Cells(3).Value = "N/A"
        End Try
        Dim RowLocation As String = ""
        ' Non-empty parts are joined with "/", and a trailing slash is removed at the end. For
        ' example, Country "US", empty State, City "Austin" and empty Address give "US/Austin/",
        ' which becomes "US/Austin".
        If SoilInProject.Country <> "" Then RowLocation = RowLocation + SoilInProject.Country + "/"
        If SoilInProject.State <> "" Then RowLocation = RowLocation + SoilInProject.State + "/"
        If SoilInProject.City <> "" Then RowLocation = RowLocation + SoilInProject.City + "/"
        If SoilInProject.Address <> "" Then RowLocation = RowLocation + SoilInProject.Address
        If RowLocation.EndsWith("/") Then RowLocation = RowLocation.Substring(0, RowLocation.Length - 1)
        row.Cells(2).Value = RowLocation
        row.Cells(4).Value = SoilInProject.Similarity
        row.Cells(5).Value = "View Profile" ''This is the text that will be displayed on the button
        ' The click handler and getSoilProfiles read the project back from here, so a row stays
        ' matched to its project even after the grid is sorted.
        row.Tag = SoilInProject ' Store the actual ProjectInputForGpt object
        Return row
    End Function

    Private Sub ProjectSoilsGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ProjectSoilsGrid.CellContentClick
        ' Ignore header clicks or invalid row indexes
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = 5 Then
            ' Clicked the "View Profile" button

            ' Retrieve the stored object from the row's Tag
            Dim selectedProject As SoilParametersGeneration.ProjectInputForGpt = TryCast(ProjectSoilsGrid.Rows(e.RowIndex).Tag, SoilParametersGeneration.ProjectInputForGpt)

            ' This guards against a row whose Tag is not a project, such as a row that was not
            ' built by GenerateSoilRow.
            If selectedProject Is Nothing Then
                MessageBox.Show("No ProjectInputForGpt linked to this row.")
                Return
            End If
            Dim FRM As New FRM_ShowcaseSoilProfiles(selectedProject)

        End If
    End Sub
    ''' <summary>
    ''' Takes each ticked row's project from its Tag, so the result follows the grid's current
    ''' row order.
    ''' </summary>
    Private Sub getSoilProfiles(ByRef SoilProfiles As List(Of SoilParametersGeneration.ProjectInputForGpt))
        SoilProfilesReturn.Clear()
        For Each row As DataGridViewRow In ProjectSoilsGrid.Rows
            ' Checkbox cells hold Boolean values, so only ticked rows pass this test.
            If row.Cells(0).Value = True Then
                SoilProfilesReturn.Add(DirectCast(row.Tag, SoilParametersGeneration.ProjectInputForGpt))
            End If
        Next
    End Sub
    ''' <summary>
    ''' This helper and the two below share one sizing rule: a negative width, which is the default,
    ''' makes the column fill the spare space, and any other value fixes the column to that many
    ''' pixels.
    ''' </summary>
    Private Function CreateColumnCheckBox(ByRef ColumnHeader As String, Optional width As Integer = -1)
        Dim applyDilated As New DataGridViewCheckBoxColumn
        With applyDilated
            ' Set the column header
            .HeaderText = ColumnHeader
            If width < 0 Then
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                .Width = width
            End If
            Return applyDilated
        End With
    End Function
    Private Function CreateColumnText(ByRef ColumnHeader As String, Optional width As Integer = -1)
        Dim applyDilated As New DataGridViewTextBoxColumn
        With applyDilated
            ' Set the column header
            .HeaderText = ColumnHeader
            If width < 0 Then
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                .Width = width
            End If
            Return applyDilated
        End With
    End Function
    Private Function CreateColumnButton(ByRef ColumnHeader As String, Optional width As Integer = -1)
        Dim applyDilated As New DataGridViewButtonColumn
        With applyDilated
            ' Set the column header
            .HeaderText = ColumnHeader
            If width < 0 Then
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                .Width = width
            End If
            Return applyDilated
        End With
    End Function

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Setting the flag before Hide lets the constructor, once ShowDialog returns, tell OK
        ' apart from Cancel.
        GetVals = True
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Hide()
    End Sub

    Private Sub BTN_SelectAll_Click(sender As Object, e As EventArgs) Handles BTN_SelectAll.Click
        ' Ticks the checkbox in column 0 of every row. The change only takes effect through
        ' getSoilProfiles after OK.
        For i As Integer = 0 To ProjectSoilsGrid.Rows.Count - 1
            ProjectSoilsGrid.Item(0, i).Value = True
        Next
    End Sub
    Public Sub MakeAllSoilsSI()
        For Each Project In SoilProfilesReturn
            ' Conversion works on each project as a whole: a project is converted only when
            ' CheckSI fails for it.
            If CheckSI(Project) = False Then ChangeToSI(Project)
        Next
    End Sub
    Private Function CheckSI(ByRef ProjIn As SoilParametersGeneration.ProjectInputForGpt) As Boolean
        Dim IsSI As Boolean = True
        For Each Soil In ProjIn.Soils
            ' One soil with GammaTot above 50 is enough to mark the whole project as not SI. For
            ' example, values of 18 and 120 in one project give False.
            If Soil.SoilTrain_out.GammaTot > 50 Then
                IsSI = False 'this means that the soils values are not in SI 
            End If
        Next
        Return IsSI
    End Function
    Private Sub ChangeToSI(ByRef ProjIn As SoilParametersGeneration.ProjectInputForGpt)
        ' Each UnitConversion pair is passed on as a factor followed by the number of decimal
        ' places for rounding.
        Dim UC As UnitConversion = DetermineUnitConvertor(1, 2) 'From Metric to SI
        For Each SoilIn In ProjIn.Soils
            With SoilIn.SoilTrain_out
                .E_soil = ReturnModifiedUnit(SoilIn.SoilTrain_out.E_soil, UC.S, UC.rS)
                .SU = ReturnModifiedUnit(SoilIn.SoilTrain_out.SU, UC.c, UC.rc)
                .GammaTot = ReturnModifiedUnit(SoilIn.SoilTrain_out.GammaTot, UC.g, UC.rg)
                .Cohesion = ReturnModifiedUnit(SoilIn.SoilTrain_out.Cohesion, UC.c, UC.rc)
                ' A factor of 1 leaves the value unchanged apart from rounding. Phi is rounded to
                ' 2 places, so 31.456 becomes 31.46, and MFactor and FittedSoilRatio are rounded
                ' to 3 places.
                .Phi = ReturnModifiedUnit(SoilIn.SoilTrain_out.Phi, 1, 2)
                .MFactor = ReturnModifiedUnit(SoilIn.SoilTrain_out.MFactor, 1, 3)
            End With
            SoilIn.FittedSoilRatio = ReturnModifiedUnit(SoilIn.FittedSoilRatio, 1, 3)
        Next

    End Sub
    Private Function ReturnModifiedUnit(ByRef val As Double, ByRef conv As Double, ByRef iROUND As Integer) As Double
        Dim X As Double
        ' val is a Double, so its text almost always parses back. The result is val multiplied by
        ' conv and rounded to iROUND places. For example, val 10, conv 0.5 and iROUND 2 give 5. If
        ' parsing fails, val is returned unchanged.
        If Double.TryParse(val, X) Then
            X = X * conv
            Return Math.Round(X, iROUND)
        Else
            Return val
        End If
    End Function
End Class
