' Moves project data between XML files and the in-memory project, and prepares the per-user
' working folders. GetSoilsAndBoringsFromXML imports soils and borings from a project file into a
' Project3D_Deep and converts their units. It then either replaces the project's lists or appends
' to them, with fresh soil tags and shifted layer indices. Paired Write/Read routines serialize
' deck, non-helical, helical and design sections: each writer emits a Number child before the
' items, and the helical and design-section readers size their arrays from it, so it must come
' first. ExamineTemporaryFileDirectory builds the working folder tree and stores its paths in
' module-level globals, which CopyDefaultSettingsToDocFolder then uses. GenerateGridFromString
' fills a DataGridView from a string table indexed by column, then row.
Imports MathNet.Numerics.LinearAlgebra
Imports DeepEx
Imports MathNet.Numerics
Imports TriangleNet

Imports MathNet.Numerics.Interpolation
Imports System.Drawing
Imports TopoMarkMapProjections
Imports CBI_Combination
Imports DeepExLinkCsharp
Imports DeepExCloud.MOD_DeepEXcloud
Imports HelixPile.MOD_MapReferences
Imports HelixPile.SectionManipulator
Imports System.Xml
Imports System.Runtime.InteropServices
Imports dxfLib
Imports MathNet.Spatial.Euclidean
Imports DeepEx.MOD_DevReporting
Imports DeepEx.MOD_GeotechUtilities
Imports DeepEx.soilUtilities
Imports DeepEx.MOD_UnitConversion
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports System.IO
Imports Word = Microsoft.Office.Interop.Word
Imports System.ComponentModel
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports Elegant.Ui
Imports System.Windows.Forms

