' Turns a wale segment's supports into positions along the wale, then maps computed wale results
' back onto those supports. The PositionAnchorArrays and PositionExtendedWalerArrays routines
' append to four parallel arrays, or to a list of WalerFixityHelper objects. Each entry holds a
' plan distance from the segment's start node (LS3), a support type code (typ3: 1 anchor, 3
' extended waler), a side flag (MySD: 0 start, 1 end) and the index of the support in its list
' (N_SP). Find_iAtL and Find_iAtX locate a distance within an ascending station array. The
' Set/ReturnMax routines reduce per-stage beam results to envelope maxima. PassLoadToSupports
' takes forces solved at those same entries and writes them into strut and anchor supports for
' stage MyN.
Option Explicit On
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_WallPerimeters


Partial Module MOD_Wales3D


    Partial Public Class WaleSegment

        ''' <summary>
        ''' Adds one entry for each active anchor end attached to this segment, where the segment is
        ''' the one whose index equals MyIndex. An end counts only when its wale flag is set and it
        ''' is not connected to a bracing line. An anchor using both ends on this segment yields two
        ''' entries, start first.
        ''' </summary>
        Private Sub PositionAnchorArrays(ByRef S3 As List(Of Anchor3D),
                                         ByRef MyN As Integer,
                                         ByRef LS3() As Double,
                                         ByRef typ3() As Integer,
                                         ByRef MySD() As Integer,
                                         ByRef MyIndex As Integer,
                                         ByRef N_SP() As Integer,
                                         ByRef Lwale As Double,
                                         ByRef NN As List(Of NODE),
                                         ByRef NV As List(Of NODE_VAR),
                                         ByRef WP As List(Of WallPerimeter),
                                         ByRef WLS As List(Of WaleSegment),
                                         ByVal OptConsiderWalerExtensions As Boolean)

            Dim j As Integer
            ' The counter starts at the current upper bound of LS3, so new entries are appended
            ' after anything already collected. Only LS3 is checked, so typ3, MySD and N_SP are
            ' assumed to be the same length.
            Dim jj As Integer = -1
            If LS3 IsNot Nothing Then jj = LS3.GetUpperBound(0)
            If S3 Is Nothing = False Then
                For j = 0 To S3.Count - 1
                    ' Stage index is clipped to the anchor's last stage: with IsActive bounds 0..3
                    ' and MyN = 5, stage 3 is read.
                    Dim jN As Integer = Math.Min(MyN, S3(j).IsActive.GetUpperBound(0))
                    If S3(j).IsActive(jN) Then
                        'start of the wale
                        If S3(j).UseWale1 = True And Not S3(j).ConnectToBracingLineStart Then
                            ' WS_Index1 names the segment the anchor's start side sits on; only
                            ' anchors on this segment are collected.
                            If S3(j).WS_Index1 = MyIndex Then
                                jj += 1
                                ReDim Preserve LS3(jj)
                                ReDim Preserve typ3(jj)
                                ' All four arrays grow together so index jj refers to the same
                                ' support in each.
                                ReDim Preserve MySD(jj) : ReDim Preserve N_SP(jj)
                                typ3(jj) = 1
                                ' The distance is measured from this segment's start node,
                                ' optionally including waler extensions, so entries line up with
                                ' the segment's own station coordinates.
                                LS3(jj) = S3(j).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                MySD(jj) = 0
                                N_SP(jj) = j
                            End If
                        End If
                        'end of the wale
                        If S3(j).UseWale2 = True And Not S3(j).ConnectToBracingLineEND Then
                            ' The end side is matched through WS_Index2, independently of the
                            ' start side.
                            If S3(j).WS_Index2 = MyIndex Then
                                jj += 1
                                ReDim Preserve LS3(jj)
                                ReDim Preserve typ3(jj)
                                ReDim Preserve MySD(jj) : ReDim Preserve N_SP(jj)
                                typ3(jj) = 1
                                LS3(jj) = S3(j).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                MySD(jj) = 1
                                N_SP(jj) = j
                            End If
                        End If
                    End If

                Next j
            End If

        End Sub


        ''' <summary>
        ''' Public variant that also takes OptIgnoreActive. When that flag is True, every anchor is
        ''' collected regardless of its stage activity, for example to lay out geometry before
        ''' staging.
        ''' </summary>
        Public Sub PositionAnchorArrays(ByRef S3 As List(Of Anchor3D),
                                        ByRef MyN As Integer,
                                         ByRef LS3() As Double,
                                         ByRef typ3() As Integer,
                                         ByRef MySD() As Integer,
                                         ByRef MyIndex As Integer,
                                         ByRef N_SP() As Integer,
                                         ByRef Lwale As Double,
                                         ByRef OptIgnoreActive As Boolean,
                                         ByRef NN As List(Of NODE),
                                         ByRef NV As List(Of NODE_VAR),
                                         ByRef WP As List(Of WallPerimeter),
                                         ByRef WLS As List(Of WaleSegment),
                                         ByRef OptConsiderWalerExtensions As Boolean)
            Dim j As Integer
            Dim jj As Integer = -1
            If LS3 IsNot Nothing Then jj = LS3.GetUpperBound(0)
            If S3 Is Nothing = False Then
                For j = 0 To S3.Count - 1
                    Dim jN As Integer = Math.Min(MyN, S3(j).IsActive.GetUpperBound(0))
                    ' OrElse short-circuits, so with OptIgnoreActive set, IsActive is never
                    ' indexed.
                    If OptIgnoreActive = True OrElse S3(j).IsActive(jN) Then
                        'start of the wale
                        If S3(j).UseWale1 = True And Not S3(j).ConnectToBracingLineStart Then
                            If S3(j).WS_Index1 = MyIndex Then
                                jj += 1
                                ReDim Preserve LS3(jj)
                                ReDim Preserve typ3(jj)
                                ReDim Preserve MySD(jj) : ReDim Preserve N_SP(jj)
                                typ3(jj) = 1
                                LS3(jj) = S3(j).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                MySD(jj) = 0
                                N_SP(jj) = j
                            End If
                        End If
                        'end of the wale
                        If S3(j).UseWale2 = True And Not S3(j).ConnectToBracingLineEND Then
                            If S3(j).WS_Index2 = MyIndex Then
                                jj += 1
                                ReDim Preserve LS3(jj)
                                ReDim Preserve typ3(jj)
                                ReDim Preserve MySD(jj) : ReDim Preserve N_SP(jj)
                                typ3(jj) = 1
                                LS3(jj) = S3(j).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                MySD(jj) = 1
                                N_SP(jj) = j
                            End If
                        End If
                    End If

                Next j
            End If

        End Sub

        ''' <summary>
        ''' Same selection as the private PositionAnchorArrays, but each support becomes a
        ''' WalerFixityHelper appended to fixPT instead of a slot in parallel arrays. Existing items
        ''' in fixPT are kept.
        ''' </summary>
        Private Sub PositionAnchorArraysWalerFixities(ByRef S3 As List(Of Anchor3D),
                                                     ByRef MyN As Integer,
                                                      ByRef fixPT As List(Of WalerFixityHelper),
                                                     ByRef MyIndex As Integer,
                                                     ByRef Lwale As Double,
                                                     ByRef NN As List(Of NODE),
                                                     ByRef NV As List(Of NODE_VAR),
                                                     ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment),
                                                   ByVal OptConsiderWalerExtensions As Boolean)

            Dim j As Integer
            ' jj tracks the index of the last appended item but is not otherwise read; fixPT.Add
            ' determines placement.
            Dim jj As Integer = fixPT.Count - 1
            If S3 Is Nothing = False Then
                For j = 0 To S3.Count - 1
                    Dim jN As Integer = Math.Min(MyN, S3(j).IsActive.GetUpperBound(0))
                    If S3(j).IsActive(jN) Then
                        'start of the wale
                        If S3(j).UseWale1 = True And Not S3(j).ConnectToBracingLineStart Then
                            If S3(j).WS_Index1 = MyIndex Then
                                jj += 1
                                Dim newFix As New WalerFixityHelper
                                newFix.typ3 = 1
                                newFix.LS3 = S3(j).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                newFix.MySD = 0
                                newFix.N_SP = j
                                fixPT.Add(newFix)
                            End If
                        End If
                        'end of the wale
                        If S3(j).UseWale2 = True And Not S3(j).ConnectToBracingLineEND Then
                            If S3(j).WS_Index2 = MyIndex Then
                                jj += 1
                                Dim newFix As New WalerFixityHelper
                                newFix.typ3 = 1
                                newFix.LS3 = S3(j).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                newFix.MySD = 1
                                newFix.N_SP = j
                                fixPT.Add(newFix)
                            End If
                        End If
                    End If

                Next j
            End If

        End Sub

        ''' <summary>
        ''' Adds an entry with typ3 = 3 for each active wale segment in S3 whose start or end is
        ''' extended onto this segment, matched by this segment's Tag. The distance is the plan
        ''' distance from this segment's start node to that segment's matching end node.
        ''' </summary>
        Private Sub PositionExtendedWalerArrays(ByRef S3 As List(Of WaleSegment),
                                                     ByRef MyN As Integer,
                                         ByRef LS3() As Double,
                                         ByRef typ3() As Integer,
                                         ByRef MySD() As Integer,
                                         ByRef MyIndex As Integer,
                                         ByRef N_SP() As Integer, ByRef NN As List(Of NODE),
                                         ByRef NV As List(Of NODE_VAR),
                                         ByRef WP As List(Of WallPerimeter),
                                          ByVal OptConsiderWalerExt As Boolean,
                                           ByRef P3 As Project3D_Deep)

            Dim j As Integer

            Dim jj As Integer = -1
            If LS3 IsNot Nothing Then jj = LS3.GetUpperBound(0)
            If S3 Is Nothing = False Then
                ' This segment's own start and end nodes. Without at least two of them there is no
                ' start node to measure from, and nothing is added.
                Dim OldNodes As List(Of NODE) = GetStartEndNodes(NN, NV, WP, S3, OptConsiderWalerExt)
                If OldNodes.Count >= 2 Then
                    For j = 0 To S3.Count - 1
                        Dim jN As Integer = Math.Min(MyN, S3(j).IsActive.GetUpperBound(0))
                        If S3(j).IsActive(jN) Then

                            'extend the end of THIS wale to the start of the WALER
                            With S3(j)
                                Dim UseSide As Integer = -1
                                ' If both ends of the other segment extend to this one, the start
                                ' side wins and only one entry is made.
                                If .ExtendWalerStartType > 0 AndAlso .ExtendStartToWalerTag = Tag Then UseSide = 0
                                If UseSide < 0 Then
                                    If .ExtendWalerEndType > 0 AndAlso .ExtendEndToWalerTag = Tag Then UseSide = 1
                                End If

                                If UseSide >= 0 Then


                                    .GetStartEndNodes(NN, NV, WP, S3, True)
                                    ' Node list of the other segment; index 0 is taken as its
                                    ' start and index 1 as its end, matching UseSide.
                                    Dim WalerNode As List(Of NODE) = .GetStartEndNodes(NN, NV, WP, S3, True, True, P3)


                                    jj += 1
                                    ReDim Preserve LS3(jj)
                                    ReDim Preserve typ3(jj)
                                    ReDim Preserve MySD(jj) : ReDim Preserve N_SP(jj)
                                    typ3(jj) = 3
                                    ' Plan distance only, ignoring elevation. For example, start
                                    ' node at (0,0) and extended end at (3,4) give LS3 = 5.
                                    LS3(jj) = Node_DistancePlan(OldNodes(0), WalerNode(UseSide))
                                    MySD(jj) = UseSide
                                    N_SP(jj) = j
                                End If

                            End With

                        End If

                    Next j
                End If
            End If

        End Sub
        ''' <summary>
        ''' List-based counterpart of PositionExtendedWalerArrays, appending WalerFixityHelper items
        ''' with typ3 = 3 to fixPT.
        ''' </summary>
        Private Sub PositionExtendedWalerArraysWalerFixities(ByRef S3 As List(Of WaleSegment),
                                                    ByRef MyN As Integer,
                                                      ByRef fixPT As List(Of WalerFixityHelper),
                                                     ByRef MyIndex As Integer,
                                                     ByRef NN As List(Of NODE),
                                                     ByRef NV As List(Of NODE_VAR),
                                                     ByRef WP As List(Of WallPerimeter),
                                                     ByVal OptConsiderWalerExt As Boolean, ByRef P3 As Project3D_Deep)

            Dim j As Integer

            Dim jj As Integer = fixPT.Count - 1
            If S3 Is Nothing = False Then
                Dim OldNodes As List(Of NODE) = GetStartEndNodes(NN, NV, WP, S3, OptConsiderWalerExt)
                If OldNodes.Count >= 2 Then
                    For j = 0 To S3.Count - 1
                        Dim jN As Integer = Math.Min(MyN, S3(j).IsActive.GetUpperBound(0))
                        ' A negative MyN treats every segment as active. OrElse ensures IsActive
                        ' is not indexed with the negative clipped value.
                        If MyN < 0 OrElse S3(j).IsActive(jN) Then

                            'extend the end of THIS wale to the start of the WALER
                            With S3(j)
                                Dim UseSide As Integer = -1
                                If .ExtendWalerStartType > 0 AndAlso .ExtendStartToWalerTag = Tag Then UseSide = 0
                                If UseSide < 0 Then
                                    If .ExtendWalerEndType > 0 AndAlso .ExtendEndToWalerTag = Tag Then UseSide = 1
                                End If

                                If UseSide >= 0 Then


                                    .GetStartEndNodes(NN, NV, WP, S3, True)
                                    Dim WalerNode As List(Of NODE) = .GetStartEndNodes(NN, NV, WP, S3, True, True, P3)


                                    jj += 1
                                    Dim newFix As New WalerFixityHelper
                                    newFix.typ3 = 3
                                    newFix.LS3 = Node_DistancePlan(OldNodes(0), WalerNode(UseSide))
                                    newFix.MySD = UseSide
                                    newFix.N_SP = j
                                    fixPT.Add(newFix)
                                End If

                            End With

                        End If

                    Next j
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns the interval index j with L1(j) &lt;= MyX &lt; L1(j+1), assuming L1 ascends. It
        ''' returns the last index when MyX equals the last value to 5 decimals, and -1 when MyX is
        ''' negative or beyond the last value. Example: L1 = {0, 2, 5} gives 1 for MyX = 3, 2 for
        ''' MyX = 5, and -1 for MyX = 6.
        ''' </summary>
        Public Function Find_iAtL(ByVal MyX As Double, ByRef L1() As Double) As Integer
            Dim r, i, j As Integer
            r = -1
            If MyX < 0 Then GoTo ExitSub
            i = L1.GetUpperBound(0)
            If MyX > L1(i) Then GoTo ExitSub

            For j = 0 To i - 1
                If MyX >= L1(j) And MyX < L1(j + 1) Then
                    Return j
                End If
            Next j
            ' The half-open test above never matches the final value, so an exact end position is
            ' caught here. Rounding absorbs tiny floating differences.
            If Math.Round(MyX, 5) = Math.Round(L1(i), 5) Then
                r = i
                GoTo ExitSub
            End If

ExitSub:
            Return r

        End Function


        ''' <summary>
        ''' Returns the index of the station in MyWaler.l nearest to MyX, or -1 outside 0..last
        ''' station. Example with l = {0, 2, 5}: MyX = 3 gives 1, MyX = 4 gives 2.
        ''' </summary>
        Public Function Find_iAtX(ByVal MyX As Double) As Integer
            Dim r, i, j As Integer
            Dim DXI, DXJ As Double
            r = -1
            If MyX < 0 Then GoTo ExitSub
            i = MyWaler.l.GetUpperBound(0)
            If MyX > MyWaler.l(i) Then GoTo ExitSub

            For j = 0 To i - 1
                If MyX >= MyWaler.l(j) And MyX <= MyWaler.l(j + 1) Then
                    DXI = MyX - MyWaler.l(j)
                    DXJ = MyWaler.l(j + 1) - MyX
                    ' A tie between two stations picks the lower index. Because the interval test
                    ' is closed on both sides, MyX = 2 matches j = 0 and returns 1.
                    If DXI <= DXJ Then
                        Return j
                    Else
                        Return j + 1
                    End If

                End If
            Next j
            If Math.Round(MyX, 5) = Math.Round(MyWaler.l(i), 5) Then
                r = i
                GoTo ExitSub
            End If

ExitSub:
            Return r
        End Function


        Public Sub SetMaxMomentShearStage(ByRef R As WalerBeamStageResults)

            R.ImaxM = 0 : R.ImaxV = 0 : R.ImaxDY = 0
            R.DYmax = 0 : R.Mmax = 0 : R.Vmax = 0 : R.Pmax = 0 : R.Wmax = 0 : R.QLmax = 0

            For I = 0 To R.MI.GetUpperBound(0)
                If Math.Abs(R.DYI(I)) > R.DYmax Then R.DYmax = Math.Abs(R.DYI(I)) : R.ImaxDY = I
                If Math.Abs(R.DYJ(I)) > R.DYmax Then R.DYmax = Math.Abs(R.DYJ(I)) : R.ImaxDY = I
                If Math.Abs(R.MI(I)) > R.Mmax Then R.Mmax = Math.Abs(R.MI(I)) : R.ImaxM = I
                If Math.Abs(R.MJ(I)) > R.Mmax Then R.Mmax = Math.Abs(R.MJ(I)) : R.ImaxM = I
                If Math.Abs(R.VI(I)) > R.Vmax Then R.Vmax = Math.Abs(R.VI(I)) : R.ImaxV = I
                If Math.Abs(R.VJ(I)) > R.Vmax Then R.Vmax = Math.Abs(R.VJ(I)) : R.ImaxV = I
                ' Pmax takes the largest signed end force, not the absolute value, and stays 0 if
                ' every value is negative. Wmax and QLmax use absolute values.
                R.Pmax = Math.Max(R.Pmax, R.PI(I))
                R.Pmax = Math.Max(R.Pmax, R.PJ(I))
                R.Wmax = Math.Max(R.Wmax, Math.Abs(R.wj(I)))
                R.QLmax = Math.Max(R.QLmax, Math.Abs(R.QL(I)))
            Next I

        End Sub


        ''' <summary>
        ''' Recomputes the axial maximum of every stage and keeps the overall largest in
        ''' MyWaler.Pmax. The number of stages comes from IsActive, so MyWaler.RES must have at
        ''' least that many entries.
        ''' </summary>
        Public Sub SetMaxAxialStage()

            MyWaler.Pmax = 0
            For k = 0 To IsActive.GetUpperBound(0)
                SetMaxAxialStage(MyWaler.RES(k))
                MyWaler.Pmax = Math.Max(MyWaler.Pmax, MyWaler.RES(k).Pmax)
            Next k

        End Sub

        ''' <summary>
        ''' Signed maximum of the element-end axial forces of one stage, starting from 0, as in
        ''' SetMaxMomentShearStage.
        ''' </summary>
        Private Sub SetMaxAxialStage(ByRef R As WalerBeamStageResults)

            R.Pmax = 0
            For II = 0 To R.MI.GetUpperBound(0)
                R.Pmax = Math.Max(R.Pmax, R.PI(II))
                R.Pmax = Math.Max(R.Pmax, R.PJ(II))
            Next II

        End Sub
        ''' <summary>
        ''' Largest DYmax over all stages of all given segments. The function value starts at 0, so
        ''' a null or empty list returns 0, and the result is never negative.
        ''' </summary>
        Public Function ReturnMaxDisplacements(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    For kj = 0 To W(k).MyWaler.RES.GetUpperBound(0)
                        ReturnMaxDisplacements = Math.Max(ReturnMaxDisplacements, W(k).MyWaler.RES(kj).DYmax)
                    Next kj
                Next k
            End If
        End Function
        ''' <summary>
        ''' Same reduction as ReturnMaxDisplacements, applied to the stage moment envelopes Mmax.
        ''' </summary>
        Public Function ReturnMaxMoments(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    For kj = 0 To W(k).MyWaler.RES.GetUpperBound(0)
                        ReturnMaxMoments = Math.Max(ReturnMaxMoments, W(k).MyWaler.RES(kj).Mmax)
                    Next kj
                Next k
            End If
        End Function
        ''' <summary>
        ''' Reads the segment-level MyWaler.Wmax directly rather than per-stage results, so that
        ''' value must already be filled in. An empty list returns 0.
        ''' </summary>
        Public Function ReturnMaxLineLoad(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    ReturnMaxLineLoad = Math.Max(ReturnMaxLineLoad, W(k).MyWaler.Wmax)
                Next k
            End If
        End Function
        ''' <summary>
        ''' Segment-level MyWaler.QLmax across the given segments, 0 for a null or empty list.
        ''' </summary>
        Public Function ReturnMaxPointoad(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    ReturnMaxPointoad = Math.Max(ReturnMaxPointoad, W(k).MyWaler.QLmax)
                Next k
            End If
        End Function
        ''' <summary>
        ''' Largest stage shear envelope Vmax over all segments, never below 0.
        ''' </summary>
        Public Function ReturnMaxShears(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    For kj = 0 To W(k).MyWaler.RES.GetUpperBound(0)
                        ReturnMaxShears = Math.Max(ReturnMaxShears, W(k).MyWaler.RES(kj).Vmax)
                    Next kj
                Next k
            End If
        End Function

        ''' <summary>
        ''' Largest stage Pmax across segments. Since the accumulator starts at 0, purely negative
        ''' axial envelopes report 0.
        ''' </summary>
        Public Function ReturnMaxAxial(ByRef W As List(Of WaleSegment)) As Double

            If W Is Nothing = False Then
                For k = 0 To W.Count - 1
                    For kj = 0 To W(k).MyWaler.RES.GetUpperBound(0)
                        ReturnMaxAxial = Math.Max(ReturnMaxAxial, W(k).MyWaler.RES(kj).Pmax)

                    Next kj
                Next k
            End If
        End Function

        ''' <summary>
        ''' Converts each force FXtotal(I), solved at the wale support entry I, into the support's
        ''' own axial force for stage MyN. TYP3D, MySD and N_SP are the parallel arrays built by the
        ''' Position routines. Struts (code 0) and anchors (code 1) are updated, and joints (code 2)
        ''' are left alone.
        ''' </summary>
        Private Sub PassLoadToSupports(ByRef MyN As Integer,
                                       ByRef N_SP() As Integer, ByRef TYP3D() As Integer,
                                       ByRef MySD() As Integer, ByRef Nsame() As Integer,
                                       ByRef NSP_Same(,) As Double, ByRef TYP3D_Same(,) As Integer,
                                       ByRef MySD_Same(,) As Integer, ByRef S3 As List(Of Strut3DD),
                                       ByRef FXtotal() As Double, ByRef A3 As List(Of Anchor3D),
                                       ByRef P3 As Project3D_Deep, Optional AddToExistingLoad As Boolean = False)
            Dim I As Integer

            If N_SP Is Nothing = False Then
                ' Plan angle of this wale minus π/2, giving the direction normal to the wale. A
                ' strut's deviation is measured against it.
                Dim angle_deviationF As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                angle_deviationF += -Math.PI / 2

                Dim FP, angle_deviationB, angle_F3D As Double

                ' False overwrites the stored support force. True adds to it, so several
                ' contributions can be summed in one stage.
                If AddToExistingLoad = False Then
                    For I = 0 To N_SP.GetUpperBound(0)
                        Select Case TYP3D(I)
                            Case 0
                                If S3(N_SP(I)).Name = "Strut 19" Then I = I
                                Select Case MySD(I)
                                    Case 0 'start of the strut
                                        angle_F3D = S3(N_SP(I)).MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                        angle_deviationB = S3(N_SP(I)).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                        ' Resolves the wale-normal force along the strut by
                                        ' dividing by the cosine of its plan deviation and of its
                                        ' vertical angle. Example: FXtotal = 100, plan deviation
                                        ' 30°, flat strut gives 100 / 0.866 ≈ 115.5.
                                        S3(N_SP(I)).MySupport.FxST(MyN) = FXtotal(I) / Math.Abs(Math.Cos(angle_deviationB - angle_deviationF)) / Math.Abs(Math.Cos(angle_F3D))
                                    Case 1 'end of the strut
                                        angle_F3D = S3(N_SP(I)).MyAngleZ(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                        angle_deviationB = S3(N_SP(I)).MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                        S3(N_SP(I)).MySupport.FxEND(MyN) = FXtotal(I) / Math.Abs(Math.Cos(angle_deviationB - angle_deviationF)) / Math.Abs(Math.Cos(angle_F3D))
                                End Select
                            Case 1 'anchor
                                Select Case MySD(I)
                                    Case 0 'ST
                                        ' Anchors only take the vertical inclination into account:
                                        ' angleZ is converted to radians, so angleZ = 45 turns 100
                                        ' into 100 / 0.7071 ≈ 141.4.
                                        A3(N_SP(I)).MySupport.FxST(MyN) = FXtotal(I) / Math.Abs(Math.Cos(RAD(A3(N_SP(I)).angleZ)))
                                    Case 1
                                End Select
                            Case 2 'joints -- nothing
                        End Select
                    Next I
                Else
                    ' Accumulating branch; identical conversions, added with += instead of
                    ' assigned.
                    For I = 0 To N_SP.GetUpperBound(0)
                        Select Case TYP3D(I)
                            Case 0
                                If S3(N_SP(I)).Name = "Strut 19" Then I = I
                                Select Case MySD(I)
                                    Case 0 'start of the strut
                                        angle_F3D = S3(N_SP(I)).MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                        angle_deviationB = S3(N_SP(I)).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                        S3(N_SP(I)).MySupport.FxST(MyN) += FXtotal(I) / Math.Abs(Math.Cos(angle_deviationB - angle_deviationF)) / Math.Abs(Math.Cos(angle_F3D))
                                    Case 1 'end of the strut
                                        angle_F3D = S3(N_SP(I)).MyAngleZ(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                        angle_deviationB = S3(N_SP(I)).MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                        S3(N_SP(I)).MySupport.FxEND(MyN) += FXtotal(I) / Math.Abs(Math.Cos(angle_deviationB - angle_deviationF)) / Math.Abs(Math.Cos(angle_F3D))
                                End Select
                            Case 1 'anchor
                                Select Case MySD(I)
                                    Case 0 'ST
                                        A3(N_SP(I)).MySupport.FxST(MyN) += FXtotal(I) / Math.Abs(Math.Cos(RAD(A3(N_SP(I)).angleZ)))
                                    Case 1
                                End Select
                            Case 2 'joints -- nothing
                        End Select
                    Next I
                End If
            End If

        End Sub


    End Class

End Module
