Imports System.IO

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    Private Sub SPL_IMPORT_LOADS_ButtonClick(sender As Object, e As EventArgs) Handles SPL_IMPORT_LOADS.ButtonClick
        Dim SourceNames As New List(Of String)
        ' Importers with a blank NAME are named by their 1-based position, and the name is written
        ' back to the project, e.g. a blank third importer becomes "Importer 3".
        Dim indy = 0
        For Each loadimporterX In Project3D.LoadImports
            indy = indy + 1
            If loadimporterX.NAME = "" Then
                loadimporterX.NAME = "Importer " & indy
            End If
            SourceNames.Add(loadimporterX.NAME)
        Next
        ' With no importers, the selection list is skipped and a first importer is offered
        ' directly. It joins the project only if its form is confirmed.
        If SourceNames.Count = 0 Then
            'no load importers exist...throw one in...
            Dim newloadpackage As New MOD_ExternalLoadImporter.ExternalLoadImporter With {
                .NAME = "Importer 1"
            }
            'throw in a new importer...
            If HandleLoadImporterFormLaunch(newloadpackage) Then Project3D.LoadImports.Add(newloadpackage)
            Exit Sub
        Else
            'set up selection
            Dim indywin = 0
            Dim FormSelect As New FRM_SelectFromList(SourceNames, indywin, "Select load importer")
            ' SourceNames was built in the same order as LoadImports, so the chosen index
            ' addresses the matching importer. Only a value of 0 or more is used.
            If FormSelect.val >= 0 Then
                Dim thislistIndex = FormSelect.val
                HandleLoadImporterFormLaunch(Project3D.LoadImports(thislistIndex))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the importer form is confirmed. Callers add a new importer to
    ''' Project3D.LoadImports only then, so a cancelled form leaves the list unchanged.
    ''' </summary>
    Private Function HandleLoadImporterFormLaunch(ByRef ImportSourceX As MOD_ExternalLoadImporter.ExternalLoadImporter) As Boolean
        Dim localout As Boolean
        Dim x = New FRM_ExternalLoadImporter(ImportSourceX)
        If x.GetVals Then
            localout = True
            ' Loads reach the design sections only on Yes. Either way the tab title, section list
            ' and views are refreshed.
            Dim Loadimport = MsgBox("Import loads to design sections?", MsgBoxStyle.YesNo, MyProgName & ": Import loads?")
            If Loadimport = vbYes Then
                MOD_ExternalLoadImporter.ExternalConnectionLoadGenerator.ImportLoadsToDesignSections(Project3D, ImportSourceX, True)
            End If
            ' A lone tab whose caption still starts with "Base" takes the name of the current
            ' design section, so it matches the section list refreshed next.
            If TabControlDesignSection.TabPages.Count = 1 Then
                If TabControlDesignSection.TabPages(0).Text.StartsWith("Base") Then
                    TabControlDesignSection.TabPages(0).Text = Project3D.DesignSections(nDesignSection).Name
                End If
            End If
            Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
            refreshViews()
        End If
        Return localout
    End Function

    Private Sub BTN_ADD_NEW_LOADIMPORTER_Click(sender As Object, e As EventArgs) Handles BTN_ADD_NEW_LOADIMPORTER.Click
        'throw in a new importer...
        Dim ExternalLoadX As New MOD_ExternalLoadImporter.ExternalLoadImporter With {
            .NAME = "Importer " & Project3D.LoadImports.Count + 1
        }
        If HandleLoadImporterFormLaunch(ExternalLoadX) Then
            Project3D.LoadImports.Add(ExternalLoadX)
        End If


    End Sub

    ''' <summary>
    ''' A new load importer of the tab-delimited file that SAP2000 or ETABS exports, whichever item
    ''' was clicked; it joins the project if its form is confirmed.
    ''' </summary>
    Private Sub BTN_ImportTabFile_Click(sender As Object, e As EventArgs) Handles BTN_ImportSAP2000_TAB.Click, BTN_IMPORT_LOADS_ETABS_TAB.Click, BTN_IMPORT_LOADS_SAP.Click, BTN_IMPORT_LOADS_ETABS.Click, BTN_IMPORT_LOADS_ROBOT.Click
        ' The importer of the button's kind: a tab file, or the running program through its API.
        Dim Kinds As Control() = {BTN_IMPORT_LOADS_SAP, BTN_ImportSAP2000_TAB, BTN_IMPORT_LOADS_ETABS, BTN_IMPORT_LOADS_ETABS_TAB, BTN_IMPORT_LOADS_ROBOT}
        Dim ExternalLoadX As New MOD_ExternalLoadImporter.ExternalLoadImporter With {
            .NAME = "Importer " & Project3D.LoadImports.Count + 1,
            .TYPE = Array.IndexOf(Kinds, sender) + 1
        }
        If HandleLoadImporterFormLaunch(ExternalLoadX) Then Project3D.LoadImports.Add(ExternalLoadX)
    End Sub

    Private Sub BTN_ImportDINGO_Click(sender As Object, e As EventArgs) Handles BTN_ImportDingo.Click

        Try
            ' Create and configure the OpenFileDialog
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Title = "Select Dingo CSV File"
            openFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
            openFileDialog.FilterIndex = 1
            openFileDialog.Multiselect = False

            ' Show the dialog and check if user selected a file
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                FileIsBeingOpened = True
                ' Get the selected file path
                Dim selectedFilePath As String = openFileDialog.FileName

                ' The wait cursor is set and DoEvents is called so the cursor shows before the
                ' import blocks the UI thread. Finally resets it on success and on error.
                Application.UseWaitCursor = True
                Application.DoEvents()

                ' Initialize a new project to avoid interference with open projects
                MyProjectFilename = ""

                ' Call the Dingo import procedure with the selected file
                Dim Importer As New MOD_ImportDingo.DingoImporter
                ' The import writes into the open Project3D. If it throws, WrapUpOpenFile and the
                ' success message are skipped and only the error is shown.
                Importer.ImportDingoFileToDaldaDex(selectedFilePath, Project3D)

                ' After successful import, process the file similar to OpenAFile function
                ' Update the caption to reflect the new project
                Dim capText As String = Path.GetFileNameWithoutExtension(selectedFilePath) & ": " & Project3D.GeneralInfo.Name
                ' The caption is the file's base name plus the project name, e.g. Site12.csv with
                ' project "Pier A" gives "Site12: Pier A".
                WrapUpOpenFile(capText)

                ' Show success message
                MessageBox.Show("Dingo file imported successfully!", MyProgName & ": Import Complete",
                              MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Handle any errors during import
            MessageBox.Show("Error importing file: " & ex.Message, MyProgName & ": Import Error",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Reset cursor
            Application.UseWaitCursor = False
        End Try


    End Sub

    Private Sub SPLT_SOILS_ButtonClick(sender As Object, e As EventArgs) Handles SPLT_SOILS.ButtonClick
        ' The soil types editor, as the warnings open it; its OK writes the soils to the project.
        Dim frm As New SoilData(nDesignSection, 1, False)
        frm.ShowDialog()
        If frm.UserHasClickedOK Then
            ResetCalculatedDesignSection(Project3D.DesignSections)
            UpdateGenTreeNow = True
            refreshViews()
        End If
        frm.Dispose()
    End Sub

    Private Sub BTN_SuProfileLists_Click(sender As Object, e As EventArgs) Handles BTN_SuProfileLists.Click
        Dim x = New FRM_SuProfile(Project3D.SuProfiles, -1).getVals
    End Sub

    Private Sub BTN_Calibrate_Click(sender As Object, e As EventArgs) Handles BTN_Calibrate.Click, SPLT_Calibrate.ButtonClick
        Dim GAparameters As New MOD_FitSettlementAnalysis.GeneticParametersSettlementAnalysis
        Dim FITTER As New MOD_FitSettlementAnalysis.LoadTestFittingCalculator
        ' The fit starts from the stage's calculated load-settlement curve, which only a calculation
        ' with settlement analysis on gives, so the sections are calculated first, as the JSON
        ' export does.
        PerformAllCalcs(True)
        ' A Nothing result means the fit did not complete. The fitted soils are shown beside
        ' Project3D.Soils, and the comparison writes the rows the user applies into them.
        Dim x = FITTER.PerformFitForStageWithInSituTestlogic(DesignSections(nDesignSection), DesignSections(nDesignSection).StageCur,
                        Project3D,
                        GAparameters)
        If Not x Is Nothing Then
            MsgBox("Optimization complete", MsgBoxStyle.OkOnly, MyProgName & ": Parameter optimization completed")
            Dim ViewFitSoils = MsgBox("Would you like to review the fitted parameters?", MsgBoxStyle.YesNo, MyProgName & ": Review optimized soils back to model?")
            If ViewFitSoils = vbYes Then
                Dim SoilReview = New FRM_SoilComparison(Project3D.Soils, x)
                If SoilReview.GetVals Then ResetALLDesignSections(DesignSections)
                refreshViews()
            End If
        Else
            MsgBox("Optimization could not me completed due to an error or missing parameters.", MsgBoxStyle.OkOnly, MyProgName & ": Parameter optimization not completed")
        End If
    End Sub

    Private Sub BTN_FitBestBoring_Click(sender As Object, e As EventArgs) Handles BTN_FitBestBoring.Click
        ' As the imports' "Examine best boring fitness": each section with an axial load test is
        ' calculated with every boring, and the borings that fit best are offered for reassignment.
        FHWAcleanupMethodsForBorings.ReassignBoringsOnFittness(Project3D, False)
        refreshViews()
    End Sub

    Private Sub BTN_TipResponseFactors_Click(sender As Object, e As EventArgs) Handles BTN_TipResponseFactors.Click
        Dim ThisTipform = New FRM_TipResponseFactors(nDesignSection, Project3D.DesignSections(nDesignSection).StageCur)
        ' Links are re-examined and views refreshed only when the tip factor form is confirmed.
        If ThisTipform.getVALS Then
            ExamineAllLinks(nDesignSection, Project3D.DesignSections)
            refreshViews()
        End If
    End Sub

    Private Sub BTN_ImportDingoExcel_Click(sender As Object, e As EventArgs) Handles BTN_ImportDingoExcel.Click

        Try
            ' Create and configure the OpenFileDialog
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Title = "Select Dingo Excel File"
            openFileDialog.Filter = "Excel Files (*.xlsx)|*.xlsx|All Files (*.*)|*.*"
            openFileDialog.FilterIndex = 1
            openFileDialog.Multiselect = False

            ' Show the dialog and check if user selected a file
            If openFileDialog.ShowDialog() = DialogResult.OK Then

                FileIsBeingOpened = True
                ' Get the selected file path
                Dim selectedFilePath As String = openFileDialog.FileName

                Application.DoEvents()

                ' Initialize a new project to avoid interference with open projects
                MyProjectFilename = ""

                ' Call the Dingo import procedure with the selected file
                Dim Importer As New MOD_ImportDingo.DingoImporter
                ' If this throws, the caption update and the success message are skipped and the
                ' Catch reports the error.
                Importer.ImportDingoFileExcelToDaldaDex(selectedFilePath, Project3D)

                ' After successful import, process the file similar to OpenAFile function
                ' Update the caption to reflect the new project
                Dim capText As String = Path.GetFileNameWithoutExtension(selectedFilePath) & ": " & Project3D.GeneralInfo.Name
                WrapUpOpenFile(capText)

                ' Show success message
                MessageBox.Show("Dingo file imported successfully!", MyProgName & ": Import Complete",
                              MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Handle any errors during import
            MessageBox.Show("Error importing file: " & ex.Message, MyProgName & ": Import Error",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Reset cursor
            Application.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' The FHWA database (an Access file or a SQL Server connection string), then its project
    ''' browser; the project chosen there is imported into Project3D as the Dingo import does.
    ''' </summary>
    Private Sub btn_ImportFHWAdb_Click(sender As Object, e As EventArgs) Handles btn_ImportFHWAdb.Click

        Try
            Using dbSelector As New FRM_FHWADatabaseSelector()
                If dbSelector.ShowDialog(Me) <> DialogResult.OK Then Exit Sub ' Cancelled
                ' The browser connects with the selected database as it opens and reports its own
                ' connection errors.
                Using browser As New FRM_FHWAProjectBrowser(dbSelector.SelectedConnectionString)
                    If browser.ShowDialog(Me) = DialogResult.OK Then
                        FileIsBeingOpened = True
                        Application.UseWaitCursor = True
                        Application.DoEvents()

                        ' Initialize a new project to avoid interference with open projects
                        MyProjectFilename = ""
                        MOD_ImportFHWAdatabase.ImportFHWAProjectData(browser.SelectedProjectKey, browser.ConnectionString, Project3D)
                        WrapUpOpenFile(Project3D.GeneralInfo.Name)

                        MessageBox.Show("FHWA project imported successfully!", MyProgName & ": Import Complete",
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

    Private Sub BTN_ExportDaldaDextoJSON_Click(sender As Object, e As EventArgs) Handles BTN_ExportDaldaDextoJSON.Click
        Try
            ' Create and configure the SaveFileDialog
            Dim saveFileDialog As New SaveFileDialog()
            saveFileDialog.Title = "Export Deep Foundation Data to JSON file"
            saveFileDialog.Filter = "JSON Files (*.json)|*.json|All Files (*.*)|*.*"
            saveFileDialog.FilterIndex = 1
            saveFileDialog.DefaultExt = "json"

            ' Suggest a default filename based on the current project
            If Not String.IsNullOrEmpty(MyProjectFilename) Then
                Dim suggestedName As String = Path.GetFileNameWithoutExtension(MyProjectFilename)
                saveFileDialog.FileName = suggestedName & ".json"
            Else
                saveFileDialog.FileName = Project3D.GeneralInfo.Name & ".json"
            End If

            ' Show the dialog and check if user selected a location
            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                ' Get the selected file path
                Dim savePath As String = saveFileDialog.FileName

                ' Show wait cursor for large files
                Application.UseWaitCursor = True
                ' Calculations run before export so the JSON holds results for the current inputs.
                ' An error in either step is reported by the Catch below.
                PerformAllCalcs(True)
                Application.DoEvents()
                ' Call the export function
                ExportDaldaDextoJSON.ExportToJSONfile(Project3D, savePath)
            End If

        Catch ex As Exception
            ' Handle any errors during export
            MessageBox.Show("Error exporting to JSON: " & ex.Message, MyProgName & ": Export Error",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Reset cursor
            Application.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Batch import: pick a root folder, choose from the .xlsx files found up to two levels below
    ''' it, pick a target folder, then import each file into Project3D and save it there as
    ''' .DaldaDex.
    ''' </summary>
    Private Sub BTN_DingoImportMult_click(sender As Object, e As EventArgs) Handles BTN_DingoImportMult.Click

        'this section opens a 'dingo' excel sheet...better be preset as the active worksheet

        ' Initialize variables for batch processing
        Dim mainDirectory As String = ""
        Dim targetDirectory As String = ""
        Dim excelFiles As New List(Of String)

        ' Browse for main directory
        Using browseDialog As New FolderBrowserDialog()
            browseDialog.Description = "Select the main directory to search for Excel files"
            browseDialog.ShowNewFolderButton = False

            ' Cancelling any dialog, or confirming an empty selection, exits before any project is
            ' touched. When no .xlsx file is found, the message is shown and the handler still
            ' reaches the loop with an empty list, ending in a summary of zero files.
            If browseDialog.ShowDialog() = DialogResult.OK Then
                mainDirectory = browseDialog.SelectedPath
                ' Search for .xlsx files in main directory and two levels of subdirectories
                SearchForExcelFiles(mainDirectory, excelFiles, 0, 2)

                If excelFiles.Count = 0 Then
                    MessageBox.Show("No Excel files (.xlsx) found in the selected directory or its subfolders.", "No Files Found", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Show file selection dialog
                    Using fileSelectionForm As New FileSelectionForm(excelFiles)
                        If fileSelectionForm.ShowDialog() = DialogResult.OK Then
                            excelFiles = fileSelectionForm.SelectedFiles

                            If excelFiles.Count = 0 Then
                                Exit Sub
                            Else
                                ' Now ask for target directory
                                Using targetBrowseDialog As New FolderBrowserDialog()
                                    targetBrowseDialog.Description = "Select the target directory for exported files"
                                    targetBrowseDialog.ShowNewFolderButton = True

                                    If targetBrowseDialog.ShowDialog() = DialogResult.OK Then
                                        targetDirectory = targetBrowseDialog.SelectedPath
                                        ' Ensure target directory path ends with backslash
                                        If Not targetDirectory.EndsWith("\") Then
                                            targetDirectory += "\"
                                        End If
                                        ' Proceed with batch processing
                                    Else
                                        Exit Sub
                                    End If
                                End Using

                            End If
                        Else
                            Exit Sub
                        End If


                    End Using
                End If

            Else
                Exit Sub
            End If
        End Using


        ' Add a counter and error tracking
        Dim fileCounter As Integer = 0
        Dim errorCount As Integer = 0
        Dim errorFiles As New List(Of String)

        For Each fileX In excelFiles
            ' Each file has its own Try, so a failure is recorded with its message and the loop
            ' moves on. fileCounter only counts files that reached the end of the block.
            Try
                ' Clearing the file name before the import keeps the previous file's path off the
                ' newly imported project until it gets its own target path below.
                MyProjectFilename = ""
                'import the dingo file now
                Dim Importer As New MOD_ImportDingo.DingoImporter
                Importer.ImportDingoFileExcelToDaldaDex(fileX, Project3D)

                Dim fnameX = System.IO.Path.GetFileNameWithoutExtension(fileX)
                Dim capText As String = fnameX & ": " & Project3D.GeneralInfo.Name
                WrapUpOpenFile(capText)
                ' The short waits and DoEvents let the window process pending messages between
                ' import, save and the next file, because the whole batch runs inside a click
                ' handler on the UI thread.
                wait(0.25)
                Application.DoEvents()

                'Export the DaldaDex File
                nDesignSection = 0
                ' nDesignSection was reset to 0 above so the section left selected by the previous
                ' file does not carry into this save.
                Dim fNameExport As String = fnameX & ".DaldaDex"
                MyProjectFilename = targetDirectory & fNameExport
                SaveXMLFileProject(MyProjectFilename) 'save the XML
                wait(0.1)
                Application.DoEvents()

                'increment file counter
                fileCounter += 1

            Catch ex As Exception
                Console.WriteLine("File " & fileX & " issue in automatic generation: " & ex.Message)
                errorCount += 1
                errorFiles.Add(Path.GetFileName(fileX) & " - " & ex.Message)
            End Try
        Next

        ' Show completion message with statistics and error details
        Dim summaryMessage As String = ("Processing completed!" & Environment.NewLine & Environment.NewLine &
                                      $"Successfully imported: {fileCounter} files" & Environment.NewLine &
                                      $"Errors encountered: {errorCount} files")

        If errorFiles.Count > 0 Then
            summaryMessage &= Environment.NewLine & Environment.NewLine & "Files with errors:" & Environment.NewLine &
                             String.Join(Environment.NewLine, errorFiles)
        End If

        MessageBox.Show(summaryMessage,
                       "Processing Complete",
                       MessageBoxButtons.OK,
                       If(errorCount = 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))

    End Sub

    ''' <summary>
    ''' Same flow as BTN_DingoImportMult_click, plus a calculation and a .JSON export next to each
    ''' saved .DaldaDex.
    ''' </summary>
    Private Sub BTN_ImportMultipleDingo_Click(sender As Object, e As EventArgs) Handles BTN_ImportMultipleDingo.Click

        'this section opens a 'dingo' excel sheet...better be preset as the active worksheet

        ' Initialize variables for batch processing
        Dim mainDirectory As String = ""
        Dim targetDirectory As String = ""
        Dim excelFiles As New List(Of String)

        ' Browse for main directory
        Using browseDialog As New FolderBrowserDialog()
            browseDialog.Description = "Select the main directory to search for Excel files"
            browseDialog.ShowNewFolderButton = False

            If browseDialog.ShowDialog() = DialogResult.OK Then
                mainDirectory = browseDialog.SelectedPath
                ' Search for .xlsx files in main directory and two levels of subdirectories
                SearchForExcelFiles(mainDirectory, excelFiles, 0, 2)

                If excelFiles.Count = 0 Then
                    MessageBox.Show("No Excel files (.xlsx) found in the selected directory or its subfolders.", "No Files Found", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Show file selection dialog
                    Using fileSelectionForm As New FileSelectionForm(excelFiles)
                        If fileSelectionForm.ShowDialog() = DialogResult.OK Then
                            excelFiles = fileSelectionForm.SelectedFiles

                            If excelFiles.Count = 0 Then
                                Exit Sub
                            Else
                                ' Now ask for target directory
                                Using targetBrowseDialog As New FolderBrowserDialog()
                                    targetBrowseDialog.Description = "Select the target directory for exported files"
                                    targetBrowseDialog.ShowNewFolderButton = True

                                    If targetBrowseDialog.ShowDialog() = DialogResult.OK Then
                                        targetDirectory = targetBrowseDialog.SelectedPath
                                        ' Ensure target directory path ends with backslash
                                        If Not targetDirectory.EndsWith("\") Then
                                            targetDirectory += "\"
                                        End If
                                        ' Proceed with batch processing
                                    Else
                                        Exit Sub
                                    End If
                                End Using

                            End If
                        Else
                            Exit Sub
                        End If


                    End Using
                End If

            Else
                Exit Sub
            End If
        End Using


        ' Add a counter and error tracking
        Dim fileCounter As Integer = 0
        Dim errorCount As Integer = 0
        Dim errorFiles As New List(Of String)

        For Each fileX In excelFiles
            Try
                MyProjectFilename = ""
                'import the dingo file now
                Dim Importer As New MOD_ImportDingo.DingoImporter
                Importer.ImportDingoFileExcelToDaldaDex(fileX, Project3D)

                Dim fnameX = System.IO.Path.GetFileNameWithoutExtension(fileX)
                Dim capText As String = fnameX & ": " & Project3D.GeneralInfo.Name
                WrapUpOpenFile(capText)
                wait(0.25)
                Application.DoEvents()

                'Export the DaldaDex File
                nDesignSection = 0
                Dim fNameExport As String = fnameX & ".DaldaDex"
                MyProjectFilename = targetDirectory & fNameExport
                SaveXMLFileProject(MyProjectFilename) 'save the XML
                wait(0.1)

                'now export the JSON file for the given Dingo file
                PerformAllCalcs(True)
                Application.DoEvents()


                Dim jFileName As String = targetDirectory & fnameX & ".JSON"
                ExportDaldaDextoJSON.ExportToJSONfile(Project3D, jFileName)
                wait(0.25)

                'increment file counter
                fileCounter += 1

            Catch ex As Exception
                Console.WriteLine("File " & fileX & " issue in automatic generation: " & ex.Message)
                errorCount += 1
                errorFiles.Add(Path.GetFileName(fileX) & " - " & ex.Message)
            End Try
        Next

        ' Show completion message with statistics and error details
        Dim summaryMessage As String = ("Processing completed!" & Environment.NewLine & Environment.NewLine &
                                      $"Successfully processed: {fileCounter} files" & Environment.NewLine &
                                      $"Errors encountered: {errorCount} files")

        If errorFiles.Count > 0 Then
            summaryMessage &= Environment.NewLine & Environment.NewLine & "Files with errors:" & Environment.NewLine &
                             String.Join(Environment.NewLine, errorFiles)
        End If

        MessageBox.Show(summaryMessage,
                       "Processing Complete",
                       MessageBoxButtons.OK,
                       If(errorCount = 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))

    End Sub

    ' Recursive helper function to search for Excel files up to a specified depth
    Private Sub SearchForExcelFiles(directory As String, ByRef fileList As List(Of String), currentDepth As Integer, maxDepth As Integer)
        ' Depth counts from the selected folder. With currentDepth 0 and maxDepth 2 the search
        ' covers the folder, its subfolders and their subfolders, and no deeper. A directory's
        ' files are added before its subfolders are visited, which gives a depth-first order. An
        ' exception in one directory skips it and everything below it, but files already added and
        ' sibling directories are kept.
        Try
            ' Get Excel files in current directory
            Dim currentDirFiles = My.Computer.FileSystem.GetFiles(directory, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsx")
            fileList.AddRange(currentDirFiles)

            ' If we haven't reached max depth, search subdirectories
            If currentDepth < maxDepth Then
                Dim subDirectories = My.Computer.FileSystem.GetDirectories(directory)
                For Each subDir In subDirectories
                    SearchForExcelFiles(subDir, fileList, currentDepth + 1, maxDepth)
                Next
            End If

        Catch ex As UnauthorizedAccessException
            ' Skip directories we don't have access to
            Console.WriteLine($"Access denied to directory: {directory}")
        Catch ex As Exception
            ' Log other errors but continue searching
            Console.WriteLine($"Error accessing directory {directory}: {ex.Message}")
        End Try
    End Sub

    ' Recursive helper function to search for DaldaDex files up to a specified depth
    Private Sub SearchForDaldaDexFiles(directory As String, ByRef fileList As List(Of String), currentDepth As Integer, maxDepth As Integer)
        ' Collects both *.daldadex and *.HELX files, so the batch that uses it also offers .HELX
        ' files. Within each directory the .daldadex matches are listed before the .HELX ones.
        Try
            ' Get .DaldaDex and .HELX files in the current directory
            Dim currentDirFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(
            directory, FileIO.SearchOption.SearchTopLevelOnly, "*.daldadex")

            fileList.AddRange(currentDirFiles)  ' Add the found files to the fileList

            Dim currentDirFiles2 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(
directory, FileIO.SearchOption.SearchTopLevelOnly, "*.HELX")

            fileList.AddRange(currentDirFiles2)  ' Add the found files to the fileList

            ' If we haven't reached the maximum depth, search subdirectories
            If currentDepth < maxDepth Then
                Dim subDirectories = My.Computer.FileSystem.GetDirectories(directory)
                For Each subDir As String In subDirectories
                    SearchForDaldaDexFiles(subDir, fileList, currentDepth + 1, maxDepth)  ' Recursive search in each subdirectory
                Next
            End If

        Catch ex As UnauthorizedAccessException
            ' Skip directories that we cannot access
            Console.WriteLine($"Access denied to directory: {directory}")
        Catch ex As Exception
            ' Log other errors but continue searching
            Console.WriteLine($"Error accessing directory {directory}: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Same depth and error rules as SearchForExcelFiles, for *.HELX files only.
    ''' </summary>
    Private Sub SearchForHelixFiles(directory As String, ByRef fileList As List(Of String), currentDepth As Integer, maxDepth As Integer)
        Try
            ' Get .HELX files in the current directory
            Dim currentDirFiles2 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(directory, FileIO.SearchOption.SearchTopLevelOnly, "*.HELX")

            fileList.AddRange(currentDirFiles2)  ' Add the found files to the fileList

            ' If we haven't reached the maximum depth, search subdirectories
            If currentDepth < maxDepth Then
                Dim subDirectories = My.Computer.FileSystem.GetDirectories(directory)
                For Each subDir As String In subDirectories
                    SearchForHelixFiles(subDir, fileList, currentDepth + 1, maxDepth)  ' Recursive search in each subdirectory
                Next
            End If

        Catch ex As UnauthorizedAccessException
            ' Skip directories that we cannot access
            Console.WriteLine($"Access denied to directory: {directory}")
        Catch ex As Exception
            ' Log other errors but continue searching
            Console.WriteLine($"Error accessing directory {directory}: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens each selected .daldadex or .HELX file, optionally filters by CPT/SPT data, recalculates
    ''' and writes a .JSON file to the target folder. No project file is saved here.
    ''' </summary>
    Private Sub BTN_ImportMultipleDaldaDexandCalibrate_Click(sender As Object, e As EventArgs) Handles BTN_ImportMultipleDaldaDexandCalibrate.Click

        'this section imports 'DaldaDex' files and exports them to JSON

        ' Initialize variables for batch processing
        Dim mainDirectory As String = ""
        Dim targetDirectory As String = ""
        Dim DaldaDexfiles As New List(Of String)

        ' Browse for main directory
        Using browseDialog As New FolderBrowserDialog()
            browseDialog.Description = "Select the main directory to search for .DaldaDex files"
            browseDialog.ShowNewFolderButton = False

            ' As in the Excel batches, finding no files shows a message and ends in a summary of
            ' zero files.
            If browseDialog.ShowDialog() = DialogResult.OK Then
                mainDirectory = browseDialog.SelectedPath
                ' Search for .DaldaDex files in main directory and two levels of subdirectories
                SearchForDaldaDexFiles(mainDirectory, DaldaDexfiles, 0, 2)

                If DaldaDexfiles.Count = 0 Then
                    MessageBox.Show("No Excel files (.DaldaDex) found in the selected directory or its subfolders.", "No Files Found", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Show file selection dialog
                    Using fileSelectionForm As New FileSelectionForm(DaldaDexfiles)
                        If fileSelectionForm.ShowDialog() = DialogResult.OK Then
                            DaldaDexfiles = fileSelectionForm.SelectedFiles

                            If DaldaDexfiles.Count = 0 Then
                                Exit Sub
                            Else
                                ' Now ask for target directory
                                Using targetBrowseDialog As New FolderBrowserDialog()
                                    targetBrowseDialog.Description = "Select the target directory for exported files"
                                    targetBrowseDialog.ShowNewFolderButton = True

                                    If targetBrowseDialog.ShowDialog() = DialogResult.OK Then
                                        targetDirectory = targetBrowseDialog.SelectedPath
                                        ' Ensure target directory path ends with backslash
                                        If Not targetDirectory.EndsWith("\") Then
                                            targetDirectory += "\"
                                        End If
                                        ' Proceed with batch processing
                                    Else
                                        Exit Sub
                                    End If
                                End Using

                            End If
                        Else
                            Exit Sub
                        End If


                    End Using
                End If

            Else
                Exit Sub
            End If
        End Using

        ' Add a counter and error tracking
        Dim fileCounter As Integer = 0
        Dim errorCount As Integer = 0
        Dim errorFiles As New List(Of String)

        ' Every file loads into the one shared Project3D, so each pass replaces the project left
        ' by the previous one, and the window keeps whatever the last pass loaded.
        For Each fileX In DaldaDexfiles
            Try

                MyProjectFilename = fileX
                Dim fnameX = System.IO.Path.GetFileNameWithoutExtension(fileX)
                OpenAFile(fileX)
                wait(0.25)
                ' The unit check runs before the CPT/SPT filters, so a file that is then skipped
                ' may already have been converted in memory.
                If Project3D.GeneralInfo.UnitSystem <> 2 Then
                    'go to english units...
                    Project3D.ModifyUnitsNew(Project3D.GeneralInfo.UnitSystem - 1, 1, UnitConvert, False, False)
                End If
                'if we only export files with CPT data (or blind links) - this is useful when creating an import set only for calibration...
                If ExportDaldaDextoJSON.OnlyIncludeCPTfiles = True Then
                    'if there is no CPT data, we just skip this daldaDex file for export
                    If Not Project3D.HasCPTanalysis() Then
                        ' A skipped file counts neither as processed nor as an error, so the two
                        ' totals in the summary can add up to fewer than the files selected.
                        Continue For
                    End If
                End If
                ' When both flags are set, the CPT-only test runs first, so a file with SPT data
                ' but no CPT data is still skipped.
                If ExportDaldaDextoJSON.OnlyIncludeCPTandSPTfiles = True Then
                    'if there is no CPT or SPT data, we just skip this daldaDex file for export
                    If Not Project3D.HasCPTanalysis() And Not Project3D.HasSPTanalysis() Then
                        Continue For
                    End If
                End If
                Application.DoEvents()
                nDesignSection = 0
                wait(0.1)
                OpenSeesOperator.SkipLateralAnalysisMessages = True
                FixFHWAsoilsBorings(Project3D)  'just apply FWHA patch for all boring anyway...
                PerformAllCalcs(True)
                Application.DoEvents()


                ' The output keeps the source base name with an upper-case .JSON extension, e.g.
                ' target D:\Out\ and source Pile7.daldadex give D:\Out\Pile7.JSON. Sources with the
                ' same base name, from different subfolders or as .daldadex and .HELX, map to the
                ' same output path.
                Dim jFileName As String = targetDirectory & fnameX & ".JSON"
                ExportDaldaDextoJSON.ExportToJSONfile(Project3D, jFileName)


                'increment file counter
                fileCounter += 1

            Catch ex As Exception
                Console.WriteLine("File " & fileX & " issue in automatic generation: " & ex.Message)
                errorCount += 1
                errorFiles.Add(Path.GetFileName(fileX) & " - " & ex.Message)
            End Try
        Next

        ' Show completion message with statistics and error details
        Dim summaryMessage As String = ("Processing completed!" & Environment.NewLine & Environment.NewLine &
                                      $"Successfully processed: {fileCounter} files" & Environment.NewLine &
                                      $"Errors encountered: {errorCount} files")

        If errorFiles.Count > 0 Then
            summaryMessage &= Environment.NewLine & Environment.NewLine & "Files with errors:" & Environment.NewLine &
                             String.Join(Environment.NewLine, errorFiles)
        End If

        MessageBox.Show(summaryMessage,
                       "Processing Complete",
                       MessageBoxButtons.OK,
                       If(errorCount = 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))

    End Sub

End Class
