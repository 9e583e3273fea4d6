' Declares the fields of a Windows Forms form for footing input: plain numeric state values, plus
' WithEvents references to its controls. The controls cover rebar spacing, cover and bar-size
' inputs, a reinforcement-strip grid, material pickers, side-wall dimensions and a grid of
' positioned items with plate options. Because the class is Partial, the compiler merges it with
' every other FRM_Footing declaration in the project into one type. WithEvents lets methods with
' Handles clauses on these fields receive control events, and assigning a new control to a field
' moves those handlers onto it.
Partial Friend Class FRM_Footing
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' nF1 is the only Public field, so code outside the form can set or read it directly, and it
    ''' holds 0 until something assigns it.
    ''' </summary>
    Public nF1 As Integer
    ''' <summary>
    ''' With one trailing As clause, Visual Basic gives all four names the Double type, and each
    ''' starts at 0.0.
    ''' </summary>
    Private MyXmin, MyXmax, MyZmin, MyZmax As Double
    Private xINIT, yINIT As Double
    Private pINIT As Double
    ''' <summary>
    ''' Both names share the trailing Integer type and start at 0.
    ''' </summary>
    Private nStages, nSectionCur As Integer
    Private iStage As Integer
    ''' <summary>
    ''' Stays Nothing until assigned, because it is an interface-typed field with no initializer.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' An ErrorProvider shows an error icon beside whichever control is passed to SetError, and
    ''' clears it when that message is set to an empty string.
    ''' </summary>
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' The controls declared here through the ComboBox below carry an XX or xx suffix in their
    ''' names, and the next two groups use a yy suffix.
    ''' </summary>
    Friend WithEvents TXT_Ctop_XX As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_C As System.Windows.Forms.Label
    Friend WithEvents LAB_DX1 As System.Windows.Forms.Label
    Friend WithEvents Panel_Rebars_BotXX As System.Windows.Forms.Panel
    Friend WithEvents TXT_RBOT_S_xx As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX4 As System.Windows.Forms.Label
    Friend WithEvents TXT_CBot_XX As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX3 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    ''' <summary>
    ''' A ComboBox's SelectedIndex is -1 while nothing is chosen, so readers of this box must handle
    ''' that case.
    ''' </summary>
    Friend WithEvents CBX_Rbot_xx As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TXT_RBOT_S_yy As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX8 As System.Windows.Forms.Label
    Friend WithEvents TXT_Cbot_YY As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX7 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents CBX_Rbot_yy As System.Windows.Forms.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TXT_RTOP_S_yy As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX6 As System.Windows.Forms.Label
    Friend WithEvents TXT_Ctop_yy As System.Windows.Forms.TextBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX5 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents CBX_Rtop_yy As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_UseSameBars As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Uses the Elegant.Ui button type rather than the standard Windows Forms Button, so its events
    ''' and properties follow that library.
    ''' </summary>
    Friend WithEvents BTN_RegenDefaultR As Elegant.Ui.Button
    Friend WithEvents BTN_RegenStripReinforcements As Elegant.Ui.Button
    Friend WithEvents CHK_PlaceFullReinforcementAtClose As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The two TabPage fields below are the pages this TabControl can hold, and only the selected
    ''' page's controls are visible.
    ''' </summary>
    Friend WithEvents TBC_REINF As System.Windows.Forms.TabControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' The columns declared from COL_R_x1 through COL_R_EDIT are typed for a DataGridView such as
    ''' this one.
    ''' </summary>
    Friend WithEvents DGV_R As System.Windows.Forms.DataGridView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents CHK_TreatAsSlab As System.Windows.Forms.CheckBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CBX_RebarMat As System.Windows.Forms.ComboBox
    Friend WithEvents COL_R_x1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_R_y1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_R_x2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_R_y2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_R_Width As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Cells in a DataGridViewCheckBoxColumn hold Boolean values unless ThreeState is set, in which
    ''' case they hold CheckState values.
    ''' </summary>
    Friend WithEvents COR_R_PileStrip As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_R_DESCRIBE_PREF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Rbot As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_RtopPlaced As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_RbotPlaced As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A button column raises no click event of its own, so clicks arrive through the owning grid's
    ''' CellContentClick event with the row and column index.
    ''' </summary>
    Friend WithEvents COL_R_EDIT As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents PAN_UserPileStripSize As System.Windows.Forms.Panel
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents TXT_PileStripSize As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L19 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents CBX_PileCapStripMode As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_STEEL As System.Windows.Forms.Panel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents CBX_STEEL_MATERIAL As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_CONC As System.Windows.Forms.Panel
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents CBX_MaterialType As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_MATCH_EMBED As Elegant.Ui.Button
    Friend WithEvents BTN_MATCH_PILE_LENGTHS As Elegant.Ui.Button
    Friend WithEvents BTN_REGEN_PLACED_R As Elegant.Ui.Button
    ''' <summary>
    ''' A CheckBox raises CheckedChanged whenever Checked flips, including flips made from code.
    ''' </summary>
    Friend WithEvents CHK_rigidPerimeter As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_SideWalls As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' GroupBox whose name pairs with the side-wall check box above, declared alongside the
    ''' thickness and height text boxes that follow.
    ''' </summary>
    Friend WithEvents GRB_SIDE_WALLS As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_SideWall_T As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents LAB_L22 As System.Windows.Forms.Label
    Friend WithEvents TXT_SideWall_H As System.Windows.Forms.TextBox
    Friend WithEvents Label50ss As System.Windows.Forms.Label
    Friend WithEvents LAB_L21 As System.Windows.Forms.Label
    ''' <summary>
    ''' These columns, through COL_PLATE_T, form a second column set, distinct from the COL_R_
    ''' columns.
    ''' </summary>
    Friend WithEvents COL_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_X As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Y As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_L As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_ROT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_EDIT As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents COL_Px As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Py As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Pz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Embed As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Despite its CHK prefix, this is a grid column, so its per-row Boolean values live in cells
    ''' rather than in one Checked property.
    ''' </summary>
    Friend WithEvents CHK_USE_PLATE As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_PLATE_B As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_PLATE_T As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    ''' <summary>
    ''' One of three Elegant.Ui buttons declared at the end of the field list.
    ''' </summary>
    Friend WithEvents BTN_MatchUnbraced As Elegant.Ui.Button
    Friend WithEvents BTN_ROUND_COORD As Elegant.Ui.Button

End Class
