''' <summary>
''' Program preferences (MOD_Settings): defaults for new projects, language, autosave and view
''' options. Shows itself from the constructor. OK applies the values to the running program and
''' writes the settings file; UpdateUnitsB is passed on when the file is read back.
''' </summary>
Public Class FRM_Settings
    Public GetVals As Boolean
    Private UpdateUnits As Boolean
    Private Langs As New List(Of MOD_Localization.Lang.Language)

    Public Sub New(ByVal UpdateUnitsB As Boolean)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        UpdateUnits = UpdateUnitsB
        TXT_Company.Text = DefaultCompany
        TXT_Engineer.Text = DefaultEngineer
        TXT_Logo.Text = FRM_Reports.defaultLogoFile
        For Each L In MOD_Localization.Lang.GetLangaugesOrderedById()
            Langs.Add(L)
            CBX_Language.Items.Add(L.name)
            If L.id = LangNumber Then CBX_Language.SelectedIndex = CBX_Language.Items.Count - 1
        Next
        CHK_AutoSave.Checked = AutoSave
        NUM_AutoSaveTime.Value = Math.Max(NUM_AutoSaveTime.Minimum, Math.Min(NUM_AutoSaveTime.Maximum, AutoSaveTime))
        CHK_ShowAxes.Checked = ShowAxes
        CHK_ShowBoringOnSide.Checked = ShowBoringOnSide
        CHK_ResetDefault.Checked = False
        Me.ShowDialog()
    End Sub

    Private Sub BTN_Logo_Click(sender As Object, e As EventArgs) Handles BTN_Logo.Click
        Using D As New OpenFileDialog
            D.Filter = "Images|*.jpg;*.jpeg;*.png;*.bmp;*.gif|All files|*.*"
            If D.ShowDialog() = DialogResult.OK Then TXT_Logo.Text = D.FileName
        End Using
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        DefaultCompany = TXT_Company.Text
        DefaultEngineer = TXT_Engineer.Text
        FRM_Reports.defaultLogoFile = TXT_Logo.Text
        If CBX_Language.SelectedIndex >= 0 Then
            Dim L As MOD_Localization.Lang.Language = Langs(CBX_Language.SelectedIndex)
            LangNumber = L.id
            CurrentLanguage = L
        End If
        AutoSave = CHK_AutoSave.Checked
        AutoSaveTime = CInt(NUM_AutoSaveTime.Value)
        ShowAxes = CHK_ShowAxes.Checked
        ShowBoringOnSide = CHK_ShowBoringOnSide.Checked
        ' The caller saves the current project as the default template when this is set.
        ResetDefault = CHK_ResetDefault.Checked
        Try
            MOD_Settings.WriteSettingsToFile()
            If UpdateUnits Then MOD_Settings.ReadSettingsFromFile(True)
        Catch ex As Exception
            MsgBox("Settings could not be saved: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
