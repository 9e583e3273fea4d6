''' <summary>
''' Edits a pier's deck connection on a working copy, piertemp, and copies it onto the caller's pier
''' only when OK is pressed. The constructor copies the pier, hides the tab headers so that the
''' radio buttons alone switch between the single-line tab and the left/right tab, fills the three
''' bearing combo boxes, and then loads the copy into the controls. Each checkbox change, field
''' validation, combo validation and bearing edit calls loadBearingConnectiontoModel. That call
''' writes only the controls of the active mode into piertemp. Cancel closes the form without
''' calling copyFromExisting.
''' </summary>
Friend Class Form_PierToDeckConnection

    ''' <summary>
    ''' The pier passed in by the caller; only Ok_Click writes into it, through copyFromExisting.
    ''' </summary>
    Private pierref As Pier
    ''' <summary>
    ''' Working copy that every handler reads and writes while the form is open.
    ''' </summary>
    Private piertemp As Pier

    Public Sub New(ByRef pier As Pier)
        InitializeComponent()
        pierref = pier
        piertemp = pier.copyMe


        ' A fixed item size one pixel high leaves the tab headers too small to click, so only
        ' RBTN_singleBearingLine_CheckedChanged changes tabs: tab 0 is the single line and tab 1
        ' is left and right.
        Me.TabControl1.ItemSize = New Size(0, 1)
        Me.TabControl1.SizeMode = TabSizeMode.Fixed
        ' Starts on the single-line tab; loadBearingConnectiontoForm checks the double-line radio
        ' button afterwards when the pier's deck is not continuous.
        Me.TabControl1.SelectTab(0)

        ' The combo boxes must hold their items before loadBearingConnectiontoForm sets
        ' SelectedIndex from bearid, because WinForms throws ArgumentOutOfRangeException for an
        ' index at or beyond the item count.
        FillBearingCombos()
        loadBearingConnectiontoForm(piertemp)
    End Sub

    Private Sub FillBearingCombos()
        ' All three boxes get the same names in the same order, so a SelectedIndex in any of them
        ' is the position in bearingcomponents.bearings, which is what bearid stores.
        For i = 0 To bearingcomponents.bearings.Count - 1
            CBX_bearings.Items.Add(bearingcomponents.bearings(i).name)
            CBX_bearingsLeft.Items.Add(bearingcomponents.bearings(i).name)
            CBX_bearingsright.Items.Add(bearingcomponents.bearings(i).name)
        Next
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok.Click
        ' The form closes on both buttons; this call is the only path from piertemp back to the
        ' caller's pier.
        pierref.copyFromExisting(piertemp)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wired to both radio buttons, so it runs twice per switch (once for the button being
    ''' unchecked); the If acts on whichever button is now checked. Only deckIscontineous changes
    ''' here, and the connection values of the new mode reach the model through later handlers.
    ''' </summary>
    Private Sub RBTN_singleBearingLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_singleBearingLine.CheckedChanged, RBTN_doubleBearingLine.CheckedChanged
        If RBTN_singleBearingLine.Checked Then
            TabControl1.SelectTab(0)
            piertemp.deckIscontineous = True
        ElseIf RBTN_doubleBearingLine.Checked Then
            TabControl1.SelectTab(1)
            piertemp.deckIscontineous = False
        End If

    End Sub

    ''' <summary>
    ''' The dialog may add, remove or reorder bearings. Because bearid is an index, a removal ahead
    ''' of the chosen bearing would shift its position, so the boxes are rebuilt and matched by
    ''' name.
    ''' </summary>
    Private Sub BTN_editBearings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_editBearings.Click
        Using f As New Form_BearingSections
            f.ShowDialog()
        End Using

        ' All three combo boxes are rebuilt; each keeps its bearing by name if it is still listed.
        Dim selName = CBX_bearings.SelectedItem
        Dim selLeft = CBX_bearingsLeft.SelectedItem
        Dim selRight = CBX_bearingsright.SelectedItem
        CBX_bearings.Items.Clear()
        CBX_bearingsLeft.Items.Clear()
        CBX_bearingsright.Items.Clear()
        FillBearingCombos()

        ' IndexOf gives -1 when the bearing is gone, which also covers an empty list.
        CBX_bearings.SelectedIndex = CBX_bearings.Items.IndexOf(selName)
        CBX_bearingsLeft.SelectedIndex = CBX_bearingsLeft.Items.IndexOf(selLeft)
        CBX_bearingsright.SelectedIndex = CBX_bearingsright.Items.IndexOf(selRight)
        ' Stores the recomputed indices. A bearing that no longer exists becomes bearid -1, but
        ' only for a non-monolithic connection in the active mode.
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Disabling the group keeps its values on screen, and loadBearingConnectiontoModel skips them
    ''' while the box is checked, so unchecking brings back the last stored values.
    ''' </summary>
    Private Sub CHB_monolithic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHB_monolithic.CheckedChanged
        If CHB_monolithic.Checked Then
            GB_bearings.Enabled = False
        Else
            GB_bearings.Enabled = True
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Same pattern for the left bearing line: the group is disabled and left unwritten while the
    ''' box is checked.
    ''' </summary>
    Private Sub CHB_monolithicLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHB_monolithicLeft.CheckedChanged
        If CHB_monolithicLeft.Checked Then
            GB_bearingsLeft.Enabled = False
        Else
            GB_bearingsLeft.Enabled = True
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Same pattern for the right bearing line, which is written by the second If block of
    ''' loadBearingConnectiontoModel.
    ''' </summary>
    Private Sub CHB_monolithicRight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHB_monolithicRight.CheckedChanged
        If CHB_monolithicRight.Checked Then
            GB_bearingsRight.Enabled = False
        Else
            GB_bearingsRight.Enabled = True
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Fills the bearing fields of both modes, monolithic or not, so they hold the stored values
    ''' if the mode is switched or a box is unchecked.
    ''' </summary>
    Public Sub loadBearingConnectiontoForm(ByRef pier As Pier)
        Sx.Text = pier.pierDeckConnection.Sx
        Sy.Text = pier.pierDeckConnection.Sy
        Nx.Text = pier.pierDeckConnection.nx
        Ny.Text = pier.pierDeckConnection.ny
        ' A bearid of -1 shows no selection; a value beyond the current list count throws.
        CBX_bearings.SelectedIndex = pier.pierDeckConnection.bearid

        TXT_Sxleft.Text = pier.pierDeckConnectionL.Sx
        TXT_Syleft.Text = pier.pierDeckConnectionL.Sy
        TXT_Nxleft.Text = pier.pierDeckConnectionL.nx
        TXT_Nyleft.Text = pier.pierDeckConnectionL.ny
        CBX_bearingsLeft.SelectedIndex = pier.pierDeckConnectionL.bearid

        TXT_Sxright.Text = pier.pierDeckConnectionR.Sx
        TXT_Syright.Text = pier.pierDeckConnectionR.Sy
        TXT_Nxright.Text = pier.pierDeckConnectionR.nx
        TXT_Nyright.Text = pier.pierDeckConnectionR.ny
        CBX_bearingsright.SelectedIndex = pier.pierDeckConnectionR.bearid

        ' Setting Checked raises CheckedChanged only when the value actually changes, so the tab
        ' switch and the write-back below happen only if the stored state differs from the
        ' controls.
        If pier.deckIscontineous Then
            RBTN_singleBearingLine.Checked = True
            ' Changing Checked raises CHB_monolithic_CheckedChanged, which writes the form
            ' back into piertemp, so the fields above are filled first.
            CHB_monolithic.Checked = pier.MonolithicConnection

        Else
            ' Checking the left box triggers a write of both the left and the right fields. Both
            ' sets were already filled above, so the right values written at that moment are the
            ' stored ones.
            RBTN_doubleBearingLine.Checked = True
            CHB_monolithicLeft.Checked = pier.MonolithicConnectionL
            CHB_monolithicRight.Checked = pier.MonolithicConnectionR
        End If
    End Sub

    ''' <summary>
    ''' If neither radio button is checked, nothing is written. A monolithic branch sets only the
    ''' flag and leaves that connection's Sx, Sy, nx, ny and bearid as they were.
    ''' </summary>
    Public Sub loadBearingConnectiontoModel(ByRef pier As Pier)
        If RBTN_singleBearingLine.Checked Then
            pier.deckIscontineous = True
            If CHB_monolithic.Checked Then
                pier.MonolithicConnection = True
            Else
                pier.MonolithicConnection = False
                pier.pierDeckConnection.Sx = Sx.Text
                pier.pierDeckConnection.Sy = Sy.Text
                pier.pierDeckConnection.nx = Nx.Text
                pier.pierDeckConnection.ny = Ny.Text
                ' Stores -1 when no bearing is selected.
                pier.pierDeckConnection.bearid = CBX_bearings.SelectedIndex

            End If
        ElseIf RBTN_doubleBearingLine.Checked Then
            pier.deckIscontineous = False
            If CHB_monolithicLeft.Checked Then
                pier.MonolithicConnectionL = True
            Else
                pier.MonolithicConnectionL = False
                pier.pierDeckConnectionL.Sx = TXT_Sxleft.Text
                pier.pierDeckConnectionL.Sy = TXT_Syleft.Text
                pier.pierDeckConnectionL.nx = TXT_Nxleft.Text
                pier.pierDeckConnectionL.ny = TXT_Nyleft.Text
                pier.pierDeckConnectionL.bearid = CBX_bearingsLeft.SelectedIndex

            End If

            If CHB_monolithicRight.Checked Then
                pier.MonolithicConnectionR = True
            Else
                pier.MonolithicConnectionR = False
                pier.pierDeckConnectionR.Sx = TXT_Sxright.Text
                pier.pierDeckConnectionR.Sy = TXT_Syright.Text
                pier.pierDeckConnectionR.nx = TXT_Nxright.Text
                pier.pierDeckConnectionR.ny = TXT_Nyright.Text
                pier.pierDeckConnectionR.bearid = CBX_bearingsright.SelectedIndex

            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs after focus leaves the box. CDbl is reached only when IsNumeric is true, so it does not
    ''' throw here. For example, "-3" passes IsNumeric, fails the greater-than-zero test and becomes
    ''' 2, while "abc" fails IsNumeric and also becomes 2. Either way a positive number is in the
    ''' box before the model is written.
    ''' </summary>
    Private Sub Nx_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Nx.Validated
        If IsNumeric(Nx.Text) Then
            If CDbl(Nx.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                Nx.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            Nx.Text = 2
        End If

        ' Writes the whole active mode, not just this field; if the double-line mode is active, Nx
        ' itself is not written.
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Same rule as Nx_Validated: zero, negative or non-numeric text is reset to 2 before the model
    ''' write.
    ''' </summary>
    Private Sub Ny_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ny.Validated
        If IsNumeric(Ny.Text) Then
            If CDbl(Ny.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                Ny.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            Ny.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' The left-line fields follow the same reset-to-2 rule and reach the model only while the
    ''' double-line mode is active and the left connection is not monolithic.
    ''' </summary>
    Private Sub Nxleft_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Nxleft.Validated
        If IsNumeric(TXT_Nxleft.Text) Then
            If CDbl(TXT_Nxleft.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Nxleft.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Nxleft.Text = 2
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub

    Private Sub Nyleft_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Nyleft.Validated
        If IsNumeric(TXT_Nyleft.Text) Then
            If CDbl(TXT_Nyleft.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Nyleft.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Nyleft.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' The right-line fields follow the same rule, written by the right-hand block of
    ''' loadBearingConnectiontoModel.
    ''' </summary>
    Private Sub Nxright_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Nxright.Validated
        If IsNumeric(TXT_Nxright.Text) Then
            If CDbl(TXT_Nxright.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Nxright.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Nxright.Text = 2
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub

    Private Sub Nyright_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Nyright.Validated
        If IsNumeric(TXT_Nyright.Text) Then
            If CDbl(TXT_Nyright.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Nyright.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Nyright.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' The spacing fields use the same positive check, with 2 as the replacement value.
    ''' </summary>
    Private Sub Sx_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Sx.Validated
        If IsNumeric(Sx.Text) Then
            If CDbl(Sx.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                Sx.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            Sx.Text = 2
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub


    Private Sub Sy_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Sy.Validated
        If IsNumeric(Sy.Text) Then
            If CDbl(Sy.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                Sy.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            Sy.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Left spacing fields; same check, written only when the left connection is not monolithic.
    ''' </summary>
    Private Sub Sxleft_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Sxleft.Validated
        If IsNumeric(TXT_Sxleft.Text) Then
            If CDbl(TXT_Sxleft.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Sxleft.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Sxleft.Text = 2
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub


    Private Sub Syleft_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Syleft.Validated
        If IsNumeric(TXT_Syleft.Text) Then
            If CDbl(TXT_Syleft.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Syleft.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Syleft.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub
    ''' <summary>
    ''' Right spacing fields; same check, written only when the right connection is not monolithic.
    ''' </summary>
    Private Sub Sxright_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Sxright.Validated
        If IsNumeric(TXT_Sxright.Text) Then
            If CDbl(TXT_Sxright.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Sxright.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Sxright.Text = 2
        End If

        loadBearingConnectiontoModel(piertemp)
    End Sub


    Private Sub Syright_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Syright.Validated
        If IsNumeric(TXT_Syright.Text) Then
            If CDbl(TXT_Syright.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                TXT_Syright.Text = 2
            End If

        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            TXT_Syright.Text = 2
        End If
        loadBearingConnectiontoModel(piertemp)
    End Sub

    ''' <summary>
    ''' Handles Validated, not SelectedIndexChanged, so the bearing choices reach the
    ''' model only when the combo box loses focus.
    ''' </summary>
    Private Sub CBX_bearing_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_bearings.Validated, CBX_bearingsLeft.Validated, CBX_bearingsright.Validated
        ' Writes every active-mode field, so a combo box that never gained focus still keeps its
        ' current index in the model.
        loadBearingConnectiontoModel(piertemp)
    End Sub
End Class
