<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_MapLocateNew
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_ESPG = New Elegant.Ui.Button()
        Me.CBX_ESPG = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.CBX_MAP_TYPE = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TXT_GoogleKEY = New System.Windows.Forms.TextBox()
        Me.GRB_PixelSize = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_PixelHeight = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TXT_PixelWidth = New System.Windows.Forms.TextBox()
        Me.CHK_UsePaidAPI = New System.Windows.Forms.CheckBox()
        Me.CHK_IsVisible = New System.Windows.Forms.CheckBox()
        Me.BTN_SetMap = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_yPixelOff = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_xPixelOff = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_ScaleFactor = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Radio_RoadMap = New System.Windows.Forms.RadioButton()
        Me.Radio_Terrain = New System.Windows.Forms.RadioButton()
        Me.Radio_Satellite = New System.Windows.Forms.RadioButton()
        Me.Radio_Hybrid = New System.Windows.Forms.RadioButton()
        Me.Button_SetProject = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TXT_Yref = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Txt_Xref = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button_Set_reference = New System.Windows.Forms.Button()
        Me.Button_Generate_MapImage = New System.Windows.Forms.Button()
        Me.Button_Progress = New System.Windows.Forms.Button()
        Me.Txt_Angle = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Zoom = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Latitude = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_Longitude = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_Regen = New System.Windows.Forms.PictureBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.LAB_LAT = New System.Windows.Forms.Label()
        Me.LAB_LONG = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btndrd = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LONG_2 = New System.Windows.Forms.Label()
        Me.LAT_2 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CBX_Providers = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_Country = New System.Windows.Forms.TextBox()
        Me.BTN_PassFreeToCoord = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TXT_Zip = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_STATE = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_City = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_Address = New System.Windows.Forms.TextBox()
        Me.BTN_Search = New System.Windows.Forms.Button()
        Me.GMP = New GMap.NET.WindowsForms.GMapControl()
        Me.WEBB = New System.Windows.Forms.WebBrowser()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_PixelSize.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.BTN_Regen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTN_ESPG)
        Me.GroupBox1.Controls.Add(Me.CBX_ESPG)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.CBX_MAP_TYPE)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.TXT_GoogleKEY)
        Me.GroupBox1.Controls.Add(Me.GRB_PixelSize)
        Me.GroupBox1.Controls.Add(Me.CHK_UsePaidAPI)
        Me.GroupBox1.Controls.Add(Me.CHK_IsVisible)
        Me.GroupBox1.Controls.Add(Me.BTN_SetMap)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.TXT_yPixelOff)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.TXT_xPixelOff)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.TXT_ScaleFactor)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.Button_SetProject)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.Button_Set_reference)
        Me.GroupBox1.Controls.Add(Me.Button_Generate_MapImage)
        Me.GroupBox1.Controls.Add(Me.Button_Progress)
        Me.GroupBox1.Controls.Add(Me.Txt_Angle)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Txt_Zoom)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Txt_Latitude)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Txt_Longitude)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(203, 813)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Map information"
        '
        'BTN_ESPG
        '
        Me.BTN_ESPG.Id = "2fa9c183-2fd5-4d05-8cf9-9f615f8158ed"
        Me.BTN_ESPG.Location = New System.Drawing.Point(166, 743)
        Me.BTN_ESPG.Name = "BTN_ESPG"
        Me.BTN_ESPG.Size = New System.Drawing.Size(31, 21)
        Me.BTN_ESPG.TabIndex = 35
        Me.BTN_ESPG.Text = "GEN"
        '
        'CBX_ESPG
        '
        Me.CBX_ESPG.FormattingEnabled = True
        Me.CBX_ESPG.Location = New System.Drawing.Point(66, 744)
        Me.CBX_ESPG.Name = "CBX_ESPG"
        Me.CBX_ESPG.Size = New System.Drawing.Size(98, 21)
        Me.CBX_ESPG.TabIndex = 34
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 748)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(51, 13)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "ESPG"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_MAP_TYPE
        '
        Me.CBX_MAP_TYPE.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_MAP_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_MAP_TYPE.FormattingEnabled = True
        Me.CBX_MAP_TYPE.Items.AddRange(New Object() {"Do not use any plan image", "Use online map service", "Use project map image"})
        Me.CBX_MAP_TYPE.Location = New System.Drawing.Point(3, 16)
        Me.CBX_MAP_TYPE.Name = "CBX_MAP_TYPE"
        Me.CBX_MAP_TYPE.Size = New System.Drawing.Size(197, 21)
        Me.CBX_MAP_TYPE.TabIndex = 31
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(60, 797)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(75, 13)
        Me.Label17.TabIndex = 24
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_GoogleKEY
        '
        Me.TXT_GoogleKEY.Enabled = False
        Me.TXT_GoogleKEY.Location = New System.Drawing.Point(9, 284)
        Me.TXT_GoogleKEY.Name = "TXT_GoogleKEY"
        Me.TXT_GoogleKEY.Size = New System.Drawing.Size(188, 20)
        Me.TXT_GoogleKEY.TabIndex = 29
        '
        'GRB_PixelSize
        '
        Me.GRB_PixelSize.Controls.Add(Me.Label15)
        Me.GRB_PixelSize.Controls.Add(Me.TXT_PixelHeight)
        Me.GRB_PixelSize.Controls.Add(Me.Label16)
        Me.GRB_PixelSize.Controls.Add(Me.TXT_PixelWidth)
        Me.GRB_PixelSize.Enabled = False
        Me.GRB_PixelSize.Location = New System.Drawing.Point(9, 315)
        Me.GRB_PixelSize.Name = "GRB_PixelSize"
        Me.GRB_PixelSize.Size = New System.Drawing.Size(188, 69)
        Me.GRB_PixelSize.TabIndex = 28
        Me.GRB_PixelSize.TabStop = False
        Me.GRB_PixelSize.Text = "Image size (pixels)"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(13, 45)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(59, 13)
        Me.Label15.TabIndex = 28
        Me.Label15.Text = "height"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_PixelHeight
        '
        Me.TXT_PixelHeight.Location = New System.Drawing.Point(75, 42)
        Me.TXT_PixelHeight.Name = "TXT_PixelHeight"
        Me.TXT_PixelHeight.Size = New System.Drawing.Size(107, 20)
        Me.TXT_PixelHeight.TabIndex = 27
        Me.TXT_PixelHeight.Text = "400"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(30, 19)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(42, 13)
        Me.Label16.TabIndex = 26
        Me.Label16.Text = "width"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_PixelWidth
        '
        Me.TXT_PixelWidth.Location = New System.Drawing.Point(75, 16)
        Me.TXT_PixelWidth.Name = "TXT_PixelWidth"
        Me.TXT_PixelWidth.Size = New System.Drawing.Size(107, 20)
        Me.TXT_PixelWidth.TabIndex = 25
        Me.TXT_PixelWidth.Text = "400"
        '
        'CHK_UsePaidAPI
        '
        Me.CHK_UsePaidAPI.AutoSize = True
        Me.CHK_UsePaidAPI.Location = New System.Drawing.Point(14, 262)
        Me.CHK_UsePaidAPI.Name = "CHK_UsePaidAPI"
        Me.CHK_UsePaidAPI.Size = New System.Drawing.Size(155, 17)
        Me.CHK_UsePaidAPI.TabIndex = 27
        Me.CHK_UsePaidAPI.Text = "Use paid Google Maps Key"
        Me.CHK_UsePaidAPI.UseVisualStyleBackColor = True
        '
        'CHK_IsVisible
        '
        Me.CHK_IsVisible.AutoSize = True
        Me.CHK_IsVisible.Location = New System.Drawing.Point(12, 716)
        Me.CHK_IsVisible.Name = "CHK_IsVisible"
        Me.CHK_IsVisible.Size = New System.Drawing.Size(123, 17)
        Me.CHK_IsVisible.TabIndex = 26
        Me.CHK_IsVisible.Text = "Map is visible in map"
        Me.CHK_IsVisible.UseVisualStyleBackColor = True
        '
        'BTN_SetMap
        '
        Me.BTN_SetMap.Location = New System.Drawing.Point(9, 771)
        Me.BTN_SetMap.Name = "BTN_SetMap"
        Me.BTN_SetMap.Size = New System.Drawing.Size(185, 23)
        Me.BTN_SetMap.TabIndex = 25
        Me.BTN_SetMap.Text = "Pass map data"
        Me.BTN_SetMap.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(9, 655)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 13)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "y Pixel offset"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_yPixelOff
        '
        Me.TXT_yPixelOff.Location = New System.Drawing.Point(84, 652)
        Me.TXT_yPixelOff.Name = "TXT_yPixelOff"
        Me.TXT_yPixelOff.Size = New System.Drawing.Size(110, 20)
        Me.TXT_yPixelOff.TabIndex = 23
        Me.TXT_yPixelOff.Text = "0"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 629)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 13)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "x Pixel offset"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_xPixelOff
        '
        Me.TXT_xPixelOff.Location = New System.Drawing.Point(84, 626)
        Me.TXT_xPixelOff.Name = "TXT_xPixelOff"
        Me.TXT_xPixelOff.Size = New System.Drawing.Size(110, 20)
        Me.TXT_xPixelOff.TabIndex = 21
        Me.TXT_xPixelOff.Text = "0"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 687)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(185, 23)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Regenerate image"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(19, 603)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Scale factor"
        '
        'TXT_ScaleFactor
        '
        Me.TXT_ScaleFactor.Location = New System.Drawing.Point(84, 600)
        Me.TXT_ScaleFactor.Name = "TXT_ScaleFactor"
        Me.TXT_ScaleFactor.Size = New System.Drawing.Size(110, 20)
        Me.TXT_ScaleFactor.TabIndex = 18
        Me.TXT_ScaleFactor.Text = "1"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Radio_RoadMap)
        Me.GroupBox3.Controls.Add(Me.Radio_Terrain)
        Me.GroupBox3.Controls.Add(Me.Radio_Satellite)
        Me.GroupBox3.Controls.Add(Me.Radio_Hybrid)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 189)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(188, 69)
        Me.GroupBox3.TabIndex = 17
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Map type"
        '
        'Radio_RoadMap
        '
        Me.Radio_RoadMap.AutoSize = True
        Me.Radio_RoadMap.Checked = True
        Me.Radio_RoadMap.Location = New System.Drawing.Point(9, 18)
        Me.Radio_RoadMap.Name = "Radio_RoadMap"
        Me.Radio_RoadMap.Size = New System.Drawing.Size(66, 17)
        Me.Radio_RoadMap.TabIndex = 13
        Me.Radio_RoadMap.TabStop = True
        Me.Radio_RoadMap.Text = "roadmap"
        Me.Radio_RoadMap.UseVisualStyleBackColor = True
        '
        'Radio_Terrain
        '
        Me.Radio_Terrain.AutoSize = True
        Me.Radio_Terrain.Location = New System.Drawing.Point(109, 41)
        Me.Radio_Terrain.Name = "Radio_Terrain"
        Me.Radio_Terrain.Size = New System.Drawing.Size(54, 17)
        Me.Radio_Terrain.TabIndex = 16
        Me.Radio_Terrain.Text = "terrain"
        Me.Radio_Terrain.UseVisualStyleBackColor = True
        '
        'Radio_Satellite
        '
        Me.Radio_Satellite.AutoSize = True
        Me.Radio_Satellite.Location = New System.Drawing.Point(9, 41)
        Me.Radio_Satellite.Name = "Radio_Satellite"
        Me.Radio_Satellite.Size = New System.Drawing.Size(60, 17)
        Me.Radio_Satellite.TabIndex = 14
        Me.Radio_Satellite.Text = "satellite"
        Me.Radio_Satellite.UseVisualStyleBackColor = True
        '
        'Radio_Hybrid
        '
        Me.Radio_Hybrid.AutoSize = True
        Me.Radio_Hybrid.Location = New System.Drawing.Point(110, 18)
        Me.Radio_Hybrid.Name = "Radio_Hybrid"
        Me.Radio_Hybrid.Size = New System.Drawing.Size(53, 17)
        Me.Radio_Hybrid.TabIndex = 15
        Me.Radio_Hybrid.Text = "hybrid"
        Me.Radio_Hybrid.UseVisualStyleBackColor = True
        '
        'Button_SetProject
        '
        Me.Button_SetProject.Location = New System.Drawing.Point(9, 565)
        Me.Button_SetProject.Name = "Button_SetProject"
        Me.Button_SetProject.Size = New System.Drawing.Size(188, 23)
        Me.Button_SetProject.TabIndex = 12
        Me.Button_SetProject.Text = "Set project map reference"
        Me.Button_SetProject.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TXT_Yref)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Txt_Xref)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 487)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(188, 91)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Project reference coordinates"
        '
        'TXT_Yref
        '
        Me.TXT_Yref.Location = New System.Drawing.Point(72, 47)
        Me.TXT_Yref.Name = "TXT_Yref"
        Me.TXT_Yref.Size = New System.Drawing.Size(110, 20)
        Me.TXT_Yref.TabIndex = 3
        Me.TXT_Yref.Text = "0"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 47)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "y ref"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Txt_Xref
        '
        Me.Txt_Xref.Location = New System.Drawing.Point(72, 17)
        Me.Txt_Xref.Name = "Txt_Xref"
        Me.Txt_Xref.Size = New System.Drawing.Size(110, 20)
        Me.Txt_Xref.TabIndex = 1
        Me.Txt_Xref.Text = "0"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(24, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "x ref"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Set_reference
        '
        Me.Button_Set_reference.Location = New System.Drawing.Point(12, 458)
        Me.Button_Set_reference.Name = "Button_Set_reference"
        Me.Button_Set_reference.Size = New System.Drawing.Size(188, 23)
        Me.Button_Set_reference.TabIndex = 10
        Me.Button_Set_reference.Text = "Set reference point on screen"
        Me.Button_Set_reference.UseVisualStyleBackColor = True
        '
        'Button_Generate_MapImage
        '
        Me.Button_Generate_MapImage.Location = New System.Drawing.Point(12, 429)
        Me.Button_Generate_MapImage.Name = "Button_Generate_MapImage"
        Me.Button_Generate_MapImage.Size = New System.Drawing.Size(185, 23)
        Me.Button_Generate_MapImage.TabIndex = 9
        Me.Button_Generate_MapImage.Text = "Save Map Image"
        Me.Button_Generate_MapImage.UseVisualStyleBackColor = True
        '
        'Button_Progress
        '
        Me.Button_Progress.Location = New System.Drawing.Point(12, 400)
        Me.Button_Progress.Name = "Button_Progress"
        Me.Button_Progress.Size = New System.Drawing.Size(185, 23)
        Me.Button_Progress.TabIndex = 8
        Me.Button_Progress.Text = "Process map coordinates"
        Me.Button_Progress.UseVisualStyleBackColor = True
        '
        'Txt_Angle
        '
        Me.Txt_Angle.Location = New System.Drawing.Point(50, 163)
        Me.Txt_Angle.Name = "Txt_Angle"
        Me.Txt_Angle.Size = New System.Drawing.Size(147, 20)
        Me.Txt_Angle.TabIndex = 7
        Me.Txt_Angle.Text = "0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 166)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Angle"
        '
        'Txt_Zoom
        '
        Me.Txt_Zoom.Location = New System.Drawing.Point(9, 137)
        Me.Txt_Zoom.Name = "Txt_Zoom"
        Me.Txt_Zoom.Size = New System.Drawing.Size(188, 20)
        Me.Txt_Zoom.TabIndex = 5
        Me.Txt_Zoom.Text = "19"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Zoom level"
        '
        'Txt_Latitude
        '
        Me.Txt_Latitude.Location = New System.Drawing.Point(9, 95)
        Me.Txt_Latitude.Name = "Txt_Latitude"
        Me.Txt_Latitude.Size = New System.Drawing.Size(188, 20)
        Me.Txt_Latitude.TabIndex = 3
        Me.Txt_Latitude.Text = "0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Latitude"
        '
        'Txt_Longitude
        '
        Me.Txt_Longitude.Location = New System.Drawing.Point(9, 54)
        Me.Txt_Longitude.Name = "Txt_Longitude"
        Me.Txt_Longitude.Size = New System.Drawing.Size(188, 20)
        Me.Txt_Longitude.TabIndex = 1
        Me.Txt_Longitude.Text = "0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Longitude"
        '
        'BTN_Regen
        '
        Me.BTN_Regen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BTN_Regen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BTN_Regen.Location = New System.Drawing.Point(3, 3)
        Me.BTN_Regen.Name = "BTN_Regen"
        Me.BTN_Regen.Size = New System.Drawing.Size(1479, 781)
        Me.BTN_Regen.TabIndex = 1
        Me.BTN_Regen.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(203, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1493, 813)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.LAB_LAT)
        Me.TabPage1.Controls.Add(Me.LAB_LONG)
        Me.TabPage1.Controls.Add(Me.BTN_Regen)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1485, 787)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Imported Map"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'LAB_LAT
        '
        Me.LAB_LAT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LAB_LAT.Location = New System.Drawing.Point(6, 32)
        Me.LAB_LAT.Name = "LAB_LAT"
        Me.LAB_LAT.Size = New System.Drawing.Size(185, 29)
        Me.LAB_LAT.TabIndex = 24
        Me.LAB_LAT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_LONG
        '
        Me.LAB_LONG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LAB_LONG.Location = New System.Drawing.Point(6, 3)
        Me.LAB_LONG.Name = "LAB_LONG"
        Me.LAB_LONG.Size = New System.Drawing.Size(185, 29)
        Me.LAB_LONG.TabIndex = 23
        Me.LAB_LONG.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btndrd)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.LONG_2)
        Me.TabPage2.Controls.Add(Me.LAT_2)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GMP)
        Me.TabPage2.Controls.Add(Me.WEBB)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1485, 787)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Move in free google maps"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btndrd
        '
        Me.btndrd.Location = New System.Drawing.Point(456, 45)
        Me.btndrd.Name = "btndrd"
        Me.btndrd.Size = New System.Drawing.Size(79, 28)
        Me.btndrd.TabIndex = 35
        Me.btndrd.Text = "draw test line"
        Me.btndrd.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(731, 19)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(63, 13)
        Me.Label19.TabIndex = 34
        Me.Label19.Text = "Latitude"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(472, 20)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(63, 13)
        Me.Label18.TabIndex = 33
        Me.Label18.Text = "Longitude"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LONG_2
        '
        Me.LONG_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LONG_2.Location = New System.Drawing.Point(538, 12)
        Me.LONG_2.Name = "LONG_2"
        Me.LONG_2.Size = New System.Drawing.Size(185, 29)
        Me.LONG_2.TabIndex = 31
        Me.LONG_2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAT_2
        '
        Me.LAT_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LAT_2.Location = New System.Drawing.Point(796, 12)
        Me.LAT_2.Name = "LAT_2"
        Me.LAT_2.Size = New System.Drawing.Size(185, 29)
        Me.LAT_2.TabIndex = 32
        Me.LAT_2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Gray
        Me.GroupBox4.Controls.Add(Me.CBX_Providers)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.TXT_Country)
        Me.GroupBox4.Controls.Add(Me.BTN_PassFreeToCoord)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.TXT_Zip)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.TXT_STATE)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.TXT_City)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.TXT_Address)
        Me.GroupBox4.Controls.Add(Me.BTN_Search)
        Me.GroupBox4.Location = New System.Drawing.Point(15, 11)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(362, 271)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Enter Address"
        '
        'CBX_Providers
        '
        Me.CBX_Providers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Providers.FormattingEnabled = True
        Me.CBX_Providers.Location = New System.Drawing.Point(7, 180)
        Me.CBX_Providers.Name = "CBX_Providers"
        Me.CBX_Providers.Size = New System.Drawing.Size(342, 21)
        Me.CBX_Providers.TabIndex = 39
        '
        'Label14
        '
        Me.Label14.ForeColor = System.Drawing.Color.White
        Me.Label14.Location = New System.Drawing.Point(7, 138)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(88, 13)
        Me.Label14.TabIndex = 37
        Me.Label14.Text = "Country"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Country
        '
        Me.TXT_Country.Location = New System.Drawing.Point(6, 154)
        Me.TXT_Country.Name = "TXT_Country"
        Me.TXT_Country.Size = New System.Drawing.Size(343, 20)
        Me.TXT_Country.TabIndex = 36
        '
        'BTN_PassFreeToCoord
        '
        Me.BTN_PassFreeToCoord.ForeColor = System.Drawing.Color.Black
        Me.BTN_PassFreeToCoord.Location = New System.Drawing.Point(6, 235)
        Me.BTN_PassFreeToCoord.Name = "BTN_PassFreeToCoord"
        Me.BTN_PassFreeToCoord.Size = New System.Drawing.Size(343, 23)
        Me.BTN_PassFreeToCoord.TabIndex = 35
        Me.BTN_PassFreeToCoord.Text = "Pass coordinates (center to image)"
        Me.BTN_PassFreeToCoord.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(194, 99)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(88, 13)
        Me.Label13.TabIndex = 34
        Me.Label13.Text = "Zip code"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Zip
        '
        Me.TXT_Zip.Location = New System.Drawing.Point(194, 115)
        Me.TXT_Zip.Name = "TXT_Zip"
        Me.TXT_Zip.Size = New System.Drawing.Size(155, 20)
        Me.TXT_Zip.TabIndex = 33
        '
        'Label12
        '
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(9, 99)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(88, 13)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "State"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_STATE
        '
        Me.TXT_STATE.Location = New System.Drawing.Point(6, 115)
        Me.TXT_STATE.Name = "TXT_STATE"
        Me.TXT_STATE.Size = New System.Drawing.Size(154, 20)
        Me.TXT_STATE.TabIndex = 31
        '
        'Label11
        '
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(6, 58)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 13)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "City"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_City
        '
        Me.TXT_City.Location = New System.Drawing.Point(6, 74)
        Me.TXT_City.Name = "TXT_City"
        Me.TXT_City.Size = New System.Drawing.Size(343, 20)
        Me.TXT_City.TabIndex = 29
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(6, 17)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 13)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "Address"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Address
        '
        Me.TXT_Address.Location = New System.Drawing.Point(6, 33)
        Me.TXT_Address.Name = "TXT_Address"
        Me.TXT_Address.Size = New System.Drawing.Size(343, 20)
        Me.TXT_Address.TabIndex = 27
        '
        'BTN_Search
        '
        Me.BTN_Search.ForeColor = System.Drawing.SystemColors.MenuText
        Me.BTN_Search.Location = New System.Drawing.Point(6, 206)
        Me.BTN_Search.Name = "BTN_Search"
        Me.BTN_Search.Size = New System.Drawing.Size(343, 23)
        Me.BTN_Search.TabIndex = 26
        Me.BTN_Search.Text = "Search (free google maps)"
        Me.BTN_Search.UseVisualStyleBackColor = True
        '
        'GMP
        '
        Me.GMP.Bearing = 0.0!
        Me.GMP.CanDragMap = True
        Me.GMP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GMP.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMP.GrayScaleMode = False
        Me.GMP.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.GMP.LevelsKeepInMemory = 5
        Me.GMP.Location = New System.Drawing.Point(3, 3)
        Me.GMP.MarkersEnabled = True
        Me.GMP.MaxZoom = 2
        Me.GMP.MinZoom = 2
        Me.GMP.MouseWheelZoomEnabled = True
        Me.GMP.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.GMP.Name = "GMP"
        Me.GMP.NegativeMode = False
        Me.GMP.PolygonsEnabled = True
        Me.GMP.RetryLoadTile = 0
        Me.GMP.RoutesEnabled = True
        Me.GMP.ScaleMode = GMap.NET.WindowsForms.ScaleModes.[Integer]
        Me.GMP.SelectedAreaFillColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GMP.ShowTileGridLines = False
        Me.GMP.Size = New System.Drawing.Size(1479, 781)
        Me.GMP.TabIndex = 3
        Me.GMP.Zoom = 0.0R
        '
        'WEBB
        '
        Me.WEBB.Location = New System.Drawing.Point(632, 3)
        Me.WEBB.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WEBB.Name = "WEBB"
        Me.WEBB.ScriptErrorsSuppressed = True
        Me.WEBB.Size = New System.Drawing.Size(850, 781)
        Me.WEBB.TabIndex = 1
        Me.WEBB.Visible = False
        '
        'FRM_MapLocateNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1696, 813)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FRM_MapLocateNew"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Import map image from Google Maps"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GRB_PixelSize.ResumeLayout(False)
        Me.GRB_PixelSize.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.BTN_Regen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents TXT_Yref As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Txt_Xref As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Button_Set_reference As Button
    Friend WithEvents Button_Generate_MapImage As Button
    Friend WithEvents Button_Progress As Button
    Friend WithEvents Txt_Angle As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Zoom As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_Latitude As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Txt_Longitude As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents BTN_Regen As PictureBox
    Friend WithEvents Button_SetProject As Button
    Friend WithEvents Radio_Satellite As RadioButton
    Friend WithEvents Radio_RoadMap As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Radio_Terrain As RadioButton
    Friend WithEvents Radio_Hybrid As RadioButton
    Friend WithEvents Label7 As Label
    Friend WithEvents TXT_ScaleFactor As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents TXT_yPixelOff As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TXT_xPixelOff As TextBox
    Friend WithEvents BTN_SetMap As Button
    Friend WithEvents CHK_IsVisible As CheckBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TXT_Address As TextBox
    Friend WithEvents BTN_Search As Button
    Friend WithEvents WEBB As WebBrowser
    Friend WithEvents Label13 As Label
    Friend WithEvents TXT_Zip As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents TXT_STATE As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TXT_City As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TXT_Country As TextBox
    Friend WithEvents BTN_PassFreeToCoord As Button
    Friend WithEvents TXT_GoogleKEY As TextBox
    Friend WithEvents GRB_PixelSize As GroupBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TXT_PixelHeight As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents TXT_PixelWidth As TextBox
    Friend WithEvents CHK_UsePaidAPI As CheckBox
    Friend WithEvents Label17 As Label
    Friend WithEvents LAB_LAT As Label
    Friend WithEvents LAB_LONG As Label
    Friend WithEvents GMP As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents CBX_MAP_TYPE As ComboBox
    Friend WithEvents btndrd As Button
    Friend WithEvents Label19 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents LONG_2 As Label
    Friend WithEvents LAT_2 As Label
    Friend WithEvents CBX_Providers As ComboBox
    Friend WithEvents BTN_ESPG As Elegant.Ui.Button
    Friend WithEvents CBX_ESPG As ComboBox
    Friend WithEvents Label20 As Label
End Class
