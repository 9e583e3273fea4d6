' Post-processing and editing routines for a DesignSection, which holds one stage holder per wall
' in Staging. Each stage holder has an S array with one entry per construction stage. The routines
' remap reinforcement indexes after layers are deleted, build the MSE factor-of-safety table, and
' insert a new wall at a given x. Wall insertion splits an existing ground-surface profile with
' CreatePointListLeftAndRightOfXforStage and writes the two parts back through the PassPointList
' helpers. The remaining functions check which surcharges and load types act at a stage, and
' gather per-sample reactions, moments and shears from STAT into arrays for statistical plots,
' dropping samples where the spring model failed.
Imports DeepEX


Partial Module MOD_DesignSection
    '/////////////////////////////////////////////////////////////////////////////////////
    Partial Public Class DesignSection



        '//////////////////////////////////////////////////////////////////////////////////

        Public Sub AdjustSoilReinforcementsIndexesGeoGrids(ByRef InitGrid As List(Of Integer), ByRef InitGeotext As List(Of Integer), ByRef InitStrips As List(Of Integer))
            'these lists contain the original list of indexes prior to calling the delete method
            'I now need to adjust both the list of propped supports and the list of soil reinforcing

            'step 1: adjust the propped supports (index indicates the layer index)
            If (Me.Supports.Count > 0) Then

                ' Each list holds the layer indexes that existed before deletion, so an old index
                ' found at position p becomes p. For example, InitGrid {0,2,5} maps old index 5 to
                ' 2. A support whose layer is gone falls back to index 0.
                If InitGrid IsNot Nothing Then
                    For Each S In Me.Supports
                        ' Support type 9 pairs with InitGrid, type 10 with InitGeotext and type 8
                        ' with InitStrips; a Nothing list leaves that support type untouched.
                        If S.Type = 9 Then
                            If InitGrid.Contains(S.Index) Then
                                S.Index = InitGrid.IndexOf(S.Index)
                            Else
                                S.Index = 0
                            End If
                        End If
                    Next
                End If

                If InitGeotext IsNot Nothing Then
                    For Each S In Me.Supports
                        If S.Type = 10 Then
                            If InitGeotext.Contains(S.Index) Then
                                S.Index = InitGeotext.IndexOf(S.Index)
                            Else
                                S.Index = 0
                            End If
                        End If
                    Next
                End If

                If InitStrips IsNot Nothing Then
                    For Each S In Me.Supports
                        If S.Type = 8 Then
                            If InitStrips.Contains(S.Index) Then
                                S.Index = InitStrips.IndexOf(S.Index)
                            Else
                                S.Index = 0
                            End If
                        End If
                    Next
                End If
            End If


            'step 2: adjust the SoilReinforcement entities
            If (Me.SoilReinforcements.Count <> 0) Then

                ' Reinforcement type 0 is remapped with the strip list, type 1 with the grid list
                ' and type 2 with the geotextile list, using the same position lookup and fallback
                ' to 0 as the supports.
                If InitStrips IsNot Nothing Then
                    For Each SR In Me.SoilReinforcements
                        If SR.Type = 0 Then
                            If InitStrips.Contains(SR.Index) Then
                                SR.Index = InitStrips.IndexOf(SR.Index)
                            Else
                                SR.Index = 0
                            End If
                        End If
                    Next
                End If

                If InitGrid IsNot Nothing Then
                    For Each SR In Me.SoilReinforcements
                        If SR.Type = 1 Then
                            If InitGrid.Contains(SR.Index) Then
                                SR.Index = InitGrid.IndexOf(SR.Index)
                            Else
                                SR.Index = 0
                            End If
                        End If
                    Next
                End If

                If InitGeotext IsNot Nothing Then
                    For Each SR In Me.SoilReinforcements
                        If SR.Type = 2 Then
                            If InitGeotext.Contains(SR.Index) Then
                                SR.Index = InitGeotext.IndexOf(SR.Index)
                            Else
                                SR.Index = 0
                            End If
                        End If
                    Next
                End If
            End If

        End Sub
        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
        'SPECIFIC TO MSE WALL ANALYSIS (But too many changes to the 2 charts to write new type of section
        'so the workflow is to create a new object of type DesignSection and then set the design section
        'to the DeepWall lines so that I can use all the subroutines to manipulate the sections while they
        'are still DeepWall type
        '********************************************************************************************************************
        Public Function GenerateMSEtableSummary(ByRef Windex As Integer) As String(,)

            Dim nST As Integer = Me.GetNumberOfStages()
            ' The array is 4 rows by nST+2 columns. Column 0 holds the row labels and stage i
            ' fills column i+1. For example, 3 stages (nST = 2) give a 4x4 table.
            Dim output(3, nST + 1) As String

            output(0, 0) = "Stage"
            output(1, 0) = "FS Sliding"
            output(2, 0) = "FS Bearing"
            output(3, 0) = "FS rotational"

            Dim C As Integer = 0
            For i = 0 To nST
                C = C + 1
                ' Stage names always come from wall 0, while the safety factors come from the wall
                ' at Windex.
                output(0, C) = Me.Staging(0).S(i).Name
                If (Me.Staging(Windex).S(i).AnyWallIsActive) Then
                    If (Me.Staging(Windex).S(i).HasMSE_FSsliding) Then
                        ' Math.Round returns a Double that is turned into a string when it is
                        ' stored, so 1.23456 is written as "1.235".
                        output(1, C) = Math.Round(Me.Staging(Windex).S(i).FS_Sliding_MSE, 3)
                    Else
                        output(1, C) = "-"
                    End If
                    If (Me.Staging(Windex).S(i).HasMSE_FSbearing) Then
                        ' Bearing and rotational factors share the HasMSE_FSbearing flag, so both
                        ' show "-" together.
                        output(2, C) = Math.Round(Me.Staging(Windex).S(i).FS_Bearing_MSE, 3)
                        output(3, C) = Math.Round(Me.Staging(Windex).S(i).FS_ROT_MSE, 3)
                    Else
                        output(2, C) = "-"
                        output(3, C) = "-"
                    End If

                Else
                    output(1, C) = "-"
                    output(2, C) = "-"
                    output(3, C) = "-"
                End If
            Next
            GenerateMSEtableSummary = output
        End Function

        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
        Public Sub InsertWallAtX(ByRef xINS As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            'passing the MyN (the current stage) is needed to get the surface at the current stage
            'as the same passed surface should be attached to the newly inserted wall
            '-----------------------------
            'this subroutine inserts a wall at location XD
            'and it passes the surface and substructures from one or more walls, if xd lies in between
            'this function assumes that these are stage holder changes that will be passed at the end of the
            'sub-class that completed this operation....
            Dim WallsAtXd As List(Of Integer) = ListOfWallsAtX(xINS, MyN)
            Dim PU As String = ProjectInfo.UnitL
            Dim PF As String = ProjectInfo.UnitF

            Dim j As Integer, i As Integer, K As Integer
            Dim IWall1 As Integer, IWall2 As Integer
            Dim WZ As Double, xmax As Double
            Dim ZS As Double
            ' ZS is the ground elevation at xINS for stage MyN and becomes the top of the new
            ' wall.
            ZS = Mod_SVE.Y_SurfaceGeneral(MyN, xINS, Me, P3)
            ' With one wall found the new wall is added outside it; with two found it is placed
            ' between them. Any other count makes no change.
            Select Case WallsAtXd.Count
                Case 1
                    'stringhe get moved to new location
                    Dim vl As List(Of MODgraphs.Dpoint)
                    Dim vr As List(Of MODgraphs.Dpoint)
                    IWall1 = -1 'the new one
                    IWall2 = (WallsAtXd(0))

                    Call Mod_SVE.Y_SurfaceGeneral(MyN, xINS, Me, P3)


                    ' A point right of the first point on the existing wall's right surface sends
                    ' the new wall to the right end; otherwise it goes to the left end.
                    If (xINS > Me.Staging(WallsAtXd(0)).S(MyN).SurfaceR(0).X) Then
                        '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
                        Call DeepCommandCenter.ADD_WALL_TO_RIGHT(Me, P3)
                        '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&

                        IWall1 = Me.GetNumberOfWalls()
                        ' The index from GetNumberOfWalls is taken as the wall just appended by
                        ' ADD_WALL_TO_RIGHT.
                        Me.Staging(IWall1).MyWall.X = xINS
                        Me.Staging(IWall1).MyWall.Top = ZS
                        WZ = Me.GetWallSection(IWall1, P3).GetSectionWidth
                        ' The ground between xINS and xmax lies under the new wall's width, so
                        ' surface points in that band are dropped from both sides.
                        xmax = xINS + WZ

                        For j = 0 To Me.GetNumberOfStages()
                            vl = New List(Of MODgraphs.Dpoint)
                            vr = New List(Of MODgraphs.Dpoint)
                            ' Every stage splits the old wall's right surface. The part left of
                            ' xINS becomes the old wall's new right surface and also the new
                            ' wall's left surface. The part right of xmax becomes the new wall's
                            ' right surface.
                            Call CreatePointListLeftAndRightOfXforStage(vl, vr, xINS, xmax, Me.Staging(IWall2).S(j).SurfaceR)
                            Call PassPointListToLeftSurface(Me.Staging(IWall1).S(j), vl)
                            Call PassPointListToRightSurface(Me.Staging(IWall1).S(j), vr)
                            Call PassPointListToRightSurface(Me.Staging(IWall2).S(j), vl)
                            ' Both water levels of the new wall are copied from the old wall's
                            ' excavation-side level for the same stage.
                            Me.Staging(IWall1).S(j).Water.Z = Me.Staging(IWall2).S(j).Water.Zexc 'A trailing water will be by default inherited from the center one
                            Me.Staging(IWall1).S(j).Water.Zexc = Me.Staging(IWall2).S(j).Water.Zexc 'A trailing water will be by default inherited from the center one

                        Next
                    Else
                        'pass surface to the left

                        '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
                        Call DeepCommandCenter.ADD_WALL_TO_LEFTSIDE(Me)
                        '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
                        IWall1 = 0
                        ' The code treats index 0 as the new wall and index 1 as the wall whose
                        ' left surface is split.
                        IWall2 = 1


                        Me.Staging(IWall1).MyWall.X = xINS
                        Me.Staging(IWall1).MyWall.Top = ZS
                        WZ = Me.GetWallSection(IWall1, P3).GetSectionWidth
                        xmax = xINS + WZ

                        For j = 0 To Me.GetNumberOfStages()
                            vl = New List(Of MODgraphs.Dpoint)
                            vr = New List(Of MODgraphs.Dpoint)
                            ' Mirror of the right-side case: the old wall's left surface is split.
                            ' The outer part becomes the new wall's left surface, and the part
                            ' right of xmax becomes both the new wall's right surface and the old
                            ' wall's new left surface.
                            Call CreatePointListLeftAndRightOfXforStage(vl, vr, xINS, xmax, Me.Staging(IWall2).S(j).SurfaceL)
                            Call PassPointListToLeftSurface(Me.Staging(IWall1).S(j), vl)
                            Call PassPointListToRightSurface(Me.Staging(IWall1).S(j), vr)
                            Call PassPointListToLeftSurface(Me.Staging(IWall2).S(j), vr)
                            ' On this side both water levels are taken from the adjacent wall's Z
                            ' rather than Zexc.
                            Me.Staging(IWall1).S(j).Water.Z = Me.Staging(IWall2).S(j).Water.Z 'A trailing water will be by default inherited from adjacent wall
                            Me.Staging(IWall1).S(j).Water.Zexc = Me.Staging(IWall2).S(j).Water.Z 'A trailing water will be by default inherited from adjacent wall
                        Next

                    End If
                Case 2
                    'inherit the center wall that contains the trailer
                    'stringhe get moved on center wall
                    IWall1 = WallsAtXd(1)
                    IWall2 = WallsAtXd(0)
                    Call Mod_SVE.Y_SurfaceGeneral(MyN, xINS, Me, P3)
                    ' The clone carries every stage, water setting and wall property of the left
                    ' wall; only X and Top are changed before the surfaces are rewritten.
                    Dim S_NEW As MOD_StageHolders.StageHolder = Me.Staging(IWall2).Clone
                    S_NEW.MyWall.X = xINS
                    S_NEW.MyWall.Top = ZS
                    ' The width comes from the left wall's section, which the clone shares, so the
                    ' dropped band matches the new wall's width.
                    Dim WZ2 As Double = Me.GetWallSection(IWall2, P3).GetSectionWidth
                    Dim xmax2 As Double = xINS + WZ2

                    For j = 0 To GetNumberOfStages()
                        Dim vlist As New List(Of MODgraphs.Dpoint)
                        Dim vrlst As New List(Of MODgraphs.Dpoint)
                        ' One split of the left wall's right surface serves three stage records.
                        ' The left part stays on the left wall, the right part becomes the right
                        ' wall's left surface, and the new wall gets both parts.
                        Call CreatePointListLeftAndRightOfXforStage(vlist, vrlst, xINS, xmax2, Me.Staging(IWall2).S(j).SurfaceR)
                        Call PassPointListToLeftSurface(S_NEW.S(j), vlist)
                        Call PassPointListToRightSurface(S_NEW.S(j), vrlst)
                        Call PassPointListToRightSurface(Me.Staging(IWall2).S(j), vlist)
                        Call PassPointListToLeftSurface(Me.Staging(IWall1).S(j), vrlst)

                        S_NEW.S(j).Water.Z = Me.Staging(IWall2).S(j).Water.Zexc 'A trailing water will be by default inherited from the center one
                        S_NEW.S(j).Water.Zexc = Me.Staging(IWall2).S(j).Water.Zexc 'A trailing water will be by default inherited from the center one

                    Next
                    ' Inserting at IWall1 places the clone between the two walls and shifts the
                    ' right wall and all later walls up by one index.
                    Me.Staging.Insert(IWall1, S_NEW)

            End Select
        End Sub
        '/////////////////////////////////////////////////////////////////////////////////////
        Public Sub CreatePointListLeftAndRightOfXforStage(ByRef vl As List(Of MODgraphs.Dpoint), ByRef vr As List(Of MODgraphs.Dpoint),
           ByRef x1 As Double, ByRef x2 As Double, ByRef s() As MODgraphs.Dpoint)
            'now I have 2 lists containing the points to add in the correct location
            vl = New List(Of MODgraphs.Dpoint)
            ' Both lists are replaced here, so whatever the caller passed in is discarded and the
            ' new lists are returned through ByRef.
            vr = New List(Of MODgraphs.Dpoint)

            For i = 0 To s.GetUpperBound(0)

                ' A point exactly at x1 or x2 is kept without adding an interpolated one. When x1
                ' equals x2, a point at that x goes into both lists.
                If s(i).X <= x1 Then
                    vl.Add(s(i))
                End If
                If s(i).X >= x2 Then
                    vr.Add(s(i))
                End If
            Next
            'now add points at interface
            Dim c As Integer, dP As MODgraphs.Dpoint, k As Integer
            Dim c2 As Integer, dP2 As MODgraphs.Dpoint, k2 As Integer


            If vl.Count > 0 Then
                c = vl.Count - 1
                ' The last point of vl is taken as the one nearest x1, and the first of vr as the
                ' one nearest x2. This holds when s is ordered by increasing X.
                If vl(c).X < x1 Then
                    dP = New MODgraphs.Dpoint
                    dP.X = x1
                    ' If Find_VALatX cannot give a value at x1, the nearest existing y is reused,
                    ' which gives a flat step at the interface. For example, s =
                    ' (0,10),(5,9),(10,8) with x1 = 6 gives vl = (0,10),(5,9),(6,y) with y from
                    ' Find_VALatX.
                    If Mod_Math.Find_VALatX(s, x1, dP.Y, k) = False Then
                        dP.Y = vl(c).Y 'approximation
                    End If

                    vl.Add(dP)
                End If
            End If
            If vr.Count > 0 Then
                c2 = vr.Count - 1
                If vr(0).X > x2 Then
                    dP2 = New MODgraphs.Dpoint
                    dP2.X = x2
                    If Mod_Math.Find_VALatX(s, x2, dP2.Y, k2) = False Then
                        dP2.Y = vr(0).Y 'approximation
                    End If
                    ' The interface point goes to the front so vr stays ordered from x2 outward.
                    vr.Insert(0, dP2)
                End If
            End If

        End Sub
        Public Sub PassPointListToLeftSurface(ByRef ST As MOD_StageClass.Stage, ByRef vl As List(Of MODgraphs.Dpoint))
            Dim k As Integer
            k = vl.Count - 1
            ' ReDim without Preserve replaces the whole surface array. An empty list gives a
            ' zero-length array, since the upper bound is then -1.
            ReDim ST.SurfaceL(k)
            For i = 0 To k
                ST.SurfaceL(i).X = vl(i).X
                ST.SurfaceL(i).Y = vl(i).Y
            Next
        End Sub

        Public Sub PassPointListToRightSurface(ByRef ST As MOD_StageClass.Stage, ByRef vr As List(Of MODgraphs.Dpoint))
            Dim k As Integer
            k = vr.Count - 1
            ' Same replacement as the left-surface helper, applied to the right surface.
            ReDim ST.SurfaceR(k)
            For i = 0 To k
                ST.SurfaceR(i).X = vr(i).X
                ST.SurfaceR(i).Y = vr(i).Y
            Next
        End Sub
        '/////////////////////////////////////////////////////////////////////////////////////
        'subs to add and delete walls
        '--------------------------------------------------------
        Public Sub PassWaterUseCustomConsistencyChecks()
            ' Any exception stops the copy and is ignored, so walls after the failing one keep
            ' their previous flag.
            Try


                If (Me.GetNumberOfWalls > 0) Then
                    ' Wall 0 is the source: its UseCustomSurface flag for each stage is copied to
                    ' walls 1 up to GetNumberOfWalls for the same stage.
                    For ijg = 1 To Me.GetNumberOfWalls
                        For j = 0 To Me.GetNumberOfStages
                            Me.Staging(ijg).S(j).Water.UseCustomSurface = Me.Staging(0).S(j).Water.UseCustomSurface
                        Next
                    Next
                End If
            Catch ex As Exception

            End Try

        End Sub

        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
        Function HasSurchargesForTunnel(ByRef P3 As Project3D_Deep) As Boolean
            'this function tests whether any surcharges could affect the project
            If P3.ExtrudedStructures.Count > 0 Then
                ' Extruded structures, buildings and footings in the 3D project count whatever
                ' their stage activity or position.
                HasSurchargesForTunnel = True
            ElseIf P3.Buildings.Count > 0 Then
                HasSurchargesForTunnel = True
            ElseIf P3.Footings.Count > 0 Then
                HasSurchargesForTunnel = True
            Else
                ' Surcharges and line loads count only when they are not attached to a wall; any
                ' train counts.
                For Each S In Me.Surcharges
                    If S.IsOnWall = False Then
                        Return True
                    End If
                Next
                For Each L In Me.LineLoads
                    If L.IsOnWall = False Then
                        Return True
                    End If
                Next
                If (Me.Trains.Count > 0) Then
                    Return True
                End If
                HasSurchargesForTunnel = False
            End If

        End Function
        Function HasSurchargesForTunnelThisStage(ByRef P3 As Project3D_Deep, ByRef MyN As Integer) As Boolean
            'this function tests whether any surcharges could affect the project

            If P3.ExtrudedStructures.Count > 0 Then
                HasSurchargesForTunnelThisStage = True
            ElseIf P3.Buildings.Count > 0 Then
                HasSurchargesForTunnelThisStage = True
            Else

                If P3.Footings.Count > 0 Then
                    For Each F In P3.Footings
                        ' The stage index is clamped to the last entry of the activity array. For
                        ' example, MyN = 5 with IsActive bounds 0..3 reads entry 3, so the last
                        ' defined state carries forward.
                        Dim MyS As Integer = Math.Min(MyN, F.IsActive.GetUpperBound(0))
                        If F.IsActive(MyS) = True Then
                            Return True
                        End If
                    Next
                End If

                For Each S In Me.Surcharges
                    ' For surcharges the clamp uses the count of Q, and the resulting index is
                    ' then used to read IsActive.
                    Dim myS As Integer = Math.Min(MyN, S.Q.Count - 1)
                    If S.IsOnWall = False AndAlso S.IsActive(myS) = True Then
                        Return True
                    End If
                Next
                For Each L In Me.LineLoads
                    Dim myS As Integer = Math.Min(MyN, L.IsActive.GetUpperBound(0))
                    If L.IsOnWall = False AndAlso L.IsActive(myS) = True Then
                        Return True
                    End If
                Next
                For Each Trl In Me.Trains
                    Dim myS As Integer = Math.Min(MyN, Trl.IsActive.Count - 1)
                    If Trl.IsActive(myS) = True Then
                        Return True
                    End If
                Next
                HasSurchargesForTunnelThisStage = False
            End If

        End Function

        ''' <summary>
        ''' Collects the distinct Type codes of all loads active at stage MyN, in the order first
        ''' met. A load whose activity array is shorter than the stage count uses its last entry.
        ''' </summary>
        Public Function ReturnListOfApplicableLoadTypes(ByRef MyN As Integer) As List(Of Integer)

            Dim TypeApplicable As New List(Of Integer)

            'SURCHARGES
            For Each s In Surcharges
                Dim IstageAP As Integer = Math.Min(s.Q.Count - 1, MyN)
                If s.IsActive(IstageAP) = True Then
                    If TypeApplicable.Contains(s.Type) = False Then
                        TypeApplicable.Add(s.Type)
                    End If
                End If
            Next
            'LINE load
            For Each l In Me.LineLoads
                Dim IstageAP As Integer = Math.Min(l.IsActive.GetUpperBound(0), MyN)
                If l.IsActive(IstageAP) = True Then
                    If TypeApplicable.Contains(l.Type) = False Then
                        TypeApplicable.Add(l.Type)
                    End If
                End If
            Next
            'MOMENT LOADS
            For Each R In Me.MomentLoads
                Dim IstageAP As Integer = Math.Min(R.IsActive.GetUpperBound(0), MyN)
                If R.IsActive(IstageAP) = True Then
                    If TypeApplicable.Contains(R.Type) = False Then
                        TypeApplicable.Add(R.Type)
                    End If
                End If
            Next

            'Tunnel and exUR
            For Each T In Me.TunnelInstances
                For Each l In T.InternalLineLoads
                    ' Tunnel internal line loads are read at MyN directly, without the clamp used
                    ' for the other load types.
                    If l.MyL.IsActive(MyN) = True Then
                        If TypeApplicable.Contains(l.MyL.Type) = False Then
                            TypeApplicable.Add(l.MyL.Type)
                        End If
                    End If
                Next

            Next
            'train
            For Each T In Me.Trains
                Dim IstageAP As Integer = Math.Min(T.IsActive.Count - 1, MyN)
                If (T.IsActive(IstageAP) = True) Then
                    ' An active train is recorded under load type 1 rather than a type of its own.
                    If TypeApplicable.Contains(1) = False Then
                        TypeApplicable.Add(1)
                    End If
                End If
            Next


            Return TypeApplicable
        End Function
        Public Function ReturnSupportStatisticalResults(ByRef CurrentSupport As Integer, ByRef nFAIL As Integer, ByRef MyTitle As String) As Double()
            MyTitle = "Support " & CurrentSupport & ": All Stages Max. Support Reaction"
            MyTitle &= " (" & ProjectInfo.UnitF & "/" & ProjectInfo.UnitL & ")"
            Dim output() As Double, L As Integer = -1
            ' The sample count comes from wall 0, stage 0 and is used for every stage read below.
            Dim NST As Integer = Me.Staging(0).S(0).STAT.GetUpperBound(0)
            ' With springs or FE, samples whose spring model failed are skipped and the array
            ' grows one entry per kept sample over all stages where the support is active.
            ' Otherwise the array has one entry per sample holding the largest value over all
            ' stages.
            If Me.UseSprings = True Or UseFE() Then
                For j = 0 To Me.Staging(0).S.Count - 1
                    If Me.Supports(CurrentSupport).IsActive(j) Then
                        For i = 0 To NST
                            If Me.Stages(j).STAT(i).SpringHasFailed = False Then
                                L = L + 1
                                ReDim Preserve output(L)

                                ' The new element starts at 0, so the two Max calls leave the
                                ' larger absolute value of Rmax and Rmin.
                                output(L) = Math.Max(Math.Abs(Me.Stages(j).STAT(i).Rmax(CurrentSupport)), output(L))
                                output(L) = Math.Max(Math.Abs(Me.Stages(j).STAT(i).Rmin(CurrentSupport)), output(L))
                            Else
                                If j = 0 Then
                                    ' Failures are counted only while looking at stage 0, and the
                                    ' percentage below divides by the sample count of one stage.
                                    ' nFAIL is added to the caller's value rather than reset.
                                    nFAIL += 1
                                End If

                            End If
                        Next
                    End If
                Next

                If nFAIL > 0 Then
                    ' For example, 3 failed out of 20 samples gives "15 %".
                    MyTitle &= vbNewLine & " Note: " & Math.Round(nFAIL * 100 / (NST + 1), 1) & " %Model Failure, Results Not Included"
                End If
                ' If no sample was kept this returns Nothing.
                Return output
            Else
                ReDim output(NST)
                For j = 0 To Me.Staging(0).S.Count - 1
                    For i = 0 To NST
                        ' Element i keeps the largest absolute reaction over all stages for sample
                        ' i.
                        output(i) = Math.Max(Math.Abs(Me.Stages(j).STAT(i).Rmax(CurrentSupport)), output(i))
                        output(i) = Math.Max(Math.Abs(Me.Stages(j).STAT(i).Rmin(CurrentSupport)), output(i))
                    Next
                Next
                Return output
            End If
        End Function
        Public Function ReturnWallStatisticalResultsMoment(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            'this subroutine accepts the index of the wall and the stage
            'and then returns statistical results as calculated from Stage_Stat
            If Me.Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then
                    ' The message box is shown only outside silent mode; callers always receive
                    ' Nothing for an inactive wall.
                    MsgBox("Wall is not active for this stage." & vbNewLine & "Statistical results can not be generated.", vbOKOnly, MyProgName & ": Warning")
                End If

                Return Nothing
            End If

            MyTitle = "Wall" & Staging(iW).MyWall.Name & ": Stage: " & MyN & ": Moments"
            MyTitle &= " (" & ProjectInfo.UnitM & "/" & ProjectInfo.UnitL & ")"

            Dim nST As Integer = Me.Staging(iW).S(MyN).STAT.GetUpperBound(0), j As Integer
            Dim L As Integer = -1, NoResults As Integer = 0
            If Me.UseSprings = True Or UseFE() Then
                j = MyN
                If Me.Staging(iW).S(MyN).AnyWallIsActive = True Then

                    Dim Output() As Double
                    For i = 0 To nST
                        ' The failure flag is read from Me.Stages for the stage, while the moments
                        ' come from the chosen wall's own stage record.
                        If Me.Stages(j).STAT(i).SpringHasFailed = False Then
                            L = L + 1
                            ReDim Preserve Output(L)
                            ' Each kept sample stores the larger absolute value of the sample's
                            ' maximum and minimum moment.
                            Output(L) = Math.Max(Math.Abs(Me.Staging(iW).S(j).STAT(i).Mmax), Math.Abs(Me.Staging(iW).S(j).STAT(i).Mmin))
                        Else
                            NoResults += 1
                        End If
                    Next
                    If NoResults > 0 Then

                        ' For example, nST = 9 with 2 failures returns 8 values and notes 20 %.
                        MyTitle &= vbNewLine & " Note: " & Math.Round(NoResults * 100 / (nST + 1), 1) & " % Model Failure, Results Not Included"
                    End If


                    Return Output 'Il vettore ha dimensione nST + 1 - NoResults
                Else
                    Return Nothing

                End If

            Else
                j = MyN
                Dim Output(nST) As Double
                For i = 0 To nST

                    ' Without springs or FE no sample is skipped and the array always holds nST+1
                    ' values.
                    Output(i) = Math.Max(Math.Abs(Me.Staging(iW).S(j).STAT(i).Mmax), Math.Abs(Me.Staging(iW).S(j).STAT(i).Mmin))

                Next
                Return Output
            End If

        End Function


        Public Function ReturnWallStatisticalResultsMoment(ByRef iW As Integer, ByRef MyTitle As String) As Double()
            'this subroutine accepts the index of this wall
            'and then returns statistical results as calculated from Stage_Stat for all stages for a given wall section
            MyTitle = "Wall" & Staging(iW).MyWall.Name & ": Moments for all stages"
            MyTitle &= " (" & ProjectInfo.UnitM & "/" & ProjectInfo.UnitL & ")"

            Dim output() As Double
            ' Each result that is not Nothing is combined into output by keeping the larger value
            ' at each index. Output only grows, so entries past a shorter result keep values from
            ' earlier ones. It stays Nothing if no call returns values.
            For Istage = 0 To Me.GetNumberOfStages
                Dim StageTitle As String = ""
                ' The per-stage title is discarded, and each inactive stage can raise its own
                ' warning box unless running silently.
                Dim O2() As Double = ReturnWallStatisticalResultsMoment(iW, Istage, StageTitle)
                If O2 IsNot Nothing Then
                    Dim L1 As Integer = -1
                    If output IsNot Nothing Then
                        L1 = output.GetUpperBound(0)
                    End If

                    Dim L2 As Integer = O2.GetUpperBound(0)

                    ReDim Preserve output(Math.Max(L1, L2))
                    For j = 0 To L2
                        output(j) = Math.Max(output(j), O2(j))
                    Next
                End If
            Next
            Return output
        End Function

        Public Function ReturnWallStatisticalResultsMomentConfidenceMax(ByRef iW As Integer) As Double
            ' A Double set to Nothing starts at 0, so the result is never negative.
            Dim out As Double = Nothing
            For iStage = 0 To GetNumberOfStages()
                ' The result is the largest absolute confidence moment, Mmax or Mmin, over all
                ' stages of the wall.
                out = Math.Max(Math.Abs(Me.Staging(iW).S(iStage).STAT_ConfidenceParameters.Mmax), out)
                out = Math.Max(Math.Abs(Me.Staging(iW).S(iStage).STAT_ConfidenceParameters.Mmin), out)
            Next
            Return out
        End Function
        Public Function ReturnWallStatisticalResultsShear(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            'this subroutine accepts the index of the wall and the stage
            'and then returns statistical results as calculated from Stage_Stat

            Dim nST As Integer = Me.Staging(iW).S(MyN).STAT.GetUpperBound(0)

            ' The sample count is read before the activity check, so the wall's stage record must
            ' exist even when it is inactive.
            If Me.Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then
                    MsgBox("Wall is not active for this stage." & vbNewLine & "Statistical results can not be generated.", vbOKOnly, MyProgName & ": Warning")
                End If

                Return Nothing
            End If

            MyTitle = "Wall: " & Staging(iW).MyWall.Name & ": Stage: " & MyN & ": Shears"
            MyTitle &= " (" & ProjectInfo.UnitF & "/" & ProjectInfo.UnitL & ")"

            Dim Output() As Double
            Dim L As Integer = -1, NoResults As Integer = 0
            If Me.UseSprings = True Or UseFE() Then
                If Me.Staging(iW).S(MyN).AnyWallIsActive = True Then


                    For j = 0 To nST
                        ' Failed samples are skipped using the flag in Me.Stages for stage MyN,
                        ' and only Vmax is used, as an absolute value, with no Vmin counterpart.
                        If Me.Stages(MyN).STAT(j).SpringHasFailed = False Then
                            L = L + 1
                            ReDim Preserve Output(L)
                            Output(L) = Math.Abs(Me.Staging(iW).S(MyN).STAT(j).Vmax)
                        Else
                            NoResults += 1
                        End If
                    Next
                    If NoResults > 0 Then

                        ' The failure share is measured against all nST+1 samples of this stage.
                        MyTitle &= vbNewLine & " Note: " & Math.Round(NoResults * 100 / (nST + 1), 1) & " % Model Failure, Results Not Included"
                    End If


                    Return Output 'Il vettore ha dimensione nST + 1 - NoResults
                Else
                    Return Nothing

                End If
            Else
                ReDim Output(nST)
                For j = 0 To nST
                    ' Without springs or FE every sample is kept, giving nST+1 absolute Vmax
                    ' values.
                    Output(j) = Math.Abs(Me.Staging(iW).S(MyN).STAT(j).Vmax)
                Next
                Return Output
            End If

        End Function

    End Class
End Module
