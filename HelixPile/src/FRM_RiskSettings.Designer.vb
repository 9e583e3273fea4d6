<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_RiskSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_RiskSettings))
        Panel1 = New Panel()
        BTNOk = New Button()
        Panel6 = New Elegant.Ui.Panel()
        BTNCancel = New Button()
        GroupBox1 = New GroupBox()
        CBX_TestingMethod = New ComboBox()
        Label1 = New Label()
        CHK_ApplyOnAllStages = New CheckBox()
        PAN_TESTS = New Panel()
        GroupBox2 = New GroupBox()
        Label2 = New Label()
        TXT_GeoComplex = New TextBox()
        Label3 = New Label()
        TXT_ExtendGroundInv = New TextBox()
        Label4 = New Label()
        TXT_AmountQualityGeotech = New TextBox()
        Label5 = New Label()
        TXT_ExperienceSimilar = New TextBox()
        Label6 = New Label()
        TXT_MethodAssesmentGEO = New TextBox()
        Label7 = New Label()
        TXT_DesignAdopt = New TextBox()
        Label8 = New Label()
        TXT_MethodInsitu = New TextBox()
        Label9 = New Label()
        TXT_LevelConstructControl = New TextBox()
        Label10 = New Label()
        TXT_LevelPerformance = New TextBox()
        Label11 = New Label()
        TXT_Percent = New TextBox()
        Label12 = New Label()
        Label13 = New Label()
        CHK_IsHighRedundancy = New CheckBox()
        TabControl1 = New TabControl()
        TabPage1 = New TabPage()
        Design = New TabPage()
        Installation = New TabPage()
        Panel2 = New Panel()
        Panel1.SuspendLayout()
        GroupBox1.SuspendLayout()
        PAN_TESTS.SuspendLayout()
        GroupBox2.SuspendLayout()
        TabControl1.SuspendLayout()
        Design.SuspendLayout()
        SuspendLayout()
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(CHK_ApplyOnAllStages)
        Panel1.Controls.Add(BTNOk)
        Panel1.Controls.Add(Panel6)
        Panel1.Controls.Add(BTNCancel)
        Panel1.Dock = DockStyle.Bottom
        Panel1.Location = New Point(0, 525)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(957, 32)
        Panel1.TabIndex = 53
        ' 
        ' BTNOk
        ' 
        BTNOk.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNOk.Dock = DockStyle.Right
        BTNOk.Location = New Point(788, 0)
        BTNOk.Name = "BTNOk"
        BTNOk.Size = New Size(75, 32)
        BTNOk.TabIndex = 45
        BTNOk.Text = "OK"
        BTNOk.UseVisualStyleBackColor = False
        ' 
        ' Panel6
        ' 
        Panel6.Dock = DockStyle.Right
        Panel6.Location = New Point(863, 0)
        Panel6.Name = "Panel6"
        Panel6.Size = New Size(19, 32)
        Panel6.TabIndex = 44
        Panel6.Text = "Panel6"
        ' 
        ' BTNCancel
        ' 
        BTNCancel.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNCancel.Dock = DockStyle.Right
        BTNCancel.Location = New Point(882, 0)
        BTNCancel.Name = "BTNCancel"
        BTNCancel.Size = New Size(75, 32)
        BTNCancel.TabIndex = 46
        BTNCancel.Text = "Cancel"
        BTNCancel.UseVisualStyleBackColor = False
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(PAN_TESTS)
        GroupBox1.Controls.Add(Label1)
        GroupBox1.Controls.Add(CBX_TestingMethod)
        GroupBox1.Dock = DockStyle.Top
        GroupBox1.Location = New Point(0, 0)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(957, 51)
        GroupBox1.TabIndex = 54
        GroupBox1.TabStop = False
        GroupBox1.Text = "1. Load Testing"
        ' 
        ' CBX_TestingMethod
        ' 
        CBX_TestingMethod.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_TestingMethod.FormattingEnabled = True
        CBX_TestingMethod.Location = New Point(131, 19)
        CBX_TestingMethod.Name = "CBX_TestingMethod"
        CBX_TestingMethod.Size = New Size(289, 21)
        CBX_TestingMethod.TabIndex = 0
        ' 
        ' Label1
        ' 
        Label1.Location = New Point(0, 17)
        Label1.Name = "Label1"
        Label1.Size = New Size(131, 22)
        Label1.TabIndex = 1
        Label1.Text = "Load Testing Method"
        Label1.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' CHK_ApplyOnAllStages
        ' 
        CHK_ApplyOnAllStages.AutoSize = True
        CHK_ApplyOnAllStages.Checked = True
        CHK_ApplyOnAllStages.CheckState = CheckState.Checked
        CHK_ApplyOnAllStages.Location = New Point(8, 9)
        CHK_ApplyOnAllStages.Name = "CHK_ApplyOnAllStages"
        CHK_ApplyOnAllStages.Size = New Size(114, 17)
        CHK_ApplyOnAllStages.TabIndex = 47
        CHK_ApplyOnAllStages.Text = "Apply on all stages"
        CHK_ApplyOnAllStages.UseVisualStyleBackColor = True
        ' 
        ' PAN_TESTS
        ' 
        PAN_TESTS.Controls.Add(Label13)
        PAN_TESTS.Controls.Add(TXT_Percent)
        PAN_TESTS.Controls.Add(Label12)
        PAN_TESTS.Dock = DockStyle.Right
        PAN_TESTS.Location = New Point(615, 16)
        PAN_TESTS.Name = "PAN_TESTS"
        PAN_TESTS.Size = New Size(339, 32)
        PAN_TESTS.TabIndex = 2
        PAN_TESTS.Visible = False
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(TabControl1)
        GroupBox2.Controls.Add(CHK_IsHighRedundancy)
        GroupBox2.Controls.Add(TXT_LevelPerformance)
        GroupBox2.Controls.Add(Label11)
        GroupBox2.Controls.Add(TXT_LevelConstructControl)
        GroupBox2.Controls.Add(Label10)
        GroupBox2.Controls.Add(TXT_MethodInsitu)
        GroupBox2.Controls.Add(Label9)
        GroupBox2.Controls.Add(TXT_DesignAdopt)
        GroupBox2.Controls.Add(Label8)
        GroupBox2.Controls.Add(TXT_MethodAssesmentGEO)
        GroupBox2.Controls.Add(Label7)
        GroupBox2.Controls.Add(TXT_ExperienceSimilar)
        GroupBox2.Controls.Add(Label6)
        GroupBox2.Controls.Add(TXT_AmountQualityGeotech)
        GroupBox2.Controls.Add(Label5)
        GroupBox2.Controls.Add(TXT_ExtendGroundInv)
        GroupBox2.Controls.Add(Label4)
        GroupBox2.Controls.Add(Label3)
        GroupBox2.Controls.Add(TXT_GeoComplex)
        GroupBox2.Controls.Add(Label2)
        GroupBox2.Dock = DockStyle.Fill
        GroupBox2.Location = New Point(0, 51)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(957, 474)
        GroupBox2.TabIndex = 55
        GroupBox2.TabStop = False
        GroupBox2.Text = "2. Average Risk Rating Approach"
        ' 
        ' Label2
        ' 
        Label2.Location = New Point(6, 37)
        Label2.Name = "Label2"
        Label2.Size = New Size(219, 21)
        Label2.TabIndex = 0
        Label2.Text = "Geological Complexity"
        Label2.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_GeoComplex
        ' 
        TXT_GeoComplex.Location = New Point(232, 38)
        TXT_GeoComplex.Name = "TXT_GeoComplex"
        TXT_GeoComplex.Size = New Size(67, 20)
        TXT_GeoComplex.TabIndex = 1
        ' 
        ' Label3
        ' 
        Label3.Dock = DockStyle.Top
        Label3.Location = New Point(3, 16)
        Label3.Name = "Label3"
        Label3.Size = New Size(951, 13)
        Label3.TabIndex = 2
        Label3.Text = "Enter risk rating 1= Very Low,  2= Low, 3= Moderate, 4= High, 5= High Risk"
        ' 
        ' TXT_ExtendGroundInv
        ' 
        TXT_ExtendGroundInv.Location = New Point(232, 64)
        TXT_ExtendGroundInv.Name = "TXT_ExtendGroundInv"
        TXT_ExtendGroundInv.Size = New Size(67, 20)
        TXT_ExtendGroundInv.TabIndex = 4
        ' 
        ' Label4
        ' 
        Label4.Location = New Point(6, 63)
        Label4.Name = "Label4"
        Label4.Size = New Size(219, 21)
        Label4.TabIndex = 3
        Label4.Text = "Extend of ground investigation"
        Label4.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_AmountQualityGeotech
        ' 
        TXT_AmountQualityGeotech.Location = New Point(232, 90)
        TXT_AmountQualityGeotech.Name = "TXT_AmountQualityGeotech"
        TXT_AmountQualityGeotech.Size = New Size(67, 20)
        TXT_AmountQualityGeotech.TabIndex = 6
        ' 
        ' Label5
        ' 
        Label5.Location = New Point(6, 89)
        Label5.Name = "Label5"
        Label5.Size = New Size(219, 21)
        Label5.TabIndex = 5
        Label5.Text = "Amount and quality of geotechnical data"
        Label5.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_ExperienceSimilar
        ' 
        TXT_ExperienceSimilar.Location = New Point(232, 116)
        TXT_ExperienceSimilar.Name = "TXT_ExperienceSimilar"
        TXT_ExperienceSimilar.Size = New Size(67, 20)
        TXT_ExperienceSimilar.TabIndex = 8
        ' 
        ' Label6
        ' 
        Label6.Location = New Point(6, 115)
        Label6.Name = "Label6"
        Label6.Size = New Size(219, 21)
        Label6.TabIndex = 7
        Label6.Text = "Experience with similar conditions"
        Label6.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_MethodAssesmentGEO
        ' 
        TXT_MethodAssesmentGEO.Location = New Point(232, 142)
        TXT_MethodAssesmentGEO.Name = "TXT_MethodAssesmentGEO"
        TXT_MethodAssesmentGEO.Size = New Size(67, 20)
        TXT_MethodAssesmentGEO.TabIndex = 10
        ' 
        ' Label7
        ' 
        Label7.Location = New Point(6, 137)
        Label7.Name = "Label7"
        Label7.Size = New Size(219, 30)
        Label7.TabIndex = 9
        Label7.Text = "Method of assesment of geotechnical parameters"
        Label7.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_DesignAdopt
        ' 
        TXT_DesignAdopt.Location = New Point(232, 168)
        TXT_DesignAdopt.Name = "TXT_DesignAdopt"
        TXT_DesignAdopt.Size = New Size(67, 20)
        TXT_DesignAdopt.TabIndex = 12
        ' 
        ' Label8
        ' 
        Label8.Location = New Point(6, 167)
        Label8.Name = "Label8"
        Label8.Size = New Size(219, 21)
        Label8.TabIndex = 11
        Label8.Text = "Design adopted method"
        Label8.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_MethodInsitu
        ' 
        TXT_MethodInsitu.Location = New Point(232, 194)
        TXT_MethodInsitu.Name = "TXT_MethodInsitu"
        TXT_MethodInsitu.Size = New Size(67, 20)
        TXT_MethodInsitu.TabIndex = 14
        ' 
        ' Label9
        ' 
        Label9.Location = New Point(6, 190)
        Label9.Name = "Label9"
        Label9.Size = New Size(219, 29)
        Label9.TabIndex = 13
        Label9.Text = "Method of utilizing insitu and installation data"
        Label9.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_LevelConstructControl
        ' 
        TXT_LevelConstructControl.Location = New Point(232, 227)
        TXT_LevelConstructControl.Name = "TXT_LevelConstructControl"
        TXT_LevelConstructControl.Size = New Size(67, 20)
        TXT_LevelConstructControl.TabIndex = 16
        ' 
        ' Label10
        ' 
        Label10.Location = New Point(6, 224)
        Label10.Name = "Label10"
        Label10.Size = New Size(219, 29)
        Label10.TabIndex = 15
        Label10.Text = "Level of construction control"
        Label10.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_LevelPerformance
        ' 
        TXT_LevelPerformance.Location = New Point(232, 256)
        TXT_LevelPerformance.Name = "TXT_LevelPerformance"
        TXT_LevelPerformance.Size = New Size(67, 20)
        TXT_LevelPerformance.TabIndex = 18
        ' 
        ' Label11
        ' 
        Label11.Location = New Point(6, 253)
        Label11.Name = "Label11"
        Label11.Size = New Size(219, 29)
        Label11.TabIndex = 17
        Label11.Text = "Level of performance monitoring after construction"
        Label11.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_Percent
        ' 
        TXT_Percent.Location = New Point(174, 7)
        TXT_Percent.Name = "TXT_Percent"
        TXT_Percent.Size = New Size(67, 20)
        TXT_Percent.TabIndex = 3
        ' 
        ' Label12
        ' 
        Label12.Location = New Point(23, 6)
        Label12.Name = "Label12"
        Label12.Size = New Size(145, 21)
        Label12.TabIndex = 2
        Label12.Text = "Percent of piles tested"
        Label12.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label13
        ' 
        Label13.AutoSize = True
        Label13.Location = New Point(247, 9)
        Label13.Name = "Label13"
        Label13.Size = New Size(15, 13)
        Label13.TabIndex = 4
        Label13.Text = "%"
        ' 
        ' CHK_IsHighRedundancy
        ' 
        CHK_IsHighRedundancy.Location = New Point(9, 291)
        CHK_IsHighRedundancy.Name = "CHK_IsHighRedundancy"
        CHK_IsHighRedundancy.Size = New Size(289, 52)
        CHK_IsHighRedundancy.TabIndex = 19
        CHK_IsHighRedundancy.Text = "Piles are in a high redundancy system (usually more than three piles)"
        CHK_IsHighRedundancy.UseVisualStyleBackColor = True
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(Design)
        TabControl1.Controls.Add(Installation)
        TabControl1.Dock = DockStyle.Right
        TabControl1.Location = New Point(353, 29)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(601, 442)
        TabControl1.TabIndex = 20
        ' 
        ' TabPage1
        ' 
        TabPage1.BackColor = Color.FromArgb(CByte(212), CByte(228), CByte(242))
        TabPage1.BackgroundImage = CType(resources.GetObject("TabPage1.BackgroundImage"), Image)
        TabPage1.BackgroundImageLayout = ImageLayout.None
        TabPage1.Location = New Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New Size(593, 416)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Site"
        ' 
        ' Design
        ' 
        Design.BackColor = Color.FromArgb(CByte(212), CByte(228), CByte(242))
        Design.Controls.Add(Panel2)
        Design.Location = New Point(4, 22)
        Design.Name = "Design"
        Design.Padding = New Padding(3)
        Design.Size = New Size(593, 416)
        Design.TabIndex = 1
        Design.Text = "Design"
        ' 
        ' Installation
        ' 
        Installation.BackColor = Color.FromArgb(CByte(212), CByte(228), CByte(242))
        Installation.BackgroundImage = CType(resources.GetObject("Installation.BackgroundImage"), Image)
        Installation.BackgroundImageLayout = ImageLayout.None
        Installation.Location = New Point(4, 22)
        Installation.Name = "Installation"
        Installation.Size = New Size(593, 416)
        Installation.TabIndex = 2
        Installation.Text = "Installation"
        ' 
        ' Panel2
        ' 
        Panel2.AutoScroll = True
        Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), Image)
        Panel2.BackgroundImageLayout = ImageLayout.None
        Panel2.Dock = DockStyle.Fill
        Panel2.Location = New Point(3, 3)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(587, 410)
        Panel2.TabIndex = 0
        ' 
        ' FRM_RiskSettings
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(212), CByte(228), CByte(242))
        ClientSize = New Size(957, 557)
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox1)
        Controls.Add(Panel1)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FRM_RiskSettings"
        ShowIcon = False
        ShowInTaskbar = False
        Text = "Risk Based Analysis Settings"
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        GroupBox1.ResumeLayout(False)
        PAN_TESTS.ResumeLayout(False)
        PAN_TESTS.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        TabControl1.ResumeLayout(False)
        Design.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents BTNOk As Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CBX_TestingMethod As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CHK_ApplyOnAllStages As CheckBox
    Friend WithEvents PAN_TESTS As Panel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TXT_MethodAssesmentGEO As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TXT_ExperienceSimilar As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TXT_AmountQualityGeotech As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TXT_ExtendGroundInv As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TXT_GeoComplex As TextBox
    Friend WithEvents TXT_MethodInsitu As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents TXT_DesignAdopt As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TXT_LevelPerformance As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TXT_LevelConstructControl As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents TXT_Percent As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents CHK_IsHighRedundancy As CheckBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents Design As TabPage
    Friend WithEvents Installation As TabPage
    Friend WithEvents Panel2 As Panel
End Class
