' Imports pile load tests from a PILOT database over OleDb into the shared Project3D, either one
' chosen project at a time or as a batch that saves every usable static test to its own .daldaDex
' file. The batch path runs GetUsableStaticTests to pick the tests, imports each test ID alone
' with ImportPILOTProjectData, and saves the result. A progress dialog and a text log track each
' test. A repair pass reopens every .daldaDex file in a folder and resaves the metric ones whose
' pile section strengths the consistency check flags. The remaining handlers wire buttons to pile
' plugging, a workshops web page and boring import from another project file, and all of them work
' on Project3D and the form's views.
Imports HelixPile.FRM_3D

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the designer
        ' components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' PILOT IMPORT AND EXPORT
#Region "PILOT Code"

    ''' <summary>
    ''' Batch import PILOT database tests - each test imported into separate project
    ''' </summary>
    Private Sub BatchImportPilotTests(Optional ModifyUnits As Boolean = True)
        ' Declared outside the Try so the outer Finally can close the dialog however the method
        ' exits. It stays Nothing when the user cancels before it is created, and the cleanup then
        ' does nothing.
        Dim BatchProgressDialog As FRM_BatchProgress = Nothing

        Try
            ' Show database selection dialog first
            Dim dbPath As String = ""
            ' Cancelling the database selector leaves the method before any folder is asked for,
            ' and nothing is imported.
            Using currentSettings As New FRM_PilotDatabaseSelector()
                If currentSettings.ShowDialog(Me) <> DialogResult.OK Then
                    Exit Sub ' Cancelled
                End If
                dbPath = currentSettings.SelectedFilePath
            End Using

            ' Show folder selection dialog
            Dim targetDirectory As String = ""
            Using folderDialog As New System.Windows.Forms.FolderBrowserDialog()
                folderDialog.Description = "Select directory to save .daldaDex files"
                folderDialog.ShowNewFolderButton = True

                ' Cancelling the folder dialog also exits early, so no log file or progress dialog
                ' exists yet.
                If folderDialog.ShowDialog(Me) <> DialogResult.OK Then
                    Exit Sub ' Cancelled
                End If
                targetDirectory = folderDialog.SelectedPath
            End Using

            ' Get tests with usable static load tests from database using same criteria as browser
            Dim testsToProcess As List(Of FRM_pilotprojectbrowser.TestRecord) = GetUsableStaticTests(dbPath)

            ' An empty result ends the method with a message before any log file is created in the
            ' target folder.
            If testsToProcess.Count = 0 Then
                MessageBox.Show("No tests with usable static load tests found in the selected database.",
                      "No Tests", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Confirm batch processing
            Dim result As DialogResult = MessageBox.Show(
        $"Found {testsToProcess.Count} tests with usable static load tests.{vbCrLf}{vbCrLf}Target directory: {targetDirectory}{vbCrLf}{vbCrLf}Each test will be saved as a separate .daldaDex file.{vbCrLf}This operation may take a long time. Continue?",
        "Confirm Batch Processing",
        MessageBoxButtons.YesNo,
        MessageBoxIcon.Question)
            ' Any answer other than Yes exits here, still before the progress dialog or the log
            ' exist.
            If result <> DialogResult.Yes Then Exit Sub


            ' Create and show progress dialog
            BatchProgressDialog = New FRM_BatchProgress()
            ' Shown modeless so this method keeps running. Cancellation is read only through
            ' IsCancelled at the top of each loop pass, so a test already in progress always
            ' finishes first.
            BatchProgressDialog.Show(Me)

            ' Create error log file
            Dim logFileName As String = $"PILOT_BatchImport_ErrorLog_{DateTime.Now:yyyy-MM-dd_HH-mm-ss}.txt"
            ' The timestamp to the second gives each run its own log name in the target directory.
            ' Because the writer below opens with append set to False, a second run in the same
            ' second would overwrite the first log.
            Dim logFilePath As String = IO.Path.Combine(targetDirectory, logFileName)

            ' Declared outside the inner Try so its Finally can close the writer even when an
            ' exception comes after the file was opened.
            Dim logWriter As IO.StreamWriter = Nothing
            Try
                logWriter = New IO.StreamWriter(logFilePath, False, System.Text.Encoding.UTF8)
                logWriter.WriteLine("PILOT Database Batch Import Error Log")
                logWriter.WriteLine("Filter: Usable Static Load Tests Only")
                logWriter.WriteLine($"Started: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
                logWriter.WriteLine($"Database: {IO.Path.GetFileName(dbPath)}")
                logWriter.WriteLine($"Target Directory: {targetDirectory}")
                logWriter.WriteLine($"Total Tests to Process: {testsToProcess.Count}")
                logWriter.WriteLine(New String("="c, 80))
                logWriter.WriteLine()

                ' Track statistics
                Dim successCount As Integer = 0
                Dim errorCount As Integer = 0
                Dim errorList As List(Of String) = New List(Of String)

                ' Process each test
                For i As Integer = 0 To testsToProcess.Count - 1

                    ' The check runs before test i is started, so that test and all later ones are
                    ' skipped. The log reports i + 1 as a 1-based number: cancelling before the
                    ' third test logs "at test 3".
                    If BatchProgressDialog.IsCancelled Then
                        logWriter.WriteLine($"{Date.Now:HH:mm:ss} - CANCELLED: Batch processing cancelled by user at test {i + 1}")
                        logWriter.Flush()
                        Console.WriteLine("Batch processing cancelled by user")
                        Exit For
                    End If

                    Dim testRecord = testsToProcess(i)
                    ' With TestFolder "A12" and LabNumber "345" the display name is "A12_345". It
                    ' is used in the log, the console and the progress dialog.
                    Dim testDisplayName = $"{testRecord.TestFolder}_{testRecord.LabNumber}"

                    logWriter.WriteLine($"{Date.Now:HH:mm:ss} - Starting Test {i + 1}/{testsToProcess.Count}: ID={testRecord.ID}, {testDisplayName}")

                    ' Each test has its own Try so that one failing import or save is logged and
                    ' counted, and the loop moves on to the next test.
                    Try
                        ' The first argument is the number of tests already finished: i while this
                        ' test runs, then i + 1 once it has succeeded or failed.
                        BatchProgressDialog.UpdateProgress(i, testsToProcess.Count, testDisplayName, "Loading test data...")

                        ' Console output for immediate debugging
                        Console.WriteLine($"=== Processing Test {i + 1}/{testsToProcess.Count}: ID = {testRecord.ID}, {testDisplayName} ===")

                        ' Import this specific test into current project
                        MOD_ImportPILOTdatabase.ImportPILOTProjectData(dbPath, Project3D, New List(Of Integer) From {testRecord.ID},
                                                                False, False, False, False, True, ModifyUnits)

                        ' Generate output filename based on sorting fields (test folder + lab number + project number)
                        Dim baseFileName As String = $"{testRecord.TestFolder}_{testRecord.LabNumber}"
                        ' The project number is appended only when it is not blank, so "A12_345"
                        ' becomes "A12_345_P7". A database null was already mapped to "", which
                        ' adds no suffix.
                        If Not String.IsNullOrWhiteSpace(testRecord.ProjectNumber) Then
                            baseFileName += $"_{testRecord.ProjectNumber}"
                        End If

                        BatchProgressDialog.UpdateProgress(i, testsToProcess.Count, testDisplayName, "Saving project...")

                        ' Save project with generated filename in target directory
                        Dim safeFileName As String = CleanFileName(baseFileName)
                        ' CleanFileName is applied to the base name only, so the extension and any
                        ' conflict suffix are added after cleaning.
                        Dim fullPath As String = IO.Path.Combine(targetDirectory, $"{safeFileName}.daldaDex")

                        ' Handle filename conflicts by adding suffix if needed
                        Dim counter As Integer = 1
                        ' Existing files are never overwritten. If "A12_345.daldaDex" exists, the
                        ' loop tries "A12_345_1.daldaDex", then "_2", and so on until a name is
                        ' free.
                        While IO.File.Exists(fullPath)
                            fullPath = IO.Path.Combine(targetDirectory, $"{safeFileName}_{counter}.daldaDex")
                            counter += 1
                        End While

                        ' MyProjectFilename is set before saving, so after each test the form's
                        ' current file is the .daldaDex just written. WrapUpOpenFile then gets
                        ' that same path.
                        MyProjectFilename = fullPath
                        SaveXMLFileProject(MyProjectFilename)

                        WrapUpOpenFile(MyProjectFilename)

                        ' Reports this test as finished only after both the import and the save
                        ' have returned without throwing.
                        BatchProgressDialog.UpdateProgress(i + 1, testsToProcess.Count, testDisplayName, "Test completed")
                        logWriter.WriteLine($"{Date.Now:HH:mm:ss} - SUCCESS: Saved as '{IO.Path.GetFileName(fullPath)}'")
                        Console.WriteLine($"SUCCESS: Saved test '{testDisplayName}' as '{IO.Path.GetFileName(fullPath)}'")

                        successCount += 1

                    Catch ex As Exception
                        ' Log detailed error information and continue with next test
                        logWriter.WriteLine($"{Date.Now:HH:mm:ss} - ERROR in Test ID {testRecord.ID} ('{testDisplayName}'):")
                        ' Writes the exception type, message, any inner message and the stack
                        ' trace to the log. Only the short form below goes into the summary.
                        logWriter.WriteLine($"  Error Type: {ex.GetType().Name}")
                        logWriter.WriteLine($"  Error Message: {ex.Message}")
                        If ex.InnerException IsNot Nothing Then
                            logWriter.WriteLine($"  Inner Exception: {ex.InnerException.Message}")
                        End If
                        logWriter.WriteLine($"  Stack Trace: {ex.StackTrace}")
                        logWriter.WriteLine()

                        ' Collected for the log's error summary and for the first-five preview in
                        ' the final message box.
                        errorList.Add($"Test {testDisplayName}: {ex.Message}")

                        Console.WriteLine($"ERROR processing test {testDisplayName}: {ex.Message}")
                        errorCount += 1

                        ' Update progress to show error
                        BatchProgressDialog.UpdateProgress(i + 1, testsToProcess.Count, testDisplayName, $"ERROR: {ex.Message}")
                    End Try

                    ' Periodically flush the log file
                    If (i + 1) Mod 10 = 0 Then
                        ' Flushes after tests 10, 20, 30 and so on, so if the process dies, the
                        ' log on disk lacks at most the last nine tests. The cancel path flushes
                        ' on its own.
                        logWriter.Flush()
                    End If
                Next

                ' Write summary at end of log file
                logWriter.WriteLine(New String("="c, 80))
                logWriter.WriteLine("BATCH PROCESSING SUMMARY")
                logWriter.WriteLine($"Completed: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
                ' The processed count is successes plus errors. After a cancel it is smaller than
                ' the number of tests found, because skipped tests are in neither count.
                logWriter.WriteLine($"Total Tests Processed: {successCount + errorCount}")
                logWriter.WriteLine($"Successful: {successCount}")
                logWriter.WriteLine($"Errors: {errorCount}")

                ' IsCancelled is read again after the loop, so a cancel that arrives during the
                ' last test is still reported as cancelled.
                If BatchProgressDialog.IsCancelled Then
                    logWriter.WriteLine("Status: CANCELLED BY USER")
                Else
                    logWriter.WriteLine("Status: COMPLETED")
                End If

                If errorCount > 0 Then
                    logWriter.WriteLine()
                    logWriter.WriteLine("ERROR SUMMARY:")
                    For Each errorMsg In errorList
                        logWriter.WriteLine($"  - {errorMsg}")
                    Next
                End If

                ' Flushed before the message boxes, which block until the user closes them, so the
                ' log is complete on disk while the user reads the result.
                logWriter.Flush()

                ' Mark progress dialog as completed
                BatchProgressDialog.SetCompleted(successCount, errorCount)

                ' Show results with reference to log file
                Dim resultMessage As String = "Batch processing completed!" & vbCrLf & vbCrLf &
                                        $"Successfully processed: {successCount} tests" & vbCrLf &
                                        $"Errors encountered: {errorCount} tests" & vbCrLf & vbCrLf &
                                        $"Files saved to: {targetDirectory}"

                ' Puts the cancel notice first while keeping the counts that follow it.
                If BatchProgressDialog.IsCancelled Then
                    resultMessage = "Batch processing was cancelled by user." & vbCrLf & vbCrLf & resultMessage
                End If

                ' With 8 errors the message lists the first 5 and then "... and 3 more errors (see
                ' log file)". Exactly 5 errors adds no such line.
                If errorCount > 0 Then
                    resultMessage += vbCrLf & vbCrLf &
                                    $"Error log saved to: {IO.Path.GetFileName(logFilePath)}" & vbCrLf &
                                    "First few errors:" & vbCrLf &
                                    String.Join(vbCrLf, errorList.Take(5))

                    If errorList.Count > 5 Then
                        resultMessage += vbCrLf & $"... and {errorList.Count - 5} more errors (see log file)"
                    End If

                    MessageBox.Show(resultMessage, "Batch Processing Complete", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    resultMessage += vbCrLf & vbCrLf & "No errors encountered - log file created for reference."
                    MessageBox.Show(resultMessage, "Batch Processing Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Finally
                ' Runs even if writing the summary or showing a message box throws, so the log
                ' file handle is released before the outer handler reports the error.
                If logWriter IsNot Nothing Then
                    logWriter.Close()
                    logWriter.Dispose()
                End If
            End Try

        Catch ex As Exception
            ' Reaches here for failures outside the per-test Try, such as the database query
            ' failing or the log file not being creatable in the target folder. In those cases no
            ' test has been processed.
            MessageBox.Show($"Fatal error during batch import: {ex.Message}",
                      "Batch Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Safety cleanup in case of any errors
            If BatchProgressDialog IsNot Nothing AndAlso Not BatchProgressDialog.IsDisposed Then
                ' The IsDisposed check keeps the dialog from being closed and disposed a second
                ' time if it was already disposed.
                BatchProgressDialog.Close()
                BatchProgressDialog.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Get tests with usable static load tests using same criteria as browser filtering
    ''' </summary>
    Private Function GetUsableStaticTests(dbPath As String) As List(Of FRM_pilotprojectbrowser.TestRecord)
        ' Returned as is when no row matches, which makes the batch import show its "No Tests"
        ' message.
        Dim results As New List(Of FRM_pilotprojectbrowser.TestRecord)

        ' Any failure is rethrown with a prefixed message and the original as the inner exception,
        ' so the caller's fatal-error box shows both the prefix and the cause.
        Try
            Using conn As Data.OleDb.OleDbConnection = CreatePILOTConnection(dbPath)
                conn.Open()

                ' Only rows flagged Usable-Static Test are returned, sorted by test folder and
                ' then lab number. This sort sets the batch order, and so decides which of two
                ' tests with the same file name keeps the plain name and which gets a numeric
                ' suffix.
                Dim query As String = "SELECT 
                    ID,
                    [Test Folder],
                    [Lab Number],
                    [Project Number],
                    [Contractor],
                    [County],
                    [Pile Type],
                    [Date Tested],
                    [Davisson Pile Capacity],
                    [Embedded Pile Length],
                    [Test Site Soil Classification],
                    [Usable-Static Test],
                    [Usable-Dynamic Test],
                    [Record Complete]
                FROM [Pile Load Test Records]
                WHERE [Usable-Static Test] = True
                ORDER BY [Test Folder], [Lab Number]"


                Using cmd As New Data.OleDb.OleDbCommand(query, conn)
                    Using reader As Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Null text columns become "" and a null ID becomes 0, so every record
                            ' can be built without a null check later. A 0 ID is still passed on
                            ' to the import.
                            Dim test As New FRM_pilotprojectbrowser.TestRecord() With {
                            .ID = If(IsDBNull(reader("ID")), 0, CInt(reader("ID"))),
                            .TestFolder = If(IsDBNull(reader("Test Folder")), "", reader("Test Folder").ToString()),
                            .LabNumber = If(IsDBNull(reader("Lab Number")), "", reader("Lab Number").ToString()),
                            .ProjectNumber = If(IsDBNull(reader("Project Number")), "", reader("Project Number").ToString()),
                            .Contractor = If(IsDBNull(reader("Contractor")), "", reader("Contractor").ToString()),
                            .County = If(IsDBNull(reader("County")), "", reader("County").ToString()),
                            .PileType = If(IsDBNull(reader("Pile Type")), "", reader("Pile Type").ToString())
                        }

                            ' Parse date
                            test.DateTested = If(Not IsDBNull(reader("Date Tested")), CType(reader("Date Tested"), Date?), Nothing)

                            ' Parse numeric values
                            test.DavissonCapacity = If(IsDBNull(reader("Davisson Pile Capacity")), 0, CInt(reader("Davisson Pile Capacity")))
                            ' Null numbers become 0 for capacity and 0.0 for length, so a zero
                            ' here cannot be told apart from a missing value.
                            test.EmbeddedPileLength = If(IsDBNull(reader("Embedded Pile Length")), 0.0, CDbl(reader("Embedded Pile Length")))

                            ' Parse other fields
                            test.SoilClassification = If(IsDBNull(reader("Test Site Soil Classification")), "", reader("Test Site Soil Classification").ToString())
                            ' Null flags read as False. The WHERE clause already requires
                            ' Usable-Static to be True, so UsableStatic is True for every row
                            ' returned here.
                            test.UsableStatic = Not IsDBNull(reader("Usable-Static Test")) AndAlso CBool(reader("Usable-Static Test"))
                            test.UsableDynamic = Not IsDBNull(reader("Usable-Dynamic Test")) AndAlso CBool(reader("Usable-Dynamic Test"))
                            test.RecordComplete = Not IsDBNull(reader("Record Complete")) AndAlso CBool(reader("Record Complete"))

                            results.Add(test)
                        End While
                    End Using
                End Using

                conn.Close()
            End Using

        Catch ex As Exception
            Throw New Exception($"Error retrieving usable static tests: {ex.Message}", ex)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Correct bad (unflagged) metric pilot tests
    ''' </summary>
    Private Sub CorrectMetricPilotTests()
        ' Holds the folder whose files are both read and overwritten in place. Cancelling the
        ' dialog ends the method with no files touched.
        Dim WriteFolder As String = ""
        'Folder Dialog
        Using folderDialog As New System.Windows.Forms.FolderBrowserDialog()
            folderDialog.Description = "Select directory to read .daldaDex files"
            folderDialog.ShowNewFolderButton = True

            If folderDialog.ShowDialog(Me) <> DialogResult.OK Then
                Exit Sub ' Cancelled
            End If
            WriteFolder = folderDialog.SelectedPath
        End Using

        'Look for all .daldaDex files in the selected folder
        Dim daldaDexfiles As String() = IO.Directory.GetFiles(WriteFolder, "*.daldaDex", IO.SearchOption.TopDirectoryOnly)

        ' Files that were corrected
        Dim FileArrayFixed = New List(Of String)

        ' Only the top folder is scanned. Each file is opened into Project3D in turn, replacing
        ' whatever project was loaded before.
        For Each tmpFilename In daldaDexfiles

            OpenAFile(tmpFilename)
            wait(0.25)
            ' Only projects stored in metric units are checked; other files are opened and left
            ' unsaved.
            If Project3D.GeneralInfo.UnitSystem = UnitSystem.MetricUnits Then
                Dim ErrCode = 2
                ' A True result adds the file to the list and saves Project3D back over the same
                ' path, then pauses before opening the next file.
                If Project3D.CheckPileSectionsForStrengthConsistencyMetric(ErrCode) Then
                    'Uh-oh, stress values corruped during export
                    FileArrayFixed.Add(tmpFilename)
                    'Resave the corrected file
                    SaveXMLFileProject(tmpFilename)
                    wait(0.35)
                End If
            End If

        Next

        ' A summary appears only when at least one file was resaved. When none was resaved the
        ' method ends silently.
        If FileArrayFixed.Count > 0 Then
            MsgBox(CStr(FileArrayFixed.Count) & " files corrected",, MyProgName & ": Fixed files")
        End If

    End Sub

    ' BUTTONS

    Private Sub BTN_PILOT_FIX_OLD_METRIC_Click(sender As Object, e As EventArgs) Handles BTN_PILOT_FIX_OLD_METRIC.Click
        CorrectMetricPilotTests()
    End Sub

    ''' <summary>
    ''' The PILOT database file, then its project browser; the tests of the project chosen there
    ''' are imported into Project3D as the Dingo import does.
    ''' </summary>
    Private Sub BTN_PilotDBbrowse_Click(sender As Object, e As EventArgs) Handles BTN_PilotDBbrowse.Click
        ' The Finally below resets the wait cursor whether the import succeeds, fails or either
        ' dialog is cancelled.
        Try
            ' The selector's OK checks the file and opens it once, reporting its own connection errors.
            Using dbSelector As New FRM_PilotDatabaseSelector()
                If dbSelector.ShowDialog(Me) <> DialogResult.OK Then Exit Sub ' Cancelled
                Using browser As New FRM_pilotprojectbrowser(dbSelector.SelectedFilePath)
                    If browser.ShowDialog(Me) = DialogResult.OK Then
                        FileIsBeingOpened = True
                        Application.UseWaitCursor = True
                        ' Lets the form process its pending messages so the wait cursor shows
                        ' before the import, which can take a long time.
                        Application.DoEvents()

                        ' Initialize a new project to avoid interference with open projects
                        MyProjectFilename = ""
                        ' Clearing MyProjectFilename first means the imported project is not tied
                        ' to the file that was open before. Unlike the batch path, this call
                        ' leaves the import's optional arguments at their defaults.
                        MOD_ImportPILOTdatabase.ImportPILOTProjectData(browser.ConnectionString, Project3D, browser.SelectedProjectInfo.TestIDs)
                        ' Since there is no file path yet, the project's GeneralInfo.Name is
                        ' passed where the batch path passes the saved file path.
                        WrapUpOpenFile(Project3D.GeneralInfo.Name)

                        MessageBox.Show("PILOT project imported successfully!", MyProgName & ": Import Complete",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show("Error importing project: " & ex.Message, MyProgName & ": Import Error",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.UseWaitCursor = False
        End Try
    End Sub

    Private Sub BTN_PILOT_Import_Multiple_Click(sender As Object, e As EventArgs) Handles BTN_PILOT_Import_Multiple.Click
        ' Runs the batch import with ModifyUnits left at its default of True.
        BatchImportPilotTests()
    End Sub


#End Region


    ' AI
#Region "AI"

    Private Sub SPLT_AI_CHAT_ButtonClick(sender As Object, e As EventArgs) Handles SPLT_AI_CHAT.ButtonClick
        'Create the AI Chat form
        Dim mChat As New FRM_AI_CHAT()

        ' Brings the main form back to the front.
        Activate()

    End Sub

#End Region

    ' PILE PLUGGING
#Region "Pile plugging"

    Private Sub BTN_PilePlugging_Click(sender As Object, e As EventArgs) Handles BTN_PilePlugging.Click
        Try
            ' The plugging dialog gets the parent of the current design section and the current
            ' stage of the selected section, nDesignSection.
            Dim DSparent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim StageCur As Integer = Project3D.DesignSections(nDesignSection).StageCur
            Dim PluggingForm As New FRM_PilePlugging(DSparent, StageCur)
            ' When GetVals returns False, the method exits without re-examining links or
            ' refreshing the views.
            If Not PluggingForm.GetVals Then
                Exit Sub
            End If
            ' Links are re-examined from the parent section so that changes made in the plugging
            ' dialog carry into related sections before the views are redrawn.
            ExamineAllLinks(DSparent, Project3D.DesignSections)
            refreshViews()
        Catch ex As Exception
            MessageBox.Show($"Pile plugging error: {ex.Message}",
                      MyProgName & ": Pile plugging", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    ' WORKSHOPS
#Region "Workshops"

    ' Display the workshops and seminars page
    Private Sub BTN_Workshops_Click(sender As Object, e As EventArgs) Handles BTN_Workshops.Click

        ' ShellExecute opens the page in the default browser. If that throws, a command-shell
        ' "start" is tried, and only a second failure is shown to the user.
        Try
            ' Try to open the URL in the default browser
            Dim psi As New ProcessStartInfo With {
            .FileName = "https://www.pilesoftware.example/workshops-seminars",
            .UseShellExecute = True
        }
            Process.Start(psi)
        Catch ex As Exception

            Try
                ' Alternative method for some systems
                Process.Start("cmd", "/c start https://www.pilesoftware.example/workshops-seminars")
            Catch ex2 As Exception
                ' If both methods fail, show an error message
                MessageBox.Show("Unable to open browser: " & ex2.Message)
            End Try
        End Try


    End Sub

#End Region


    ' IMPORT BORING AND SOIL DATA
#Region "Import borings"

    ' Lets users import borings from another Helix Pile file

    Private Sub BTN_ImportSoils_Click(sender As Object, e As EventArgs) Handles BTN_ImportSoils.Click

        ' Only .HELX files can be picked by default. The non-helical version widens the filter to
        ' include .daldaDex files as well.
        Dim OpenFileDialog As OpenFileDialog = New OpenFileDialog()
        OpenFileDialog.Filter = "(*.HELX)|*.HELX"
        If VersionNonHelical Then
            OpenFileDialog.Filter = "DaldaDex|*DALDADEX;*.HELX"
        End If
        If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim IO_SoilFile As String = OpenFileDialog.FileName
            ' An empty file name skips the whole import, including the refreshes below.
            If IO_SoilFile <> "" Then
                Try

                    'Would you like to replace or adjust all existing borings?
                    Dim Err_Handler = "Would you like to replace all existing borings"
                    Dim io_replace = MsgBoxResult.No
                    ' Answering No, or anything other than Yes, leaves the replace flag False, so
                    ' imported borings are added instead of replacing the existing ones.
                    io_replace = MsgBox(Err_Handler, MsgBoxStyle.YesNo, MyProgName & ": Replace soil properties?")
                    Dim io_ReplaceBool = False
                    If io_replace = MsgBoxResult.Yes Then io_ReplaceBool = True

                    'Would you like to adjust all existing borings?
                    Dim Err_Handler2 = "Would you like to move the boring elevations to the current reference?"
                    Dim io_replace2 = MsgBoxResult.No
                    ' The same Yes-only rule sets the flag for moving boring elevations to the
                    ' current reference.
                    io_replace2 = MsgBox(Err_Handler2, MsgBoxStyle.YesNo, MyProgName & ": Boring elevations?")
                    Dim io_moveBool = False
                    If io_replace2 = MsgBoxResult.Yes Then io_moveBool = True

                    ' Reads soils and borings from the chosen file into Project3D using the two
                    ' flags, then rebuilds the boring list from the updated borings.
                    GetSoilsAndBoringsFromXML(IO_SoilFile, Project3D, io_ReplaceBool, io_moveBool)
                    Update_BoringListElegant(ListBoringDS, Project3D.Borings)


                    ' Flags the general tree for a rebuild. This is set only when the import and
                    ' the list update both succeed.
                    UpdateGenTreeNow = True
                Catch ex As Exception
                    MessageBox.Show($"Unable to import borings: {ex.Message}",
                              MyProgName & ": Import borings", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                ' Sits outside the Try, so the views are refreshed even after a failed import.
                refreshViews()

                Me.Refresh()

            End If ' ReadIn

        End If

    End Sub

#End Region


End Class
