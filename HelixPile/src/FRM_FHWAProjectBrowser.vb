Partial Public Class FRM_FHWAProjectBrowser

    ' Project summary data class
    Public Class ProjectSummary
        Public Property ProjectKey As Integer
        Public Property ProjectName As String
        Public Property Description As String
        Public Property Location As String
        Public Property Engineer As String
        Public Property State As String
        Public Property LoadTestCount As Integer
        Public Property PileCount As Integer
        Public Property PileTypes As String
        Public Property DateCreated As Date?
        Public Property HasCPTData As Boolean
        Public Property HasSPTData As Boolean
    End Class

    ' Form-level variables
    Private allProjects As List(Of ProjectSummary)
    Private filteredProjects As List(Of ProjectSummary)
    Private retriever As MOD_ImportFHWAdatabase.FHWADataRetriever
    Private selectedProject As ProjectSummary

    ' Initialize the form
    Public Sub New(ByVal presetConnectionString As String)
        ' InitializeProject creates the controls that InitializeData fills, so this order is
        ' required.
        InitializeProject()
        InitializeData()
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        ' Set form background color
        Me.BackColor = Color.FromArgb(213, 228, 242)  ' Light blue background

        ' Check if preset connection string was provided
        If Not String.IsNullOrEmpty(presetConnectionString) Then
            ' Set the connection string
            Me.txtConnectionString.Text = presetConnectionString
            ' The preset string stays read-only even if the connection below fails.
            Me.txtConnectionString.ReadOnly = True  ' Disable editing

            ' Auto-connect using the preset string
            Try
                Me.SetStatus("Connecting to selected database...")
                ' The handler catches its own errors and reports them, so this Catch only sees
                ' exceptions raised outside that handler's Try.
                Me.btnConnect_Click(Me.btnConnect, EventArgs.Empty)  ' Run the Connect button's handler
            Catch ex As Exception
                MessageBox.Show($"Error connecting to database: {ex.Message}", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' Setup the form layout and controls
    Private Sub InitializeProject()


        ' Setup form properties
        Me.Text = "FHWA Project Browser"
        Me.Size = New Size(1200, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimumSize = New Size(800, 500)

        ' Create main layout container
        Dim layoutPanel As New TableLayoutPanel()
        layoutPanel.Dock = DockStyle.Fill
        layoutPanel.ColumnCount = 1
        layoutPanel.RowCount = 5
        ' The fixed rows take 80+80+60+30 = 250 pixels, and the grid row takes all the remaining
        ' height.
        layoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 80)) ' Connection section
        layoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 80)) ' Filter section
        layoutPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100)) ' DataGridView (expandable)
        layoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 60)) ' Buttons
        layoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30)) ' Status bar

        ' Connection section
        Dim connGroup As New GroupBox()
        connGroup.Text = "Database Connection"
        connGroup.Dock = DockStyle.Fill
        connGroup.Padding = New Padding(10, 20, 10, 10)

        Dim connLayout As New TableLayoutPanel()
        connLayout.Dock = DockStyle.Fill
        connLayout.ColumnCount = 3
        ' This is the only percent column, so it takes all width left after the two 80-pixel
        ' button columns.
        connLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 70))
        connLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
        connLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))

        Me.txtConnectionString = New TextBox()
        Me.txtConnectionString.Dock = DockStyle.Fill
        Me.txtConnectionString.Text = "Server=your_server;Database=FHWA_Database;Integrated Security=true;"
        Me.txtConnectionString.Anchor = AnchorStyles.Left Or AnchorStyles.Right

        Me.btnConnect = New Button()
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.Dock = DockStyle.Fill

        Me.btnRefresh = New Button()
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.Dock = DockStyle.Fill
        ' Refresh stays disabled until a connect succeeds.
        Me.btnRefresh.Enabled = False

        connLayout.Controls.Add(Me.txtConnectionString, 0, 0)
        connLayout.Controls.Add(Me.btnConnect, 1, 0)
        connLayout.Controls.Add(Me.btnRefresh, 2, 0)
        connGroup.Controls.Add(connLayout)

        ' Filter section
        Dim filterGroup As New GroupBox()
        filterGroup.Text = "Filters"
        filterGroup.Dock = DockStyle.Fill
        filterGroup.Padding = New Padding(10, 20, 10, 10)

        Dim filterLayout As New TableLayoutPanel()
        filterLayout.Dock = DockStyle.Fill
        filterLayout.ColumnCount = 6
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60))  ' Search label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))   ' Search box
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))  ' State label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))   ' State dropdown
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70))  ' Pile type label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))   ' Pile type dropdown

        Dim lblSearch As New Label()
        lblSearch.Text = "Search:"
        lblSearch.TextAlign = ContentAlignment.MiddleLeft
        lblSearch.Dock = DockStyle.Fill

        Me.txtSearch = New TextBox()
        Me.txtSearch.Dock = DockStyle.Fill
        Me.txtSearch.Text = "Search projects..."
        Me.txtSearch.ForeColor = Color.Gray

        Dim lblState As New Label()
        lblState.Text = "State:"
        lblState.TextAlign = ContentAlignment.MiddleLeft
        lblState.Dock = DockStyle.Fill

        Me.cmbStateFilter = New ComboBox()
        Me.cmbStateFilter.Dock = DockStyle.Fill
        Me.cmbStateFilter.DropDownStyle = ComboBoxStyle.DropDownList

        Dim lblPileType As New Label()
        lblPileType.Text = "Pile Type:"
        lblPileType.TextAlign = ContentAlignment.MiddleLeft
        lblPileType.Dock = DockStyle.Fill

        Me.cmbPileTypeFilter = New ComboBox()
        Me.cmbPileTypeFilter.Dock = DockStyle.Fill
        Me.cmbPileTypeFilter.DropDownStyle = ComboBoxStyle.DropDownList

        filterLayout.Controls.Add(lblSearch, 0, 0)
        filterLayout.Controls.Add(Me.txtSearch, 1, 0)
        filterLayout.Controls.Add(lblState, 2, 0)
        filterLayout.Controls.Add(Me.cmbStateFilter, 3, 0)
        filterLayout.Controls.Add(lblPileType, 4, 0)
        filterLayout.Controls.Add(Me.cmbPileTypeFilter, 5, 0)
        filterGroup.Controls.Add(filterLayout)

        ' DataGridView for project summaries
        Me.dgvProjects = New DataGridView()
        Me.dgvProjects.Dock = DockStyle.Fill
        ' Only the columns defined below appear; ProjectKey is shown in the row headers instead.
        Me.dgvProjects.AutoGenerateColumns = False
        Me.dgvProjects.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvProjects.MultiSelect = False
        Me.dgvProjects.ReadOnly = True
        Me.dgvProjects.AllowUserToAddRows = False
        Me.dgvProjects.AllowUserToDeleteRows = False
        Me.dgvProjects.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Setup DataGridView columns
        SetupDataGridColumns()

        ' Button panel
        Dim buttonPanel As New Panel()
        buttonPanel.Dock = DockStyle.Fill
        buttonPanel.Padding = New Padding(10, 10, 10, 5)

        Dim btnLayout As New FlowLayoutPanel()
        btnLayout.Dock = DockStyle.Fill
        btnLayout.FlowDirection = FlowDirection.RightToLeft
        btnLayout.WrapContents = False
        btnLayout.AutoSize = False

        Me.btnClose = New Button()
        Me.btnClose.Text = "Close"
        Me.btnClose.Size = New Size(80, 35)
        ' Setting DialogResult to Cancel here also makes the Close button return Cancel when the
        ' form is shown modally.
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right

        Me.btnImportSelected = New Button()
        Me.btnImportSelected.Text = "Import Selected"
        Me.btnImportSelected.Size = New Size(120, 35)
        ' Import stays disabled until a row is selected.
        Me.btnImportSelected.Enabled = False
        Me.btnImportSelected.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right

        ' Add controls: Since we are using a RightToLeft layout, we add the "Close" button first so that it appears as the rightmost control
        btnLayout.Controls.Add(Me.btnClose)
        btnLayout.Controls.Add(Me.btnImportSelected)

        buttonPanel.Controls.Add(btnLayout)

        ' Status bar
        Dim statusPanel As New Panel()
        statusPanel.Dock = DockStyle.Fill
        statusPanel.Padding = New Padding(0)
        statusPanel.BackColor = SystemColors.Control

        Me.lblStatus = New Label()
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.Dock = DockStyle.Fill
        Me.lblStatus.TextAlign = ContentAlignment.MiddleLeft
        Me.lblStatus.Padding = New Padding(5, 5, 0, 5)
        Me.lblStatus.BackColor = SystemColors.Control

        Me.progressBar = New ProgressBar()
        Me.progressBar.Width = 200
        Me.progressBar.Height = 20
        Me.progressBar.Visible = False
        Me.progressBar.Dock = DockStyle.Right
        Me.progressBar.Margin = New Padding(0, 5, 5, 5)

        statusPanel.Controls.Add(Me.lblStatus)
        statusPanel.Controls.Add(Me.progressBar)

        ' Add everything to the layout
        layoutPanel.Controls.Add(connGroup, 0, 0)
        layoutPanel.Controls.Add(filterGroup, 0, 1)
        layoutPanel.Controls.Add(Me.dgvProjects, 0, 2)
        layoutPanel.Controls.Add(buttonPanel, 0, 3)
        layoutPanel.Controls.Add(statusPanel, 0, 4)

        ' Add layout to form
        Me.Controls.Add(layoutPanel)
    End Sub

    ' Setup DataGridView columns
    Private Sub SetupDataGridColumns()

        ' Clear existing columns
        Me.dgvProjects.Columns.Clear()
        Me.dgvProjects.Columns.Clear()

        ' Configure row headers to display ProjectKey
        Me.dgvProjects.RowHeadersVisible = True
        ' 60 pixels is the width of the row header that holds the ProjectKey.
        Me.dgvProjects.RowHeadersWidth = 60

        ' Add event to set row header values when data is bound
        AddHandler Me.dgvProjects.DataBindingComplete, AddressOf dgvProjects_DataBindingComplete

        ' Project Name
        Dim colName As New DataGridViewTextBoxColumn()
        colName.HeaderText = "Project Name"
        colName.DataPropertyName = "ProjectName"
        ' The fill weights add up to 112, so this column gets about 25/112, roughly 22%, of the
        ' grid width.
        colName.FillWeight = 25
        colName.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colName)

        ' Location
        Dim colLocation As New DataGridViewTextBoxColumn()
        colLocation.HeaderText = "Location"
        colLocation.DataPropertyName = "Location"
        colLocation.FillWeight = 20
        colLocation.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colLocation)

        ' State (extracted)
        Dim colState As New DataGridViewTextBoxColumn()
        colState.HeaderText = "State"
        colState.DataPropertyName = "State"
        colState.FillWeight = 8
        colState.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colState)

        ' Engineer
        Dim colEngineer As New DataGridViewTextBoxColumn()
        colEngineer.HeaderText = "Engineer"
        colEngineer.DataPropertyName = "Engineer"
        colEngineer.FillWeight = 15
        colEngineer.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colEngineer)

        ' Pile Count
        Dim colPileCount As New DataGridViewTextBoxColumn()
        colPileCount.HeaderText = "Piles"
        colPileCount.DataPropertyName = "PileCount"
        colPileCount.FillWeight = 8
        colPileCount.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colPileCount.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colPileCount)

        ' Load Test Count
        Dim colLoadTestCount As New DataGridViewTextBoxColumn()
        colLoadTestCount.HeaderText = "Load Tests"
        colLoadTestCount.DataPropertyName = "LoadTestCount"
        colLoadTestCount.FillWeight = 8
        colLoadTestCount.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colLoadTestCount.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colLoadTestCount)

        ' Pile Types
        Dim colPileTypes As New DataGridViewTextBoxColumn()
        colPileTypes.HeaderText = "Pile Types"
        colPileTypes.DataPropertyName = "PileTypes"
        colPileTypes.FillWeight = 16
        colPileTypes.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colPileTypes)

        ' CPT Data checkbox
        Dim colCPT As New DataGridViewCheckBoxColumn()
        colCPT.HeaderText = "CPT"
        colCPT.DataPropertyName = "HasCPTData"
        colCPT.FillWeight = 6
        colCPT.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colCPT)

        ' SPT Data checkbox
        Dim colSPT As New DataGridViewCheckBoxColumn()
        colSPT.HeaderText = "SPT"
        colSPT.DataPropertyName = "HasSPTData"
        colSPT.FillWeight = 6
        colSPT.SortMode = DataGridViewColumnSortMode.Automatic
        Me.dgvProjects.Columns.Add(colSPT)

    End Sub

    Private Sub dgvProjects_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvProjects.DataBindingComplete
        ' Set row header values based on ProjectKey
        For i As Integer = 0 To Me.dgvProjects.Rows.Count - 1
            ' Row i is assumed to show filteredProjects(i); the bound check keeps extra grid rows
            ' from indexing past the list.
            If i < Me.filteredProjects.Count Then
                Me.dgvProjects.Rows(i).HeaderCell.Value = Me.filteredProjects(i).ProjectKey.ToString()
            End If
        Next
    End Sub

    ' Initialize form data
    Private Sub InitializeData()
        Me.allProjects = New List(Of ProjectSummary)
        Me.filteredProjects = New List(Of ProjectSummary)

        ' Populate state filter (will be populated when projects are loaded)
        Me.cmbStateFilter.Items.Add("All States")
        ' Index 0 is the "All" entry that ApplyFilters treats as no filter.
        Me.cmbStateFilter.SelectedIndex = 0

        ' Populate pile type filter (will be updated based on actual pile types in data)
        Me.cmbPileTypeFilter.Items.Add("All Pile Types")
        Me.cmbPileTypeFilter.SelectedIndex = 0
    End Sub

    ' Event handlers for UI actions
    Private Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        Try
            Me.SetStatus("Connecting to database...")
            Me.ShowProgress(True)

            ' Create the FHWA data retriever with the connection string
            Me.retriever = New MOD_ImportFHWAdatabase.FHWADataRetriever(Me.txtConnectionString.Text)

            ' Test the connection by getting available projects
            Dim projects = Me.retriever.GetAvailableProjects()

            ' If successful, enable controls and load data
            Me.btnRefresh.Enabled = True
            ' Connect works once per dialog; after that, Refresh reuses the same retriever.
            Me.btnConnect.Enabled = False
            Me.txtConnectionString.ReadOnly = True

            Me.SetStatus($"Connected successfully. Found {projects.Count} projects.")

            ' Load project summaries
            Me.LoadProjects()

        Catch ex As Exception
            MessageBox.Show($"Connection failed: {ex.Message}", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.SetStatus("Connection failed")
        Finally
            Me.ShowProgress(False)
        End Try
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Me.LoadProjects()
    End Sub

    ' Load projects and create summaries
    Private Sub LoadProjects()
        ' Before a successful connect there is nothing to load.
        If Me.retriever Is Nothing Then Return

        Me.btnRefresh.Enabled = False
        Try
            Me.SetStatus("Loading projects...")
            Me.ShowProgress(True)

            ' Get basic project list
            Dim availableProjects = Me.retriever.GetAvailableProjects()
            ' If GetAvailableProjects throws, the earlier list is kept. Errors for a single
            ' project are caught inside the loop, so one project cannot abort the load.
            Me.allProjects.Clear()

            ' Create summaries for each project
            For i As Integer = 0 To availableProjects.Count - 1
                Dim proj = availableProjects(i)
                Dim summary As New ProjectSummary()

                ' Copy basic info
                summary.ProjectKey = proj.ProjectKey
                summary.ProjectName = proj.ProjectName
                summary.Description = proj.Description
                summary.Location = proj.Location
                summary.Engineer = proj.Engineer
                summary.DateCreated = proj.DateCreated

                ' Extract state from location (assuming format like "City, State")
                summary.State = ExtractStateFromLocation(proj.Location)

                ' Get additional statistics
                Try
                    Dim stats = Me.retriever.GetFHWAProjectStatistics(proj.ProjectKey)
                    ' Check if stats contains the key before accessing it
                    If stats.ContainsKey("LoadTestCount") Then
                        ' A missing key leaves LoadTestCount at 0.
                        summary.LoadTestCount = CInt(stats("LoadTestCount"))
                    End If

                    ' Sum pile counts by type if available
                    If stats.ContainsKey("PileTypes") Then
                        ' PileCount sums every type, including those with zero count, while
                        ' PileTypes lists only counts above zero. Example: {X:3, Y:0, Z:2} gives
                        ' PileCount 5 and PileTypes "X(3), Z(2)". Without this key, PileTypes
                        ' stays Nothing, so the project never matches a pile-type filter.
                        Dim pileTypes = DirectCast(stats("PileTypes"), Dictionary(Of String, Integer))
                        summary.PileCount = pileTypes.Values.Sum()
                        summary.PileTypes = String.Join(", ", pileTypes.Where(Function(kvp) kvp.Value > 0).Select(Function(kvp) $"{kvp.Key}({kvp.Value})"))
                    End If

                    ' Quick check for field data
                    summary.HasCPTData = CheckForCPTData(proj.ProjectKey)
                    ' Both checks return False on their own errors, so an exception from them
                    ' never reaches the Catch below.
                    summary.HasSPTData = CheckForSPTData(proj.ProjectKey)

                Catch ex As Exception
                    ' If we can't get stats, just leave defaults
                    summary.LoadTestCount = 0
                    summary.PileCount = 0
                    ' "Unknown" has no known prefix, so ParsePileTypes returns it as a type of its
                    ' own, and it shows up in the pile-type dropdown. HasCPTData and HasSPTData
                    ' stay False here.
                    summary.PileTypes = "Unknown"
                End Try

                Me.allProjects.Add(summary)

                ' Update status periodically
                Me.SetStatus($"Loading project {i + 1} of {availableProjects.Count}...")
            Next

            ' Populate filter dropdowns
            Me.PopulateFilterDropdowns()

            ' Apply initial filter (show all)
            Me.ApplyFilters()

            Me.SetStatus($"Loaded {Me.allProjects.Count} projects successfully.")

        Catch ex As Exception
            MessageBox.Show($"Error loading projects: {ex.Message}", "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.SetStatus("Error loading projects")
        Finally
            Me.ShowProgress(False)
            Me.btnRefresh.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Examples: "City, TX" gives "TX"; "A, B, C" gives "C"; "tx" gives "TX"; "Texas" gives
    ''' "Texas"; Nothing or "" gives "Unknown". A location of only spaces gives "", which is left
    ''' out of the state dropdown. Only the two-letter case is upper-cased.
    ''' </summary>
    Private Function ExtractStateFromLocation(location As String) As String
        If String.IsNullOrEmpty(location) Then Return "Unknown"

        ' Simple state extraction - assumes format like "City, State" or just "State"
        Dim parts = location.Split(","c)
        If parts.Length >= 2 Then
            Return parts.Last.Trim()
        ElseIf location.Trim().Length = 2 Then
            ' Treat a two-letter location as a state abbreviation
            Return location.Trim().ToUpper()
        Else
            Return location.Trim()
        End If
    End Function

    Private Function CheckForCPTData(projectKey As Integer) As Boolean
        ' Use fast existence check
        Try
            ' Any failure counts as "no CPT data" rather than stopping the load.
            Return Me.retriever.QuickCheckForCPTData(projectKey)
        Catch
            Return False
        End Try
    End Function

    Private Function CheckForSPTData(projectKey As Integer) As Boolean
        ' Use fast existence check
        Try
            ' Any failure counts as "no SPT data".
            Return Me.retriever.QuickCheckForSPTData(projectKey)
        Catch
            Return False
        End Try
    End Function

    Private Sub PopulateFilterDropdowns()
        ' Populate state filter
        Me.cmbStateFilter.Items.Clear()
        ' "All States" must stay at index 0, because ApplyFilters treats index 0 as no filter.
        Me.cmbStateFilter.Items.Add("All States")

        ' Empty states are dropped, but "Unknown" is kept as a selectable state.
        Dim states = Me.allProjects.Select(Function(p) p.State).Distinct().Where(Function(s) Not String.IsNullOrEmpty(s)).OrderBy(Function(s) s)
        For Each state In states
            Me.cmbStateFilter.Items.Add(state)
        Next

        ' This resets any earlier state choice. LoadProjects runs ApplyFilters after both
        ' dropdowns are rebuilt, so the grid matches the reset filters.
        Me.cmbStateFilter.SelectedIndex = 0

        ' Populate pile type filter with actual pile types found in data
        Me.cmbPileTypeFilter.Items.Clear()
        ' "All Pile Types" must stay at index 0 for the same reason.
        Me.cmbPileTypeFilter.Items.Add("All Pile Types")

        ' Extract actual pile type full names from the PileTypes strings
        Dim uniquePileTypes As New HashSet(Of String)

        For Each project In Me.allProjects
            If Not String.IsNullOrEmpty(project.PileTypes) Then
                ' Parse pile types using the same logic as ParsePileTypes
                Dim pileTypes = Me.ParsePileTypes(project.PileTypes)
                For Each pileType In pileTypes
                    If Not String.IsNullOrEmpty(pileType) Then
                        uniquePileTypes.Add(pileType)
                    End If
                Next
            End If
        Next

        ' Add the actual pile types found in the data
        For Each pileType In uniquePileTypes.OrderBy(Function(t) t)
            Me.cmbPileTypeFilter.Items.Add(pileType)
        Next

        Me.cmbPileTypeFilter.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Undoes the join that builds PileTypes, where each entry is "Key(count)" joined by ", ". A
    ''' key may itself contain commas, so a fragment that does not start with a listed prefix is
    ''' glued back onto the entry before it. Example: "SC: a, b(3), T: c(2)" gives "SC: a, b" and
    ''' "T: c". The caller must not pass Nothing; an empty string gives an empty list.
    ''' </summary>
    Private Function ParsePileTypes(pileTypesString As String) As List(Of String)
        ' Parse pile types using same logic as form-level parsing - return full pile type names
        Dim cleanTypes As New List(Of String)

        ' List of known pile types from the SPT view (make sure this matches your data)
        Dim knownPileTypes() As String = {
        "SC:", "SPO:", "T:", "SPC:", "SH:", "BC:", "CMP:", "M:", "OC:",
        "RC:", "ST:", "MI:", "AC:", "CC:", "FC:", "SP:"
    }

        ' Split by comma but remember positions of each split
        Dim fragments As String() = pileTypesString.Split(","c)
        Dim currentPileType As String = ""

        For Each fragment In fragments
            Dim trimmedFragment As String = fragment.Trim()

            ' Check if this fragment starts with a known pile type prefix
            If knownPileTypes.Any(Function(prefix) trimmedFragment.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) Then

                ' If we already have a pile type being processed, finalize it
                If Not String.IsNullOrEmpty(currentPileType) Then
                    ' Everything from the first "(" on is dropped, which strips the count, but it
                    ' would also cut a key that contains "(" itself.
                    Dim beforeCount As String = currentPileType.Split("("c)(0).Trim()
                    cleanTypes.Add(beforeCount)
                End If

                ' Start a new pile type - KEEP the full identifier
                currentPileType = trimmedFragment

            ElseIf Not String.IsNullOrEmpty(currentPileType) Then
                ' This fragment doesn't start a new pile type, so it's likely part of the previous one
                currentPileType &= ", " & trimmedFragment
            Else
                ' Text before any known pile type starts the current entry
                currentPileType = trimmedFragment
            End If
        Next

        ' Don't forget to add the last pile type
        If Not String.IsNullOrEmpty(currentPileType) Then
            Dim beforeCount As String = currentPileType.Split("("c)(0).Trim()
            cleanTypes.Add(beforeCount)
        End If

        Return cleanTypes
    End Function


    ''' <summary>
    ''' The three filters combine with AND. A SelectedIndex of 0 means the "All" entry, so no filter
    ''' is applied for that dropdown.
    ''' </summary>
    Private Sub ApplyFilters()
        ' Start with all projects
        Me.filteredProjects = Me.allProjects.ToList()

        ' Apply search filter
        If Not String.IsNullOrEmpty(Me.txtSearch.Text) AndAlso Me.txtSearch.Text <> "Search projects..." Then
            Dim searchTerm = Me.txtSearch.Text.ToLower()
            Me.filteredProjects = Me.filteredProjects.Where(
                Function(p) (Not String.IsNullOrEmpty(p.ProjectName) AndAlso p.ProjectName.ToLower().Contains(searchTerm)) Or
                           (Not String.IsNullOrEmpty(p.Location) AndAlso p.Location.ToLower().Contains(searchTerm)) Or
                           (Not String.IsNullOrEmpty(p.Engineer) AndAlso p.Engineer.ToLower().Contains(searchTerm)) Or
                           (Not String.IsNullOrEmpty(p.Description) AndAlso p.Description.ToLower().Contains(searchTerm))
            ).ToList()
        End If

        ' Apply state filter
        If Me.cmbStateFilter.SelectedIndex > 0 Then
            Dim selectedState = Me.cmbStateFilter.SelectedItem.ToString()
            Me.filteredProjects = Me.filteredProjects.Where(
                Function(p) p.State = selectedState
            ).ToList()
        End If

        ' Apply pile type filter
        If Me.cmbPileTypeFilter.SelectedIndex > 0 Then
            Dim selectedPileType = Me.cmbPileTypeFilter.SelectedItem.ToString()
            Me.filteredProjects = Me.filteredProjects.Where(
                Function(p)
                    If Not String.IsNullOrEmpty(p.PileTypes) Then
                        ' Use ParsePileTypes to get clean pile type names for filtering
                        Dim parsedTypes = Me.ParsePileTypes(p.PileTypes)
                        ' This uses the same parser that filled the dropdown, so dropdown entries
                        ' compare equal to the parsed names, ignoring case.
                        Return parsedTypes.Any(Function(pt) pt.Equals(selectedPileType, StringComparison.OrdinalIgnoreCase))
                    End If
                    Return False
                End Function
            ).ToList()
        End If

        ' Refresh the DataGridView
        Me.dgvProjects.DataSource = Nothing
        ' Binding raises DataBindingComplete, which reads filteredProjects by row index, so the
        ' list must be assigned before the grid is bound to it.
        Me.dgvProjects.DataSource = Me.filteredProjects
        Me.dgvProjects.Refresh()

        ' Update status
        Me.SetStatus($"Showing {Me.filteredProjects.Count} of {Me.allProjects.Count} projects")
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        ' allProjects is Nothing while InitializeProject sets the placeholder text, and empty
        ' until a load finishes; this check skips filtering in both cases.
        If Me.allProjects IsNot Nothing AndAlso Me.allProjects.Count > 0 Then
            Me.ApplyFilters()
        End If
    End Sub

    Private Sub cmbStateFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStateFilter.SelectedIndexChanged
        ' Same check, so the initial SelectedIndex settings in InitializeData do not filter an
        ' empty list.
        If Me.allProjects IsNot Nothing AndAlso Me.allProjects.Count > 0 Then
            Me.ApplyFilters()
        End If
    End Sub

    Private Sub cmbPileTypeFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPileTypeFilter.SelectedIndexChanged
        ' Same check for the pile-type dropdown.
        If Me.allProjects IsNot Nothing AndAlso Me.allProjects.Count > 0 Then
            Me.ApplyFilters()
        End If
    End Sub

    Private Sub dgvProjects_SelectionChanged(sender As Object, e As EventArgs) Handles dgvProjects.SelectionChanged
        If Me.dgvProjects.SelectedRows.Count > 0 Then
            ' Get the selected project from the highlighted row to ensure visual consistency
            Me.selectedProject = DirectCast(Me.dgvProjects.SelectedRows(0).DataBoundItem, ProjectSummary)
            Me.btnImportSelected.Enabled = True
        Else
            Me.selectedProject = Nothing
            Me.btnImportSelected.Enabled = False
        End If
    End Sub

    Private Sub dgvProjects_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProjects.CellDoubleClick
        ' RowIndex -1 is the column header row, so double-clicking a header does not import.
        If e.RowIndex >= 0 Then
            Me.ImportSelectedProject()
        End If
    End Sub

    Private Sub btnImportSelected_Click(sender As Object, e As EventArgs) Handles btnImportSelected.Click
        Me.ImportSelectedProject()
    End Sub

    Private Sub ImportSelectedProject()
        ' With nothing selected, Import and double-click do nothing.
        If Me.selectedProject IsNot Nothing Then
            Try
                ' Confirm import
                Dim result = MessageBox.Show(
                $"Import project '{Me.selectedProject.ProjectName}'?" & vbCrLf &
                $"Location: {Me.selectedProject.Location}" & vbCrLf &
                $"Piles: {Me.selectedProject.PileCount}" & vbCrLf &
                $"Load Tests: {Me.selectedProject.LoadTestCount}" & vbCrLf &
                $"Pile Types: {Me.selectedProject.PileTypes}",
                "Confirm Import",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

                If result = System.Windows.Forms.DialogResult.Yes Then
                    ' Set dialog result and close
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If

            Catch ex As Exception
                MessageBox.Show($"Error importing project: {ex.Message}", "Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' Utility methods
    Private Sub SetStatus(message As String)
        Me.lblStatus.Text = message
        ' DoEvents lets the label repaint while database calls block the UI thread. It also
        ' processes pending clicks, so other handlers can run in the middle of a load.
        Application.DoEvents()
    End Sub

    Private Sub ShowProgress(show As Boolean)
        Me.progressBar.Visible = show
        If show Then
            ' Marquee style animates without a value, because the load reports no measurable
            ' progress to the bar.
            Me.progressBar.Style = ProgressBarStyle.Marquee
        Else
            Me.progressBar.Style = ProgressBarStyle.Blocks
        End If
        Application.DoEvents()
    End Sub

    ' Properties to access selected project info
    Public ReadOnly Property SelectedProjectKey As Integer
        Get
            ' -1 means no selection, so the caller must check for it before using the key.
            Return If(Me.selectedProject IsNot Nothing, Me.selectedProject.ProjectKey, -1)
        End Get
    End Property

    Public ReadOnly Property SelectedProjectInfo As ProjectSummary
        Get
            Return Me.selectedProject
        End Get
    End Property

    ' Connection string getter for the main form
    Public ReadOnly Property ConnectionString As String
        Get
            ' This returns the text as it stands, which is the default template if the user never
            ' changed it.
            Return Me.txtConnectionString.Text
        End Get
    End Property

    ' Close button event
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Close the form when the Close button is clicked.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
