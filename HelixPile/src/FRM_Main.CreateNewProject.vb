' Builds a fresh default project and runs the main window's startup and toolbar actions.
' CreateNewProject cuts the design-section array down to one entry and fills it with default
' drawing styles, soils, borings, rebars, design codes, stages, water, supports and one default
' helical pile. When the unit system is 2 or higher it switches bounds and axis labels to metres.
' Unless told to skip, it then hosts a FormMainNew in a new tab. HandleQuickStart first runs
' GetStartupPile to load or ask for the remembered starting pile type, applies that type to the
' first pile, and sends the user's start option to the wizard, a file dialog or a help page. The
' other handlers keep shared state such as grid, snap, autosave and the selected design section in
' step with the interface.
Imports System.Math
Imports HelixPile.MODlibrary
Imports HelixPile.SettingsINI
Imports HelixPile.MOD_DesignSection
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.MODgraphs
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports HelixPile.MODgeometry
Imports HelixPile.MOD_School
Imports HelixPile.MOD_NafStrings
Imports HelixPile.MOD_Section_Patterns
Imports HelixPile.MOD_StringMeasures
Imports HelixPile.MODsoils
Imports HelixPile.MOD_SoilStrata
Imports System.Drawing.Printing
Imports System.CodeDom.Compiler
Imports HelixPile.MOD_LoadCombinations
Imports HelixPile.MOD_Math_Special
Imports HelixPile.MOD_AnchorLibrary
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_DXF
Imports System.IO
Imports System.IO.Directory
Imports HelixPile.My.Resources
Imports HelixPile.MODprojectInfo
Imports Word = Microsoft.Office.Interop.Word
Imports HelixPile.MODunitConversion
Imports HelixPile.MODSTART
Imports HelixPile.MOD_LoadGroups
Imports System.Drawing.Printing.PrinterSettings
Imports System.Drawing.Drawing2D.MatrixOrder
Imports HelixPile.MOD_ecense
Imports HelixPile.ModLanguage
Imports HelixPile.MOD_SpringProperties
Imports HelixPile.MOD_SoilSpringProperty
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_Laterals
Imports HelixPile.MOD_3D_materials
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_3D_Project.Project3D_Deep
Imports HelixPile.MOD_Alignments
Imports HelixPile.MOD_PileSpacingCriteria
Imports System.Threading.Thread
Imports System.Text.RegularExpressions.Regex
Imports System.Xml.XPath
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports HelixPile.MOD_3D_Project.GeneralInfo
Imports HelixPile.Project3D
Imports HelixPile.MODfileSelect
Imports HelixPile.MOD_3Dsurfaces
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_PileSettlementCurve
Imports A2D = Algorithms2D
Imports HelixPile.MOD_PileFins
Imports HelixPile.SettingsGeneral
Imports HelixPile.MOD_FloorConnection
Imports HelixPile.MOD_UserInfo
Imports HelixPile.ModMain
Imports HelixPile.ElementProperties
Imports HelixPile.MODtension
Imports HelixPile.MOD_Pile_Settlement_Acceptance
Imports HelixPile.MOD_PileSettingsPopUp
Imports Word2 = Microsoft.Office.Interop.Word
Imports HelixPile.MOD_UserAuthentication.FormLogin.MODform_Login
Imports Microsoft.Win32
Imports HelixPile.MOD_UserAuthentication.FormLogin
Imports HelixPile.FormMainNew
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports HelixPile.MOD_SoilDataForm
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_PileStrFactors
Imports HelixPile.FRM_START_OPTIONS
Imports Clipper2Lib
Imports HelixPile.MOD_StartUpPileSettings
Imports IdealizedPiecewiseLinear
Imports HelixPile.MOD_PileClass
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steps run in a fixed order: project info and units first, then materials, soils and codes,
    ''' then geometry lists, stages, water and supports, then the pile and its loads. Later calls
    ''' such as SetDefaultSupports, CreateDefaultHelicalPile and the load calculations are passed
    ''' the stages, water and unit system set up earlier. Many steps sit in empty Try blocks, so a
    ''' failure there is skipped silently and construction goes on with whatever was already set.
    ''' Pass SKIP_NEWmdiChild as True to build the data without adding a tab.
    ''' </summary>
    Private Sub CreateNewProject(ByRef DS() As DesignSection, SKIP_NEWmdiChild As Boolean, AllowCodeModeB As Boolean, ByRef P3 As Project3D_Deep)
        Dim I, MyUnits As Integer

        ''This subroutine creates a NEW project, not tied to any previous projects. 
        ''It is a default layout.

        Project3D.PileFinConfigs = New List(Of PileFinConfiguration)
        ' The shared fin configuration list is replaced with an empty one, and its tag counter is
        ' set back to -1 for the new project.
        PileFinConfiguration.CounterNextTag = -1

        ' ReDim Preserve to upper bound 0 keeps only the first element and drops every other
        ' design section.
        ReDim Preserve DS(0)


        DS(0) = New DesignSection
        ' The unit system is read from the newly constructed section. A value of 0 is taken as 1,
        ' so MyUnits is at least 1 and UnitConvert(MyUnits - 1) below never indexes below 0.
        MyUnits = DS(0).ProjectInfo.UnitSystem
        If MyUnits = 0 Then MyUnits = 1
        ResetProjectInfo(DS(0).MyInfo)
        DS(0).MyInfo.UnitSystem = MyUnits

        DS(0).UseCustomLineMode = False
        DS(0).OptionNoTension = True


        ResetProjectInfo(DS(0).ProjectInfo, MyUnits)
        ResetProjectInfo(DS(0).MyInfo, MyUnits)

        Project3D.GeneralInfo = DS(0).MyInfo
        SetNewUnitConversions(UnitConvert)

        DS(0).UseSoilBonds = True


        SetDefaultGlobal(DS(0).GlobalXY, DS(0).MyInfo)

        DS(0).ProjectInfo = DS(0).MyInfo
        DS(0).UseRightWall = False

        DS(0).UserDrivingSide = False
        DS(0).ProblemType = 0


        DS(0).UseCustomResultAxisElevation = False
        DS(0).CustomAxisElevationDifference = 0.0R

        ' Two surface styles are made: index 0 is the ground line with markers, and index 1 is a
        ' thick magenta line without markers. Water and layer lines get one style each.
        ReDim Preserve DS(0).SurfaceSettings(1)
        ReDim Preserve DS(0).WaterSettings(0)
        ReDim Preserve DS(0).LayerLineSettings(0)



        With DS(0).SurfaceSettings(0)
            .MyPen = New Drawing.Pen(Color.Black, 2)
            .BackColor = Color.White
            .ForeColor = Color.Black
            .MarkSize = 5
            .UseBackColor = True
            .MarkStyle = 5
        End With


        With DS(0).SurfaceSettings(1)
            .BackColor = Color.White
            .ForeColor = Color.Magenta
            .MarkSize = 0
            .UseBackColor = False
            .MarkStyle = 0
            .UseLine = True
            ' The pen is built after ForeColor is set inside the With block, so it takes Magenta.
            .MyPen = New Drawing.Pen(.ForeColor, 4)
        End With

        With DS(0).WaterSettings(0)
            .MyPen = New Drawing.Pen(Color.Blue, 2)
            .BackColor = Color.White
            .ForeColor = Color.Black
            .MarkSize = 5
            .UseBackColor = True
            .MarkStyle = 5
        End With

        With DS(0).LayerLineSettings(0)
            .MyPen = New Drawing.Pen(Color.LightGray, 1)
            .MyPen.DashStyle = DashStyle.Dash
            .BackColor = Color.White
            .ForeColor = Color.Black
            .MarkSize = 5
            .UseBackColor = True
            .MarkStyle = 5
        End With


        DS(0).ControlESP = False
        DS(0).UseLoadCombination = False
        DS(0).LoadCombinationIndex = -1
        DS(0).DoNotPerformStructuralDesign = False
        DS(0).ExamineHighSeismicReinfRequire = False

        DS(0).PileSupports.Clear()

        SetDefaultMaterials(MyUnits, P3)

        ResetSoils(P3.GeneralInfo, P3.Soils)
        ResetBorings(P3)
        ' Boring 1 starts at X = 50. In the metric branch below it is moved to X = -20, with its
        ' top and first two layers at elevation 0.
        P3.Borings(1).X = 50.0R


        SetUpUSrebars(P3.Rebars, P3.GeneralInfo.UnitSystem)
        SetUpMETRICrebars(P3.Rebars, P3.GeneralInfo.UnitSystem)

        SetUpDesignCodes()

        Try
            Set_DefaultSoilCodes(SoilCodes)
        Catch ex As Exception

        End Try
        Try
            Reset_SoilCode(UserSoilCodes)
        Catch ex As Exception

        End Try


        Set_SteelDesign_Codes(SteelCodes)
        Set_ConcreteDesign_Codes(ConcreteCodes)

        DS(0).Supports.Clear()
        DS(0).SoilNails.Clear()

        DS(0).WallElements.Clear()
        DS(0).PorePressureLines.Clear()
        DS(0).LayerLines.Clear()
        DS(0).HeelBlocks.Clear()
        DS(0).SoilZones.Clear()
        DS(0).StoneColumns.Clear()

        DS(0).SetNumberOfWalls(0)


        ' Stages are created before water, supports and loads, because those later calls receive
        ' Nstages and the section.
        SetUpDefaultStages(DS(0).Staging(0).S, DS(0).Nstages, DS(0))


        Dim BaseGW = DS(0).Water
        ResetWater(BaseGW, DS(0), Project3D.GeneralInfo)

        SetDefaultSupports(DS(0).PileSupports, DS(0).Nstages, DS(0))


        SetDefaultSurcharges(DS(0))
        SetDefaultLineLoads(DS(0))
        DS(0).BoringIndex = 1

        ' Both lists are emptied right after the default surcharge and line load calls, so the new
        ' section starts with no surcharges or line loads.
        DS(0).Surcharges.Clear()
        DS(0).LineLoads.Clear()

        Try

            ' With MyUnits = 1 this converts from UnitConvert(0) to itself. With MyUnits = 2 it
            ' targets UnitConvert(1).
            DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyUnits - 1))

        Catch ex As Exception

        End Try


        ResetProjectInfo(GeneralInfo, MyUnits)

        SetDefaultConcreteCodes()

        SetDefault_HelicalAnchors(Project3D.HelicalAnchors, MyUnits)

        'we need to set up a pile
        DS(0).PileSupports.Clear()
        ' The pile list is cleared again and exactly one Pile is added, so PileSupports(0) exists
        ' for CreateDefaultHelicalPile and for the load calculations further down.
        DS(0).PileSupports.Add(New Pile)
        CreateDefaultHelicalPile(DS(0).PileSupports(0).MyPile, DS(0))


        ' Plate positions are recomputed once the default pile exists.
        DS(0).UpdateAllPlatePositions(True)


        Try
            ' Only unit systems 2 and above reach this branch. ProjectInfo is reset in those units
            ' and then assigned to MyInfo, so both hold the same values.
            If MyUnits >= 2 Then
                DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyUnits - 1))
                DS(0).ProjectInfo.UnitSystem = MyUnits
                DS(0).MyInfo.UnitSystem = MyUnits
                ResetProjectInfo(DS(0).ProjectInfo, MyUnits)
                DS(0).MyInfo = DS(0).ProjectInfo
            End If

        Catch ex As Exception

        End Try


        Try

            If MyUnits >= 2 Then

                ' Axis titles use metres here and feet in the Else branch.
                DS(0).GlobalXY.Ytitle = "Z" + vbNewLine + "(m)"
                DS(0).GlobalXY.Xtitle = "X (m)"

                ' Every ground-surface point is set to elevation 0. The first point is then moved
                ' to X = -25 to match the left bound set below.
                For I = 0 To DS(0).Stages(0).SurfaceL.GetUpperBound(0)
                    DS(0).Stages(0).SurfaceL(I).Y = 0.0R 'meters

                Next I

                DS(0).Stages(0).SurfaceL(0).X = -25.0R

                ' Metric drawing window: X runs from -25 to 25 and Z from -30 up to 10, with
                ' groundwater 5 below the surface at Z = -5.
                DS(0).ProjectInfo.Right = 25.0R
                DS(0).ProjectInfo.Left = -25.0R
                DS(0).ProjectInfo.Top = 10.0R
                DS(0).ProjectInfo.Bottom = -30.0R
                DS(0).MyInfo = DS(0).ProjectInfo

                DS(0).Stages(0).Water.Z = -5.0R 'meters
                DS(0).Stages(0).Water.Zexc = -5.0R 'meters


                P3.Borings(1).Z = 0.0R 'meters
                P3.Borings(1).X = -20.0R 'meters
                P3.Borings(1).Y = 0.0R
                P3.Borings(1).MyLayers(0).EL = 0.0R 'meters
                P3.Borings(1).MyLayers(1).EL = 0.0R

            Else
                DS(0).GlobalXY.Ytitle = "Z" + vbNewLine + "(ft)"
                DS(0).GlobalXY.Xtitle = "X (ft)"
            End If

            SetDefaultGlobal(DS(0).GlobalXY, DS(0).MyInfo)
            ' Plot extents are copied from ProjectInfo after SetDefaultGlobal runs. In metric the
            ' window therefore becomes -25..25 by -30..10, whatever defaults SetDefaultGlobal
            ' applied.
            DS(0).GlobalXY.Xmax = DS(0).ProjectInfo.Right
            DS(0).GlobalXY.Xmin = DS(0).ProjectInfo.Left
            DS(0).GlobalXY.Ymax = DS(0).ProjectInfo.Top
            DS(0).GlobalXY.Ymin = DS(0).ProjectInfo.Bottom

            DS(0).GlobalXY.UseMinorTickY = True
            DS(0).GlobalXY.UseMinorTickX = True

            ' For unit systems above 1, stages are set up again after the metric surface and water
            ' values have been written.
            If MyUnits > 1 Then
                Dim Lstages = DS(0).Stages()
                SetUpDefaultStages(Lstages, DS(0).Nstages, DS(0))
            End If


        Catch ex As Exception

        End Try


        ' Final pass: the project-wide info and both section info records are reset with the
        ' chosen unit system, so they agree before rebars are set up and loads are calculated.
        Project3D.GeneralInfo.UnitSystem = MyUnits

        ResetProjectInfo(GeneralInfo, MyUnits)
        ResetProjectInfo(DS(0).ProjectInfo, MyUnits)
        ResetProjectInfo(DS(0).MyInfo, MyUnits)

        Try
            OpenDefaultCompany(DS, False)
        Catch ex As Exception

        End Try

        Try
            SetUpUSrebars(Project3D.Rebars, Project3D.GeneralInfo.UnitSystem)
            SetUpMETRICrebars(Project3D.Rebars, Project3D.GeneralInfo.UnitSystem)
        Catch ex As Exception

        End Try



        ' Loads for the single pile are calculated over all stages once the pile, stages, water
        ' and supports exist.
        DS(0).PileSupports(0).MyLoads.CalculateAllLoadsAllStages(DS(0))
        DS(0).PileSupports(0).myLoadsTrap.CalculateAllLoadsAllStages(DS(0), 0)
        DS(0).IncludeInReport = True

        SPT_Analysis_Settings = New SPT_Bearing_Analysis(GeneralInfo)

        Dim TempSettlementPileLT As New PileSettlementAcceptance
        TempSettlementPileLT.SetDefaultCriteria(PileSettlementCriteria, Project3D.GeneralInfo.UnitSystem)


        DS(0).Stages(0).HelicalSettings.PileSTRcode = 3

        ' The interface part runs only when SKIP_NEWmdiChild is False. nDesignSection is set to 0
        ' so the new tab and its hosted form point at the single base section.
        If Not (SKIP_NEWmdiChild) Then
            nDesignSection = 0


            Dim FormMainNew_Deep = New FormMainNew(nDesignSection)

            Try
                DS(nDesignSection).Name = "Base model"
                Dim tabPage = New TabPage(DS(nDesignSection).Name)
                tabPage.Controls.Add(FormMainNew_Deep)
                FormMainNew_Deep.Dock = DockStyle.Fill
                ' The hosted form fills the tab. The tab is added and selected, stored on the
                ' design section as TabContainer, and registered in tabFormHash so the tab can be
                ' mapped back to its form.
                TabControlDesignSection.TabPages.Add(tabPage)
                TabControlDesignSection.SelectTab(tabPage)

                Project3D.DesignSections(nDesignSection).TabContainer = tabPage

                tabFormHash.Add(tabPage, FormMainNew_Deep)
            Catch ex As Exception
                ' Unlike the other steps, a failure while building the tab is shown to the user.
                MessageBox.Show(ex.ToString(), "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Try
                OpenDefaultCompany(Project3D.DesignSections, False)
            Catch ex As Exception

            End Try

            Try
                Update()

            Catch ex As Exception

            End Try


            Try
                Update_TreeALL(Me.TREE_ALL, True, -1, True)

            Catch ex As Exception

            End Try


        End If

    End Sub

    ''' <summary>
    ''' Returns the wizard's result for option 0. For options 1 and 2, and for any other value, it
    ''' returns Nothing, which as a Boolean is False.
    ''' </summary>
    Private Function HandleQuickStart() As Boolean
        ' In release builds the form is disposed when MOD_ecense.MyLicCheck is False.
        If VersionRelease Then
            If Not (MOD_ecense.MyLicCheck) Then
                Me.Dispose()
            End If

        End If


        GetStartupPile()


        'first, see it is non helical or helical

        If VersionEnableHelicals And VersionNonHelical Then
            'need to see if we have saved a type of pile
            'before
            If MyStartUpPileSettings.StartupPileType = -1 Then
                ' When both helical and non-helical versions are enabled, a saved type of -1 sets
                ' GeneralType 1. Any other saved value sets GeneralType 0 and is copied into Type;
                ' for example, a saved 1 gives GeneralType 0 and Type 1.
                Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = 1
            Else
                Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = 0
                Project3D.DesignSections(0).PileSupports(0).MyPile.Type = MyStartUpPileSettings.StartupPileType
            End If
        End If

        Dim Opt As Integer = New FRM_START_OPTIONS().OptSelected
        Select Case Opt
            Case 0
                'call the wizard
                Return HandleWiz(True, True)
            Case 1
                ' Option 1 offers only HELX files, widened to DaldaDex and HELX files in
                ' non-helical versions. The dialog's result is not read here.
                OpenFileDialog1.Filter = "(*.HELX)|*.HELX"
                If VersionNonHelical Then
                    OpenFileDialog1.Filter = "DaldaDex|*DALDADEX;*.HELX"
                End If


                OpenFileDialog1.ShowDialog()
            Case 2
                Dim helpUrl = "http://www.pilesupport.example/en/helical-pile-knowledge-base"
                If VersionNonHelical Then
                    helpUrl = "http://www.pilesupport.example/en/pile-load-tests"
                End If
                ' Option 2 opens a help page through the shell's default handler. Which page opens
                ' depends on VersionNonHelical.
                System.Diagnostics.Process.Start(helpUrl)
        End Select


        Return Nothing
    End Function

    ''' <summary>
    ''' Only non-helical versions consult the settings. If no settings file exists, the user picks a
    ''' type in FRM_StartPileType and it is saved. Otherwise the saved XML is loaded from the
    ''' temporary files folder under the documents folder. If GetVals is False, nothing is stored or
    ''' saved.
    ''' </summary>
    Private Sub GetStartupPile()

        If MyStartUpPileSettings Is Nothing Then
            MyStartUpPileSettings = New StartUpPileSetting
        End If
        If VersionNonHelical Then

            If Not (MyStartUpPileSettings.SetFileExists()) Then
                Dim Frm As FRM_StartPileType
                Frm = New FRM_StartPileType(False,
                                              1)
                If Frm.GetVals Then
                    MyStartUpPileSettings.StartupPileType = Frm.StartPTYPE

                    ' Without helicals enabled, a pick of -1 is replaced by 1 before saving.
                    If Not (VersionEnableHelicals) And
                        MyStartUpPileSettings.StartupPileType = -1 Then
                        'we have a regular release
                        'and we cannot have helicals, reurn at least a base Sheet
                        MyStartUpPileSettings.StartupPileType = 1
                    End If

                    MyStartUpPileSettings.SaveXMLFile()
                    Return
                End If
            Else
                MyStartUpPileSettings.GetFromXML(GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + XMLstartFile)
            End If

        End If


    End Sub
    ''' <summary>
    ''' Grows GeneralCodeModes to four entries (indices 0 to 3) while keeping existing ones, then
    ''' lets GeneralCodeMode.SetDefault fill the array. Any error is ignored.
    ''' </summary>
    Private Sub SetCodeModesTemp()

        Try
            ReDim Preserve GeneralCodeModes(3)

            Dim MyMode = New GeneralCodeMode
            MyMode.SetDefault(GeneralCodeModes)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub btnSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnSettings.Click
        Dim OldLang As Integer = LangNumber
        Dim Frm As New FRM_Settings(False)
        ' When ResetDefault is raised, the current project is saved as Default\Default.HELX under
        ' the temporary files folder and the flag is cleared.
        If ResetDefault Then
            SaveXMLFileProject(FullTemporaryFilesDirectory + "Default\Default.HELX")
            ResetDefault = False
        End If
        Try
            Frm.Dispose()
        Catch ex As Exception

        End Try
        Try
            ' The language list is reselected only when the language number changed while the
            ' settings form was open.
            If OldLang <> LangNumber Then
                listLanguages.SelectedIndex = LangNumber
            End If
        Catch ex As Exception

        End Try
        autosaveTimer.Enabled = AutoSave
        ' Interval is in milliseconds, and AutoSaveTime is in minutes with a floor of 360000 ms.
        ' For example, AutoSaveTime 5 gives 300000, so 360000 is used; 10 gives 600000.
        autosaveTimer.Interval = System.Math.Max(AutoSaveTime * 1000 * 60, 360000)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub btnGRID_Click(sender As System.Object, e As System.EventArgs) Handles btnGRID.Click
        ' The toggle state sets both major grid directions, but only for the current design
        ' section.
        GridOn = btnGRID.Pressed
        Project3D.DesignSections(nDesignSection).GlobalXY.UseMajorGridX = GridOn
        Project3D.DesignSections(nDesignSection).GlobalXY.UseMajorGridY = GridOn
        refreshViews()
    End Sub

    Private Sub btnSNAP_Click(sender As System.Object, e As System.EventArgs) Handles btnSNAP.Click
        SnapOn = btnSNAP.Pressed
    End Sub

    Private Sub btnSnapOption_Click(sender As System.Object, e As System.EventArgs) Handles btnSnapOption.Click
        Dim Frm As New FRM_Snap(Snap)
        Try
            Frm.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpdateCBX_PileSTRmethod()
        CBX_PileSTRmethod.Items.Add("Default settings")
        If PileSTRCodes.Count > 0 Then
            For I = 0 To PileSTRCodes.Count - 1
                CBX_PileSTRmethod.Items.Add(PileSTRCodes(I).Decribe)
            Next I
        End If
        MOD_ecense.MyLicCheck = KpCustom33(2)
    End Sub

    ''' <summary>
    ''' Keeps gmsh.exe and its LICENSE.txt in GMSHdirectory, copied from the GMSH folder under
    ''' ParentDirectory. The executable is copied when missing, and in release builds it is replaced
    ''' when its byte length differs from the installed one. The licence file is copied only when
    ''' missing. Each part has its own Try, so a failed executable copy does not stop the licence
    ''' copy.
    ''' </summary>
    Private Sub CopyApropriateGmshToTemp()


        Dim MID As String
        Try
            MID = GMSHdirectory + "\" + "gmsh.exe"
            If Not (My.Computer.FileSystem.FileExists(MID)) Then
                Is64bit()
                Dim MiD2 = ParentDirectory + "GMSH\" + "gmsh.exe"
                My.Computer.FileSystem.CopyFile(MiD2, MID)
            Else
                If VersionRelease Then
                    Dim MiD2 = ParentDirectory + "GMSH\" + "gmsh.exe"

                    Dim Lenghth As Double = My.Computer.FileSystem.GetFileInfo(MID).Length
                    Dim length2 As Double = My.Computer.FileSystem.GetFileInfo(MiD2).Length
                    If Not (Lenghth = length2) Then
                        Is64bit()
                        My.Computer.FileSystem.DeleteFile(MID)
                        My.Computer.FileSystem.CopyFile(MiD2, MID)
                    End If


                End If
            End If
        Catch ex As Exception

        End Try
        'copy from the installation directory to the global temp
        Try
            MID = GMSHdirectory + "\" + "LICENSE.txt"
            If Not (My.Computer.FileSystem.FileExists(MID)) Then
                Is64bit()
                Dim MiD2 = ParentDirectory + "GMSH\" + "LICENSE.txt"
                My.Computer.FileSystem.CopyFile(MiD2, MID)
            End If
        Catch ex As Exception

        End Try


    End Sub
    Private Sub LST_Sections_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LST_Sections.SelectedIndexChanged
        Dim I As Integer = -1
        Dim I2 As Integer
        Try


            nDesignSection = System.Math.Max(LST_Sections.SelectedIndices(0), 0)
            I = nDesignSection
            I2 = Project3D.DesignSections(I).StageCur
        Catch ex As Exception

        End Try

        If I >= 0 Then

            Try
                UpdateNewGUIdesignSection(Project3D.DesignSections(I), Project3D.DesignSections(I).Stages(Project3D.DesignSections(I).StageCur))


            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Lists each section as "index: name", for example "0: Base model", in array order, so a list
    ''' position equals the section's array index.
    ''' </summary>
    Private Sub Update_DesignSectionList(ByRef L As ListBox, ByRef DS() As DesignSection)
        L.Items.Clear()
        Dim Vall As String
        For I = 0 To DS.GetUpperBound(0)
            Vall = I & ": " & DS(I).Name
            L.Items.Add(Vall)
        Next I
    End Sub

End Class
