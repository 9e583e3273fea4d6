' Resolves a writable documents folder and writes plain-text diagnostic files through numbered VB
' file handles. Each ScratchWriter instance owns one file number and one destination path. Callers
' set the path through a constructor, SetDefault, SetDefaultApplog or the shared
' CommonDestinationFolder, then open it with a StartFile overload, write through WriteMSG and the
' table writers, and finish with CloseFile. Every write goes through MyFileNumber, so a file must
' already be open under that number. The batch-comparison methods read two result files block by
' block, compare the blocks, and write a difference report through a second ScratchWriter on
' number 204.
Imports System.IO

''' <summary>
''' Provides the standard template for creating and writing text files for inspecting internal calculations
''' </summary>
''' <remarks></remarks>
Module MOD_ScratchWriter


    ''' <summary>
    ''' This is the scratch file that will be shared with other developers to inspect calculations.
    ''' </summary>
    ''' <remarks></remarks>
    Public MyScratch As New ScratchWriter

    ''' <summary>
    ''' This is the GENERAL APPLICATION LOG FILE.
    ''' </summary>
    ''' <remarks></remarks>
    Public AppLog As New ScratchWriter(68)

    ''' <summary>
    ''' Gets the DeepEX Documents folder. It is read from the temporary resource file in the parent directory;
    ''' if that file is missing, the first writable folder among the candidates is used.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetDeepEXDocumentsFolder() As String

        Dim l_GetDeepEXDocumentsFolder As String
        Dim TMPfname As String = "usertempfolder.txt"
        Dim ParentFolder As String
        Dim LocalApplicationDataFolder As String
        Dim WindowsDataFolder As String
        Dim SavedFileStatus As Boolean

        ParentFolder = ModMain.ParentDirectory
        If Not ParentFolder.EndsWith("\") Then
            ParentFolder = ParentFolder & "\"
        End If

        SavedFileStatus = My.Computer.FileSystem.FileExists(ParentFolder & TMPfname)

        If SavedFileStatus = True Then
            Try
                ' File number 199 is closed first in case an earlier read left it open; any
                ' exception from that close is ignored.
                FileSystem.FileClose(199)
            Catch ex As Exception
            End Try
            ' Only the first line of the stored file is taken as the folder path, and it is
            ' returned as read, so it may lack a trailing separator.
            FileSystem.FileOpen(199, ParentFolder & TMPfname, OpenMode.Input)
            ' Read in the directory file
            l_GetDeepEXDocumentsFolder = FileSystem.LineInput(199)
            FileSystem.FileClose(199)
        Else
            ' Both fallback candidates are a fixed subfolder, named from MyProgName plus
            ' _TemporaryFolder, one under local application data and one under the Windows folder.
            LocalApplicationDataFolder = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "MelsaTor", ModMain.MyProgName & "_" & "TemporaryFolder")
            WindowsDataFolder = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows), "MelsaTor", ModMain.MyProgName & "_" & "TemporaryFolder")

            ' Use the first folder that can be written to: personal documents, local application data, then the Windows folder.
            If CanPerformWriteOperation(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)) Then
                ' Each check may create its candidate folder as a side effect, because
                ' CanPerformWriteOperation creates missing directories before testing.
                l_GetDeepEXDocumentsFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            ElseIf CanPerformWriteOperation(LocalApplicationDataFolder) Then
                l_GetDeepEXDocumentsFolder = LocalApplicationDataFolder
            ElseIf CanPerformWriteOperation(WindowsDataFolder) Then
                l_GetDeepEXDocumentsFolder = WindowsDataFolder
            Else
                ' When no candidate passes, the user is warned and the Windows-folder path is
                ' returned anyway, so callers still receive a non-empty path.
                MsgBox("The application cannot access the required directories to function properly. Please configure the appropriate user permissions to allow the application to run correctly.")
                l_GetDeepEXDocumentsFolder = WindowsDataFolder
            End If
        End If
        Return l_GetDeepEXDocumentsFolder

    End Function

    ''' <summary>
    ''' Tests writability by creating the folder if needed, creating an empty .permission file,
    ''' opening it for reading and deleting it; an exception at any step yields False.
    ''' </summary>
    Public Function CanPerformWriteOperation(ByVal folderPath As String) As Boolean
        ' Define a unique temporary file path within the specified folder
        Dim TestFile As String = System.IO.Path.Combine(folderPath, ".permission")

        ' File.Delete is inside the Try, so a folder where files can be created but not deleted
        ' also reports False.
        Try
            ' Ensure the directory exists
            If Not System.IO.Directory.Exists(folderPath) Then
                ' A folder created here stays in place even if the later file test fails.
                System.IO.Directory.CreateDirectory(folderPath)
            End If

            ' Attempt to create and write to the temporary file
            Using fs As FileStream = File.Create(TestFile)
            End Using

            ' Check if the temporary file can be accessed (read back)
            Using fs As FileStream = File.Open(TestFile, FileMode.Open, FileAccess.Read)
                ' The file is empty, so ReadByte returns -1; the call only proves the file can be
                ' opened for reading.
                fs.ReadByte()
            End Using

            ' Clean up the temporary file
            File.Delete(TestFile)

            ' If everything succeeds, return True
            Return True
        Catch ex As UnauthorizedAccessException
            ' Catch permission issues and return False
            Return False
        Catch ex As IO.IOException
            ' Catch I/O-related issues and return False
            Return False
        Catch ex As Exception
            ' Catch any other potential issues
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the stored path the same way as the lookup above, but when the path file is absent it
    ''' returns the personal documents folder without any write test.
    ''' </summary>
    Function GetDeepEXDocumentsFolderOLD() As String

        Dim l_GetDeepEXDocumentsFolder As String
        Dim TMPfname As String = "usertempfolder.txt"
        Dim ParentFolder As String
        Dim SavedFileStatus As Boolean

        ParentFolder = ModMain.ParentDirectory
        If Not ParentFolder.EndsWith("\") Then
            ParentFolder = ParentFolder & "\"
        End If

        SavedFileStatus = My.Computer.FileSystem.FileExists(ParentFolder & TMPfname)

        If SavedFileStatus = True Then
            Try
                FileSystem.FileClose(199)
            Catch ex As Exception

            End Try

            FileSystem.FileOpen(199, ParentFolder & TMPfname, OpenMode.Input)
            ' Read in the directory file
            l_GetDeepEXDocumentsFolder = FileSystem.LineInput(199)
            FileSystem.FileClose(199)
        Else
            'If the temporary file is missing for whatever reason, default to using the personal folder of the user.
            l_GetDeepEXDocumentsFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        End If
        Return l_GetDeepEXDocumentsFolder

    End Function

    ''' <summary>
    ''' Each instance binds one VB file number to one destination file. VB file numbers form a
    ''' single table, so two instances holding the same number write to, and close, the same open
    ''' file.
    ''' </summary>
    Public Class ScratchWriter
        Public MyFileNumber As Integer
        Public DestinationFolder As String
        ''' <summary>
        ''' Shared by all instances and read only by the constructors and StartFile(index). It is
        ''' used as a path prefix, so it needs a trailing separator, e.g. C:\Work\ plus DS3.TXT.
        ''' </summary>
        Public Shared CommonDestinationFolder As String
        Public DestinationFile As String
        ''' <summary>
        ''' When True, each write method returns without writing; StartFile and CloseFile still open
        ''' and close the file.
        ''' </summary>
        Public IgnoreWrite As Boolean
        ''' <summary>
        ''' Design-section index used by WriteStageNumber to pick the section in P3;
        ''' StartFile(index) sets it, SetDefault sets 0 and SetDefaultApplog sets -1.
        ''' </summary>
        Public DSindex As Integer
        ''' <summary>
        ''' Reset to 0 by SetDefault and StartFile(index), and to -1 by SetDefaultApplog.
        ''' </summary>
        Public STindex As Integer

        ''' <summary>
        ''' Uses the default number 69; DestinationFile receives only the shared folder path until a
        ''' caller appends a name or StartFile(index) rebuilds it.
        ''' </summary>
        Public Sub New()
            MyFileNumber = 69
            DestinationFile = CommonDestinationFolder
        End Sub

        Public Sub New(ByVal fnumber As Integer)
            MyFileNumber = fnumber
            DestinationFile = CommonDestinationFolder
        End Sub

        ''' <summary>
        ''' The only constructor that sets DestinationFolder. The file path is the folder plus
        ''' FNAME, e.g. C:\Work\ and log.txt give C:\Work\log.txt.
        ''' </summary>
        Public Sub New(ByVal fnumber As Integer, FNAME As String)
            MyFileNumber = fnumber
            DestinationFolder = CommonDestinationFolder
            DestinationFile = DestinationFolder & FNAME
        End Sub

        Public Sub SetDefault()
            MyFileNumber = 69

            ' Leaves DestinationFile empty, so a path must be assigned before StartFile() or
            ' StartFile(msg) can open a file.
            DestinationFolder = ModMain.WorkDirectory & "\ScratchFiles\"
            DestinationFile = ""
            DSindex = 0
            STindex = 0
        End Sub

        ''' <summary>
        ''' Sets the default values for the application log.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetDefaultApplog()
            MyFileNumber = 212

            ' The documents folder may lack a trailing separator, hence the explicit backslash.
            ' TemporaryFilesDirectory is joined directly to ScratchFiles\, so it has to end with a
            ' separator itself.
            DestinationFolder = GetDeepEXDocumentsFolder() & "\" & ModMain.TemporaryFilesDirectory & "ScratchFiles\"
            DestinationFile = DestinationFolder & "Startup.TXT"
            ' An existing Startup.TXT is deleted so each session starts a new log. A failed delete
            ' is ignored; StartFile opens in Output mode, which replaces old contents anyway.
            Try
                If My.Computer.FileSystem.FileExists(DestinationFile) = True Then
                    My.Computer.FileSystem.DeleteFile(DestinationFile)
                End If
            Catch ex As Exception

            End Try

            DSindex = -1
            STindex = -1
        End Sub


        ''' <summary>
        ''' Opens the per-design-section scratch file. For index 3 the path is
        ''' CommonDestinationFolder &amp; DS3.TXT and the file number is 13, so sections map to
        ''' numbers 10 + index.
        ''' </summary>
        Sub StartFile(ByRef MyDSindex As Integer)
            Dim msg As String
            DestinationFile = CommonDestinationFolder
            DestinationFile = DestinationFile & "DS" & MyDSindex & ".TXT"
            DSindex = MyDSindex
            STindex = 0
            MyFileNumber = 10 + MyDSindex
            Try
                ' Closing first releases the number if an earlier run on the same section left it
                ' open; errors are ignored.
                FileClose(MyFileNumber)
            Catch ex As Exception

            End Try
            Try
                FileOpen(MyFileNumber, DestinationFile, OpenMode.Output)
            Catch ex As Exception
                ' If the preferred number or file cannot be opened, FreeFile supplies an unused
                ' number and the file name carries it too, e.g. DS3_2.TXT for number 2. A failure
                ' on this second open propagates to the caller.
                MyFileNumber = FreeFile()
                DestinationFile = CommonDestinationFolder
                DestinationFile = DestinationFile & "DS" & MyDSindex & "_" & MyFileNumber & ".TXT"
                FileOpen(MyFileNumber, DestinationFile, OpenMode.Output)
            End Try


            ' The header needs Project3D to hold a design section at DSindex. Today() gives the
            ' date only, with no time of day.
            msg = "SCRATCH FILE FOR DESIGN SECTION " + MOD_3D_Project.Project3D.DesignSections(DSindex).Name
            PrintLine(MyFileNumber, msg)
            msg = "started generation at: " & Today()
            PrintLine(MyFileNumber, msg)

        End Sub

        Sub StartFile()
            ' Zero is not a usable VB file number, so it falls back to 69.
            If MyFileNumber = 0 Then
                MyFileNumber = 69
            End If
            Try
                FileClose(MyFileNumber)
            Catch ex As Exception

            End Try
            Try
                ' Output mode creates or truncates DestinationFile. On failure the exception text
                ' is shown to the user and the method returns normally, with the number left
                ' unopened.
                FileOpen(MyFileNumber, DestinationFile, OpenMode.Output)
            Catch ex As Exception
                MsgBox(ex.ToString, , "Error starting app log file")
            End Try

        End Sub


        Sub StartFile(ByVal msg As String)
            If MyFileNumber = 0 Then
                MyFileNumber = 69
            End If
            Try
                FileClose(MyFileNumber)
            Catch ex As Exception

            End Try
            Try
                FileOpen(MyFileNumber, DestinationFile, OpenMode.Output)
            Catch ex As Exception
                MsgBox(ex.ToString, , "Error starting app log file")
            End Try

            ' This line is written only after the open attempt, so if the open failed, PrintLine
            ' throws to the caller.
            PrintLine(MyFileNumber, msg)

        End Sub

        Sub CloseFile()
            ' Closing flushes and releases the number; a later StartFile on the same number would
            ' also close it first.
            FileClose(MyFileNumber)

        End Sub

        Sub WriteMSG(ByRef s As String)

            ' Exceptions from PrintLine, such as writing before StartFile opened the number, are
            ' caught and discarded, so this overload does not interrupt the caller.
            If IgnoreWrite = False Then
                Try
                    PrintLine(MyFileNumber, s)
                Catch ex As Exception
                    ex.ToString()
                End Try
            End If

        End Sub
        '''<summary>
        ''' Writes a message to the scratch file with a pre-defined template.<para/>
        ''' This SUB checks if IOL.IgnoreWrite is set to True. Set this to True in order to avoid spending time with writes for scratch files when not needed.<para/>
        ''' </summary>
        ''' <remarks></remarks>
        Sub WriteMSG(ByRef s As String, ByRef iST As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            If IgnoreWrite = True Then
                Exit Sub
            End If

            ' On Error Resume Next lets the message line still be written if the stage lookup
            ' fails, for example when iST is past the end of the stage list.
            On Error Resume Next
            WriteStageNumber(iST, P3)
            PrintLine(MyFileNumber, s)
        End Sub
        Sub WriteStageNumber(ByRef iST As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            If IgnoreWrite = True Then
                Exit Sub
            End If

            On Error Resume Next
            ' Writes a line such as Stage 4: followed by that stage's name. The section comes from
            ' this writer's DSindex, so StartFile(index) or an assignment to DSindex must come
            ' first; only staging set 0 is read.
            PrintLine(MyFileNumber, "Stage " + CStr(iST) + ": " + P3.DesignSections(DSindex).Staging(0).S(iST).Name)

        End Sub
        ''' <summary>
        ''' Tables are indexed s(column, row). Each row j becomes one line, and columns i are joined
        ''' with no separator, so cells must carry their own spacing.
        ''' </summary>
        Sub WriteTableDataString(ByRef s(,) As String)
            Dim i, j As Integer
            Dim k, line As String
            Dim iRight, jTop As Integer

            If IgnoreWrite = True Then
                Exit Sub
            End If


            ' A Nothing array writes nothing.
            If s Is Nothing Then Exit Sub
            iRight = s.GetUpperBound(0)
            jTop = s.GetUpperBound(1)

            For j = 0 To jTop

                line = ""
                For i = 0 To iRight
                    k = s(i, j)
                    line = line & k
                Next
                PrintLine(MyFileNumber, line)
            Next

        End Sub
        Sub WriteTableDataString(ByRef s(,) As String, ByVal colwidth As Integer, ByVal InitialSpace As String)
            Dim i, j As Integer
            Dim k, line As String
            Dim iRight, jTop As Integer

            If IgnoreWrite = True Then
                Exit Sub
            End If

            If s Is Nothing Then Exit Sub
            iRight = s.GetUpperBound(0)
            jTop = s.GetUpperBound(1)

            ' Each cell is padded with 48 spaces and cut to colwidth: abc with width 5 becomes abc
            ' plus two spaces, and a 30-character cell with width 25 is truncated. A colwidth
            ' above the cell length plus 48 makes Substring throw.
            If colwidth > 0 Then
                Dim temp As String = "                                                "

                For j = 0 To jTop

                    line = InitialSpace
                    For i = 0 To iRight
                        k = s(i, j) + temp
                        k = k.Substring(0, colwidth)
                        line = line & k
                    Next
                    PrintLine(MyFileNumber, line)
                Next

            Else

                ' With a colwidth of zero or less, cells are written unpadded, with only the
                ' InitialSpace prefix.
                For j = 0 To jTop

                    line = InitialSpace
                    For i = 0 To iRight
                        k = s(i, j)
                        line = line & k
                    Next
                    PrintLine(MyFileNumber, line)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Joins cells with SpaceChar between columns but not after the last, e.g. cells a, b and c
        ''' with a comma give a,b,c.
        ''' </summary>
        Sub WriteTableDataString(ByRef s(,) As String, ByVal SpaceChar As String)
            Dim i, j As Integer
            Dim k, line As String
            Dim iRight, jTop As Integer

            If IgnoreWrite = True Then
                Exit Sub
            End If


            If s Is Nothing Then Exit Sub
            iRight = s.GetUpperBound(0)
            jTop = s.GetUpperBound(1)

            line = ""
            For j = 0 To jTop
                For i = 0 To iRight - 1
                    k = s(i, j) & SpaceChar
                    line = line & k
                Next
                ' The last column is appended separately so no trailing separator is written. With
                ' a single column the inner loop runs zero times and only this cell is written.
                k = s(iRight, j)
                line = line & k
                PrintLine(MyFileNumber, line)
                ' The line is cleared after each row so rows do not accumulate.
                line = ""
            Next

        End Sub

        ''' <summary>
        ''' Builds a vertical table for case codeIndex of tempCode and writes it with 25-character
        ''' columns after a tab. Under On Error Resume Next, a failed generation leaves
        ''' SOILCASETABLE as it is; if it stays Nothing, nothing is written.
        ''' </summary>
        Public Sub WriteSoilCodeCaseTable(ByRef tempCode As MOD_SoilCodes.General_SoilCode, ByVal codeIndex As Integer)
            Dim SOILCASETABLE(,) As String

            If IgnoreWrite = True Then
                Exit Sub
            End If

            On Error Resume Next

            ' The case is taken out, passed to the generator and then stored back at codeIndex, so
            ' a replacement the generator makes through that parameter ends up in tempCode.
            Dim s As MOD_SoilCodes.SoilCodeCase = tempCode.S(codeIndex)
            GenerateSoilCodeCaseTableVertical(SOILCASETABLE, s, True, tempCode.Name, True, True, True, True, False, True, True, Nothing)
            tempCode.S(codeIndex) = s

            Me.WriteTableDataString(SOILCASETABLE, 25, vbTab)

        End Sub
        ''' <summary>
        ''' THE F1 and F2 files should be only names. The MyDir1 should be specified.
        ''' </summary>
        ''' <remarks></remarks>
        Sub CompareBatchFiles(ByRef F1 As String, ByRef F2 As String, ByRef MyDIR1 As String)
            ' This local DSindex hides the field of the same name and counts blocks from 1.
            Dim DSindex As Integer
            Dim BT1, BT2 As String
            Dim TableData1, TableData2 As String(,)
            Dim hasCalc1, hasCalc2 As Boolean
            Dim tempFname1, tempFname2, diffTable As String
            Dim IOL1 As New ScratchWriter

            ' Numbers 202 and 203 read the two batch files and 204 is reserved for the report.
            ' Each number is closed first so a stale open handle does not block FileOpen.
            FileClose(202)
            FileOpen(202, F1, OpenMode.Input)

            FileClose(203)
            FileOpen(203, F2, OpenMode.Input)

            FileClose(204)
            IOL1.MyFileNumber = 204

            IOL1.DestinationFolder = MyDIR1
            ' MyDIR1 is joined without a separator here, so it must end with one, e.g. C:\Out\
            ' gives C:\Out\BATCHCOMPARE.TXT.
            IOL1.DestinationFile = MyDIR1 & "BATCHCOMPARE.TXT"
            IOL1.StartFile()
            IOL1.WriteMSG("* Batch file comparisson for files")
            IOL1.WriteMSG("Batch file 1: " & F1)
            IOL1.WriteMSG("Batch file 2: " & F2)
            DSindex = 0
            ' Any exception, including a parse failure on differing blocks, silently ends the
            ' comparison; the report is still closed and opened afterwards.
            Try
                ' Only the end of F1 stops the loop. Each pass takes the next START..END block
                ' from both files, so the n-th block of one file is compared with the n-th block
                ' of the other.
                Do
                    If EOF(202) = True Then
                        Exit Do
                    End If
                    BT1 = Me.BatchReadFromStartToEnd(202)
                    BT2 = Me.BatchReadFromStartToEnd(203)
                    DSindex = DSindex + 1
                    ' Blocks are compared as whole text. Identical blocks are parsed only to get
                    ' the file name for the OK line, and a parse failure there is ignored.
                    If BT1 = BT2 Then
                        Try
                            Me.BatchReadCalcString(BT1, TableData1, hasCalc1, tempFname1)
                        Catch ex As Exception
                        End Try
                        IOL1.WriteMSG("* Deep File " & DSindex & " batch test OK :" & tempFname1)
                    Else
                        Me.BatchReadCalcString(BT1, TableData1, hasCalc1, tempFname1)
                        Me.BatchReadCalcString(BT2, TableData2, hasCalc2, tempFname2)
                        IOL1.WriteMSG("* Issue is taking place on deep file " & DSindex & ": " + tempFname1)
                        ' A parameter difference table is written only when both blocks are tagged
                        ' CALCULATED.
                        If (hasCalc1 And hasCalc2) Then
                            diffTable = Me.BatchCompareResultTable(TableData1, TableData2)
                            IOL1.WriteMSG(diffTable)
                        End If
                    End If


                Loop
            Catch ex As Exception

            End Try

            IOL1.CloseFile()
            FileClose(202)
            FileClose(203)
            ' The report is opened in Notepad whether or not any differences were found.
            Dim myProcess As New Process
            Dim startinfo As New ProcessStartInfo("notepad.exe", IOL1.DestinationFile)

            ' Start the process
            myProcess.StartInfo = startinfo
            myProcess.Start()

        End Sub


        Sub CompareBatchFiles(ByRef F1 As String, ByRef F2 As String, ByRef MyDIR1 As String, ByRef B As MOD_BatchTesting.BatchTestResult, ByRef DESfile As String)
            Dim DSindex As Integer
            Dim BT1, BT2 As String
            Dim TableData1, TableData2 As String(,)
            Dim hasCalc1, hasCalc2, hasSomeDifference As Boolean
            Dim tempFname1, tempFname2, diffTable As String
            Dim IOL1 As New ScratchWriter

            FileClose(202)
            FileOpen(202, F1, OpenMode.Input)

            FileClose(203)
            FileOpen(203, F2, OpenMode.Input)

            FileClose(204)
            IOL1.MyFileNumber = 204

            IOL1.DestinationFolder = MyDIR1
            ' Unlike the other overload, this one inserts a backslash between MyDIR1 and DESfile.
            IOL1.DestinationFile = MyDIR1 & "\" & DESfile
            IOL1.StartFile()
            IOL1.WriteMSG("* Batch file comparisson for files")
            IOL1.WriteMSG("Batch file 1: " & F1)
            IOL1.WriteMSG("Batch file 2: " & F2)
            DSindex = 0
            ' Results go into the last row of CompletedB's first dimension. Column DSindex - 1
            ' records whether block DSindex matched, so CompletedB needs at least as many columns
            ' as there are blocks.
            Dim Lindex As Integer = B.CompletedB.GetUpperBound(0)
            Try
                Do
                    If EOF(202) = True Then
                        Exit Do
                    End If
                    BT1 = Me.BatchReadFromStartToEnd(202)
                    BT2 = Me.BatchReadFromStartToEnd(203)
                    DSindex = DSindex + 1
                    If BT1 = BT2 Then
                        Try
                            Me.BatchReadCalcString(BT1, TableData1, hasCalc1, tempFname1)
                        Catch ex As Exception
                        End Try
                        IOL1.WriteMSG("* Deep File " & DSindex & " batch test OK :" & tempFname1)
                        B.CompletedB(Lindex, DSindex - 1) = True
                    Else
                        Me.BatchReadCalcString(BT1, TableData1, hasCalc1, tempFname1)
                        Me.BatchReadCalcString(BT2, TableData2, hasCalc2, tempFname2)
                        IOL1.WriteMSG("* Issue is taking place on deep file " & DSindex & ": " & tempFname1)
                        B.CompletedB(Lindex, DSindex - 1) = False
                        hasSomeDifference = True
                        If (hasCalc1 And hasCalc2) Then
                            diffTable = Me.BatchCompareResultTable(TableData1, TableData2)
                            IOL1.WriteMSG(diffTable)
                        End If
                    End If


                Loop
            Catch ex As Exception

            End Try

            IOL1.CloseFile()
            FileClose(202)
            FileClose(203)
            ' Notepad opens only when at least one block differed.
            If hasSomeDifference = True Then
                Dim myProcess As New Process
                Dim startinfo As New ProcessStartInfo("notepad.exe", IOL1.DestinationFile)

                ' Start the process
                myProcess.StartInfo = startinfo
                myProcess.Start()
            End If

        End Sub


        ''' <summary>
        ''' Skips lines until one starts with &lt;START&gt;, then collects that line and every
        ''' following line through the one starting with &lt;END&gt;, each ending in a newline. The
        ''' file is left positioned after that END line. If no START line remains, the result is
        ''' Nothing.
        ''' </summary>
        Function BatchReadFromStartToEnd(ByRef FNO As Integer) As String
            Dim line, tempString As String

            Do While EOF(FNO) = False
                line = LineInput(FNO)
                If line.StartsWith("<START>") Then
                    tempString = tempString + line + vbNewLine
                    Do While EOF(FNO) = False
                        line = LineInput(FNO)
                        tempString = tempString + line + vbNewLine
                        If line.StartsWith("<END>") Then
                            Exit Do
                        End If
                    Loop
                    Exit Do
                End If
            Loop
            Return tempString

        End Function

        ''' <summary>
        ''' Parses one block produced by BatchReadFromStartToEnd. Tagged lines set the file name,
        ''' allocate the table or set tempB, and every other line fills the next table row, until an
        ''' END line is reached.
        ''' </summary>
        Sub BatchReadCalcString(ByRef e As String, ByRef S(,) As String, ByRef tempB As Boolean, ByRef myFname As String)
            Dim DSCOUNT As Integer

            Dim tempS As String = ""
            Dim jindex As Integer = -1
            Dim i, j, index As Integer

            i = 0
            Do While tempS.StartsWith("<END>") = False
                index = 0
                ' A tab is appended so every field of a data row, including the last, ends with a
                ' tab before splitting.
                tempS = GetTextToCharNew(e, i, Chr(13)) & vbTab
                If tempS.StartsWith("<START>") = True Then
                    Continue Do
                End If

                If tempS.StartsWith("<FILE>") = True Then
                    j = tempS.IndexOf(">") + 1
                    ' The name is the text after the tag, including the appended tab.
                    myFname = tempS.Substring(j, tempS.Length - j)
                    Continue Do
                End If

                If tempS.StartsWith("<DS>") = True Then
                    j = tempS.IndexOf(">") + 1
                    ' <DS> must come before any data row, because S is allocated here with 28
                    ' columns (0 to 27) and DSCOUNT + 1 rows; e.g. <DS>4 gives rows 0 to 4.
                    DSCOUNT = CInt(tempS.Substring(j, tempS.Length - j))
                    ReDim S(27, DSCOUNT)
                    Continue Do
                End If

                If tempS.StartsWith("<CALCULATED>") = True Then
                    tempB = True
                    Continue Do
                End If

                If tempS.StartsWith("<NOCALC>") = True Then
                    tempB = False
                    Continue Do
                End If
                If tempS.StartsWith("<END>") = True Then
                    Exit Do
                End If

                ' jindex starts at -1, so the first data row is stored in row 0.
                jindex = jindex + 1

                index = 0
                ' Each row is split into exactly 28 fields, matching the 28 labels in
                ' BatchCompareResultTable.
                For j = 0 To 27
                    S(j, jindex) = GetTextToCharNew(tempS, index, vbTab)
                Next
                index = index

            Loop
        End Sub

        ''' <summary>
        ''' Creates a table with basic differences next to the respective parameter
        ''' </summary>
        ''' <remarks></remarks>
        Function BatchCompareResultTable(ByRef S1(,) As String, ByRef S2(,) As String) As String
            ' Labels for the 28 table columns, in the order BatchReadCalcString stores the fields.
            Dim V(27) As String
            V(0) = " DS.NAME"
            V(1) = " CALCULATION STATE"
            V(2) = " WALL DX"
            V(3) = " SETTLEMENT"
            V(4) = " WALL M (per unit Length)"
            V(5) = " WALL M (per element)"
            V(6) = " WALL V"
            V(7) = " WALL V (per element)"
            V(8) = " STR Combined Wall Ratio"
            V(9) = " STR Wall moment ratio"
            V(10) = " STR Wall Shear Ratio"
            V(11) = " FIC Wall Ratio for serviceability of concrete "
            V(12) = " FIS Wall Ratio for serviceability of reinforcement steel"
            V(13) = " MAX SUPPORT REACTION / per unit length"
            V(14) = " MAX SUPPORT REACTION "
            V(15) = " CRITICAL SUPPORT CHECK"
            V(16) = " MAX STR RATIO"
            V(17) = " MAX GEO CAP RATIO"
            V(18) = " FS Basal"
            V(19) = " FS Passive (Classic)"
            V(20) = " FS Rotation (Classic)"
            V(21) = " FS Length (Classic)"
            V(22) = " Zcut"
            V(23) = " FS Passive Mobilized"
            V(24) = " FS True/Active"
            V(25) = " FS HYD"
            V(26) = " Qflow"
            V(27) = " FS slope"

            Dim tempS As String
            Try

                Dim DIFF(,) As Boolean
                ' Rows and columns are walked over S1's bounds, so S2 must be at least as large.
                ' An out-of-range index ends the walk in the Catch, keeping only the rows already
                ' reported.
                ReDim DIFF(27, S1.GetUpperBound(1))
                For DSI = 0 To S1.GetUpperBound(1)
                    Dim HasDif As Boolean = False
                    tempS = ""
                    For index = 0 To S1.GetUpperBound(0)
                        DIFF(index, DSI) = False
                        ' For each differing column the label is appended after a tab. For
                        ' example, row 2 differing in columns 2 and 3 gives DS: 2, followed by tab
                        ' WALL DX and tab SETTLEMENT.
                        If S1(index, DSI) <> S2(index, DSI) Then
                            DIFF(index, DSI) = True
                            tempS = tempS + vbTab + V(index)
                            HasDif = True
                        End If
                    Next
                    If HasDif = True Then
                        tempS = "DS: " + CStr(DSI) + ", " + tempS + vbNewLine
                        ' The function name acts as the accumulator. It starts as Nothing, so
                        ' concatenation starts from empty, and each reported row is preceded by a
                        ' newline, which leaves a blank line between rows.
                        BatchCompareResultTable = BatchCompareResultTable + vbNewLine + tempS
                    End If
                Next
            Catch ex As Exception

            End Try
            ' The header is added only when some difference was found. With no differences the
            ' result stays Nothing, which VB compares as equal to an empty string.
            If BatchCompareResultTable <> "" Then BatchCompareResultTable = "   REPORTED DIFFERENCES IN FOLLOWING PARAMETERS:" + vbNewLine + BatchCompareResultTable

        End Function


    End Class

End Module
