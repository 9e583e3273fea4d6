' Builds, imports and saves extruded structure models. Geometry comes either from lat-long vertex
' and triangle lists (ImportFromDXF) or from a set of text files sharing one base path
' (ImportFromUnityFiles, run for each footprint file by ImportFromFolder). Both import paths
' project the vertices and consolidate the mesh. They then drop triangles flagged by
' MarkDuplicateTriangles and derive slab and basement suggestions, normals, clear heights,
' pressures, walls and surcharges, in that order. Structures in a list are matched by an
' identifier string, which is also used to skip repeats on import. Lists are written to XML as one
' file or split across numbered files, and are read back file by file.
Imports System.Xml
Imports HelixPile.ModMain
Partial Module MOD_ExtrudedStructure
    ''' <summary>
    ''' A class providing a <see langword="3D"/> geometric view related to the isolated structure:
    ''' building, bridge, wind farm <see langword="parc"/> or any solid above the ground surface
    ''' can be modeled using a structure extruded from a certain <see cref="FootPrint"/> 
    ''' which is represented by a <see cref="ProjectArea"/> containing a convex or concave polygon
    ''' implemented as one of different geometric spline Seg4City. A structure can be as well be extruded
    ''' from a certain <see cref="Mesh"/> imported into the HelixPile program.
    ''' </summary>
    Partial Public Class ExtrudedStructure
        ''' <summary>
        ''' A <see langword="string"/> representing the name of the extruded structure
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Identifier compared by ReturnIndexFromList, ReturnFromList and ExistsInList;
        ''' ImportFromUnityFiles takes it from the text between the last parentheses of the base
        ''' file path.
        ''' </summary>
        Public GoogleID As String
        Public Mesh As GeometryLib.SerializableMeshInfo
        Public FootPrint As New ProjectArea
        Public BaseEL As Double
        Public VertLatLong As New List(Of NODE)
        Public VertProj As New List(Of NODE)
        Public Triangles As New List(Of MeshTriangle)
        Public Walls As New List(Of ExtrudedWall)
        ''' <summary>
        ''' Slab thickness; ImportFromDXF and ImportFromUnityFiles multiply it by the first concrete
        ''' unit weight to get the slab pressure, e.g. 3.0 × 0.15 = 0.45.
        ''' </summary>
        Public Tslab As Double = 3.0
        ''' <summary>
        ''' qLL, qDL, Hfloor, gWall, tWall and Tslab are overwritten by SetDefaultLoads at the start
        ''' of each import, so these initial values only hold for structures that are never
        ''' imported.
        ''' </summary>
        Public qLL As Double = 0.04
        Public qDL As Double = 0.125
        Public Hfloor As Double = 14
        Public gWall As Double = 0.15
        Public tWall As Double = 1.0
        Public MyDetect As New DetectionPath
        Public TopEL As Double
        ''' <summary>
        ''' Initialised to -1 here; the shown code does not change it.
        ''' </summary>
        Public Deactivate As Integer = (-1)
        ''' <summary>
        ''' Shared, so the setting applies to every ExtrudedStructure at once.
        ''' </summary>
        Public Shared ShowAlertStatusColor As Boolean
        Public KeepExternalWalls As Boolean
        Public AveLocation As New NODE(False)
        Public Radius As Double 'Average Radius about the contours
        Public BasementH As Double = 0.0
        Public UseUserSpecifiedFootingPressure As Boolean
        Public qFOOT As Double
        Public UseUserSpecifiedSlabPressure As Boolean
        Public qSLAB As Double
        ''' <summary>
        ''' Shared across all instances, not kept per structure.
        ''' </summary>
        Public Shared qMax As Double = 0.0
        Public BuildingType As Integer
        '0 - Concrete, 1 - Steel, 2 - Wood
        ' 3 - Wall bearing
        Public Const BuildingType_Concrete = 0
        Public Const BuildingType_Steel = 1
        Public Const BuildingType_Timber = 2
        Public Const BuildingType_WallBearing = 3
        '- 0 - Use Calculated Settlements on the basis of Susa et al 2019, triangle by triangle,
        '--1 -  use Imposed Uniform Displacements
        Public DamageAnalysisMode As Integer
        Public DSindex As Integer
        Public eCrit As Double = 0.003
        ''' <summary>
        ''' Starts at -1, a value that cannot be a valid list index.
        ''' </summary>
        Public ExtWallCritMatIndex As Integer = (-1)
        Public WallDamageResults As New List(Of BuildingWallSettlementResults)
        Public WallDamageSummary As New Building_SettlementDamage
        Public DamageStageCosts As New List(Of BuildingDamageCost)
        Public CategoryScore As New BuildingScoreClassification
        Public BasicDisplacementLimits As New BuildingDamageActionLevelLimitSet
        Public StrainActionLimits As New StrainRecommendationMonitoringCategoryList
        Public AlertStatus As New ExtrudedStructureAlertStatus
        Public ListOfBaseTriangles As New List(Of Integer)
        ''' <summary>
        ''' A new structure starts with footprint type 0.
        ''' </summary>
        Public Sub New()
            FootPrint.Type = 0
        End Sub
        ''' <summary>
        ''' Linear scan that returns the position of the first structure whose identifier equals
        ''' IDtoMatch, or -1 when none matches.
        ''' </summary>
        Public Shared Function ReturnIndexFromList(ByRef L As List(Of ExtrudedStructure), ByRef IDtoMatch As String) As Integer
            Dim i1 As Integer = (-1)
            For Each A As ExtrudedStructure In L
                i1 += 1
                If A.GoogleID = IDtoMatch Then
                    Return i1
                End If
            Next
            Return (-1)
        End Function
        ''' <summary>
        ''' Same scan as ReturnIndexFromList but returns the structure itself, or Nothing when no
        ''' identifier matches.
        ''' </summary>
        Public Shared Function ReturnFromList(ByRef L As List(Of ExtrudedStructure), ByRef IDtoMatch As String) As ExtrudedStructure
            Dim i1 As Integer = (-1)
            For Each A As ExtrudedStructure In L
                i1 += 1
                If A.GoogleID = IDtoMatch Then
                    Return A
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' The lat-long vertices are projected with the shared Project3D.GeneralInfo rather than
        ''' MyI, and the triangle list is cloned first, so the caller's triangles2 is not modified
        ''' by the steps below.
        ''' </summary>
        Public Sub ImportFromDXF(ByRef baseFILE As String, ByVal OptSmartGenBasementAndSlab As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef latlongvectors As List(Of NODE), ByRef triangles2 As List(Of MeshTriangle), ByRef vectors As List(Of NODE))
            Dim LL = latlongvectors
            Dim T2 = MeshTriangle.CloneBasic(triangles2)
            Dim VV = GenerateProjectVertices(LL, Project3D.MapRef.RefLatitude, Project3D.MapRef.RefLongitude, Project3D.GeneralInfo)
            SetDefaultLoads(MyI) 'This message loads the default settings

            If LL IsNot Nothing And T2 IsNot Nothing Then
                For Each V As NODE In VV
                    AveLocation.X += V.X
                    AveLocation.Y += V.Y
                Next
                ' VV(0) is read, so at least one projected vertex is needed here; the average X
                ' and Y are plain means of all vertices, while Z is taken from the first vertex
                ' only.
                AveLocation.Z = VV(0).Z
                AveLocation.X = AveLocation.X / VV.Count
                AveLocation.Y = AveLocation.Y / VV.Count
                ConsolidateMesh(VV, LL, T2)

                ' Only triangles whose marker is zero or negative are kept; any triangle with a
                ' positive marker is removed from Triangles.
                Dim K = MarkDuplicateTriangles(Triangles)
                Dim UnUsedTriangles1 As New List(Of MeshTriangle)
                For i = 0 To Triangles.Count - 1
                    If K(i) <= 0 Then UnUsedTriangles1.Add(Triangles(i))
                Next
                Triangles = UnUsedTriangles1

                ' The elevations must be set before the suggestions below, because both of them
                ' work from TopEL - BaseEL.
                SetBaseAndTopElevations()
                'Suggest the slab thickness
                If OptSmartGenBasementAndSlab = True Then
                    BasementH = SuggestedBasementHeight(MyI)
                    Tslab = SuggestedSlabThickness(MyI)
                End If
                CalculateNormals()
                GenerateTriangleClearHeights()
                ' Slab pressure is the slab thickness times the unit weight of the first concrete
                ' entry, and it is set only after Tslab may have been replaced by the suggestion.
                Dim qslab = Tslab * P3.Concrete(0).g
                SetVerticalPressuresOnTriangles(qslab)
                GenerateExtudedWalls(MyI)
                SetUniformSurchargesForNonWallTriangles(MyI)
                SetAverageLocationAndRadius()
            End If
        End Sub
        ''' <summary>
        ''' Expects baseFILE to look like "folder\Name (ID)": it reads the suffixed files
        ''' _Serialized.v, _FootprintUnity.v, _GeomeshUnity.v and _TriUnity.v that share this base
        ''' path.
        ''' </summary>
        Public Sub ImportFromUnityFiles(ByRef baseFILE As String, ByVal OptSmartGenBasementAndSlab As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim FNAME = baseFILE & "_Serialized.v"
            Mesh = GeometryLib._3DOBj.MeshUndump(FNAME)
            SetDefaultLoads(MyI)
            FNAME = baseFILE & "_FootprintUnity.v"
            Dim LL As List(Of NODE)
            Dim TT As List(Of MeshTriangle)
            Dim K = baseFILE.LastIndexOf("\")
            Dim L = baseFILE.LastIndexOf("(")
            ' Name is the text between the last backslash and the last "(", minus the one
            ' character just before "("; for "C:\d\Tower (ab12)" it gives "Tower", and the ID
            ' below gives "ab12".
            Name = baseFILE.Substring(K + 1, L - K - 2)
            K = L
            L = baseFILE.LastIndexOf(")")
            GoogleID = baseFILE.Substring(K + 1, L - K - 1)

            If My.Computer.FileSystem.FileExists(FNAME) Then FootPrint.ReadFromTextFile(FNAME)
            FNAME = baseFILE & "_GeomeshUnity.v"
            ' Missing files leave LL or TT as Nothing, and then the whole geometry step below is
            ' skipped; ReadVerticesLatLong also sets BaseEL and TopEL from the raw Z values.
            If My.Computer.FileSystem.FileExists(FNAME) Then LL = ReadVerticesLatLong(MyI, FNAME)
            FNAME = baseFILE & "_TriUnity.v"
            If My.Computer.FileSystem.FileExists(FNAME) = True Then TT = ReadTriangleNodes(FNAME)
            If LL IsNot Nothing And TT IsNot Nothing Then
                ' Unlike ImportFromDXF, this path projects with MyI and does not recompute
                ' elevations or the average location before the suggestions, so the suggestions
                ' use the BaseEL and TopEL taken from the lat-long file.
                Dim VV = GenerateProjectVertices(LL, Project3D.MapRef.RefLatitude, Project3D.MapRef.RefLongitude, MyI)
                ConsolidateMesh(VV, LL, TT)

                Dim K2 = MarkDuplicateTriangles(Triangles)
                Dim UnUsedTriangles1 As New List(Of MeshTriangle)
                For i = 0 To Triangles.Count - 1
                    If K2(i) <= 0 Then UnUsedTriangles1.Add(Triangles(i))
                Next
                Triangles = UnUsedTriangles1

                'Suggest the slab thickness
                If OptSmartGenBasementAndSlab = True Then
                    BasementH = SuggestedBasementHeight(MyI)
                    Tslab = SuggestedSlabThickness(MyI)
                End If
                CalculateNormals()
                GenerateTriangleClearHeights()
                Dim qslab = Tslab * P3.Concrete(0).g
                SetVerticalPressuresOnTriangles(qslab)
                GenerateExtudedWalls(MyI)
                SetUniformSurchargesForNonWallTriangles(MyI)
                SetAverageLocationAndRadius()
            End If
        End Sub
        ''' <summary>
        ''' Projects the lat-long points and appends them as topographic points; with
        ''' OptResetSurface set, any existing points are cleared first.
        ''' </summary>
        Public Shared Sub ImportPointsToSurface3D(ByRef latlongvectors As List(Of NODE), ByRef S As Surface3D, ByVal OptResetSurface As Boolean)
            Dim VV = GenerateProjectVertices(latlongvectors, Project3D.MapRef.RefLatitude, Project3D.MapRef.RefLongitude, Project3D.GeneralInfo)
            If OptResetSurface = True AndAlso S.TopoPoints IsNot Nothing Then S.TopoPoints.Points.Clear()
            ' A point collection is created only when there is at least one point to add; with no
            ' points the loop below does nothing.
            If S.TopoPoints Is Nothing AndAlso VV.Count > 0 Then S.TopoPoints = New ValriLix.TopoPointCollection
            For Each V In VV
                S.TopoPoints.AddTopoPoint(New ValriLix.Entities.sTopoPoint With {
                    .x = V.X, .y = V.Y, .z = V.Z
                    })
            Next
        End Sub
        ''' <summary>
        ''' For UnitSystem 1 or lower the first set of values stays in force; above 1 the loads are
        ''' scaled by the convertor's S factor and the geometric defaults are replaced.
        ''' </summary>
        Public Sub SetDefaultLoads(ByRef MyI As ProjectInformation)
            qLL = 0.04
            qDL = 0.1
            Hfloor = 14
            gWall = 0.15
            tWall = 1.0
            Tslab = 3.0
            If MyI.UnitSystem > 1 Then
                Dim CC = ModMain.DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1))
                qLL = 5.0 * CC.S
                qDL = 10.0 * CC.S
                Hfloor = 3.2
                tWall = 0.35
                ' In this branch the wall unit weight is taken from the first concrete entry of
                ' the shared project.
                gWall = Project3D.Concrete(0).g
                Tslab = 1.0
            End If
        End Sub
        ''' <summary>
        ''' For each file ending in _FootprintUnity.v, its 17-character suffix is removed to get the
        ''' base path used by ImportFromUnityFiles.
        ''' </summary>
        Public Shared Sub ImportFromFolder(ByRef MyFolder As String, ByRef B As List(Of ExtrudedStructure), ByVal OptGenBasements As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim EXT = ".v"
            Dim files = IO.Directory.GetFiles(MyFolder, "*" & EXT)
            Dim FAILEDIMPORTS As New List(Of String)
            For Each FILE In files
                If FILE.EndsWith("_FootprintUnity.v") = True Then
                    Dim baseFileName = FILE.Substring(0, FILE.Length - 17)
                    Dim ES As ExtrudedStructure
                    Try
                        ES = New ExtrudedStructure
                        ES.ImportFromUnityFiles(baseFileName, OptGenBasements, MyI, P3)
                        ' A structure whose identifier is already in B is not added, so the first
                        ' import of an ID wins.
                        If ExistsInList(ES.GoogleID, B) = False Then B.Add(ES)
                    Catch ex As Exception
                        ' Each failure is caught on its own, so one bad file set does not stop the
                        ' rest of the folder; the error text is only kept in this local list.
                        FAILEDIMPORTS.Add(ex.ToString)
                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Each line is read as "lat,long,z" and stored with X = longitude and Y = latitude; a line
        ''' that fails to parse ends the reading silently and keeps the lines already read.
        ''' </summary>
        Public Function ReadVerticesLatLong(ByRef MyI As ProjectInformation, ByRef FNAME As String) As List(Of NODE)
            Dim LL As New List(Of NODE)
            Dim fr = FreeFile()
            FileSystem.FileOpen(fr, FNAME, OpenMode.Input)
            Try
                While Not EOF(fr)
                    Dim strline = LineInput(fr)
                    Dim S = strline.Split(",")
                    Dim P = New NODE(False)
                    P.X = CDbl(S(1)) 'Long
                    P.Y = CDbl(S(0)) 'Lat
                    P.Z = CDbl(S(2))
                    LL.Add(P)
                End While
                If MyI.UnitSystem = 1 Then
                    For i = 0 To LL.Count - 1
                        ' For UnitSystem 1 the Z values are divided by ft_m.
                        Dim HZ = LL(i).Z / ft_m
                        SetNodeZ(LL(i), HZ)
                    Next
                End If
            Catch ex As Exception
            End Try
            If LL.Count > 0 Then
                ' BaseEL and TopEL are set here as a side effect: they become the minimum and
                ' maximum Z of the lines that were read.
                BaseEL = LL(0).Z
                TopEL = LL(0).Z
                For Each V In LL
                    BaseEL = Math.Min(BaseEL, V.Z)
                    TopEL = Math.Max(TopEL, V.Z)
                Next
            End If
            FileClose(fr)
            Return LL
        End Function
        ''' <summary>
        ''' Scans VertProj for its lowest and highest Z; when VertProj is empty, BaseEL and TopEL
        ''' are left unchanged.
        ''' </summary>
        Public Sub SetBaseAndTopElevations()
            If VertProj.Count > 0 Then
                BaseEL = VertProj(0).Z
                TopEL = VertProj(0).Z
                For Each V In VertProj
                    BaseEL = Math.Min(BaseEL, V.Z)
                    TopEL = Math.Max(TopEL, V.Z)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Each line is read as "n1,n2,n3" node indices; as in ReadVerticesLatLong, a parse error
        ''' stops the reading and keeps the triangles read so far.
        ''' </summary>
        Public Function ReadTriangleNodes(ByRef FNAME As String) As List(Of MeshTriangle)
            Dim TT As New List(Of MeshTriangle)
            Dim fr = FreeFile()
            FileSystem.FileOpen(fr, FNAME, OpenMode.Input)
            Try
                While Not EOF(fr)
                    Dim strline = LineInput(fr)
                    Dim S = strline.Split(",")
                    Dim MT As New MeshTriangle
                    MT.N1 = CInt(S(0))
                    MT.N2 = CInt(S(1))
                    MT.N3 = CInt(S(2))
                    TT.Add(MT)
                End While
            Catch ex As Exception
            End Try
            FileClose(fr)
            Return TT
        End Function
        Public Function SuggestedBasementHeight(ByRef MyI As ProjectInformation) As Double
            'We will here use the worst case scenario of the maximum depth
            Dim H = New Double(3) {}
            Dim Ht = New Double(3) {}
            ' The height bands are paired with basement depths; the first band whose limit is at
            ' least TopEL - BaseEL wins, e.g. 100 falls in the 150 band and gives 24, 15 gives 0,
            ' and anything above 250 gives 35.
            H(0) = 20.0 : H(1) = 90 : H(2) = 150 : H(3) = 250.0
            Ht(0) = 0.0 : Ht(1) = 10.0 : Ht(2) = 24 : Ht(3) = 35.0
            ' For UnitSystem above 1, the band limits and the results are both multiplied by ft_m.
            If MyI.UnitSystem > 1 Then
                For i = 0 To H.GetUpperBound(0)
                    H(i) *= ft_m
                    Ht(i) *= ft_m
                Next
            End If
            Dim T = TopEL - BaseEL
            For k = 0 To 3
                If T <= H(k) Then Return Ht(k)
            Next
            Return Ht(Ht.GetUpperBound(0))
        End Function
        Public Function SuggestedSlabThickness(ByRef MyI As ProjectInformation) As Double
            'We will here use the worst case scenario of the maximum depth
            Dim H = New Double(3) {}
            Dim T = New Double(3) {}
            ' Same banding as SuggestedBasementHeight, e.g. a height of 60 falls in the 90 band
            ' and gives 2.0; above 250 it gives 5.0.
            H(0) = 50 : H(1) = 90 : H(2) = 150 : H(3) = 250.0
            T(0) = 1.5 : T(1) = 2.0 : T(2) = 3.0 : T(3) = 5.0
            If MyI.UnitSystem > 1 Then
                For i = 0 To H.GetUpperBound(0)
                    H(i) *= ft_m
                    T(i) *= ft_m
                    ' Converted thicknesses are rounded to one decimal place.
                    T(i) = Math.Round(T(i), 1)
                Next
            End If
            Dim Tbuild = TopEL - BaseEL
            For k = 0 To 3
                If Tbuild <= H(k) Then Return T(k)
            Next
            Return T(T.GetUpperBound(0))
        End Function
        ''' <summary>
        ''' Returns False for a null or empty list, and True as soon as any structure has the same
        ''' identifier.
        ''' </summary>
        Public Shared Function ExistsInList(ByRef IdToMatch As String, ByRef B As List(Of ExtrudedStructure)) As Boolean
            If B Is Nothing Then Return False
            If B.Count = 0 Then Return False
            For Each R In B
                If R.GoogleID = IdToMatch Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Clears every *.MyEXT file in the folder and then writes the list in chunks to numbered
        ''' files; folder errors are ignored.
        ''' </summary>
        Public Shared Sub SaveXMLFileBroken(myBaseFolder As String, ByRef BaseFileName As String, ByRef MyEXT As String, ByRef TimeSavedS As String, ByRef MapImageFileName As String, ByRef L As List(Of ExtrudedStructure))

            Const Nmax0 = 100
            '#1 Deleting folder contents
            'This file saving process will use new algorithm with multiple files used to store data
            Try
                If Not My.Computer.FileSystem.DirectoryExists(myBaseFolder) Then _
                My.Computer.FileSystem.CreateDirectory(myBaseFolder)
            Catch ex As Exception
            End Try
            Try
                Dim DI As New IO.DirectoryInfo(myBaseFolder)
                Dim FileArray() As IO.FileInfo = DI.GetFiles("*." & MyEXT)
                Dim F As IO.FileInfo
                For Each F In FileArray
                    F.Delete()
                Next
            Catch ex As Exception
            End Try
            '#2 Generating the appropriate FILES
            Dim i1 As Integer = 0
            Dim i1max = L.Count - 1
            If i1max < 0 Then Exit Sub
            Dim k As Integer
            Dim s As String
            k = 0
            While i1 <= i1max
                k += 1
                ' The counter is zero-padded to four digits: k = 1 gives "0001", k = 12 gives
                ' "00012", cut down to "0012".
                s = "000" & k
                If s.Length > 4 Then s = s.Substring(s.Length - 4, 4)
                s = myBaseFolder & "\" & BaseFileName & s & "." & MyEXT
                SaveXMLFile(s, "", TimeSavedS, "", L, i1, Nmax0)
                ' SaveXMLlist writes indices i1 to i1 + Nmax0 inclusive, so each file holds up to
                ' 101 structures; 250 structures go to 0..100, 101..201 and 202..249.
                i1 += Nmax0 + 1
            End While
        End Sub
        ''' <summary>
        ''' Each file is read into a fresh list and added only if the read succeeds, so a file that
        ''' throws adds nothing, even if it was partly read.
        ''' </summary>
        Public Shared Sub GetAllFilesFromDirectory(ByRef MyBaseFolder As String, ByRef MyEXT As String, ByRef L As List(Of ExtrudedStructure), ByRef MyI As ProjectInformation)
            Dim DI As New IO.DirectoryInfo(MyBaseFolder)
            Dim FileArray() As IO.FileInfo
            FileArray = DI.GetFiles("*." & MyEXT)
            For Each F As IO.FileInfo In FileArray
                Try
                    Dim L1 As New List(Of ExtrudedStructure)
                    Dim FNAME = F.FullName
                    ExtrudedStructure.GetFromXMLfile(FNAME, L1, MyI)
                    If L1.Count > 0 Then L.AddRange(L1)
                Catch ex As Exception
                End Try
            Next

        End Sub

        ''' <summary>
        ''' Deletes any existing file first and ignores errors from that; with i1 below 0 the whole
        ''' list is written, otherwise only the range starting at i1.
        ''' </summary>
        Public Shared Sub SaveXMLFile(ByVal myFile1 As String, ByRef ResultsFileString As String, ByRef TimeSavedS As String, ByRef MapImageFileName As String, ByRef L As List(Of ExtrudedStructure), Optional i1 As Integer = (-1), Optional Nmax As Integer = 100)
            Try
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception
            End Try

            Dim writer As New XmlTextWriter(myFile1, System.Text.Encoding.UTF8)
            writer.WriteStartDocument(True)

            SaveXMLlist(writer, L, "ExtrudedStructures", i1, Nmax)

            writer.WriteEndDocument()
            writer.Close()
        End Sub

        Public Shared Function GetFromXMLfile(ByRef FileToOpen As String, ByRef L As List(Of ExtrudedStructure), ByRef MyI As ProjectInformation) As Boolean
            ' Reading resets the global IsCalculated flag.
            ModMain.IsCalculated = False
            Dim fnstr = FileToOpen.Substring(0, FileToOpen.Length - 5)

            Dim parentNodes = ReturnXmlNodeList(FileToOpen, "/ExtrudedStructures")
            For Each n As Xml.XmlNode In parentNodes
                Dim nodename = n.LocalName
                Select Case nodename

                    Case "ExtrudedStructures"
                        Dim pNodes = n.ChildNodes
                        ExtrudedStructure.ReadXMLlist(pNodes, L, MyI, False)

                End Select
            Next
            ' Returns True when L holds any structures, which includes ones it held before this
            ' call; otherwise it ends with the default False.
            If L.Count > 0 Then Return True
        End Function

        Public Shared Sub SaveXMLlist(ByRef w As XmlWriter, ByRef L As List(Of ExtrudedStructure), ByRef GENNAME As String, Optional ByVal i1 As Integer = -1, Optional Nmax As Integer = 100)
            w.WriteStartElement(GENNAME)
            ' The root element gets an "ID" attribute started with GENNAME.
            w.WriteStartAttribute("ID", GENNAME)
            Dim i As Integer = -1

            If i1 < 0 Then
                For Each h1 In L
                    i += 1
                    h1.SaveToXML(w, i)
                Next
            Else
                Dim il1 = L.Count - 1
                il1 = Math.Min(i1 + Nmax, il1)
                ' In the ranged case the index passed to SaveToXML is the position in the whole
                ' list, not within the chunk, and the range is clipped to the last element.
                For i = i1 To il1
                    Dim h2 = L(i)
                    h2.SaveToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub


    End Class


End Module
