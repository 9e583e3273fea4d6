' Extends Project3D_Deep with checks and updates for 3D FEM input and results, elevation lookups
' over layered ground and water surfaces, import of a surface point file, and queries on support
' element groups. It also defines helper classes for strut positions along wales, topo file source
' options with XML persistence, surface shade limits and detection index lists. Elevation lookups
' start from the first surface and let each later active surface whose perimeter contains the
' point replace the value, so the last matching surface wins. A surface import fills surface 0,
' pushes the change through DxLinkWrap and the DTM rebuild, then requests a FEM update with type
' 3. RelStrutPositionList expects its positions sorted by x, which SortByX provides, so that
' insertion can look for a gap between neighbours.
Imports System.Xml
Imports ValriLix
Imports ValriLix.Entities
Imports ValriLix.FileIO

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Reports input as present whenever systematic3d exists, without checking Enable_FEM3D or
        ''' UseFEM3D.
        ''' </summary>
        Public Function HasFEM3DInput() As Boolean
            If IsNothing(systematic3d) Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Both guards must pass before anything changes: a systematic3d model must exist, and
        ''' neither the global Enable_FEM3D flag nor the model's UseFEM3D flag may be False.
        ''' updateType is only passed on.
        ''' </summary>
        Public Sub update3DFEM(ByRef updateType As Integer)  ' update FEM when model3D changes
            If Not IsNothing(systematic3d) Then 'a 3D excavation model has been defined
                If Not (Enable_FEM3D = False Or FEM3D_modelproperties.UseFEM3D = False) Then 'FEM3D is enabled in SERVICES and used by the model
                    UpdateFromProject3D(updateType)
                End If
            End If
        End Sub
        ''' <summary>
        ''' The update type is not examined here; the only effect is resizing the stage property
        ''' list.
        ''' </summary>
        Friend Sub UpdateFromProject3D(ByRef updatetypeTypes As Integer)
            Me.UpdateStagePropertiesFEM()

        End Sub
        ''' <summary>
        ''' Works on the Project3D instance rather than Me, and keeps FEM3d_stageproperties at
        ''' MaxNumberOfStages()+1 entries (index 0 plus one per stage). Example: 5 stages and 3
        ''' entries adds indexes 3 to 5, giving 6 entries. The Exit Sub after growing means a single
        ''' call never both grows and shrinks.
        ''' </summary>
        Friend Sub UpdateStagePropertiesFEM()
            If Project3D.MaxNumberOfStages() > Project3D.FEM3d_stageproperties.Count - 1 Then
                For i = Project3D.FEM3d_stageproperties.Count To Project3D.MaxNumberOfStages()
                    Project3D.FEM3d_stageproperties.Add(New FEM3D_Stage_properties)
                Next
                Exit Sub
            End If
            ' Shrink example: 2 stages and 6 entries removes 6-1-2 = 3 trailing entries, leaving
            ' 3; the remaining entries keep their settings.
            If Project3D.MaxNumberOfStages() < Project3D.FEM3d_stageproperties.Count - 1 Then
                For i = 1 To Project3D.FEM3d_stageproperties.Count - 1 - Project3D.MaxNumberOfStages()
                    Project3D.FEM3d_stageproperties.RemoveAt(Project3D.FEM3d_stageproperties.Count - 1)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns True as soon as any stage flag in IsCalculated is set. It returns False when
        ''' FEM3D is disabled, there is no model, the flag array is Nothing, or every flag is False.
        ''' </summary>
        Public Function HasFEM3Dresults() As Boolean
            ' return if results are present...
            If Enable_FEM3D = False Then Return False
            If systematic3d Is Nothing Then Return False
            'need to check values...

            If systematic3d.IsCalculated Is Nothing Then Return False
            For i = 0 To systematic3d.IsCalculated.GetUpperBound(0)
                If systematic3d.IsCalculated(i) = True Then Return True
            Next
            Return False ' all are false
        End Function
        ''' <summary>
        ''' Uses the same lookup as GetSurfaceElevation but takes (MyN, x, y) in that order and has
        ''' no declared return type. With no surfaces it returns 0.
        ''' </summary>
        Public Function GetElevationAtPoint(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double)
            Dim MyEL = 0.0
            If Surfaces3D.Count = 0 Then
                Return MyEL
            End If
            ' get the first surface to define elevation first...
            MyEL = Surfaces3D(0).GetElevationAtXY(x, y, MyN)
            If Surfaces3D.Count = 1 Then Return MyEL ' stop at default surface
            For im = 1 To Me.Surfaces3D.Count - 1
                ' Clamping MyN to the last IsActive index means a stage beyond that array uses the
                ' surface's final stage state instead of failing. Example: MyN 7 with an upper
                ' bound of 4 checks IsActive(4). GetElevationAtXY still receives the unclamped
                ' MyN.
                Dim MyNs = Math.Min(MyN, Me.Surfaces3D(im).IsActive.GetUpperBound(0))
                If Surfaces3D(im).IsActive(MyNs) = True Then
                    ' Later surfaces override earlier ones. If surfaces 1 and 2 are both active
                    ' and contain (x, y), surface 2's elevation is returned.
                    If Surfaces3D(im).IsWithinPerimeter(Me, x, y) = True Then
                        MyEL = Surfaces3D(im).GetElevationAtXY(x, y, MyN)
                    End If
                End If
            Next
            Return MyEL
        End Function
        ''' <summary>
        ''' Returns 0.0 when no surfaces are defined. Surface 0 is evaluated at every point without
        ''' a perimeter test and serves as the base value for the overrides.
        ''' </summary>
        Public Function GetSurfaceElevation(ByRef x As Double, ByRef y As Double, ByRef MyN As Integer) As Double
            Dim MyEL As Double = 0.0
            If Surfaces3D.Count = 0 Then
                Return MyEL
            End If
            ' get the first surface to define elevation first...
            MyEL = Surfaces3D(0).GetElevationAtXY(x, y, MyN)
            If Surfaces3D.Count = 1 Then Return MyEL ' stop at default surface
            For im = 1 To Me.Surfaces3D.Count - 1
                Dim MyNs = Math.Min(MyN, Me.Surfaces3D(im).IsActive.GetUpperBound(0))
                If Surfaces3D(im).IsActive(MyNs) = True Then
                    If Surfaces3D(im).IsWithinPerimeter(Me, x, y) = True Then
                        MyEL = Surfaces3D(im).GetElevationAtXY(x, y, MyN)
                    End If
                End If
            Next
            Return MyEL
        End Function
        ''' <summary>
        ''' Fallback order: -1000 when no design section is given, otherwise the water Z of the
        ''' section's first staging at the clamped stage. Any Water3D entry replaces that value, and
        ''' later active water surfaces override it within their perimeters.
        ''' </summary>
        Public Function GetWaterElevation(ByRef x As Double, ByRef y As Double, ByRef MyN As Integer, Optional DSbase As DesignSection = Nothing) As Double
            Dim MyEL As Double = -1000 ' very low
            If Not DSbase Is Nothing Then
                ' Clamp example: MyN 9 in a section with 6 stages reads stage 6 of Staging(0).
                Dim StageIndex = Math.Min(MyN, DSbase.GetNumberOfStages())
                MyEL = DSbase.Staging(0).S(StageIndex).Water.Z
            End If

            If Water3D.Count = 0 Then
                Return MyEL
            End If
            ' Once at least one Water3D surface exists, the value from DSbase is discarded.
            MyEL = Water3D(0).GetElevationAtXY(x, y, MyN)
            If Water3D.Count = 1 Then Return MyEL ' stop at default surface
            For im = 1 To Water3D.Count - 1
                Dim MyNs = Math.Min(MyN, Water3D(im).IsActive.GetUpperBound(0))
                If Water3D(im).IsActive(MyNs) = True Then
                    If Water3D(im).IsWithinPerimeter(Me, x, y) = True Then
                        MyEL = Water3D(im).GetElevationAtXY(x, y, MyN)
                    End If
                End If
            Next
            Return MyEL
        End Function
        ''' <summary>
        ''' Steps run in this order: parse the file, ensure surface 0 exists (creating a type 1
        ''' "Natural surface" if needed), and replace its points, which are not merged with earlier
        ''' ones. Then the DxLinkWrap updates run, DTMs and nodes are rebuilt, DeepExEntity.dbRef is
        ''' set, and update3DFEM(3) runs, which acts only if its FEM guards pass.
        ''' </summary>
        Public Sub ImportSurfaceFile(ByRef fname As String)
            ' import an ascii coordinate file of surface points (existing surface)
            ' for preliminary option
            Dim tplist As List(Of sTopoPoint)
            tplist = Import.ImportCoordFile(fname)
            Dim tPc As New TopoPointCollection
            tPc.AddTopoPoints(tplist)
            If Surfaces3D Is Nothing Then
                Surfaces3D = New List(Of Surface3D)
                Surfaces3D.Add(New Surface3D With {.Name = "Natural surface", .Type = 1})
            ElseIf Surfaces3D.Count = 0 Then
                Surfaces3D.Add(New Surface3D With {.Name = "Natural surface", .Type = 1})
            End If
            Surfaces3D(0).TopoPoints = tPc
            DxLinkWrap.UpdateTopoPoints(Me)
            DxLinkWrap.UpdateSurfaces(Me)
            UpdateInitialSurfaceDTMsAndNodes()
            MitaRen.DeepExEntity.dbRef = DxLinkWrap.internalProject.GlobalProjectDB
            Call update3DFEM(3)
        End Sub

        ''' <summary>
        ''' Returns WP.PER_Index only if it is a valid index into Surfaces3D and that surface has
        ''' Type 1; otherwise it returns -1. Example: PER_Index 2 with Surfaces3D(2).Type = 1 gives
        ''' 2, and any other type there gives -1.
        ''' </summary>
        Public Function FindMatchingExcavationSurfaceIndexForWallPerimeter(ByRef WP As WallPerimeter) As Integer
            If Surfaces3D Is Nothing Then Return -1
            If Surfaces3D.Count = 0 Then
                Return -1
            End If
            For i = 0 To Surfaces3D.Count - 1
                If Surfaces3D(i).Type = 1 Then
                    If WP.PER_Index = i Then Return i
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Each item in each group rechecks its 3D coordinates against this project. Nothing
        ''' happens when no groups exist.
        ''' </summary>
        Public Sub RecheckCoordinatesSupportElementGroups()
            If SupportElementGroups Is Nothing Then Exit Sub
            For Each sg In SupportElementGroups
                For Each se In sg.Items
                    se.CheckCoordinates3D(Me)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Items of Type 4 count as piles here, and the search stops at the first one found.
        ''' </summary>
        Public Function HasPilesInSupportElementGroups() As Boolean
            If SupportElementGroups Is Nothing Then Return False
            For Each sg In SupportElementGroups
                For Each se In sg.Items
                    If se.Type = 4 Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Scale is 50 divided by the largest reaction from footings and support groups for stage
        ''' MyN1. Example: vMax 25 gives 2.0; when neither source gives a positive value, the scale
        ''' falls back to 10.
        ''' </summary>
        Public Function ReturnPlanReactionScaleFootingsPiles(ByRef MyN1 As Integer) As Double
            ' return the design plan reaction scale with footings or pile elements (merge them from model3D and DesignSection)
            Dim vMax As Double = 0.0
            vMax = Footing.ReturnPlanReactScaleGetVmax(MyN1, Footings)
            vMax = Math.Max(vMax, SupportElementGroup.ReturnPlanReactScaleGetVmax(MyN1, SupportElementGroups))
            If vMax > 0.0 Then
                Return 50 / vMax
            Else
                Return 10.0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Describes one strut span between two wales: x1 and x2 are the positions along wales
    ''' WaleIndex1 and WaleIndex2, and ND1 and ND2 are the endpoint nodes used for plan intersection
    ''' tests.
    ''' </summary>
    Public Class RelPositionFromStart
        Public x1 As Double
        Public x2 As Double
        Public WaleIndex1 As Integer
        Public WaleIndex2 As Integer
        Public ND1 As NODE 'relative location
        Public ND2 As NODE
        ''' <summary>
        ''' If R is Nothing, a new instance is created and returned to the caller through ByRef.
        ''' </summary>
        Public Sub CopyTo(ByRef R As RelPositionFromStart)
            If R Is Nothing Then R = New RelPositionFromStart
            R.x1 = x1
            R.x2 = x2
            R.WaleIndex1 = WaleIndex1
            R.WaleIndex2 = WaleIndex2
            Mod_Math.Copy_Node3D(ND1, R.ND1)
            Mod_Math.Copy_Node3D(ND2, R.ND2)
        End Sub
        ''' <summary>
        ''' When DoNotConsiderStartEnds is True, an intersection that matches any of the four
        ''' endpoints in plan is not counted. Struts that share or touch at an end node therefore do
        ''' not register as crossing.
        ''' </summary>
        Public Function IntersectsWithOtherStrut(ByRef R As RelPositionFromStart, Optional DoNotConsiderStartEnds As Boolean = False) As Boolean
            Dim nInter As NODE
            If DoNotConsiderStartEnds = False Then
                Return Mod_Math.LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
            End If
            Dim MyIntersects = Mod_Math.LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
            If MyIntersects = True Then
                If NodesMatchPlan(nInter, ND1, False) Then Return False
                If NodesMatchPlan(nInter, ND2, False) Then Return False
                If NodesMatchPlan(nInter, R.ND1, False) Then Return False
                If NodesMatchPlan(nInter, R.ND2, False) Then Return False
            End If
            Return MyIntersects
        End Function
        ''' <summary>
        ''' This overload returns the intersection node through nInter and always counts endpoint
        ''' contacts.
        ''' </summary>
        Public Function IntersectsWithOtherStrut(ByRef R As RelPositionFromStart, ByRef nInter As NODE) As Boolean
            Return Mod_Math.LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
        End Function
        ''' <summary>
        ''' Returns True on the first list member this strut crosses; an empty list gives False.
        ''' </summary>
        Public Function IntersectsWithOtherStruts(ByRef R As List(Of RelPositionFromStart), Optional DoNotConsiderStartEnds As Boolean = False) As Boolean
            If R.Count = 0 Then Return False
            For i = 0 To R.Count - 1
                If IntersectsWithOtherStrut(R(i), DoNotConsiderStartEnds) = True Then Return True
            Next
            Return False
        End Function
    End Class
    ''' <summary>
    ''' Holds strut positions along one wale. Both insertion tests scan neighbouring pairs, so R
    ''' must be sorted ascending by x, as SortByX leaves it.
    ''' </summary>
    Public Class RelStrutPositionList
        Public WaleName As String
        Public WaleIndex As Integer
        Public R As New List(Of RelStrutPosition)
        Public Sub New(ByVal myName As String, ByVal MyWaleIndex As Integer)
            WaleName = myName
            WaleIndex = MyWaleIndex
        End Sub
        ''' <summary>
        ''' With fewer than two positions there is no gap, so nothing is inserted. A new x strictly
        ''' between two neighbours is inserted there. An x equal to an existing position without a
        ''' strut (StrutIndexPos &lt; 0) gives that position the strut index and IsWale1 instead of
        ''' adding a duplicate. An x outside the first-to-last range is rejected.
        ''' </summary>
        Public Function InsertAtX(ByRef rIn As RelStrutPosition, Optional Dclear As Double = -1) As Boolean
            ' variable strut Length is not considered
            If R.Count <= 1 Then Return False
            If Dclear < 0 Then
                For i = 0 To Me.R.Count - 2
                    If rIn.x > R(i).x And rIn.x < R(i + 1).x Then
                        R.Insert(i + 1, rIn)
                        Return True
                    End If
                    If rIn.x = R(i).x And R(i).StrutIndexPos < 0 Then
                        R(i).StrutIndexPos = rIn.StrutIndexPos
                        R(i).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                    If rIn.x = R(i + 1).x And R(i + 1).StrutIndexPos < 0 Then
                        R(i + 1).StrutIndexPos = rIn.StrutIndexPos
                        R(i + 1).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                Next
            Else
                For i = 0 To Me.R.Count - 2
                    If rIn.x > R(i).x And rIn.x < R(i + 1).x Then
                        ' The gap between the two neighbours must exceed Dclear. Example:
                        ' neighbours at 2.0 and 5.0 with Dclear 2.5 leave a gap of 3.0, so rIn is
                        ' inserted. With Dclear 3.0 the method returns False at once without
                        ' trying other positions. The distance from rIn to each neighbour is not
                        ' checked.
                        If R(i + 1).x - R(i).x > Dclear Then
                            R.Insert(i + 1, rIn)
                            Return True
                        Else
                            Return False 'no point can be inserted between i and i+1
                        End If
                    End If
                    ' An exact match with a position that already holds a strut is not
                    ' overwritten, and the scan moves on to the next pair.
                    If rIn.x = R(i).x And R(i).StrutIndexPos < 0 Then
                        R(i).StrutIndexPos = rIn.StrutIndexPos
                        R(i).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                    If rIn.x = R(i + 1).x And R(i + 1).StrutIndexPos < 0 Then
                        R(i + 1).StrutIndexPos = rIn.StrutIndexPos
                        R(i + 1).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Applies the same gap rules as InsertAtX but changes nothing. An x equal to an existing
        ''' position always gives False, because the exact-match filling done by InsertAtX is not
        ''' considered.
        ''' </summary>
        Public Function XcanBeInserted(ByRef x As Double, Optional Dclear As Double = -1) As Boolean
            If R.Count <= 1 Then Return False
            If Dclear < 0 Then
                For i = 0 To Me.R.Count - 2
                    If x > R(i).x And x < R(i + 1).x Then
                        Return True
                    End If
                Next
            Else
                For i = 0 To Me.R.Count - 2
                    If x > R(i).x And x < R(i + 1).x Then
                        If R(i + 1).x - R(i).x > Dclear Then
                            Return True
                        Else
                            Return False 'no point can be inserted between i and i+1
                        End If
                    End If
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Sorts ascending by x with pairwise swaps. Swaps copy field values through CopyTo instead
        ''' of swapping list entries, so any other holder of these objects sees their contents
        ''' change.
        ''' </summary>
        Public Sub SortByX()
            If R.Count <= 1 Then Exit Sub
            For i = 0 To Me.R.Count - 2
                Dim Y = i + 1
                For j = Y To Me.R.Count - 1
                    If R(i).x > R(j).x Then
                        Dim dummy As New RelStrutPosition
                        R(j).CopyTo(dummy)
                        R(i).CopyTo(R(j))
                        dummy.CopyTo(R(i))
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' A position counts as having a strut when StrutIndexPos is 0 or more; the default -1
        ''' means none.
        ''' </summary>
        Public Function EndPosHasStrut() As Boolean
            If R.Count = 0 Then Return False
            Dim i = R.Count - 1
            If R(i).StrutIndexPos >= 0 Then Return True
            Return False
        End Function
        Public Function StartPosHasStrut() As Boolean
            If R.Count = 0 Then Return False
            If R(0).StrutIndexPos >= 0 Then Return True
            Return False
        End Function
    End Class
    Public Class RelStrutPosition
        ''' <summary>
        ''' -1 marks a position with no strut assigned. InsertAtX only fills positions in this
        ''' state.
        ''' </summary>
        Public StrutIndexPos As Integer = -1
        Public IsWale1 As Boolean
        Public x As Double 'relative location from wale start
        Public Sub CopyTo(ByRef R2 As RelStrutPosition)
            R2.StrutIndexPos = StrutIndexPos
            R2.IsWale1 = IsWale1
            R2.x = x
        End Sub
    End Class
    ''' <summary>
    ''' SaveOptions selects Save_UseLocalFile or Save_ToProjectFile. FileSourceOptions starts with
    ''' the ".xyh" extension.
    ''' </summary>
    Public Class TopoPointSourceOptions
        Public SaveOptions As Integer
        Public Const Save_UseLocalFile = 0
        Public Const Save_ToProjectFile = 1
        Public FileSourceOptions As New FileReferenceSourceOptions(".xyh")
        ''' <summary>
        ''' Writes a GENNAME element with an ID attribute, a SaveOptions child and a nested
        ''' FileSourceOptions element with ID "Opts". ReadXML expects the child nodes of that
        ''' element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TopoPointSourceOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("SaveOptions", SaveOptions)
            FileSourceOptions.WriteToXML(w, "Opts", "FileSourceOptions")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "SaveOptions"
                        ' The text is converted implicitly to Integer, so non-numeric content
                        ' raises an exception.
                        SaveOptions = xNode.InnerText
                    Case "FileSourceOptions"
                        FileSourceOptions.ReadXML(xNode.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Appends FileEXT to the project path if it is missing, then resolves the source path.
        ''' PathToOpen is set whenever the resolved path is not Nothing, even if the file is absent.
        ''' NotConnected resolves to "", which sets PathToOpen to "" and fails the existence check.
        ''' </summary>
        Public Function FileToOpenExists(ByRef deepProjectPath As String, ByRef PathToOpen As String, ByRef FileEXT As String) As Boolean
            Dim PROJfullpath = deepProjectPath
            If Not PROJfullpath.EndsWith(FileEXT) Then
                PROJfullpath = PROJfullpath & FileEXT
            End If

            Dim FilePath = FileSourceOptions.GetFilePath(PROJfullpath)
            If FilePath Is Nothing Then
                Return False
            End If
            PathToOpen = FilePath

            If My.Computer.FileSystem.FileExists(FilePath) Then
                Return True
            End If
            Return False
        End Function
    End Class
    Public Class FileReferenceSourceOptions
        Public ConnectionType As Integer
        Public Const ConnectionType_NotConnected = 0
        Public Const ConnectionType_ImportedFileWithSameName = 1
        Public Const ConnectionType_ImportedFileWithDifferentName = 2
        Public Const ConnectionType_SpecifiedFileLocation = 3
        Public Extension As String
        Public FileName As String ' this is for ConnectionType_ImportedFileWithDifferentName
        Public FullFilePath As String
        Public Sub New()
        End Sub
        Public Sub New(ByRef MyExtension As String)
            Extension = MyExtension
        End Sub
        ''' <summary>
        ''' Copies only for the two imported-file connection types. The project file must already
        ''' exist on disk and the source file must exist, otherwise a warning is shown. No copy is
        ''' made when source and target are the same path. If the target already exists, CopyFile
        ''' raises an error, which is caught and shown in a message box.
        ''' </summary>
        Public Sub ImportToLocalDirectory(ByRef ProjectFileName1 As String, ByRef FileToIMP As String)
            If ConnectionType = ConnectionType_NotConnected Then Exit Sub
            If ConnectionType = ConnectionType_SpecifiedFileLocation Then Exit Sub
            If Not My.Computer.FileSystem.FileExists(ProjectFileName1) Then
                MsgBox("Project file needs to be saved first before importing topo file.", vbOKOnly, MyProgName & ": Warning")
                Exit Sub
            End If
            If Not My.Computer.FileSystem.FileExists(FileToIMP) Then
                MsgBox("File to import does not exist: " & FileToIMP, vbOKOnly, MyProgName & ": Warning")
                Exit Sub
            End If

            Dim FilePath = GetFilePath(ProjectFileName1)
            Try
                If FileToIMP = FilePath Then Exit Sub
                My.Computer.FileSystem.CopyFile(FileToIMP, FilePath)
            Catch ex As Exception
                MsgBox("Error copying/import topo file: " & ex.ToString, vbOKOnly, MyProgName & ": Warning")
            End Try

        End Sub
        ''' <summary>
        ''' Example with project "dir\job.prj": the different-name type gives "dir\" &amp; FileName,
        ''' and the same-name type gives "dir\job.xyh" for Extension ".xyh". A project name without
        ''' a dot makes LastPoint -1, so only the extension text is returned.
        ''' </summary>
        Public Function GetFilePath(ByRef ProjectFileName1 As String) As String
            Dim FilePath As String
            Select Case ConnectionType
                Case ConnectionType_NotConnected
                    Return ""
                Case ConnectionType_ImportedFileWithDifferentName
                    Dim LastDir As Integer = ProjectFileName1.LastIndexOf("\")
                    Dim LastPoint = ProjectFileName1.LastIndexOf(".")
                    ' When the project path has no backslash, LastDir is -1 and the result is
                    ' FileName alone.
                    FilePath = ProjectFileName1.Substring(0, LastDir + 1) & FileName
                    Return FilePath

                Case ConnectionType_ImportedFileWithSameName
                    Dim LastDir As Integer = ProjectFileName1.LastIndexOf("\")
                    Dim LastPoint As Integer = ProjectFileName1.LastIndexOf(".")
                    ' Keeps the project name up to and including its last dot, then appends
                    ' Extension without any leading dot.
                    FilePath = ProjectFileName1.Substring(0, LastPoint + 1) & If(Extension, "").TrimStart("."c)
                    Return FilePath
                Case ConnectionType_SpecifiedFileLocation
                    Return FullFilePath
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' All four fields are written as child elements, and ReadXML reads them back by the same
        ''' local names. ConnectionType is converted to text implicitly.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "FileReferenceSourceOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("ConnectionType", ConnectionType)
            w.WriteElementString("Extension", Extension)
            w.WriteElementString("FileName", FileName)
            w.WriteElementString("FullFilePath", FullFilePath)
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "ConnectionType"
                        ConnectionType = xNode.InnerText
                    Case "Extension"
                        Extension = xNode.InnerText
                    Case "FileName"
                        FileName = xNode.InnerText
                    Case "FullFilePath"
                        FullFilePath = xNode.InnerText
                End Select
            Next
        End Sub
    End Class
    Public Class TopoSurfaceShadeOptions
        Public MaxEL As Double
        Public MinEL As Double
        Public DV As Double = 1.0
    End Class

    Partial Public Class DetectionCollection
        'classifies all detection results...
        Public valDETstr3D As New List(Of Integer)
        Public valDETanch3D As New List(Of Integer)
        Public valDETwales3D As New List(Of Integer)
        Public valNode3D As New List(Of Integer)
        Public valDETwallperimeter3D As New List(Of Integer)
        Public valDetBorings3D As New List(Of Integer)
        Public ValConnections As New List(Of Integer)  'save detection index values of individual elements from Connections
        Public valCrossSec As New List(Of Integer)  'save detection index values of individual elements from Rendering cross section
        Public valINCL As New List(Of Integer)
        Public valSens As New List(Of Integer)
        Public valUtils As New List(Of Integer)
        Public valEXTbuildings As New List(Of Integer)
        Public valTopo As New List(Of Integer)
        Public valSubwayLines As New List(Of Integer)
        Public valEmbank As New List(Of Integer)
        ''' <summary>
        ''' The lists typed PairItemSelection hold pair entries instead of single integer detection
        ''' indexes.
        ''' </summary>
        Public valSubStations As New List(Of PairItemSelection)
        Public valDS As New List(Of Integer)
        Public valUtilityLines As New List(Of Integer)
        Public valBasementWalls As New List(Of Integer)
        Public valStationOptPositions As New List(Of PairItemSelection)
        Public valSupportElementGroupItems As New List(Of PairItemSelection)  'handles all types like footings or piles or sheet piles or inclined piles or .. others
        Public valTunnelBolts As New List(Of PairItemSelection)

        Public valUniformAreaSucharges As New List(Of Integer)
        Public valPerimeters3D As New List(Of Integer)

    End Class
End Module
