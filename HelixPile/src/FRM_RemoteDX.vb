''' <summary>
''' Modal dialog that collects a user name, password, activation code and licensing method, then
''' writes them back into the DXremoteCheck passed in by reference. The constructor fills the
''' controls from that object, builds three parallel lists of saved entries, and loads the licensing
''' mode from DXmode.TXT. It then blocks in ShowDialog until OK or Exit hides the form. The lists
''' share their indices with the combo box items through indexselection, and the edit handlers copy
''' text into the current slot unless the Changing or changeingvalues flags mark a programmatic
''' update. After OK, the trimmed values, the remapped licensing mode and the rebuilt entry list go
''' back to the caller.
''' </summary>
Public Class FRM_RemoteDX
    ''' <summary>
    ''' Set only by OK; the constructor copies values back into dx only when this is True, so
    ''' closing the window any other way leaves dx's fields unchanged.
    ''' </summary>
    Public getVals As Boolean
    Public StoreB As Boolean
    Public showpassword As Boolean = False
    Public showActivationCode As Boolean = False

    ''' <summary>
    ''' Licensing choice in this form's numbering (0, 1 or 2); LicensingOptions turns it back into
    ''' the stored mode.
    ''' </summary>
    Public licensingOption As Integer = 0
    ''' <summary>
    ''' Set only by Exit, which lets a caller tell an explicit exit apart from OK or closing the
    ''' window.
    ''' </summary>
    Public ApplicationKill As Boolean = False
    Public NetWorkCheck As Boolean = False
    ''' <summary>
    ''' Usernames, Passwords and ActivCodes are parallel lists indexed like the combo box items;
    ''' index 0 is a blank placeholder added by get_Data and skipped by changelist.
    ''' </summary>
    Public Usernames As New List(Of String)
    Public Passwords As New List(Of String)
    Public ActivCodes As New List(Of String)
    ''' <summary>
    ''' Index of the entry the fields currently show; it is -1 until the first selection, and
    ''' updateusers ignores edits while it is -1.
    ''' </summary>
    Public indexselection As Integer = -1
    ''' <summary>
    ''' True while a selection change is loading fields, so the TextChanged handlers it triggers do
    ''' not write back into the lists.
    ''' </summary>
    Public Changing As Boolean = False
    ''' <summary>
    ''' Each inner list holds user name, password and activation code in that order.
    ''' </summary>
    Public ACtList As List(Of List(Of String))
    ''' <summary>
    ''' True during a delete, so updateusers does not store the text being reloaded.
    ''' </summary>
    Dim changeingvalues As Boolean = False
    Friend Sub New(ByRef dx As MOD_DeepEXcloud.DXremoteCheck, Optional retstring As String = "")
        ' This call is required by the designer.
        InitializeComponent()
        Dim retv As Boolean = True
        ' updatefrm must run before get_Data, which builds the lists from the ACtList and control
        ' text that updatefrm sets.
        updatefrm(dx)
        get_Data()
        'initialze the licénse mode
        initialiselicensemode()
        ' The licensing-method button appears only when Caps Lock is on at startup, or when the
        ' message below asks for the method.
        If My.Computer.Keyboard.CapsLock = retv Then
            Me.BTN_LicenseMethod_Select.Visible = True
        Else
            Me.BTN_LicenseMethod_Select.Visible = False
        End If
        If retstring = "Please select the correct format of your Licensing Method" Then
            Me.BTN_LicenseMethod_Select.Visible = True
        End If
        Me.LabelRetLog.Text = retstring
        ' Example: a stored mode of 3 or 0 becomes option 0, which LicensingOptions later writes
        ' back as 3.
        licensingOption = LicensingOptionsToNew(dx.LicenseMode)
        ' Blocks until OK or Exit hides the form; everything after this runs once the dialog ends.
        Me.ShowDialog()
        If getVals Then
            dx.UserName = Me.ComB_UserName.Text
            ' The string argument trims only space characters, not tabs or line breaks.
            dx.UserName = dx.UserName.TrimStart(" ")
            dx.UserName = dx.UserName.TrimEnd(" ")
            dx.Pass = TXT_Pass.Text
            dx.Pass = dx.Pass.TrimStart(" ")
            dx.Pass = dx.Pass.TrimEnd(" ")
            dx.actCode = TXT_ActCode.Text
            dx.actCode = dx.actCode.TrimStart(" ")
            dx.actCode = dx.actCode.TrimEnd(" ")
            dx.LicenseMode = LicensingOptions()
            StoreB = True
            changelist()
        End If
    End Sub
    Private Sub changelist()
        If ACtList Is Nothing Then
            ACtList = New List(Of List(Of String))
        End If
        ' Clear works in place, so when ACtList came from dx.EncrList it is the same list object
        ' and the caller's list receives the new entries.
        ACtList.Clear()
        ' Starts at 1 to skip the blank placeholder; if only the placeholder exists, the loop does
        ' not run and ACtList ends empty.
        For i = 1 To ActivCodes.Count - 1
            Dim temp As New List(Of String)
            temp.Add(Usernames(i))
            temp.Add(Passwords(i))
            temp.Add(ActivCodes(i))
            ACtList.Add(temp)
        Next
    End Sub
    Private Sub updatefrm(ByRef d As MOD_DeepEXcloud.DXremoteCheck)
        ' Empty values in d leave the control text as the designer set it.
        If d.UserName <> "" Then
            ComB_UserName.Text = d.UserName
        End If
        If d.Pass <> "" Then
            TXT_Pass.Text = d.Pass
        End If
        If d.actCode <> "" Then
            TXT_ActCode.Text = d.actCode
        End If
        If d.EncrList IsNot Nothing Then
            ACtList = d.EncrList
        End If

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Typed user names are picked up only on a combo box mouse click, so this call stores the
        ' last edit before the form hides.
        updateusers()
        getVals = True
        Me.Hide()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        getVals = False
        ApplicationKill = True
        Me.Hide()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles BTN_ICON_HIDEPASS.Click
        ' showpassword records whether the text is visible; each click flips the masking and
        ' copies the matching icon from BTN_HideText or BTN_ShowText.
        Select Case showpassword
            Case True
                TXT_Pass.PasswordChar = "*"
                BTN_ICON_HIDEPASS.BackgroundImage = BTN_HideText.BackgroundImage
                showpassword = False
            Case False
                TXT_Pass.PasswordChar = ""
                BTN_ICON_HIDEPASS.BackgroundImage = BTN_ShowText.BackgroundImage
                showpassword = True
        End Select
    End Sub

    ''' <summary>
    ''' Same toggle as the password button, applied to the activation code.
    ''' </summary>
    Private Sub BTN_ICON_HIDEACTIV_Click_1(sender As Object, e As EventArgs) Handles BTN_ICON_HIDEACTIV.Click
        Select Case showActivationCode
            Case True
                TXT_ActCode.PasswordChar = "*"
                BTN_ICON_HIDEACTIV.BackgroundImage = BTN_HideText.BackgroundImage
                showActivationCode = False
            Case False
                TXT_ActCode.PasswordChar = ""
                BTN_ICON_HIDEACTIV.BackgroundImage = BTN_ShowText.BackgroundImage
                showActivationCode = True
        End Select
    End Sub
    ''' <summary>
    ''' Maps the form option back to the stored mode: 0 becomes 3, and 1 and 2 stay the same; any
    ''' other value returns Nothing.
    ''' </summary>
    Private Function LicensingOptions()
        Select Case licensingOption
            Case 0
                Return 3
            Case 1
                Return 1
            Case 2
                Return 2
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Maps a stored mode to the form option: 0 and 3 both become 0, and 1 and 2 stay the same; any
    ''' other value returns Nothing, which becomes 0 when assigned to an Integer.
    ''' </summary>
    Private Function LicensingOptionsToNew(ByRef licensingOld As Integer)
        Select Case licensingOld
            Case 0
                Return 0
            Case 1
                Return 1
            Case 2
                Return 2
            Case 3
                Return 0
        End Select
        Return Nothing
    End Function
    Private Sub initialiselicensemode()
        'now we set licensing Mode
        Dim Folder = MOD_ScratchWriter.GetDeepEXDocumentsFolder & "\" & TemporaryFilesDirectory
        Dim fileName = Folder & "DXmode.TXT"
        Dim f = 99
        If My.Computer.FileSystem.FileExists(fileName) Then
            ' File number 99 is closed first in case it is still open, because FileOpen fails on a
            ' number that is already in use.
            FileClose(f)
            FileOpen(f, fileName, OpenMode.Input)
            ' The first line must hold an integer; any other text makes the conversion throw.
            Dim licmode As Integer = LineInput(f)
            ' This sets the shared DXremote object, not the dx passed to the constructor.
            DXremote.LicenseMode = licmode
            FileClose(f)
        End If
        ' Only mode 2 turns on the network check.
        If DXremote.LicenseMode = 2 Then
            PerformNetworkCheck = True
        Else
            PerformNetworkCheck = False
        End If
    End Sub

    Private Sub ButtonLicMethSelct(sender As Object, e As EventArgs) Handles BTN_LicenseMethod_Select.Click
        'now we set licensing Mode
        Dim Folder = MOD_ScratchWriter.GetDeepEXDocumentsFolder & "\" & TemporaryFilesDirectory
        Dim fileName = Folder & "DXmode.TXT"
        Dim f = 99
        If My.Computer.FileSystem.FileExists(fileName) Then
            FileClose(f)
            FileOpen(f, fileName, OpenMode.Input)
            Dim licmode As Integer = LineInput(f)
            DXremote.LicenseMode = licmode
            FileClose(f)
        End If
        ' The current mode is passed to FRM_LicenseSelection.GoToNew, and its result becomes the
        ' new mode.
        DXremote.LicenseMode = FRM_LicenseSelection.GoToNew(DXremote.LicenseMode)
        licensingOption = LicensingOptionsToNew(DXremote.LicenseMode)
        ' Output mode overwrites DXmode.TXT with the form option rather than the mode; for
        ' example, a chosen mode 3 is saved as 0, which initialiselicensemode reads back as mode
        ' 0.
        FileOpen(f, fileName, OpenMode.Output)
        PrintLine(f, licensingOption)
        FileClose(f)
        If DXremote.LicenseMode = 2 Then
            PerformNetworkCheck = True
        Else
            PerformNetworkCheck = False
        End If
    End Sub

    Private Sub ComB_UserName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComB_UserName.SelectedIndexChanged
        Changing = True
        ' Choosing the Add User item appends an empty slot to the combo box and all three lists,
        ' then selects it, which re-enters this handler for the new index.
        If Me.ComB_UserName.Text = "Add User" Then
            ComB_UserName.Items.Add("")
            Usernames.Add("")
            Passwords.Add("")
            ActivCodes.Add("")
            Me.ComB_UserName.SelectedIndex = ComB_UserName.Items.Count - 1
            Me.TXT_Pass.Text = ""
            Me.TXT_ActCode.Text = ""
            indexselection = Me.ComB_UserName.SelectedIndex
        ElseIf Me.indexselection <> ComB_UserName.SelectedIndex Then
            indexselection = Me.ComB_UserName.SelectedIndex
            ' Skips combo items that have no matching list entry.
            If ComB_UserName.SelectedIndex < Usernames.Count Then
                ComB_UserName.Text = Usernames(indexselection)
                TXT_Pass.Text = Passwords(indexselection)
                TXT_ActCode.Text = ActivCodes(indexselection)
            End If
        End If
        Changing = False
    End Sub

    Private Sub get_Data()
        'first time you press start
        Usernames.Add("")
        Passwords.Add("")
        ActivCodes.Add("")
        If ACtList IsNot Nothing AndAlso ACtList.Count > 0 Then
            For i = 0 To ACtList.Count - 1
                ComB_UserName.Items.Add(ACtList(i).Item(0))
                Usernames.Add(ACtList(i).Item(0))
                Passwords.Add(ACtList(i).Item(1))
                ActivCodes.Add(ACtList(i).Item(2))
            Next
        Else
            ' With no saved entries, the single slot takes whatever updatefrm put into the
            ' controls.
            ComB_UserName.Items.Add(ComB_UserName.Text)
            Usernames.Add(ComB_UserName.Text)
            Passwords.Add(TXT_Pass.Text)
            ActivCodes.Add(TXT_ActCode.Text)
        End If
        ' Setting index 1 fires SelectedIndexChanged, which sets indexselection and loads the
        ' first saved entry into the fields.
        Me.ComB_UserName.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Runs on MouseClick, not on text changes.
    ''' </summary>
    Private Sub TXT_UserName_TextChanged(sender As Object, e As EventArgs) Handles ComB_UserName.MouseClick
        updateusers()
    End Sub

    Private Sub TXT_ActCode_TextChanged(sender As Object, e As EventArgs) Handles TXT_ActCode.TextChanged
        updateusers()
    End Sub

    Private Sub TXT_Pass_TextChanged(sender As Object, e As EventArgs) Handles TXT_Pass.TextChanged
        updateusers()
    End Sub

    Private Sub updateusers()
        If Not changeingvalues Then
            ' Writes only when no programmatic change is running and the index points at an
            ' existing slot.
            If indexselection > -1 And Not Changing AndAlso indexselection < Usernames.Count Then
                ' Empty text never overwrites a stored value, and the Add User label is never
                ' stored as a name.
                If ComB_UserName.Text <> "" And ComB_UserName.Text <> "Add User" Then
                    ComB_UserName.Items(indexselection) = ComB_UserName.Text
                    Usernames(indexselection) = ComB_UserName.Text
                End If
                If TXT_Pass.Text <> "" Then
                    Passwords(indexselection) = TXT_Pass.Text
                End If
                If TXT_ActCode.Text <> "" Then
                    ActivCodes(indexselection) = TXT_ActCode.Text
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The toggling for this button is done by BTN_ICON_HIDEACTIV_Click_1, which handles the same
    ''' click.
    ''' </summary>
    Private Sub BTN_ICON_HIDEACTIV_Click(sender As Object, e As EventArgs) Handles BTN_ICON_HIDEACTIV.Click

    End Sub

    Private Sub BTN_ICON_HIDEPASS_Click(sender As Object, e As EventArgs) Handles BTN_ICON_HIDEPASS.Click

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Btn_DeleteUser.Click
        changeingvalues = True
        If ComB_UserName.Items.Count > 1 Then
            ' With only one real entry, it is cleared rather than removed, so slot 1 remains for
            ' selection.
            If ComB_UserName.Items.Count = 2 Then
                ComB_UserName.Items.Item(1) = ""
                Usernames(1) = ""
                Passwords(1) = ""
                ActivCodes(1) = ""
                indexselection = 1
                ComB_UserName.SelectedIndex = 1
                ComB_UserName.Text = ""
                TXT_Pass.Text = ""
                TXT_ActCode.Text = ""
            ElseIf indexselection = ComB_UserName.Items.Count - 1 Then
                ComB_UserName.Items.RemoveAt(indexselection)
                Passwords.RemoveAt(indexselection)
                Usernames.RemoveAt(indexselection)
                ActivCodes.RemoveAt(indexselection)
                indexselection -= 1
                ComB_UserName.Text = Usernames(indexselection)
                TXT_Pass.Text = Passwords(indexselection)
                TXT_ActCode.Text = ActivCodes(indexselection)
            ElseIf indexselection >= 1 Then
                ComB_UserName.Items.RemoveAt(indexselection)
                Passwords.RemoveAt(indexselection)
                Usernames.RemoveAt(indexselection)
                ActivCodes.RemoveAt(indexselection)
                ComB_UserName.Text = Usernames(indexselection)
                TXT_Pass.Text = Passwords(indexselection)
                TXT_ActCode.Text = ActivCodes(indexselection)
            End If
        End If
        changeingvalues = False
    End Sub
End Class
