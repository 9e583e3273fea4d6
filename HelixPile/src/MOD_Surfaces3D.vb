''' <summary>
''' Models the named surfaces of a staged project (natural, excavation, water and topographic
''' types), each with an elevation and an activity flag per stage, optional survey points and a
''' triangulated terrain model. The stage methods keep the IsActive and Zuser arrays aligned with
''' the project's stage count. Elevation queries go through GetDtm, which expands the serializable
''' lite triangulation into a cached working one, and fall back to the per-stage Zuser value. Node
''' and perimeter references are plain indexes, so Examine_Surface3D has to remap them after those
''' lists are renumbered. Surfaces persist either as a delimited text block, which StringToSurface3D
''' must read in the exact order ToString writes it, or as XML; TopoStageCollection supplies
''' stage-specific point sets chosen by stage number.
''' </summary>
Module MOD_Surfaces3D
    ''' <summary>
    ''' One surface: its kind in Type, the perimeter or nodes it covers, an elevation and active
    ''' flag per stage, and optional survey points with their triangulation.
    ''' </summary>
    Public Class Surface3D
        Public Name As String
        Public UsePerimeter As Boolean
        ''' <summary>
        ''' Index into the project's perimeter list, meaningful only while UsePerimeter is True;
        ''' Examine_Surface3D renumbers it, or clears UsePerimeter when no perimeter matches.
        ''' </summary>
        Public iPER As Integer
        ''' <summary>
        ''' Written and read only by the XML methods; the text format does not carry it.
        ''' </summary>
        Public PerimeterTag As String = ""
        Public ForceZ As Boolean 'IF TRUE FORCE ALL THE NODES IN SLAB TO THE SAME INPUT ELEVATION, EVEN IF POINT IS IN PLAN ALSO WITHIN PERIMETER
        Public ForceZfix As Boolean 'IF TRUE WHEN ON FORCE THIS SLAB IN THE PLAN ALSO UPDATE THE FIXED NODES
        Public ForceZvar As Boolean 'IF TRUE WHEN ON FORCE THIS SLAB IN THE PLAN ALSO UPDATE THE VARIABLE NODES
        Public ForceZper As Boolean 'IF TRUE DIRECTLY FORCE PERIMETER NODES TO THE INPUT ELEVATION
        Public NFIX() As Integer 'INDEXES OF FIXED NODES CONTAINED IN SLAB
        Public NVAR() As Integer 'INDEXES OF VARIABLE NODES CONTAINED IN SLAB
        Public Z As Double 'RC SLAB ELEVATION
        Public Zper As Double
        Public Zfix As Double 'RC SLAB ELEVATION FOR NODES CONTAINED IN NFIX
        Public Zvar As Double 'RC SLAB ELEVATION FOR NODES CONTAINED IN NVAR
        ''' <summary>
        ''' Holds one of the Type_ constants below. The text format writes it only from version
        ''' 20.2, and files older than 20.19 derive it from the IsBroken and IsRock flags.
        ''' </summary>
        Public Type As Integer
        Public Const Type_Natural As Integer = 0
        Public Const Type_Excavation As Integer = 1
        Public Const Type_Water As Integer = 2
        Public Const Type_Topo As Integer = 3
        Public MyColor As Color
        ''' <summary>
        ''' One flag per stage, indexed by stage number. Stages past the end reuse the last entry
        ''' (see GetActiveState), and an array of Nothing means active in every stage.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' Elevation per stage, kept the same length as IsActive by AddStage, DeleteStage and
        ''' InsertStage; elevation queries clamp the stage to its last index.
        ''' </summary>
        Public Zuser() As Double
        Public UserZ As Boolean 'IF FALSE, ALL Z ARE TAKEN FROM THE DESIGN SECTIONS
        ''' <summary>
        ''' Survey points; when more than three are loaded and no DTM is stored, ReadXML
        ''' triangulates them into SurfaceDtm.
        ''' </summary>
        Public TopoPoints As ValriLix.TopoPointCollection
        Public UseWallOffset As Boolean
        Public WP_Index As Integer
        Public RefNode As New NODE(False)
        Public RefNodeSurvey As New NODE(False)
        Public RefAngle As Double
        ''' <summary>
        ''' Stage-specific point sets; ReturnStageTopoForStage picks the set that applies to a given
        ''' stage.
        ''' </summary>
        Public StageTopo As New List(Of TopoStageCollection)

        ''' <summary>
        ''' Serializable triangulation that is saved in XML; GetDtm expands it into the working
        ''' form.
        ''' </summary>
        Public SurfaceDtm As ValriLix.Dtm.sDtmLite
        ''' <summary>
        ''' Working triangulation built from SurfaceDtm on demand. GetDtm rebuilds it only when the
        ''' vertex counts differ, so code that edits vertices in place must set it to Nothing.
        ''' </summary>
        Private dtmCache As ValriLix.Dtm.sDtm

        ''' <summary>
        ''' only for type natural
        ''' </summary>
        ''' <remarks></remarks>
        Public AdjustDueToExcavations As Boolean = True

        ''' <summary>
        ''' Only for type excavation surface
        ''' </summary>
        ''' <remarks></remarks>
        Public ExcavationType As Integer = ExcavationType_GRADE
        Public Const ExcavationType_GRADE As Integer = 0
        Public Const ExcavationType_CUT As Integer = 1
        Public Const ExcavationType_FILL As Integer = 2

        ''' <summary>
        ''' Reads the flag for stage MyN, clamped to the last stored stage: with IsActive bounds 0
        ''' to 3, stage 5 reads IsActive(3). A surface without the array counts as active.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            If IsActive Is Nothing Then Return True
            Dim n As Integer = IsActive.GetUpperBound(0)
            n = Math.Min(MyN, n)
            Return IsActive(n)
        End Function

        ''' <summary>
        ''' Scans stages 0 to nMAX in order and returns the first active one, or -1 when every stage
        ''' in that range is inactive.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer
            For i = 0 To nMAX
                If Me.GetActiveState(i) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns the first inactive stage at or after the first active one, so a surface active
        ''' from stage 2 and off at stage 5 yields 5. Returns -1 when it never becomes active, or
        ''' never turns off, within nMAX.
        ''' </summary>
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer
            Dim idx = Me.GetFirstActiveStage(nMAX)
            If idx < 0 Then Return -1
            For i = idx To nMAX
                If Not Me.GetActiveState(i) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' If Me.SurfaceDtm is set it returns the DTM (CACHED instance of the serializable lite dtm)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDtm() As ValriLix.Dtm.sDtm
            ' First call: build the working DTM from the lite form. If the import throws, the
            ' error is shown in a message box and the partly filled instance is still cached.
            If Me.dtmCache Is Nothing Then
                ' With no lite DTM there is nothing to build and Nothing is returned, which
                ' GetElevationAtXY treats as a flat surface at the Zuser elevation.
                If Me.SurfaceDtm Is Nothing Then Return Me.dtmCache
                Dim nDTM As New ValriLix.Dtm.sDtm
                Try
                    nDTM.importFromDTMlite(Me.SurfaceDtm)
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Import DTM generation error")
                End Try
                Me.dtmCache = nDTM
                Return Me.dtmCache
            End If

            'Recognize create new dtm in case something changed
            If Not Me.SurfaceDtm Is Nothing Then
                ' Only a change in vertex count is detected here; moved or rescaled vertices keep
                ' the count, which is why ModifyUnits and MovePlan drop the cache themselves.
                If Not Me.dtmCache.vertexList.Count = Me.SurfaceDtm.vertexList.Count Then
                    Dim nDTM As New ValriLix.Dtm.sDtm
                    Try
                        nDTM.importFromDTMlite(Me.SurfaceDtm)
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Import DTM generation error")
                    End Try
                    Me.dtmCache = nDTM
                End If
            End If

            Return Me.dtmCache
        End Function

        ''' <summary>
        ''' Triangulates the survey points into a new lite DTM that replaces SurfaceDtm. Fewer than
        ''' three points cannot form a triangle, so in that case the existing DTM is left as it is.
        ''' </summary>
        Public Sub SetSurfaceDTMwithoutGrid()
            If Me.TopoPoints Is Nothing OrElse Me.TopoPoints.Points.Count < 3 Then Exit Sub
            Dim S As New ValriLix.Dtm.sDtm
            S.importFromTopoPoints(Me.TopoPoints.Points)
            S.Triangulate()
            Me.SurfaceDtm = S.generateDTMlite
        End Sub

        ''' <summary>
        ''' Grows IsActive and Zuser to upper bound nSTMAX and gives each new stage the values of
        ''' the last existing one: bounds 0 to 2 with nSTMAX 5 copy stage 2 into 3, 4 and 5.
        ''' IsActive must already exist, and a smaller nSTMAX truncates both arrays without copying
        ''' anything.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)
            Dim n As Integer = Me.IsActive.GetUpperBound(0)
            ReDim Preserve Me.IsActive(0 To nSTMAX)
            ReDim Preserve Me.Zuser(0 To nSTMAX)
            ' An empty array has no last stage to copy from, so in that case the new entries keep
            ' default values.
            If n >= 0 Then
                For i = n + 1 To nSTMAX
                    Me.IsActive(i) = Me.IsActive(n)
                    Me.Zuser(i) = Me.Zuser(n)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Applies AddStage to every surface in L; a list of Nothing is ignored.
        ''' </summary>
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of Surface3D))
            If IsNothing(L) = True Then Exit Sub
            For Each S In L
                S.AddStage(nSTMAX)
            Next
        End Sub

        ''' <summary>
        ''' Removes stage MyN from both per-stage arrays. A surface with a single stage keeps it,
        ''' and an index outside 0 to the upper bound is ignored.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim n As Integer = Me.IsActive.GetUpperBound(0)
            If n = 0 Then Exit Sub
            If MyN < 0 Or MyN > n Then Exit Sub
            Mod_Math.Array_RemoveItem(Me.IsActive, MyN)
            Mod_Math.Array_RemoveItem(Me.Zuser, MyN)
        End Sub

        ''' <summary>
        ''' Removes stage MyN from every surface in L, so all surfaces stay aligned with the
        ''' project's stage list.
        ''' </summary>
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of Surface3D))
            If IsNothing(L) = True Then Exit Sub
            For Each S In L
                S.DeleteStage(MyN)
            Next
        End Sub

        ''' <summary>
        ''' Inserts stage MyN into every surface in L, padding each one to nSTMAX first.
        ''' </summary>
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of Surface3D))
            If IsNothing(L) = True Then Exit Sub
            For Each S In L
                S.InsertStage(MyN, nSTMAX)
            Next
        End Sub

        ''' <summary>
        ''' Pads the arrays to nSTMAX with AddStage, then hands Mod_Math.Array_InsertPoint the
        ''' current values of stage MyN and the position MyN, so the inserted stage takes its
        ''' activity and elevation from stage MyN. The first AddStage call already reaches nSTMAX,
        ''' so later passes of the loop find nothing left to add.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim n As Integer = Me.IsActive.GetUpperBound(0)
            If n < nSTMAX Then
                For i = n + 1 To nSTMAX
                    Me.AddStage(nSTMAX)
                Next
            End If
            Mod_Math.Array_InsertPoint(Me.IsActive, Me.IsActive(MyN), MyN)
            Mod_Math.Array_InsertPoint(Me.Zuser, Me.Zuser(MyN), MyN)
        End Sub

        ''' <summary>
        ''' Brings the per-stage arrays to upper bound nSTMAX. Shorter arrays are padded by copying
        ''' the last stage, and longer ones lose stages from the top down. DeleteStage never removes
        ''' the last remaining stage.
        ''' </summary>
        Public Sub AdjustStagesToNMAX(ByRef nSTMAX As Integer)
            Dim n As Integer = Me.IsActive.GetUpperBound(0)
            If n < nSTMAX Then
                Me.AddStage(nSTMAX)
            ElseIf n > nSTMAX Then
                ' Deleting from the highest index downward keeps the indexes that are still to be
                ' deleted valid.
                For i = n To nSTMAX + 1 Step -1
                    Me.DeleteStage(i)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Returns a new natural surface and leaves this instance unchanged. The new surface is
        ''' bound to perimeter 0 and active in every stage of DS, and each stage's elevation comes
        ''' from the first point of that stage's left surface line in DS.Staging(0).
        ''' </summary>
        Public Function SetDefault_NaturalSurface(ByRef NN As List(Of NODE_VAR), ByRef DS As DesignSection) As Surface3D
            Dim S3D As New Surface3D
            S3D.Name = "Natural Surface"
            S3D.Type = Surface3D.Type_Natural
            S3D.MyColor = Color.Tan
            S3D.UsePerimeter = True
            S3D.iPER = 0

            ' GetNumberOfStages is used as an upper bound, so the arrays hold one entry more than
            ' that value.
            ReDim S3D.IsActive(0 To DS.GetNumberOfStages)
            ReDim S3D.Zuser(0 To DS.GetNumberOfStages)
            S3D.UserZ = False
            For i = 0 To DS.GetNumberOfStages
                S3D.IsActive(i) = True
                S3D.Zuser(i) = DS.Staging(0).S(i).SurfaceL(0).Y
            Next

            Return S3D

        End Function
        ''' <summary>
        ''' Returns a new excavation surface tied to perimeter iPER, active in every stage, with
        ''' UserZ set and no node lists. getSide picks the design line: -1 reads the left surface
        ''' and 1 the right; any other value leaves every Zuser at zero.
        ''' </summary>
        Public Function SetDefault_ExcavationSurface(ByRef NV As List(Of NODE_VAR), ByRef DS As DesignSection, ByRef NN As List(Of NODE), ByRef PER As Perimeter3D, ByRef iPER As Integer, getSide As Integer) As Surface3D
            Dim S3D As New Surface3D
            S3D.Name = "Excavation Surface"
            S3D.MyColor = Color.Khaki
            S3D.UsePerimeter = True
            S3D.iPER = iPER
            ReDim S3D.IsActive(0 To DS.GetNumberOfStages)
            ReDim S3D.Zuser(0 To DS.GetNumberOfStages)
            S3D.UserZ = True
            S3D.Type = Surface3D.Type_Excavation

            For i = 0 To DS.GetNumberOfStages
                S3D.IsActive(i) = True
                If getSide = -1 Then S3D.Zuser(i) = DS.Staging(0).S(i).SurfaceL(0).Y
                If getSide = 1 Then S3D.Zuser(i) = DS.Staging(0).S(i).SurfaceR(0).Y
            Next

            Try
                S3D.NFIX = Nothing
            Catch ex As Exception

            End Try
            Try
                S3D.NVAR = Nothing
            Catch ex As Exception

            End Try
            Return S3D

        End Function

        ''' <summary>
        ''' Resets this existing surface to excavation defaults in place, keeping its name and
        ''' perimeter settings. getSide follows the same -1 or 1 rule as
        ''' SetDefault_ExcavationSurface.
        ''' </summary>
        Public Sub SetDefault_ExcavationSurfaceOnly(ByRef DS As DesignSection, getSide As Integer)
            Me.MyColor = Color.Khaki
            ReDim Me.IsActive(0 To DS.GetNumberOfStages)
            ReDim Me.Zuser(0 To DS.GetNumberOfStages)
            Me.UserZ = True
            Me.Type = Surface3D.Type_Excavation

            For i = 0 To DS.GetNumberOfStages
                Me.IsActive(i) = True
                If getSide = -1 Then Me.Zuser(i) = DS.Staging(0).S(i).SurfaceL(0).Y
                If getSide = 1 Then Me.Zuser(i) = DS.Staging(0).S(i).SurfaceR(0).Y
            Next

            Try
                Me.NFIX = Nothing
            Catch ex As Exception

            End Try
            Try
                Me.NVAR = Nothing
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Returns the index of the first surface in L that uses a perimeter and points at
        ''' perimeter iPER, or -1 when none does.
        ''' </summary>
        Public Shared Function ReturnSurfaceIndexMatchingPerimeterIndex(ByRef L As List(Of Surface3D), ByRef iPER As Integer) As Integer
            Dim index As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).UsePerimeter = True And L(i).iPER = iPER Then
                    index = i
                    Exit For
                End If
            Next
            Return index
        End Function

        ''' <summary>
        ''' Copies S3D1 into a fresh instance assigned to S3D2. Because S3D2 is ByRef, the caller's
        ''' variable is replaced and any object passed in is left unfilled. Arrays are copied
        ''' element by element and topo points are cloned, so the copy shares no array or point
        ''' collection with the source. SurfaceDtm and the DTM cache are not copied.
        ''' </summary>
        Public Sub Copy(ByRef S3D1 As Surface3D, ByRef S3D2 As Surface3D)
            Dim i, n As Integer
            S3D2 = New Surface3D

            S3D2.Name = S3D1.Name
            S3D2.MyColor = S3D1.MyColor
            S3D2.ForceZ = S3D1.ForceZ
            S3D2.ForceZfix = S3D1.ForceZfix
            S3D2.ForceZper = S3D1.ForceZper
            S3D2.ForceZvar = S3D1.ForceZvar
            S3D2.iPER = S3D1.iPER
            S3D2.PerimeterTag = S3D1.PerimeterTag
            S3D2.Type = S3D1.Type
            S3D2.UsePerimeter = S3D1.UsePerimeter
            S3D2.UseWallOffset = S3D1.UseWallOffset
            S3D2.UserZ = S3D1.UserZ
            S3D2.Z = S3D1.Z
            S3D2.Zper = S3D1.Zper
            S3D2.Zfix = S3D1.Zfix
            S3D2.Zvar = S3D1.Zvar
            S3D2.AdjustDueToExcavations = S3D1.AdjustDueToExcavations
            S3D2.ExcavationType = S3D1.ExcavationType

            ' GetUpperBound throws on an array of Nothing; the catch turns that into -1, so the
            ' copy also gets Nothing.
            Try
                n = S3D1.NFIX.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            If n < 0 Then
                S3D2.NFIX = Nothing
            Else
                ReDim Preserve S3D2.NFIX(0 To n)
                For i = 0 To n
                    S3D2.NFIX(i) = S3D1.NFIX(i)
                Next
            End If
            Try
                n = S3D1.NVAR.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            If n < 0 Then
                S3D2.NVAR = Nothing
            Else
                ReDim Preserve S3D2.NVAR(0 To n)
                For i = 0 To n
                    S3D2.NVAR(i) = S3D1.NVAR(i)
                Next
            End If

            Try
                n = S3D1.IsActive.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            ' When the source has no stage flags, the copy still gets one-element arrays, and
            ' Mod_Math.Array_Copy copies Zuser when the source has one.
            If n < 0 Then
                ReDim S3D2.IsActive(0)
                ReDim S3D2.Zuser(0)
                If Not S3D1.Zuser Is Nothing Then Mod_Math.Array_Copy(S3D1.Zuser, S3D2.Zuser)
            Else
                ReDim Preserve S3D2.IsActive(0 To n)
                ReDim Preserve S3D2.Zuser(0 To n)
                ' The source's Zuser is resized to match IsActive first, so the loop below can
                ' read every index; this changes the source when the two lengths differ.
                ReDim Preserve S3D1.Zuser(0 To n)
                For i = 0 To n
                    S3D2.IsActive(i) = S3D1.IsActive(i)
                    S3D2.Zuser(i) = S3D1.Zuser(i)
                Next
            End If
            S3D2.UseWallOffset = S3D1.UseWallOffset
            S3D2.WP_Index = S3D1.WP_Index
            Mod_Math.Copy_Node3D(S3D1.RefNode, S3D2.RefNode)
            Mod_Math.Copy_Node3D(S3D1.RefNodeSurvey, S3D2.RefNodeSurvey)

            S3D2.RefAngle = S3D1.RefAngle

            If Not S3D1.TopoPoints Is Nothing Then
                ' Cloned through XML serialization, so editing the copy's points leaves the source
                ' untouched.
                S3D2.TopoPoints = MitaRen.Utilities.XML.CloneThroughSerialization(Of ValriLix.TopoPointCollection)(S3D1.TopoPoints)
            End If

            If Not S3D1.StageTopo Is Nothing Then
                ' Each stage set is cloned and appended to the copy's new empty list.
                For Each stop1 In S3D1.StageTopo
                    S3D2.StageTopo.Add(stop1.Clone)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Removes surface n from the list; an out-of-range index is silently ignored.
        ''' </summary>
        Public Sub Delete_Surface3D(ByRef S3D As List(Of Surface3D), ByRef n As Integer)
            Try
                S3D.RemoveAt(n)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns a new list of independent copies. Copy replaces newItem with its own new
        ''' instance through the ByRef parameter before the Add, so the list holds the filled copy.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Surface3D)) As List(Of Surface3D)
            Dim result = New List(Of Surface3D)
            For Each item In L
                Dim newItem = New Surface3D
                item.Copy(item, newItem)
                result.Add(newItem)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Renumbers node and perimeter references after the project's lists were renumbered.
        ''' iOriginal(j) holds the old index of the node now at j. Each NFIX entry is replaced by
        ''' the j whose old index matches, and entries with no match are removed. Example: iOriginal
        ''' = {0, 2, 3} and NFIX = {1, 3} give NFIX = {2}. NVAR uses iOriginalV the same way, and
        ''' iPER uses iPerOriginal.
        ''' </summary>
        Public Function Examine_Surface3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPerOriginal() As Integer) As Boolean
            Dim c = True
            Dim n, i, j As Integer
            Dim k As Integer = -1
            ' Positions to remove, filled as k grows; reused for NVAR after k is reset.
            Dim iDel() As Integer
            Dim c1, c2, c3 As Boolean

            Try
                n = Me.NFIX.GetUpperBound(0)
                k = -1
                For i = 0 To n
                    Try
                        ' Once a match is found, the GoTo jumps past the deletion bookkeeping and
                        ' acts as a continue for the outer loop.
                        For j = 0 To iOriginal.GetUpperBound(0)
                            If iOriginal(j) = Me.NFIX(i) Then
                                Me.NFIX(i) = j
                                GoTo NextI1
                            End If
                        Next
                        k = k + 1
                        ReDim Preserve iDel(0 To k)
                        iDel(k) = i
