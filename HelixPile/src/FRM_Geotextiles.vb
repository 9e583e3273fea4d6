' Edits the project's geotextile list on a working copy. The second constructor copies
' Project3D.GeoTextiles into MySS1, shows the form modally, and writes MySS1 back over the project
' list only when OK sets GetValues. Picking a list entry fills the text boxes from the MySS1 item
' at the same index. Each box's Validating handler checks the text, and its Validated handler
' stores the value into the selected item. New, Delete and Import change MySS1, MyInit and the
' list items together, so position i means the same geotextile in all three.
Imports System.ComponentModel
Imports System.Xml
Imports MOD_Geogrids
Public Class FRM_Geotextiles

    ''' <summary>
    ''' Starts False and is set True only by OK, after confirmation when results exist. The
    ''' constructor reads it after ShowDialog returns to decide whether to write MySS1 back.
    ''' </summary>
    Public GetValues As Boolean = False
    ''' <summary>
    ''' Working copy of the geotextiles. Index i matches list box item i and MyInit(i).
    ''' </summary>
    Dim MySS1 As New List(Of Geotextile)
    ''' <summary>
    ''' Index into Project3D.DesignSections. It selects the unit labels and the section whose
    ''' calculated flags OK clears.
    ''' </summary>
    Dim nSectionCur As Integer
    ''' <summary>
    ''' Holds the project index for each entry loaded at start, and -1 for entries added by New or
    ''' Import. Entries are removed in step with MySS1.
    ''' </summary>
    Dim MyInit As New List(Of Integer)

    ''' <summary>
    ''' Builds and localizes the form without loading geotextiles or showing it, then passes the
    ''' form, xDoc and node to AddControlFormToXml.
    ''' </summary>
    Sub New(ByRef xDoc As XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        InitFormLocale()

        AddControlFormToXml(Me, xDoc, node)

    End Sub


    ''' <summary>
    ''' Runs the whole dialog inside the constructor. It blocks at ShowDialog, saves if confirmed,
    ''' then disposes the form, so the caller sees results only through Project3D.GeoTextiles.
    ''' nGSindex is the entry to preselect.
    ''' </summary>
    Sub New(ByRef MyN As Integer, ByRef NsectionCur1 As Integer, ByVal nGSindex As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        nSectionCur = NsectionCur1
        With Project3D
            ' With no geotextiles, the tabs, the delete button and the list are disabled, so only
            ' New and Import can add the first entry.
            If Project3D.GeoTextiles.Count = 0 Then

                Enable_form(False)

            Else

                Enable_form(True)

                ' Each project item's Copy is called with a fresh Geotextile as its argument, and
                ' MyInit records i. GetSteelStripValues makes the reverse call when saving, so
                ' edits stay in MySS1 until OK.
                For i = 0 To Project3D.GeoTextiles.Count - 1
                    MySS1.Add(New Geotextile(False))
                    MyInit.Add(i)
                    Project3D.GeoTextiles(i).Copy(MySS1(i))
                Next

            End If

            ' Unit labels come from the current design section's information.
            UpdateMyUnits(.DesignSections(nSectionCur).MyInfo)

            If MySS1.Count <> 0 Then
                UpdateSSlist(MySS1)
            End If

            ' An out-of-range nGSindex, such as 5 with three entries or any index with an empty
            ' list, makes SelectedIndex throw. The catch ignores it and leaves no selection. A
            ' valid index raises SelectedIndexChanged, which fills the boxes.
            Try
                LST_Geosynthetics.SelectedIndex = nGSindex
            Catch ex As Exception

            End Try

            ' OK and Cancel only hide the form, which ends the modal loop and returns here.
            Me.ShowDialog()

            If GetValues = True Then GetSteelStripValues()

            Me.Dispose()
        End With
    End Sub

    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub

    Private Sub Enable_form(ByRef Enable As Boolean)

        TabControl1.Enabled = Enable
        RBTN_Delete1.Enabled = Enable
        LST_Geosynthetics.Enabled = Enable
    End Sub

    ''' <summary>
    ''' Length labels show UnitL. Force-per-length labels join UnitF and UnitL, so "kN" and "m" give
    ''' "kN/m". The unit-weight label ignores MyI: UnitSystem 1 gives lbs/ft2 and any other value
    ''' gives kg/m2.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)

        Dim Un_length As String
        Dim Un_force As String

        With MyI
            Un_length = .UnitL
            Un_force = .UnitF & "/" & .UnitL
        End With
        LAB_LL.Text = Un_length
        LAB_LW.Text = Un_length
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            LAB_Uweight.Text = "lbs/ft2"
        Else
            LAB_Uweight.Text = "kg/m2"
        End If
        LAB_Creep.Text = Un_force
        LAB_LTS.Text = Un_force
        LAB_TTS.Text = Un_force
        LAB_J.Text = Un_force
    End Sub

    ''' <summary>
    ''' The parameter shadows the field. The list is rebuilt in the same order, so item i shows the
    ''' name of MySS1(i).
    ''' </summary>
    Private Sub UpdateSSlist(ByVal MySS1 As List(Of Geotextile))

        Dim Nmax As Integer = MySS1.Count - 1
        Dim i As Integer

        LST_Geosynthetics.Items.Clear()

        For i = 0 To Nmax

            LST_Geosynthetics.Items.Add(MySS1(i).Name)

        Next

    End Sub

    ''' <summary>
    ''' Also enables the tabs, so selecting an entry makes its properties editable.
    ''' </summary>
    Private Sub UpdateSSform(ByVal MyS As Geotextile)

        TabControl1.Enabled = True
        TXT_Name.Text = MyS.Name
        Txt_LL.Text = MyS.LL
        Txt_LW.Text = MyS.LW
        Txt_Uweight.Text = MyS.Uweight
        Txt_Polymer.Text = MyS.Polymer
        Txt_Strain.Text = MyS.Strain
        Txt_creep.Text = MyS.Creep
        Txt_LTS.Text = MyS.LTS
        Txt_TTS.Text = MyS.TTS
        TXT_J.Text = MyS.J


    End Sub

    ''' <summary>
    ''' The reverse of UpdateSSform: every text box, Name and Polymer included, is assigned into
    ''' MyS.
    ''' </summary>
    Private Sub GetSSform(ByRef MyS As Geotextile)

        MyS.Name = TXT_Name.Text
        MyS.LL = Txt_LL.Text
        MyS.LW = Txt_LW.Text
        MyS.Uweight = Txt_Uweight.Text
        MyS.Polymer = Txt_Polymer.Text
        MyS.Strain = Txt_Strain.Text
        MyS.Creep = Txt_creep.Text
        MyS.LTS = Txt_LTS.Text
        MyS.TTS = Txt_TTS.Text
        MyS.J = TXT_J.Text

    End Sub

    ''' <summary>
    ''' When results already exist, saving asks first. LangNumber 1 picks the Italian text.
    ''' Answering OK sets GetValues and clears IsCalculated on the current section and its current
    ''' stage. Answering Cancel still hides the form, so the dialog closes without saving.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click

        If IsCalculated = True Then
            Dim dlgRes As MsgBoxResult
            If LangNumber = 1 Then
                dlgRes = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf & "Si desidera procedere?", MsgBoxStyle.OkCancel, MyProgName & ":  Avviso")
            Else
                dlgRes = MsgBox("This action will reset project results." & vbCrLf & "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName & ": WARNING")
            End If

            If dlgRes = vbOK Then
                GetValues = True
                With Project3D
                    .DesignSections(nSectionCur).IsCalculated = False
                    .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur).IsCalculated = False
                End With

            End If
        Else
            GetValues = True
        End If

        Me.Hide()

    End Sub

    ''' <summary>
    ''' Closing by Cancel leaves GetValues False, so the constructor discards MySS1.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        GetValues = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Clears the project list and rebuilds it from MySS1 in order. Added, deleted and renamed
    ''' entries all take effect, and project index i matches list position i.
    ''' </summary>
    Private Sub GetSteelStripValues()

        Dim Nmax As Integer = MySS1.Count - 1
        Dim i As Integer

        Project3D.GeoTextiles.Clear()
        For i = 0 To Nmax
            Project3D.GeoTextiles.Add(New Geotextile(False))
            MySS1(i).Copy(Project3D.GeoTextiles(i))
        Next

    End Sub

    ''' <summary>
    ''' The default name comes from the new position: + binds tighter than &amp;, so with two
    ''' entries the new index is 2 and the name is "Geotextile 3". Selecting it raises
    ''' SelectedIndexChanged, which fills the boxes.
    ''' </summary>
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click

        Dim NewNumber As Integer = 0
        Try
            MySS1.Add(New Geotextile(False))
            NewNumber = MySS1.Count - 1
            MySS1(NewNumber).Name = "Geotextile " & NewNumber + 1
            LST_Geosynthetics.Items.Add(MySS1(NewNumber).Name)
            LST_Geosynthetics.SelectedIndex = NewNumber
            MyInit.Add(-1)
            Enable_form(True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' NItems is the last index before removal. After one entry is removed, the selection moves to
    ''' the new last entry: with three entries (NItems 2), index 1 is selected whichever was
    ''' deleted. Removing the only entry (NItems 0) disables the form and sets the selection to -1.
    ''' With nothing selected, RemoveAt(-1) throws, the catch swallows it, and nothing is removed.
    ''' </summary>
    Private Sub RBTN_Delete_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click

        Dim NselectedItem As Integer
        Dim NItems As Integer
        Dim Res As MsgBoxResult

        Dim i As Integer

        Try
            NselectedItem = LST_Geosynthetics.SelectedIndex
            NItems = MySS1.Count - 1

            If NItems >= 0 Then
                'IF IS NOT EMPTY

                Res = MsgBox("This action will erase this section." & vbCrLf &
                              "Would you like to proceed?", MsgBoxStyle.YesNo, "WARNING: DELETE SECTION?")

                If Not Res = MsgBoxResult.Yes Then Exit Sub

                ' MySS1, MyInit and the list items are removed at the same index so their
                ' positions stay aligned.
                MySS1.RemoveAt(NselectedItem)
                MyInit.RemoveAt(NselectedItem)
                LST_Geosynthetics.Items.RemoveAt(NselectedItem)
                If NItems = 0 Then Enable_form(False)
                LST_Geosynthetics.SelectedIndex = NItems - 1

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Loads the MySS1 item matching the new selection into the boxes and enables the property
    ''' group. Any exception, such as indexing MySS1 with -1 when the selection clears, is
    ''' swallowed.
    ''' </summary>
    Private Sub LST_Tiebacks_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles LST_Geosynthetics.SelectedIndexChanged

        Dim NItem As Integer

        Try
            NItem = LST_Geosynthetics.SelectedIndex
            UpdateSSform(MySS1(NItem))

            If NItem >= 0 Then
                GRB_Properties.Enabled = True
            Else
                GRB_Properties.Enabled = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' When the list already has sections, Yes replaces the selected section, or the last one when
    ''' nothing is selected, and No appends. An empty list gets the import appended without asking.
    ''' </summary>
    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        ' PassValues and PassToGeotextile on the database form supply the chosen entry and fill a
        ' Geotextile from it.
        Dim DBsection As New FRM_GeotextileDatabase
        Dim MsgTxt As String
        Dim Nitem As Integer
        If DBsection.PassValues = True Then
            MsgTxt = "Select YES to replace the current section with the imported section." & vbCrLf
            MsgTxt += "Select No to add the imported section as a new section." & vbCrLf

            ' Nitem starts as the last index. It stays the replacement target when nothing is
            ' selected.
            Nitem = MySS1.Count - 1

            If Nitem < 0 Then
                MySS1.Add(New Geotextile(False))
                Nitem = MySS1.Count - 1
                DBsection.PassToGeotextile(MySS1(Nitem))
                MyInit.Add(-1)
                LST_Geosynthetics.Items.Add(MySS1(Nitem).Name)
                LST_Geosynthetics.SelectedIndex = Nitem
                Enable_form(True)
            Else

                If MsgBox(MsgTxt, MsgBoxStyle.YesNo, "Warning: Replace section?") = vbYes Then

                    If LST_Geosynthetics.SelectedIndex >= 0 Then Nitem = LST_Geosynthetics.SelectedIndex
                    DBsection.PassToGeotextile(MySS1(Nitem))
                    ' The list text is refreshed because the import may have changed the name.
                    LST_Geosynthetics.Items(Nitem) = MySS1(Nitem).Name

                Else

                    MySS1.Add(New Geotextile(False))
                    Nitem = MySS1.Count - 1
                    DBsection.PassToGeotextile(MySS1(Nitem))
                    MyInit.Add(-1)
                    LST_Geosynthetics.Items.Add(MySS1(Nitem).Name)

                End If
                LST_Geosynthetics.SelectedIndex = Nitem

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects empty or non-numeric text, and any value below zero, such as "-0.4". Zero passes.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)

        ' Problems are thrown as exceptions so each Validating handler can show the message
        ' through ErrorProvider1 and cancel the focus change.
        If sender.Text.Length = 0 Then Throw New Exception("This is a required field")
        Dim MyBoole As Boolean = IsNumeric(sender.Text)

        If Not MyBoole Then Throw New Exception("Enter a numeric value")

        If MyBoole = True Then If CDbl(sender.Text) < 0 Then Throw New Exception("Enter a positive value")

    End Sub

    ''' <summary>
    ''' Unlike ValidatePositiveNumber, empty text is turned into "0" rather than rejected, and
    ''' negative numbers pass.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
        ElseIf Not IsNumeric(sender.Text) Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub

    ''' <summary>
    ''' Stores the J box into the selected item. With no selection (-1) nothing is stored.
    ''' </summary>
    Private Sub TXT_j_stiff_Validated(sender As Object, e As EventArgs) Handles TXT_J.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")
        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).J = CDbl(sender.Text)
    End Sub

    ''' <summary>
    ''' Checks the name case-insensitively against every other list entry. A clash throws before any
    ''' update, so the list and MySS1 keep the old name and the error is shown. Otherwise the list
    ''' item, the selection, the box and MySS1 all get the new name.
    ''' </summary>
    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Dim Ntext As String
        Dim NSS As Integer
        Dim i As Integer
        Dim N As String
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex

        Try
            For i = 0 To LST_Geosynthetics.Items.Count - 1
                N = LST_Geosynthetics.Items(i)
                If StrComp(Ntext, N, vbTextCompare) = 0 And i <> NSS Then _
                Throw New Exception("This geotextile name already exists. Enter another name.")
            Next
            LST_Geosynthetics.Items(NSS) = Ntext
            LST_Geosynthetics.SelectedIndex = NSS
            TXT_Name.Text = Ntext
            MySS1(NSS).Name = Ntext
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks leaving the box on a duplicate name. Both sides are upper-cased and compared as text,
    ''' so "Woven A" clashes with "WOVEN a" in another entry. The selected entry's own name is
    ''' skipped via i - 1.
    ''' </summary>
    Private Sub TXT_name_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Name.Validating
        Dim NitemAll As Integer = LST_Geosynthetics.Items.Count
        Dim i As Integer
        Dim Nstr As String
        Dim NitemSel As Integer = LST_Geosynthetics.SelectedIndex
        Dim Nnew As String

        Try

            Nnew = sender.Text

            For i = 1 To NitemAll
                Nstr = LST_Geosynthetics.Items(i - 1)
                If StrComp(Nnew.ToUpper, Nstr.ToUpper, vbTextCompare) = 0 And Not NitemSel = i - 1 Then
                    Throw New Exception("Geotextile name must be unique.")
                End If
            Next

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Validated runs only when Validating did not cancel, so CDbl receives text that
    ''' ValidatePositiveNumber accepted. The error mark is cleared, and with no selection nothing is
    ''' stored.
    ''' </summary>
    Private Sub TXT_LL_Validated(sender As Object, e As EventArgs) Handles Txt_LL.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).LL = CDbl(sender.Text)
    End Sub

    Private Sub TXT_LL_Validating(sender As Object, e As CancelEventArgs) Handles Txt_LL.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_LW_Validated(sender As Object, e As EventArgs) Handles Txt_LW.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).LW = CDbl(sender.Text)
    End Sub

    Private Sub TXT_LW_Validating(sender As Object, e As CancelEventArgs) Handles Txt_LW.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Uweight_Validated(sender As Object, e As EventArgs) Handles Txt_Uweight.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).Uweight = CDbl(sender.Text)
    End Sub

    Private Sub TXT_Uweight_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Uweight.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Strain_Validated(sender As Object, e As EventArgs) Handles Txt_Strain.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).Strain = CDbl(sender.Text)
    End Sub

    Private Sub TXT_Strain_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Strain.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polymer is free text with no numeric check. With no selection, MySS1(-1) throws and the
    ''' message appears on the box.
    ''' </summary>
    Private Sub TXT_Polymer_Validated(sender As Object, e As EventArgs) Handles Txt_Polymer.Validated
        Dim NitemAll As Integer
        Dim i As Integer
        Dim Nstr As String
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        Try

            MySS1(NSS).Polymer = Ntext

        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Performs no check, so any text, empty included, is accepted.
    ''' </summary>
    Private Sub TXT_Polymer_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Polymer.Validating
        Dim NitemAll As Integer = LST_Geosynthetics.Items.Count
        Dim i As Integer
        Dim Nstr As String
        Dim Ntext As String
        Dim NSS As Integer = LST_Geosynthetics.SelectedIndex
        Try

            Ntext = sender.Text


        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Creep_Validated(sender As Object, e As EventArgs) Handles Txt_creep.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).Creep = CDbl(sender.Text)
    End Sub

    Private Sub TXT_Creep_Validating(sender As Object, e As CancelEventArgs) Handles Txt_creep.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_LTS_Validated(sender As Object, e As EventArgs) Handles Txt_LTS.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).LTS = CDbl(sender.Text)
    End Sub

    Private Sub TXT_LTS_Validating(sender As Object, e As CancelEventArgs) Handles Txt_LTS.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_TTS_Validated(sender As Object, e As EventArgs) Handles Txt_TTS.Validated
        Dim Ntext As String
        Dim NSS As Integer
        ErrorProvider1.SetError(sender, "")

        Ntext = sender.text
        NSS = LST_Geosynthetics.SelectedIndex
        If NSS < 0 Then Exit Sub
        MySS1(NSS).TTS = CDbl(sender.Text)

    End Sub

    Private Sub TXT_TTS_Validating(sender As Object, e As CancelEventArgs) Handles Txt_TTS.Validating
        Try

            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' VoiceOffForForm is set True when the form loads and back to False when it becomes hidden,
    ''' which OK and Cancel both cause.
    ''' </summary>
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
        Exit Sub
    End Sub

End Class
