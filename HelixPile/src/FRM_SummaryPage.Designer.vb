Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SummaryPage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_SummaryPage))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.NavigationBar1 = New Elegant.Ui.NavigationBar()
        Me.ToggleButton3 = New Elegant.Ui.ToggleButton()
        Me.TOG_SummaryExtendedDS = New Elegant.Ui.ToggleButton()
        Me.ToggleButton4 = New Elegant.Ui.ToggleButton()
        Me.TOG_ExtendedOneDS = New Elegant.Ui.ToggleButton()
        Me.TOG_PLATE_RESULTS = New Elegant.Ui.ToggleButton()
        Me.TOG_PY_Response = New Elegant.Ui.ToggleButton()
        Me.TOG_PileCapSummary = New Elegant.Ui.ToggleButton()
        Me.TOG_PileCapReinforcement = New Elegant.Ui.ToggleButton()
        Me.TOG_PILE_CAP_PUNCHING = New Elegant.Ui.ToggleButton()
        Me.Separator1 = New Elegant.Ui.Separator()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.CHK_ShowAllPiles = New System.Windows.Forms.CheckBox()
        Me.PAN_Pile = New System.Windows.Forms.Panel()
        Me.listWalls = New Elegant.Ui.ComboBox()
        Me.Label2 = New Elegant.Ui.Label()
        Me.PAN_CAPS = New System.Windows.Forms.Panel()
        Me.CBX_Caps = New Elegant.Ui.ComboBox()
        Me.Label3 = New Elegant.Ui.Label()
        Me.BTN_CopyTable = New Elegant.Ui.Button()
        Me.Panel4 = New Elegant.Ui.Panel()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.Label1 = New Elegant.Ui.Label()
        Me.listDesignSections = New Elegant.Ui.ComboBox()
        Me.Button1 = New Elegant.Ui.Button()
        Me.BTN_GenReports = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TAB_SummaryVsDSextended = New System.Windows.Forms.TabPage()
        Me.DGV_ExtendedSummary = New System.Windows.Forms.DataGridView()
        Me.TAB_ExtendedOneDS = New System.Windows.Forms.TabPage()
        Me.DGV_ExtendedOneDS = New System.Windows.Forms.DataGridView()
        Me.TAB_PY_Response = New System.Windows.Forms.TabPage()
        Me.DGV_PY_Response = New System.Windows.Forms.DataGridView()
        Me.TAB_PLATES = New System.Windows.Forms.TabPage()
        Me.DGV_Plates = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CBX_StagesPlates = New Elegant.Ui.ComboBox()
        Me.TAB_PileCAPresults = New System.Windows.Forms.TabPage()
        Me.DGV_PileCapResults = New System.Windows.Forms.DataGridView()
        Me.TABPAGE_PILE_CAP_R = New System.Windows.Forms.TabPage()
        Me.DGV_PILE_CAP_REINFORCEMENT = New System.Windows.Forms.DataGridView()
        Me.TAB_PUNCHING = New System.Windows.Forms.TabPage()
        Me.DGV_PUNCHING = New System.Windows.Forms.DataGridView()
        Me.CNTM_Right = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PAN_502 = New System.Windows.Forms.Panel()
        Me.LinkLabel1_502 = New System.Windows.Forms.LinkLabel()
        Me.NavigationBar1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PAN_Pile.SuspendLayout()
        Me.PAN_CAPS.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TAB_SummaryVsDSextended.SuspendLayout()
        CType(Me.DGV_ExtendedSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_ExtendedOneDS.SuspendLayout()
        CType(Me.DGV_ExtendedOneDS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_PY_Response.SuspendLayout()
        CType(Me.DGV_PY_Response, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_PLATES.SuspendLayout()
        CType(Me.DGV_Plates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TAB_PileCAPresults.SuspendLayout()
        CType(Me.DGV_PileCapResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TABPAGE_PILE_CAP_R.SuspendLayout()
        CType(Me.DGV_PILE_CAP_REINFORCEMENT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_PUNCHING.SuspendLayout()
        CType(Me.DGV_PUNCHING, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_Right.SuspendLayout()
        Me.PAN_502.SuspendLayout()
        Me.SuspendLayout()
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'NavigationBar1
        '
        Me.NavigationBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.NavigationBar1.Controls.Add(Me.ToggleButton3)
        Me.NavigationBar1.Controls.Add(Me.TOG_SummaryExtendedDS)
        Me.NavigationBar1.Controls.Add(Me.ToggleButton4)
        Me.NavigationBar1.Controls.Add(Me.TOG_ExtendedOneDS)
        Me.NavigationBar1.Controls.Add(Me.TOG_PLATE_RESULTS)
        Me.NavigationBar1.Controls.Add(Me.TOG_PY_Response)
        Me.NavigationBar1.Controls.Add(Me.TOG_PileCapSummary)
        Me.NavigationBar1.Controls.Add(Me.TOG_PileCapReinforcement)
        Me.NavigationBar1.Controls.Add(Me.TOG_PILE_CAP_PUNCHING)
        Me.NavigationBar1.Controls.Add(Me.Separator1)
        Me.NavigationBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.NavigationBar1.Id = "8c79ce00-78a8-4478-abf1-6c7b44654f65"
        Me.NavigationBar1.Location = New System.Drawing.Point(0, 0)
        Me.NavigationBar1.Name = "NavigationBar1"
        Me.NavigationBar1.Size = New System.Drawing.Size(170, 510)
        Me.NavigationBar1.TabIndex = 1
        Me.NavigationBar1.Text = "NavigationBar1"
        Me.NavigationBar1.UseTabToNavigate = False
        Me.NavigationBar1.WrapNavigation = True
        '
        'ToggleButton3
        '
        Me.ToggleButton3.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToggleButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToggleButton3.Id = "30691a74-61a6-4234-a99a-81ea2e80ed12"
        Me.ToggleButton3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToggleButton3.InformativenessMinimumLevel = "Elegant.Ui.ButtonInformativenessLevel:LargeImage"
        Me.ToggleButton3.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToggleButton3.LargeImages.Images"), System.Drawing.Image))})
        Me.ToggleButton3.Location = New System.Drawing.Point(2, 2)
        Me.ToggleButton3.Name = "ToggleButton3"
        Me.ToggleButton3.Pressed = True
        Me.ToggleButton3.RadioGroupName = "NavigationBarToggleButtons"
        Me.ToggleButton3.Size = New System.Drawing.Size(166, 36)
        Me.ToggleButton3.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToggleButton3.SmallImages.Images"), System.Drawing.Image))})
        Me.ToggleButton3.TabIndex = 18
        Me.ToggleButton3.Text = "All Design Sections"
        Me.ToggleButton3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToggleButton3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_SummaryExtendedDS
        '
        Me.TOG_SummaryExtendedDS.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOG_SummaryExtendedDS.Id = "1961bf6e-4ab8-46c0-b68e-291bad32b6e1"
        Me.TOG_SummaryExtendedDS.Location = New System.Drawing.Point(2, 40)
        Me.TOG_SummaryExtendedDS.Name = "TOG_SummaryExtendedDS"
        Me.TOG_SummaryExtendedDS.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_SummaryExtendedDS.Size = New System.Drawing.Size(166, 25)
        Me.TOG_SummaryExtendedDS.TabIndex = 17
        Me.TOG_SummaryExtendedDS.Tag = "0"
        Me.TOG_SummaryExtendedDS.Text = "Summary Extended View"
        Me.TOG_SummaryExtendedDS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_SummaryExtendedDS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'ToggleButton4
        '
        Me.ToggleButton4.BackgroundImage = CType(resources.GetObject("ToggleButton4.BackgroundImage"), System.Drawing.Image)
        Me.ToggleButton4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToggleButton4.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToggleButton4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToggleButton4.Id = "b5fa3f3a-8c68-42eb-a9e0-d58df8f71a26"
        Me.ToggleButton4.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToggleButton4.InformativenessMinimumLevel = "Elegant.Ui.ButtonInformativenessLevel:LargeImage"
        Me.ToggleButton4.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToggleButton4.LargeImages.Images"), System.Drawing.Image))})
        Me.ToggleButton4.Location = New System.Drawing.Point(2, 67)
        Me.ToggleButton4.Name = "ToggleButton4"
        Me.ToggleButton4.Pressed = True
        Me.ToggleButton4.RadioGroupName = "NavigationBarToggleButtons"
        Me.ToggleButton4.Size = New System.Drawing.Size(166, 36)
        Me.ToggleButton4.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToggleButton4.SmallImages.Images"), System.Drawing.Image))})
        Me.ToggleButton4.TabIndex = 19
        Me.ToggleButton4.Text = "One Design Section"
        Me.ToggleButton4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToggleButton4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_ExtendedOneDS
        '
        Me.TOG_ExtendedOneDS.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOG_ExtendedOneDS.Id = "e1c3c910-a4a1-4ce4-97e8-feaf9c6640b7"
        Me.TOG_ExtendedOneDS.Location = New System.Drawing.Point(2, 105)
        Me.TOG_ExtendedOneDS.Name = "TOG_ExtendedOneDS"
        Me.TOG_ExtendedOneDS.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_ExtendedOneDS.Size = New System.Drawing.Size(166, 25)
        Me.TOG_ExtendedOneDS.TabIndex = 20
        Me.TOG_ExtendedOneDS.Tag = "1"
        Me.TOG_ExtendedOneDS.Text = "Extended Summary"
        Me.TOG_ExtendedOneDS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_ExtendedOneDS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_PLATE_RESULTS
        '
        Me.TOG_PLATE_RESULTS.Id = "1d6e0d14-c56c-4973-a36c-7af9b0cc6048"
        Me.TOG_PLATE_RESULTS.Location = New System.Drawing.Point(2, 132)
        Me.TOG_PLATE_RESULTS.Name = "TOG_PLATE_RESULTS"
        Me.TOG_PLATE_RESULTS.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_PLATE_RESULTS.Size = New System.Drawing.Size(166, 25)
        Me.TOG_PLATE_RESULTS.TabIndex = 32
        Me.TOG_PLATE_RESULTS.Tag = "3"
        Me.TOG_PLATE_RESULTS.Text = "Plate results"
        Me.TOG_PLATE_RESULTS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_PLATE_RESULTS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_PY_Response
        '
        Me.TOG_PY_Response.Id = "054551de-fb16-4898-9107-ddd1895f55d1"
        Me.TOG_PY_Response.Location = New System.Drawing.Point(2, 159)
        Me.TOG_PY_Response.Name = "TOG_PY_Response"
        Me.TOG_PY_Response.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_PY_Response.Size = New System.Drawing.Size(166, 25)
        Me.TOG_PY_Response.TabIndex = 31
        Me.TOG_PY_Response.Tag = "2"
        Me.TOG_PY_Response.Text = "Settlement response"
        Me.TOG_PY_Response.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_PY_Response.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_PileCapSummary
        '
        Me.TOG_PileCapSummary.Id = "7e2d11f4-c07a-40e9-9f94-ab90dd1a2448"
        Me.TOG_PileCapSummary.Location = New System.Drawing.Point(2, 186)
        Me.TOG_PileCapSummary.Name = "TOG_PileCapSummary"
        Me.TOG_PileCapSummary.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_PileCapSummary.Size = New System.Drawing.Size(166, 25)
        Me.TOG_PileCapSummary.TabIndex = 33
        Me.TOG_PileCapSummary.Tag = "4"
        Me.TOG_PileCapSummary.Text = "Pile Cap Summary"
        Me.TOG_PileCapSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_PileCapSummary.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_PileCapReinforcement
        '
        Me.TOG_PileCapReinforcement.Id = "883923a3-85cf-47f9-a994-7374419735e9"
        Me.TOG_PileCapReinforcement.Location = New System.Drawing.Point(2, 213)
        Me.TOG_PileCapReinforcement.Name = "TOG_PileCapReinforcement"
        Me.TOG_PileCapReinforcement.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_PileCapReinforcement.Size = New System.Drawing.Size(166, 25)
        Me.TOG_PileCapReinforcement.TabIndex = 34
        Me.TOG_PileCapReinforcement.Tag = "5"
        Me.TOG_PileCapReinforcement.Text = "Pile Cap Reinforcement"
        Me.TOG_PileCapReinforcement.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_PileCapReinforcement.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TOG_PILE_CAP_PUNCHING
        '
        Me.TOG_PILE_CAP_PUNCHING.Id = "a4bd75fb-d6b7-43ec-9bdb-da38d2b7a0c5"
        Me.TOG_PILE_CAP_PUNCHING.Location = New System.Drawing.Point(2, 240)
        Me.TOG_PILE_CAP_PUNCHING.Name = "TOG_PILE_CAP_PUNCHING"
        Me.TOG_PILE_CAP_PUNCHING.RadioGroupName = "NavigationBarToggleButtons"
        Me.TOG_PILE_CAP_PUNCHING.Size = New System.Drawing.Size(166, 25)
        Me.TOG_PILE_CAP_PUNCHING.TabIndex = 35
        Me.TOG_PILE_CAP_PUNCHING.Tag = "6"
        Me.TOG_PILE_CAP_PUNCHING.Text = "Punching Shear Checks"
        Me.TOG_PILE_CAP_PUNCHING.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_PILE_CAP_PUNCHING.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'Separator1
        '
        Me.Separator1.Id = "56abd608-e994-4672-a856-63351ce88d70"
        Me.Separator1.Location = New System.Drawing.Point(2, 267)
        Me.Separator1.Name = "Separator1"
        Me.Separator1.Orientation = Elegant.Ui.SeparatorOrientation.Vertical
        Me.Separator1.Size = New System.Drawing.Size(166, 5)
        Me.Separator1.TabIndex = 30
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CHK_ShowAllPiles)
        Me.Panel1.Controls.Add(Me.PAN_Pile)
        Me.Panel1.Controls.Add(Me.PAN_CAPS)
        Me.Panel1.Controls.Add(Me.BTN_CopyTable)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.BTN_GenReports)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(170, 463)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1064, 47)
        Me.Panel1.TabIndex = 3
        Me.Panel1.Text = "Panel1"
        '
        'CHK_ShowAllPiles
        '
        Me.CHK_ShowAllPiles.AutoSize = True
        Me.CHK_ShowAllPiles.BackColor = System.Drawing.Color.Transparent
        Me.CHK_ShowAllPiles.Location = New System.Drawing.Point(557, 16)
        Me.CHK_ShowAllPiles.Name = "CHK_ShowAllPiles"
        Me.CHK_ShowAllPiles.Size = New System.Drawing.Size(62, 17)
        Me.CHK_ShowAllPiles.TabIndex = 36
        Me.CHK_ShowAllPiles.Text = "All Piles"
        Me.CHK_ShowAllPiles.UseVisualStyleBackColor = False
        '
        'PAN_Pile
        '
        Me.PAN_Pile.BackColor = System.Drawing.Color.Transparent
        Me.PAN_Pile.Controls.Add(Me.listWalls)
        Me.PAN_Pile.Controls.Add(Me.Label2)
        Me.PAN_Pile.Location = New System.Drawing.Point(417, 0)
        Me.PAN_Pile.Name = "PAN_Pile"
        Me.PAN_Pile.Size = New System.Drawing.Size(134, 47)
        Me.PAN_Pile.TabIndex = 34
        '
        'listWalls
        '
        Me.listWalls.BackColor = System.Drawing.SystemColors.Window
        Me.listWalls.Dock = System.Windows.Forms.DockStyle.Top
        Me.listWalls.Editable = False
        Me.listWalls.FormattingEnabled = False
        Me.listWalls.Id = "3189db96-f16a-42e9-8101-6c9e15f24033"
        Me.listWalls.Location = New System.Drawing.Point(0, 13)
        Me.listWalls.Name = "listWalls"
        Me.listWalls.Size = New System.Drawing.Size(134, 21)
        Me.listWalls.TabIndex = 6
        Me.listWalls.TextEditorWidth = 115
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Select Pile"
        Me.Label2.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PAN_CAPS
        '
        Me.PAN_CAPS.BackColor = System.Drawing.Color.Transparent
        Me.PAN_CAPS.Controls.Add(Me.CBX_Caps)
        Me.PAN_CAPS.Controls.Add(Me.Label3)
        Me.PAN_CAPS.Location = New System.Drawing.Point(280, 0)
        Me.PAN_CAPS.Name = "PAN_CAPS"
        Me.PAN_CAPS.Size = New System.Drawing.Size(134, 47)
        Me.PAN_CAPS.TabIndex = 35
        '
        'CBX_Caps
        '
        Me.CBX_Caps.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_Caps.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_Caps.Editable = False
        Me.CBX_Caps.FormattingEnabled = False
        Me.CBX_Caps.Id = "a38cbe5b-32c6-473a-8e08-8401fdff9728"
        Me.CBX_Caps.Location = New System.Drawing.Point(0, 13)
        Me.CBX_Caps.Name = "CBX_Caps"
        Me.CBX_Caps.Size = New System.Drawing.Size(134, 21)
        Me.CBX_Caps.TabIndex = 6
        Me.CBX_Caps.TextEditorWidth = 115
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(134, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Select Pile Cap"
        Me.Label3.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BTN_CopyTable
        '
        Me.BTN_CopyTable.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_CopyTable.Id = "7c220947-ce92-43ff-8cb6-a3d6171a7579"
        Me.BTN_CopyTable.Location = New System.Drawing.Point(861, 0)
        Me.BTN_CopyTable.Name = "BTN_CopyTable"
        Me.BTN_CopyTable.Size = New System.Drawing.Size(101, 47)
        Me.BTN_CopyTable.TabIndex = 8
        Me.BTN_CopyTable.Text = "Copy Table Data"
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel4.Location = New System.Drawing.Point(962, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(30, 47)
        Me.Panel4.TabIndex = 9
        Me.Panel4.Text = "Panel4"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.listDesignSections)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(277, 47)
        Me.Panel2.TabIndex = 1
        Me.Panel2.Text = "Panel2"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(277, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Available Design Sections"
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Visible = False
        '
        'listDesignSections
        '
        Me.listDesignSections.BackColor = System.Drawing.SystemColors.Window
        Me.listDesignSections.Editable = False
        Me.listDesignSections.FormattingEnabled = False
        Me.listDesignSections.Id = "9ee33912-5fc2-42b1-a7d1-3d02eb4427fd"
        Me.listDesignSections.Location = New System.Drawing.Point(8, 14)
        Me.listDesignSections.Name = "listDesignSections"
        Me.listDesignSections.Size = New System.Drawing.Size(251, 21)
        Me.listDesignSections.TabIndex = 4
        Me.listDesignSections.TextEditorWidth = 232
        Me.listDesignSections.Visible = False
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button1.Id = "8520d081-1439-405c-a0d3-c47963b925af"
        Me.Button1.Location = New System.Drawing.Point(992, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(72, 47)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Exit"
        '
        'BTN_GenReports
        '
        Me.BTN_GenReports.Id = "6040a144-6985-4faf-ab1b-2dd15ce2ca52"
        Me.BTN_GenReports.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_GenReports.Location = New System.Drawing.Point(637, 4)
        Me.BTN_GenReports.Name = "BTN_GenReports"
        Me.BTN_GenReports.Size = New System.Drawing.Size(130, 39)
        Me.BTN_GenReports.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_GenReports.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_GenReports.TabIndex = 33
        Me.BTN_GenReports.Text = "Generate report"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TabControl1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(170, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1064, 463)
        Me.Panel3.TabIndex = 4
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TAB_SummaryVsDSextended)
        Me.TabControl1.Controls.Add(Me.TAB_ExtendedOneDS)
        Me.TabControl1.Controls.Add(Me.TAB_PY_Response)
        Me.TabControl1.Controls.Add(Me.TAB_PLATES)
        Me.TabControl1.Controls.Add(Me.TAB_PileCAPresults)
        Me.TabControl1.Controls.Add(Me.TABPAGE_PILE_CAP_R)
        Me.TabControl1.Controls.Add(Me.TAB_PUNCHING)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1064, 463)
        Me.TabControl1.TabIndex = 3
        '
        'TAB_SummaryVsDSextended
        '
        Me.TAB_SummaryVsDSextended.Controls.Add(Me.PAN_502)
        Me.TAB_SummaryVsDSextended.Controls.Add(Me.DGV_ExtendedSummary)
        Me.TAB_SummaryVsDSextended.Location = New System.Drawing.Point(4, 22)
        Me.TAB_SummaryVsDSextended.Name = "TAB_SummaryVsDSextended"
        Me.TAB_SummaryVsDSextended.Size = New System.Drawing.Size(1056, 437)
        Me.TAB_SummaryVsDSextended.TabIndex = 11
        Me.TAB_SummaryVsDSextended.Tag = "False"
        Me.TAB_SummaryVsDSextended.Text = "Extended Summary"
        Me.TAB_SummaryVsDSextended.UseVisualStyleBackColor = True
        '
        'DGV_ExtendedSummary
        '
        Me.DGV_ExtendedSummary.AllowUserToAddRows = False
        Me.DGV_ExtendedSummary.AllowUserToDeleteRows = False
        Me.DGV_ExtendedSummary.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_ExtendedSummary.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_ExtendedSummary.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_ExtendedSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_ExtendedSummary.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_ExtendedSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_ExtendedSummary.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_ExtendedSummary.Location = New System.Drawing.Point(0, 0)
        Me.DGV_ExtendedSummary.Name = "DGV_ExtendedSummary"
        Me.DGV_ExtendedSummary.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_ExtendedSummary.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_ExtendedSummary.RowHeadersWidth = 250
        Me.DGV_ExtendedSummary.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_ExtendedSummary.Size = New System.Drawing.Size(1056, 437)
        Me.DGV_ExtendedSummary.TabIndex = 7
        '
        'TAB_ExtendedOneDS
        '
        Me.TAB_ExtendedOneDS.Controls.Add(Me.DGV_ExtendedOneDS)
        Me.TAB_ExtendedOneDS.Location = New System.Drawing.Point(4, 22)
        Me.TAB_ExtendedOneDS.Name = "TAB_ExtendedOneDS"
        Me.TAB_ExtendedOneDS.Size = New System.Drawing.Size(1048, 429)
        Me.TAB_ExtendedOneDS.TabIndex = 12
        Me.TAB_ExtendedOneDS.Tag = "True"
        Me.TAB_ExtendedOneDS.Text = "Extended vs Stage"
        Me.TAB_ExtendedOneDS.UseVisualStyleBackColor = True
        '
        'DGV_ExtendedOneDS
        '
        Me.DGV_ExtendedOneDS.AllowUserToAddRows = False
        Me.DGV_ExtendedOneDS.AllowUserToDeleteRows = False
        Me.DGV_ExtendedOneDS.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_ExtendedOneDS.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_ExtendedOneDS.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGV_ExtendedOneDS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_ExtendedOneDS.DefaultCellStyle = DataGridViewCellStyle5
        Me.DGV_ExtendedOneDS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_ExtendedOneDS.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_ExtendedOneDS.Location = New System.Drawing.Point(0, 0)
        Me.DGV_ExtendedOneDS.Name = "DGV_ExtendedOneDS"
        Me.DGV_ExtendedOneDS.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_ExtendedOneDS.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DGV_ExtendedOneDS.RowHeadersWidth = 250
        Me.DGV_ExtendedOneDS.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_ExtendedOneDS.Size = New System.Drawing.Size(1048, 429)
        Me.DGV_ExtendedOneDS.TabIndex = 8
        '
        'TAB_PY_Response
        '
        Me.TAB_PY_Response.Controls.Add(Me.DGV_PY_Response)
        Me.TAB_PY_Response.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PY_Response.Name = "TAB_PY_Response"
        Me.TAB_PY_Response.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PY_Response.Size = New System.Drawing.Size(1048, 429)
        Me.TAB_PY_Response.TabIndex = 13
        Me.TAB_PY_Response.Tag = "True"
        Me.TAB_PY_Response.Text = "Settlement response"
        Me.TAB_PY_Response.UseVisualStyleBackColor = True
        '
        'DGV_PY_Response
        '
        Me.DGV_PY_Response.AllowUserToAddRows = False
        Me.DGV_PY_Response.AllowUserToDeleteRows = False
        Me.DGV_PY_Response.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_PY_Response.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PY_Response.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DGV_PY_Response.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_PY_Response.DefaultCellStyle = DataGridViewCellStyle8
        Me.DGV_PY_Response.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PY_Response.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_PY_Response.Location = New System.Drawing.Point(3, 3)
        Me.DGV_PY_Response.Name = "DGV_PY_Response"
        Me.DGV_PY_Response.ReadOnly = True
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PY_Response.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.DGV_PY_Response.RowHeadersWidth = 250
        Me.DGV_PY_Response.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_PY_Response.Size = New System.Drawing.Size(1042, 423)
        Me.DGV_PY_Response.TabIndex = 9
        '
        'TAB_PLATES
        '
        Me.TAB_PLATES.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_PLATES.Controls.Add(Me.DGV_Plates)
        Me.TAB_PLATES.Controls.Add(Me.GroupBox1)
        Me.TAB_PLATES.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PLATES.Name = "TAB_PLATES"
        Me.TAB_PLATES.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PLATES.Size = New System.Drawing.Size(1048, 429)
        Me.TAB_PLATES.TabIndex = 14
        Me.TAB_PLATES.Tag = "True"
        Me.TAB_PLATES.Text = "Plate results"
        '
        'DGV_Plates
        '
        Me.DGV_Plates.AllowUserToAddRows = False
        Me.DGV_Plates.AllowUserToDeleteRows = False
        Me.DGV_Plates.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_Plates.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Plates.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.DGV_Plates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Plates.DefaultCellStyle = DataGridViewCellStyle11
        Me.DGV_Plates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Plates.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_Plates.Location = New System.Drawing.Point(3, 43)
        Me.DGV_Plates.Name = "DGV_Plates"
        Me.DGV_Plates.ReadOnly = True
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Plates.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.DGV_Plates.RowHeadersWidth = 250
        Me.DGV_Plates.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_Plates.Size = New System.Drawing.Size(1042, 383)
        Me.DGV_Plates.TabIndex = 10
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CBX_StagesPlates)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1042, 40)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select stage"
        '
        'CBX_StagesPlates
        '
        Me.CBX_StagesPlates.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_StagesPlates.Editable = False
        Me.CBX_StagesPlates.FormattingEnabled = False
        Me.CBX_StagesPlates.Id = "c13ec012-e6a0-4e38-a32f-36f7e939be3a"
        Me.CBX_StagesPlates.Location = New System.Drawing.Point(4, 15)
        Me.CBX_StagesPlates.Name = "CBX_StagesPlates"
        Me.CBX_StagesPlates.Size = New System.Drawing.Size(255, 21)
        Me.CBX_StagesPlates.TabIndex = 7
        Me.CBX_StagesPlates.TextEditorWidth = 236
        '
        'TAB_PileCAPresults
        '
        Me.TAB_PileCAPresults.Controls.Add(Me.DGV_PileCapResults)
        Me.TAB_PileCAPresults.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PileCAPresults.Name = "TAB_PileCAPresults"
        Me.TAB_PileCAPresults.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PileCAPresults.Size = New System.Drawing.Size(1048, 429)
        Me.TAB_PileCAPresults.TabIndex = 15
        Me.TAB_PileCAPresults.Tag = "True"
        Me.TAB_PileCAPresults.Text = "Pile cap results"
        Me.TAB_PileCAPresults.UseVisualStyleBackColor = True
        '
        'DGV_PileCapResults
        '
        Me.DGV_PileCapResults.AllowUserToAddRows = False
        Me.DGV_PileCapResults.AllowUserToDeleteRows = False
        Me.DGV_PileCapResults.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_PileCapResults.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PileCapResults.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DGV_PileCapResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_PileCapResults.DefaultCellStyle = DataGridViewCellStyle14
        Me.DGV_PileCapResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PileCapResults.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_PileCapResults.Location = New System.Drawing.Point(3, 3)
        Me.DGV_PileCapResults.Name = "DGV_PileCapResults"
        Me.DGV_PileCapResults.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PileCapResults.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DGV_PileCapResults.RowHeadersWidth = 250
        Me.DGV_PileCapResults.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_PileCapResults.Size = New System.Drawing.Size(1042, 423)
        Me.DGV_PileCapResults.TabIndex = 10
        '
        'TABPAGE_PILE_CAP_R
        '
        Me.TABPAGE_PILE_CAP_R.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TABPAGE_PILE_CAP_R.Controls.Add(Me.DGV_PILE_CAP_REINFORCEMENT)
        Me.TABPAGE_PILE_CAP_R.Location = New System.Drawing.Point(4, 22)
        Me.TABPAGE_PILE_CAP_R.Name = "TABPAGE_PILE_CAP_R"
        Me.TABPAGE_PILE_CAP_R.Padding = New System.Windows.Forms.Padding(3)
        Me.TABPAGE_PILE_CAP_R.Size = New System.Drawing.Size(1048, 429)
        Me.TABPAGE_PILE_CAP_R.TabIndex = 16
        Me.TABPAGE_PILE_CAP_R.Tag = "True"
        Me.TABPAGE_PILE_CAP_R.Text = "Pile Cap Reinforcement Summary"
        '
        'DGV_PILE_CAP_REINFORCEMENT
        '
        Me.DGV_PILE_CAP_REINFORCEMENT.AllowUserToAddRows = False
        Me.DGV_PILE_CAP_REINFORCEMENT.AllowUserToDeleteRows = False
        Me.DGV_PILE_CAP_REINFORCEMENT.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_PILE_CAP_REINFORCEMENT.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PILE_CAP_REINFORCEMENT.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        Me.DGV_PILE_CAP_REINFORCEMENT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_PILE_CAP_REINFORCEMENT.DefaultCellStyle = DataGridViewCellStyle17
        Me.DGV_PILE_CAP_REINFORCEMENT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PILE_CAP_REINFORCEMENT.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_PILE_CAP_REINFORCEMENT.Location = New System.Drawing.Point(3, 3)
        Me.DGV_PILE_CAP_REINFORCEMENT.Name = "DGV_PILE_CAP_REINFORCEMENT"
        Me.DGV_PILE_CAP_REINFORCEMENT.ReadOnly = True
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PILE_CAP_REINFORCEMENT.RowHeadersDefaultCellStyle = DataGridViewCellStyle18
        Me.DGV_PILE_CAP_REINFORCEMENT.RowHeadersWidth = 250
        Me.DGV_PILE_CAP_REINFORCEMENT.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_PILE_CAP_REINFORCEMENT.Size = New System.Drawing.Size(1042, 423)
        Me.DGV_PILE_CAP_REINFORCEMENT.TabIndex = 11
        '
        'TAB_PUNCHING
        '
        Me.TAB_PUNCHING.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TAB_PUNCHING.Controls.Add(Me.DGV_PUNCHING)
        Me.TAB_PUNCHING.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PUNCHING.Name = "TAB_PUNCHING"
        Me.TAB_PUNCHING.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PUNCHING.Size = New System.Drawing.Size(1048, 429)
        Me.TAB_PUNCHING.TabIndex = 17
        Me.TAB_PUNCHING.Tag = "True"
        Me.TAB_PUNCHING.Text = "Pile Cap Punching Checks"
        '
        'DGV_PUNCHING
        '
        Me.DGV_PUNCHING.AllowUserToAddRows = False
        Me.DGV_PUNCHING.AllowUserToDeleteRows = False
        Me.DGV_PUNCHING.BackgroundColor = System.Drawing.SystemColors.ActiveCaption
        Me.DGV_PUNCHING.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PUNCHING.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle19
        Me.DGV_PUNCHING.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle20.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle20.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_PUNCHING.DefaultCellStyle = DataGridViewCellStyle20
        Me.DGV_PUNCHING.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PUNCHING.GridColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DGV_PUNCHING.Location = New System.Drawing.Point(3, 3)
        Me.DGV_PUNCHING.Name = "DGV_PUNCHING"
        Me.DGV_PUNCHING.ReadOnly = True
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle21.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle21.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle21.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle21.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_PUNCHING.RowHeadersDefaultCellStyle = DataGridViewCellStyle21
        Me.DGV_PUNCHING.RowHeadersWidth = 250
        Me.DGV_PUNCHING.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_PUNCHING.Size = New System.Drawing.Size(1042, 423)
        Me.DGV_PUNCHING.TabIndex = 12
        '
        'CNTM_Right
        '
        Me.CNTM_Right.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyTableToolStripMenuItem})
        Me.CNTM_Right.Name = "CNTM_Right"
        Me.CNTM_Right.Size = New System.Drawing.Size(153, 26)
        '
        'CopyTableToolStripMenuItem
        '
        Me.CopyTableToolStripMenuItem.Name = "CopyTableToolStripMenuItem"
        Me.CopyTableToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CopyTableToolStripMenuItem.Text = "Copy selection"
        '
        'PAN_502
        '
        Me.PAN_502.Controls.Add(Me.LinkLabel1_502)
        Me.PAN_502.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_502.Location = New System.Drawing.Point(0, 400)
        Me.PAN_502.Name = "PAN_502"
        Me.PAN_502.Size = New System.Drawing.Size(1056, 37)
        Me.PAN_502.TabIndex = 8
        Me.PAN_502.Visible = False
        '
        'LinkLabel1_502
        '
        Me.LinkLabel1_502.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkLabel1_502.Location = New System.Drawing.Point(0, 0)
        Me.LinkLabel1_502.Name = "LinkLabel1_502"
        Me.LinkLabel1_502.Size = New System.Drawing.Size(1056, 37)
        Me.LinkLabel1_502.TabIndex = 1
        Me.LinkLabel1_502.TabStop = True
        Me.LinkLabel1_502.Text = "WARNING: Stability analysis error code 502 detected. Model could be unsafe and re" &
    "sult in collapse. Please visit www.support.example for more information"
        '
        'FRM_SummaryPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1234, 510)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.NavigationBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FRM_SummaryPage"
        Me.ShowInTaskbar = False
        Me.Text = "Analysis and Checking Summary"
        Me.NavigationBar1.ResumeLayout(False)
        Me.NavigationBar1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PAN_Pile.ResumeLayout(False)
        Me.PAN_Pile.PerformLayout()
        Me.PAN_CAPS.ResumeLayout(False)
        Me.PAN_CAPS.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TAB_SummaryVsDSextended.ResumeLayout(False)
        CType(Me.DGV_ExtendedSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_ExtendedOneDS.ResumeLayout(False)
        CType(Me.DGV_ExtendedOneDS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_PY_Response.ResumeLayout(False)
        CType(Me.DGV_PY_Response, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_PLATES.ResumeLayout(False)
        CType(Me.DGV_Plates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TAB_PileCAPresults.ResumeLayout(False)
        CType(Me.DGV_PileCapResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TABPAGE_PILE_CAP_R.ResumeLayout(False)
        CType(Me.DGV_PILE_CAP_REINFORCEMENT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_PUNCHING.ResumeLayout(False)
        CType(Me.DGV_PUNCHING, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_Right.ResumeLayout(False)
        Me.PAN_502.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents NavigationBar1 As Elegant.Ui.NavigationBar
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents listDesignSections As Elegant.Ui.ComboBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents listWalls As Elegant.Ui.ComboBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents CNTM_Right As ContextMenuStrip
    Friend WithEvents CopyTableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BTN_CopyTable As Elegant.Ui.Button
    Friend WithEvents Panel4 As Elegant.Ui.Panel
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TAB_SummaryVsDSextended As TabPage
    Friend WithEvents DGV_ExtendedSummary As DataGridView
    Friend WithEvents TOG_SummaryExtendedDS As Elegant.Ui.ToggleButton
    Friend WithEvents ToggleButton3 As Elegant.Ui.ToggleButton
    Friend WithEvents ToggleButton4 As Elegant.Ui.ToggleButton
    Friend WithEvents TAB_ExtendedOneDS As TabPage
    Friend WithEvents TOG_ExtendedOneDS As Elegant.Ui.ToggleButton
    Friend WithEvents Separator1 As Elegant.Ui.Separator
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents Panel2 As Elegant.Ui.Panel
    Friend WithEvents DGV_ExtendedOneDS As DataGridView
    Friend WithEvents TOG_PY_Response As Elegant.Ui.ToggleButton
    Friend WithEvents TAB_PY_Response As TabPage
    Friend WithEvents DGV_PY_Response As DataGridView
    Friend WithEvents TAB_PLATES As TabPage
    Friend WithEvents DGV_Plates As DataGridView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CBX_StagesPlates As Elegant.Ui.ComboBox
    Friend WithEvents TOG_PLATE_RESULTS As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_GenReports As Elegant.Ui.Button
    Friend WithEvents PAN_Pile As Panel
    Friend WithEvents PAN_CAPS As Panel
    Friend WithEvents CBX_Caps As Elegant.Ui.ComboBox
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents TAB_PileCAPresults As TabPage
    Friend WithEvents DGV_PileCapResults As DataGridView
    Friend WithEvents TOG_PileCapSummary As Elegant.Ui.ToggleButton
    Friend WithEvents CHK_ShowAllPiles As CheckBox
    Friend WithEvents TABPAGE_PILE_CAP_R As TabPage
    Friend WithEvents TOG_PileCapReinforcement As Elegant.Ui.ToggleButton
    Friend WithEvents DGV_PILE_CAP_REINFORCEMENT As DataGridView
    Friend WithEvents TAB_PUNCHING As TabPage
    Friend WithEvents TOG_PILE_CAP_PUNCHING As Elegant.Ui.ToggleButton
    Friend WithEvents DGV_PUNCHING As DataGridView
    Friend WithEvents PAN_502 As Panel
    Friend WithEvents LinkLabel1_502 As LinkLabel
End Class
