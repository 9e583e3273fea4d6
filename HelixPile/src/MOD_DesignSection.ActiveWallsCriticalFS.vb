' Works out, for each wall of a design section and each construction stage, whether the wall is
' active and how far it extends, gathers the lowest tip-wedge and circular factors of safety over
' stages and walls, and prepares folders and stage flags for finite element runs. Wall activity
' comes from two sources: the stage's base wall flag and the separate WallElements list, each tied
' to a wall index. CalculateTipResistances must run before the tip-wedge queries, because it
' writes each stage's TipWedgeFS.FS and uses -1 to mean no result. The FEM path helpers only build
' strings under FEMsolutionsDirectory, and the clear-and-create subs must run before the model is
' generated into those folders.
Imports DeepEx
Imports DeepEx.Combinatorics
Imports HelixPile.MOD_SoilCodes
Imports MathNet.Numerics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HelixPile.ModMain
Imports DeepEx.DeepExUnit

Partial Module MOD_DesignSection
    Partial Public Class DesignSection

        ''' <summary>
        ''' True when either the base wall of stage MyN for wall Windex is active, or any wall
        ''' element on that wall index reports itself active at MyN.
        ''' </summary>
        Public Function WallIsActive(ByRef MyN As Integer, Windex As Integer) As Boolean

            Dim tempOK As Boolean = False
            ' Any exception, such as an out-of-range wall or stage index, is swallowed and gives
            ' False, so callers can loop past the last valid index without failing.
            Try
                tempOK = Me.Staging(Windex).S(MyN).BaseWallIsActive

                ' An active base wall settles the answer at once, so wall elements are only
                ' checked when the base wall is off.
                If tempOK Then Return tempOK
                If Me.WallElements.Count = 0 Then Return tempOK
                For i = 0 To Me.WallElements.Count - 1
                    If Me.WallElements(i).WallIndex = Windex Then
                        If Me.WallElements(i).IsActive(MyN) Then
                            tempOK = True
                            Return tempOK
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try


            Return tempOK
        End Function
        Public Function WallIsActiveAtAnyStage(Windex As Integer) As Boolean


            ' Stage indices that do not exist just give False through WallIsActive's exception
            ' handling, so the inclusive upper bound cannot throw here.
            For i = 0 To GetNumberOfStages()
                If WallIsActive(i, Windex) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Returns the lowest stage index at which the wall is active. A result of 0 comes both
        ''' from stage 0 being active and from no stage being active, so callers that need to tell
        ''' these apart must also check WallIsActive(0, Windex).
        ''' </summary>
        Public Function FirstStageWallActive(ByRef Windex As Integer) As Integer


            For i = 0 To Staging(Windex).S.Count - 1
                If WallIsActive(i, Windex) Then
                    FirstStageWallActive = i
                    Exit Function
                End If
            Next
            Return 0
        End Function
        ''' <summary>
        ''' Copies each wall's activity at stage MyN into that wall's own stage record, so every
        ''' wall carries its own flag for the stage.
        ''' </summary>
        Public Sub PassAnyWallActiveState(ByRef MyN As Integer)
            For i = 0 To Staging.Count - 1
                Staging(i).S(MyN).AnyWallIsActive = WallIsActive(MyN, i)
            Next
        End Sub

        ''' <summary>
        ''' Lowest active bottom of wall Windex over all stages, taken from the per-stage overload.
        ''' Stages that report nothing are skipped. For example, stage bottoms of -8.0 and -12.0
        ''' give -12.0.
        ''' </summary>
        Public Function ReturnActiveWallBottom(ByRef Windex As Integer) As Double
            Dim tempVal As Double
            Dim tempOK As Boolean
            Dim anyOK As Boolean = False
            ' The large start value is a sentinel that any real bottom replaces through Math.Min.
            ReturnActiveWallBottom = 1000000000.0
            For i = 0 To GetNumberOfStages()
                tempOK = False
                ' The value is used only when tempOK comes back True. A stage with no active base
                ' wall and no active element returns the sentinel, which must not enter the
                ' minimum.
                tempVal = ReturnActiveWallBottom(Staging(Windex).MyWall, i, Windex, tempOK)
                If tempOK Then
                    ReturnActiveWallBottom = Math.Min(tempVal, ReturnActiveWallBottom)
                    anyOK = True
                End If
            Next
            ' At this point anyOK tells whether any stage reported a bottom. When it is false, the
            ' bottom is Top minus L; for example, Top 2.0 and L 12.0 give -10.0.
            If Not anyOK Then
                ReturnActiveWallBottom = Staging(Windex).MyWall.Top - Staging(Windex).MyWall.L
            End If
        End Function


        ''' <summary>
        ''' Bottom elevation of wall Windex at stage MyN. The base wall sets it first if it is
        ''' active, then any active wall element on the same wall can push it lower. tempOK reports
        ''' whether either source contributed, and the result stays at 1e9 when neither does.
        ''' </summary>
        Public Function ReturnActiveWallBottom(ByRef MyW As MOD_WallResults.WallInstance, ByRef MyN As Integer, ByRef Windex As Integer, ByRef tempOK As Boolean) As Double
            tempOK = False
            Dim c As Double
            ReturnActiveWallBottom = 1000000000.0
            Try
                ' If an exception is raised partway through this block, the value computed so far
                ' is kept but tempOK is not set here. A later active wall element can still set
                ' tempOK and combine with that value.
                If Staging(Windex).S(MyN).BaseWallIsActive Then
                    If Not Staging(Windex).MyWall.WallIsInclined Then
                        ' When UseRT_Wall is set, the wall length L on MyW is overwritten with
                        ' Staging(Windex).RT_Wal.H before the bottom is taken.
                        If MyW.UseRT_Wall Then
                            MyW.L = Staging(Windex).RT_Wal.H
                        End If

                        ReturnActiveWallBottom = MyW.Top - MyW.L
                    Else
                        ' c is passed to Math.Cos and Math.Sin, which take radians. For example,
                        ' Top 0, L 10 and c 0.5 give 0 - 10 × 0.8776 = -8.776.
                        c = RAD(MyW.BetaWall)
                        ReturnActiveWallBottom = MyW.Top - MyW.L * System.Math.Cos(c)

                        If MyW.UseRT_Wall Then
                            If MyW.BetaWall < 0 Then
                                ReturnActiveWallBottom += Staging(Windex).RT_Wal.ReturnWallBase(c) * System.Math.Sin(c) - 0.001
                            End If

                            ' With UseRT_Wall on an inclined wall, the bottom becomes whatever
                            ' Array_FindMin returns over the RT_Wal.y coordinates. This replaces
                            ' the values assigned on the lines above.
                            ReturnActiveWallBottom = Array_FindMin(Staging(Windex).RT_Wal.y)

                            ' For RT_Wal type 13 with UserHasKey set, the first y coordinate is
                            ' used instead.
                            If Staging(Windex).RT_Wal.Type = 13 Then
                                If Staging(Windex).RT_Wal.UserHasKey Then
                                    ReturnActiveWallBottom = Staging(Windex).RT_Wal.y(0)
                                End If
                            End If
                        End If
                    End If
                    tempOK = True
                End If

            Catch ex As Exception

            End Try
            Try

                ' With no wall elements, the base-wall result and its tempOK are returned
                ' unchanged.
                If Me.WallElements.Count = 0 Then Return ReturnActiveWallBottom

                ' Elements only lower the bottom. For example, a base bottom of -9.0 and an active
                ' element bottom of -11.0 give -11.0.
                For i = 0 To Me.WallElements.Count - 1
                    If Me.WallElements(i).IsActive(MyN) And Me.WallElements(i).WallIndex = Windex Then
                        ReturnActiveWallBottom = Math.Min(ReturnActiveWallBottom, Me.WallElements(i).Bottom)
                        tempOK = True
                    End If
                Next
            Catch ex As Exception

            End Try


        End Function
        ''' <summary>
        ''' Counterpart of the per-stage bottom. It starts from the -1e9 sentinel and takes the
        ''' highest top among the active base wall and the active wall elements of wall Windex at
        ''' stage MyN. For example, base top 0.0 and element top 1.5 give 1.5.
        ''' </summary>
        Public Function ReturnActiveWallTop(ByRef MyW As MOD_WallResults.WallInstance, ByRef MyN As Integer, ByRef Windex As Integer, ByRef tempOK As Boolean) As Double
            Dim i As Integer

            tempOK = False
            ReturnActiveWallTop = -1000000000.0
            Try
                If Staging(Windex).S(MyN).BaseWallIsActive Then
                    ReturnActiveWallTop = MyW.Top
                    tempOK = True
                End If
            Catch ex As Exception

            End Try

            Try
                ' Exit Try leaves the result and tempOK as the base-wall block set them.
                If Me.WallElements.Count = 0 Then
                    Exit Try
                End If
                For i = 0 To Me.WallElements.Count - 1

                    If Me.WallElements(i).IsActive(MyN) And Me.WallElements(i).WallIndex = Windex Then
                        ReturnActiveWallTop = Math.Max(ReturnActiveWallTop, Me.WallElements(i).Top)
                        tempOK = True

                    End If
                Next
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Sets the inclined-wall geometry through Set_InclinedWallB for every inclined wall,
        ''' except walls of type ContiguousBoredPileWall, which are skipped.
        ''' </summary>
        Public Sub SetInclinedWallAngles()
            For i = 0 To GetNumberOfWalls()
                If Staging(i).MyWall.WallType <> eWallType.ContiguousBoredPileWall Then

                    If Staging(i).MyWall.WallIsInclined Then
                        Set_InclinedWallB(Staging(i).Wres, Staging(i).MyWall)
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' Computes the tip-wedge factor of safety for every wall and stage. Each result is stored
        ''' in that stage's TipWedgeFS.FS, which the ReturnCriticalDS_FStipWedge overloads read
        ''' later.
        ''' </summary>
        Sub CalculateTipResistances(SoilCodeIndex1 As Integer, ByRef MySoils As List(Of Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef P3 As Project3D_Deep)
            Dim tempSC1 As New General_SoilCode
            Reset_SoilCode(tempSC1)
            For ist = 0 To GetNumberOfWalls()
                For i = 0 To GetNumberOfStages()

                    ' Every stage is reset to -1 first, so stages that are not calculated or where
                    ' the wall is inactive read as having no result.
                    Staging(ist).S(i).TipWedgeFS.FS = -1
                    If Staging(ist).S(i).IsCalculated AndAlso WallIsActive(i, ist) Then
                        ' tempSC1 is refilled for each stage, so every stage's wedge uses that
                        ' stage's soil code settings rather than the previous stage's.
                        Return_TempUserCode(i, SoilCodeIndex1, tempSC1)

                        ' The calculation is invoked on wall 0's TipWedgeFS object, but the wall
                        ' results, stage, wall index and the negated DR_Side passed in are those
                        ' of wall ist.
                        Staging(ist).S(i).TipWedgeFS.FS = Staging(0).S(i).TipWedgeFS.ToeBaseWedgeFS(i, Staging(ist).Wres, Staging(ist).S(i), Me, -Staging(ist).S(i).DR_Side, tempSC1, MySoils, MyB, ist, P3)

                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Lowest tip-wedge FS over every wall, or -1 when no wall has a result. For example, walls
        ''' giving 1.8, -1 and 1.4 trace as 1.8, then 1.8 (the -1 is skipped), then Min(1.8, 1.4) =
        ''' 1.4.
        ''' </summary>
        Public Function ReturnCriticalDS_FStipWedge() As Double

            ReturnCriticalDS_FStipWedge = -1
            Dim tempVal As Double = ReturnCriticalDS_FStipWedge(Staging(0).S)
            Dim tempVal2 As Double
            ' A wall-0 value of exactly 0 is not returned by itself here, but it still counts as
            ' valid (>= 0) when combined with later walls.
            If tempVal > 0 Then
                ReturnCriticalDS_FStipWedge = tempVal
            End If
            If GetNumberOfWalls() > 0 Then
                For ist = 1 To GetNumberOfWalls()
                    tempVal2 = ReturnCriticalDS_FStipWedge(Staging(ist).S)
                    If tempVal2 >= 0 Then
                        If tempVal >= 0 Then
                            ReturnCriticalDS_FStipWedge = Math.Min(tempVal, tempVal2)
                        Else
                            ReturnCriticalDS_FStipWedge = tempVal2
                        End If
                        ' tempVal carries the running minimum, so each later wall is compared
                        ' against all the walls before it.
                        tempVal = ReturnCriticalDS_FStipWedge

                    End If
                Next
            End If
        End Function


        ''' <summary>
        ''' Same combination as the parameterless overload, but for the single stage MyN and only
        ''' for wall 0 and, when UseRightWall is set, wall 1.
        ''' </summary>
        Public Function ReturnCriticalDS_FStipWedge(ByRef MyN As Integer) As Double
            ReturnCriticalDS_FStipWedge = -1
            Dim tempVal As Double = ReturnCriticalDS_FStipWedge(Staging(0).S(MyN))
            If tempVal > 0 Then
                ReturnCriticalDS_FStipWedge = tempVal
            End If
            If UseRightWall Then
                Dim tempVal2 As Double = ReturnCriticalDS_FStipWedge(Staging(1).S(MyN))
                If tempVal2 >= 0 Then
                    If tempVal >= 0 Then
                        ReturnCriticalDS_FStipWedge = Math.Min(tempVal, tempVal2)
                    Else
                        ReturnCriticalDS_FStipWedge = tempVal2
                    End If

                End If
            End If


        End Function
        ''' <summary>
        ''' Tip-wedge FS of stage MyN on wall 0 or wall 1. Any other iW gives -1.
        ''' </summary>
        Public Function ReturnCriticalDS_FStipWedge(ByRef MyN As Integer, ByRef iW As Integer) As Double
            ReturnCriticalDS_FStipWedge = -1

            Select Case iW
                Case 0

                    ReturnCriticalDS_FStipWedge = ReturnCriticalDS_FStipWedge(Staging(0).S(MyN))

                Case 1
                    ReturnCriticalDS_FStipWedge = ReturnCriticalDS_FStipWedge(Staging(1).S(MyN))


            End Select


        End Function
        ''' <summary>
        ''' Lowest tip-wedge FS over the stages that use the check, are calculated and hold a
        ''' non-negative FS. Returns -1 when none qualify.
        ''' </summary>
        Public Function ReturnCriticalDS_FStipWedge(ByRef ST As List(Of Stage)) As Double



            ' The start value of 1000 also caps the result. A single qualifying FS of 1500 is
            ' reported as 1000.
            ReturnCriticalDS_FStipWedge = 1000
            Dim FoundOne As Boolean
            For i = 0 To ST.Count - 1
                If ST(i).Use_FS_TipWedge And ST(i).IsCalculated Then
                    If ST(i).TipWedgeFS.FS >= 0 Then
                        FoundOne = True
                        ReturnCriticalDS_FStipWedge = Math.Min(ReturnCriticalDS_FStipWedge, ST(i).TipWedgeFS.FS)
                    End If
                End If
            Next

            If Not FoundOne Then
                ReturnCriticalDS_FStipWedge = -1
            End If

        End Function
        ''' <summary>
        ''' Single-stage form of the list overload: the stage's FS capped at 1000, or -1 when the
        ''' stage does not qualify.
        ''' </summary>
        Public Function ReturnCriticalDS_FStipWedge(ByRef ST As Stage) As Double

            ReturnCriticalDS_FStipWedge = 1000
            Dim FoundOne As Boolean

            If ST.Use_FS_TipWedge And ST.IsCalculated Then
                If ST.TipWedgeFS.FS >= 0 Then
                    FoundOne = True
                    ReturnCriticalDS_FStipWedge = Math.Min(ReturnCriticalDS_FStipWedge, ST.TipWedgeFS.FS)
                End If
            End If


            If Not FoundOne Then
                ReturnCriticalDS_FStipWedge = -1
            End If


        End Function
        ''' <summary>
        ''' Lowest circular toe FS over the stages of wall 0 and, with UseRightWall, wall 1. Unlike
        ''' the tip-wedge counterpart, it returns 1000 rather than -1 when no stage on either wall
        ''' has a result, because the start value is only replaced by a positive or non-negative
        ''' value.
        ''' </summary>
        Public Function ReturnCriticalDS_FScircular() As Double

            ReturnCriticalDS_FScircular = 1000
            Dim tempVal As Double = ReturnCriticalDS_FScircular(Staging(0).S)
            Dim tempVal2 As Double
            If tempVal > 0 Then
                ReturnCriticalDS_FScircular = tempVal
            End If
            If UseRightWall Then
                tempVal2 = ReturnCriticalDS_FScircular(Staging(1).S)
                If tempVal2 >= 0 Then
                    If tempVal >= 0 Then
                        ReturnCriticalDS_FScircular = Math.Min(tempVal, tempVal2)
                    Else
                        ReturnCriticalDS_FScircular = tempVal2
                    End If

                End If
            End If
        End Function


        ''' <summary>
        ''' Per-stage form for walls 0 and 1. When neither wall has a result at stage MyN, it
        ''' returns 1000.
        ''' </summary>
        Public Function ReturnCriticalDS_FScircular(ByRef MyN As Integer) As Double
            ReturnCriticalDS_FScircular = 1000
            Dim tempVal As Double = ReturnCriticalDS_FScircular(Staging(0).S(MyN))
            If tempVal > 0 Then
                ReturnCriticalDS_FScircular = tempVal
            End If
            If UseRightWall Then
                Dim tempVal2 As Double = ReturnCriticalDS_FScircular(Staging(1).S(MyN))
                If tempVal2 >= 0 Then
                    If tempVal >= 0 Then
                        ReturnCriticalDS_FScircular = Math.Min(tempVal, tempVal2)
                    Else
                        ReturnCriticalDS_FScircular = tempVal2
                    End If

                End If
            End If


        End Function
        ''' <summary>
        ''' Circular FS of stage MyN on wall 0 or wall 1. Any other iW gives 1000.
        ''' </summary>
        Public Function ReturnCriticalDS_FScircular(ByRef MyN As Integer, ByRef iW As Integer) As Double
            ReturnCriticalDS_FScircular = 1000

            Select Case iW
                Case 0

                    ReturnCriticalDS_FScircular = ReturnCriticalDS_FScircular(Staging(0).S(MyN))

                Case 1
                    ReturnCriticalDS_FScircular = ReturnCriticalDS_FScircular(Staging(1).S(MyN))


            End Select


        End Function
        ''' <summary>
        ''' Lowest ToeFS_Circular over the stages that use the circular check, are calculated and
        ''' hold a non-negative value. The result is capped at 1000 and is -1 when none qualify.
        ''' </summary>
        Public Function ReturnCriticalDS_FScircular(ByRef ST As List(Of Stage)) As Double



            ReturnCriticalDS_FScircular = 1000
            Dim FoundOne As Boolean
            For i = 0 To ST.Count - 1
                If ST(i).Use_FS_Circular And ST(i).IsCalculated Then
                    If ST(i).ToeFS_Circular >= 0 Then
                        FoundOne = True
                        ReturnCriticalDS_FScircular = Math.Min(ReturnCriticalDS_FScircular, ST(i).ToeFS_Circular)
                    End If
                End If
            Next

            If Not FoundOne Then
                ReturnCriticalDS_FScircular = -1
            End If

        End Function
        ''' <summary>
        ''' Single-stage form of the list overload, with the same 1000 cap and the same -1 when the
        ''' stage does not qualify.
        ''' </summary>
        Public Function ReturnCriticalDS_FScircular(ByRef ST As Stage) As Double

            ReturnCriticalDS_FScircular = 1000
            Dim FoundOne As Boolean

            If ST.Use_FS_Circular And ST.IsCalculated Then
                If ST.ToeFS_Circular >= 0 Then
                    FoundOne = True
                    ReturnCriticalDS_FScircular = Math.Min(ReturnCriticalDS_FScircular, ST.ToeFS_Circular)
                End If
            End If


            If Not FoundOne Then
                ReturnCriticalDS_FScircular = -1
            End If


        End Function
        Public Sub loadFEM(ByRef NDES As Integer, ByRef DS As DesignSection, ByRef MySL As List(Of Soil), ByRef MyScratch As ScratchWriter)
            FEMgetModelFolder(NDES)
            FEMgetRegultsFolder(NDES)
            FEMgetSolutionsFolder(NDES)
            FEMgetEngineFolder()
            Dim GmshFolder As String = FEMgetGmshFolder()
            ' The folders are emptied before GenerateFEMSystemPlastic runs with its second
            ' argument False. The parallel preparation passes True instead.
            FEMclearAndCreateResultFolders(NDES)


            femInteractorSYS.GenerateFEMSystemPlastic(GmshFolder, False)
        End Sub
        ''' <summary>
        ''' Per-analysis variant. Folders are keyed by AnalID rather than the design section number,
        ''' and the generated model is recorded into that analysis's model folder after generation.
        ''' </summary>
        Public Sub PrepareForFEM_parallel(ByRef NDES As Integer, ByRef AnalID As Integer, ByRef DS As DesignSection, ByRef MySL As List(Of Soil))

            Dim ModelFolder As String = FEMgetModelFolder_parallel(AnalID)


            Dim GmshFolder As String = FEMgetGmshFolder()
            FEMclearAndCreateResultFolders_parallel(AnalID)

            femInteractorSYS.GenerateFEMSystemPlastic(GmshFolder, True)
            femInteractorSYS.RecordModel(ModelFolder)


        End Sub
        ''' <summary>
        ''' Sets the FEM stage flags on every wall after a run. Every stage is first reset to not
        ''' calculated with no results, so stages beyond the reported point stay reset.
        ''' </summary>
        Public Sub adjustReturnCode(ByRef returnCode As Integer, ByRef DS As DesignSection)

            For iW = 0 To DS.GetNumberOfWalls()
                For i = 0 To DS.GetNumberOfStages()
                    DS.Staging(iW).S(i).FEM_IsCalculated = False
                    DS.Staging(iW).S(i).IsCalculated = DS.Staging(iW).S(i).FEM_IsCalculated
                    DS.Staging(iW).S(i).FEM_ResultsAvailable = False

                Next

            Next
            ' -1 marks every stage calculated with results. Otherwise returnCode is a 1-based
            ' stage number: for 3, stages 0 and 1 are calculated, stage 2 has results but is not
            ' calculated, and stages 3 and up stay reset. A returnCode of 0 or below -1 would
            ' index S(-1) or lower.
            If returnCode = -1 Then
                For iW = 0 To DS.GetNumberOfWalls()
                    For i = 0 To DS.GetNumberOfStages()
                        DS.Staging(iW).S(i).FEM_IsCalculated = True
                        DS.Staging(iW).S(i).IsCalculated = DS.Staging(iW).S(i).FEM_IsCalculated
                        DS.Staging(iW).S(i).FEM_ResultsAvailable = True

                    Next

                Next
            Else
                For iW = 0 To DS.GetNumberOfWalls()
                    For i = 0 To returnCode - 2
                        DS.Staging(iW).S(i).FEM_IsCalculated = True
                        DS.Staging(iW).S(i).IsCalculated = DS.Staging(iW).S(i).FEM_IsCalculated
                        DS.Staging(iW).S(i).FEM_ResultsAvailable = True
                    Next
                    DS.Staging(iW).S(returnCode - 1).FEM_IsCalculated = False
                    DS.Staging(iW).S(returnCode - 1).IsCalculated = False
                    DS.Staging(iW).S(returnCode - 1).FEM_ResultsAvailable = True


                Next
            End If
        End Sub
        ''' <summary>
        ''' The solutions folder is the parent of the model and results folders, so deleting it
        ''' first removes both of them. Their checks then fall to CreateDirectory, which also
        ''' rebuilds the parent. Either way, the call ends with empty model and results folders.
        ''' </summary>
        Public Sub FEMclearAndCreateResultFolders(ByRef nDES As Integer)
            Dim smodelFolder As String = FEMgetSolutionsFolder(nDES)
            Dim ModelFolder As String = FEMgetModelFolder(nDES)
            Dim resultsFolder As String = FEMgetRegultsFolder(nDES)
            If My.Computer.FileSystem.DirectoryExists(smodelFolder) Then
                My.Computer.FileSystem.DeleteDirectory(smodelFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(smodelFolder)
            End If
            If My.Computer.FileSystem.DirectoryExists(ModelFolder) Then
                My.Computer.FileSystem.DeleteDirectory(ModelFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(ModelFolder)
            End If
            If My.Computer.FileSystem.DirectoryExists(resultsFolder) Then
                My.Computer.FileSystem.DeleteDirectory(resultsFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(resultsFolder)
            End If
        End Sub
        ''' <summary>
        ''' Same clear-and-create sequence as FEMclearAndCreateResultFolders, applied to the
        ''' per-analysis folders under "parallel\Analysis" plus the analysis id.
        ''' </summary>
        Public Sub FEMclearAndCreateResultFolders_parallel(ByRef analid As Integer)
            Dim smodelFolder As String = FEMgetSolutionsFolder_parallel(analid)
            Dim ModelFolder As String = FEMgetModelFolder_parallel(analid)
            Dim resultsFolder As String = FEMgetRegultsFolder_parallel(analid)

            If My.Computer.FileSystem.DirectoryExists(smodelFolder) Then
                My.Computer.FileSystem.DeleteDirectory(smodelFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(smodelFolder)
            End If
            If My.Computer.FileSystem.DirectoryExists(ModelFolder) Then
                My.Computer.FileSystem.DeleteDirectory(ModelFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(ModelFolder)
            End If
            If My.Computer.FileSystem.DirectoryExists(resultsFolder) Then
                My.Computer.FileSystem.DeleteDirectory(resultsFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
                My.Computer.FileSystem.CreateDirectory(resultsFolder)
            End If
        End Sub

        ''' <summary>
        ''' Keyed by design section number, unlike FEMgetModelFolder_parallel. nDES 2 gives
        ''' FEMsolutionsDirectory &amp; "DS2\parallel", while analysis id 2 in the other helper
        ''' gives "parallel\Analysis2\model".
        ''' </summary>
        Public Function FEMgetModelFolderParallel(ByRef nDES As Integer) As String
            Return FEMsolutionsDirectory & "DS" & nDES & "\" & "parallel"
        End Function

        ''' <summary>
        ''' The pieces are joined with no separator after FEMsolutionsDirectory, so that value must
        ''' already end with one. nDES 2 gives "DS2\model" appended to it.
        ''' </summary>
        Public Function FEMgetModelFolder(ByRef nDES As Integer) As String
            Return FEMsolutionsDirectory & "DS" & nDES & "\" & "model"
        End Function
        Public Function FEMgetModelFolder_parallel(ByRef analid As Integer) As String
            Return FEMsolutionsDirectory & "parallel\Analysis" & analid & "\" & "model"
        End Function
        Public Function FEMgetRegultsFolder(ByRef nDES As Integer) As String
            Return FEMsolutionsDirectory & "DS" & nDES & "\" & "results"
        End Function
        Public Function FEMgetRegultsFolder_parallel(ByRef analid As Integer) As String
            Return FEMsolutionsDirectory & "parallel\Analysis" & analid & "\" & "results"
        End Function
        ''' <summary>
        ''' Unlike the model and results helpers, this path ends with a backslash. It is the parent
        ''' folder of both of them.
        ''' </summary>
        Public Function FEMgetSolutionsFolder(ByRef nDES As Integer) As String
            Return FEMsolutionsDirectory & "DS" & nDES & "\"
        End Function
        Public Function FEMgetSolutionsFolder_parallel(ByRef analid As Integer) As String
            Return FEMsolutionsDirectory & "parallel\Analysis" & analid & "\"
        End Function
        Public Function FEMSoilTestsFolder() As String
            Return FEMsolutionsDirectory & "SoilTests"
        End Function
        Public Function FEMgetEngineFolder() As String
            Return ParentDirectory & FEMengineDirectory
        End Function

        Public Function FEMgetGmshFolder() As String
            Return GMSHdirectory
        End Function
        ''' <summary>
        ''' Copies a text output file from the engine into the scratch log, preceded by a header
        ''' line. It does nothing when the scratch writer is Nothing, the file is missing, or the
        ''' file cannot be opened.
        ''' </summary>
        Sub FEMpassAnalysisResultsTXTtoScratchFile(ByRef FEMresultfolder As String, ByRef FileRes As String, ByRef MyScratch As ScratchWriter)
            If MyScratch Is Nothing Then

                Return
            End If
            ' With On Error Resume Next, a failed open is caught only through the Err.Number check
            ' below. Errors during reading skip to the next statement instead of stopping the sub.
            On Error Resume Next
            Dim resFile As String = FEMresultfolder & "\" & FileRes

            If Not My.Computer.FileSystem.FileExists(resFile) Then Return
            Err.Clear()
            ' The file is opened under the fixed file number 233, which is closed again at the
            ' end.
            FileOpen(233, resFile, OpenMode.Input)
            If Err.Number <> 0 Then Return
            If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG("Finite element engine output")

            Do Until EOF(233)
                If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(LineInput(233))
            Loop

            FileClose(233)
        End Sub
        ''' <summary>
        ''' Sets each wall's suggested friction value DFRP from its wall type, sets friction type 1
        ''' and enables both wall friction flags on every stage. It also resets AlgorithmicMethod to
        ''' 0.
        ''' </summary>
        Sub FEM_SetSuggestedWallFrictionSettings(ByRef P3 As Project3D_Deep)

            Dim friSR1 As Double = 80
            Dim friWB1 As Double = 50
            Dim friSG1 As Double = 66
            Me.AlgorithmicMethod = 0
            For i = 0 To Me.GetNumberOfWalls()
                ' 80 is the default for any wall type not listed below.
                Dim fri As Double = friSR1

                Dim tempWall As Wall = Me.GetWallSection(i, P3)
                Select Case tempWall.WallType
                    Case eWallType.SteelSheetPile
                        Select Case tempWall.WallTypeClassIndex
                            ' Steel sheet pile classes 33, 40 and 42 take 50, and classes 0 and 6
                            ' take 80. Other classes are decided by the width test below.
                            Case 33, 42
                                fri = friWB1

                            Case 0, 6
                                fri = friSR1

                            Case 40
                                fri = friWB1
                            Case Else
                                ' Both sides are rounded to 3 decimals, so tiny floating-point
                                ' differences count as equal. For example, W 0.6001 against 0.5999
                                ' rounds to 0.600 against 0.600, which is not greater, so 50 is
                                ' chosen.
                                If Math.Round(tempWall.W, 3) > Math.Round(tempWall.Beam.D * ProjectInfo.ConvDX, 3) Then
                                    fri = friSR1
                                Else
                                    fri = friWB1
                                End If
                        End Select
                    Case eWallType.GenericSheetPile, eWallType.CIPCrossSectionWall, eWallType.PrecastCrossSectionWall
                        fri = friWB1
                    Case eWallType.TangentBoredPileWall
                        fri = friSG1
                End Select
                ' The wall type is read from GetWallSection, but the value is written to the wall
                ' held in Staging(i).
                Me.Staging(i).MyWall.DFRP = fri
                Me.Staging(i).MyWall.DFrictionType = 1
                For ist = 0 To Me.GetNumberOfStages()
                    Me.Staging(i).S(ist).UseWallFRA = True
                    Me.Staging(i).S(ist).UseWallFRP = True
                Next
            Next
        End Sub

        ''' <summary>
        ''' Applies wave and flood pressures to every wall at every stage whose wave design method
        ''' or flood calculation mode is above 0.
        ''' </summary>
        Public Sub SetWavePressuresAllStages(ByRef P3 As Project3D_Deep)
            ' A single Try wraps all the loops, so one exception silently skips every remaining
            ' wall and stage.
            Try
                For ist = 0 To GetNumberOfStages()
                    Dim tempSC As New General_SoilCode
                    ' The temporary soil code is rebuilt once per stage and shared by all walls at
                    ' that stage. Its first case supplies the global multiplier flag and the
                    ' driving earth factor.
                    Return_TempUserCode(ist, tempSC)
                    For iW = 0 To GetNumberOfWalls()


                        If Me.Staging(iW).S(ist).WaveSettings.DesignMethod > 0 Then Me.Staging(iW).S(ist).WaveSettings.CalculateWavePressures(ist, Me, iW, Me.Staging(iW).S(ist).MyXML, Me.Staging(iW).Wres, P3, True, tempSC, tempSC.S(0).UseGlobalMultiplierInParatie, tempSC.S(0).F_DriveEarth)
                        If Me.Staging(iW).S(ist).FloodSettings.CalculationMode > 0 Then MOD_FloodLoads.FloodLoadCalculatorASCE7.CalculateFloodPressuresOnWallSide(Me, ist, iW, Me.Staging(iW).Wres, tempSC.S(0), P3.WallSections, tempSC.S(0).UseGlobalMultiplierInParatie, tempSC.S(0).F_DriveEarth, False, False, Me.Staging(iW).S(ist).MyXML)
                    Next


                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Chooses the helical bearing FS for stage MyN. Later rules override earlier ones: the
        ''' settings value, then the stage's custom value, then the soil code, then multiple codes.
        ''' An active risk method bypasses all of them.
        ''' </summary>
        Function Return_FS_BearingHelical(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef HA As Helical_Analysis_Settings) As Double
            ' The settings value has a floor of 1, so 0.8 becomes 1. A custom stage value replaces
            ' it without that floor.
            Dim FS As Double = Math.Max(1, HA.FS_HelicalBearing)
            If DS.Stages(MyN).UseCustomFSpiles Then
                FS = DS.Stages(MyN).FS_PILE_BEARING
            End If
            If HA.RiskSettings.RiskMethod > 0 Then

                ' Returns immediately with the reciprocal of the factor from Return_PHI_g_ULT. For
                ' example, 0.6 gives 1/0.6 ≈ 1.667.
                Return 1 / HA.Return_PHI_g_ULT(HA.RiskSettings, -1)


            End If


            Try
                ' The partial factor is looked up by the stage's soil code index and the pile
                ' combination of the chosen case.
                If DS.Stages(MyN).SoilCode_Use Then
                    FS = SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(2).GammaB(SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RcombPiles)
                End If

                ' With multiple codes, the stage's temporary user code replaces any soil-code
                ' value set just above.
                If DS.Stages(MyN).UseMultipleCodes Then
                    Dim tempIndex As Integer = DS.Return_UserCodeIndex
                    Dim UserTempSoilCode As New General_SoilCode(0)
                    DS.Return_TempUserCode(MyN, tempIndex, UserTempSoilCode)
                    FS = UserTempSoilCode.PileR(2).GammaB(0)

                End If

            Catch ex As Exception

            End Try
            ' If a lookup throws, FS keeps the last value assigned before the exception.
            Return FS
        End Function
    End Class
End Module