NextI1:
                    Catch ex As Exception

                    End Try
                Next
                ' Removal waits until after the loop so the positions collected in iDel still
                ' refer to the unshrunk array.
                If k >= 0 Then Mod_Math.Array_RemoveItems(Me.NFIX, iDel)
                c1 = True
            Catch ex As Exception
                ' Reached when NFIX is Nothing, since its GetUpperBound throws.
                c1 = False
            End Try
            Try
                n = Me.NVAR.GetUpperBound(0)
                k = -1
                For i = 0 To n
                    Try
                        For j = 0 To iOriginalV.GetUpperBound(0)
                            If iOriginalV(j) = Me.NVAR(i) Then
                                Me.NVAR(i) = j
                                GoTo NextI2
                            End If
                        Next
                        k = k + 1
                        ReDim Preserve iDel(0 To k)
                        iDel(k) = i
NextI2:
                    Catch ex As Exception

                    End Try
                Next
                If k >= 0 Then Mod_Math.Array_RemoveItems(Me.NVAR, iDel)
                c2 = True
            Catch ex As Exception
                c2 = False
            End Try
            Try
                n = Me.iPER
                For i = 0 To iPerOriginal.GetUpperBound(0)
                    If n = iPerOriginal(i) Then
                        Me.iPER = i
                        GoTo Exit_Point
                    End If
                Next i
                ' No old perimeter matched. The throw sends control into the catch, which detaches
                ' the surface from perimeters.
                Throw New Exception
