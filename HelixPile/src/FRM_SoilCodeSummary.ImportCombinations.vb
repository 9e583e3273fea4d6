' Manages the grid of user combinations (DGR): adding, deleting and editing rows, appending rows
' from a tab-separated text file or from the fixed database file, and saving that file. Grid row i
' is paired with UserSoilCodes1 item i, and DSuserCodeUsage holds one flag per design section
' (first dimension) and user code (second dimension). DSuseMulti holds one more flag per section.
' Whenever the set of codes changes, DSuserCodeUsage is resized to the new code count and the
' assignment grid DGV_DSuserNew is rebuilt with Update_DGR_UserDSnew. Most steps sit in their own
' Try with an empty Catch, so a failing step is skipped and the later refresh steps still run.
Imports System.ComponentModel

Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Hides the GRB_Codes2 panel and turns the grid and seven buttons back on, so the main
    ''' combination editing is usable again.
    ''' </summary>
    Private Sub BTN_CancelStand_Click(sender As Object, e As EventArgs) Handles BTN_CancelStand.Click


        GRB_Codes2.Visible() = False

        DGR.Enabled = True
        BTN_Add_Combination.Enabled() = True
        BTN_Import_Combination.Enabled() = True
        BTN_Exit.Enabled() = True
        BTNok.Enabled = True
        BTN_ImportDatabase.Enabled = True
        BTN_ImportFromTXT.Enabled = True
        BTN_SaveDatabase.Enabled() = True

    End Sub


    ''' <summary>
    ''' Refills the case list with the names in SoilCodes(T).S for the chosen entry, then selects
    ''' the first. The list is cleared first, so after a failure it stays empty. A SelectedIndex of
    ''' -1, or an entry with no cases, throws there, and the empty Catch swallows it.
    ''' </summary>
    Private Sub CBX_SoilCode2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SoilCode2.SelectedIndexChanged
        Dim T As Integer = CBX_SoilCode2.SelectedIndex
        Dim I As Integer

        Try
            CBX_SoilCodeCase2.Items.Clear()
            For I = 0 To SoilCodes(T).S.Count - 1
                CBX_SoilCodeCase2.Items.Add(SoilCodes(T).S(I).Name)
            Next I
            CBX_SoilCodeCase2.SelectedIndex() = 0
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Adds one grid row and one matching UserSoilCodes1 entry, keeping grid row i paired with list
    ''' item i. The delete and edit handlers rely on that pairing. The new entry is a copy of
    ''' SoilCodes(0), so each new combination starts from the first entry of SoilCodes.
    ''' </summary>
    Private Sub BTN_Add_Combination_Click(sender As Object, e As EventArgs) Handles BTN_Add_Combination.Click

        DGR.Rows.Add()
        Dim T As Integer = DGR.Rows.Count - 1
        Dim X As Integer
        Try
            UserSoilCodes1.Add(New General_SoilCode(0))
            X = UserSoilCodes1.Count - 1

            CopySoilCode(SoilCodes(0), UserSoilCodes1.Item(X))

        Catch ex As Exception
            X = X

        End Try


        Try

            ' Fills the new row T from the copied entry. Each later step has its own Try, so
            ' DGV_DSuserNew and the row headers are still refreshed if this step fails.
            UpdateROWfromCB(T, DGR, UserSoilCodes1.Item(X), 0)
        Catch ex As Exception

        End Try

        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try
        Try
            UpdateDGRuserRowHeaders()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Keeps UserSoilCodes1 and DSuserCodeUsage in step with the grid before the row goes. Any
    ''' exception, including the deliberate one when only one row is left, sets e.Cancel, so the
    ''' grid keeps the row.
    ''' </summary>
    Private Sub DGR_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGR.UserDeletingRow
        Dim X As Integer
        Dim Y As Integer
        Try
            X = e.Row.Index
            ' A count of one means this is the only row left. Throwing sends control to the Catch,
            ' which cancels the delete, so the user cannot empty the grid.
            If DGR.Rows.Count - 1 = 0 Then

                Throw New Exception
            End If

            UserSoilCodes1.RemoveAt(X)

            ' Passes the usage matrix and the deleted index to MOD_MATH.Array2by2_RemoveJitem,
            ' right after that same index has left UserSoilCodes1.
            MOD_MATH.Array2by2_RemoveJitem(DSuserCodeUsage, X)

            ' For each design section, looks through the remaining codes for a True flag; GoTo
            ' NextX moves to the next section on the first hit. A section with no code left gets
            ' code 0 and has its DSuseMulti flag cleared, so each section keeps at least one code.
            ' Example: if section 2 used only the deleted code, its row is all False, so
            ' DSuserCodeUsage(2, 0) becomes True and DSuseMulti(2) becomes False.
            For X = 0 To DSuserCodeUsage.GetUpperBound(0)
                For Y = 0 To UserSoilCodes1.Count - 1
                    If DSuserCodeUsage(X, Y) = True Then
                        GoTo NextX

                    End If
                Next Y

                DSuserCodeUsage(X, 0) = True
                DSuseMulti(X) = False

NextX:
            Next X

        Catch ex As Exception
            e.Cancel = True
        End Try

        ' Runs even when the delete was cancelled, so DGV_DSuserNew is always rebuilt from the
        ' current UserSoilCodes1.
        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

        X = X

    End Sub

    Private Sub DGR_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGR.UserDeletedRow
        Dim X As Integer

        Try
            X = e.Row.Index

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes an edited name back into the UserSoilCodes1 entry with the same index as the row.
    ''' When a name changed, it rebuilds the assignment grid while keeping each section's chosen
    ''' entry.
    ''' </summary>
    Private Sub DGR_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGR.CellValidated
        Dim updateUseListStr As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim Z As String

        Dim UpdateUseListNos() As Integer
        Dim useZ As String



        ' With On Error Resume Next, any failing statement is skipped and the next one runs, so a
        ' bad cell or a bad assignment text never stops the handler. A skipped assignment leaves
        ' its target unchanged.
        On Error Resume Next

        Y = e.ColumnIndex
        X = e.RowIndex

        Z = DGR.Item(Y, X).Value.ToString

        ' Column 0 holds the combination name and column 1 the name of its first case, S(0). Only
        ' these two columns set the flag that triggers the rebuild below; other columns write
        ' nothing here.
        Select Case Y
            Case 0
                updateUseListStr = True
                UserSoilCodes1(X).Name = Z

            Case 1
                updateUseListStr = True
                UserSoilCodes1(X).S(0).Name = Z

            Case Else


        End Select


        ' Called for every validated cell, whatever its column, with the row's entry and the row
        ' index.
        GetUserMultipleCodeOnlyFromLine(UserSoilCodes1(X), X)

        If updateUseListStr = True Then


            ' Records, for each design section, the number before the colon in column 1 of
            ' DGV_DSuserNew; for example "3:Sand" gives 3. A text with no colon makes Substring(0,
            ' -1) fail, that step is skipped, and the section's number stays 0.
            ReDim UpdateUseListNos(0 To DesignSections.GetUpperBound(0))
            For X = 0 To DesignSections.GetUpperBound(0)
                useZ = DGV_DSuserNew.Item(1, X).Value.ToString
                useZ = useZ.Substring(0, useZ.IndexOf(":"))
                UpdateUseListNos(X) = CInt(useZ)

            Next X


            ' The rebuild replaces the column 1 values. The loop after it sets each section back
            ' to the COL_UseList item whose index is the saved number: the prefix is used directly
            ' as an item index, and the shown text comes from the rebuilt list.
            Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True)
            For X = 0 To DesignSections.GetUpperBound(0)
                DGV_DSuserNew.Item(1, X).Value = COL_UseList.Items.Item(UpdateUseListNos(X)).ToString

            Next X
        End If

    End Sub

    ''' <summary>
    ''' Handling DataError at all stops the DataGridView from showing its default error dialog. With
    ''' an empty body, bad values in DGV_DSuserNew are ignored silently.
    ''' </summary>
    Private Sub DGR_DSuser_Error(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGV_DSuserNew.DataError


    End Sub

    ''' <summary>
    ''' Raised only when the user confirms a file in OpenFileDialog1, so this is where the import
    ''' started by BTN_ImportFromTXT_Click actually happens.
    ''' </summary>
    Private Sub OpenFileOK(sender As Object, e As CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim FileToOp As String
        Dim ReplaceMembers As Boolean
        Dim Jstart As Integer
        Dim Jcount As Integer


        ' The file has already been chosen at this point, so the filter only affects later
        ' showings of the dialog.
        OpenFileDialog1.Filter = "TEXT FILES (*.TXT)|*.TXT"

        FileToOp = OpenFileDialog1.FileName

        If FileToOp <> "" Then
            Jstart = 0
            ' Yes clears the grid rows only. Either way, the file's records are appended after
            ' whatever rows remain.
            ReplaceMembers = (MsgBox("Would you like to replace all existing combinations?", MsgBoxStyle.YesNo, MyProgName + ": Warning") = MsgBoxResult.Yes)
            If ReplaceMembers = True Then
                Try
                    DGR.Rows.Clear()
                Catch ex As Exception

                End Try
                Jstart = 0
            End If

            Try
                InsertCombsFromFIle1(FileToOp)

            Catch ex As Exception

            End Try
            Try
                ' InsertCombsFromFIle1 writes only grid cells, so UserSoilCodes1 is passed to
                ' GetUserMultipleCodesOnly after the grid is filled.
                GetUserMultipleCodesOnly(UserSoilCodes1)
            Catch ex As Exception

            End Try

        End If
        ' Runs whether or not a file name was given.
        Try


            Jstart = DSuserCodeUsage.GetUpperBound(0)
            Jcount = UserSoilCodes1.Count - 1

            ' ReDim Preserve can only change the last dimension. That is why codes lie on the
            ' second axis: the section count stays fixed while the code count follows
            ' UserSoilCodes1. Existing flags are kept and new columns start False. Example: 4
            ' sections and 6 codes give bounds (0 To 3, 0 To 5).
            ReDim Preserve DSuserCodeUsage(0 To Jstart, 0 To Jcount)

            Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_ImportFromTXT_Click(sender As Object, e As EventArgs) Handles BTN_ImportFromTXT.Click

        ' Only shows the dialog. The import runs in OpenFileOK, which fires only when a file is
        ' confirmed, so Cancel changes nothing.
        OpenFileDialog1.ShowDialog()

    End Sub

    ''' <summary>
    ''' Follows the same flow as OpenFileOK, but reads the fixed database file whose path
    ''' BTN_SaveDatabase_Click passes to SaveExternalUserCodes. The path is built by plain
    ''' concatenation, so ParentDirectory has to end with a path separator.
    ''' </summary>
    Private Sub BTN_ImportDatabase_Click(sender As Object, e As EventArgs) Handles BTN_ImportDatabase.Click
        Dim FileToOp As String = ParentDirectory + "TXTdata\SoilCodeDatabase.txt"
        Dim ReplaceMembers As Boolean
        Dim Jstart As Integer
        Dim Jcount As Integer
        ' The question, the clearing and the read share one Try. A failed read still lets the list
        ' update and the matrix resize below run.
        Try

            ReplaceMembers = (MsgBox("Would you like to replace all existing combinations?", MsgBoxStyle.YesNo, MyProgName + ": Warning") = MsgBoxResult.Yes)

            If ReplaceMembers = True Then
                Try
                    DGR.Rows.Clear()
                Catch ex As Exception

                End Try

            End If

            FileToOp = ParentDirectory
            FileToOp = FileToOp + "TXTdata\SoilCodeDatabase.txt"
            InsertCombsFromFIle1(FileToOp)
        Catch ex As Exception

        End Try

        Try
            GetUserMultipleCodesOnly(UserSoilCodes1)
        Catch ex As Exception

        End Try

        Try


            Jstart = DSuserCodeUsage.GetUpperBound(0)
            Jcount = UserSoilCodes1.Count - 1

            ReDim Preserve DSuserCodeUsage(0 To Jstart, 0 To Jcount)

            Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends one DGR row per record of a tab-separated text file and fills only grid cells;
    ''' UserSoilCodes1 is not changed here. It uses legacy file number 6, reads the whole file into
    ''' one string and closes it before parsing.
    ''' </summary>
    Private Sub InsertCombsFromFIle1(ByRef MyFileToOpen As String)
        Dim FirstIndex As Integer
        Dim LastIndex As Integer

        'INPUT
        Dim MyText As String
        Dim tempSTR As String
        Dim MyLINE As Integer

        Dim SoilCodeName As String
        Dim SoilCodeCase As String
        Dim soilCodeUse As Integer
        Dim soilCodeGamma As Double
        Dim SoilCodeCover As Double
        Dim SoilCodeCOHESION As Double
        Dim SoilCodeSANDRATIO As Double

        Dim SoilCodeP_limit As Double
        Dim SoilCodeLiqLimit As Double
        Dim SoilCodeALPHA As Double

        Dim SoilCodeLiqRatio As Double
        Dim SoilCodePliquid As Double
        Dim SoilCodePliquidu As Double

        Dim SoilCodeUseConsatT As Double
        Dim SoilCodeK As Double
        Dim SoilCodeCVmin As Double
        Dim SoilCodeMVmin As Double
        Dim SoilCodeCCmin As Double

        Dim SoilCodeFT As Double
        Dim SoilCodeCol19 As Double


        Dim SoilCodeDO As Double
        Dim SoilCodeAN As Double
        Dim SoilCodeREMIX As Double
        Dim SoilCodeCol41 As Double

        Dim SoilCodeUseZones As Integer
        Dim SoilCodeZB As Integer
        Dim SoilCodeZJ As Integer
        Dim SoilCodeCol23 As Double
        Dim SoilCode_alpha As Double
        Dim SoilCodeCol25 As Double
        Dim SoilCodeUlt_Q_Dense As Double
        Dim SoilCodeCol27 As Double
        Dim SoilCodeK_dense As Double
        Dim SoilCodeCol29 As Double
        Dim SoilCodeKn_dense As Double
        Dim SoilCodeUlt_Q_Sens As Double

        Dim SoilCodeK_sens As Double
        Dim SoilCodeKn_sens As Double
        Dim SoilCodeNSPT As Double
        Dim SoilCodeCol35 As Double
        Dim SoilcodeUnitWt As Double
        Dim SoilCodephi As Double

        Dim TotalSoilCodes As Integer
        Dim I As Integer

        If MyFileToOpen <> "" Then

            Try
                ' Closes number 6 first so FileOpen does not fail on a number left open. A failed
                ' open jumps to SkipRead, which still refreshes the headers and resizes the
                ' matrix.
                FileClose(6)
            Catch ex As Exception

            End Try
            Try
                FileOpen(6, MyFileToOpen, OpenMode.Input)

            Catch ex As Exception
                GoTo SkipRead
            End Try


            ' TotalSoilCodes starts at -1, rises once per line, then drops once more, so a file of
            ' N lines gives N - 2.
            TotalSoilCodes = -1
            I = -1
            Try
                Do While Not EOF(6) 'Read lines to end of the txt file
                    MyText = LineInput(6)
                    ' LineInput drops the line ending, so vbCrLf is added back. Each line, the
                    ' last included, then ends in vbCrLf, which the last field's search needs.
                    tempSTR = tempSTR + MyText + vbCrLf
                    TotalSoilCodes = TotalSoilCodes + 1

                Loop
                TotalSoilCodes = TotalSoilCodes - 1

                FileClose(6)

                'TEMPSTR IS ONE FILE
                MyText = tempSTR

                ' Skips the header line by moving FirstIndex past its vbCrLf. An empty file leaves
                ' MyText as Nothing, so the IndexOf call throws and the Catch ends the read.
                I = 1
                FirstIndex = 0
                LastIndex = MyText.IndexOf(vbCrLf, FirstIndex)

                tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)

                FirstIndex = FirstIndex + tempSTR.Length + 2

                ' Each record holds 42 fields in grid column order. The first 41 end in a tab and
                ' the last in vbCrLf, and FirstIndex moves past each field and its one-character
                ' tab. A missing tab makes IndexOf return -1, Substring then throws, and the Catch
                ' stops the import, keeping the rows already added.
                Do

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeName = tempSTR
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCase = tempSTR
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    ' CInt and CDbl follow the current culture, so the file's decimal separator
                    ' must match it. CInt rounds a fractional value to the nearest even integer,
                    ' so 2.5 becomes 2.
                    soilCodeUse = CInt(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    soilCodeGamma = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCover = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCOHESION = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeSANDRATIO = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeP_limit = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeLiqLimit = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeLiqRatio = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeALPHA = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodePliquidu = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodePliquid = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeUseConsatT = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeK = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeMVmin = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCVmin = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCCmin = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeFT = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol19 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeUseZones = CInt(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeZB = CInt(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeZJ = CInt(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol23 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCode_alpha = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol25 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeUlt_Q_Dense = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol27 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeK_dense = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol29 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeKn_dense = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeUlt_Q_Sens = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1


                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeK_sens = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeKn_sens = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeNSPT = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol35 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilcodeUnitWt = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodephi = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeDO = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeAN = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    LastIndex = MyText.IndexOf(vbTab, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeREMIX = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 1

                    ' The last field ends at vbCrLf, so FirstIndex moves by two, to the start of
                    ' the next line.
                    LastIndex = MyText.IndexOf(vbCrLf, FirstIndex)
                    tempSTR = MyText.Substring(FirstIndex, LastIndex - FirstIndex)
                    SoilCodeCol41 = CDbl(tempSTR)
                    FirstIndex = FirstIndex + tempSTR.Length + 2


                    I = I + 1

                    DGR.Rows.Add()
                    MyLINE = DGR.Rows.Count - 1
                    DGR.Item(0, MyLINE).Value = SoilCodeName
                    DGR.Item(1, MyLINE).Value = SoilCodeCase
                    DGR.Item(2, MyLINE).Value = soilCodeUse

                    DGR.Item(3, MyLINE).Value = soilCodeGamma
                    DGR.Item(4, MyLINE).Value = SoilCodeCover
                    DGR.Item(5, MyLINE).Value = SoilCodeCOHESION
                    DGR.Item(6, MyLINE).Value = SoilCodeSANDRATIO
                    DGR.Item(7, MyLINE).Value = SoilCodeP_limit
                    DGR.Item(8, MyLINE).Value = SoilCodeLiqLimit
                    DGR.Item(9, MyLINE).Value = SoilCodeLiqRatio
                    DGR.Item(10, MyLINE).Value = SoilCodeALPHA
                    DGR.Item(11, MyLINE).Value = SoilCodePliquidu
                    DGR.Item(12, MyLINE).Value = SoilCodePliquid
                    DGR.Item(13, MyLINE).Value = SoilCodeUseConsatT
                    DGR.Item(14, MyLINE).Value = SoilCodeK
                    DGR.Item(15, MyLINE).Value = SoilCodeMVmin
                    DGR.Item(16, MyLINE).Value = SoilCodeCVmin
                    DGR.Item(17, MyLINE).Value = SoilCodeCCmin
                    DGR.Item(18, MyLINE).Value = SoilCodeFT
                    DGR.Item(19, MyLINE).Value = SoilCodeCol19

                    DGR.Item(20, MyLINE).Value = SoilCodeUseZones
                    DGR.Item(21, MyLINE).Value = SoilCodeZB
                    DGR.Item(22, MyLINE).Value = SoilCodeZJ
                    DGR.Item(23, MyLINE).Value = SoilCodeCol23
                    DGR.Item(24, MyLINE).Value = SoilCode_alpha
                    DGR.Item(25, MyLINE).Value = SoilCodeCol25
                    DGR.Item(26, MyLINE).Value = SoilCodeUlt_Q_Dense
                    DGR.Item(27, MyLINE).Value = SoilCodeCol27
                    DGR.Item(28, MyLINE).Value = SoilCodeK_dense
                    DGR.Item(29, MyLINE).Value = SoilCodeCol29
                    DGR.Item(30, MyLINE).Value = SoilCodeKn_dense
                    DGR.Item(31, MyLINE).Value = SoilCodeUlt_Q_Sens
                    DGR.Item(32, MyLINE).Value = SoilCodeK_sens
                    DGR.Item(33, MyLINE).Value = SoilCodeKn_sens
                    DGR.Item(34, MyLINE).Value = SoilCodeNSPT
                    DGR.Item(35, MyLINE).Value = SoilCodeCol35
                    DGR.Item(36, MyLINE).Value = SoilcodeUnitWt
                    DGR.Item(37, MyLINE).Value = SoilCodephi
                    DGR.Item(38, MyLINE).Value = SoilCodeDO
                    DGR.Item(39, MyLINE).Value = SoilCodeAN
                    DGR.Item(40, MyLINE).Value = SoilCodeREMIX
                    DGR.Item(41, MyLINE).Value = SoilCodeCol41


                Loop Until I > TotalSoilCodes
            Catch ex As Exception

            End Try

SkipRead:
            ' Reached on every path, including a failed open.
            UpdateDGRuserRowHeaders()
            Try
                ' FirstIndex now holds the last grid row index and LastIndex the last section
                ' index, so the code dimension follows the grid's row count here. Both callers
                ' resize it again from UserSoilCodes1 afterwards.
                FirstIndex = DGR.Rows.Count - 1
                LastIndex = DSuserCodeUsage.GetUpperBound(0)
                ReDim Preserve DSuserCodeUsage(0 To LastIndex, 0 To FirstIndex)
            Catch ex As Exception

            End Try

        End If


    End Sub

    ''' <summary>
    ''' Asks for OK before passing the database path, the same file BTN_ImportDatabase_Click reads,
    ''' to SaveExternalUserCodes. Cancel skips the save, but file number 6 is closed before the
    ''' answer is checked.
    ''' </summary>
    Private Sub BTN_SaveDatabase_Click(sender As Object, e As EventArgs) Handles BTN_SaveDatabase.Click
        Dim ANS As Integer
        Dim tempFILE As String
        tempFILE = ParentDirectory + "TXTdata\SoilCodeDatabase.txt"
        ANS = MsgBox("This action will alter permanent design approach in database: " + vbCrLf _
                     + tempFILE + vbCrLf _
                     + vbCrLf + "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName + ": WARNING")
        Try
            ' Number 6 is also the file number InsertCombsFromFIle1 opens, so it is closed here in
            ' case it is still open.
            FileClose(6)
        Catch ex As Exception

        End Try

        Try
            tempFILE = ParentDirectory
            tempFILE = tempFILE + "TXTdata\SoilCodeDatabase.txt"
        Catch ex As Exception

        End Try

        If ANS = MsgBoxResult.Ok Then
            Try
                ' Errors from saving are reported to the user.
                SaveExternalUserCodes(tempFILE)
            Catch ex As Exception
                MsgBox("The database could not be saved: " + ex.Message, MsgBoxStyle.Exclamation, MyProgName + ": WARNING")
            End Try
        End If


    End Sub

End Class
