<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SPT_BearingAnalysisOptions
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
        Me.GRB_DepthOptions = New System.Windows.Forms.GroupBox()
        Me.PAN_ROCK = New System.Windows.Forms.Panel()
        Me.LAB_S6 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_Rock = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_Rock = New System.Windows.Forms.CheckBox()
        Me.PAN_IGM = New System.Windows.Forms.Panel()
        Me.LAB_S5 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_IGM = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_IGM = New System.Windows.Forms.CheckBox()
        Me.PAN_CLAYS = New System.Windows.Forms.Panel()
        Me.LAB_S4 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_Clays = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_Clays = New System.Windows.Forms.CheckBox()
        Me.PAN_SILTS = New System.Windows.Forms.Panel()
        Me.LAB_S3 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_Silts = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_Silts = New System.Windows.Forms.CheckBox()
        Me.PAN_GRAVEL = New System.Windows.Forms.Panel()
        Me.LAB_S2 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_Gravel = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_Gravel = New System.Windows.Forms.CheckBox()
        Me.PAN_SANDS = New System.Windows.Forms.Panel()
        Me.LAB_S1 = New System.Windows.Forms.Label()
        Me.TXT_Qmax_Sands = New System.Windows.Forms.TextBox()
        Me.CHK_Qmax_Sands = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_FGRAVEL = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_FROCKS = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_FIGM = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_FCLAYS = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_FSILTS = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_Fsands = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_Lamda = New System.Windows.Forms.TextBox()
        Me.BTN_FHWA_GEC10 = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTN_ApplyFHWA_GEC8 = New Elegant.Ui.Button()
        Me.GRB_DepthOptions.SuspendLayout()
        Me.PAN_ROCK.SuspendLayout()
        Me.PAN_IGM.SuspendLayout()
        Me.PAN_CLAYS.SuspendLayout()
        Me.PAN_SILTS.SuspendLayout()
        Me.PAN_GRAVEL.SuspendLayout()
        Me.PAN_SANDS.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GRB_DepthOptions
        '
        Me.GRB_DepthOptions.BackColor = System.Drawing.Color.Transparent
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_ROCK)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_Rock)
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_IGM)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_IGM)
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_CLAYS)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_Clays)
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_SILTS)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_Silts)
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_GRAVEL)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_Gravel)
        Me.GRB_DepthOptions.Controls.Add(Me.PAN_SANDS)
        Me.GRB_DepthOptions.Controls.Add(Me.CHK_Qmax_Sands)
        Me.GRB_DepthOptions.Controls.Add(Me.Label5)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_FGRAVEL)
        Me.GRB_DepthOptions.Controls.Add(Me.Label4)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_FROCKS)
        Me.GRB_DepthOptions.Controls.Add(Me.Label3)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_FIGM)
        Me.GRB_DepthOptions.Controls.Add(Me.Label2)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_FCLAYS)
        Me.GRB_DepthOptions.Controls.Add(Me.Label1)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_FSILTS)
        Me.GRB_DepthOptions.Controls.Add(Me.LAB_L1)
        Me.GRB_DepthOptions.Controls.Add(Me.Label12)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_Fsands)
        Me.GRB_DepthOptions.Controls.Add(Me.Label11)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_Lamda)
        Me.GRB_DepthOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_DepthOptions.Location = New System.Drawing.Point(0, 0)
        Me.GRB_DepthOptions.Name = "GRB_DepthOptions"
        Me.GRB_DepthOptions.Size = New System.Drawing.Size(569, 199)
        Me.GRB_DepthOptions.TabIndex = 58
        Me.GRB_DepthOptions.TabStop = False
        Me.GRB_DepthOptions.Text = "Options"
        '
        'PAN_ROCK
        '
        Me.PAN_ROCK.Controls.Add(Me.LAB_S6)
        Me.PAN_ROCK.Controls.Add(Me.TXT_Qmax_Rock)
        Me.PAN_ROCK.Location = New System.Drawing.Point(394, 163)
        Me.PAN_ROCK.Name = "PAN_ROCK"
        Me.PAN_ROCK.Size = New System.Drawing.Size(131, 25)
        Me.PAN_ROCK.TabIndex = 73
        Me.PAN_ROCK.Visible = False
        '
        'LAB_S6
        '
        Me.LAB_S6.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S6.Name = "LAB_S6"
        Me.LAB_S6.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S6.TabIndex = 52
        Me.LAB_S6.Text = "psi"
        '
        'TXT_Qmax_Rock
        '
        Me.TXT_Qmax_Rock.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_Rock.Name = "TXT_Qmax_Rock"
        Me.TXT_Qmax_Rock.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_Rock.TabIndex = 50
        Me.TXT_Qmax_Rock.Text = "1.5"
        '
        'CHK_Qmax_Rock
        '
        Me.CHK_Qmax_Rock.AutoSize = True
        Me.CHK_Qmax_Rock.Location = New System.Drawing.Point(270, 169)
        Me.CHK_Qmax_Rock.Name = "CHK_Qmax_Rock"
        Me.CHK_Qmax_Rock.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_Rock.TabIndex = 72
        Me.CHK_Qmax_Rock.Text = "Use max pressure"
        Me.CHK_Qmax_Rock.UseVisualStyleBackColor = True
        '
        'PAN_IGM
        '
        Me.PAN_IGM.Controls.Add(Me.LAB_S5)
        Me.PAN_IGM.Controls.Add(Me.TXT_Qmax_IGM)
        Me.PAN_IGM.Location = New System.Drawing.Point(394, 138)
        Me.PAN_IGM.Name = "PAN_IGM"
        Me.PAN_IGM.Size = New System.Drawing.Size(131, 25)
        Me.PAN_IGM.TabIndex = 71
        Me.PAN_IGM.Visible = False
        '
        'LAB_S5
        '
        Me.LAB_S5.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S5.Name = "LAB_S5"
        Me.LAB_S5.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S5.TabIndex = 52
        Me.LAB_S5.Text = "psi"
        '
        'TXT_Qmax_IGM
        '
        Me.TXT_Qmax_IGM.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_IGM.Name = "TXT_Qmax_IGM"
        Me.TXT_Qmax_IGM.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_IGM.TabIndex = 50
        Me.TXT_Qmax_IGM.Text = "1.5"
        '
        'CHK_Qmax_IGM
        '
        Me.CHK_Qmax_IGM.AutoSize = True
        Me.CHK_Qmax_IGM.Location = New System.Drawing.Point(270, 144)
        Me.CHK_Qmax_IGM.Name = "CHK_Qmax_IGM"
        Me.CHK_Qmax_IGM.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_IGM.TabIndex = 70
        Me.CHK_Qmax_IGM.Text = "Use max pressure"
        Me.CHK_Qmax_IGM.UseVisualStyleBackColor = True
        '
        'PAN_CLAYS
        '
        Me.PAN_CLAYS.Controls.Add(Me.LAB_S4)
        Me.PAN_CLAYS.Controls.Add(Me.TXT_Qmax_Clays)
        Me.PAN_CLAYS.Location = New System.Drawing.Point(394, 113)
        Me.PAN_CLAYS.Name = "PAN_CLAYS"
        Me.PAN_CLAYS.Size = New System.Drawing.Size(131, 25)
        Me.PAN_CLAYS.TabIndex = 69
        Me.PAN_CLAYS.Visible = False
        '
        'LAB_S4
        '
        Me.LAB_S4.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S4.Name = "LAB_S4"
        Me.LAB_S4.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S4.TabIndex = 52
        Me.LAB_S4.Text = "psi"
        '
        'TXT_Qmax_Clays
        '
        Me.TXT_Qmax_Clays.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_Clays.Name = "TXT_Qmax_Clays"
        Me.TXT_Qmax_Clays.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_Clays.TabIndex = 50
        Me.TXT_Qmax_Clays.Text = "1.5"
        '
        'CHK_Qmax_Clays
        '
        Me.CHK_Qmax_Clays.AutoSize = True
        Me.CHK_Qmax_Clays.Location = New System.Drawing.Point(270, 119)
        Me.CHK_Qmax_Clays.Name = "CHK_Qmax_Clays"
        Me.CHK_Qmax_Clays.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_Clays.TabIndex = 68
        Me.CHK_Qmax_Clays.Text = "Use max pressure"
        Me.CHK_Qmax_Clays.UseVisualStyleBackColor = True
        '
        'PAN_SILTS
        '
        Me.PAN_SILTS.Controls.Add(Me.LAB_S3)
        Me.PAN_SILTS.Controls.Add(Me.TXT_Qmax_Silts)
        Me.PAN_SILTS.Location = New System.Drawing.Point(394, 88)
        Me.PAN_SILTS.Name = "PAN_SILTS"
        Me.PAN_SILTS.Size = New System.Drawing.Size(131, 25)
        Me.PAN_SILTS.TabIndex = 67
        Me.PAN_SILTS.Visible = False
        '
        'LAB_S3
        '
        Me.LAB_S3.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S3.Name = "LAB_S3"
        Me.LAB_S3.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S3.TabIndex = 52
        Me.LAB_S3.Text = "psi"
        '
        'TXT_Qmax_Silts
        '
        Me.TXT_Qmax_Silts.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_Silts.Name = "TXT_Qmax_Silts"
        Me.TXT_Qmax_Silts.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_Silts.TabIndex = 50
        Me.TXT_Qmax_Silts.Text = "1.5"
        '
        'CHK_Qmax_Silts
        '
        Me.CHK_Qmax_Silts.AutoSize = True
        Me.CHK_Qmax_Silts.Location = New System.Drawing.Point(270, 94)
        Me.CHK_Qmax_Silts.Name = "CHK_Qmax_Silts"
        Me.CHK_Qmax_Silts.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_Silts.TabIndex = 66
        Me.CHK_Qmax_Silts.Text = "Use max pressure"
        Me.CHK_Qmax_Silts.UseVisualStyleBackColor = True
        '
        'PAN_GRAVEL
        '
        Me.PAN_GRAVEL.Controls.Add(Me.LAB_S2)
        Me.PAN_GRAVEL.Controls.Add(Me.TXT_Qmax_Gravel)
        Me.PAN_GRAVEL.Location = New System.Drawing.Point(394, 65)
        Me.PAN_GRAVEL.Name = "PAN_GRAVEL"
        Me.PAN_GRAVEL.Size = New System.Drawing.Size(131, 25)
        Me.PAN_GRAVEL.TabIndex = 65
        Me.PAN_GRAVEL.Visible = False
        '
        'LAB_S2
        '
        Me.LAB_S2.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S2.Name = "LAB_S2"
        Me.LAB_S2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S2.TabIndex = 52
        Me.LAB_S2.Text = "psi"
        '
        'TXT_Qmax_Gravel
        '
        Me.TXT_Qmax_Gravel.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_Gravel.Name = "TXT_Qmax_Gravel"
        Me.TXT_Qmax_Gravel.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_Gravel.TabIndex = 50
        Me.TXT_Qmax_Gravel.Text = "1.5"
        '
        'CHK_Qmax_Gravel
        '
        Me.CHK_Qmax_Gravel.AutoSize = True
        Me.CHK_Qmax_Gravel.Location = New System.Drawing.Point(270, 71)
        Me.CHK_Qmax_Gravel.Name = "CHK_Qmax_Gravel"
        Me.CHK_Qmax_Gravel.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_Gravel.TabIndex = 64
        Me.CHK_Qmax_Gravel.Text = "Use max pressure"
        Me.CHK_Qmax_Gravel.UseVisualStyleBackColor = True
        '
        'PAN_SANDS
        '
        Me.PAN_SANDS.Controls.Add(Me.LAB_S1)
        Me.PAN_SANDS.Controls.Add(Me.TXT_Qmax_Sands)
        Me.PAN_SANDS.Location = New System.Drawing.Point(394, 42)
        Me.PAN_SANDS.Name = "PAN_SANDS"
        Me.PAN_SANDS.Size = New System.Drawing.Size(131, 25)
        Me.PAN_SANDS.TabIndex = 63
        Me.PAN_SANDS.Visible = False
        '
        'LAB_S1
        '
        Me.LAB_S1.Location = New System.Drawing.Point(65, 3)
        Me.LAB_S1.Name = "LAB_S1"
        Me.LAB_S1.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S1.TabIndex = 52
        Me.LAB_S1.Text = "psi"
        '
        'TXT_Qmax_Sands
        '
        Me.TXT_Qmax_Sands.Location = New System.Drawing.Point(3, 3)
        Me.TXT_Qmax_Sands.Name = "TXT_Qmax_Sands"
        Me.TXT_Qmax_Sands.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Qmax_Sands.TabIndex = 50
        Me.TXT_Qmax_Sands.Text = "1.5"
        '
        'CHK_Qmax_Sands
        '
        Me.CHK_Qmax_Sands.AutoSize = True
        Me.CHK_Qmax_Sands.Location = New System.Drawing.Point(270, 48)
        Me.CHK_Qmax_Sands.Name = "CHK_Qmax_Sands"
        Me.CHK_Qmax_Sands.Size = New System.Drawing.Size(110, 17)
        Me.CHK_Qmax_Sands.TabIndex = 62
        Me.CHK_Qmax_Sands.Text = "Use max pressure"
        Me.CHK_Qmax_Sands.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(180, 22)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "Factor for Gravel"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FGRAVEL
        '
        Me.TXT_FGRAVEL.Location = New System.Drawing.Point(196, 67)
        Me.TXT_FGRAVEL.Name = "TXT_FGRAVEL"
        Me.TXT_FGRAVEL.Size = New System.Drawing.Size(54, 20)
        Me.TXT_FGRAVEL.TabIndex = 60
        Me.TXT_FGRAVEL.Text = "1.5"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(180, 22)
        Me.Label4.TabIndex = 59
        Me.Label4.Text = "Factor for Rocks"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FROCKS
        '
        Me.TXT_FROCKS.Location = New System.Drawing.Point(196, 170)
        Me.TXT_FROCKS.Name = "TXT_FROCKS"
        Me.TXT_FROCKS.Size = New System.Drawing.Size(54, 20)
        Me.TXT_FROCKS.TabIndex = 58
        Me.TXT_FROCKS.Text = "1.5"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 142)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(180, 22)
        Me.Label3.TabIndex = 57
        Me.Label3.Text = "Factor for IGM"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FIGM
        '
        Me.TXT_FIGM.Location = New System.Drawing.Point(196, 144)
        Me.TXT_FIGM.Name = "TXT_FIGM"
        Me.TXT_FIGM.Size = New System.Drawing.Size(54, 20)
        Me.TXT_FIGM.TabIndex = 56
        Me.TXT_FIGM.Text = "1.5"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(180, 22)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "Factor for Clays"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FCLAYS
        '
        Me.TXT_FCLAYS.Location = New System.Drawing.Point(196, 117)
        Me.TXT_FCLAYS.Name = "TXT_FCLAYS"
        Me.TXT_FCLAYS.Size = New System.Drawing.Size(54, 20)
        Me.TXT_FCLAYS.TabIndex = 54
        Me.TXT_FCLAYS.Text = "1.5"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 22)
        Me.Label1.TabIndex = 53
        Me.Label1.Text = "Factor for Silts"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FSILTS
        '
        Me.TXT_FSILTS.Location = New System.Drawing.Point(196, 90)
        Me.TXT_FSILTS.Name = "TXT_FSILTS"
        Me.TXT_FSILTS.Size = New System.Drawing.Size(54, 20)
        Me.TXT_FSILTS.TabIndex = 52
        Me.TXT_FSILTS.Text = "1.5"
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(252, 19)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(40, 18)
        Me.LAB_L1.TabIndex = 51
        Me.LAB_L1.Text = "psi"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 43)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(186, 22)
        Me.Label12.TabIndex = 50
        Me.Label12.Text = "Factor for Sands"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Fsands
        '
        Me.TXT_Fsands.Location = New System.Drawing.Point(196, 45)
        Me.TXT_Fsands.Name = "TXT_Fsands"
        Me.TXT_Fsands.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Fsands.TabIndex = 49
        Me.TXT_Fsands.Text = "1.5"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label11.Location = New System.Drawing.Point(69, 17)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 22)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "l"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Lamda
        '
        Me.TXT_Lamda.Location = New System.Drawing.Point(196, 18)
        Me.TXT_Lamda.Name = "TXT_Lamda"
        Me.TXT_Lamda.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Lamda.TabIndex = 47
        Me.TXT_Lamda.Text = "1.5"
        '
        'BTN_FHWA_GEC10
        '
        Me.BTN_FHWA_GEC10.Id = "b98121ff-630f-4f72-a1af-b7d44fae5bca"
        Me.BTN_FHWA_GEC10.Location = New System.Drawing.Point(270, 202)
        Me.BTN_FHWA_GEC10.Name = "BTN_FHWA_GEC10"
        Me.BTN_FHWA_GEC10.Size = New System.Drawing.Size(256, 46)
        Me.BTN_FHWA_GEC10.TabIndex = 74
        Me.BTN_FHWA_GEC10.Text = "Apply FHWA GEC10 (drilled piles)"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 299)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(569, 29)
        Me.Panel1.TabIndex = 59
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "8e6b03ec-b1a4-40fc-80e6-59e0be19c361"
        Me.BTNCancel.Location = New System.Drawing.Point(484, 4)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 23)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "06ed9289-75e2-4efa-a8fa-c97ee183b9f5"
        Me.BTNOk.Location = New System.Drawing.Point(401, 4)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 23)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'BTN_ApplyFHWA_GEC8
        '
        Me.BTN_ApplyFHWA_GEC8.Id = "e3b5e582-bf3b-4647-9d9c-faa270941a86"
        Me.BTN_ApplyFHWA_GEC8.Location = New System.Drawing.Point(14, 202)
        Me.BTN_ApplyFHWA_GEC8.Name = "BTN_ApplyFHWA_GEC8"
        Me.BTN_ApplyFHWA_GEC8.Size = New System.Drawing.Size(255, 46)
        Me.BTN_ApplyFHWA_GEC8.TabIndex = 75
        Me.BTN_ApplyFHWA_GEC8.Text = "Apply FHWA GEC 8 (CFA Piles), adapted from FHWA 1999"
        Me.BTN_ApplyFHWA_GEC8.WordWrap = True
        '
        'FRM_SPT_BearingAnalysisOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(569, 328)
        Me.Controls.Add(Me.BTN_ApplyFHWA_GEC8)
        Me.Controls.Add(Me.BTN_FHWA_GEC10)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GRB_DepthOptions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SPT_BearingAnalysisOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Bearing Capacity from SPT options"
        Me.GRB_DepthOptions.ResumeLayout(False)
        Me.GRB_DepthOptions.PerformLayout()
        Me.PAN_ROCK.ResumeLayout(False)
        Me.PAN_ROCK.PerformLayout()
        Me.PAN_IGM.ResumeLayout(False)
        Me.PAN_IGM.PerformLayout()
        Me.PAN_CLAYS.ResumeLayout(False)
        Me.PAN_CLAYS.PerformLayout()
        Me.PAN_SILTS.ResumeLayout(False)
        Me.PAN_SILTS.PerformLayout()
        Me.PAN_GRAVEL.ResumeLayout(False)
        Me.PAN_GRAVEL.PerformLayout()
        Me.PAN_SANDS.ResumeLayout(False)
        Me.PAN_SANDS.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GRB_DepthOptions As GroupBox
    Friend WithEvents LAB_L1 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents TXT_Fsands As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TXT_Lamda As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TXT_FROCKS As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TXT_FIGM As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TXT_FCLAYS As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TXT_FSILTS As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Label5 As Label
    Friend WithEvents TXT_FGRAVEL As TextBox
    Friend WithEvents PAN_SANDS As Panel
    Friend WithEvents LAB_S1 As Label
    Friend WithEvents TXT_Qmax_Sands As TextBox
    Friend WithEvents CHK_Qmax_Sands As CheckBox
    Friend WithEvents PAN_CLAYS As Panel
    Friend WithEvents LAB_S4 As Label
    Friend WithEvents TXT_Qmax_Clays As TextBox
    Friend WithEvents CHK_Qmax_Clays As CheckBox
    Friend WithEvents PAN_SILTS As Panel
    Friend WithEvents LAB_S3 As Label
    Friend WithEvents TXT_Qmax_Silts As TextBox
    Friend WithEvents CHK_Qmax_Silts As CheckBox
    Friend WithEvents PAN_GRAVEL As Panel
    Friend WithEvents LAB_S2 As Label
    Friend WithEvents TXT_Qmax_Gravel As TextBox
    Friend WithEvents CHK_Qmax_Gravel As CheckBox
    Friend WithEvents PAN_IGM As Panel
    Friend WithEvents LAB_S5 As Label
    Friend WithEvents TXT_Qmax_IGM As TextBox
    Friend WithEvents CHK_Qmax_IGM As CheckBox
    Friend WithEvents PAN_ROCK As Panel
    Friend WithEvents LAB_S6 As Label
    Friend WithEvents TXT_Qmax_Rock As TextBox
    Friend WithEvents CHK_Qmax_Rock As CheckBox
    Friend WithEvents BTN_FHWA_GEC10 As Elegant.Ui.Button
    Friend WithEvents BTN_ApplyFHWA_GEC8 As Elegant.Ui.Button
End Class
