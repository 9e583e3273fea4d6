<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Estimate_Beff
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
        Me.LAB_Code = New System.Windows.Forms.Label()
        Me.CBX_Code = New System.Windows.Forms.ComboBox()
        Me.LAB_bw = New System.Windows.Forms.Label()
        Me.TXT_bw = New System.Windows.Forms.TextBox()
        Me.LAB_hf = New System.Windows.Forms.Label()
        Me.TXT_hf = New System.Windows.Forms.TextBox()
        Me.LAB_sw = New System.Windows.Forms.Label()
        Me.TXT_sw = New System.Windows.Forms.TextBox()
        Me.LAB_L = New System.Windows.Forms.Label()
        Me.TXT_L = New System.Windows.Forms.TextBox()
        Me.LAB_Result = New System.Windows.Forms.Label()
        Me.TXT_Result = New System.Windows.Forms.TextBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Code.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Code.Name = "LAB_Code"
        Me.LAB_Code.Size = New System.Drawing.Size(160, 16)
        Me.LAB_Code.Text = "Code"
        Me.CBX_Code.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Code.Location = New System.Drawing.Point(178, 12)
        Me.CBX_Code.Name = "CBX_Code"
        Me.CBX_Code.Size = New System.Drawing.Size(110, 21)
        Me.CBX_Code.TabIndex = 1
        Me.CBX_Code.Items.AddRange(New Object() {"ACI 318", "Eurocode 2"})
        Me.LAB_bw.Location = New System.Drawing.Point(12, 41)
        Me.LAB_bw.Name = "LAB_bw"
        Me.LAB_bw.Size = New System.Drawing.Size(160, 16)
        Me.LAB_bw.Text = "Web width bw"
        Me.TXT_bw.Location = New System.Drawing.Point(178, 38)
        Me.TXT_bw.Name = "TXT_bw"
        Me.TXT_bw.Size = New System.Drawing.Size(110, 20)
        Me.TXT_bw.TabIndex = 3
        Me.LAB_hf.Location = New System.Drawing.Point(12, 67)
        Me.LAB_hf.Name = "LAB_hf"
        Me.LAB_hf.Size = New System.Drawing.Size(160, 16)
        Me.LAB_hf.Text = "Flange thickness hf"
        Me.TXT_hf.Location = New System.Drawing.Point(178, 64)
        Me.TXT_hf.Name = "TXT_hf"
        Me.TXT_hf.Size = New System.Drawing.Size(110, 20)
        Me.TXT_hf.TabIndex = 5
        Me.LAB_sw.Location = New System.Drawing.Point(12, 93)
        Me.LAB_sw.Name = "LAB_sw"
        Me.LAB_sw.Size = New System.Drawing.Size(160, 16)
        Me.LAB_sw.Text = "Clear distance to next web"
        Me.TXT_sw.Location = New System.Drawing.Point(178, 90)
        Me.TXT_sw.Name = "TXT_sw"
        Me.TXT_sw.Size = New System.Drawing.Size(110, 20)
        Me.TXT_sw.TabIndex = 7
        Me.LAB_L.Location = New System.Drawing.Point(12, 119)
        Me.LAB_L.Name = "LAB_L"
        Me.LAB_L.Size = New System.Drawing.Size(160, 16)
        Me.LAB_L.Text = "Span length"
        Me.TXT_L.Location = New System.Drawing.Point(178, 116)
        Me.TXT_L.Name = "TXT_L"
        Me.TXT_L.Size = New System.Drawing.Size(110, 20)
        Me.TXT_L.TabIndex = 9
        Me.LAB_Result.Location = New System.Drawing.Point(12, 145)
        Me.LAB_Result.Name = "LAB_Result"
        Me.LAB_Result.Size = New System.Drawing.Size(160, 16)
        Me.LAB_Result.Text = "Effective width beff"
        Me.TXT_Result.Location = New System.Drawing.Point(178, 142)
        Me.TXT_Result.Name = "TXT_Result"
        Me.TXT_Result.Size = New System.Drawing.Size(110, 20)
        Me.TXT_Result.TabIndex = 11
        Me.LAB_Units.Location = New System.Drawing.Point(12, 171)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(280, 16)
        Me.LAB_Units.Text = ""
        Me.BTN_OK.Id = "2f900000-1a1d-58e6-b507-33090fdbdb94"
        Me.BTN_OK.Location = New System.Drawing.Point(116, 198)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 13
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "7730a5b8-cb63-538c-bdad-6d10a897314b"
        Me.BTN_Cancel.Location = New System.Drawing.Point(208, 198)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 14
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_Estimate_Beff
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(300, 240)
        Me.Controls.Add(Me.LAB_Code)
        Me.Controls.Add(Me.CBX_Code)
        Me.Controls.Add(Me.LAB_bw)
        Me.Controls.Add(Me.TXT_bw)
        Me.Controls.Add(Me.LAB_hf)
        Me.Controls.Add(Me.TXT_hf)
        Me.Controls.Add(Me.LAB_sw)
        Me.Controls.Add(Me.TXT_sw)
        Me.Controls.Add(Me.LAB_L)
        Me.Controls.Add(Me.TXT_L)
        Me.Controls.Add(Me.LAB_Result)
        Me.Controls.Add(Me.TXT_Result)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Estimate_Beff"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Effective flange width"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Code As System.Windows.Forms.Label
    Friend WithEvents CBX_Code As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_bw As System.Windows.Forms.Label
    Friend WithEvents TXT_bw As System.Windows.Forms.TextBox
    Friend WithEvents LAB_hf As System.Windows.Forms.Label
    Friend WithEvents TXT_hf As System.Windows.Forms.TextBox
    Friend WithEvents LAB_sw As System.Windows.Forms.Label
    Friend WithEvents TXT_sw As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L As System.Windows.Forms.Label
    Friend WithEvents TXT_L As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Result As System.Windows.Forms.Label
    Friend WithEvents TXT_Result As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
