' Builds, for one waler segment, the list of points along it where struts fix it. Anchors and
' extended walers are added through companion routines called alongside. Output goes either to
' four parallel arrays or to a list of WalerFixityHelper records. The arrays are LS3 (distance
' along the segment), typ3 (type code, 0 for struts), MySD (0 for strut end 1, 1 for end 2) and
' N_SP (index of the source strut). A strut end counts only when its waler index equals MyIndex,
' and in most routines only when the strut is active at the clamped stage MyN. Every routine
' appends after the entries already present, so callers can chain several routines into the same
' arrays or list. In StrutPositionAnalysis mode 1, one strut end becomes two or three points
' spread over its plan width as it meets the segment.
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Fills the four parallel arrays for this segment with strut, anchor and extended-waler
        ''' positions, in that order. Each routine appends after the last one, so entries stay
        ''' grouped by source: struts first, then anchors, then extended walers. Node, perimeter and
        ''' segment lists are taken from P3 rather than from the matching parameters, so the arrays
        ''' follow the project's current geometry.
        ''' </summary>
        Private Sub PositionAllAStrutAnchorWalerExtendedArrays(ByRef P3 As Project3D_Deep,
                                                               ByRef MyN As Integer,
                                                               ByRef LS3() As Double,
                                                               ByRef typ3() As Integer,
                                                               ByRef MySD() As Integer,
                                                               ByRef MyIndex As Integer,
                                                               ByRef N_SP() As Integer,
                                                               ByRef NN As List(Of NODE),
                                                               ByRef NV As List(Of NODE_VAR),
                                                               ByRef WP As List(Of WallPerimeter),
                                                               ByRef WLS As List(Of WaleSegment),
                                                               ByRef OptConsiderWalerExt As Boolean,
                                                               ByRef Lwaler As Double)

            'the arrays need to be positioned at the same time

            PositionStrutArrays(P3.Struts3D, MyN, LS3, typ3, MySD, MyIndex, N_SP, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            ' Runs after the strut step and sees the arrays it already grew. Anchor entries
            ' therefore start at the index just past the last strut entry. Only this step receives
            ' the waler length Lwaler.
            PositionAnchorArrays(P3.Anchors3D, MyN, LS3, typ3, MySD, MyIndex, N_SP, Lwaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            ' Runs last, so extended-waler entries follow every strut and anchor entry and keep
            ' the four arrays at equal length.
            PositionExtendedWalerArrays(P3.WaleSegments, MyN, LS3, typ3, MySD, MyIndex, N_SP, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, OptConsiderWalerExt, P3)

        End Sub

        ''' <summary>
        ''' List-based counterpart of the array routine above. It appends WalerFixityHelper records
        ''' to fixPT for struts, then anchors, then extended walers, in the same order. fixPT must
        ''' already exist, because the strut step reads its Count before adding.
        ''' </summary>
        Private Sub PositionAllAStrutAnchorWalerExtendedArraysNew(ByRef P3 As Project3D_Deep,
                                                                  ByRef MyN As Integer,
                                                                  ByRef fixPT As List(Of WalerFixityHelper),
                                                                  ByRef MyIndex As Integer,
                                                                  ByRef NN As List(Of NODE),
                                                                  ByRef NV As List(Of NODE_VAR),
                                                                  ByRef WP As List(Of WallPerimeter),
                                                                  ByRef WLS As List(Of WaleSegment),
                                                                  ByRef OptConsiderWalerExt As Boolean,
                                                                  ByRef Lwaler As Double)

            'the fixities need to be positioned at the same time

            PositionStrutArraysWalerFixities(P3.Struts3D, MyN, fixPT, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt, P3, 4)
            ' Anchor fixities are appended after the strut fixities added just before, so their
            ' positions in fixPT follow the strut block.
            PositionAnchorArraysWalerFixities(P3.Anchors3D, MyN, fixPT, MyIndex, Lwaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            ' Extended-waler fixities come last in fixPT.
            PositionExtendedWalerArraysWalerFixities(P3.WaleSegments, MyN, fixPT, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, OptConsiderWalerExt, P3)

        End Sub


        ''' <summary>
        ''' Appends one entry per strut end attached to this segment (MyIndex) for every strut
        ''' active at stage MyN. A strut with both ends on this segment gives two entries, end 1
        ''' first. All four arrays are grown together, so index k in each refers to the same fixity.
        ''' </summary>
        Private Sub PositionStrutArrays(ByRef S3 As List(Of Strut3DD),
                                        ByRef MyN As Integer,
                                        ByRef LS3() As Double,
                                        ByRef typ3() As Integer,
                                        ByRef MySD() As Integer,
                                        ByRef MyIndex As Integer,
                                        ByRef N_SP() As Integer,
                                        ByRef NN As List(Of NODE),
                                        ByRef NV As List(Of NODE_VAR),
                                        ByRef WP As List(Of WallPerimeter),
                                        ByRef WLS As List(Of WaleSegment),
                                        ByRef OptConsiderWalerExt As Boolean)


            Dim i As Integer
            ' Stays -1 when LS3 is Nothing, so the first ReDim creates arrays of length 1. The
            ' other three arrays are assumed to be as long as LS3, since only LS3 sets the
            ' starting index.
            Dim LastIndex As Integer = -1
            Dim myStage As Integer

            If Not LS3 Is Nothing Then
                ' Starting from the existing upper bound makes this routine append rather than
                ' overwrite. Entries added earlier by another routine are kept.
                LastIndex = LS3.GetUpperBound(0)
            End If

            ' With no strut list the arrays are returned unchanged.
            If Not S3 Is Nothing Then

                For i = 0 To S3.Count - 1

                    ' Clamps the requested stage to the last stage stored for this strut, so later
                    ' stages reuse the final state. Example: IsActive has bounds 0..3 and MyN = 5,
                    ' so stage 3 is checked. IsActive must exist and MyN must not be negative, or
                    ' the lookup fails.
                    myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                    If S3(i).IsActive(myStage) Then
                        If S3(i).UseWaleN1 Then
                            ' Only the end whose waler index matches this segment is placed here.
                            ' The other end is handled when its own segment runs this routine.
                            If S3(i).WL1_Index = MyIndex Then
                                LastIndex = LastIndex + 1
                                ' ReDim Preserve keeps earlier values while adding one slot. All
                                ' four arrays are resized at once so they stay parallel.
                                ReDim Preserve LS3(LastIndex)
                                ReDim Preserve typ3(LastIndex)
                                ReDim Preserve MySD(LastIndex)
                                ReDim Preserve N_SP(LastIndex)
                                typ3(LastIndex) = 0
                                ' Distance of strut end 1 from this segment's start node.
                                ' OptConsiderWalerExt is passed through so the strut routine
                                ' decides how extensions affect the measurement.
                                LS3(LastIndex) = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                ' 0 marks end 1. Together with N_SP it lets later code find which
                                ' strut end this fixity came from.
                                MySD(LastIndex) = 0
                                'no need to update any other type thing
                                N_SP(LastIndex) = i
                            End If
                        End If

                        If S3(i).UseWaleN2 Then
                            ' When both ends sit on this segment, a second entry is added right
                            ' after the first, with MySD = 1.
                            If S3(i).WL2_Index = MyIndex Then
                                'Also position another strut at node 2 if defined here
                                LastIndex = LastIndex + 1
                                ReDim Preserve LS3(LastIndex)
                                ReDim Preserve typ3(LastIndex)
                                ReDim Preserve MySD(LastIndex)
                                ReDim Preserve N_SP(LastIndex)
                                typ3(LastIndex) = 0
                                ' False asks for the distance of end 2 instead of end 1.
                                LS3(LastIndex) = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                MySD(LastIndex) = 1
                                'no need to update anychange type thing
                                N_SP(LastIndex) = i
                            End If
                        End If

                    End If

                Next i
            End If


        End Sub
        ''' <summary>
        ''' Public overload of the array routine with an extra OptIngoreActive flag. When the flag
        ''' is True, struts are placed whatever their stage state. Entries are appended and kept
        ''' parallel exactly as in the private overload.
        ''' </summary>
        Public Sub PositionStrutArrays(ByRef S3 As List(Of Strut3DD),
                                        ByRef MyN As Integer,
                                        ByRef LS3() As Double,
                                        ByRef typ3() As Integer,
                                        ByRef MySD() As Integer,
                                        ByRef MyIndex As Integer,
                                        ByRef N_SP() As Integer,
                                       ByRef OptIngoreActive As Boolean,
                                       ByRef NN As List(Of NODE),
                                       ByRef NV As List(Of NODE_VAR),
                                       ByRef WP As List(Of WallPerimeter),
                                       ByRef WLS As List(Of WaleSegment),
                                       ByRef OptConsiderWalerExtensions As Boolean)


            Dim i As Integer
            Dim LastIndex As Integer = -1
            Dim myStage As Integer

            If Not LS3 Is Nothing Then
                ' Existing entries are kept, and new ones go after the current upper bound.
                LastIndex = LS3.GetUpperBound(0)
            End If

            If Not S3 Is Nothing Then

                For i = 0 To S3.Count - 1

                    ' Computed even when OptIngoreActive is True, so each strut still needs a
                    ' non-empty IsActive array.
                    myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                    ' OrElse skips the stage lookup once the ignore flag is set. Every strut end
                    ' on this segment is then placed.
                    If OptIngoreActive OrElse S3(i).IsActive(myStage) Then


                        If S3(i).UseWaleN1 Then
                            If S3(i).WL1_Index = MyIndex Then
                                LastIndex = LastIndex + 1
                                ReDim Preserve LS3(LastIndex)
                                ReDim Preserve typ3(LastIndex)
                                ReDim Preserve MySD(LastIndex)
                                ReDim Preserve N_SP(LastIndex)
                                typ3(LastIndex) = 0
                                ' Measured with the caller's extension option for end 1.
                                LS3(LastIndex) = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                MySD(LastIndex) = 0
                                'no need to update any other type thing
                                N_SP(LastIndex) = i
                            End If
                        End If

                        If S3(i).UseWaleN2 Then
                            If S3(i).WL2_Index = MyIndex Then
                                'Also position another strut at node 2 if defined here
                                LastIndex = LastIndex + 1
                                ' Same four-array growth as for end 1, keeping the arrays
                                ' parallel.
                                ReDim Preserve LS3(LastIndex)
                                ReDim Preserve typ3(LastIndex)
                                ReDim Preserve MySD(LastIndex)
                                ReDim Preserve N_SP(LastIndex)
                                typ3(LastIndex) = 0
                                LS3(LastIndex) = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExtensions)
                                ' 1 marks the entry as coming from strut end 2.
                                MySD(LastIndex) = 1
                                'no need to update anychange type thing
                                N_SP(LastIndex) = i
                            End If
                        End If

                    End If

                Next i
            End If


        End Sub
        ''' <summary>
        ''' List-based strut placement. StrutPositionAnalysis picks the mode, and any value other
        ''' than 0 or 1 adds nothing. Struts whose GENERALTYPE equals ExludeGeneralType (default 4)
        ''' are skipped. Mode 0 adds one point per attached end. Mode 1 adds two points per end,
        ''' straddling the strut centre.
        ''' </summary>
        Private Sub PositionStrutArraysWalerFixities(ByRef S3 As List(Of Strut3DD),
                                                     ByRef MyN As Integer,
                                                     ByRef fixPT As List(Of WalerFixityHelper),
                                                     ByRef MyIndex As Integer,
                                                     ByRef NN As List(Of NODE),
                                                     ByRef NV As List(Of NODE_VAR),
                                                     ByRef WP As List(Of WallPerimeter),
                                                     ByRef WLS As List(Of WaleSegment),
                                                     ByRef OptConsiderWalerExt As Boolean,
                                                     ByRef P3 As Project3D_Deep,
                                                     Optional ExludeGeneralType As Integer = 4)

            Dim i As Integer
            ' Reads fixPT.Count, so fixPT must not be Nothing when this routine is called.
            Dim LastIndex As Integer = fixPT.Count - 1
            Dim myStage As Integer


            Select Case StrutPositionAnalysis
                Case 0
                    ' No struts means fixPT is left as it was.
                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        ' Struts of the excluded general type are handled elsewhere, for example
                        ' by the match-type routine below.
                        If S3(i).GENERALTYPE <> ExludeGeneralType Then

                            myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                            ' Stage check uses the clamped stage, so MyN past the last stored
                            ' stage reads the final stage.
                            If S3(i).IsActive(myStage) Then
                                If S3(i).UseWaleN1 Then
                                    If S3(i).WL1_Index = MyIndex Then
                                        LastIndex = LastIndex + 1
                                        Dim MyFix As New WalerFixityHelper
                                        MyFix.typ3 = 0
                                        ' Single point at the strut end's distance from this
                                        ' segment's start node.
                                        MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                        MyFix.MySD = 0
                                        'no need to update any other type thing
                                        MyFix.N_SP = i
                                        ' Records are appended, so entries already in fixPT from
                                        ' earlier routines stay in front.
                                        fixPT.Add(MyFix)
                                    End If
                                End If

                                If S3(i).UseWaleN2 Then
                                    If S3(i).WL2_Index = MyIndex Then
                                        'Also position another strut at node 2 if defined here
                                        LastIndex = LastIndex + 1
                                        Dim MyFix As New WalerFixityHelper
                                        MyFix.typ3 = 0
                                        ' End-2 distance for a strut whose second end lies on this
                                        ' segment.
                                        MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                        MyFix.MySD = 1
                                        'no need to update anychange type thing
                                        MyFix.N_SP = i
                                        fixPT.Add(MyFix)
                                    End If
                                End If

                            End If
                        End If

                    Next i

                Case 1
                    ' Angle is taken once per call, before the strut list is checked. Subtracting
                    ' π/2 turns the segment's horizontal angle by a quarter turn, so it can be
                    ' compared with each strut's angle.
                    Dim pwAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                    pwAngle = pwAngle - Math.PI / 2

                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        If S3(i).GENERALTYPE <> ExludeGeneralType Then
                            myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                            If S3(i).IsActive(myStage) Then

                                If S3(i).UseWaleN1 AndAlso S3(i).WL1_Index = MyIndex Then
                                    ' Plan width of the strut, taken from the project data.
                                    Dim w As Double = S3(i).PlanWidth(P3)
                                    Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    ' Stretches the width to the length it covers along the
                                    ' segment. Example: width 0.6 and a 60° difference between
                                    ' pwAngle and strutAngle give cos = 0.5, so w = 1.2. Abs keeps
                                    ' w positive whichever way the angles differ.
                                    w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                    LastIndex = LastIndex + 1
                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    ' First of two points either side of the strut centre, at 0.45
                                    ' of the stretched width. Example: hzloc = 5.0 and w = 1.2
                                    ' give points at 4.46 and 5.54.
                                    MyFix.LS3 = hzloc - (w * 0.45)
                                    MyFix.MySD = 0
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)

                                    LastIndex = LastIndex + 1
                                    Dim MyFix1 As New WalerFixityHelper
                                    MyFix1.typ3 = 0
                                    ' Second point, on the far side of the centre. The centre
                                    ' itself gets no point in this mode.
                                    MyFix1.LS3 = hzloc + (w * 0.45)
                                    MyFix1.MySD = 0
                                    MyFix1.N_SP = i
                                    fixPT.Add(MyFix1)

                                End If

                                ' End 2 is tested separately. A strut with both ends on this
                                ' segment therefore adds four points, two per end.
                                If S3(i).UseWaleN2 AndAlso S3(i).WL2_Index = MyIndex Then
                                    LastIndex = LastIndex + 1
                                    Dim w As Double = S3(i).PlanWidth(P3)
                                    Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    ' The angle call uses the same arguments as for end 1, so both
                                    ' ends use the same strut angle.
                                    Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    MyFix.LS3 = hzloc - (w * 0.45)
                                    ' Both points for end 2 carry MySD = 1 so they can be traced
                                    ' back to that end.
                                    MyFix.MySD = 1
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)

                                    LastIndex = LastIndex + 1
                                    Dim MyFix1 As New WalerFixityHelper
                                    MyFix1.typ3 = 0
                                    ' Far-side point for end 2, mirroring the near-side point just
                                    ' added.
                                    MyFix1.LS3 = hzloc + (w * 0.45)
                                    MyFix1.MySD = 1
                                    MyFix1.N_SP = i
                                    fixPT.Add(MyFix1)

                                End If

                            End If
                        End If

                    Next i
            End Select

        End Sub

        ''' <summary>
        ''' Same placement as the exclusion routine above, but keeps only struts whose GENERALTYPE
        ''' equals MatchGeneralType. Called with 4, it places exactly the struts the exclusion
        ''' routine skips by default. Mode 0 adds one point per attached end and mode 1 adds two.
        ''' Other modes add nothing.
        ''' </summary>
        Private Sub PositionStrutArraysWalerFixitiesForMatchType(ByRef S3 As List(Of Strut3DD),
                                                     ByRef MyN As Integer,
                                                     ByRef fixPT As List(Of WalerFixityHelper),
                                                     ByRef MyIndex As Integer,
                                                     ByRef NN As List(Of NODE),
                                                     ByRef NV As List(Of NODE_VAR),
                                                     ByRef WP As List(Of WallPerimeter),
                                                     ByRef WLS As List(Of WaleSegment),
                                                     ByRef OptConsiderWalerExt As Boolean,
                                                     ByRef P3 As Project3D_Deep,
                                                     MatchGeneralType As Integer)

            Dim i As Integer
            ' fixPT must already exist, and new records go after the current ones.
            Dim LastIndex As Integer = fixPT.Count - 1
            Dim myStage As Integer


            Select Case StrutPositionAnalysis
                Case 0
                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        ' Only struts of the requested general type pass, the reverse of the
                        ' exclusion test.
                        If S3(i).GENERALTYPE = MatchGeneralType Then

                            myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                            ' Stage check uses the stage clamped to the strut's last stored stage.
                            If S3(i).IsActive(myStage) Then
                                If S3(i).UseWaleN1 Then
                                    If S3(i).WL1_Index = MyIndex Then
                                        LastIndex = LastIndex + 1
                                        Dim MyFix As New WalerFixityHelper
                                        MyFix.typ3 = 0
                                        ' Single end-1 point in mode 0.
                                        MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                        MyFix.MySD = 0
                                        'no need to update any other type thing
                                        MyFix.N_SP = i
                                        fixPT.Add(MyFix)
                                    End If
                                End If

                                If S3(i).UseWaleN2 Then
                                    If S3(i).WL2_Index = MyIndex Then
                                        'Also position another strut at node 2 if defined here
                                        LastIndex = LastIndex + 1
                                        Dim MyFix As New WalerFixityHelper
                                        MyFix.typ3 = 0
                                        ' Single end-2 point in mode 0, marked with MySD = 1.
                                        MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                        MyFix.MySD = 1
                                        'no need to update anychange type thing
                                        MyFix.N_SP = i
                                        fixPT.Add(MyFix)
                                    End If
                                End If

                            End If
                        End If

                    Next i

                Case 1
                    ' Angle of the segment turned back by π/2, computed once and reused for every
                    ' strut.
                    Dim pwAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                    pwAngle = pwAngle - Math.PI / 2

                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        If S3(i).GENERALTYPE = MatchGeneralType Then
                            myStage = System.Math.Min(MyN, S3(i).IsActive.GetUpperBound(0))
                            If S3(i).IsActive(myStage) Then

                                If S3(i).UseWaleN1 AndAlso S3(i).WL1_Index = MyIndex Then
                                    Dim w As Double = S3(i).PlanWidth(P3)
                                    Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    ' Width projected onto the segment, as in the exclusion
                                    ' routine.
                                    w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                    LastIndex = LastIndex + 1
                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    ' Near-side point at 0.45 of the projected width before the
                                    ' centre.
                                    MyFix.LS3 = hzloc - (w * 0.45)
                                    MyFix.MySD = 0
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)

                                    LastIndex = LastIndex + 1
                                    Dim MyFix1 As New WalerFixityHelper
                                    MyFix1.typ3 = 0
                                    ' Far-side point at 0.45 of the projected width past the
                                    ' centre.
                                    MyFix1.LS3 = hzloc + (w * 0.45)
                                    MyFix1.MySD = 0
                                    MyFix1.N_SP = i
                                    fixPT.Add(MyFix1)

                                End If

                                If S3(i).UseWaleN2 AndAlso S3(i).WL2_Index = MyIndex Then
                                    LastIndex = LastIndex + 1
                                    Dim w As Double = S3(i).PlanWidth(P3)
                                    Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    ' Same projection for end 2, using the strut angle at the same
                                    ' arguments.
                                    w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    MyFix.LS3 = hzloc - (w * 0.45)
                                    MyFix.MySD = 1
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)

                                    LastIndex = LastIndex + 1
                                    Dim MyFix1 As New WalerFixityHelper
                                    MyFix1.typ3 = 0
                                    ' Far-side point for end 2, appended after its near-side
                                    ' partner.
                                    MyFix1.LS3 = hzloc + (w * 0.45)
                                    MyFix1.MySD = 1
                                    MyFix1.N_SP = i
                                    fixPT.Add(MyFix1)

                                End If

                            End If
                        End If

                    Next i
            End Select

        End Sub

        ''' <summary>
        ''' Places strut fixities without any stage test, so inactive struts are included too. The
        ''' default ExcludeGeneralType of -1 keeps every strut unless its GENERALTYPE is itself -1.
        ''' In mode 1, each attached end adds three points: near side, centre and far side.
        ''' </summary>
        Private Sub PositionStrutArraysWalerFixitiesDontLookForActiveStage(ByRef S3 As List(Of Strut3DD),
                                                     ByRef fixPT As List(Of WalerFixityHelper),
                                                     ByRef MyIndex As Integer,
                                                     ByRef NN As List(Of NODE),
                                                     ByRef NV As List(Of NODE_VAR),
                                                     ByRef WP As List(Of WallPerimeter),
                                                     ByRef WLS As List(Of WaleSegment),
                                                     ByRef OptConsiderWalerExt As Boolean,
                                                     ByRef P3 As Project3D_Deep,
                                                     Optional ExcludeGeneralType As Integer = -1)

            Dim i As Integer
            ' Reads fixPT.Count, so fixPT must exist.
            Dim LastIndex As Integer = fixPT.Count - 1


            Select Case StrutPositionAnalysis
                Case 0
                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        ' No IsActive lookup follows, so struts lacking stage data are still
                        ' placed here.
                        If S3(i).GENERALTYPE <> ExcludeGeneralType Then

                            If S3(i).UseWaleN1 Then
                                If S3(i).WL1_Index = MyIndex Then
                                    LastIndex = LastIndex + 1
                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    ' Single end-1 point in mode 0.
                                    MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    MyFix.MySD = 0
                                    'no need to update any other type thing
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)
                                End If
                            End If

                            If S3(i).UseWaleN2 Then
                                If S3(i).WL2_Index = MyIndex Then
                                    'Also position another strut at node 2 if defined here
                                    LastIndex = LastIndex + 1
                                    Dim MyFix As New WalerFixityHelper
                                    MyFix.typ3 = 0
                                    ' Single end-2 point in mode 0.
                                    MyFix.LS3 = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                    MyFix.MySD = 1
                                    'no need to update anychange type thing
                                    MyFix.N_SP = i
                                    fixPT.Add(MyFix)
                                End If
                            End If


                        End If

                    Next i

                Case 1
                    ' Reference angle of the segment less a quarter turn, shared by all struts in
                    ' this call.
                    Dim pwAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                    pwAngle = pwAngle - Math.PI / 2

                    If S3 Is Nothing Then Exit Sub

                    For i = 0 To S3.Count - 1
                        If S3(i).GENERALTYPE <> ExcludeGeneralType Then

                            If S3(i).UseWaleN1 AndAlso S3(i).WL1_Index = MyIndex Then
                                Dim w As Double = S3(i).PlanWidth(P3)
                                Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP, WLS, OptConsiderWalerExt)
                                Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                ' Width along the segment: the plan width divided by the absolute
                                ' cosine of the angle difference.
                                w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                LastIndex = LastIndex + 1
                                Dim MyFix As New WalerFixityHelper
                                MyFix.typ3 = 0
                                ' Near-side point, the first of three for this end.
                                MyFix.LS3 = hzloc - (w * 0.45)
                                MyFix.MySD = 0
                                MyFix.N_SP = i
                                fixPT.Add(MyFix)

                                Dim MyFix2 As New WalerFixityHelper
                                MyFix2.typ3 = 0
                                ' Unlike the two stage-checked routines, this mode also fixes the
                                ' strut centre itself. Example: hzloc = 5.0 and w = 1.2 give 4.46,
                                ' 5.0 and 5.54, in that order.
                                MyFix2.LS3 = hzloc
                                MyFix2.MySD = 0
                                MyFix2.N_SP = i
                                fixPT.Add(MyFix2)

                                LastIndex = LastIndex + 1
                                Dim MyFix1 As New WalerFixityHelper
                                MyFix1.typ3 = 0
                                ' Far-side point, added last, so each end's three points stay in
                                ' ascending order when w is positive.
                                MyFix1.LS3 = hzloc + (w * 0.45)
                                MyFix1.MySD = 0
                                MyFix1.N_SP = i
                                fixPT.Add(MyFix1)

                            End If

                            ' End 2 gets its own three points, each with MySD = 1.
                            If S3(i).UseWaleN2 AndAlso S3(i).WL2_Index = MyIndex Then
                                LastIndex = LastIndex + 1
                                Dim w As Double = S3(i).PlanWidth(P3)
                                Dim hzloc As Double = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP, WLS, OptConsiderWalerExt)
                                Dim strutAngle As Double = S3(i).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                w = w / (Math.Abs(Math.Cos(pwAngle - strutAngle)))

                                Dim MyFix As New WalerFixityHelper
                                MyFix.typ3 = 0
                                ' Near-side point for end 2.
                                MyFix.LS3 = hzloc - (w * 0.45)
                                MyFix.MySD = 1
                                MyFix.N_SP = i
                                fixPT.Add(MyFix)


                                Dim MyFix2 As New WalerFixityHelper
                                MyFix2.typ3 = 0
                                ' Centre point for end 2 at the strut's own distance from the
                                ' segment start.
                                MyFix2.LS3 = hzloc
                                MyFix2.MySD = 1
                                MyFix2.N_SP = i
                                fixPT.Add(MyFix2)

                                LastIndex = LastIndex + 1
                                Dim MyFix1 As New WalerFixityHelper
                                MyFix1.typ3 = 0
                                ' Far-side point for end 2, completing its trio after the centre.
                                MyFix1.LS3 = hzloc + (w * 0.45)
                                MyFix1.MySD = 1
                                MyFix1.N_SP = i
                                fixPT.Add(MyFix1)

                            End If

                        End If

                    Next i
            End Select

        End Sub

    End Class

End Module
