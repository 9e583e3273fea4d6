<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectData
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LAB_Name = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.LAB_Engineer = New System.Windows.Forms.Label()
        Me.TXT_Engineer = New System.Windows.Forms.TextBox()
        Me.LAB_FileNumber = New System.Windows.Forms.Label()
        Me.TXT_FileNumber = New System.Windows.Forms.TextBox()
        Me.LAB_Date = New System.Windows.Forms.Label()
        Me.TXT_Date = New System.Windows.Forms.TextBox()
        Me.LAB_Company = New System.Windows.Forms.Label()
        Me.TXT_Company = New System.Windows.Forms.TextBox()
        Me.LAB_Description = New System.Windows.Forms.Label()
        Me.TXT_Description = New System.Windows.Forms.TextBox()
        Me.LAB_Address = New System.Windows.Forms.Label()
        Me.TXT_Address = New System.Windows.Forms.TextBox()
        Me.LAB_City = New System.Windows.Forms.Label()
        Me.TXT_City = New System.Windows.Forms.TextBox()
        Me.LAB_State = New System.Windows.Forms.Label()
        Me.TXT_State = New System.Windows.Forms.TextBox()
        Me.LAB_Country = New System.Windows.Forms.Label()
        Me.TXT_Country = New System.Windows.Forms.TextBox()
        Me.LAB_Year = New System.Windows.Forms.Label()
        Me.TXT_Year = New System.Windows.Forms.TextBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.CBX_Units = New System.Windows.Forms.ComboBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Name.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Name.Name = "LAB_Name"
        Me.LAB_Name.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Name.Text = "Project name"
        Me.TXT_Name.Location = New System.Drawing.Point(118, 12)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Name.TabIndex = 1
        Me.LAB_Engineer.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Engineer.Name = "LAB_Engineer"
        Me.LAB_Engineer.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Engineer.Text = "Engineer"
        Me.TXT_Engineer.Location = New System.Drawing.Point(118, 38)
        Me.TXT_Engineer.Name = "TXT_Engineer"
        Me.TXT_Engineer.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Engineer.TabIndex = 3
        Me.LAB_FileNumber.Location = New System.Drawing.Point(12, 67)
        Me.LAB_FileNumber.Name = "LAB_FileNumber"
        Me.LAB_FileNumber.Size = New System.Drawing.Size(100, 16)
        Me.LAB_FileNumber.Text = "File number"
        Me.TXT_FileNumber.Location = New System.Drawing.Point(118, 64)
        Me.TXT_FileNumber.Name = "TXT_FileNumber"
        Me.TXT_FileNumber.Size = New System.Drawing.Size(260, 20)
        Me.TXT_FileNumber.TabIndex = 5
        Me.LAB_Date.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Date.Name = "LAB_Date"
        Me.LAB_Date.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Date.Text = "Date"
        Me.TXT_Date.Location = New System.Drawing.Point(118, 90)
        Me.TXT_Date.Name = "TXT_Date"
        Me.TXT_Date.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Date.TabIndex = 7
        Me.LAB_Company.Location = New System.Drawing.Point(12, 119)
        Me.LAB_Company.Name = "LAB_Company"
        Me.LAB_Company.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Company.Text = "Company"
        Me.TXT_Company.Location = New System.Drawing.Point(118, 116)
        Me.TXT_Company.Name = "TXT_Company"
        Me.TXT_Company.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Company.TabIndex = 9
        Me.LAB_Description.Location = New System.Drawing.Point(12, 145)
        Me.LAB_Description.Name = "LAB_Description"
        Me.LAB_Description.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Description.Text = "Description"
        Me.TXT_Description.Location = New System.Drawing.Point(118, 142)
        Me.TXT_Description.Name = "TXT_Description"
        Me.TXT_Description.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Description.TabIndex = 11
        Me.LAB_Address.Location = New System.Drawing.Point(12, 171)
        Me.LAB_Address.Name = "LAB_Address"
        Me.LAB_Address.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Address.Text = "Address"
        Me.TXT_Address.Location = New System.Drawing.Point(118, 168)
        Me.TXT_Address.Name = "TXT_Address"
        Me.TXT_Address.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Address.TabIndex = 13
        Me.LAB_City.Location = New System.Drawing.Point(12, 197)
        Me.LAB_City.Name = "LAB_City"
        Me.LAB_City.Size = New System.Drawing.Size(100, 16)
        Me.LAB_City.Text = "City"
        Me.TXT_City.Location = New System.Drawing.Point(118, 194)
        Me.TXT_City.Name = "TXT_City"
        Me.TXT_City.Size = New System.Drawing.Size(260, 20)
        Me.TXT_City.TabIndex = 15
        Me.LAB_State.Location = New System.Drawing.Point(12, 223)
        Me.LAB_State.Name = "LAB_State"
        Me.LAB_State.Size = New System.Drawing.Size(100, 16)
        Me.LAB_State.Text = "State"
        Me.TXT_State.Location = New System.Drawing.Point(118, 220)
        Me.TXT_State.Name = "TXT_State"
        Me.TXT_State.Size = New System.Drawing.Size(260, 20)
        Me.TXT_State.TabIndex = 17
        Me.LAB_Country.Location = New System.Drawing.Point(12, 249)
        Me.LAB_Country.Name = "LAB_Country"
        Me.LAB_Country.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Country.Text = "Country"
        Me.TXT_Country.Location = New System.Drawing.Point(118, 246)
        Me.TXT_Country.Name = "TXT_Country"
        Me.TXT_Country.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Country.TabIndex = 19
        Me.LAB_Year.Location = New System.Drawing.Point(12, 275)
        Me.LAB_Year.Name = "LAB_Year"
        Me.LAB_Year.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Year.Text = "Year"
        Me.TXT_Year.Location = New System.Drawing.Point(118, 272)
        Me.TXT_Year.Name = "TXT_Year"
        Me.TXT_Year.Size = New System.Drawing.Size(260, 20)
        Me.TXT_Year.TabIndex = 21
        Me.LAB_Units.Location = New System.Drawing.Point(12, 301)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Units.Text = "Unit system"
        Me.CBX_Units.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Units.Location = New System.Drawing.Point(118, 298)
        Me.CBX_Units.Name = "CBX_Units"
        Me.CBX_Units.Size = New System.Drawing.Size(260, 21)
        Me.CBX_Units.TabIndex = 23
        Me.CBX_Units.Items.AddRange(New Object() {"US units (ft, kips)", "Metric units (m, kN)"})
        Me.BTN_OK.Id = "fbe2df5b-0f98-5eea-a255-84807df2bb65"
        Me.BTN_OK.Location = New System.Drawing.Point(208, 334)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 24
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "04ca0b33-653a-52ec-91b1-6fab1a1b0edb"
        Me.BTN_Cancel.Location = New System.Drawing.Point(300, 334)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 25
        Me.BTN_Cancel.Text = "Cancel"
        '
        'ProjectData
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(392, 370)
        Me.Controls.Add(Me.LAB_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LAB_Engineer)
        Me.Controls.Add(Me.TXT_Engineer)
        Me.Controls.Add(Me.LAB_FileNumber)
        Me.Controls.Add(Me.TXT_FileNumber)
        Me.Controls.Add(Me.LAB_Date)
        Me.Controls.Add(Me.TXT_Date)
        Me.Controls.Add(Me.LAB_Company)
        Me.Controls.Add(Me.TXT_Company)
        Me.Controls.Add(Me.LAB_Description)
        Me.Controls.Add(Me.TXT_Description)
        Me.Controls.Add(Me.LAB_Address)
        Me.Controls.Add(Me.TXT_Address)
        Me.Controls.Add(Me.LAB_City)
        Me.Controls.Add(Me.TXT_City)
        Me.Controls.Add(Me.LAB_State)
        Me.Controls.Add(Me.TXT_State)
        Me.Controls.Add(Me.LAB_Country)
        Me.Controls.Add(Me.TXT_Country)
        Me.Controls.Add(Me.LAB_Year)
        Me.Controls.Add(Me.TXT_Year)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.CBX_Units)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProjectData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project information"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Engineer As System.Windows.Forms.Label
    Friend WithEvents TXT_Engineer As System.Windows.Forms.TextBox
    Friend WithEvents LAB_FileNumber As System.Windows.Forms.Label
    Friend WithEvents TXT_FileNumber As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Date As System.Windows.Forms.Label
    Friend WithEvents TXT_Date As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Company As System.Windows.Forms.Label
    Friend WithEvents TXT_Company As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Description As System.Windows.Forms.Label
    Friend WithEvents TXT_Description As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Address As System.Windows.Forms.Label
    Friend WithEvents TXT_Address As System.Windows.Forms.TextBox
    Friend WithEvents LAB_City As System.Windows.Forms.Label
    Friend WithEvents TXT_City As System.Windows.Forms.TextBox
    Friend WithEvents LAB_State As System.Windows.Forms.Label
    Friend WithEvents TXT_State As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Country As System.Windows.Forms.Label
    Friend WithEvents TXT_Country As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Year As System.Windows.Forms.Label
    Friend WithEvents TXT_Year As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents CBX_Units As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