Partial Module MOD_DesignSection

    ''' <summary>
    ''' Reads the file at WorkingDir into fresh lists, converts them to P3's unit system, then
    ''' either replaces P3's soils and borings (replaceOpt) or appends to them. The lists as read
    ''' are treated as 1-based: entry 0 is skipped by every loop and lookup below.
    ''' </summary>
    Sub GetSoilsAndBoringsFromXML(ByRef WorkingDir As String,
                                  ByRef P3 As Project3D_Deep,
                                  Optional ByRef replaceOpt As Boolean = True,
                                  Optional MoveElevations As Boolean = False)
        ' Marks results as stale, since soils and borings are about to change.
        IsCalculated = False

        Dim mynodes1 As XmlNodeList
        Dim cc, cc2 As XmlNode
        Dim version1 As String = ""
        ' mynodes1 holds the nodes found under /HelixProject, and version1 is filled with the
        ' file's Version value when there is one.
        mynodes1 = ReturnXmlNodeList(WorkingDir, "/HelixProject", "Version", version1)
        If version1 <> "" Then
            GetApplicationVersionToDouble(version1)
        End If
        Dim P As New ProjectInformation
        Dim Borings As New List(Of Boring)
        Dim Soils As New List(Of soil)

        For Each cc In mynodes1

            For i2 = 0 To cc.childnodes.count - 1

                Select Case cc.ChildNodes(i2).LocalName
                    Case "GeneralInfo"
                        ' Project info is read from the first child of GeneralInfo, not from the
                        ' element itself.
                        cc2 = cc.ChildNodes(i2).ChildNodes(0)
                        ProjectInfoFromXML(cc2, P)
                    Case "BoringData", "Borings"
                        cc2 = cc.ChildNodes(i2)
                        Boring.ReadBoringsFromXML(cc2, Borings)
                    Case "SoilProperties"

                        cc2 = cc.ChildNodes(i2)
                        ReadSoilsFromXML(cc2, Soils)
                End Select
            Next
        Next

        ' Conversion runs only when the file's unit system differs from P3's; the convertor maps
        ' from the file's system to the project's, and Nothing entries are skipped.
        If P3.GeneralInfo.UnitSystem <> P.UnitSystem Then
            Dim myunit As New UnitConversion
            myunit = DetermineUnitConvertor(P.UnitSystem, P3.GeneralInfo.UnitSystem)

            'modify the units of soils
            For Each mys As soil In Soils
                If Not mys Is Nothing Then
                    ModifyUnits_Soil(mys, myunit, True)
                End If
            Next

            For Each mybor In Borings
                If Not mybor Is Nothing Then
                    mybor.ModifyUnits(myunit, True)
                End If
            Next

        End If

        If MoveElevations Then
            Dim OptionMoveUp As Double
            Try

                ' The offset is P3's first boring's top layer elevation minus the imported one's,
                ' e.g. 100.0 - 95.5 = 4.5, passed as the second offset with the first left at 0.
                ' If either list lacks a boring at index 1, the exception is swallowed and nothing
                ' moves.
                OptionMoveUp = P3.Borings(1).MyLayers(1).EL - Borings(1).MyLayers(1).EL
                Move_Borings(borings, 0.0, OptionMoveUp)
            Catch ex As Exception
            End Try

        End If

        If replaceOpt Then

            ' Replace mode copies the imported lists over P3's, and the soil tag counter is then
            ' set from the highest tag in the new soil list.
            Boring.CopyList(Borings, P3.Borings, True)
            soil.CopyArray(Soils, P3.Soils, True, True)
            Soil.NextItemTagCounter = Soil.GetMaxTagCounter(P3.Soils)

            'fix choices if they point to deleted boring

            Dim bormax = P3.Borings.Count - 1
            ' Design sections may point past the new boring list, so each BoringIndex is clamped
            ' to the last index: index 5 with 3 borings becomes 2. Layer lines are cleared and
            ' custom line mode is turned off.
            For Each r As DesignSection In P3.DesignSections

                r.BoringIndex = Math.Min(r.BoringIndex, bormax)
                r.LayerLines.Clear()
                r.UseCustomLineMode = False

            Next
            Exit Sub
        End If
        ' t1 is the index of the last soil already in P3 before the append, the offset imported
        ' layer indices need. Example: P3 has soils 0 to 4 (t1 = 4); imported soil 1 lands at
        ' index 5, so a layer with LayerIndx 1 becomes 5.
        Dim t1 As Integer = P3.Soils.Count - 1

        For t As Integer = 1 To Soils.Count - 1
            ' Imported soils get new tags so they do not repeat tags already in the project; entry
            ' 0 is not added and keeps its tag.
            Soils(t).TAG = Soil.GetNextTag()
        Next
        P3.Soils.AddRange(Soils.Skip(1)) ' the file's placeholder soil 0 stays out

        'add imported boring(s)
        For t As Integer = 1 To Borings.Count - 1
            ' Layer 0 of each boring is skipped, matching the 1-based layer lists.
            For t2 As Integer = 1 To Borings(t).MyLayers.Count - 1
                Borings(t).MyLayers(t2).LayerIndx += t1

            Next

            P3.Borings.Add(Borings(t).Clone(True, True))

        Next

    End Sub

    ''' <summary>
    ''' Writes an element named GENNAME, with an ID attribute of the same name, and a Number child
    ''' holding the count (-1 when the list is Nothing), then one child per section written by the
    ''' section with its index.
    ''' </summary>
    Sub writeDeckSectionsToXml(ByRef X As XmlWriter, ByRef decksections As List(Of DeckSection),
                            ByRef GENNAME As String)

        X.WriteStartElement(GENNAME)
        X.WriteAttributeString("ID", GENNAME)
        Dim no As Integer = -1
        If decksections IsNot Nothing Then
            no = decksections.Count

            X.WriteElementString("Number", no)

            Dim i As Integer

            For i = 0 To no - 1

                decksections(i).WriteToXML(X, i)


                'write info block
            Next

        Else

            X.WriteElementString("Number", no)


        End If
        X.WriteEndElement()

    End Sub

    ''' <summary>
    ''' H is cleared first, so Number is read but sizes nothing. Only a type of "boxSection" adds a
    ''' new boxgirderSection, and the last entry of H then reads the rest of the element.
    ''' </summary>
    Sub ReadDeckSectionsFromXML(ByRef xL As XmlNode, ByRef H As List(Of DeckSection))
        Dim no As Integer
        H.Clear()
        Dim decksectiontype As String
        For Each xL1 As XmlNode In xL.ChildNodes

            Select Case xL1.LocalName
                Case "Number"
                    no = xL1.InnerText


                Case "DeckSection"
                    For Each xL2 As XmlNode In xL1.ChildNodes
                        Select Case xL2.LocalName
                            Case "type"
                                decksectiontype = xL2.InnerText
                        End Select
                    Next

                    If decksectiontype = "boxSection" Then
                        H.Add(New boxgirderSection("new"))

                    End If

                    H(H.Count - 1).ReadFromXML(xL1)


            End Select

        Next
    End Sub

    ''' <summary>
    ''' Same layout as the deck-section writer: Number is the list count, or -1 for Nothing,
    ''' followed by each section's own XML.
    ''' </summary>
    Sub WritenNonHelicalsectionsToXML(ByRef X As XmlWriter, ByRef nonhelicalsections As List(Of Object),
                            ByRef GENNAME As String)

        X.WriteStartElement(GENNAME)
        X.WriteAttributeString("ID", GENNAME)
        Dim no As Integer = -1
        If nonhelicalsections IsNot Nothing Then
            no = nonhelicalsections.Count

            X.WriteElementString("Number", no)

            Dim i As Integer

            For i = 0 To no - 1

                nonhelicalsections(i).WriteToXML(X, i)


                'write info block
            Next

        Else

            X.WriteElementString("Number", no)


        End If
        X.WriteEndElement()

    End Sub


    ''' <summary>
    ''' Each NonHelicalSection's SectionType integer picks the class to construct, from codes 0, 1,
    ''' 2, 3, 4 and 8; the new object, as the last list entry, reads its own fields from the
    ''' element.
    ''' </summary>
    Sub ReadNonHelicalSectionsFromXML(ByRef xL As XmlNode, ByRef H As List(Of Object))


        Dim no As Integer
        H.Clear()

        For Each xL1 As XmlNode In xL.ChildNodes

            Select Case xL1.LocalName
                Case "Number"
                    no = xL1.InnerText
                Case "NonHelicalSection"
                    Dim sectiontype As Integer
                    For Each xL2 As XmlNode In xL1.ChildNodes
                        Select Case xL2.LocalName
                            Case "SectionType"
                                sectiontype = xL2.InnerText

                        End Select
                    Next
                    If sectiontype = 0 Then
                        H.Add(New ConcreteCirSec("new"))
                    ElseIf sectiontype = 2 Then
                        H.Add(New ConcreteOctaSec("new"))
                    ElseIf sectiontype = 1 Then
                        H.Add(New ConcreteRecSec("new"))
                    ElseIf sectiontype = 8 Then
                        H.Add(New ConcreteCirHoSec("new"))

                    ElseIf sectiontype = 3 Then
                        H.Add(New SteelVarSec("new"))
                    ElseIf sectiontype = 4 Then
                        H.Add(New TimberCirSec("new"))
                    End If

                    H(H.Count - 1).ReadFromXML(xL1)
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Unlike the list writers, Number here is the array's upper bound, not its count: three
    ''' anchors write 2, and the reader's ReDim on that value restores the same bounds. Nothing
    ''' writes -1.
    ''' </summary>
    Sub WriteHelicalsectionsToXML(ByRef X As XmlWriter, ByVal H As Helical_Anchor(), ByRef GENNAME As String)

        X.WriteStartElement(GENNAME)
        X.WriteAttributeString("ID", GENNAME)
        Dim no As Integer = -1
        If H IsNot Nothing Then
            no = H.GetUpperBound(0)

            X.WriteElementString("Number", no)

            Dim i As Integer

            For i = 0 To no

                H(i).WriteToXML(X, i)


                'write info block
            Next

        Else

            X.WriteElementString("Number", no)


        End If
        X.WriteEndElement()

    End Sub


    ''' <summary>
    ''' H is reset and re-created only when Number is met, so Number must precede every
    ''' HelicalSection; Number -1 gives an empty array. Each anchor goes into the slot named by its
    ''' ID attribute, which must lie within 0 to Number.
    ''' </summary>
    Sub ReadHelicalSectionsFromXML(ByRef xL As XmlNode, ByRef H() As Helical_Anchor)


        Dim no As Integer
        Dim index As Integer
        Dim readIndex As Integer
        H = Nothing
        For Each xL1 As XmlNode In xL.ChildNodes

            Select Case xL1.LocalName
                Case "Number"

                    no = xL1.InnerText
                    ReDim H(no)

                Case "HelicalSection"
                    'make a new helical
                    index = xL1.Attributes("ID").InnerText

                    H(index) = New Helical_Anchor()
                    H(index).ReadFromXML(xL1, readIndex)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Number is the upper bound, as for helicals, and D must already hold an array, since
    ''' GetUpperBound is called on it.
    ''' </summary>
    Public Sub WriteAllDesignSectionsToXML(ByRef x As XmlWriter, ByRef D() As DesignSection,
                            ByRef GENNAME As String)
        Dim i As Integer
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", "ALL")

        Dim no As Integer = D.GetUpperBound(0)


        x.WriteElementString("Number", no)

        For i = 0 To no
            D(i).WriteToXml(x, i)
        Next
        x.WriteEndElement()

    End Sub

    ''' <summary>
    ''' D is sized from Number and filled by each section's ID attribute, then each section
    ''' recalculates its loads. Pile types are then adjusted to the build's feature flags.
    ''' </summary>
    Public Sub ReadAllDesignSectionsFromXML(ByRef xL As XmlNode, ByRef D() As DesignSection)
        Dim no As Integer
        Dim index As Integer
        D = Nothing
        For Each xL1 As XmlNode In xL.ChildNodes

            Select Case xL1.LocalName
                Case "Number"
                    no = xL1.InnerText
                    ReDim D(no)

                Case "DesignSection"
                    index = xL1.Attributes("ID").InnerText

                    D(index) = New DesignSection()
                    D(index).ReadFromXML(xL1)

                    Try
                        D(index).CalculateAllLoads()
                    Catch ex As Exception
                        'we may have something weird in the file (e.g. limit state factors)
                        'or... just reading a project file (not a config file)
                        'not high priority, save the weird thing and forget it
                    End Try

            End Select
        Next

        ' The branch depends only on the build flags, not on the file; these loops need D to
        ' exist, i.e. the file must have had a Number element.
        If VersionNonHelical Then
            'if feature has beeen hidden, turn the helical piles to generic ones.
            If Not VersionEnableHelicals Then
                For index = 0 To D.GetUpperBound(0)

                    For i = 0 To D(index).PileSupports.Count - 1
                        If D(index).PileSupports(i).IsHelical() Then
                            D(index).PileSupports(i).MyPile.GeneralType = Pile_1.FoundationType.Generic

                        End If
                    Next

                Next
            End If
        Else
            'turn all of them to helicals. All derived objects should be helicals.
            For index = 0 To D.GetUpperBound(0)

                For i = 0 To D(index).PileSupports.Count - 1
                    If Not D(index).PileSupports(i).IsHelical() Then
                        D(index).PileSupports(i).MyPile.GeneralType = Pile_1.FoundationType.Helical
                        ' Converted piles start from anchor 0, and plate positions are regenerated
                        ' from the project's helical anchor list.
                        D(index).PileSupports(i).MyPile.Index = 0
                        D(index).PileSupports(i).MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)

                    End If
                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Any existing file is deleted first, ignoring failures such as a missing file; the document
    ''' is written as standalone UTF-8, with WriteProjectToXML supplying the body between start and
    ''' end.
    ''' </summary>
    Public Sub SaveXMLFileProject(ByVal myFile1 As String)
        Dim x As XmlTextWriter
        Try
            My.Computer.FileSystem.DeleteFile(myFile1)
        Catch ex As Exception
        End Try
        x = New XmlTextWriter(myFile1, System.Text.Encoding.UTF8)
        x.WriteStartDocument(True)
        WriteProjectToXML(x)
        x.WriteEndDocument()
        x.Close()
    End Sub

    ''' <summary>
    ''' Reads a text file through the numbered file channel nFile and returns its lines, each
    ''' followed by vbNewLine. A missing or empty file leaves text1 Nothing; Nothing compares equal
    ''' to an empty string, so the result is then Nothing too.
    ''' </summary>
    Function FileToString(ByRef MyFileToOpen As String, ByRef nFile As Integer) As String
        '''''READ FILE
        Dim line1 As String
        Dim text1 As String
        If My.Computer.FileSystem.FileExists(MyFileToOpen) Then

            Try

                FileOpen(nFile, MyFileToOpen, OpenMode.Input, OpenAccess.Default)
            Catch ex As Exception
                ' If the open fails, the channel is closed and the open retried once; a second
                ' failure propagates to the caller.
                FileClose(nFile)
                'maybe another operation is using the file
                FileOpen(nFile, MyFileToOpen, OpenMode.Input, OpenAccess.Default)
            End Try

            Do While Not EOF(nFile)
                line1 = LineInput(nFile)
                text1 &= line1 & vbNewLine
            Loop

            Try
                FileClose(nFile)
            Catch ex As Exception
            End Try

        End If

        If text1 <> "" Then
            FileToString = text1
        End If
        Return FileToString
    End Function


    ''' <summary>
    ''' v1 is the file's version as a double. The two checks cannot chain, because neither new
    ''' value, 39 or 40, is tested again.
    ''' </summary>
    Sub CheckASloadCombOldVersion(ByRef v1 As Double)

        If v1 <= 24000208 Then
            'Version 24.0.2.8: DC1 moved from 36 -> 39; DC2 from 37 -> 40
            For Each r As DesignSection In Project3D.DesignSections

                For Each s As Stage In r.Stages
                    If s.SoilCode_Index = 36 Then s.SoilCode_Index = 39 'for old versions
                    If s.SoilCode_Index = 37 Then s.SoilCode_Index = 40
                Next
            Next

        End If
    End Sub


    ''' <summary>
    ''' S is indexed (column, row): row 0 holds column headers and column 0 holds row header texts.
    ''' For S(3, 5) the grid gets 3 columns titled S(1..3, 0) and 5 rows. Without UpdateHeader the
    ''' existing columns are kept, so at least that many must exist.
    ''' </summary>
    Public Sub GenerateGridFromString(ByRef D As DataGridView,
                                      ByRef S(,) As String, ByRef UpdateHeader As Boolean)

        'use a two dump table
        Dim total_column, total_row As Integer
        total_column = S.GetUpperBound(0)
        total_row = S.GetUpperBound(1)
        Dim i, j As Integer
        Dim n_index As Integer


        D.Rows.Clear()
        'start fresh
        If UpdateHeader Then
            D.Columns.Clear()

            For i = 0 To total_column - 1
                D.Columns.Add("col" & i, S(i + 1, 0))
                D.Columns(i).Width = 60
                D.Columns(i).ReadOnly = True
                D.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End If
        ' All rows are added in one call before filling, and user add and delete are turned off so
        ' the grid shows only the table.
        D.Rows.Add(total_row)

        D.AllowUserToAddRows = False
        D.AllowUserToDeleteRows = False

        For i = 1 To total_row
            n_index = i - 1
            D.Rows(n_index).HeaderCell.Value = S(0, i)

            For j = 1 To total_column
                D.Item(j - 1, n_index).Value = S(j, i)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Here column 0 is data too: S(3, 5) gives 4 columns titled S(0..3, 0), and the row headers
    ''' are the numbers 1 to 5 rather than texts from S.
    ''' </summary>
    Public Sub GenerateGridFromString(ByRef D As DataGridView,
                                      ByRef S(,) As String, ByRef UpdateHeader As Boolean, ByVal OptNumberHeaderRow As Boolean)

        'use a two dump table
        Dim total_column, total_row As Integer
        total_column = S.GetUpperBound(0)
        total_row = S.GetUpperBound(1)
        Dim i, j As Integer
        Dim n_index As Integer


        D.Rows.Clear()
        'start fresh
        If UpdateHeader Then
            D.Columns.Clear()

            For i = 0 To total_column 'maybe just leave it empty
                D.Columns.Add("col" & i, S(i, 0))
                D.Columns(i).Width = 60
                D.Columns(i).ReadOnly = True
                D.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End If
        D.Rows.Add(total_row)

        D.AllowUserToAddRows = False
        D.AllowUserToDeleteRows = False

        For i = 1 To total_row
            n_index = i - 1
            D.Rows(n_index).HeaderCell.Value = i.ToString

            For j = 0 To total_column
                D.Item(j, n_index).Value = S(j, i)
            Next
        Next
        D.RowHeadersWidth = 100

    End Sub


    ''' <summary>
    ''' Builds the working folder tree under the user's documents folder, creating only folders that
    ''' are missing, then stores the paths in module-level globals. Any exception shows a message
    ''' box and skips the remaining steps, including those assignments.
    ''' </summary>
    Public Sub ExamineTemporaryFileDirectory()
        Dim b0, b, d As String



        Dim folder = "Backup\"
        Dim folderscratch = "ScratchFiles\"
        Dim folderscratch2 = "calcReport\"
        Dim folderscratch3 = "calcReport\"
        Dim foldersettings = "Settings\"
        Dim folderdefault = "Default\"
        Dim foldergmsh = "GMSH"
        Dim foldeOpenSees = "pyanalysis\"
        Dim foldeOpenSeesLib = "lib\"
        Dim foldercloud = "Cloud"
        Dim foldermaps = "Maps"
        Dim folderPlanImages = "PlanImages"
        Dim folderFEM = "FEM\"

        Try


            b0 = GetDeepEXDocumentsFolder
            b0 &= "\"
            b = b0
            b &= TemporaryFilesDirectory
            FullTemporaryFilesDirectory = b
            WorkDirectory = b
            ' Subfolder names are appended to b directly, so they rely on it ending in a
            ' separator; WorkDirectory is the same path with any trailing backslash removed.
            WorkDirectory = WorkDirectory.TrimEnd("\"c)

            folder = b & folder
            folderscratch2 = b & folderscratch2
            folderscratch = b & folderscratch
            folderscratch3 = b & folderscratch3
            foldersettings = b & foldersettings
            folderdefault = b & folderdefault
            ' GMSH, Cloud, Maps and PlanImages have no trailing backslash; Cloud and Maps get one
            ' when they are stored below.
            foldergmsh = b & foldergmsh
            foldeOpenSees = b & foldeOpenSees
            foldeOpenSeesLib = b & foldeOpenSeesLib
            foldercloud = b & foldercloud
            foldermaps = b & foldermaps
            folderPlanImages = b & folderPlanImages
            folderFEM = b & folderFEM

            If My.Computer.FileSystem.DirectoryExists(b) = False Then
                My.Computer.FileSystem.CreateDirectory(b)
                d = b0
            End If
            If My.Computer.FileSystem.DirectoryExists(folder) = False Then
                My.Computer.FileSystem.CreateDirectory(folder)
                d = b0

            End If

            If My.Computer.FileSystem.DirectoryExists(folderscratch2) = False Then
                My.Computer.FileSystem.CreateDirectory(folderscratch2)
                d = b0

            End If

            If My.Computer.FileSystem.DirectoryExists(foldersettings) = False Then
                My.Computer.FileSystem.CreateDirectory(foldersettings)
                d = b0

            End If
            If My.Computer.FileSystem.DirectoryExists(folderdefault) = False Then
                My.Computer.FileSystem.CreateDirectory(folderdefault)
                d = b0
            End If
            If My.Computer.FileSystem.DirectoryExists(foldergmsh) = False Then
                My.Computer.FileSystem.CreateDirectory(foldergmsh)

            End If
            If My.Computer.FileSystem.DirectoryExists(foldeOpenSees) = False Then
                My.Computer.FileSystem.CreateDirectory(foldeOpenSees)

            End If

            If My.Computer.FileSystem.DirectoryExists(folderFEM) = False Then
                My.Computer.FileSystem.CreateDirectory(folderFEM)
            End If

            If My.Computer.FileSystem.DirectoryExists(folderscratch) = False Then
                My.Computer.FileSystem.CreateDirectory(folderscratch)

                MyScratch.DestinationFolder = folderscratch

                d = b0
            Else
                MyScratch.DestinationFolder = folderscratch
            End If

            ' The tcl8.6 subfolder and its init.tcl copied from the install directory are made
            ' only when lib itself is new.
            If My.Computer.FileSystem.DirectoryExists(foldeOpenSeesLib) = False Then
                My.Computer.FileSystem.CreateDirectory(foldeOpenSeesLib)
                foldeOpenSeesLib &= "tcl8.6\"
                My.Computer.FileSystem.CreateDirectory(foldeOpenSeesLib)

                Dim initfile1 = parentdirectory & "lib\tcl8.6\init.tcl"
                Dim initfile2 = foldeOpenSeesLib & "init.tcl"
                My.Computer.FileSystem.CopyFile(initfile1, initfile2)
                'afterwards we need to amend the init file-> lets do that just before call to OpenSees
            End If


            If My.Computer.FileSystem.DirectoryExists(foldercloud) = False Then
                My.Computer.FileSystem.CreateDirectory(foldercloud)
            End If

            If My.Computer.FileSystem.DirectoryExists(foldermaps) = False Then
                My.Computer.FileSystem.CreateDirectory(foldermaps)

            Else
                If My.Computer.FileSystem.FileExists(foldermaps & "\" & MapReference.MapImageFileName) Then
                    My.Computer.FileSystem.DeleteFile(foldermaps & "\" & MapReference.MapImageFileName)

                End If

            End If

            If My.Computer.FileSystem.DirectoryExists(folderPlanImages) = False Then
                My.Computer.FileSystem.CreateDirectory(folderPlanImages)
            End If

            BackUp_Directory = folder
            ' The calcReport folder is stored as XMLcalcDirectory, and GMSH3Ddirectory shares the
            ' GMSH folder.
            XMLcalcDirectory = folderscratch3
            GMSHdirectory = foldergmsh
            GMSH3Ddirectory = GMSHdirectory
            OpenSeesDIR = foldeOpenSees
            FEMsolutionsDirectory = folderFEM
            graphics3dDIR = b
            DXremoteCheck.GeneralDirectory = foldercloud & "\"
            MapReference.MapDirectory = foldermaps & "\"


        Catch ex As Exception
            MsgBox("Error with temporary directory" & vbNewLine & ex.ToString, , MyProgName & ": Error")

        End Try


        ' Runs even when folder setup failed.
        PerformStabilityCheck = VersionRelease


    End Sub

    ''' <summary>
    ''' Points settingsPath at Default.xml in the documents folder, copying it there from the
    ''' install directory's TXTdata on first use; if the copy fails, the installed file stays in
    ''' use. It reads FullTemporaryFilesDirectory, so ExamineTemporaryFileDirectory must have run
    ''' first.
    ''' </summary>
    Public Sub CopyDefaultSettingsToDocFolder()
        Dim defaultsettings As String
        Dim defaultsettings_parent As String

        defaultsettings = FullTemporaryFilesDirectory & "Settings\Default.xml"
        settingsPath = ParentDirectory & "TXTdata\Default.xml"

        If Not My.Computer.FileSystem.FileExists(defaultsettings) Then
            Try
                defaultsettings_parent = ParentDirectory & "TXTdata\Default.xml"
                My.Computer.FileSystem.CopyFile(defaultsettings_parent, defaultsettings)
                settingsPath = defaultsettings

            Catch ex As Exception
            End Try
        Else
            settingsPath = defaultsettings

        End If


    End Sub



End Module