Exit_Point:
                c3 = True
            Catch ex As Exception
                c3 = False
                Me.UsePerimeter = False
                Me.iPER = 0
            End Try
            ' The result is True only when all three remappings failed, or when the perimeter
            ' remapped but the surface does not use it and both node lists failed; any other
            ' combination returns False.
            If c3 = False And c2 = False And c1 = False Then c = True Else c = False
            If c3 = True And Me.UsePerimeter = False And c2 = False And c1 = False Then c = True
            Return c
        End Function

        ''' <summary>
        ''' Writes the surface as a text block: fields on a line separated by DIVS, lines ended by
        ''' CR LF, each array preceded by its upper bound (-1 when missing), and each node list
        ''' preceded by a marker line the reader skips. Type is appended as the last line only from
        ''' version 20.2. PerimeterTag, ExcavationType, the reference nodes and the topo data appear
        ''' only in XML.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim MyTXT As String
            Dim i, n As Integer
            Dim IsBroken As Boolean
            ' Readers of older files recover the type from these two flags. Excavation writes
            ' IsBroken True, natural writes IsRock True, and water or topographic surfaces write
            ' both False.
            If Me.Type = Surface3D.Type_Excavation Then IsBroken = True
            Dim IsRock As Boolean
            If Me.Type = Surface3D.Type_Natural Then IsRock = True

            MyTXT = MyTXT & Name & DIVS
            MyTXT = MyTXT & ForceZ & DIVS & ForceZfix & DIVS & ForceZper & DIVS & ForceZvar & ControlChars.NewLine
            MyTXT = MyTXT & iPER & DIVS & IsBroken & DIVS & IsRock & DIVS
            ' Color is stored as its signed 32-bit ARGB value, which Color.FromArgb restores.
            MyTXT = MyTXT & MyColor.ToArgb & DIVS
            MyTXT = MyTXT & UsePerimeter & DIVS & Z & DIVS & Zfix & DIVS & Zper & DIVS & Zvar & ControlChars.NewLine
            MyTXT = MyTXT & UserZ & ControlChars.NewLine
            MyTXT = MyTXT & UseWallOffset & DIVS & WP_Index & ControlChars.NewLine
            Try
                n = Me.IsActive.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            MyTXT = MyTXT & n & ControlChars.NewLine
            If n >= 0 Then
                For i = 0 To n
                    ' One line per stage: elevation, then the active flag.
                    MyTXT = MyTXT & Me.Zuser(i) & DIVS & Me.IsActive(i) & ControlChars.NewLine
                Next
            End If
            ' Marker line for human readers; StringToSurface3D skips it without checking its
            ' content.
            MyTXT = MyTXT & "*** FIXED NODES IN SURFACE " & Name & ", THIS LINE IS IGNORED" & ControlChars.NewLine
            Try
                n = Me.NFIX.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            MyTXT = MyTXT & n & ControlChars.NewLine
            If n >= 0 Then
                For i = 0 To n
                    MyTXT = MyTXT & Me.NFIX(i) & ControlChars.NewLine
                Next i

            End If
            MyTXT = MyTXT & "*** VARIABLE NODES IN SURFACE " & Name & ", THIS LINE IS IGNORED" & ControlChars.NewLine
            Try
                n = Me.NVAR.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            MyTXT = MyTXT & n & ControlChars.NewLine
            If n >= 0 Then
                For i = 0 To n
                    MyTXT = MyTXT & Me.NVAR(i) & ControlChars.NewLine
                Next i

            End If
            If MyVER >= 20.2 Then
                MyTXT = MyTXT & Me.Type & ControlChars.NewLine
            End If
            Return MyTXT
        End Function

        ''' <summary>
        ''' Parses a block written by ToString, starting at offset N in E, and leaves N just past
        ''' the block so the caller can parse the next item. Each field runs from N to the next DIVS
        ''' or CR LF. N then advances by the field length plus one, which assumes a one-character
        ''' DIVS, or plus two for a line break. A missing delimiter makes IndexOf return -1 and
        ''' Substring throw.
        ''' </summary>
        Public Sub StringToSurface3D(ByRef E As String, ByRef N As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            Dim I As Integer
            Dim J, n1 As Integer
            Dim ID As String
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Name = ID
            N = N + ID.Length + 1

            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            ForceZ = CBool(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            ForceZfix = CBool(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            ForceZper = CBool(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            ForceZvar = CBool(ID)
            N = N + ID.Length + 2

            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            iPER = CInt(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Dim IsBroken As Boolean = CBool(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Dim IsRock As Boolean = CBool(ID)
            N = N + ID.Length + 1

            ' Files older than 20.19 carry no Type line, so the type comes from the flags; if both
            ' flags are True, the later IsRock test wins and the type becomes natural.
            If MyVER < 20.19 Then
                If IsBroken Then Me.Type = Surface3D.Type_Excavation
                If IsRock Then Me.Type = Surface3D.Type_Natural
            End If

            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            N = N + ID.Length + 1
            J = CInt(ID)
            MyColor = Color.FromArgb(J)

            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            UsePerimeter = CBool(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Z = CDbl(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Zfix = CDbl(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(DIVS, N)
            ID = E.Substring(N, I - N)
            Zper = CDbl(ID)
            N = N + ID.Length + 1
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            Zvar = CDbl(ID)
            N = N + ID.Length + 2
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            UserZ = CBool(ID)
            N = N + ID.Length + 2

            ' The wall offset line exists only from version 8.071; older files get UseWallOffset
            ' True and WP_Index 0.
            If MyVER >= 8.071 Then
                I = E.IndexOf(DIVS, N)
                ID = E.Substring(N, I - N)
                UseWallOffset = CBool(ID)
                N = N + ID.Length + 1

                I = E.IndexOf(ControlChars.NewLine, N)
                ID = E.Substring(N, I - N)
                WP_Index = CInt(ID)
                N = N + ID.Length + 2
            Else
                UseWallOffset = True
                WP_Index = 0
            End If
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            n1 = CInt(ID)
            N = N + ID.Length + 2
            ' n1 is the stored upper bound, so n1 + 1 lines of elevation and flag follow. With -1,
            ' IsActive gets a single default entry and Zuser stays as it was.
            If n1 >= 0 Then
                ReDim Me.IsActive(0 To n1)
                ReDim Me.Zuser(0 To n1)
                For J = 0 To n1
                    I = E.IndexOf(DIVS, N)
                    ID = E.Substring(N, I - N)
                    Me.Zuser(J) = CDbl(ID)
                    N = N + ID.Length + 1
                    I = E.IndexOf(ControlChars.NewLine, N)
                    ID = E.Substring(N, I - N)
                    Me.IsActive(J) = CBool(ID)
                    N = N + ID.Length + 2
                Next J
            Else
                ReDim Me.IsActive(0 To 0)
            End If
            ' Skips the fixed-nodes marker line.
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            N = N + ID.Length + 2

            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            n1 = CInt(ID)
            N = N + ID.Length + 2
            If n1 >= 0 Then
                ReDim Me.NFIX(0 To n1)
                For J = 0 To n1
                    I = E.IndexOf(ControlChars.NewLine, N)
                    ID = E.Substring(N, I - N)
                    Me.NFIX(J) = CInt(ID)
                    N = N + ID.Length + 2
                Next J
            Else
                Try
                    Me.NFIX = Nothing
                Catch ex As Exception

                End Try

            End If

            ' Skips the variable-nodes marker line.
            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            N = N + ID.Length + 2

            I = E.IndexOf(ControlChars.NewLine, N)
            ID = E.Substring(N, I - N)
            n1 = CInt(ID)
            N = N + ID.Length + 2
            If n1 >= 0 Then
                ReDim Me.NVAR(0 To n1)
                For J = 0 To n1
                    I = E.IndexOf(ControlChars.NewLine, N)
                    ID = E.Substring(N, I - N)
                    Me.NVAR(J) = CInt(ID)
                    N = N + ID.Length + 2
                Next J
            Else
                Try
                    Me.NVAR = Nothing
                Catch ex As Exception

                End Try

            End If

            ' From version 20.2 the last line holds Type, read up to the next line break.
            If MyVER >= 20.2 Then
                Me.Type = ModMain.GetTextToCharNew(E, N, ControlChars.NewLine)
            End If

        End Sub
        ''' <summary>
        ''' Draws the surface in plan only when it is tied to a perimeter, and PER(iPER) must then
        ''' exist; other surfaces draw nothing.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef PER As List(Of Perimeter3D), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef SCLP As Double)
            Select Case Type
                Case Surface3D.Type_Excavation
                Case Surface3D.Type_Natural
                Case Surface3D.Type_Water
            End Select
            If UsePerimeter = True Then MOD_Draw2DPlan.DrawPlan_PerimeterSurface(g, PER(Me.iPER), NN, NV, MyG, MyI, Xo, Yo, SCLP, Me.MyColor, 0)
        End Sub

        ''' <summary>
        ''' Returns the DTM elevation at (x, y) when a triangulation exists and contains the point.
        ''' Otherwise it returns the flat Zuser elevation of stage MyN1, clamped to the last stored
        ''' stage, so Zuser must not be Nothing on either fallback path.
        ''' </summary>
        Public Function GetElevationAtXY(ByRef x As Double, ByRef y As Double, ByRef MyN1 As Integer) As Double
            Dim nDTM = Me.GetDtm
            If nDTM Is Nothing Then
                Dim i = Math.Min(Me.Zuser.GetUpperBound(0), MyN1)
                Return Me.Zuser(i)
            End If

            Dim nZ = Me.GetElevationDTM(nDTM, x, y)
            If Not nZ Is Nothing Then Return CDbl(nZ)

            Dim ii = Math.Min(Me.Zuser.GetUpperBound(0), MyN1)
            Return Me.Zuser(ii)
        End Function
        ''' <summary>
        ''' Finds a triangle containing (x, y) within the DTM's VertexSearchRange and interpolates
        ''' the elevation inside the first one found. Returns Nothing when no triangle is found,
        ''' which GetElevationAtXY checks before converting.
        ''' </summary>
        Public Function GetElevationDTM(ByRef nDTM As ValriLix.Dtm.sDtm, ByRef x As Double, ByRef y As Double)
            Dim nNode As New Node3D
            nNode.X = x
            nNode.Y = y
            Dim tNode As New ValriLix.Dtm.sDtmVertexL
            tNode.x = nNode.X
            tNode.y = nNode.Y
            Dim tri = nDTM.FindTriangleContainingPointInRange(tNode, True, nDTM.VertexSearchRange)

            If Not tri Is Nothing AndAlso tri.Count > 0 Then
                Return nDTM.InterpolatePointElevationInTriangle(tNode.x, tNode.y, tri(0).id)
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Writes all surfaces under one GENNAME element, each as a Surface3D element whose ID is
        ''' its list position, counting from 0.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Surface3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            Dim ID As Integer = -1
            For Each ITM In L
                ID = ID + 1
                ITM.WriteToXML(wn, "Surface3D", CStr(ID))
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L and rebuilds it in document order from every Surface3D child. Other element
        ''' names are skipped, and the ID attribute is not read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Surface3D))
            L.Clear()
            For Each nodo1 As Xml.XmlNode In wn
                Select Case nodo1.LocalName
                    Case "Surface3D"
                        Dim itmN As New Surface3D
                        itmN.ReadXML(nodo1.ChildNodes)
                        L.Add(itmN)
                End Select
            Next nodo1
        End Sub

        ''' <summary>
        ''' Writes one surface element, with booleans and numbers converted to text implicitly. Topo
        ''' points, stage sets and the lite DTM are written only when present, the DTM as an XML
        ''' string embedded in an element. ReadXML matches these element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("UsePerimeter", UsePerimeter)
            wn.WriteElementString("iPER", iPER)
            wn.WriteElementString("PerimeterTag", PerimeterTag)
            wn.WriteElementString("ForceZ", ForceZ)
            wn.WriteElementString("ForceZfix", ForceZfix)
            wn.WriteElementString("ForceZvar", ForceZvar)
            wn.WriteElementString("ForceZper", ForceZper)
            WriteIntegerArrayToXML(wn, "NFIX", NFIX, "array")
            WriteIntegerArrayToXML(wn, "NVAR", NVAR, "array")
            wn.WriteElementString("Z", Z)
            wn.WriteElementString("Zper", Zper)
            wn.WriteElementString("Zfix", Zfix)
            wn.WriteElementString("Zvar", Zvar)
            wn.WriteElementString("Type", Type)
            wn.WriteElementString("MyColor", MyColor.ToArgb)
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            WriteDoubleArrayToXM(wn, "Zuser", Zuser, "array")
            wn.WriteElementString("UserZ", CStr(UserZ))
            wn.WriteElementString("UseWallOffset", CStr(UseWallOffset))
            wn.WriteElementString("WP_Index", CStr(WP_Index))
            wn.WriteElementString("ExcavationType", CStr(ExcavationType))
            WriteNode3ToXML(wn, RefNode, "RefNode", "Ref")
            WriteNode3ToXML(wn, RefNodeSurvey, "RefNodeSurvey", "Ref")
            wn.WriteElementString("RefAngle", RefAngle)


            If Not Me.TopoPoints Is Nothing Then
                wn.WriteElementString("TopoPointCollection", DxLinkTopoPointWrapper.ExportToXmlString(Me.TopoPoints, True))
            End If

            If Not Me.StageTopo Is Nothing Then
                TopoStageCollection.WriteXMLlist(wn, "StageTopo", Me.StageTopo)
            End If

            If Not Me.SurfaceDtm Is Nothing Then
                wn.WriteElementString("SurfaceDTM", MitaRen.Utilities.XML.ExportToXMLstring(Me.SurfaceDtm, True))
            End If

            wn.WriteElementString("AdjustDueToExcavations", CStr(AdjustDueToExcavations))
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads child elements by name in any order, converting text back through implicit
        ''' conversions. Unknown elements are ignored, and missing ones keep their current or
        ''' default values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            Dim testExcavationAdjust As Boolean = False
            For Each nodo1 As Xml.XmlNode In wn
                Select Case nodo1.LocalName
                    Case "Name" : Name = nodo1.InnerText
                    Case "UsePerimeter" : UsePerimeter = nodo1.InnerText
                    Case "iPER" : iPER = nodo1.InnerText
                    Case "PerimeterTag" : PerimeterTag = nodo1.InnerText
                    Case "ForceZ" : ForceZ = nodo1.InnerText
                    Case "ForceZfix" : ForceZfix = nodo1.InnerText
                    Case "ForceZvar" : ForceZvar = nodo1.InnerText
                    Case "ForceZper" : ForceZper = nodo1.InnerText
                    Case "NFIX" : ReadIntegerArrayFromXML(nodo1, NFIX)
                    Case "NVAR" : ReadIntegerArrayFromXML(nodo1, NVAR)
                    Case "Z" : Z = nodo1.InnerText
                    Case "Zper" : Zper = nodo1.InnerText
                    Case "Zfix" : Zfix = nodo1.InnerText
                    Case "Zvar" : Zvar = nodo1.InnerText
                    Case "Type" : Type = nodo1.InnerText
                    Case "ExcavationType" : ExcavationType = nodo1.InnerText
                    Case "MyColor" : MyColor = Color.FromArgb(CInt(nodo1.InnerText))
                    Case "IsActive" : ReadBooleanArrayFromXML(nodo1, IsActive)
                    Case "Zuser" : ReadDoubleArrayFromXML(nodo1, Zuser)
                    Case "UserZ" : UserZ = nodo1.InnerText
                    Case "UseWallOffset" : UseWallOffset = nodo1.InnerText
                    Case "WP_Index" : WP_Index = nodo1.InnerText
                    Case "RefNode" : ReadNodeFromXML(nodo1, RefNode)
                    Case "RefNodeSurvey" : ReadNodeFromXML(nodo1, RefNodeSurvey)
                    Case "RefAngle" : RefAngle = CDbl(nodo1.InnerText)
                    Case "TopoPointCollection"
                        Me.TopoPoints = DxLinkTopoPointWrapper.ImportFromXml(nodo1.InnerText)
                    Case "StageTopo"
                        ' ReadXMLlist clears StageTopo before filling it, so reading replaces any
                        ' existing stage sets.
                        TopoStageCollection.ReadXMLlist(nodo1.ChildNodes, Me.StageTopo)
                    Case "SurfaceDTM"
                        Me.SurfaceDtm = MitaRen.Utilities.XML.ImportFromXMLString(Of ValriLix.Dtm.sDtmLite)(nodo1.InnerText)
                    Case "AdjustDueToExcavations"
                        ' Records that the file carried this setting, so the default below is not
                        ' applied.
                        testExcavationAdjust = True
                        Me.AdjustDueToExcavations = nodo1.InnerText

                End Select
            Next nodo1

            'Fillin default value when properties where not available in old files
            If Not testExcavationAdjust Then
                ' For files without the element, excavation surfaces default to not adjusting and
                ' every other type to adjusting.
                Me.AdjustDueToExcavations = Me.Type <> Surface3D.Type_Excavation
            End If

            If Not Me.TopoPoints Is Nothing Then
                ' This needs more than three points, although SetSurfaceDTMwithoutGrid itself
                ' accepts three; a DTM already stored in the file is kept.
                If Me.TopoPoints.Points.Count > 3 AndAlso Me.SurfaceDtm Is Nothing Then
                    'Compute Surface DTM
                    Me.SetSurfaceDTMwithoutGrid()
                End If

            End If
        End Sub
        ''' <summary>
        ''' Raises ELMax to the highest point elevation. The caller seeds ELMax, and with no points
        ''' it stays unchanged. Example: ELMax 10 with points at 8 and 12 becomes 12.
        ''' </summary>
        Public Sub SetMaxTopoPointEL(ByRef ELMax As Double)
            If Me.TopoPoints Is Nothing Then Exit Sub
            If Me.TopoPoints.Points.Count = 0 Then Exit Sub
            For i = 0 To Me.TopoPoints.Points.Count - 1
                ELMax = Math.Max(ELMax, Me.TopoPoints.Points.Item(i).z)
            Next i
        End Sub
        ''' <summary>
        ''' Lowers ELMin to the lowest point elevation, with the same accumulation rules as
        ''' SetMaxTopoPointEL.
        ''' </summary>
        Public Sub SetMinTopoPointEL(ByRef ELMin As Double)
            If Me.TopoPoints Is Nothing Then Exit Sub
            If Me.TopoPoints.Points.Count = 0 Then Exit Sub
            For i = 0 To Me.TopoPoints.Points.Count - 1
                ELMin = Math.Min(ELMin, Me.TopoPoints.Points.Item(i).z)
            Next i
        End Sub
        ''' <summary>
        ''' Lowest elevation over all stages when per-stage values exist, otherwise the single Z.
        ''' </summary>
        Public Function GetMinElevation() As Double
            If Not Me.Zuser Is Nothing Then
                Return Mod_Math.Array_FindMin(Me.Zuser)
            Else
                Return Me.Z
            End If
        End Function
        ''' <summary>
        ''' Scales stored lengths by u.L: Z, the per-stage elevations, the survey points, the DTM
        ''' vertices and every stage point set.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion)
            Me.Z *= u.L
            Array_Multiply(Me.Zuser, u.L)

            Me.ModifyUnitsTopoPoints(u.L)
            If Not Me.SurfaceDtm Is Nothing Then
                For i = 0 To Me.SurfaceDtm.vertexList.Count - 1
                    Me.SurfaceDtm.vertexList(i).x *= u.L
                    Me.SurfaceDtm.vertexList(i).y *= u.L
                    Me.SurfaceDtm.vertexList(i).z *= u.L
                Next
                ' Scaling keeps the vertex count, which GetDtm would not notice, so the cache is
                ' dropped to force a rebuild.
                Me.dtmCache = Nothing
            End If
            If Me.StageTopo Is Nothing Then Exit Sub
            For Each [sTop] In Me.StageTopo
                If [sTop].TopoPoints Is Nothing Then Continue For
                If [sTop].TopoPoints.Points Is Nothing Then Continue For
                For Each pt In [sTop].TopoPoints.Points
                    pt.x *= u.L
                    pt.y *= u.L
                    pt.z *= u.L
                Next
            Next
        End Sub
        ''' <summary>
        ''' Multiplies x, y and z of every survey point by conv; absent points are ignored.
        ''' </summary>
        Public Sub ModifyUnitsTopoPoints(ByRef conv As Double)
            If Me.TopoPoints Is Nothing Then Exit Sub
            If Me.TopoPoints.Points Is Nothing Then Exit Sub

            For Each pt In Me.TopoPoints.Points
                pt.x *= conv
                pt.y *= conv
                pt.z *= conv
            Next

        End Sub
        ''' <summary>
        ''' Shifts the survey points and the DTM vertices by dx, dy and dz.
        ''' </summary>
        Public Sub MovePlan(ByRef dx As Double, ByRef dy As Double, dz As Double)
            If Not Me.TopoPoints Is Nothing Then
                For Each pt In Me.TopoPoints.Points
                    pt.x += dx
                    pt.y += dy
                    pt.z += dz
                Next
            End If

            'Adjust the dtm too
            If Not Me.SurfaceDtm Is Nothing Then
                For i = 0 To Me.SurfaceDtm.vertexList.Count - 1
                    Me.SurfaceDtm.vertexList(i).x += dx
                    Me.SurfaceDtm.vertexList(i).y += dy
                    Me.SurfaceDtm.vertexList(i).z += dz
                Next
                ' The shift keeps the vertex count, so the cache is cleared to make GetDtm rebuild
                ' from the moved vertices.
                Me.dtmCache = Nothing
            End If

        End Sub

        ''' <summary>
        ''' True only when every surface in L has the same elevation at both stages; an empty list
        ''' gives True.
        ''' </summary>
        Public Shared Function IsSameFromStage(ByRef L As List(Of Surface3D), ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Boolean
            For Each Sp In L
                If Sp.IsSameFromStage(MyN1, MyN2) = False Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Compares the two stages after clamping both to the last IsActive index (0 when absent):
        ''' with bounds 0 to 2, stages 3 and 5 both map to 2 and compare equal. Surfaces with survey
        ''' points always report the same. A Zuser that is too short or missing is caught and also
        ''' reported as the same.
        ''' </summary>
        Public Function IsSameFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Boolean

            Dim nMax As Integer = 0
            If Me.IsActive IsNot Nothing Then nMax = Me.IsActive.GetUpperBound(0)
            Dim i1 As Integer = Math.Min(nMax, MyN1)
            Dim i2 As Integer = Math.Min(nMax, MyN2)
            If i1 = i2 Then Return True

            'IF IS TOPOGRAPHIC SURFACE EXIT IMMEDIATELY
            If Not Me.TopoPoints Is Nothing Then
                If Not Me.TopoPoints.Points Is Nothing Then
                    If Me.TopoPoints.Points.Count > 0 Then Return True
                End If
            End If
            Try
                If Me.Zuser(i1) = Me.Zuser(i2) Then Return True Else Return False
            Catch ex As Exception
                'TOPOGRAPHIC SURFACE
                Return True
            End Try
        End Function
        ''' <summary>
        ''' Returns the first surface of the given Type whose WP_Index equals iWP, or Nothing when
        ''' the list is empty or none matches.
        ''' </summary>
        Public Shared Function returnFromPerimeterIndex(ByVal iWP As Integer, ByRef L As List(Of Surface3D), ByRef TYPE_TO_MATCH As Integer) As Surface3D
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each ITEM In L
                If ITEM.Type = TYPE_TO_MATCH Then
                    If ITEM.WP_Index = iWP Then Return ITEM
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Copies the survey points whose x and y lie inside the box, bounds included. Returns
        ''' Nothing when there are no points, but an empty list when points exist and none fall
        ''' inside.
        ''' </summary>
        Public Function TopoPointsWithinBoxPerimeter(ByRef xMin As Double, ByRef yMIN As Double, ByRef xMAX As Double, ByRef yMAX As Double) As List(Of Node3D)
            If Me.TopoPoints Is Nothing Then Return Nothing
            If Me.TopoPoints.Points.Count = 0 Then Return Nothing
            Dim L As New List(Of Node3D)

            For Each pt In Me.TopoPoints.Points
                If pt.x >= xMin And pt.x <= xMAX Then
                    If pt.y <= yMAX And pt.y >= yMIN Then
                        L.Add(New Node3D With {.X = pt.x, .Y = pt.y, .Z = pt.z})
                    End If
                End If
            Next

            Return L
        End Function

        ''' <summary>
        ''' Finds the survey point nearest to (x, y) in plan, ignoring z. The search starts at a
        ''' distance of 100000, so only closer points can match, and ties keep the earlier point.
        ''' DISTFINAL receives the distance; when nothing is found it stays -1 and the function
        ''' returns Nothing.
        ''' </summary>
        Public Function GetClosestPoint(ByRef x As Double, ByRef y As Double, Optional ByRef DISTFINAL As Double = -1) As Node3D
            DISTFINAL = -1
            If Me.TopoPoints Is Nothing Then Return Nothing
            If Me.TopoPoints.Points.Count = 0 Then Return Nothing

            Dim ptF As Node3D
            Dim DIST As Double = 100000
            Dim dist2 As Double = 0
            For Each pt In Me.TopoPoints.Points
                dist2 = System.Math.Sqrt((pt.x - x) ^ 2 + (pt.y - y) ^ 2)
                If dist2 < DIST Then
                    ptF = New Node3D With {.X = pt.x, .Y = pt.y, .Z = pt.z}
                    DIST = dist2
                    DISTFINAL = DIST
                End If
            Next
            Return ptF
        End Function
        ''' <summary>
        ''' Widens the given extents to cover every survey point. With OptResetVals the extents are
        ''' first seeded from the first point; pass False to accumulate over several surfaces using
        ''' values the caller already holds.
        ''' </summary>
        Public Sub FindMaxMinXY(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zMIN As Double, ByRef Zmax As Double, Optional OptResetVals As Boolean = True)
            If Me.TopoPoints Is Nothing Then Exit Sub
            If Me.TopoPoints.Points Is Nothing Then Exit Sub
            If Me.TopoPoints.Points.Count = 0 Then Exit Sub

            If OptResetVals Then
                xmin = Me.TopoPoints.Points(0).x
                xmax = xmin
                ymin = Me.TopoPoints.Points(0).y
                ymax = ymin
                zMIN = Me.TopoPoints.Points(0).z
                Zmax = zMIN
            End If

            For Each pt In Me.TopoPoints.Points
                xmin = Math.Min(pt.x, xmin)
                xmax = Math.Max(xmax, pt.x)
                ymin = Math.Min(pt.y, ymin)
                ymax = Math.Max(pt.y, ymax)
                zMIN = Math.Min(pt.z, zMIN)
                Zmax = Math.Max(pt.z, Zmax)
            Next
        End Sub
        ''' <summary>
        ''' A surface without a perimeter covers the whole plan, so any point counts as inside;
        ''' otherwise the test is delegated to the perimeter at iPER.
        ''' </summary>
        Public Function IsWithinPerimeter(ByRef P3 As Project3D_Deep, ByRef x As Double, ByRef y As Double) As Boolean

            If Me.UsePerimeter = False Then Return True

            Return P3.Perimeters3D(Me.iPER).PointIsWithinPerimeter(P3.NODES, P3.NODES_VAR, x, y)
        End Function

        ''' <summary>
        ''' Builds node rings for a benched edge. The perimeter itself goes at ELPER. An optional
        ''' ring offset by -BermTOPWidth also goes at ELPER. Another optional ring, offset by minus
        ''' the top width (negatives taken as zero) minus the slope width, goes at ELinside.
        ''' Example: top 2 and slope 3 give offsets 0, -2 and -5, appended in that order.
        ''' </summary>
        Public Function SetBenchedFromPerimeter(ByRef PER As Perimeter3D, ByRef ELPER As Double, ByRef ELinside As Double, ByRef BermTOPWidth As Double, ByRef BermSlopeWidth As Double, ByRef P3 As Project3D_Deep) As List(Of NODE)
            Dim result As New List(Of NODE)
            Dim pl = PER.GetPerimeterPlanNodes(0, P3.NODES, P3.NODES_VAR)
            NODE.SetElevations(pl, ELPER)
            result.AddRange(pl)
            If BermTOPWidth > 0 Then
                Dim plT = PER.GetPerimeterPlanNodes(-BermTOPWidth, P3.NODES, P3.NODES_VAR)
                NODE.SetElevations(plT, ELPER)
                result.AddRange(plT)
            End If
            If BermSlopeWidth > 0 Then
                Dim plV = PER.GetPerimeterPlanNodes(-Math.Max(BermTOPWidth, 0) - BermSlopeWidth, P3.NODES, P3.NODES_VAR)
                NODE.SetElevations(plV, ELinside)
                result.AddRange(plV)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Delegates to TopoStageCollection.ReturnStageTopoForStage with this surface's stage sets.
        ''' </summary>
        Public Function ReturnStageTopoForStage(ByRef MyN As Integer) As TopoStageCollection
            Return TopoStageCollection.ReturnStageTopoForStage(MyN, Me.StageTopo)
        End Function

        ''' <summary>
        ''' Replaces the per-stage arrays with one active stage per elevation in EL, in order; an
        ''' empty list gives empty arrays.
        ''' </summary>
        Public Sub GenerateFromElevationList(ByRef EL As List(Of Double))
            Dim n = EL.Count - 1
            ReDim Me.IsActive(0 To n)
            ReDim Me.Zuser(0 To n)
            For j = 0 To n
                Me.IsActive(j) = True
                Me.Zuser(j) = EL(j)
            Next j

        End Sub


    End Class
    ''' <summary>
    ''' A set of survey points that applies from a given stage onward, or only at that stage,
    ''' depending on ActivateType.
    ''' </summary>
    Public Class TopoStageCollection
        ''' <summary>
        ''' Stage number the set belongs to; ReturnStageTopoForStage and ReturnEffectiveItemIndex
        ''' compare it with the requested stage.
        ''' </summary>
        Public MyStage As Integer
        ''' <summary>
        ''' ActivateType_FromStage lets the set also apply to later stages, while
        ''' ActivateType_OnlyThisStage limits it to an exact stage match.
        ''' </summary>
        Public ActivateType As Integer = 0
        Public Const ActivateType_FromStage As Integer = 0
        Public Const ActivateType_OnlyThisStage As Integer = 1

        Public TopoPoints As ValriLix.TopoPointCollection

        ''' <summary>
        ''' Returns an independent copy, with the points cloned through XML serialization.
        ''' </summary>
        Public Function Clone() As TopoStageCollection
            Dim result As New TopoStageCollection
            result.MyStage = Me.MyStage
            result.ActivateType = Me.ActivateType

            If Not Me.TopoPoints Is Nothing Then
                result.TopoPoints = MitaRen.Utilities.XML.CloneThroughSerialization(Of ValriLix.TopoPointCollection)(Me.TopoPoints)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the index of the item with the highest MyStage not above MyN, regardless of
        ''' ActivateType. Ties keep the first item, negative stages never match, and the result is
        ''' -1 when nothing qualifies. Example: stages 0, 2 and 5 with MyN 4 give the index of the
        ''' stage 2 item.
        ''' </summary>
        Public Shared Function ReturnEffectiveItemIndex(ByRef MyN As Integer, ByRef L As List(Of TopoStageCollection)) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            Dim mystage As Integer = -1
            Dim matchIndex As Integer = -1
            For i = 0 To L.Count - 1
                If L(i).MyStage <= MyN And L(i).MyStage > mystage Then
                    mystage = L(i).MyStage
                    matchIndex = i
                End If

            Next
            Return matchIndex

        End Function


        ''' <summary>
        ''' The default element name is the one ReadXMLlist looks for, and WriteXMLlist relies on it
        ''' by passing only the ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TOPOSTAGECOLLECTION")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("MyStage", CStr(MyStage))
            wn.WriteElementString("ActivateType", CStr(ActivateType))
            If Not Me.TopoPoints Is Nothing Then
                wn.WriteElementString("TopoPointCollection", DxLinkTopoPointWrapper.ExportToXmlString(Me.TopoPoints, True))
            End If
            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Reads MyStage, ActivateType and the points by element name; missing elements keep their
        ''' defaults.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each nodo1 As Xml.XmlNode In wn
                Select Case nodo1.LocalName
                    Case "MyStage" : MyStage = CInt(nodo1.InnerText)
                    Case "ActivateType" : ActivateType = CInt(nodo1.InnerText)
                    Case "TopoPointCollection"
                        Me.TopoPoints = DxLinkTopoPointWrapper.ImportFromXml(nodo1.InnerText)
                End Select
            Next nodo1
        End Sub
        ''' <summary>
        ''' Writes the sets under one GENNAME element, each with its list position as ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of TopoStageCollection))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            Dim ID As Integer = -1
            For Each ITM In L
                ID = ID + 1
                ITM.WriteToXML(wn, CStr(ID))
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L and reads every TOPOSTAGECOLLECTION child in document order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TopoStageCollection))
            L.Clear()
            For Each nodo1 As Xml.XmlNode In wn
                Select Case nodo1.LocalName
                    Case "TOPOSTAGECOLLECTION"
                        Dim itmN As New TopoStageCollection
                        itmN.ReadXML(nodo1.ChildNodes)
                        L.Add(itmN)
                End Select
            Next nodo1
        End Sub

        ''' <summary>
        ''' Appends one point per node, using the node's own elevation. OptReset discards any
        ''' existing points first; without it, points are added to the existing collection, which is
        ''' created when absent.
        ''' </summary>
        Public Sub AddNodesToTopoPoints(ByRef L As List(Of NODE), ByVal OptReset As Boolean)
            If OptReset Then
                Me.TopoPoints = New ValriLix.TopoPointCollection
                Me.TopoPoints.Points.Clear()
            End If
            If Me.TopoPoints Is Nothing Then Me.TopoPoints = New ValriLix.TopoPointCollection
            For Each n In L
                Me.TopoPoints.Points.Add(New ValriLix.Entities.sTopoPoint With {.x = n.X, .y = n.Y, .z = n.Z})
            Next
        End Sub

        ''' <summary>
        ''' Same as the other overload, except every added point gets ForcedElevation instead of the
        ''' node's Z.
        ''' </summary>
        Public Sub AddNodesToTopoPoints(ByRef L As List(Of NODE), ByVal OptReset As Boolean, ByVal ForcedElevation As Double)
            If OptReset Then
                Me.TopoPoints = New ValriLix.TopoPointCollection
                Me.TopoPoints.Points.Clear()
            End If
            If Me.TopoPoints Is Nothing Then Me.TopoPoints = New ValriLix.TopoPointCollection
            For Each n In L
                Me.TopoPoints.Points.Add(New ValriLix.Entities.sTopoPoint With {.x = n.X, .y = n.Y, .z = ForcedElevation})
            Next
        End Sub


        ''' <summary>
        ''' Chooses the point set for stage MyN. An item whose MyStage equals MyN wins regardless of
        ''' its ActivateType; otherwise the latest earlier item marked FromStage applies. Example:
        ''' items at stage 1 (from stage) and stage 3 (only this stage) with MyN 4 return the stage
        ''' 1 item. Returns Nothing when neither exists.
        ''' </summary>
        Public Shared Function ReturnStageTopoForStage(ByRef MyN As Integer, ByRef L As List(Of TopoStageCollection)) As TopoStageCollection

            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            'first try grabbing the item with the exact matching stage
            For Each S In L
                If S.MyStage = MyN Then
                    Return S
                End If
            Next

            Dim MaxIndex As Integer = -1
            Dim MaxStage As Integer = -1

            For i = 0 To L.Count - 1
                If L(i).MyStage < MyN And L(i).ActivateType = 0 Then
                    If L(i).MyStage > MaxStage Then
                        MaxStage = L(i).MyStage
                        MaxIndex = i
                    End If
                End If
            Next

            ' No earlier from-stage item was found.
            If MaxStage < 0 Then Return Nothing

            Return L(MaxIndex)

        End Function

        ''' <summary>
        ''' True when at least one point exists; an empty collection falls through to the function's
        ''' default value of False.
        ''' </summary>
        Public Function HasPoints() As Boolean
            If Me.TopoPoints Is Nothing Then Return False
            If Me.TopoPoints.Points Is Nothing Then Return False
            If Me.TopoPoints.Points.Count > 0 Then Return True

        End Function

        ''' <summary>
        ''' Same box filter as Surface3D.TopoPointsWithinBoxPerimeter: bounds are inclusive, and the
        ''' result is Nothing when there are no points.
        ''' </summary>
        Public Function TopoPointsWithinBoxPerimeter(ByRef xMin As Double, ByRef yMIN As Double, ByRef xMAX As Double, ByRef yMAX As Double) As List(Of Node3D)
            If Me.TopoPoints Is Nothing Then Return Nothing
            If Me.TopoPoints.Points.Count = 0 Then Return Nothing
            Dim L As New List(Of Node3D)

            For Each pt In Me.TopoPoints.Points
                If pt.x >= xMin And pt.x <= xMAX Then
                    If pt.y <= yMAX And pt.y >= yMIN Then
                        L.Add(New Node3D With {.X = pt.x, .Y = pt.y, .Z = pt.z})
                    End If
                End If
            Next

            Return L
        End Function

        ''' <summary>
        ''' Nearest point in plan, with the same 100000 starting distance and the same -1 DISTFINAL
        ''' rule as Surface3D.GetClosestPoint.
        ''' </summary>
        Public Function GetClosestPoint(ByRef x As Double, ByRef y As Double, Optional ByRef DISTFINAL As Double = -1) As Node3D
            DISTFINAL = -1
            If Me.TopoPoints Is Nothing Then Return Nothing
            If Me.TopoPoints.Points.Count = 0 Then Return Nothing

            Dim ptF As Node3D
            Dim DIST As Double = 100000
            Dim dist2 As Double = 0
            For Each pt In Me.TopoPoints.Points
                dist2 = System.Math.Sqrt((pt.x - x) ^ 2 + (pt.y - y) ^ 2)
                If dist2 < DIST Then
                    ptF = New Node3D With {.X = pt.x, .Y = pt.y, .Z = pt.z}
                    DIST = dist2
                    DISTFINAL = DIST
                End If
            Next
            Return ptF
        End Function

        ''' <summary>
        ''' Returns the elevation of the nearest point without interpolation. Callers need at least
        ''' one point within the search distance, since otherwise GetClosestPoint returns Nothing.
        ''' </summary>
        Public Function GetElevationAtPoint(ByRef x As Double, ByRef y As Double) As Double
            Return Me.GetClosestPoint(x, y).Z
        End Function

    End Class

End Module
