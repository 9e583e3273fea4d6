' Lets the user pick one pile-test project from an OLE DB database and hands it back to the caller
' through the dialog result. The constructor stores the database path, builds every control in
' code and, when a path is given, runs the Connect handler. That handler opens the connection,
' reads each test row into a TestRecord through LoadTestData, then rolls the tests up per project
' number in GroupTestsIntoProjects, which fills the dropdowns and calls ApplyFilters to bind the
' grid. Every filter control reruns ApplyFilters once projects exist. A confirmed import closes
' the form with OK so the caller can read SelectedProjectInfo, and the connection stays open from
' Connect until the form closes.
Imports System.Data.OleDb
Public Class FRM_pilotprojectbrowser

    ' Private fields
    Private allProjects As List(Of PilotProjectSummary)
    ''' <summary>
    ''' Subset of allProjects currently bound to the grid; ApplyFilters replaces it with a new list
    ''' on each run rather than editing it in place.
    ''' </summary>
    Private filteredProjects As List(Of PilotProjectSummary)
    ''' <summary>
    ''' Flat list of every row read by LoadTestData, including rows with a blank project number,
    ''' which are left out of allProjects but still feed the filter dropdowns.
    ''' </summary>
    Private allTests As List(Of TestRecord)
    ''' <summary>
    ''' Kept in step with the grid by dgvProjects_SelectionChanged; Nothing when no row is selected,
    ''' and read by ImportSelectedProject and SelectedProjectInfo.
    ''' </summary>
    Private selectedProject As PilotProjectSummary
    ''' <summary>
    ''' Opened once by btnConnect_Click and reused by btnRefresh_Click; closed by btnClose_Click or
    ''' OnFormClosing.
    ''' </summary>
    Private dbConnection As OleDbConnection
    ''' <summary>
    ''' Set only in the constructor and used both to open the connection and as the value of the
    ''' ConnectionString property.
    ''' </summary>
    Private dbFilePath As String

    ' Data model classes
    Public Class PilotProjectSummary
        ''' <summary>
        ''' One row of the grid, built by GroupTestsIntoProjects from all tests that share a project
        ''' number. HasUsableStatic, HasUsableDynamic and CompleteRecords hold counts of tests, not
        ''' flags; the capacity fields stay 0 and the date fields stay Nothing when no test supplies
        ''' a value.
        ''' </summary>
        Public Property ProjectNumber As String
        Public Property ProjectName As String
        Public Property TestCount As Integer
        Public Property Counties As String
        Public Property PileTypes As String
        Public Property SoilTypes As String
        Public Property Contractors As String
        Public Property FirstTestDate As Date?
        Public Property LastTestDate As Date?
        Public Property TotalCapacity As Integer
        Public Property AverageCapacity As Integer
        Public Property MinCapacity As Integer
        Public Property MaxCapacity As Integer
        Public Property HasUsableStatic As Integer
        Public Property HasUsableDynamic As Integer
        Public Property CompleteRecords As Integer
        Public Property TestIDs As List(Of Integer)
        Public Property TestFolders As String
    End Class

    ''' <summary>
    ''' One test row after LoadTestData has mapped it: text fields become "" and numbers become 0
    ''' when the column is null, and the coded county, pile type and soil columns are already
    ''' translated into names through the lookup tables.
    ''' </summary>
    Public Class TestRecord
        Public Property ID As Integer
        Public Property LabNumber As String
        Public Property TestFolder As String
        Public Property ProjectNumber As String
        Public Property Contractor As String
        Public Property County As String
        Public Property PileType As String
        Public Property DateTested As Date?
        Public Property DavissonCapacity As Integer
        Public Property EmbeddedPileLength As Double
        Public Property SoilClassification As String
        Public Property UsableStatic As Boolean
        Public Property UsableDynamic As Boolean
        Public Property RecordComplete As Boolean
    End Class

    ' Constructor accepting the file path
    Public Sub New(ByVal presetFilePath As String)
        ' Store the file path first
        dbFilePath = presetFilePath

        ' Build the form's controls
        InitializeForm()

        ' Initialize data
        InitializeData()

        ' The path and connection steps come after InitializeForm because they write to
        ' txtFilePath and the status label, which InitializeForm creates, and after InitializeData
        ' because LoadTestData clears allTests, which must already exist.
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        ' Set light sky blue background
        Me.BackColor = Color.FromArgb(213, 228, 242)

        ' If path is provided, connect automatically
        If Not String.IsNullOrEmpty(presetFilePath) Then
            ' The box is also read-only from InitializeForm; this step repeats it after showing
            ' the given path.
            txtFilePath.Text = presetFilePath
            txtFilePath.ReadOnly = True
            Try
                ' btnConnect_Click catches and reports its own errors, so this Try only covers
                ' anything that escapes it.
                SetStatus("Connecting to selected database...")
                ' Run the "Connect" button's Click handler to load data
                btnConnect_Click(btnConnect, EventArgs.Empty)
            Catch ex As Exception
                MessageBox.Show($"Error connecting to database: {ex.Message}", "Connection Error",
                             MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole layout in code: a five-row table holding the connection box, filters, grid,
    ''' buttons and status bar, with the grid row taking all height left after the fixed rows of 80,
    ''' 120, 60 and 30 pixels.
    ''' </summary>
    Private Sub InitializeForm()
        ' Set form properties
        Me.Text = "PILOT Iowa Project Browser"
        Me.Size = New Size(1400, 750)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimumSize = New Size(1000, 600)

        ' Create main layout
        Dim mainLayout As New TableLayoutPanel()
        ' Only one column, so each row of the form spans its full width and resizes with it.
        mainLayout.Dock = DockStyle.Fill
        mainLayout.ColumnCount = 1
        mainLayout.RowCount = 5
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 80))  ' Top controls
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 120)) ' Filters (increased height for checkboxes)
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))  ' DataGridView
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 60))  ' Buttons
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30))  ' Status bar

        ' Top panel with database connection
        Dim topPanel As New GroupBox()
        ' Extra top padding keeps the inner layout clear of the group box caption.
        topPanel.Text = "Database Connection"
        topPanel.Dock = DockStyle.Fill
        topPanel.Padding = New Padding(10, 20, 10, 10)

        Dim dbLayout As New TableLayoutPanel()
        dbLayout.Dock = DockStyle.Fill
        dbLayout.ColumnCount = 3
        ' The path box takes the remaining width while both buttons keep a fixed 80 pixels.
        dbLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 70))
        dbLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
        dbLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))

        ' File path textbox
        txtFilePath = New TextBox()
        ' Filled in by the constructor; the user cannot type a path here.
        txtFilePath.Dock = DockStyle.Fill
        txtFilePath.ReadOnly = True
        ' Add background color for read-only state
        txtFilePath.BackColor = SystemColors.Window

        ' Connect button
        btnConnect = New Button()
        ' Its Click handler runs btnConnect_Click, which also disables this button after a
        ' successful connection.
        btnConnect.Text = "Connect"
        btnConnect.Dock = DockStyle.Fill

        ' Refresh button
        btnRefresh = New Button()
        ' Stays disabled until btnConnect_Click succeeds, because refreshing needs the open
        ' connection.
        btnRefresh.Text = "Refresh"
        btnRefresh.Dock = DockStyle.Fill
        ' Enabled at the end of a successful connect, and left as it was when a connect fails.
        btnRefresh.Enabled = False

        ' Column 0 is the wide path box; columns 1 and 2 are the two fixed-width buttons.
        dbLayout.Controls.Add(txtFilePath, 0, 0)
        dbLayout.Controls.Add(btnConnect, 1, 0)
        dbLayout.Controls.Add(btnRefresh, 2, 0)
        topPanel.Controls.Add(dbLayout)

        ' Filters panel with two rows
        Dim filterPanel As New GroupBox()
        ' Two rows: the search box and two dropdowns above, the checkboxes and soil dropdown
        ' below.
        filterPanel.Text = "Filters"
        filterPanel.Dock = DockStyle.Fill
        filterPanel.Padding = New Padding(10, 20, 10, 10)

        ' Six columns alternate fixed-width labels with percentage-width inputs, so the search box
        ' gets 40 percent of the free width and each dropdown 20 percent.
        Dim filterLayout As New TableLayoutPanel()
        filterLayout.Dock = DockStyle.Fill
        filterLayout.RowCount = 2
        filterLayout.ColumnCount = 6
        filterLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50)) ' First row for dropdowns
        filterLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50)) ' Second row for checkboxes
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60))  ' Label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))   ' Search box
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60))  ' Label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20))   ' County dropdown
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70))  ' Label
        filterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20))   ' Pile type dropdown

        ' Labels fill their cell and centre vertically so they line up with the inputs beside
        ' them.
        Dim lblSearch As New Label()
        lblSearch.Text = "Search:"
        lblSearch.TextAlign = ContentAlignment.MiddleLeft
        lblSearch.Dock = DockStyle.Fill

        ' The gray placeholder text is shown until the box gets focus; txtSearch_Enter and
        ' txtSearch_Leave swap it in and out, and ApplyFilters ignores it.
        txtSearch = New TextBox()
        txtSearch.Dock = DockStyle.Fill
        ' Setting this text raises TextChanged while allProjects is still Nothing, which is why
        ' txtSearch_TextChanged checks allProjects first.
        txtSearch.Text = "Search projects..."
        txtSearch.ForeColor = Color.Gray

        Dim lblCounty As New Label()
        lblCounty.Text = "County:"
        lblCounty.TextAlign = ContentAlignment.MiddleLeft
        lblCounty.Dock = DockStyle.Fill

        ' DropDownList stops free typing, so the selection is always "All Counties" at index 0 or
        ' one of the names added by PopulateFilters.
        cmbCountyFilter = New ComboBox()
        cmbCountyFilter.Dock = DockStyle.Fill
        ' Same rule as the other dropdowns: ApplyFilters treats index 0 as no filter.
        cmbCountyFilter.DropDownStyle = ComboBoxStyle.DropDownList

        Dim lblPileType As New Label()
        lblPileType.Text = "Pile Type:"
        lblPileType.TextAlign = ContentAlignment.MiddleLeft
        lblPileType.Dock = DockStyle.Fill

        cmbPileTypeFilter = New ComboBox()
        cmbPileTypeFilter.Dock = DockStyle.Fill
        cmbPileTypeFilter.DropDownStyle = ComboBoxStyle.DropDownList

        ' Row 0 holds the label and input pairs in column order 0 to 5.
        filterLayout.Controls.Add(lblSearch, 0, 0)
        filterLayout.Controls.Add(txtSearch, 1, 0)
        filterLayout.Controls.Add(lblCounty, 2, 0)
        filterLayout.Controls.Add(cmbCountyFilter, 3, 0)
        filterLayout.Controls.Add(lblPileType, 4, 0)
        filterLayout.Controls.Add(cmbPileTypeFilter, 5, 0)

        ' Second row for checkboxes
        Dim checkboxPanel As New FlowLayoutPanel()
        ' A flow panel lets the checkboxes size to their text instead of being forced into the six
        ' table columns.
        checkboxPanel.Dock = DockStyle.Fill
        checkboxPanel.FlowDirection = FlowDirection.LeftToRight
        checkboxPanel.Padding = New Padding(10, 5, 0, 0)

        ' Each checkbox keeps only projects with at least one matching test; see ApplyFilters.
        chkUsableStaticOnly = New CheckBox()
        chkUsableStaticOnly.Text = "Has Usable Static Tests"
        chkUsableStaticOnly.AutoSize = True
        chkUsableStaticOnly.Margin = New Padding(0, 0, 20, 0)

        chkUsableDynamicOnly = New CheckBox()
        chkUsableDynamicOnly.Text = "Has Usable Dynamic Tests"
        chkUsableDynamicOnly.AutoSize = True
        chkUsableDynamicOnly.Margin = New Padding(0, 0, 20, 0)

        chkCompleteOnly = New CheckBox()
        chkCompleteOnly.Text = "Has Complete Records"
        chkCompleteOnly.AutoSize = True

        Dim lblSoilType As New Label()
        lblSoilType.Text = "  Soil Type:"
        lblSoilType.TextAlign = ContentAlignment.MiddleLeft
        lblSoilType.AutoSize = True
        lblSoilType.Margin = New Padding(20, 0, 5, 0)

        ' Fixed width because this dropdown sits in the flow panel and is not docked like the
        ' others.
        cmbSoilTypeFilter = New ComboBox()
        cmbSoilTypeFilter.DropDownStyle = ComboBoxStyle.DropDownList
        cmbSoilTypeFilter.Width = 120

        ' Order here is the left-to-right order on screen.
        checkboxPanel.Controls.AddRange({chkUsableStaticOnly, chkUsableDynamicOnly, chkCompleteOnly, lblSoilType, cmbSoilTypeFilter})
        ' Spanning all six columns gives the checkbox row the full width of the filter box.
        filterLayout.SetColumnSpan(checkboxPanel, 6)
        filterLayout.Controls.Add(checkboxPanel, 0, 1)

        filterPanel.Controls.Add(filterLayout)

        ' DataGridView for projects
        dgvProjects = New DataGridView()
        ' Bound to filteredProjects in ApplyFilters; read-only, single full-row selection so one
        ' row maps to one selectedProject.
        dgvProjects.Dock = DockStyle.Fill
        ' With auto-generation off, only the columns defined in SetupDataGridColumns appear, even
        ' though the bound class has more properties.
        dgvProjects.AutoGenerateColumns = False
        dgvProjects.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvProjects.MultiSelect = False
        dgvProjects.ReadOnly = True
        dgvProjects.AllowUserToAddRows = False
        dgvProjects.AllowUserToDeleteRows = False
        ' Fill mode stretches the columns across the grid, so the widths set in
        ' SetupDataGridColumns act as relative sizes.
        dgvProjects.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Setup columns
        SetupDataGridColumns()

        ' Buttons panel
        Dim buttonPanel As New Panel()
        ' The padding keeps the buttons off the grid above and the status bar below.
        buttonPanel.Dock = DockStyle.Fill
        buttonPanel.Padding = New Padding(10, 10, 10, 5)

        Dim buttonFlow As New FlowLayoutPanel()
        buttonFlow.Dock = DockStyle.Fill
        ' Right-to-left flow puts the first control added, Close, at the far right and Import
        ' Selected Project to its left.
        buttonFlow.FlowDirection = FlowDirection.RightToLeft
        buttonFlow.WrapContents = False

        ' Its Click handler closes the form with a Cancel result.
        btnClose = New Button()
        btnClose.Text = "Close"
        btnClose.Size = New Size(100, 35)
        btnClose.Margin = New Padding(5)

        ' Wider than Close to fit its longer caption.
        btnImportSelected = New Button()
        btnImportSelected.Text = "Import Selected Project"
        btnImportSelected.Size = New Size(160, 35)
        btnImportSelected.Margin = New Padding(5)
        ' Enabled only while a grid row is selected, by dgvProjects_SelectionChanged.
        btnImportSelected.Enabled = False

        buttonFlow.Controls.Add(btnClose)
        buttonFlow.Controls.Add(btnImportSelected)
        buttonPanel.Controls.Add(buttonFlow)

        ' Status bar
        Dim statusPanel As New Panel()
        ' The label docks left and the progress bar right, so status text and the marquee never
        ' overlap.
        statusPanel.Dock = DockStyle.Fill
        statusPanel.Padding = New Padding(5, 0, 5, 0)

        ' Updated through SetStatus, which also lets the label repaint during long loads.
        lblStatus = New Label()
        lblStatus.Text = "Connecting to database..."
        lblStatus.Dock = DockStyle.Left
        lblStatus.AutoSize = True
        lblStatus.TextAlign = ContentAlignment.MiddleLeft

        ' Hidden until ShowProgress(True) shows it during connect and refresh.
        progressBar = New ProgressBar()
        progressBar.Dock = DockStyle.Right
        progressBar.Width = 200
        progressBar.Visible = False
        ' Marquee style animates without a known amount of work, which fits loads that report no
        ' progress.
        progressBar.Style = ProgressBarStyle.Marquee

        ' The label docks left and the progress bar right within the same status panel.
        statusPanel.Controls.Add(lblStatus)
        statusPanel.Controls.Add(progressBar)

        ' Add all panels to main layout
        mainLayout.Controls.Add(topPanel, 0, 0)
        ' Row indexes match the row styles added above: 0 connection, 1 filters, 2 grid, 3
        ' buttons, 4 status.
        mainLayout.Controls.Add(filterPanel, 0, 1)
        mainLayout.Controls.Add(dgvProjects, 0, 2)
        mainLayout.Controls.Add(buttonPanel, 0, 3)
        mainLayout.Controls.Add(statusPanel, 0, 4)

        ' The main layout is the only control added directly to the form; every other control sits
        ' inside it.
        Me.Controls.Add(mainLayout)
    End Sub

    ''' <summary>
    ''' Defines the grid columns and hooks custom formatting. Columns with a DataPropertyName read
    ''' the matching PilotProjectSummary property; the TestIDs and CapacityRange columns have none
    ''' and get their text from dgvProjects_CellFormatting.
    ''' </summary>
    Private Sub SetupDataGridColumns()
        ' Clearing first means a second call does not add the columns twice, though it would add
        ' the CellFormatting handler again.
        dgvProjects.Columns.Clear()

        ' Project Info Columns
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "TestIDs",
            .HeaderText = "ID",
            .Width = 100,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleLeft
            }
        })

        ' Bound to ProjectNumber, which is also the grouping key in GroupTestsIntoProjects.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "ProjectNumber",
            .HeaderText = "Project Number",
            .DataPropertyName = "ProjectNumber",
            .Width = 150
        })

        ' The count of every test grouped under the project, whatever its capacity or usable
        ' flags.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "TestCount",
            .HeaderText = "# Tests",
            .DataPropertyName = "TestCount",
            .Width = 70,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }
        })

        ' A comma-joined list of distinct county names, which ApplyFilters also searches.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Counties",
            .HeaderText = "Counties",
            .DataPropertyName = "Counties",
            .Width = 120
        })

        ' Comma-joined distinct pile type names, matched whole-entry by the pile type filter.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "PileTypes",
            .HeaderText = "Pile Types",
            .DataPropertyName = "PileTypes",
            .Width = 150
        })

        ' Capacity Columns
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "AverageCapacity",
            .HeaderText = "Avg Capacity",
            .DataPropertyName = "AverageCapacity",
            .Width = 90,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleRight,
                .Format = "0 tons"
            }
        })

        ' No DataPropertyName: the "min-max tons" text is built per cell in
        ' dgvProjects_CellFormatting from MinCapacity and MaxCapacity.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "CapacityRange",
            .HeaderText = "Capacity Range",
            .Width = 110,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleRight
            }
        })

        ' Date Columns
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "FirstTestDate",
            .HeaderText = "First Test",
            .DataPropertyName = "FirstTestDate",
            .Width = 90,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Format = "MM/dd/yyyy"
            }
        })

        ' Nullable dates show as blank cells when a project has no dated tests.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "LastTestDate",
            .HeaderText = "Last Test",
            .DataPropertyName = "LastTestDate",
            .Width = 90,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Format = "MM/dd/yyyy"
            }
        })

        ' Usability Indicators
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "HasUsableStatic",
            .HeaderText = "Static OK",
            .DataPropertyName = "HasUsableStatic",
            .Width = 70,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }
        })

        ' Shows the number of usable dynamic tests, not a yes or no value.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "HasUsableDynamic",
            .HeaderText = "Dynamic OK",
            .DataPropertyName = "HasUsableDynamic",
            .Width = 80,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }
        })

        ' Shows the number of tests marked complete, out of the project's test count.
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "CompleteRecords",
            .HeaderText = "Complete",
            .DataPropertyName = "CompleteRecords",
            .Width = 70,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }
        })

        ' Contractors Column
        dgvProjects.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Contractors",
            .HeaderText = "Contractors",
            .DataPropertyName = "Contractors",
            .Width = 150
        })

        ' Bind event handler for custom formatting
        AddHandler dgvProjects.CellFormatting, AddressOf dgvProjects_CellFormatting
    End Sub

    ''' <summary>
    ''' Fills the two unbound columns. Header cells are skipped by the row index check. For a
    ''' project with capacities 120 and 150 the range cell shows "120-150 tons"; a project with no
    ''' positive capacity shows "0-0 tons" because both fields stay 0. TestIDs joins as "12, 15,
    ''' 19", or blank when the list is empty.
    ''' </summary>
    Private Sub dgvProjects_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex >= 0 Then
            ' The cast holds because the grid is only ever bound to a List(Of PilotProjectSummary)
            ' in ApplyFilters.
            Dim project As PilotProjectSummary = DirectCast(dgvProjects.Rows(e.RowIndex).DataBoundItem, PilotProjectSummary)

            ' Format capacity range
            If e.ColumnIndex = dgvProjects.Columns("CapacityRange").Index Then
                ' Setting FormattingApplied stops the grid from running its own formatting over
                ' this text.
                e.Value = $"{project.MinCapacity}-{project.MaxCapacity} tons"
                e.FormattingApplied = True
                Return
            End If

            ' Format test IDs
            If e.ColumnIndex = dgvProjects.Columns("TestIDs").Index Then
                ' TestIDs is set for every project in GroupTestsIntoProjects; the Nothing check
                ' covers rows created any other way.
                If project.TestIDs IsNot Nothing AndAlso project.TestIDs.Count > 0 Then
                    e.Value = String.Join(", ", project.TestIDs)
                Else
                    e.Value = ""
                End If
                e.FormattingApplied = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must run before any load, because LoadTestData and GroupTestsIntoProjects clear these lists
    ''' instead of creating them.
    ''' </summary>
    Private Sub InitializeData()
        allProjects = New List(Of PilotProjectSummary)()
        filteredProjects = New List(Of PilotProjectSummary)()
        allTests = New List(Of TestRecord)()
    End Sub

    ''' <summary>
    ''' Opens the database, loads and groups all tests, then disables Connect and enables Refresh.
    ''' On any error the progress bar is hidden, a message box shows the reason and Connect stays
    ''' enabled so the user can try again.
    ''' </summary>
    Private Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        ' Errors from LoadTestData arrive wrapped with an "Error loading test data" prefix, so the
        ' message box shows that prefix plus the original text.
        Try
            SetStatus("Connecting to database...")
            ShowProgress(True)

            ' Create connection using existing method
            If dbConnection IsNot Nothing Then dbConnection.Close()
            ' Any earlier connection is closed first so a second connect does not leave it open.
            dbConnection = CreatePILOTConnection(dbFilePath)
            ' Opened once here and left open; LoadTestData and btnRefresh_Click depend on it
            ' staying open.
            dbConnection.Open()

            ' Load all test data
            LoadTestData()

            ' Group tests into projects
            GroupTestsIntoProjects()

            ' Enable refresh button
            btnRefresh.Enabled = True
            ' Disabling Connect means later reloads go through Refresh and reuse this connection.
            btnConnect.Enabled = False

            ' The count of projects can be lower than the count of tests, because tests with a
            ' blank project number are loaded but not grouped.
            SetStatus($"Connected. Loaded {allProjects.Count} projects with {allTests.Count} tests.")
            ShowProgress(False)

        Catch ex As Exception
            ' The progress bar is hidden before the message box so it is not left animating behind
            ' the dialog.
            ShowProgress(False)
            MessageBox.Show($"Error connecting to database:{vbCrLf}{vbCrLf}{ex.Message}",
                          "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetStatus("Connection failed.")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds allTests from the main test table. The three lookup tables are read first so each
    ''' coded column can be turned into a name as rows are mapped. A null code becomes 0 and any
    ''' code missing from its lookup becomes "", so an unknown county shows as blank instead of
    ''' failing. Any error is rethrown with context and the original as inner exception.
    ''' </summary>
    Private Sub LoadTestData()
        Try
            ' Cleared rather than replaced, so a refresh never mixes old and new rows.
            allTests.Clear()

            ' Load lookup tables
            Dim pileTypes As Dictionary(Of Integer, String) = LoadPileTypes(dbConnection)
            ' Each lookup maps an integer code to its display name.
            Dim soilClassifications As Dictionary(Of Integer, String) = LoadSoilClassifications(dbConnection)
            ' All three lookups are read before the row loop so each row is translated without
            ' further queries.
            Dim counties As Dictionary(Of Integer, String) = LoadIowaCounties(dbConnection)

            ' Load data from main table
            Dim dt As DataTable = GetPILOTTestList(dbConnection)

            ' The column names here must match the column names in the table returned by
            ' GetPILOTTestList exactly, or the row lookup throws and the whole load fails.
            For Each row As DataRow In dt.Rows
                Dim test As New TestRecord()

                ' Map the fields
                test.ID = If(IsDBNull(row("ID")), 0, CInt(row("ID")))
                ' Null text columns become "", so later grouping and filtering never see Nothing.
                test.LabNumber = If(IsDBNull(row("Lab Number")), "", row("Lab Number").ToString())
                test.TestFolder = If(IsDBNull(row("Test Folder")), "", row("Test Folder").ToString())
                test.ProjectNumber = If(IsDBNull(row("Project Number")), "", row("Project Number").ToString())
                test.Contractor = If(IsDBNull(row("Contractor")), "", row("Contractor").ToString())

                ' Handle County lookup (INTEGER reference)
                Dim countyCode As Integer = If(IsDBNull(row("County")), 0, CInt(row("County")))
                ' ContainsKey guards the lookup: for example code 0 from a null cell, or any code
                ' not in the table, gives "".
                test.County = If(counties.ContainsKey(countyCode), counties(countyCode), "")

                ' Handle Pile Type lookup (INTEGER reference)
                Dim pileTypeCode As Integer = If(IsDBNull(row("Pile Type")), 0, CInt(row("Pile Type")))
                ' The pile type name is what the pile type dropdown lists and matches against.
                test.PileType = If(pileTypes.ContainsKey(pileTypeCode), pileTypes(pileTypeCode), "")

                ' Other fields
                test.DateTested = If(IsDBNull(row("Date Tested")), New Date?(), CDate(row("Date Tested")))
                ' CInt rounds a fractional value, so the capacity is held as whole tons; null
                ' becomes 0, which grouping later leaves out of the capacity statistics.
                test.DavissonCapacity = If(IsDBNull(row("Davisson Pile Capacity")), 0, CInt(row("Davisson Pile Capacity")))
                ' Null becomes 0 for the embedded length.
                test.EmbeddedPileLength = If(IsDBNull(row("Embedded Pile Length")), 0, CDbl(row("Embedded Pile Length")))

                ' Handle Soil Classification lookup (INTEGER reference)
                Dim soilClassCode As Integer = If(IsDBNull(row("Test Site Soil Classification")), 0, CInt(row("Test Site Soil Classification")))
                ' The soil name feeds both SoilTypes on the project and the soil type dropdown.
                test.SoilClassification = If(soilClassifications.ContainsKey(soilClassCode), soilClassifications(soilClassCode), "")

                ' Null flags count as False, so such a test adds nothing to the usable or complete
                ' counts.
                test.UsableStatic = If(IsDBNull(row("Usable-Static Test")), False, CBool(row("Usable-Static Test")))
                test.UsableDynamic = If(IsDBNull(row("Usable-Dynamic Test")), False, CBool(row("Usable-Dynamic Test")))
                test.RecordComplete = If(IsDBNull(row("Record Complete")), False, CBool(row("Record Complete")))

                allTests.Add(test)
            Next

        Catch ex As Exception
            ' The wrapper keeps the original exception as inner exception while adding which step
            ' failed.
            Throw New Exception($"Error loading test data: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rolls allTests up into one PilotProjectSummary per non-blank project number, sorts them by
    ''' number, then refreshes the dropdowns and the grid. Because PopulateFilters resets each
    ''' dropdown to index 0, any earlier filter choice is cleared on each connect or refresh.
    ''' </summary>
    Private Sub GroupTestsIntoProjects()
        ' Cleared first because the list is rebuilt in full on every connect and refresh.
        allProjects.Clear()

        ' Group tests by ProjectNumber
        Dim projectGroups = allTests _
            .Where(Function(t) Not String.IsNullOrEmpty(t.ProjectNumber)) _
            .GroupBy(Function(t) t.ProjectNumber)

        ' Tests with a blank project number never reach this loop and so appear in no project.
        For Each group In projectGroups
            Dim projectSummary As New PilotProjectSummary()
            ' Materialised once because the group is enumerated many times below.
            Dim tests = group.ToList()

            ' The key is the exact project number, so numbers that differ only in case or spacing
            ' form separate projects.
            projectSummary.ProjectNumber = group.Key
            ' The name simply repeats the number.
            projectSummary.ProjectName = group.Key  ' Using ProjectNumber as name for now
            ' Counts every test in the group, including those with zero capacity or no date.
            projectSummary.TestCount = tests.Count

            ' Aggregate test information
            projectSummary.TestIDs = tests.Select(Function(t) t.ID).ToList()
            ' Distinct folders joined with ", ", without removing blank names.
            projectSummary.TestFolders = String.Join(", ", tests.Select(Function(t) t.TestFolder).Distinct())

            ' Aggregate counties and pile types
            projectSummary.Counties = String.Join(", ", tests.Select(Function(t) t.County).Where(Function(c) Not String.IsNullOrEmpty(c)).Distinct())
            ' Blank names are dropped before Distinct, so a project whose tests have no known pile
            ' type gets an empty string rather than ", ".
            projectSummary.PileTypes = String.Join(", ", tests.Select(Function(t) t.PileType).Where(Function(p) Not String.IsNullOrEmpty(p)).Distinct())
            projectSummary.SoilTypes = String.Join(", ", tests.Select(Function(t) t.SoilClassification).Where(Function(s) Not String.IsNullOrEmpty(s)).Distinct())
            projectSummary.Contractors = String.Join(", ", tests.Select(Function(t) t.Contractor).Where(Function(c) Not String.IsNullOrEmpty(c)).Distinct())

            ' Date ranges
            Dim testDates = tests.Where(Function(t) t.DateTested IsNot Nothing).Select(Function(t) t.DateTested.Value)
            ' The dates stay Nothing when no test in the project has a date, and the grid shows
            ' blank cells.
            If testDates.Any() Then
                projectSummary.FirstTestDate = testDates.Min()
                projectSummary.LastTestDate = testDates.Max()
            End If

            ' Capacity statistics
            Dim capacities = tests.Where(Function(t) t.DavissonCapacity > 0).Select(Function(t) t.DavissonCapacity)
            ' Only positive capacities count. For 0, 120 and 151 the values are 120 and 151: total
            ' 271, min 120, max 151, and the average 135.5 becomes 136 because CInt rounds halves
            ' to the even integer; 134.5 would give 134.
            If capacities.Any() Then
                projectSummary.TotalCapacity = capacities.Sum()
                ' CInt rounds rather than truncates the average.
                projectSummary.AverageCapacity = CInt(capacities.Average())
                projectSummary.MinCapacity = capacities.Min()
                projectSummary.MaxCapacity = capacities.Max()
            End If

            ' Usability indicators
            projectSummary.HasUsableStatic = tests.Where(Function(t) t.UsableStatic).Count()
            ' These are counts of tests, so the checkbox filters in ApplyFilters test them with >
            ' 0.
            projectSummary.HasUsableDynamic = tests.Where(Function(t) t.UsableDynamic).Count()
            projectSummary.CompleteRecords = tests.Where(Function(t) t.RecordComplete).Count()

            ' Added in group order; the sort follows the loop.
            allProjects.Add(projectSummary)
        Next

        ' Sort projects by project number
        allProjects = allProjects.OrderBy(Function(p) p.ProjectNumber).ToList()

        ' Populate filter dropdowns
        PopulateFilters()
        ' PopulateFilters resets the dropdowns one at a time, and each change can already rerun
        ' ApplyFilters; this final call makes sure the grid reflects all three reset dropdowns,
        ' and binds an empty grid when no projects were found, where the event handlers skip
        ' filtering.
        ApplyFilters()
    End Sub

    ''' <summary>
    ''' Refills the three dropdowns from allTests with distinct, sorted, non-blank names, each led
    ''' by an "All ..." entry at index 0. Clearing and resetting each dropdown raises
    ''' SelectedIndexChanged, which reruns ApplyFilters whenever projects exist.
    ''' </summary>
    Private Sub PopulateFilters()
        ' Populate County filter dropdown
        cmbCountyFilter.Items.Clear()
        ' Index 0 is the no-filter entry; ApplyFilters only filters when the index is above 0.
        cmbCountyFilter.Items.Add("All Counties")

        ' Built from tests, not projects, so a county seen only on a test without a project number
        ' is still offered and would match no row.
        Dim allCounties = allTests _
            .Where(Function(t) Not String.IsNullOrEmpty(t.County)) _
            .Select(Function(t) t.County) _
            .Distinct() _
            .OrderBy(Function(c) c)

        For Each county As String In allCounties
            cmbCountyFilter.Items.Add(county)
        Next
        ' Selecting index 0 clears any county filter left from a previous load.
        cmbCountyFilter.SelectedIndex = 0

        ' Populate Pile Type filter dropdown
        cmbPileTypeFilter.Items.Clear()
        ' Index 0 again means no pile type filter.
        cmbPileTypeFilter.Items.Add("All Pile Types")

        Dim allPileTypes = allTests _
            .Where(Function(t) Not String.IsNullOrEmpty(t.PileType)) _
            .Select(Function(t) t.PileType) _
            .Distinct() _
            .OrderBy(Function(p) p)

        For Each pileType As String In allPileTypes
            cmbPileTypeFilter.Items.Add(pileType)
        Next
        ' Resets to no pile type filter after each load.
        cmbPileTypeFilter.SelectedIndex = 0

        ' Populate Soil Type filter dropdown
        cmbSoilTypeFilter.Items.Clear()
        ' Index 0 again means no soil type filter.
        cmbSoilTypeFilter.Items.Add("All Soil Types")

        Dim allSoilTypes = allTests _
            .Where(Function(t) Not String.IsNullOrEmpty(t.SoilClassification)) _
            .Select(Function(t) t.SoilClassification) _
            .Distinct() _
            .OrderBy(Function(s) s)

        For Each soilType As String In allSoilTypes
            cmbSoilTypeFilter.Items.Add(soilType)
        Next
        ' Resets to no soil type filter after each load.
        cmbSoilTypeFilter.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Starts from a copy of allProjects and narrows it with each active filter in turn, so the
    ''' filters combine as AND. The result replaces the grid's data source and the status line shows
    ''' how many projects are left.
    ''' </summary>
    Private Sub ApplyFilters()
        ' ToList copies the list so narrowing filteredProjects never changes allProjects.
        filteredProjects = allProjects.ToList()

        ' Apply text search filter
        If Not String.IsNullOrEmpty(txtSearch.Text) AndAlso txtSearch.Text <> "Search projects..." Then
            ' Both sides are lowered so the search ignores case; it matches any part of the
            ' project number, county list or contractor list, so "ad" finds a project whose
            ' Counties is "Adair, Boone".
            Dim searchText As String = txtSearch.Text.ToLower()
            ' Each check guards its own Nothing case with AndAlso; Or then keeps a project if any
            ' of the three fields match.
            filteredProjects = filteredProjects.Where(
            Function(p) (Not String.IsNullOrEmpty(p.ProjectNumber) AndAlso p.ProjectNumber.ToLower().Contains(searchText)) Or
                       (Not String.IsNullOrEmpty(p.Counties) AndAlso p.Counties.ToLower().Contains(searchText)) Or
                       (Not String.IsNullOrEmpty(p.Contractors) AndAlso p.Contractors.ToLower().Contains(searchText))
        ).ToList()
        End If

        ' Apply County filter
        If cmbCountyFilter.SelectedIndex > 0 Then
            ' SelectedItem is one of the strings added in PopulateFilters.
            Dim selectedCounty As String = cmbCountyFilter.SelectedItem.ToString()
            ' Counties, PileTypes and SoilTypes are never Nothing after grouping, because
            ' String.Join returns an empty string for an empty sequence. The match is a
            ' case-sensitive test for a whole entry of the joined list.
            filteredProjects = filteredProjects.Where(
            Function(p) (", " & p.Counties & ", ").Contains(", " & selectedCounty & ", ")
        ).ToList()
        End If

        ' Apply Pile Type filter
        If cmbPileTypeFilter.SelectedIndex > 0 Then
            ' Same whole-entry match as counties: with PileTypes "H-Pile, Pipe", both sides padded
            ' with ", " give ", H-Pile, Pipe, ", which contains ", Pipe, ".
            Dim selectedPileType As String = cmbPileTypeFilter.SelectedItem.ToString()
            filteredProjects = filteredProjects.Where(
            Function(p) (", " & p.PileTypes & ", ").Contains(", " & selectedPileType & ", ")
        ).ToList()
        End If

        ' Apply Soil Type filter
        If cmbSoilTypeFilter.SelectedIndex > 0 Then
            ' Matched against SoilTypes the same way, as a whole comma-separated entry.
            Dim selectedSoilType As String = cmbSoilTypeFilter.SelectedItem.ToString()
            filteredProjects = filteredProjects.Where(
            Function(p) (", " & p.SoilTypes & ", ").Contains(", " & selectedSoilType & ", ")
        ).ToList()
        End If

        ' Apply Usable Static filter if checked
        If chkUsableStaticOnly.Checked Then
            ' A project passes if at least one of its tests is marked usable for static testing.
            filteredProjects = filteredProjects.Where(
            Function(p) p.HasUsableStatic > 0
        ).ToList()
        End If

        ' Apply Usable Dynamic filter if checked
        If chkUsableDynamicOnly.Checked Then
            ' A project passes if at least one of its tests is marked usable for dynamic testing.
            filteredProjects = filteredProjects.Where(
            Function(p) p.HasUsableDynamic > 0
        ).ToList()
        End If

        ' Apply Complete Records filter if checked
        If chkCompleteOnly.Checked Then
            ' A project passes if at least one of its tests is marked complete.
            filteredProjects = filteredProjects.Where(
            Function(p) p.CompleteRecords > 0
        ).ToList()
        End If

        ' Refresh the DataGridView
        dgvProjects.DataSource = Nothing
        ' Clearing the source first makes the grid rebind even if it would otherwise treat the new
        ' list as unchanged; rebinding also raises SelectionChanged, so selectedProject and the
        ' import button follow the new rows.
        dgvProjects.DataSource = filteredProjects
        ' Repaints the grid so the unbound cells are formatted again for the new rows.
        dgvProjects.Refresh()

        ' Shows the filtered count against the full count, for example "Showing 3 of 40 projects".
        SetStatus($"Showing {filteredProjects.Count} of {allProjects.Count} projects")
    End Sub

    ' Event handlers
    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        ' The guard stops filtering before any data exists, for example when InitializeForm sets
        ' the placeholder text.
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Clears the placeholder on focus so the user starts from an empty box; the resulting
    ''' TextChanged reruns ApplyFilters with no search text.
    ''' </summary>
    Private Sub txtSearch_Enter(sender As Object, e As EventArgs) Handles txtSearch.Enter
        ' Only the exact placeholder text is cleared, so a real search the user typed is kept.
        If txtSearch.Text = "Search projects..." Then
            txtSearch.Text = ""
            txtSearch.ForeColor = Color.Black
        End If
    End Sub

    Private Sub txtSearch_Leave(sender As Object, e As EventArgs) Handles txtSearch.Leave
        ' An empty or blank box gets the placeholder back, which ApplyFilters treats the same as
        ' no search.
        If String.IsNullOrWhiteSpace(txtSearch.Text) Then
            txtSearch.Text = "Search projects..."
            txtSearch.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Also raised while PopulateFilters clears and resets the dropdown; the guard skips filtering
    ''' until projects are loaded.
    ''' </summary>
    Private Sub cmbCountyFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCountyFilter.SelectedIndexChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Same guard as the other filter handlers.
    ''' </summary>
    Private Sub cmbPileTypeFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPileTypeFilter.SelectedIndexChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Same guard as the other filter handlers.
    ''' </summary>
    Private Sub cmbSoilTypeFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSoilTypeFilter.SelectedIndexChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Each checkbox change reruns the full filter chain.
    ''' </summary>
    Private Sub chkUsableStaticOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsableStaticOnly.CheckedChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Same guard as the other filter handlers.
    ''' </summary>
    Private Sub chkUsableDynamicOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsableDynamicOnly.CheckedChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Same guard as the other filter handlers.
    ''' </summary>
    Private Sub chkCompleteOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkCompleteOnly.CheckedChanged
        If allProjects IsNot Nothing AndAlso allProjects.Count > 0 Then
            ApplyFilters()
        End If
    End Sub

    ''' <summary>
    ''' Reloads tests over the connection already opened by btnConnect_Click and regroups them. The
    ''' dropdowns are reset to their "All" entries, but the search text and checkboxes are kept and
    ''' applied to the new data.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        ' On error the grid keeps whatever GroupTestsIntoProjects last bound, and the status line
        ' keeps "Refreshing data...".
        Try
            SetStatus("Refreshing data...")
            ShowProgress(True)
            LoadTestData()
            GroupTestsIntoProjects()
            SetStatus($"Refreshed. Loaded {allProjects.Count} projects.")
            ShowProgress(False)
        Catch ex As Exception
            ShowProgress(False)
            MessageBox.Show($"Error refreshing data: {ex.Message}",
                          "Refresh Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fires on user clicks and whenever ApplyFilters rebinds the grid, so the import button is
    ''' enabled only while a row is really selected.
    ''' </summary>
    Private Sub dgvProjects_SelectionChanged(sender As Object, e As EventArgs) Handles dgvProjects.SelectionChanged
        If dgvProjects.SelectedRows.Count > 0 Then
            ' The cast holds because the grid's rows all come from the bound PilotProjectSummary
            ' list.
            selectedProject = DirectCast(dgvProjects.SelectedRows(0).DataBoundItem, PilotProjectSummary)
            btnImportSelected.Enabled = True
        Else
            selectedProject = Nothing
            btnImportSelected.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Header double-clicks have a row index of -1 and are ignored.
    ''' </summary>
    Private Sub dgvProjects_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProjects.CellDoubleClick
        ' The import acts on selectedProject, which the first click of a double-click has already
        ' set.
        If e.RowIndex >= 0 Then
            ' Double-click does the same as the Import button
            ImportSelectedProject()
        End If
    End Sub

    Private Sub btnImportSelected_Click(sender As Object, e As EventArgs) Handles btnImportSelected.Click
        ' Shares the confirm-and-close path with a grid double-click.
        ImportSelectedProject()
    End Sub

    ''' <summary>
    ''' Asks the user to confirm the selected project, showing its number, counts, counties, pile
    ''' types, capacity range and usable and complete counts. Yes closes the form with OK so the
    ''' caller can read SelectedProjectInfo; No leaves the form open and changes nothing.
    ''' </summary>
    Private Sub ImportSelectedProject()
        ' Does nothing when no row is selected.
        If selectedProject IsNot Nothing Then
            Try
                ' Show confirmation dialog with project details
                Dim confirmMessage As String = $"Project Number: {selectedProject.ProjectNumber}" & vbCrLf &
                                  $"Number of Tests: {selectedProject.TestCount}" & vbCrLf &
                                  $"Counties: {selectedProject.Counties}" & vbCrLf &
                                  $"Pile Types: {selectedProject.PileTypes}" & vbCrLf &
                                  $"Capacity Range: {selectedProject.MinCapacity}-{selectedProject.MaxCapacity} tons" & vbCrLf &
                                  $"Usable Static Tests: {selectedProject.HasUsableStatic}/{selectedProject.TestCount}" & vbCrLf &
                                  $"Usable Dynamic Tests: {selectedProject.HasUsableDynamic}/{selectedProject.TestCount}" & vbCrLf &
                                  $"Complete Records: {selectedProject.CompleteRecords}/{selectedProject.TestCount}"

                ' The usable and complete lines read as "2/5", meaning two of five tests in the
                ' project.
                Dim result = MessageBox.Show($"Import project '{selectedProject.ProjectNumber}' with all {selectedProject.TestCount} tests?" & vbCrLf & vbCrLf &
                                       confirmMessage,
                                       "Confirm Import",
                                       MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Question)

                ' Any answer other than Yes leaves the form open.
                If result = DialogResult.Yes Then
                    ' Close dialog and return the selected project info
                    DialogResult = DialogResult.OK
                    ' Closing runs OnFormClosing, which closes the database connection.
                    Me.Close()
                End If

            Catch ex As Exception
                ' Errors are shown and the form stays open.
                MessageBox.Show($"Error importing project: {ex.Message}", "Import Error",
                              MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Updates the status label and lets the form repaint, because the loads run on the UI thread
    ''' and would otherwise block painting until they finish.
    ''' </summary>
    Private Sub SetStatus(message As String)
        lblStatus.Text = message
        ' DoEvents lets the new text paint before the next blocking step starts.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the marquee bar during a load and hides it afterwards, switching back to block style
    ''' when hidden.
    ''' </summary>
    Private Sub ShowProgress(show As Boolean)
        progressBar.Visible = show
        ' Marquee only animates while shown; hidden, it goes back to Blocks style.
        progressBar.Style = If(show, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
        Application.DoEvents()
    End Sub

    ' Public property to get selected project info
    Public ReadOnly Property SelectedProjectInfo As PilotProjectSummary
        Get
            ' After an OK close this is the project the user confirmed; after Cancel it may still
            ' hold the last row selected.
            Return selectedProject
        End Get
    End Property

    ' Public property to access the database file path
    Public ReadOnly Property ConnectionString As String
        Get
            ' Returns the database file path given to the constructor.
            Return dbFilePath
        End Get
    End Property

    ''' <summary>
    ''' Closes the connection and ends the dialog with Cancel so the caller can tell no project was
    ''' chosen.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Close connection if open
        If dbConnection IsNot Nothing AndAlso dbConnection.State = ConnectionState.Open Then
            ' The state check skips the close when the connection never opened.
            dbConnection.Close()
        End If

        ' Set dialog result to Cancel so caller knows this was a cancel operation
        Me.DialogResult = DialogResult.Cancel
        ' OnFormClosing runs next and finds the connection already closed, so it does not close it
        ' twice.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every way the form closes, including the Import and Close buttons and the window's
    ''' close box, so the connection is always closed when the form goes away.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Clean up connection when form closes
        If dbConnection IsNot Nothing AndAlso dbConnection.State = ConnectionState.Open Then
            ' Only an open connection is closed, so a connection already closed by btnClose_Click
            ' is skipped.
            dbConnection.Close()
        End If
        ' The base call still raises FormClosing for any other handlers.
        MyBase.OnFormClosing(e)
    End Sub

End Class
