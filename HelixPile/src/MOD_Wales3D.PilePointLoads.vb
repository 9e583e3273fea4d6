Imports HelixPile.MOD_BracingLine3D

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
        '//=1 ONLY EVALUATE F pile is connected to wale in questions
        '//=2 TREAT WALE AS LINE LOADS ON ISOLATED WALERS WITH NO NEIGHBOURS
        Public Sub PlacePilePointLoads(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef P3 As Project3D_Deep, ByRef Loffset As Double, ByRef i1LIM As Integer, ByRef i2LIM As Integer)

            Dim LP As New List(Of Double)  '//Empty list line for loads

            Select Case Me.LoadAnalysisMode
                Case = 0 '//treat everything as line load on walers
                    LP = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Me.Z, New List(Of Integer)({0, 3}), P3)
                    If LP.Count = 0 Then Exit Sub
                Case = 1 '//Area wall base item loads on walers
                    LP = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Me.Z, New List(Of Integer), P3)
                    If LP.Count = 0 Then Exit Sub
                Case = 2 '//treat wall base item loads on walers as point loads AND NOT line loads
                    Exit Sub
            End Select
            If LP.Count = 0 Then Exit Sub '//Nothing to report

            LP.Sort()

            If Not Loffset = 0 Then Mod_Math.ListAddVal(LP, Loffset)

            Dim QL As New List(Of Double)

            QL = Me.PlacePilePointLoadsWithAdjacentWalls(MyN, LP, WP, NN, NV) '/For each point get load due to each wall that connects to its end


            MyWaler.RES(MyN).QL(i1LIM) = 0.0# '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            MyWaler.RES(MyN).QL(i2LIM) = 0.0#  '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            '//NOW PLACE LOADS AS LINE LOADS IN LOAD LIST QL() OF WALER.
            For iP = 0 To Math.Min(LP.Count - 1, QL.Count - 1)

                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                Dim iW As Integer = Me.Find_iAtX(LP(iP))
                MyWaler.RES(MyN).QL(iW) = QL(iP)
            Next iP


            For iW = i1LIM To i2LIM
                MyWaler.RES(MyN).wi(iW) = 0
                MyWaler.RES(MyN).wj(iW) = 0
            Next iW


        End Sub

        Function PlacePilePointLoadsWithAdjacentWalls(ByRef MyN As Integer,
                                                      ByRef LP As List(Of Double),
                                                      ByRef WP As List(Of WallPerimeter),
                                                      ByRef NN As List(Of NODE),
                                                      ByRef NV As List(Of Mod_Math.NODE_VAR)) As List(Of Double)

            Dim QL As New List(Of Double) '//INTIALISE QL by calling another subroutine
            QL = Me.PlacePilePointLoadsBase(MyN, LP)


            If Me.StartWalerIndex = -3 And QL.Count > 0 Then '//It is a point load due to wall, ::SAVE:: point load to first item in list where it sits

                QL(0) += Me.CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N1, WP, NN, NV, 0)

            End If

            If Me.EndWalerIndex = -3 And QL.Count > 0 Then '//It is a point load due to wall, ::SAVE:: point load to first item in list where it sits
                Dim iEnd As Integer = LP.Count - 1

                QL(iEnd) += Me.CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N2, WP, NN, NV, iEnd)

            End If

            Return QL
        End Function

        Function PlacePilePointLoadsWithAdjacentWallsForBracingLine(ByRef MyN As Integer,
                                                      ByRef LP As List(Of Double),
                                                      ByRef WP As List(Of WallPerimeter),
                                                      ByRef NN As List(Of NODE),
                                                      ByRef NV As List(Of Mod_Math.NODE_VAR)) As List(Of Double)


            Dim QL As New List(Of Double) '//INTIALISE QL by calling another subroutine
            QL = Me.PlacePilePointLoadsBase(MyN, LP)


            If Me.StartWalerIndex = -3 And QL.Count > 0 Then '//It is a point load due to wall, ::SAVE:: point load to first item in list where it sits

                QL(0) += Me.CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N1, WP, NN, NV, 0)

            End If

            If Me.EndWalerIndex = -3 And QL.Count > 0 Then '//It is a point load due to wall, ::SAVE:: point load to first item in list where it sits
                Dim iEnd As Integer = LP.Count - 1

                QL(iEnd) += Me.CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N2, WP, NN, NV, iEnd)

            End If

            Return QL
        End Function

        Function PlacePilePointLoadsBase(ByRef MyN As Integer, ByRef LP As List(Of Double)) As List(Of Double)
            Dim QL As New List(Of Double) '//Initialise Point load to be zero AND TREAT DIFFERENTLY FOR MANUAL POINT LOADS DOWN THE LINE

            If LP.Count = 0 Then
                Return Nothing
            End If

            Dim i1 As Integer = 0
            Dim i2 As Integer
            Dim iUpper As Integer = MyWaler.l.GetUpperBound(0)
            Dim iEnd As Integer = LP.Count - 1

            '//NOW PLACE LOADS AS LINE LOADS IN LOAD LIST QL() OF WALER.
            Dim iW As Integer
            Dim XloadEnd As Double = MyWaler.l(iUpper)
            Dim iP As Integer
            For iP = 0 To iEnd - 1

                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                iW = Me.Find_iAtX(LP(iP))

                If iW >= 0 And iW <= iUpper Then
                    '//Calculate Load integrated as a line load over the piece
                    Dim Xmid As Double = Math.Min(0.5 * (LP(iP) + LP(iP + 1)), XloadEnd)
                    i2 = Me.Find_iAtX(Xmid)

                    Dim Qval As Double = Me.IntegrateWalerLineLoad(i1, i2, MyN)
                    QL.Add(Qval)
                    i1 = i2
                End If
            Next iP

            '//Add Last Point Load to QL
            iP = iEnd
            iW = Me.Find_iAtX(LP(iP))
            If iW >= 0 And iW <= iUpper Then
                '//Calculate Load integrated as a line load over the piece
                Dim Qval As Double = Me.IntegrateWalerLineLoad(i1, iUpper, MyN)
                QL.Add(Qval)

            End If

            Return QL
        End Function

        Function PlacePilePointLoadsBaseWithLimits(ByRef MyN As Integer, ByRef LP As List(Of Double), ByRef i1LIM As Integer, ByRef i2LIM As Integer) As List(Of Double)
            Dim QL As New List(Of Double) '//Initialise Point load to be zero AND TREAT DIFFERENTLY FOR MANUAL POINT LOADS DOWN THE LINE

            If LP.Count = 0 Then
                Return Nothing
            End If

            Dim i1 As Integer = i1LIM
            Dim i2 As Integer
            Dim iUpper As Integer = Math.Min(i2LIM, MyWaler.l.GetUpperBound(0))
            Dim iEnd As Integer = LP.Count - 1

            '//NOW PLACE LOADS AS LINE LOADS IN LOAD LIST QL() OF WALER.
            Dim iW As Integer
            Dim XloadEnd As Double = MyWaler.l(iUpper)
            Dim iP As Integer
            For iP = 0 To iEnd - 1

                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                iW = Me.Find_iAtX(LP(iP))

                If iW >= 0 And iW <= iUpper Then
                    '//Calculate Load integrated as a line load over the piece
                    Dim Xmid As Double = Math.Min(0.5 * (LP(iP) + LP(iP + 1)), XloadEnd)
                    i2 = Me.Find_iAtX(Xmid)

                    Dim Qval As Double = Me.IntegrateWalerLineLoad(i1, i2, MyN)
                    QL.Add(Qval)
                    i1 = i2
                End If
            Next iP

            '//Add Last Point Load to QL
            iP = iEnd
            iW = Me.Find_iAtX(LP(iP))
            If iW >= 0 And iW <= iUpper Then
                '//Calculate Load integrated as a line load over the piece
                Dim Qval As Double = Me.IntegrateWalerLineLoad(i1, iUpper, MyN)
                QL.Add(Qval)

            End If

            Return QL
        End Function

        Private Function CalculateLineLoadDueToAdjWallSegmentsPointLoad(ByRef MyN1 As Integer,
                                                                        ByRef nodeEND1 As Integer,
                                                                        ByRef WP As List(Of WallPerimeter),
                                                                        ByRef NN As List(Of NODE),
                                                                        ByRef NV As List(Of Mod_Math.NODE_VAR),
                                                                        ByRef i1 As Integer) As Double

            Dim PointLoadEND As Double
            '//Determine load from  wall segments that attach to current wall segment  using method in Walls3D
            For iWP = 0 To WP.Count - 1
                Dim N1 As Integer = Math.Min(MyN1, WP(iWP).IsActive.GetUpperBound(0))
                If WP(iWP).IsActive(N1) Then
                    Dim myWalls As New List(Of Integer)
                    myWalls = WP(iWP).GenerateListOfConnectedWallSegments(nodeEND1)
                    If myWalls.Count > 0 Then
                        For iii = 0 To myWalls.Count - 1
                            If Not myWalls(iii) = WS_Index Then
                                PointLoadEND += CalculateLineLoadDueToAdjWallSeg(N1, WP, WP(iWP).SEGS(myWalls(iii)), NN, NV, i1)
                            End If
                        Next iii
                    End If
                End If
            Next iWP

            '//The PointLoadEND SHOULD be equal to a point load on a wall base object, therefore no further interogation of items is required
            '//That is, if walers place point loads onto the base of the wale, they do not also place loads as other items, such as shotcrete, surface surcharge, water and so on..

            Return PointLoadEND

        End Function

        Function IntegrateWalerLineLoad(ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyN As Integer) As Double
            '//Integrate line load along a pile cqp piece with indexs between i1 and i2 ON THE WALER profile
            Dim QVAL As Double
            For i = i1 To i2 - 1
                QVAL += 0.5 * (MyWaler.RES(MyN).wj(i) + MyWaler.RES(MyN).wj(i + 1)) * (MyWaler.l(i + 1) - MyWaler.l(i))
            Next i
            Return QVAL
        End Function


        Public Sub PlacePilePointLoadsWithinLimits(ByRef MyN As Integer, ByRef P3 As Project3D_Deep,
                                               ByRef Loffset As Double, ByRef i1LIM As Integer,
                                               ByRef i2LIM As Integer,
                                               ByRef MySEG As MOD_WallPerimeters.WallSegment)
            Dim LP As New List(Of Double)  '//Empty list line for loads

            Select Case Me.LoadAnalysisMode
                Case = 0 '//treat everything as line load on walers
                    LP = MySEG.GetPositionOfSingleWallItems(Me.Z, New List(Of Integer)({0, 3}), P3)
                    If LP.Count = 0 Then Exit Sub
                Case = 1 '//Area wall base item loads on walers
                    LP = MySEG.GetPositionOfSingleWallItems(Me.Z, New List(Of Integer), P3)
                    If LP.Count = 0 Then Exit Sub
                Case = 2 '//treat wall base item loads on walers as point loads AND NOT line loads
                    Exit Sub
            End Select

            If LP.Count = 0 Then '//Nothing to report
                Exit Sub
            End If

            LP.Sort()

            If Not Loffset = 0 Then Mod_Math.ListAddVal(LP, Loffset)
            '//ALSO, if the wall is orthogonal to wall and the geometry is such (such as in a V wall
            Dim QL As New List(Of Double)

            QL = Me.PlacePilePointLoadsBaseWithLimits(MyN, LP, i1LIM, i2LIM) '/For each point get load due to each wall that connects to its end


            MyWaler.RES(MyN).QL(i1LIM) = 0.0# '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            MyWaler.RES(MyN).QL(i2LIM) = 0.0#  '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            '//NOW PLACE LOADS AS LINE LOADS IN LOAD LIST QL() OF WALER.
            For iP = 0 To Math.Min(LP.Count - 1, QL.Count - 1)

                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                Dim iW As Integer = Me.Find_iAtX(LP(iP))
                MyWaler.RES(MyN).QL(iW) = QL(iP)
            Next iP


            For iW = i1LIM To i2LIM
                MyWaler.RES(MyN).wi(iW) = 0
                MyWaler.RES(MyN).wj(iW) = 0
            Next iW

        End Sub


        Public Sub PlaceBracketPointLoads(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef P3 As Project3D_Deep, ByRef Loffset As Double, ByRef i1LIM As Integer, ByRef i2LIM As Integer)

            Dim myIndexes As List(Of Integer) = Strut3DD.ReturnIndexesAttachedToWalerForStage(P3.Struts3D, Tag, MyN, 4)
            If myIndexes Is Nothing OrElse myIndexes.Count = 0 Then Exit Sub


            Dim Str_I As Integer

            Dim LP As New List(Of Double)
            Dim StartEndNodes As List(Of NODE) = GetStartEndNodes(NN, NV, P3.WallPerimeters, P3.WaleSegments, True)
            Dim WallLengthX As Double = Mod_Math.Node_DistancePlan(StartEndNodes(0), StartEndNodes(1))

            '//CAlculate
            For [iS] = 0 To myIndexes.Count - 1
                Str_I = myIndexes([iS])
                If P3.Struts3D(Str_I).OffsetStartFromEnd = False Then
                    LP.Add(P3.Struts3D(Str_I).OFFset1)  '//If it starts with wall, then the offset is as measured
                Else
                    LP.Add(WallLengthX - P3.Struts3D(Str_I).OFFset1)  '//If it starts with wall, then the offset from end is as measured
                End If
            Next [iS]

            LP.Sort()    '//Order list so piecewise   load integrations will be done correctly
            If Not Loffset = 0 Then Mod_Math.ListAddVal(LP, Loffset)
            '//ALSO, if the wall is orthogonal to wall and the geometry is such (such as in a V wall
            Dim QL As New List(Of Double)

            QL = Me.PlacePilePointLoadsWithAdjacentWalls(MyN, LP, WP, NN, NV) '/For each point get load due to each wall that connects to its end


            MyWaler.RES(MyN).QL(i1LIM) = 0.0# '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            MyWaler.RES(MyN).QL(i2LIM) = 0.0#  '//RESET LIMITS OF LIST OF LOADS JUST OUTSIDE LIMITS OF PILE CAPS
            '//NOW PLACE LOADS AS LINE LOADS IN LOAD LIST QL() OF WALER.
            For iP = 0 To Math.Min(LP.Count - 1, QL.Count - 1)

                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                Dim iW As Integer = Me.Find_iAtX(LP(iP))
                MyWaler.RES(MyN).QL(iW) = QL(iP)
            Next iP


            For iW = i1LIM To i2LIM
                MyWaler.RES(MyN).wi(iW) = 0
                MyWaler.RES(MyN).wj(iW) = 0
            Next iW

        End Sub

        Public Sub PlacePilePointLoadsForBracingLine(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef BL3 As BracingLine3D, ByRef DS() As DesignSection, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep, ByRef OptConsiderWalerEXT As Boolean)
            Dim LP As New List(Of Double)  '//Empty list line for loads
            Select Case Me.LoadAnalysisMode
                Case = 0 '//treat everything as line load on walers
                    LP = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Me.Z, New List(Of Integer)({0, 3}), P3)
                    If LP.Count = 0 Then
                        AddBracingLineLoadsBothEnds(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
                        Exit Sub
                    End If
                Case = 2  '//ONLY EVALUATE THE BRACING LINE
                    '//treat wall base item loads on walers as point loads AND NOT line loads
                    AddBracingLineLoadsBothEnds(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
                    Exit Sub
                Case = 1 '//Area wall base item loads on walers
                    LP = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Me.Z, New List(Of Integer), P3)
                    If LP.Count = 0 Then Exit Sub
            End Select
            If LP.Count = 0 Then Exit Sub '//Nothing to report

            Dim BLStartEndNODES As List(Of NODE) = Me.GetStartEndNodes(NN, NV, WP, WLS, False)


            Dim Wall_Nstart As NODE = NN(GetStartNodeIndex(WP(WP_Index).SEGS(WS_Index)))

            Dim StartDistance As Double = Mod_Math.Node_DistancePlan(BLStartEndNODES(0), Wall_Nstart)

            For i = 0 To LP.Count - 1
                LP(i) = LP(i) - StartDistance
            Next i
            '//Now get QL quantities for each load piece of load at each point in LP
            Dim QL As New List(Of Double)
            QL = Me.PlacePilePointLoadsWithAdjacentWallsForBracingLine(MyN, LP, WP, NN, NV)

            '//REMOVE VALUES F THE PIILE IS OUTSIDE LIMITS
            For i = LP.Count - 1 To 0 Step -1
                If LP(i) < 0 Then
                    LP.RemoveAt(i)
                End If
            Next i

            '//Reset initial and final value of ql to zero 
            MyWaler.RES(MyN).QL(0) = 0.0#
            MyWaler.RES(MyN).QL(MyWaler.RES(MyN).QL.GetUpperBound(0)) = 0.0#

            Dim iW As Integer
            For iP = 0 To LP.Count - 1
                '//WALER INDEX ASSOCIATED WITH PIECE OF LOADING
                iW = Me.Find_iAtX(LP(iP))
                If iW >= 0 Then
                    MyWaler.RES(MyN).QL(iW) = QL(iP)
                End If
            Next iP

            '//set start and end values to zero
            For iW = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                MyWaler.RES(MyN).wi(iW) = 0.0#
                MyWaler.RES(MyN).wj(iW) = 0.0#
            Next iW

        End Sub

        Public Sub AddBracingLineLoadsBothEnds(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))
            AddBracingLineLoadForPreviousSection(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
            AddBracingLineLoadForNextSection(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
        End Sub


        Public Sub AddBracingLineLoadForPreviousSection(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))
            Dim QStart As Double
            Dim Xms As Double
            Project3D_Utilities.BracingLineUtilities.BraceLineFindPreviousBracedPositionOnLine(MyN, BL3.Tag, X_START.X, WLS, A3, S3, Xms, BL3.PT(0).X, True)
            If Xms >= X_START.X Then Exit Sub
            QStart = BL3.IntegrateLoad(DS, MyN, 0.5 * (Xms + X_START.X), X_START.X)

            MyWaler.RES(MyN).QL(0) = QStart
        End Sub


        Public Sub AddBracingLineLoadForNextSection(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))
            Dim QEnd As Double
            Dim Xms As Double

            Dim StartXLimAT As Double = BL3.PT(BL3.PT.Count - 1).X
            Project3D_Utilities.BracingLineUtilities.BraceLineFindNextBracedPositionOnLine(MyN, BL3.Tag, StartXLimAT, X_END.X, WLS, A3, S3, Xms, True)
            If Xms <= X_END.X Then Exit Sub
            QEnd = BL3.IntegrateLoad(DS, MyN, X_END.X, 0.5 * (Xms + X_END.X))

            Dim iEnd As Integer = MyWaler.RES(MyN).QL.GetUpperBound(0)
            MyWaler.RES(MyN).QL(iEnd) = QEnd

        End Sub

        Function GetBracingLineByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter)) As BracingLine3D
            If WP.Count = 0 Then Return Nothing

            For Iwp = 0 To WP.Count - 1
                If WP(Iwp).SEGS.Count > 0 Then
                    For [iS] = 0 To WP(Iwp).SEGS.Count - 1
                        If WP(Iwp).SEGS([iS]).BracingLines.Count > 0 Then
                            For iB = 0 To WP(Iwp).SEGS([iS]).BracingLines.Count - 1
                                If valTAG.ToUpper = WP(Iwp).SEGS([iS]).BracingLines(iB).Tag.ToUpper Then Return WP(Iwp).SEGS([iS]).BracingLines(iB)
                            Next iB
                        End If
                    Next [iS]
                End If
            Next Iwp
            Return Nothing
        End Function
        Function GetWallPerimeterIndex(ByRef WallSegIndx As Integer, ByRef WP As List(Of WallPerimeter)) As Integer
            Dim WPI As Integer = WP_Index
            WallSegIndx = WS_Index
            If Me.ConnectToBracingLine Then
                '//It is attached to a bracing line only (so bracing line and wale going down are perpendicular
                '//However, in plan view, the wale may lie parallel to a wall segment but at a different elevation or level, but ovation load applies to all walers
                Dim valTag As String = Me.ConnectedBracingLineTag
                For Iwp = 0 To WP.Count - 1
                    If WP(Iwp).SEGS.Count > 0 Then
                        For [iS] = 0 To WP(Iwp).SEGS.Count - 1
                            If WP(Iwp).SEGS([iS]).BracingLines.Count > 0 Then
                                For iB = 0 To WP(Iwp).SEGS([iS]).BracingLines.Count - 1
                                    If valTag.ToUpper = WP(Iwp).SEGS([iS]).BracingLines(iB).Tag.ToUpper Then
                                        WPI = Iwp
                                        WallSegIndx = [iS]
                                        Return WPI
                                    End If
                                Next iB
                            End If
                        Next [iS]
                    End If
                Next Iwp
            End If
            Return WPI

        End Function
        Sub SetElevationFromBracingLine(ByRef B As BracingLine3D)
            Dim OkCut1 As Boolean
            X_START.Z = B.GetElevationAtL(X_START.X, False, OkCut1)
            Dim OkCut2 As Boolean
            X_END.Z = B.GetElevationAtL(X_END.X, False, OkCut2)
            If OkCut1 And OkCut2 Then
                Me.Z = 0.5 * (X_END.Z + X_START.Z)
            ElseIf OkCut1 And OkCut2 = False Then
                Me.Z = X_START.Z
            ElseIf OkCut1 = False And OkCut2 Then
                Me.Z = X_END.Z
            End If
        End Sub

        Function GetBracingLineByTagOnWallPerimeter(ByRef valTAG As String, ByRef WP As WallPerimeter) As BracingLine3D
            If WP.SEGS.Count > 0 Then
                For [iS] = 0 To WP.SEGS.Count - 1
                    If WP.SEGS([iS]).BracingLines.Count > 0 Then
                        For iB = 0 To WP.SEGS([iS]).BracingLines.Count - 1
                            If valTAG.ToUpper = WP.SEGS([iS]).BracingLines(iB).Tag.ToUpper Then Return WP.SEGS([iS]).BracingLines(iB)
                        Next iB
                    End If
                Next [iS]
            End If
            Return Nothing
        End Function

        '//This function determines if two wall segments (this one and a second one) form a reentrant corner, MatchedWaleNode ()
        Function WallSegmentFormsReentrantCorner(ByRef WLS As List(Of WaleSegment),
                                          OptConsiderWalerEXT As Boolean, ByRef W2 As WaleSegment,
                                          ByRef NN As List(Of NODE),
                                          ByRef NV As List(Of Mod_Math.NODE_VAR),
                                          ByRef WP As List(Of WallPerimeter),
                                          ByRef P3 As Project3D_Deep,
                                          Optional ByRef MatchedWaleNode As Integer = -1) As Boolean
            Dim I_FormCorner As Boolean = False

            Dim BLStartEndNODES_MYSEGMENT As New List(Of NODE)
            BLStartEndNODES_MYSEGMENT = Me.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerEXT)

            Dim BLSEG2StartEndNODES As New List(Of NODE)
            BLSEG2StartEndNODES = W2.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerEXT)

            '//Identify any common nodes, assume only one wale node matches other
            Dim NODE_ACOM As NODE
            Dim MatchedOne As Boolean = False
            For [iS] = 0 To BLSEG2StartEndNODES.Count - 1
                If BLStartEndNODES_MYSEGMENT.Contains(BLSEG2StartEndNODES([iS])) Then
                    Mod_Math.Copy_Node3D(BLSEG2StartEndNODES([iS]), NODE_ACOM)
                    MatchedOne = True
                End If
            Next [iS]
            If MatchedOne = False Then Return False

            '//If there are two matches, get the one that matches second bracelone to first bracing line
            ''//IF THE CORNER IS A RE-ENTRANT CORNER, then A VECTOR BASED ON THE HORIZONTAL ANGLE OF WALL SEGMENTS whose vertices are at NODE_A
            ''// should point into the driver zone part of the wall segment polygon. (such that a zero point load is rafted to each )

            Dim bool_N1_MyWall_Match_N1_OtherWall As Boolean
            Dim bool_N1_MyWall_Match_N2_OtherWall As Boolean


            If Mod_Math.NodesMatchPlan(BLStartEndNODES_MYSEGMENT(1), BLSEG2StartEndNODES(0), False) Then
                bool_N1_MyWall_Match_N1_OtherWall = True
            End If

            If Mod_Math.NodesMatchPlan(BLStartEndNODES_MYSEGMENT(0), BLSEG2StartEndNODES(1), False) Then
                bool_N1_MyWall_Match_N2_OtherWall = True
            End If

            If Mod_Math.NodesMatchPlan(BLSEG2StartEndNODES(1), BLStartEndNODES_MYSEGMENT(1), False) Then
                bool_N1_MyWall_Match_N1_OtherWall = True
                bool_N1_MyWall_Match_N2_OtherWall = True
            End If

            MatchedWaleNode = 0
            If bool_N1_MyWall_Match_N2_OtherWall Then
                MatchedWaleNode = 1
            End If

            ''''REDEFINE THE ANGLES AS POINTING AWAY FROM THE NODE THAT IS COMMON. ;BUT FOR THE OTHER WALER/BL SEQUENTIALLY AFTER, THIS WORKS WHETHER IT IT THE FIRST OR THE SECOND
            Dim Dangle_BL1 As Double = Me.GetHorizontalAngleRAD(NN, NV, WP, bool_N1_MyWall_Match_N1_OtherWall)
            Dim Dangle_BL2 As Double = W2.GetHorizontalAngleRAD(NN, NV, WP, bool_N1_MyWall_Match_N2_OtherWall)

            If Math.Round(Math.Abs(Math.Sin(Math.Round(Dangle_BL2 - Dangle_BL1, 1))), 1) = 1 Then


                '//THE MID POINT BETWEEN THE DIRECTION OF THE TWO WALL SEGMENTS WILL GIVE THE DIRECTION THAT A VECTOR MUST POINT IN ORDER TO BE
                '//INSIDE THE DRIVER ZONE FROM EITHER ONE OF THE WALL SEGMENTS.
                Dim DX As Double = Math.Cos(Dangle_BL2) + Math.Cos(Dangle_BL1)
                Dim DY As Double = Math.Sin(Dangle_BL2) + Math.Sin(Dangle_BL1)

                Dim myAngle As Double = Mod_Math.FindAnglefromX(DX, DY, 0.0#, 0.0#)

                Dim DisplacementLengthYouNeedToMove As Double = -0.25 '//INITIALLY , lET MySEGMENT be MySEGMENT and the other (joining segment) will be W2

                Dim TEST_X As Double = NODE_ACOM.X + DisplacementLengthYouNeedToMove * Math.Cos(myAngle)
                Dim TEST_Y As Double = NODE_ACOM.Y + DisplacementLengthYouNeedToMove * Math.Sin(myAngle)

                '//NOW IF THE NEW COORDINATES (TEST_X, TEST_Y) LIE INSIDE THE PERIMETER ASSOCIATED WITH THE WALER SEGMENT

                I_FormCorner = P3.Perimeters3D(WP(Me.WP_Index).PER_Index).PointIsWithinPerimeter(NN, NV, TEST_X, TEST_Y)

                '//This will return true if it is a Reentrant Corner and false if it is not.
            Else
                '//not a reetrant corner does not matter if the walers are parallel or have different angles, with the code below it will always determine ofn either is a reentrant corner
                I_FormCorner = False
            End If

            Return I_FormCorner

        End Function


    End Class

End Module
