' Starts the program and builds its main window. Main turns the first command-line argument into a
' full path and constructs FRM_Main, and that constructor does all of the setup before it shows
' the form modally. Setup covers the install folder, culture, the language list, logging, design
' codes and temporary copies of support files. It then creates a default project, opens either the
' given file or the default template, and fills the ribbon lists from the loaded project. Because
' the constructor ends in ShowDialog, it does not return until the window closes.
' SetParentDirectory must run before the language and file-copy steps, which all build paths on
' ParentDirectory.
Imports DeepEx
Imports GMap.NET.WindowsForms
Imports HelixPile.FileIO
Imports HelixPile.STRUCTURAL_CALCS


Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form


    Public FileIsSaveAs As Boolean = False
    Private recentFiles As List(Of RecentFile) = New List(Of RecentFile)
    Public DynVideoPause As Boolean = True

    ''' <summary>
    ''' Filled in the constructor with the languages found by the localization module, in the order
    ''' of their ids.
    ''' </summary>
    Private WithEvents listLanguages As Elegant.Ui.ComboBox
    ''' <summary>
    ''' Hidden in the constructor for the non-helical build unless helicals are enabled for it.
    ''' </summary>
    Private WithEvents BTN_Helical As Elegant.Ui.Button
    ''' <summary>
    ''' Refilled from the project's borings once the starting file or template has been opened.
    ''' </summary>
    Private WithEvents ListBoringDS As Elegant.Ui.ComboBox

    ''' <summary>
    ''' Sets ParentDirectory and ExeLocation and returns the folder, always ending in a backslash so
    ''' callers can append file names directly.
    ''' </summary>
    Public Function SetParentDirectory() As String
        ' Outside release builds the folder is the current directory of drive C with its last 10
        ' characters removed, so "C:\Dev\HelixPile\bin\Debug" becomes "C:\Dev\HelixPile".
        If VersionRelease = False Then ParentDirectory = CurDir("C"c) : ParentDirectory = ParentDirectory.Substring(0, ParentDirectory.Length - 10)
        If VersionRelease = True Then
            Dim AA() As String
            ReDim AA(1)
            ' Release builds use the folder that holds the running assembly.
            ParentDirectory = (New System.IO.FileInfo(Me.GetType().Assembly.Location)).Directory.ToString
        End If


        'make sure "\" is last character
        If ParentDirectory.Substring(ParentDirectory.Length - 1, 1) <> "\" Then ParentDirectory = ParentDirectory + "\"

        ' The executable path depends on which build is running: one name for the non-helical
        ' build and another for the helical one.
        If VersionNonHelical Then
            ExeLocation = ParentDirectory + "DaldaDex.exe"
        Else
            ExeLocation = ParentDirectory + "HelixPile.exe"
        End If

        Return ParentDirectory
    End Function

    Public Sub InitMyCulture()
        My.Application.ChangeCulture("en-US")
    End Sub

    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub New(MyFileToOpen As String)
        Dim MyWideMessage = ""
        Dim DeepAddInMode = 0
        Dim isCurrentProjectQuickStart As Boolean = False

        ' The ribbon license key is assigned before InitializeComponent creates the ribbon
        ' controls.
        Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-ELEGANTUI-LICENSE-KEY"
        Application.EnableVisualStyles()
        InitializeComponent()

        SetParentDirectory()
        ' These commands refer to toggle and button controls, so they can only be registered after
        ' InitializeComponent has created them.
        DeepCommandManager.AddCommand(New DeepCommand("PushDrawCustomLayer", False, TOG_DrawCustomLayerLine, Nothing))
        DeepCommandManager.AddCommand(New DeepCommand("PushAddPile", False, TOG_ADD_PILE, Nothing))
        DeepCommandManager.AddCommand(New DeepCommand("PushDrawPileCap", False, TOG_PileCap_Draw, Nothing))
        DeepCommandManager.AddCommand(New DeepCommand("PushAddSurcharge", False, btnAddStripSurcharge2, Nothing))


        tabFormHash = New Dictionary(Of TabPage, FormMainNew)
        tabFormHashPlan = New Dictionary(Of TabPage, FRM_DrawPlanNew)
        tabFormHash3D = New Dictionary(Of TabPage, FRM_3DVIEW)


        InitMyCulture()
        SetParentDirectory()

        ' A single space is how Main reports that no file was passed, so it is treated the same as
        ' an empty name.
        If MyFileToOpen = " " Then MyFileToOpen = ""
        listLanguages.Items.Clear()

        ' Language files are located under ParentDirectory, which is why SetParentDirectory has to
        ' run before this.
        MOD_Localization.Lang.initialize(ParentDirectory)
        For Each LangItem In MOD_Localization.Lang.GetLangaugesOrderedById()
            listLanguages.Items.Add(LangItem)
        Next


        ' The culture is set to en-US again after the language list has been built, so number and
        ' date formatting stay en-US whichever language is listed.
        My.Application.ChangeCulture("en-US")


        SetNewUnitConversions(ModMain.UnitConvert)
        SetCodeModesTemp()

        BTN_KnowledgeBase.DefaultLargeImage = BTN_KnowledgeBase.DefaultSmallImage

        ResetResultDataSeriesSettings(DrawResultsSettings, DrawMyResults, 75) 'Check MODgraphs.vb
        Call LoadType.ResetLoadTypeDescriptions(LoadType.LoadType_Describe) 'Reset load types to default
        Dim MyMsg = "Program not licensed. Program will close" + vbCrLf + "Please visit www.pile-software.example and purchase a license."
        ExamineTemporaryFileDirectory()
        ExternalConnectionLoadGenerator.ReadEXElocation()
        AppLog.SetDefaultApplog()

        AppLog.StartFile()
        AppLog.WriteMSG("Version: " + My.Application.Info.Version.ToString)
        AppLog.WriteMSG("Temporary folders directory created: " + FullTemporaryFilesDirectory)
        AppLog.WriteMSG("Copy default settings to doc")
        CopyDefaultSettingsToDocFolder()
        AppLog.WriteMSG("Copy open to temp")
        AppLog.WriteMSG("Copy graphics 3D and create dir")
        CopyGraphics3DfontAndCreateDir()
        AppLog.WriteMSG("Copy appropriate GMSH")
        CopyApropriateGmshToTemp()
        AppLog.WriteMSG("GMSH copied to temp")

        MathReport.setMathFont(MyFontLarge)


        GetInitialStructuralCode()

        ' Passes add-in mode 0 and an empty message along with the log, and keeps the returned
        ' node as the active design code.
        DesignCodeNode = InitialStructuralCodeSettings(DeepAddInMode, MyWideMessage, AppLog, MyDesignCodeStandardCheck)

        SetDesignCodeAdvancedParameters()
        SetDesignCodeNode()
        ' Release builds hide the lateral calculation button, the superstructure ribbon tab and
        ' the structure analysis toggle.
        If VersionRelease = True Then BTN_Calc_Lateral.Visible = False
        If VersionRelease = True Then RibbonMain.TabPages.Remove(RibbonTab_SuperStructure) : TOG_ANALYSIS_STRUCTURE.Visible = False

        ' The window title prefix, made of the program name and assembly version, is kept in Tag
        ' and later joined with "New Project" or the opened file path to form Me.Text.
        Me.Tag = "HelixPile 2026 (" + My.Application.Info.Version.ToString + "): "
        MyProgName = "HelixPile"
        If VersionNonHelical = True Then Me.Tag = "DaldaDex 2026 (" + My.Application.Info.Version.ToString + "): " : MyProgName = "DaldaDex"
        Try
            RibbonMain.Text = "Version: " + My.Application.Info.Version.ToString
            RibbonMain.Tag = "Version: " + My.Application.Info.Version.ToString
        Catch ex As Exception
        End Try

        If VersionRelease = True Then
            ' In release builds without Enable2019, the bearing capacity list is replaced by these
            ' four choices and six c-reduction entries are added.
            If Enable2019 = False Then
                CBX_BearingCapacityEQ.Items.Clear()
                CBX_BearingCapacityEQ.Items.Add("Vesic 1974")
                CBX_BearingCapacityEQ.Items.Add("Meyerhof/ Hansen")
                CBX_BearingCapacityEQ.Items.Add("SPT values(must assign SPT record)")
                CBX_BearingCapacityEQ.Items.Add("CPT Log(must assign CPT log And method)")
                CBX_Creductions.Items.Add("Trilinear c' or Su")
                CBX_Creductions.Items.Add("Single Factor")
                CBX_Creductions.Items.Add("Hyperbolic")
                CBX_Creductions.Items.Add("FHWA GEC8 - CFA piles")
                CBX_Creductions.Items.Add("FHWA GEC10 - Drilled piles, caissons")
                CBX_Creductions.Items.Add("FHWA-AASHTO: Driven Piles")
            End If
        End If


        If VersionRelease Then
            AppLog.WriteMSG("Check for updates")
            Dim SkipUpdate As Boolean
            ' A file named SKIPUPDATE.txt in the install folder turns off the automatic update
            ' check.
            SkipUpdate = My.Computer.FileSystem.FileExists(ParentDirectory + "SKIPUPDATE.txt")
            If SkipUpdate = False Then
                AppLog.WriteMSG("Check for updates")
                Dim NewUpdate As New Deep_Updates
                NewUpdate.AutoCheckUpdates()
            End If
        End If

        If VersionNonHelical = False Then
            BTN_PileSections.Enabled = False
        End If
        If VersionNonHelical And Not VersionEnableHelicals Then
            BTN_Helical.Visible = False
        End If

        Try
            FRM_Reports.defaultTemplate = New ReportTemplate()
        Catch ex As Exception
        End Try

        Exdmvrbychkfil()
        AppLog.WriteMSG("Create default project")
        ' A default project has to exist before the result flags, default project info and lists
        ' below are set, because they all read from Project3D.
        CreateNewProject(Project3D.DesignSections, False, False, Project3D)

        ' Switches on a fixed set of result series by index in the DrawMyResults table that was
        ' reset earlier in the constructor.
        DrawMyResults(24) = True
        DrawMyResults(28) = True
        DrawMyResults(35) = True
        DrawMyResults(36) = True
        DrawMyResults(37) = True
        DrawMyResults(39) = True
        DrawMyResults(40) = True
        DrawMyResults(41) = True
        DrawMyResults(45) = True
        DrawMyResults(46) = True
        SetUpPILEstrCodes(PileSTRCodes)
        SetUpTimberDesignCodes()
        UpdateCBX_PileSTRmethod()


        Me.Tag = "HelixPile 2026 (" + My.Application.Info.Version.ToString + ") :    "
        If VersionNonHelical = True Then Me.Tag = "DaldaDex 2026 (" + My.Application.Info.Version.ToString + "): "
        Try
            RibbonMain.Text = "Version: " + My.Application.Info.Version.ToString
            RibbonMain.Tag = "Version: " + My.Application.Info.Version.ToString

        Catch ex As Exception
        End Try


        Me.Text = Me.Tag.ToString + "New Project"
        ' Opens the default template project. Failures here are ignored so that startup can
        ' continue with the blank project.
        Try
            AppLog.WriteMSG("Copy open default file")
            CopyOpenDefaultFile()
            AppLog.WriteMSG("Copy open default completed")
        Catch ex As Exception

        End Try

        AppLog.WriteMSG("Open default project info")
        ' Copies company and engineer from the default project info into the first design section.
        ' This relies on CreateNewProject having made at least one section, and any error is only
        ' logged.
        Try
            Dim MyProjectInformation As ProjectInformation
            MyProjectInformation = GeneralInfo()


            OpenDefaultProjectInfo(MyProjectInformation)
            Project3D.DesignSections(0).ProjectInfo.Company = GeneralInfo.Company
            Project3D.DesignSections(0).ProjectInfo.Engineer = GeneralInfo.Engineer
        Catch ex As Exception
            AppLog.WriteMSG("Error with default project info")
        End Try
        MyProjectFilename = "" ' V3.2.90
        ' With a file given, only that file is opened. Otherwise country settings are applied and
        ' the quick start runs, and its result later chooses which ribbon tab is shown first.
        Try
            If MyFileToOpen <> "" Then
                OpenAFile(MyFileToOpen) ' V3.2.90
                MyProjectFilename = MyFileToOpen
            Else
                AppLog.WriteMSG("Adjust Country Settings")
                AdjustForCountrySettings()

                isCurrentProjectQuickStart = HandleQuickStart()
            End If
        Catch ex As Exception
            ' An error while opening is shown to the user, and startup goes on with whatever
            ' project is already loaded.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Warning: Error opening file")
        End Try

        If MyFileToOpen = " " Then MyFileToOpen = ""
        If MyFileToOpen <> "" Then
            MyProjectFilename = MyFileToOpen
            Me.Text = Me.Tag.ToString + MyFileToOpen
        End If

        ' The lists are refilled only after the file or template has been opened, so they show the
        ' loaded project's borings, logs, tests and sections.
        Call Update_BoringListElegant(ListBoringDS, Project3D.Borings)
        Call Update_SPTListElegant(CBX_SPTS, Project3D.SPT_Records)
        Call Update_DCPListElegant(CBX_DCP_Index, Project3D.DCP_Records)
        Call Update_CPTListElegant(CBX_CPTs, Project3D.CPTlogs)
        Call Update_LoadTestListElegant(CBX_LoadTest, LoadTestRecords)
        Call Update_LoadTestListElegant(CBX_LateralLoadTest, LoadTestRecordsLat)
        Call Update_TorqueProfileListElegant(CBX_TorqueProfile, TorqueInstallationProfiles)

        Call Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)

        AppLog.WriteMSG("Set default bars")
        Call SetUpAllDefaultRebars(Rebars(), Project3D.GeneralInfo, Project3D)

        ' In release builds the form is disposed when the license check fails.
        If VersionRelease = True Then If MyLicCheck = False Then Me.Dispose()

        ' A quick-start project opens on the results tab; any other project opens on the first
        ' tab.
        If isCurrentProjectQuickStart = False Then
            RibbonMain.CurrentTabPage = RibbonTabPage1
        Else
            RibbonMain.CurrentTabPage = RibbonTab_Results
        End If

        If VersionDemo Then
            CBX_CPTs.Enabled = False
            CBX_SPTS.Enabled = False
            RBTN_Print_Screen.Enabled = False
        End If
        ShowAxes = False
        AppLog.WriteMSG("Focus on program and wrap up msg log")

        ' The startup log is closed before the form is shown.
        AppLog.CloseFile()
        Me.WindowState = FormWindowState.Maximized
        PierComponents.initialize()

        ' Runs the form's modal message loop, which blocks until the window closes.
        MyBase.ShowDialog()

    End Sub
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <STAThread>
    Public Shared Sub Main(ByVal Args() As String)
        Dim MyFileToOpen As String
        Try

            Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-ELEGANTUI-LICENSE-KEY"
        Catch ex As Exception

        End Try
        Try
            MyFileToOpen = (New System.IO.FileInfo(Args(0))).FullName.ToString()
        Catch ex As Exception
            MyFileToOpen = " "
        End Try
        ' The idle handler is attached before the form is built, so it is already active during
        ' the modal loop that the constructor starts.
        AddHandler Application.Idle, AddressOf EnableFormsNoDialogCovers
        Try
            Dim FRM As New FRM_Main(MyFileToOpen)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "DEEP: Error Initializing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' Under Mono, ShowDialog gives the other forms back their Enabled only when the dialog closes, so
    ' a dialog that ends by hiding leaves them disabled. When the program is idle, the open forms
    ' from the last visible modal one onward (those that no visible dialog covers) are enabled again.
    Private Shared Sub EnableFormsNoDialogCovers(sender As Object, e As EventArgs)
        Dim Forms = Application.OpenForms.Cast(Of Form).ToList()
        ' When no visible modal form exists, FindLastIndex returns -1 and Math.Max turns it into
        ' 0, so every open form is enabled again.
        For i = Math.Max(Forms.FindLastIndex(Function(F) F.Visible AndAlso F.Modal), 0) To Forms.Count - 1
            If Not Forms(i).Enabled Then Forms(i).Enabled = True
        Next
    End Sub

    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    Sub CopyOpenDefaultFile()
        Dim MyFilename = ModMain.FullTemporaryFilesDirectory + "Default\Default.HELX"
        Dim OpenFilename As String
        If My.Computer.FileSystem.FileExists(MyFilename) = False Then
            Try
                Dim BadgeNumber As String = (ModMain.ParentDirectory + "TXTdata\Default.HELX")
                ' The shipped path is stored before copying, so if the copy fails the template is
                ' opened straight from the install folder.
                OpenFilename = BadgeNumber
                My.Computer.FileSystem.CopyFile(BadgeNumber, MyFilename)
                OpenFilename = MyFilename
            Catch ex As Exception

            End Try
        Else
            OpenFilename = MyFilename
        End If
        OpenAFile(OpenFilename)
    End Sub

    ''' <summary>
    ''' Asks whether to save before closing, in English unless LangNumber is 1, where the text is
    ''' Italian. Yes saves and backs up, Cancel stops the close, and No closes without saving.
    ''' </summary>
    Private Sub Me_Close(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim MyTitle = ""
            Dim MyMsg = ""
            Dim YNC As Integer
            If LangNumber <> 1 Then
                MyTitle = "Warning: Save project?"
                MyMsg = "Would you like to save the current file before closing?" & vbCrLf
                MyMsg = MyMsg & "(This action will also create a backup file in MyDocuments)"
            Else
                MyTitle = "Attenzione: Salvare il progetto?"
                MyMsg = "Vuoi salvare il file corrente prima di chiuderlo?" & vbCrLf
                MyMsg = MyMsg & "(Questa azione creerà un file di back up in Documenti)."
            End If
            YNC = MsgBox(MyMsg, vbYesNoCancel, MyTitle)
            If YNC = MsgBoxResult.Yes Then

                Call SaveProject()
                Dim LastBS As Integer
                ' The backup takes the name after the last backslash or slash, so "C:\Jobs\Site A.HELX"
                ' is copied to BackUp_Directory as "Site A.HELX" and replaces any earlier backup.
                LastBS = MyProjectFilename.LastIndexOfAny({"\"c, "/"c})
                MyMsg = MyProjectFilename.Substring(LastBS + 1, MyProjectFilename.Length - LastBS - 1)
                MyMsg = BackUp_Directory + MyMsg
                My.Computer.FileSystem.CopyFile(MyProjectFilename, MyMsg, True)
            ElseIf YNC = MsgBoxResult.Cancel Then
                e.Cancel = True
            End If
            ' In license mode 3 with the network flag set, the cloud session is disconnected using
            ' the stored user credentials and activation code.
            If DXremote.LicenseMode = 3 Then
                If DXremote.IsNetWork <> 0 Then
                    DXremote.dcloud.Disconnect(DXremote.UserName, DXremote.Pass, DXremote.actCode)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub ResetProject()
        Call Set_SteelDesign_Codes(SteelCodes)
    End Sub

    ''' <summary>
    ''' Reports 64-bit by the presence of an is64.txt marker file in the install folder, not from
    ''' the running process.
    ''' </summary>
    Private Function Is64bit() As Boolean
        Dim CheckFilename As String
        CheckFilename = (ModMain.ParentDirectory + "is64.txt")
        Is64bit = My.Computer.FileSystem.FileExists(CheckFilename)
    End Function

    ''' <summary>
    ''' Copies the 64-bit or 32-bit solver executable into OpenSeesDIR according to the is64.txt
    ''' marker.
    ''' </summary>
    Private Sub CopyApropriateOpenSeesToTemp()
        Try
            Dim DestinationFilename As String
            Dim OpenSeesExeDir As String
            Dim OpenseesExeX64 As String
            Dim OpenseesExeX32 As String
            Dim SourceFilename As String
            Dim LogicCheck As Boolean

            Dim tcl86tdllX64 As String
            Dim vcruntime140dllX64 As String
            Dim tcl86tdllOsees As String
            Dim vcruntime140dllOsees As String

            DestinationFilename = ModMain.OpenSeesDIR + "OpenSees.exe"
            LogicCheck = Is64bit()
            OpenseesExeX64 = (ModMain.ParentDirectory + "OpenSeesX64\OpenSees.exe")
            OpenseesExeX32 = (ModMain.ParentDirectory + "OpenSeesX32\OpenSees.exe")

            If LogicCheck Then
                SourceFilename = OpenseesExeX64
            Else
                SourceFilename = OpenseesExeX32
            End If
            ' A copy that already exists is replaced only when its size differs from the source,
            ' so an unchanged file is left alone.
            If My.Computer.FileSystem.FileExists(DestinationFilename) = False Then
                My.Computer.FileSystem.CopyFile(SourceFilename, DestinationFilename)
            Else
                Dim SourceInfo As New System.IO.FileInfo(DestinationFilename)
                Dim DestInfo As New System.IO.FileInfo(SourceFilename)
                If SourceInfo.Length <> DestInfo.Length Then
                    My.Computer.FileSystem.DeleteFile(DestinationFilename)
                    My.Computer.FileSystem.CopyFile(SourceFilename, DestinationFilename)
                End If
            End If

            'copy tcl86t.dll
            tcl86tdllX64 = (ModMain.ParentDirectory + "OpenSeesX64\tcl86t.dll")
            vcruntime140dllX64 = (ModMain.ParentDirectory + "OpenSeesX64\vcruntime140.dll")
            tcl86tdllOsees = (ModMain.OpenSeesDIR + "tcl86t.dll")
            vcruntime140dllOsees = (ModMain.OpenSeesDIR + "vcruntime140.dll")
            If My.Computer.FileSystem.FileExists(tcl86tdllOsees) = False Then
                My.Computer.FileSystem.CopyFile(tcl86tdllX64, tcl86tdllOsees)
            End If
            'copy vcruntime140.dll
            If My.Computer.FileSystem.FileExists(vcruntime140dllOsees) = False Then
                My.Computer.FileSystem.CopyFile(vcruntime140dllX64, vcruntime140dllOsees)
            End If

        Catch ex As Exception
            ' Any copy error is shown to the user instead of stopping startup.
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the 3D graphics folder under the documents folder and copies into it each file from
    ''' the install folder's 3dgraphics directory that is not already there. Files that already
    ''' exist are kept as they are, and errors are ignored.
    ''' </summary>
    Public Sub CopyGraphics3DfontAndCreateDir()
        Try
            Dim My3jgraphicsDir = GetDeepEXDocumentsFolder() + "\" + ModMain.TemporaryFilesDirectory + "3dgraphics\"
            AppLog.WriteMSG("File directory: " & My3jgraphicsDir)
            If My.Computer.FileSystem.DirectoryExists(My3jgraphicsDir) = False Then
                My.Computer.FileSystem.CreateDirectory(My3jgraphicsDir)
            End If

            Dim FileList = (My.Computer.FileSystem.GetFiles(ModMain.ParentDirectory + "\3dgraphics\")).ToList
            Dim SourceFIle As String
            Dim DestFile As String
            If FileList IsNot Nothing Then
                For Each SourceFIle In FileList
                    Dim lastSeparatorIndex As Integer
                    lastSeparatorIndex = SourceFIle.LastIndexOf(IO.Path.DirectorySeparatorChar)
                    ' The destination name is the part of the source path after its last directory
                    ' separator, joined to the documents graphics folder.
                    DestFile = My3jgraphicsDir & SourceFIle.Substring(lastSeparatorIndex + 1, SourceFIle.Length - lastSeparatorIndex - 1)
                    If My.Computer.FileSystem.FileExists(DestFile) = False Then
                        Dim SCFL As String = SourceFIle
                        Dim DsFIL As String = DestFile
                        My.Computer.FileSystem.CopyFile(SCFL, DsFIL)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub


End Class
