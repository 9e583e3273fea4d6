''' <summary>
''' Seat-type abutment of the bridge model: position, direction and the abutment-to-deck
''' connection (bearing layout and gaps). Edits the abutment passed in on OK; the caller shows it.
''' </summary>
Public Class Form_AbutmentEdit
    ''' <summary>
    ''' Ok_Click writes every edit through this field and Cancel writes nothing, so the passed
    ''' abutment changes only when OK succeeds.
    ''' </summary>
    Private AbutmentRef As SeatTypeAbutment

    Friend Sub New(ByRef abutment As SeatTypeAbutment)
        InitializeComponent()
        AbutmentRef = abutment
        TXT_X.Text = abutment.position.x
        TXT_Y.Text = abutment.position.y
        TXT_Z.Text = abutment.position.z
        ' A negative dir shows as item 1, and zero or positive as item 0; Ok_Click maps item 1
        ' back to -1 and anything else to 1, so a stored dir of 0 comes back as 1.
        CBX_Dir.SelectedIndex = If(abutment.dir < 0, 1, 0)
        CHK_Draw.Checked = abutment.BooleanDraw
        With abutment.AbutmentToDeckConnection
            TXT_nx.Text = .nx : TXT_ny.Text = .ny
            TXT_Sx.Text = .Sx : TXT_Sy.Text = .Sy
            CHK_GapX.Checked = .hasGapX : TXT_GapX.Text = .gapdx
            CHK_GapY.Checked = .hasgapy : TXT_GapY.Text = .gapdy
        End With
        ' If reading the bearing list fails, the list stays partly or wholly empty and the range
        ' check below then leaves no bearing selected.
        Try
            For i As Integer = 0 To BearingComponents.bearings.Count - 1
                CBX_Bearing.Items.Add(BearingComponents.bearings(i).name)
            Next
        Catch ex As Exception
        End Try
        ' The bearing is picked by its index in BearingComponents.bearings; an out-of-range id,
        ' such as 5 with three bearings, leaves the box unselected.
        If abutment.AbutmentToDeckConnection.bearid >= 0 And abutment.AbutmentToDeckConnection.bearid < CBX_Bearing.Items.Count Then CBX_Bearing.SelectedIndex = abutment.AbutmentToDeckConnection.bearid
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        Dim x, y, z, Sx, Sy, gx, gy As Double
        Dim nx, ny As Integer
        ' And, unlike AndAlso, runs every TryParse; a single failure rejects the whole form before
        ' anything is written.
        If Not (Double.TryParse(TXT_X.Text, x) And Double.TryParse(TXT_Y.Text, y) And Double.TryParse(TXT_Z.Text, z) And
                Double.TryParse(TXT_Sx.Text, Sx) And Double.TryParse(TXT_Sy.Text, Sy) And Double.TryParse(TXT_GapX.Text, gx) And
                Double.TryParse(TXT_GapY.Text, gy) And Integer.TryParse(TXT_nx.Text, nx) And Integer.TryParse(TXT_ny.Text, ny)) Then
            MsgBox("All values must be numbers.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        ' This check also runs before any write, so a refused count leaves the abutment as it was.
        If nx < 1 Or ny < 1 Then MsgBox("At least one bearing in each direction.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        AbutmentRef.position.x = x : AbutmentRef.position.y = y : AbutmentRef.position.z = z
        AbutmentRef.dir = If(CBX_Dir.SelectedIndex = 1, -1, 1)
        AbutmentRef.BooleanDraw = CHK_Draw.Checked
        With AbutmentRef.AbutmentToDeckConnection
            .nx = nx : .ny = ny : .Sx = Sx : .Sy = Sy
            .hasGapX = CHK_GapX.Checked : .gapdx = gx
            .hasgapy = CHK_GapY.Checked : .gapdy = gy
            ' Keeps the connection's direction equal to the abutment's.
            .dir = AbutmentRef.dir
            ' With no bearing selected, the previous bearid stays.
            If CBX_Bearing.SelectedIndex >= 0 Then .bearid = CBX_Bearing.SelectedIndex
        End With
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub
End Class
