<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_pierEdit
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        GroupBox7 = New GroupBox()
        Cancel = New Button()
        Ok = New Button()
        GroupBox6 = New GroupBox()
        GroupBox1 = New GroupBox()
        editPierSections = New Button()
        GroupBox3 = New GroupBox()
        TabControl1 = New TabControl()
        nonprismTab = New TabPage()
        GroupBox9 = New GroupBox()
        Button2 = New Button()
        Button1 = New Button()
        DataGridView2 = New DataGridView()
        DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        Column1 = New DataGridViewTextBoxColumn()
        EvolutionType = New DataGridViewComboBoxColumn()
        section = New DataGridViewComboBoxColumn()
        GroupBox2 = New GroupBox()
        GroupBox5 = New GroupBox()
        GroupBox15 = New GroupBox()
        Slider2 = New TrackBar()
        GroupBox8 = New GroupBox()
        PictureBox2 = New PictureBox()
        GroupBox4 = New GroupBox()
        PictureBox1 = New PictureBox()
        GroupBox18 = New GroupBox()
        ScaleToFit = New CheckBox()
        GroupBox7.SuspendLayout()
        GroupBox6.SuspendLayout()
        GroupBox1.SuspendLayout()
        GroupBox3.SuspendLayout()
        TabControl1.SuspendLayout()
        nonprismTab.SuspendLayout()
        GroupBox9.SuspendLayout()
        CType(DataGridView2, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox2.SuspendLayout()
        GroupBox5.SuspendLayout()
        GroupBox15.SuspendLayout()
        CType(Slider2, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox8.SuspendLayout()
        CType(PictureBox2, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox4.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox18.SuspendLayout()
        SuspendLayout()
        ' 
        ' GroupBox7
        ' 
        GroupBox7.Controls.Add(Cancel)
        GroupBox7.Controls.Add(Ok)
        GroupBox7.Dock = DockStyle.Bottom
        GroupBox7.Location = New Point(0, 474)
        GroupBox7.Name = "GroupBox7"
        GroupBox7.Size = New Size(901, 53)
        GroupBox7.TabIndex = 14
        GroupBox7.TabStop = False
        ' 
        ' Cancel
        ' 
        Cancel.Location = New Point(729, 19)
        Cancel.Name = "Cancel"
        Cancel.Size = New Size(75, 23)
        Cancel.TabIndex = 1
        Cancel.Text = "Cancel"
        Cancel.UseVisualStyleBackColor = True
        ' 
        ' Ok
        ' 
        Ok.Location = New Point(810, 19)
        Ok.Name = "Ok"
        Ok.Size = New Size(75, 23)
        Ok.TabIndex = 0
        Ok.Text = "Ok"
        Ok.UseVisualStyleBackColor = True
        ' 
        ' GroupBox6
        ' 
        GroupBox6.Controls.Add(GroupBox5)
        GroupBox6.Controls.Add(GroupBox1)
        GroupBox6.Dock = DockStyle.Fill
        GroupBox6.Location = New Point(0, 0)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Size = New Size(901, 474)
        GroupBox6.TabIndex = 15
        GroupBox6.TabStop = False
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(GroupBox3)
        GroupBox1.Controls.Add(GroupBox2)
        GroupBox1.Dock = DockStyle.Left
        GroupBox1.Location = New Point(3, 16)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(421, 455)
        GroupBox1.TabIndex = 5
        GroupBox1.TabStop = False
        GroupBox1.Text = "Section Properties"
        ' 
        ' editPierSections
        ' 
        editPierSections.Location = New Point(20, 32)
        editPierSections.Name = "editPierSections"
        editPierSections.Size = New Size(139, 23)
        editPierSections.TabIndex = 3
        editPierSections.Text = "Edit Pier Sections"
        editPierSections.UseVisualStyleBackColor = True
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(TabControl1)
        GroupBox3.Dock = DockStyle.Fill
        GroupBox3.Location = New Point(3, 77)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(415, 375)
        GroupBox3.TabIndex = 4
        GroupBox3.TabStop = False
        GroupBox3.Text = "Section Properties"
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(nonprismTab)
        TabControl1.Dock = DockStyle.Fill
        TabControl1.Location = New Point(3, 16)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(409, 356)
        TabControl1.TabIndex = 3
        ' 
        ' nonprismTab
        ' 
        nonprismTab.Controls.Add(GroupBox9)
        nonprismTab.Controls.Add(DataGridView2)
        nonprismTab.Location = New Point(4, 22)
        nonprismTab.Name = "nonprismTab"
        nonprismTab.Padding = New Padding(3)
        nonprismTab.Size = New Size(401, 330)
        nonprismTab.TabIndex = 0
        nonprismTab.Text = "nonprismatic"
        nonprismTab.UseVisualStyleBackColor = True
        ' 
        ' GroupBox9
        ' 
        GroupBox9.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox9.Controls.Add(Button2)
        GroupBox9.Controls.Add(Button1)
        GroupBox9.Dock = DockStyle.Bottom
        GroupBox9.Location = New Point(3, 270)
        GroupBox9.Name = "GroupBox9"
        GroupBox9.Size = New Size(395, 57)
        GroupBox9.TabIndex = 3
        GroupBox9.TabStop = False
        ' 
        ' Button2
        ' 
        Button2.Enabled = False
        Button2.Location = New Point(177, 19)
        Button2.Name = "Button2"
        Button2.Size = New Size(102, 23)
        Button2.TabIndex = 3
        Button2.Text = "Delete Point"
        Button2.UseVisualStyleBackColor = True
        ' 
        ' Button1
        ' 
        Button1.Enabled = False
        Button1.Location = New Point(58, 19)
        Button1.Name = "Button1"
        Button1.Size = New Size(102, 23)
        Button1.TabIndex = 2
        Button1.Text = "Add  Point"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' DataGridView2
        ' 
        DataGridView2.AllowUserToAddRows = False
        DataGridView2.AllowUserToDeleteRows = False
        DataGridView2.AllowUserToResizeColumns = False
        DataGridView2.AllowUserToResizeRows = False
        DataGridView2.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        DataGridView2.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridView2.Columns.AddRange(New DataGridViewColumn() {DataGridViewTextBoxColumn1, Column1, EvolutionType, section})
        DataGridView2.Dock = DockStyle.Fill
        DataGridView2.Location = New Point(3, 3)
        DataGridView2.Name = "DataGridView2"
        DataGridView2.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridView2.Size = New Size(395, 324)
        DataGridView2.TabIndex = 2
        ' 
        ' DataGridViewTextBoxColumn1
        ' 
        DataGridViewTextBoxColumn1.HeaderText = "Initial Height Li:"
        DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        ' 
        ' Column1
        ' 
        Column1.HeaderText = "Final Height Lf:"
        Column1.Name = "Column1"
        ' 
        ' EvolutionType
        ' 
        EvolutionType.HeaderText = "Section Evolution from previous point"
        EvolutionType.Name = "EvolutionType"
        ' 
        ' section
        ' 
        section.HeaderText = "Pier Section"
        section.Name = "section"
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(editPierSections)
        GroupBox2.Dock = DockStyle.Top
        GroupBox2.Location = New Point(3, 16)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(415, 61)
        GroupBox2.TabIndex = 6
        GroupBox2.TabStop = False
        GroupBox2.Text = "Section Properties"
        ' 
        ' GroupBox5
        ' 
        GroupBox5.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox5.Controls.Add(GroupBox15)
        GroupBox5.Controls.Add(GroupBox8)
        GroupBox5.Controls.Add(GroupBox4)
        GroupBox5.Controls.Add(GroupBox18)
        GroupBox5.Dock = DockStyle.Fill
        GroupBox5.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox5.Location = New Point(424, 16)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Size = New Size(474, 455)
        GroupBox5.TabIndex = 77
        GroupBox5.TabStop = False
        GroupBox5.Text = "Section "
        ' 
        ' GroupBox15
        ' 
        GroupBox15.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox15.Controls.Add(Slider2)
        GroupBox15.Dock = DockStyle.Right
        GroupBox15.Location = New Point(17, 16)
        GroupBox15.Name = "GroupBox15"
        GroupBox15.Size = New Size(40, 388)
        GroupBox15.TabIndex = 79
        GroupBox15.TabStop = False
        ' 
        ' Slider2
        ' 
        Slider2.Location = New Point(-5, 16)
        Slider2.Maximum = 60
        Slider2.Name = "Slider2"
        Slider2.Orientation = Orientation.Vertical
        Slider2.Size = New Size(45, 366)
        Slider2.TabIndex = 0
        ' 
        ' GroupBox8
        ' 
        GroupBox8.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox8.Controls.Add(PictureBox2)
        GroupBox8.Dock = DockStyle.Right
        GroupBox8.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox8.Location = New Point(57, 16)
        GroupBox8.Name = "GroupBox8"
        GroupBox8.Size = New Size(149, 388)
        GroupBox8.TabIndex = 78
        GroupBox8.TabStop = False
        GroupBox8.Text = "Column SideView"
        ' 
        ' PictureBox2
        ' 
        PictureBox2.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox2.Dock = DockStyle.Fill
        PictureBox2.InitialImage = Nothing
        PictureBox2.Location = New Point(3, 16)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New Size(143, 369)
        PictureBox2.SizeMode = PictureBoxSizeMode.StretchImage
        PictureBox2.TabIndex = 1
        PictureBox2.TabStop = False
        ' 
        ' GroupBox4
        ' 
        GroupBox4.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox4.Controls.Add(PictureBox1)
        GroupBox4.Dock = DockStyle.Right
        GroupBox4.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox4.Location = New Point(206, 16)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(265, 388)
        GroupBox4.TabIndex = 77
        GroupBox4.TabStop = False
        GroupBox4.Text = "section A-A"
        ' 
        ' PictureBox1
        ' 
        PictureBox1.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox1.Dock = DockStyle.Fill
        PictureBox1.InitialImage = Nothing
        PictureBox1.Location = New Point(3, 16)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(259, 369)
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        PictureBox1.TabIndex = 1
        PictureBox1.TabStop = False
        ' 
        ' GroupBox18
        ' 
        GroupBox18.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox18.Controls.Add(ScaleToFit)
        GroupBox18.Dock = DockStyle.Bottom
        GroupBox18.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox18.Location = New Point(3, 404)
        GroupBox18.Name = "GroupBox18"
        GroupBox18.Size = New Size(468, 48)
        GroupBox18.TabIndex = 80
        GroupBox18.TabStop = False
        GroupBox18.Text = "Graphics Control"
        ' 
        ' ScaleToFit
        ' 
        ScaleToFit.AutoSize = True
        ScaleToFit.Location = New Point(12, 20)
        ScaleToFit.Name = "ScaleToFit"
        ScaleToFit.Size = New Size(108, 17)
        ScaleToFit.TabIndex = 0
        ScaleToFit.Text = "Fit to image scale"
        ScaleToFit.UseVisualStyleBackColor = True
        ' 
        ' Form_pierEdit
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        ClientSize = New Size(901, 527)
        Controls.Add(GroupBox6)
        Controls.Add(GroupBox7)
        Name = "Form_pierEdit"
        ShowIcon = False
        Text = "Pier edit"
        GroupBox7.ResumeLayout(False)
        GroupBox6.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        TabControl1.ResumeLayout(False)
        nonprismTab.ResumeLayout(False)
        GroupBox9.ResumeLayout(False)
        CType(DataGridView2, ComponentModel.ISupportInitialize).EndInit()
        GroupBox2.ResumeLayout(False)
        GroupBox5.ResumeLayout(False)
        GroupBox15.ResumeLayout(False)
        GroupBox15.PerformLayout()
        CType(Slider2, ComponentModel.ISupportInitialize).EndInit()
        GroupBox8.ResumeLayout(False)
        CType(PictureBox2, ComponentModel.ISupportInitialize).EndInit()
        GroupBox4.ResumeLayout(False)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        GroupBox18.ResumeLayout(False)
        GroupBox18.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Ok As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents nonprismTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EvolutionType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents section As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents editPierSections As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents GroupBox15 As GroupBox
    Friend WithEvents Slider2 As TrackBar
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents GroupBox18 As GroupBox
    Friend WithEvents ScaleToFit As CheckBox
End Class
