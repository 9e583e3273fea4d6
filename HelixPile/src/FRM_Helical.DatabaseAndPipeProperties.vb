' Handles the helical section editor's events: the plate grid, the torque factor menu,
' manufacturer imports, database load and save, the shaft section type, and the external casing
' properties. Nearly every handler reads LST_Tiebacks.SelectedIndex and writes into the matching
' element of HTemp. The list entries and the HTemp array must therefore stay aligned index for
' index, and every path that grows or rebuilds HTemp also rebuilds or extends the list. Plate
' edits rebuild the plate array from the grid when the grid is validated, while the add and delete
' buttons change the array and then redraw the grid through UpdateDGV. Several casing text boxes
' pair a Validating handler, which rejects bad input and keeps focus, with a Validated handler
' that stores the value.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DeepEx
Imports DevExpress.XtraEditors
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.GLControl
Imports MitaRen
Imports DevExpress.XtraCharts.Native

Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    '##################################################################################################
    '#################         MULTIPLE RODS             ##############################################
    '##################################################################################################
    Private Sub DGR_MultiR_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGV_Plates.Validated
        ' The grid shows only the selected section's plates, so grid row ii maps directly to
        ' HTemp(nLST).MyPlates(ii).
        nLST = LST_Tiebacks.SelectedIndex

        Try
            Dim nPlates As Integer = DGV_Plates.Rows.Count
            HTemp(nLST).nHelix = nPlates
            TXT_Nhelix.Text = nPlates
            ' ReDim without Preserve discards the old plates, and each one is rebuilt from the
            ' grid below. With zero rows the upper bound is -1, which leaves an empty array.
            ReDim HTemp(nLST).MyPlates(nPlates - 1)
            Dim ii As Integer

            ' IndexOf returns -1 when a column object is not part of the grid. The matching
            ' property is then skipped and keeps the default of the freshly created plate, so
            ' lookup by column object does not depend on column order.
            Dim idx_Dh As Integer = DGV_Plates.Columns.IndexOf(COL_Dh)
            Dim idx_b As Integer = DGV_Plates.Columns.IndexOf(COL_B)
            Dim idx_bext As Integer = DGV_Plates.Columns.IndexOf(COL_Bext)
            Dim idx_s As Integer = DGV_Plates.Columns.IndexOf(COL_S)
            Dim idx_th As Integer = DGV_Plates.Columns.IndexOf(COL_TH)
            Dim idx_aEff As Integer = DGV_Plates.Columns.IndexOf(COL_AEFF)
            Dim idx_Qs As Integer = DGV_Plates.Columns.IndexOf(COL_Qs)

            For ii = 0 To nPlates - 1

                HTemp(nLST).MyPlates(ii) = New Helical_Plate

                ' Every plate takes the single shape chosen in the combo box. Math.Max turns "no
                ' selection" (-1) into shape 0.
                HTemp(nLST).MyPlates(ii).Shape = Math.Max(CBX_PlateShape.SelectedIndex, 0)

                ' Cell values are converted implicitly. A value that cannot convert leaves that
                ' property and the ones after it on this plate at their defaults.
                Try
                    ' The grid indexer takes the column index first and the row index second.
                    If idx_Dh >= 0 Then HTemp(nLST).MyPlates(ii).Dh = DGV_Plates(idx_Dh, ii).Value
                    If idx_b >= 0 Then HTemp(nLST).MyPlates(ii).B = DGV_Plates(idx_b, ii).Value
                    If idx_bext >= 0 Then HTemp(nLST).MyPlates(ii).Bext = DGV_Plates(idx_bext, ii).Value
                    If idx_s >= 0 Then HTemp(nLST).MyPlates(ii).S = DGV_Plates(idx_s, ii).Value
                    If idx_th >= 0 Then HTemp(nLST).MyPlates(ii).Th = DGV_Plates(idx_th, ii).Value
                    If idx_aEff >= 0 Then HTemp(nLST).MyPlates(ii).AhelixEffective = DGV_Plates(idx_aEff, ii).Value
                    If idx_Qs >= 0 Then HTemp(nLST).MyPlates(ii).Qs = DGV_Plates(idx_Qs, ii).Value
                Catch
                End Try
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Empty handler: adding a row in the grid changes nothing here, and the plate array is rebuilt
    ''' only when the grid is validated.
    ''' </summary>
    Private Sub DGR_MultiR_UserAddingROw(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGV_Plates.UserAddedRow
    End Sub

    Private Sub BTN_AddPlate_Click(sender As Object, e As EventArgs) Handles BTN_AddPlate.Click
        'Add another plate at end of lists
        nLST = LST_Tiebacks.SelectedIndex
        Try
            ' If MyPlates is empty, the upper bound is -1. The array is then grown to one element,
            ' which keeps the new default plate.
            Dim nMax As Integer = HTemp(nLST).MyPlates.GetUpperBound(0)
            ' nCurrent keeps the old last index so the new plate can copy from it. For example,
            ' with three plates nMax goes from 2 to 3 and MyPlates(3) receives MyPlates(2).
            Dim nCurrent As Integer = nMax
            nMax += 1
            ReDim Preserve HTemp(nLST).MyPlates(nMax)
            HTemp(nLST).MyPlates(nMax) = New Helical_Plate
            If nCurrent >= 0 Then HTemp(nLST).MyPlates(nMax) = HTemp(nLST).MyPlates(nCurrent)
            ' nHelix is kept equal to the array length, here the new upper bound plus one.
            HTemp(nLST).nHelix = nMax + 1

        Catch ex As Exception
        End Try
        ' The grid is redrawn from the section data even if the Try failed, so the display always
        ' reflects HTemp.
        UpdateDGV(HTemp(nLST))
    End Sub

    Private Sub BTN_DelPlate_Click(sender As Object, e As EventArgs) Handles BTN_DelPlate.Click
        'Remove plate
        Dim i As Integer
        Try
            ' The current grid row index is used as the plate index, relying on the one-to-one
            ' row-to-plate mapping. With no current row the exception lands in the Catch and
            ' nothing is removed.
            Dim iRow As Integer = DGV_Plates.CurrentRow.Index
            Dim nMax As Integer = HTemp(nLST).MyPlates.GetUpperBound(0)
            ' At least one plate is kept. When only one exists, the throw jumps to the Catch and
            ' the array is left unchanged.
            If nMax = 0 Then Throw New Exception

            ' Plates after the removed one shift down one slot. For example, with four plates
            ' (nMax 3), deleting row 1 copies 2 to 1 and 3 to 2, then trims the array to 0..2 and
            ' sets nHelix to 3.
            For i = iRow To nMax - 1
                HTemp(nLST).MyPlates(i) = HTemp(nLST).MyPlates(i + 1)
            Next
            ReDim Preserve HTemp(nLST).MyPlates(nMax - 1)
            HTemp(nLST).nHelix = nMax

        Catch ex As Exception
        End Try
        UpdateDGV(HTemp(nLST))
    End Sub

    Private Sub BTN_KT_EST_Click(sender As Object, e As EventArgs) Handles BTN_KT_EST.Click
        ' Adds up the offsets of the tab control, the group box and the clicked button, so the
        ' context menu opens just to the right of and slightly below the button in form
        ' coordinates.
        Dim xx As Integer = TabControl1.Location.X + GRB_Torque.Location.X + sender.location.x + sender.width + 2
        Dim yy As Integer = TabControl1.Location.Y + GRB_Torque.Location.Y + sender.location.y + 23
        Try
            CNTM_Kt.Show(Me, xx, yy)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves every kT preset menu item. Each item carries its factor in its Tag, which
    ''' is converted implicitly to Double.
    ''' </summary>
    Private Sub InchKt10ftToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        InchKt7ft23mToolStripMenuItem.Click, InchKt8ft26mToolStripMenuItem.Click, InchKt9ft30mToolStripMenuItem.Click,
InchKt10ftToolStripMenuItem.Click, SensitiveClayKt10ftToolStripMenuItem.Click, OCClayKt12ftToolStripMenuItem.Click, NCClayKt10ft33mToolStripMenuItem.Click, SandsKt12ft396mToolStripMenuItem.Click
        nLST = LST_Tiebacks.SelectedIndex
        Try

            'Retreive value from item clicked
            Dim iTorqueFactor As Double = sender.Tag

            ' Unit systems above 1 rescale the preset by UnitConvert(n-1).L divided by
            ' UnitConvert(0).L. For example, if the first were half the second, the factor would
            ' be halved.
            If MOD_3D_Project.GeneralInfo.UnitSystem > 1 Then
                'imperial units, recalculate
                iTorqueFactor *= 1 / (UnitConvert(0).L / UnitConvert(MOD_3D_Project.GeneralInfo.UnitSystem - 1).L)
            End If

            ' Rounding to three decimals before storing means the text box shows exactly the
            ' stored value.
            HTemp(nLST).kT = Math.Round(iTorqueFactor, 3)
            TXT_Kt.Text = HTemp(nLST).kT

        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTN_Magnum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    BTN_Magnum.Click
        ' Any runtime error in this handler is skipped, and execution continues at the next
        ' statement.
        On Error Resume Next

        Dim strPrompt As String = "Select yes to replace all sections with Magnum Piering helical anchors." & vbCrLf
        Dim strTitle As String = MyProgName & ": replace all sections with Magnum Piering?"
        ' Yes replaces every section and No imports through Import_Magnum. Cancel or closing the
        ' box exits before the list is touched.
        Dim nn As Integer = MsgBox(strPrompt, MsgBoxStyle.YesNoCancel, strTitle)

        Select Case nn
            Case vbYes
                SetOnlyMagnum(HTemp)
            Case vbNo
                'Import only one section from sections more similar
                Import_Magnum(HTemp, MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)
            Case Else
                Exit Sub
        End Select

        'UdpateLST_Section with new data
        DGV_PlatesIsUpdating = True
        ' The list is rebuilt from HTemp so that list positions match array indices after the
        ' import. DGV_PlatesIsUpdating stays raised until the first section is selected.
        LST_Tiebacks.Items.Clear()
        nn = HTemp.GetUpperBound(0)
        For ii As Integer = 0 To nn
            LST_Tiebacks.Items.Add(HTemp(ii).Name)
        Next
        LST_Tiebacks.SelectedIndex = 0
        DGV_PlatesIsUpdating = False

    End Sub
    Private Sub BTN_RamJack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
BTN_RamJack.Click
        ' Same flow as the Magnum button, using the RAMJACK replace and import routines.
        On Error Resume Next

        Dim strPrompt As String = "Select yes to replace all sections with RAMJACK helical anchors." & vbCrLf
        Dim strTitle As String = MyProgName & ": replace all sections with RAMJACK?"
        Dim nn As Integer = MsgBox(strPrompt, MsgBoxStyle.YesNoCancel, strTitle)

        Select Case nn
            Case vbYes
                SetOnlyRamjack(HTemp)
            Case vbNo
                'Import only one section from sections more similar
                ImportRamJack_HelicalAnchors(HTemp, MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)
            Case Else
                Exit Sub
        End Select

        'UpdateLST_Section with new data
        DGV_PlatesIsUpdating = True
        ' The list is rebuilt from HTemp so indices stay aligned, with the update flag raised
        ' while index 0 is selected.
        LST_Tiebacks.Items.Clear()
        nn = HTemp.GetUpperBound(0)
        For ii As Integer = 0 To nn
            LST_Tiebacks.Items.Add(HTemp(ii).Name)
        Next
        LST_Tiebacks.SelectedIndex = 0
        DGV_PlatesIsUpdating = False

    End Sub

    '###################################################################################################
    '################          DATABASE        #########################################################
    '###################################################################################################
    Private Sub BTN_DataBaseSave_Click(sender As Object, e As EventArgs) Handles BTN_DataBaseSave.Click
        Dim strPath As String = ModMain.ParentDirectory & "TXTdata\HelicalSections"
        Dim myFile As New SaveFileDialog
        Dim nn As Integer = LST_Tiebacks.SelectedIndex
        myFile.AddExtension = True
        myFile.DefaultExt = ".HELS"
        myFile.Title = "Save helical section to database"
        myFile.InitialDirectory = strPath
        myFile.RestoreDirectory = True
        ' The file name defaults to the section name, and AddExtension appends .HELS when the user
        ' omits an extension.
        myFile.FileName = HTemp(nn).Name

        If (myFile.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Try
                ' Saves only the selected section. Any failure is shown in full in a message box
                ' and the form keeps running.
                HTemp(nn).SaveXMLFile(myFile.FileName)
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": Error saving to database")
            End Try
        End If
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Shrinks HTemp to its first section only and rebuilds the list with that single name,
        ' keeping the two aligned.
        ReDim Preserve HTemp(0)
        LST_Tiebacks.Items.Clear()
        LST_Tiebacks.Items.Add(HTemp(0).Name)
        LST_Tiebacks.SelectedIndex = 0

    End Sub
    Private Sub BTN_DataBase_Click(sender As Object, e As EventArgs) Handles BTN_DataBase.Click
        Dim strPath As String = ModMain.ParentDirectory & "TXTdata\HelicalSections"
        Dim myFile As New OpenFileDialog
        Dim nn As Integer = LST_Tiebacks.SelectedIndex
        myFile.AddExtension = True
        myFile.DefaultExt = ".HELS"
        myFile.Title = "Open helical section from database"
        myFile.InitialDirectory = strPath
        myFile.RestoreDirectory = True

        If (myFile.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Dim Helical_AnchorDB As New Helical_Anchor

            ' OpenFromXML reports success as a Boolean. On False nothing in HTemp or the list
            ' changes.
            If Helical_AnchorDB.OpenFromXML(myFile.FileName) Then
                Dim strPrompt As String = "Would you like to add this as a new helical section?"

                ' Outside single helix mode the user chooses between appending and overwriting. In
                ' single helix mode the selected section is always overwritten.
                If Not IsInSingleHelixMode Then
                    If MsgBox(strPrompt, MsgBoxStyle.YesNo, MyProgName & ": Add as new section?") = vbYes Then
                        'CREATE NEW TIEBACK
                        nn = HTemp.GetUpperBound(0) + 1
                        ReDim Preserve HTemp(nn)
                        HTemp(nn) = New Helical_Anchor
                        LST_Tiebacks.Items.Add(Helical_AnchorDB.Name)
                    Else
                        LST_Tiebacks.Items(nn) = Helical_AnchorDB.Name
                    End If
                Else
                    'Force to modify actual section
                    LST_Tiebacks.Items(nn) = Helical_AnchorDB.Name
                End If

                'Copy DB file to struct
                Helical_AnchorDB.Copy(Helical_AnchorDB, HTemp(nn))
                ' After Copy fills HTemp(nn), selecting that index and calling UpdateHelicalForm
                ' show the loaded data.
                LST_Tiebacks.SelectedIndex = nn
                UpdateHelicalForm(HTemp(nn), 0)

            End If
        End If
    End Sub

    '###################################################################################################
    '################          SECTIONS - PROPERTIES          #########################################################
    '###################################################################################################

    Private Sub CBX_SectionType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles CBX_SectionType.SelectedIndexChanged

        Dim bCircularShaft As Boolean = True
        Dim bPanPerimeter As Boolean = True
        Dim label17Text As String
        Dim label20text As String

        ' Index 0 is a circular pipe and indices 1 and 2 are closed sections that only change the
        ' labels. Only index 1 hides the thickness controls. Any other index leaves both label
        ' strings unset.
        Select Case CBX_SectionType.SelectedIndex
            Case 0
                'Circular pipe
                label17Text = "Diameter"
                label20text = "Area pipe Apipe"
            Case 1
                'Closed section
                bCircularShaft = False
                label17Text = "Size"
                label20text = "Section area As"
            Case 2
                'Closed section
                label17Text = "Size"
                label20text = "Section area As"
        End Select

        Label2.Visible = bCircularShaft
        TXT_Tp.Visible = bCircularShaft
        LAB_D2.Visible = bCircularShaft
        PAN_PERIMETER.Visible = bPanPerimeter
        Label17.Text = label17Text
        Label20.Text = label20text

    End Sub
    ''' <summary>
    ''' SelectionChangeCommitted fires only when the user picks an item, not when code sets
    ''' SelectedIndex. Loading a section therefore does not raise this prompt.
    ''' </summary>
    Private Sub CBX_SectionType_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        CBX_SectionType.SelectionChangeCommitted

        Dim nLst = LST_Tiebacks.SelectedIndex

        ' The new type is stored before asking, so it is kept even if the user declines the
        ' recalculation.
        HTemp(nLst).SectionType = CBX_SectionType.SelectedIndex


        Dim nn As Integer = MsgBox("Shaft shape changed. Would you like to recalculate other properties?", MsgBoxStyle.YesNo,
                                   "Option: Evaluate property?")

        If nn = vbYes Then
            RecalcAndUpdateBasicProperties(HTemp(nLst), False)
            ' The accuracy warning appears only after a recalculation.
            nn = MsgBox("Please confirm accuracy of properties with manufacturer data.", 0, MyProgName & ": Warning")
        Else
            'leave property
        End If

    End Sub

    Private Sub BTN_Save_ALL_ToDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        BTN_Save_ALL_ToDatabase.Click

        Dim strPath As String = ModMain.ParentDirectory & "TXTdata\HelicalSections"
        Dim myFolder As New FolderBrowserDialog
        Dim nn As Integer
        Dim m As Integer
        Dim strFile As String

        myFolder.Description = "Save all helical sections to database"
        myFolder.SelectedPath = strPath

        If (myFolder.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Try
                Dim strPathOut As String = myFolder.SelectedPath & "\"

                'Do loop for sections
                nn = HTemp.GetUpperBound(0)
                For m = 0 To nn
                    ' Each section is written to the chosen folder under its own name. Because the
                    ' Try wraps the whole loop, the first failure stops the remaining saves and
                    ' the message names section m.
                    strFile = myFolder.SelectedPath & "\" & HTemp(m).Name
                    HTemp(m).SaveXMLFile(strFile)
                Next

            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": Error saving file " & HTemp(m).Name & " to database")
            End Try
        End If

    End Sub
    Private Sub CHK_HasMechanicalConnection_CheckedChanged(ByVal sender As System.Object,
ByVal e As System.EventArgs) Handles CHK_HasMechanicalConnection.CheckedChanged
        ' CheckedChanged also fires when code sets Checked while loading a section, so the panel
        ' follows the loaded data.
        PAN_MECHANICAL_QU.Visible = CHK_HasMechanicalConnection.Checked
    End Sub

    Private Sub CHK_HasMechanicalConnection_Clicked(ByVal sender As System.Object,
ByVal e As System.EventArgs) Handles CHK_HasMechanicalConnection.Click
        Dim nn As Integer = LST_Tiebacks.SelectedIndex
        ' Click fires only on user interaction, so only user changes are written back to the
        ' section.
        HTemp(nn).HasMechanicalConnection = CHK_HasMechanicalConnection.Checked
    End Sub


    ''' <summary>
    ''' Opens the dialog in the manufacturer's subfolder. Unlike the general database button, it
    ''' always asks whether to append, and choosing No overwrites the selected section.
    ''' </summary>
    Private Sub OpenStandardManufacturer(ByRef MyManName As String)
        Dim strPath As String = ModMain.ParentDirectory & "TXTdata\HelicalSections\" & MyManName
        Dim myFile As New OpenFileDialog
        Dim nn As Integer = LST_Tiebacks.SelectedIndex
        myFile.AddExtension = True
        myFile.DefaultExt = ".HELS"
        myFile.Title = "Open helical section from database"
        myFile.InitialDirectory = strPath
        myFile.RestoreDirectory = True

        If (myFile.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Dim Helical_AnchorDB As New Helical_Anchor

            If Helical_AnchorDB.OpenFromXML(myFile.FileName) Then
                If MsgBox("Would you like to add this as a new helical section?", MsgBoxStyle.YesNo,
                          MyProgName & ": Add as new section?") = vbYes Then
                    'CREATE NEW TIEBACK
                    nn = HTemp.GetUpperBound(0) + 1
                    ReDim Preserve HTemp(nn)
                    HTemp(nn) = New Helical_Anchor
                    ' The placeholder list text is replaced by the section name once Copy has
                    ' filled HTemp(nn).
                    LST_Tiebacks.Items.Add("new helical")
                End If

                'Copy DB file to struct
                Helical_AnchorDB.Copy(Helical_AnchorDB, HTemp(nn))

                'Copy name linst
                LST_Tiebacks.Items(nn) = HTemp(nn).Name

                'Update form
                LST_Tiebacks.SelectedIndex = nn
                ' Selecting the section and calling UpdateHelicalForm show the imported data.
                UpdateHelicalForm(HTemp(nn), 0)
            End If
        End If
    End Sub

    Private Sub BTN_CHANCE_Click(sender As Object, e As EventArgs) Handles BTN_Chance.Click
        'Opens list of chance sections
        Dim myManName As String = "Chance"
        ' Passes the "Chance" subfolder name to the shared manufacturer loader.
        OpenStandardManufacturer(myManName)
    End Sub
    Private Sub CHK_HasExternalPipe_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_HasExternalPipe.CheckedChanged
        ' Enabling follows Checked for both user and code changes, so a loaded section shows the
        ' right state.
        Me.GRB_Casing.Enabled = CHK_HasExternalPipe.Checked
    End Sub


    Private Sub CHK_HasExternalPipe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_HasExternalPipe.Click
        Dim nn As Integer = LST_Tiebacks.SelectedIndex
        HTemp(nn).HasExternalPipe = CHK_HasExternalPipe.Checked
        ' Toggling the external pipe also clears HasExternalRC, whichever way the box is switched.
        HTemp(nn).HasExternalRC = False
    End Sub
    Private Sub BTN_McClean_Click(sender As Object, e As EventArgs)
        Dim myManName As String = "Maclean"
        ' Uses the "Maclean" subfolder with the shared manufacturer loader.
        OpenStandardManufacturer(myManName)
    End Sub

    '#####################################################################
    '#################EXTERNAL PIPE VALIDATE & VALIDATED  #################
    '#####################################################################
    Private Sub TXT_PIPE_Dp_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles TXT_PIPE_D.Validating
        ' ValidatePositiveNumber throws on invalid input. The Catch puts the message in
        ' ErrorProvider1, and e.Cancel keeps focus in the box so Validated does not run.
        Try
            'Take Focus and validate
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_PIPE_Dp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_D.Validated

        'Generic Validated sub  for external pipe
        Dim nLST As Integer
        Dim strName As String
        Dim dPipe As Double
        Dim shaftAreaCurrent As Double

        ' Clearing the error here removes any message left by an earlier failed validation.
        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.text   'Not used
        nLST = LST_Tiebacks.SelectedIndex
        'Retreive current value in steel struct
        dPipe = HTemp(nLST).ExternalPipe.Dp
        'Store new value in struct
        HTemp(nLST).ExternalPipe.Dp = sender.Text

        'Reduce thickness if higher than current
        Dim currentThickness = HTemp(nLST).ExternalPipe.Dp / 2
        ' Caps the thickness at half the new diameter. For example, Dp 4 with Tp 2.5 stores Tp 2,
        ' while Tp 1.5 is kept.
        currentThickness = Math.Min(currentThickness, HTemp(nLST).ExternalPipe.Tp)
        HTemp(nLST).ExternalPipe.Tp = currentThickness

        'If dpipe properties were copied evaluate other properties
        If dPipe = HTemp(nLST).ExternalPipe.Dp Then Exit Sub
        'Option non quick property evaluation
        Dim nn As Integer = MsgBox("External casing diameter changed. Would you like to recalculate the properties?",
                        MsgBoxStyle.YesNo, "Option: Evaluate property?")
        ' An unchanged diameter returns after the clamp without prompting, and answering No keeps
        ' the typed value without recalculating.
        If nn = vbNo Then Exit Sub
        ' Recalculation runs only after the diameter really changed and the user agreed.
        RecalcAndUpdateExternalCasingProperties(HTemp(nLST))

    End Sub

    Private Sub TXT_PIPE_tp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_Tp.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim tpipe As Double
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.text           'Temporary use to avoid errors
        nLST = LST_Tiebacks.SelectedIndex

        ' The previous thickness is kept so that re-entering the same value does not raise the
        ' recalculation prompt.
        tpipe = HTemp(nLST).ExternalPipe.Tp
        'Store new value in struct
        HTemp(nLST).ExternalPipe.Tp = sender.Text

        'If steel properties were copied evaluate other properties
        If tpipe = HTemp(nLST).ExternalPipe.Tp Then Exit Sub
        'Option non quick property evaluation
        Dim nn As Integer = MsgBox(
"External casign thickness changed. Would you like to recalculate the shaft area and other properties?",
MsgBoxStyle.YesNo, "Option: Evaluate property?")
        ' No keeps the new thickness but skips the recalculation.
        If nn = vbNo Then Exit Sub 'Abort
        RecalcAndUpdateExternalCasingProperties(HTemp(nLST))


    End Sub

    Private Sub TXT_PIPE_tp_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles TXT_PIPE_Tp.Validating
        Try
            Dim nLst As Integer = LST_Tiebacks.SelectedIndex
            'Take Focus and validate
            ValidateNumber(sender, 0.0001, 0.5 * HTemp(nLst).ExternalPipe.Dp, MOD_3D_Project.Project3D.GeneralInfo.UnitD)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_PIPE_Ap_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_Ap.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim APipe As Double
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.Text           'Temporary use to avoid errors
        nLST = LST_Tiebacks.SelectedIndex

        Dim pp = HTemp(nLST).ExternalPipe
        'Store new value in struct
        HTemp(nLST).ExternalPipe.A = sender.Text

        'no update: no method for calculation available

    End Sub
    Private Sub TXT_PIPE_Ap_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles TXT_PIPE_Ap.Validating
        Try
            Dim nLst As Integer = LST_Tiebacks.SelectedIndex
            'Take Focus and validate
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    '############## MOMENT OF INERTIA ###################################
    Private Sub TXT_PIPE_Ixx_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_Ixx.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error

        nLST = LST_Tiebacks.SelectedIndex
        ' The moment of inertia is stored directly, after its Validating handler has accepted a
        ' positive number.
        HTemp(nLST).ExternalPipe.I = sender.Text

    End Sub
    Private Sub TXT_PIPE_Ixx_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles TXT_PIPE_Ixx.Validating
        Try
            Dim nLst As Integer = LST_Tiebacks.SelectedIndex
            ' Only positivity is checked here. The value is stored by the Validated handler.
            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    '############## MODULUS Sxx ###################################
    Private Sub TXT_PIPE_Sxx_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TXT_PIPE_Sxx.Validated
        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error
        strName = sender.text           'Used only here to avoid error
        nLST = LST_Tiebacks.SelectedIndex
        ' The typed text is converted implicitly to the Sxx value. No other property is
        ' recalculated.
        HTemp(nLST).ExternalPipe.Sxx = sender.Text
    End Sub

    '############## MODULUS Zsxx ###################################
    Private Sub TXT_PIPE_Zxx_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_Zxx.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim shaftAreaCurrent As Double
        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.text           'Used only here to avoid error

        nLST = LST_Tiebacks.SelectedIndex
        ' Stores Zxx directly from the text, with nothing recalculated.
        HTemp(nLST).ExternalPipe.Zxx = sender.Text
    End Sub

    '############## TORSIONAL CONSTANT and ECCENTRICITY ###################################
    Private Sub TXT_PIPE_J_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_J.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.Text           'Used only here to avoid error

        nLST = LST_Tiebacks.SelectedIndex
        Dim pp = HTemp(nLST).ExternalPipe
        ' Stores J directly from the text, with nothing recalculated.
        HTemp(nLST).ExternalPipe.J = sender.Text
    End Sub
    Private Sub TXT_PIPE_r_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PIPE_rx.Validated

        Dim strName As String
        Dim nLST As Integer
        Dim nSect As Integer
        Dim shaftAreaCurrent As Double

        ErrorProvider1.SetError(sender, "") 'Reset error

        strName = sender.text           'Used only here to avoid error

        nLST = LST_Tiebacks.SelectedIndex

        ' Stores r directly from the text, with no other casing property recalculated.
        HTemp(nLST).ExternalPipe.r = sender.Text

    End Sub

End Class
