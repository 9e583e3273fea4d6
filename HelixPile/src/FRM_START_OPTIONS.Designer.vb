<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_START_OPTIONS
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_START_OPTIONS))
        Me.RBTN_Wizard = New Elegant.Ui.Button()
        Me.PanelHelixLogo = New System.Windows.Forms.Panel()
        Me.BTN_Open = New Elegant.Ui.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_KnowledgeBase = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.formFrameSkinner = New Elegant.Ui.FormFrameSkinner()
        Me.BTN_Continue = New Elegant.Ui.Button()
        Me.Panel_DaldaDexlogo = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'RBTN_Wizard
        '
        Me.RBTN_Wizard.Id = "9fc94a15-7c3a-48b1-a524-0d574b2dd840"
        Me.RBTN_Wizard.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Wizard.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Wizard.Location = New System.Drawing.Point(51, 149)
        Me.RBTN_Wizard.Name = "RBTN_Wizard"
        Me.RBTN_Wizard.ScreenTip.Caption = "Wizard"
        Me.RBTN_Wizard.ScreenTip.Text = "Launches a wizard that helps you generate basic excavation models. "
        Me.RBTN_Wizard.Size = New System.Drawing.Size(97, 89)
        Me.RBTN_Wizard.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Wizard.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Wizard.TabIndex = 2
        '
        'PanelHelixLogo
        '
        Me.PanelHelixLogo.BackgroundImage = CType(resources.GetObject("PanelHelixLogo.BackgroundImage"), System.Drawing.Image)
        Me.PanelHelixLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PanelHelixLogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHelixLogo.Location = New System.Drawing.Point(0, 101)
        Me.PanelHelixLogo.Name = "PanelHelixLogo"
        Me.PanelHelixLogo.Size = New System.Drawing.Size(571, 69)
        Me.PanelHelixLogo.TabIndex = 3
        '
        'BTN_Open
        '
        Me.BTN_Open.Id = "7e8b03d0-356b-469f-a3be-94ff94996efa"
        Me.BTN_Open.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Open.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Open.Location = New System.Drawing.Point(233, 149)
        Me.BTN_Open.Name = "BTN_Open"
        Me.BTN_Open.ScreenTip.Caption = "Wizard"
        Me.BTN_Open.ScreenTip.Text = "Launches a wizard that helps you generate basic excavation models. "
        Me.BTN_Open.Size = New System.Drawing.Size(97, 89)
        Me.BTN_Open.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Open.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Open.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DarkRed
        Me.Label2.Location = New System.Drawing.Point(8, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(182, 44)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Wizard"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DarkRed
        Me.Label1.Location = New System.Drawing.Point(210, 98)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 44)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Open a file"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'BTN_KnowledgeBase
        '
        Me.BTN_KnowledgeBase.Id = "639283c2-cf91-4496-9f7b-f076ef9ea170"
        Me.BTN_KnowledgeBase.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_KnowledgeBase.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_KnowledgeBase.Location = New System.Drawing.Point(424, 149)
        Me.BTN_KnowledgeBase.Name = "BTN_KnowledgeBase"
        Me.BTN_KnowledgeBase.ScreenTip.Caption = "Wizard"
        Me.BTN_KnowledgeBase.ScreenTip.Text = "Launches a wizard that helps you generate basic excavation models. "
        Me.BTN_KnowledgeBase.Size = New System.Drawing.Size(97, 89)
        Me.BTN_KnowledgeBase.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_KnowledgeBase.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_KnowledgeBase.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkRed
        Me.Label3.Location = New System.Drawing.Point(385, 98)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(182, 44)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Knowledge base"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'formFrameSkinner
        '
        Me.formFrameSkinner.Form = Me
        '
        'BTN_Continue
        '
        Me.BTN_Continue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Continue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_Continue.Id = "fcf80a26-a75a-4334-843c-ccb6643af5f0"
        Me.BTN_Continue.Location = New System.Drawing.Point(0, 242)
        Me.BTN_Continue.Name = "BTN_Continue"
        Me.BTN_Continue.Size = New System.Drawing.Size(571, 37)
        Me.BTN_Continue.TabIndex = 10
        Me.BTN_Continue.Text = "Continue to program"
        '
        'Panel_DaldaDexlogo
        '
        Me.Panel_DaldaDexlogo.BackgroundImage = CType(resources.GetObject("Panel_DaldaDexlogo.BackgroundImage"), System.Drawing.Image)
        Me.Panel_DaldaDexlogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel_DaldaDexlogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_DaldaDexlogo.Location = New System.Drawing.Point(0, 0)
        Me.Panel_DaldaDexlogo.Name = "Panel_DaldaDexlogo"
        Me.Panel_DaldaDexlogo.Size = New System.Drawing.Size(571, 101)
        Me.Panel_DaldaDexlogo.TabIndex = 11
        Me.Panel_DaldaDexlogo.Visible = False
        '
        'FRM_START_OPTIONS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(571, 279)
        Me.Controls.Add(Me.BTN_KnowledgeBase)
        Me.Controls.Add(Me.BTN_Open)
        Me.Controls.Add(Me.RBTN_Wizard)
        Me.Controls.Add(Me.BTN_Continue)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PanelHelixLogo)
        Me.Controls.Add(Me.Panel_DaldaDexlogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_START_OPTIONS"
        Me.ShowIcon = False
        Me.Text = "Welcome to HelixPile"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RBTN_Wizard As Elegant.Ui.Button
    Friend WithEvents PanelHelixLogo As System.Windows.Forms.Panel
    Friend WithEvents BTN_Open As Elegant.Ui.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BTN_KnowledgeBase As Elegant.Ui.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents formFrameSkinner As Elegant.Ui.FormFrameSkinner
    Friend WithEvents BTN_Continue As Elegant.Ui.Button
    Friend WithEvents Panel_DaldaDexlogo As Panel
End Class
