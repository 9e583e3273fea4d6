Option Strict Off
Option Explicit On
Imports MitaRen
Module MOD_Project3D_Utilities


    ''' <summary>
    ''' Shared helpers grouped by the kind of object they handle; they hold no instance state.
    ''' </summary>
    Public Class Project3D_Utilities

        ''' <summary>
        ''' Copies the struts of one support level to other levels by matching wales in plan.
        ''' </summary>
        Public Class SupportLevel
            Public Shared Function ListOfWalesAtElevation(ByRef WL As List(Of WaleSegment), ByRef MyEL As Double) As List(Of Integer)
                'RETURNS A LIST OF INDEXES OF WALLSEGMENTS AT THE SPECIFIED ELEVATION
                ListOfWalesAtElevation = New List(Of Integer)
                For i = 0 To WL.Count - 1
                    ' Elevations match when equal after rounding to 3 decimals, so 2.0004 and
                    ' 1.9996 both count as 2.000. Results come out in ascending index order.
                    If Math.Round(WL(i).Z, 3) = Math.Round(MyEL, 3) Then
                        ListOfWalesAtElevation.Add(i)
                    End If
                Next i
            End Function
            ''' <summary>
            ''' Returns the S indexes of struts with at least one end on a wale listed in WL.
            ''' </summary>
            Public Shared Function ListOfStrutsAttachedToWaleList(ByRef WL As List(Of Integer), ByRef S As List(Of Strut3DD)) As List(Of Integer)
                ListOfStrutsAttachedToWaleList = New List(Of Integer)
                For i = 0 To S.Count - 1
                    If S(i).UseWaleN1 = True Then
                        If WL.Contains(S(i).WL1_Index) Then
                            ListOfStrutsAttachedToWaleList.Add(i)
                        End If
                    End If
                    If S(i).UseWaleN2 = True Then
                        If WL.Contains(S(i).WL2_Index) Then
                            ListOfStrutsAttachedToWaleList.Add(i)
                        End If
                    End If
                Next i
                ' A strut with both ends on listed wales has been added twice at this point; this
                ' call is there for that case.
                MOD_Math.ListRemoveDuplicates(ListOfStrutsAttachedToWaleList)
            End Function
            ''' <summary>
            ''' Rebuilds the struts of level TargetEL as copies of those at MyEL, deleting the
            ''' existing struts on the target level first. Source and target must differ, or that
            ''' delete would take the source struts too.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevel(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As Double, ByRef P3 As Project3D_Deep)
                Dim STR_IndexesAtWaleLevel = New List(Of Integer)
                Dim WAL_IndexesAtWaleLevel As List(Of Integer) = New List(Of Integer)
                'GET ALL STRUTS ATTACHED TO LEVEL AND REPLICATE TO TARGET LEVEL
                WAL_IndexesAtWaleLevel = ListOfWalesAtElevation(W3, MyEL)
                STR_IndexesAtWaleLevel = ListOfStrutsAttachedToWaleList(WAL_IndexesAtWaleLevel, S3)
                Dim BaseDESC As String = "S"
                'LOCATE STRUTS ON TARGET ELEVATION AND ERASE FROM WALE LIST
                Dim WAL_IndexesAtTargetELEV = New List(Of Integer)
                Dim STRList_ATT_TargetELEV = New List(Of Integer)
                WAL_IndexesAtTargetELEV = ListOfWalesAtElevation(W3, TargetEL)
                STRList_ATT_TargetELEV = ListOfStrutsAttachedToWaleList(WAL_IndexesAtTargetELEV, S3)
                ' Struts already on the target level are removed before copying, so repeated
                ' replication does not stack copies.
                EraseAllStrutsOnList(S3, STRList_ATT_TargetELEV)
                'GENERATE ALL STRUTS ON TARGET ELEVATION
                STR_IndexesAtWaleLevel.Clear()
                ' Removing struts shifts the later indexes in S3. The source list gathered above
                ' is therefore stale and is rebuilt here.
                STR_IndexesAtWaleLevel = ListOfStrutsAttachedToWaleList(WAL_IndexesAtWaleLevel, S3)
                If WAL_IndexesAtTargetELEV.Count > 0 Then
                    ' New strut names use the first letter of the first wale name on the target
                    ' level, or S when there is no wale there. An empty wale name makes Substring
                    ' throw.
                    BaseDESC = W3(WAL_IndexesAtTargetELEV(0)).Name.Substring(0, 1)
                End If
                ReplicateStrutsOnTargetElevation(W3, STR_IndexesAtWaleLevel, S3, TargetEL, BaseDESC, P3)
            End Sub
            ''' <summary>
            ''' Skips any target equal to MyEL at 3 decimals, since replicating a level onto itself
            ''' would delete its own struts first. An empty array does nothing.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevelToAlllevels(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL() As Double, ByRef P3 As Project3D_Deep)
                If TargetEL.GetUpperBound(0) < 0 Then Exit Sub
                For i = 0 To TargetEL.GetUpperBound(0)
                    If Math.Round(MyEL, 3) = Math.Round(TargetEL(i), 3) Then
                        'IGNORE THE CURRENT LEVEL
                    Else
                        'MAKE A REPLICATION AT THE CURRENT ELEVATION, IF VALUES ARE DISTINCT
                        ReplicateWalerSupportLevel(W3, S3, MyEL, TargetEL(i), P3)
                    End If
                Next i
            End Sub
            ''' <summary>
            ''' Same as the array overload, for a list of target elevations.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevelToAlllevels(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As List(Of Double), ByRef P3 As Project3D_Deep)
                If TargetEL.Count = 0 Then Exit Sub
                For i = 0 To TargetEL.Count - 1
                    If Math.Round(MyEL, 3) = Math.Round(TargetEL(i), 3) Then
                        'IGNORE THE CURRENT LEVEL
                    Else
                        'MAKE A REPLICATION AT THE CURRENT ELEVATION, IF VALUES ARE DISTINCT
                        ReplicateWalerSupportLevel(W3, S3, MyEL, TargetEL(i), P3)
                    End If
                Next i
            End Sub
            ''' <summary>
            ''' Indexes are sorted and removed from the highest down, so each RemoveAt leaves the
            ''' positions still to be removed unchanged. For 2 and 5, 5 goes first. L is sorted in
            ''' place.
            ''' </summary>
            Public Shared Sub EraseAllStrutsOnList(ByRef S As List(Of Strut3DD), ByRef L As List(Of Integer))
                L.Sort()
                If L.Count > 0 Then
                    For i = L.Count - 1 To 0 Step -1
                        S.RemoveAt(L(i))
                    Next i
                End If
            End Sub
            ''' <summary>
            ''' Returns the first wale at TargetEL whose plan nodes match W, or -1. W.Z is compared
            ''' unrounded, so when W.Z equals TargetEL exactly no match is returned at all.
            ''' </summary>
            Public Shared Function MatchingWaleSegmentAtElevation(ByRef W As WaleSegment, ByRef W3 As List(Of WaleSegment), ByRef TargetEL As Double) As Integer
                MatchingWaleSegmentAtElevation = -1
                If W3.Count = 0 Then Exit Function
                For i = 0 To W3.Count - 1
                    If Math.Round(W3(i).Z, 3) = Math.Round(TargetEL, 3) Then
                        'FOUND AN ELEVATION MATCH
                        '----- CRITERIA FOR SELECTION  --------
                        'ACCEPT A MATCHING REGARDLESS OF THE ACTIVE UNDER STAGE 1
                        '---------------------------------------
                        If W.WalesMatchPlanNodes(W3(i)) = True And (W.Z <> TargetEL) Then
                            'WALE ON THE TARGET ELEVATION CORRESPONDS TO WALE TO BE REPLICATED
                            MatchingWaleSegmentAtElevation = i
                            Exit Function
                        End If
                    End If
                Next i
            End Function
            ''' <summary>
            ''' Copies each listed strut that has both ends on wales to the matching wales at
            ''' TargetEL. A strut is skipped when either end has no matching wale there.
            ''' </summary>
            Public Shared Sub ReplicateStrutsOnTargetElevation(ByRef W3 As List(Of WaleSegment), ByRef LSP As List(Of Integer), ByRef S3 As List(Of Strut3DD), ByRef TargetEL As Double, ByRef baseDES As String, ByRef P3 As Project3D_Deep)
                '---------------------------------------------------
                'THIS SUB REPLICATES STRUTS AT A NEW VALUE OF Y3
                '---------------------------------------------------
                If LSP.Count = 0 Then Exit Sub
                For i = 0 To LSP.Count - 1
                    'IF BOTH WALE1 AND WALE2 INDEXES ARE ATTACHED TO A WALE
                    'THEN THE STRUT CAN BE REPLICATED
                    '----------------------------------------- STRUT NEEDS TO BE CONSIDERED FOR REPLICATION
                    If S3(LSP(i)).UseWaleN1 = True And S3(LSP(i)).UseWaleN2 = True Then
                        ' LSP holds S3 indexes from before the additions. New struts are appended
                        ' at the end, so those indexes stay valid.
                        Dim iN1 As Integer = MatchingWaleSegmentAtElevation(W3(S3(LSP(i)).WL1_Index), W3, TargetEL)
                        Dim iN2 As Integer = MatchingWaleSegmentAtElevation(W3(S3(LSP(i)).WL2_Index), W3, TargetEL)
                        If iN1 >= 0 And iN2 >= 0 Then
                            'A NEW STRUT CAN BE CREATED
                            Dim tempS As Strut3DD = New Strut3DD(True, P3)
                            'COPY THE CURRENT SEGMENT
                            '-------------------------------------------------------------------------
                            S3(LSP(i)).CopyTo(tempS, False)
                            '-------------------------------------------------------------------------
                            tempS.WL1_Index = iN1
                            tempS.WL2_Index = iN2
                            tempS.WL1_TAG = W3(iN1).Tag
                            tempS.WL2_TAG = W3(iN2).Tag
                            ' Names follow the position in LSP, not the count of copies. With
                            ' baseDES "W", the third listed strut becomes W3 even if an earlier
                            ' one was skipped.
                            tempS.Name = baseDES & CStr(i + 1)
                            ' Stage activation comes from the target wale of the first end, not
                            ' from the source strut.
                            Mod_Math.Array_Copy(W3(iN1).IsActive, tempS.IsActive, -1)
                            '-----------------------------------
                            S3.Add(tempS)
                        End If
                    End If
                Next i
            End Sub
            ''' <summary>
            ''' Asks for a new elevation and copies the wales and struts of the current level there;
            ''' without a current level, the lowest level is the source. An empty answer cancels,
            ''' and so does text that is not a number.
            ''' </summary>
            Public Shared Sub AddSupportLevel(ByRef P3 As Project3D_Deep)
                If P3.D3_Levels Is Nothing Then Exit Sub
                Dim F As FRM_GenericInput = New FRM_GenericInput("Specify elevation", "Enter new support elevation", Nothing)
                F.ShowDialog()
                If Not IsNumeric(F.getValue) Then Exit Sub
                Dim myLev As Double = CDbl(F.getValue)
                Dim cEL As Double
                If P3.D3_CurrentLevel >= 0 Then
                    cEL = P3.D3_Levels(P3.D3_CurrentLevel)
                Else
                    cEL = Project3D_Deep.Return_3D_LowestLevel(P3.StageNumber, P3.WaleSegments, P3.D3_CurrentLevel, P3)
                End If

                AddSupportLevel(P3.WaleSegments, P3.Struts3D, cEL, myLev, P3)

            End Sub
            ''' <summary>
            ''' Copies every wale at MyEL to TargetEL, then replicates the struts of MyEL onto the
            ''' copies.
            ''' </summary>
            Public Shared Sub AddSupportLevel(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As Double, ByRef P3 As Project3D_Deep)
                Dim STR_IndexesAtWaleLevel = New List(Of Integer)
                Dim WAL_IndexesAtWaleLevel As List(Of Integer) = New List(Of Integer)
                'GET ALL STRUTS ATTACHED TO LEVEL AND REPLICATE TO TARGET LEVEL
                WAL_IndexesAtWaleLevel = ListOfWalesAtElevation(W3, MyEL)
                ' Gathered before any wale is added, so these indexes refer to the source level
                ' only.
                STR_IndexesAtWaleLevel = ListOfStrutsAttachedToWaleList(WAL_IndexesAtWaleLevel, S3)

                ' A source level without wales adds nothing.
                If WAL_IndexesAtWaleLevel.Count = 0 Then Exit Sub
                'CREATE A NEW LEVEL FOR EACH WALE SEGMENT AT ELEVATION
                Dim IDXstart As Integer = WAL_IndexesAtWaleLevel.Count
                Dim IdxMax As Integer = W3.Count - 1
                For i = 0 To WAL_IndexesAtWaleLevel.Count - 1
                    Dim tempW As WaleSegment = New WaleSegment(True, P3)
                    W3(WAL_IndexesAtWaleLevel(i)).CopyTo(tempW, False, P3)
                    tempW.Z = TargetEL
                    ' Gives names such as "WL5.5_0". CStr uses the current culture, so the decimal
                    ' separator can differ.
                    tempW.Name = "WL" & CStr(TargetEL) & "_" & CStr(i)
                    ' Intercepting waler indexes of the copies are shifted by the number of wales
                    ' copied. For example, 4 source wales and StartWalerIndex 2 give 6. Negative
                    ' values are kept as copied.
                    If W3(WAL_IndexesAtWaleLevel(i)).StartWalerIndex >= 0 Then
                        'UPDATE THE NUMBERING OF INTERCEPTING WALERS
                        tempW.StartWalerIndex = W3(WAL_IndexesAtWaleLevel(i)).StartWalerIndex + IDXstart
                    End If
                    If W3(WAL_IndexesAtWaleLevel(i)).EndWalerIndex >= 0 Then
                        'UPDATE THE NUMBERING OF INTERCEPTING WALERS
                        tempW.EndWalerIndex = W3(WAL_IndexesAtWaleLevel(i)).EndWalerIndex + IDXstart
                    End If
                    W3.Add(tempW)
                Next i
                ' IdxMax was taken before the additions, so only the new wales get their connected
                ' tags reset.
                For i = IdxMax + 1 To W3.Count - 1
                    P3.SetWaleSegmentConnectedTagsFromIndexes(W3(i))
                Next i
                'GENERATE ALL STRUTS ON TARGET ELEVATION
                Dim BaseDESC As String = "S"
                Dim WLS = New List(Of Integer)
                WLS = ListOfWalesAtElevation(W3, TargetEL)
                If WLS.Count > 0 Then
                    ' Wales already on the target level come first in this list. When there are
                    ' none, the new "WL" names give the letter W.
                    BaseDESC = W3(WLS(0)).Name.Substring(0, 1)
                End If
                ReplicateStrutsOnTargetElevation(W3, STR_IndexesAtWaleLevel, S3, TargetEL, BaseDESC, P3)
            End Sub

        End Class
        Public Class BracingLineUtilities

            ''' <summary>
            ''' Moves every anchor tied to MyB (tags compared ignoring case) to the line elevation
            ''' at its X. The end is moved only when UseNode2 is set.
            ''' </summary>
            Public Shared Sub BraceLineAdjustSupportElevationOnLine(ByRef MyB As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD))
                'THIS SUBROUTINE ADJUSTS THE LEVEL OF ALL SUPPORTS THAT ARE 
                'ATTACHED TO THE BRACING LINE AT THE LEVEL 
                'CHANGING THE LEVEL OF THE BRACING LINE
                'TYPICALLY OCCURS WHEN THE WALER SUPPORT LEVELS CHANGE ON THE BRACE LINE
                Dim BRACETAG As String = MyB.Tag
                For i = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart = True Then
                        If A3(i).ConnectBracingLineTagStart.ToUpper = BRACETAG.ToUpper Then
                            A3(i).X_START.Z = MyB.GetElevationAtL(A3(i).X_START.X, False, False)
                        End If
                    End If
                    If A3(i).UseNode2 Then
                        If A3(i).ConnectToBracingLineEND = True Then
                            If A3(i).ConnectBracingLineTagEND.ToUpper = BRACETAG.ToUpper Then
                                A3(i).X_END.Z = MyB.GetElevationAtL(A3(i).X_END.X, False, False)
                            End If
                        End If
                    End If
                Next i
            End Sub
            ''' <summary>
            ''' Finds the nearest braced position after x2 on the line at stage MyN, from active
            ''' wales and anchors. When nothing is found it returns False with XvalNext = x2 - 1,
            ''' unless IncludeMaxPoint makes it return Xmax and True.
            ''' </summary>
            Public Shared Function BraceLineFindNextBracedPositionOnLine(ByRef MyN1 As Integer, ByRef BraceLineTag As String, ByRef Xmax As Double, ByRef x2 As Double, ByRef WS As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef XvalNext As Double, Optional IncludeMaxPoint As Boolean = False) As Boolean
                Dim Enf As Double = Xmax
                Dim EnfIsFound As Boolean = False
                Dim nST_MyIdx As Integer
                For i = 0 To WS.Count - 1
                    If WS(i).ConnectedBracingLineTag IsNot Nothing Then
                        If WS(i).ConnectToBracingLine = True And WS(i).ConnectedBracingLineTag.ToUpper = BraceLineTag.ToUpper Then
                            ' The stage is clamped to the last entry of IsActive, so an item with
                            ' fewer stages uses its final one.
                            nST_MyIdx = Math.Min(MyN1, WS(i).IsActive.GetUpperBound(0))
                            'ONLY CONSIDER ACTIVE WALE SEGMENTS
                            If WS(i).IsActive(nST_MyIdx) = True Then
                                If WS(i).X_END.X > x2 Then
                                    'WALER TERMINATES AFTER INITIAL POINT
                                    'SET PROSPECTIVE X POS
                                    EnfIsFound = True
                                    'IDENTIFY THE CLOSEST EXTREMITY
                                    Enf = Math.Min(Enf, WS(i).X_END.X)
                                    ' A wale ending after x2 contributes its start, or x2 itself
                                    ' when it already covers x2. With x2 = 3, a wale from 5 to 9
                                    ' gives 5 and a wale from 1 to 9 gives 3. Nothing can be
                                    ' nearer than x2, so in that case the anchor scan is skipped.
                                    Enf = Math.Min(Enf, Math.Max(WS(i).X_START.X, x2))
                                    'CHECK TO SEE IF MINIMUM RESPECTIVE POINT IS FOUND
                                    If Enf = x2 Then GoTo SetNextResult
                                End If
                            End If
                        End If
                    End If
                Next i

                For i = 0 To A3.Count - 1
                    If A3(i).ConnectBracingLineTagStart IsNot Nothing Then
                        If A3(i).ConnectToBracingLineStart = True And A3(i).ConnectBracingLineTagStart.ToUpper = BraceLineTag.ToUpper Then
                            'IF ANCHOR POINTS TO BRACING LINE THEN UPDATE END CORD
                            nST_MyIdx = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                            If A3(i).IsActive(nST_MyIdx) = True Then
                                ' Anchors count only when strictly after x2, whereas wales also
                                ' count when they cover x2.
                                If A3(i).X_START.X > x2 Then
                                    'CHECK IF UPDATED COORDINATE HAS BEEN FOUND
                                    EnfIsFound = True
                                    Enf = Math.Min(Enf, A3(i).X_START.X)
                                End If
                            End If
                        End If
                    End If
                    If A3(i).UseNode2 Then
                        If A3(i).ConnectBracingLineTagEND IsNot Nothing Then
                            If A3(i).ConnectToBracingLineEND = True And A3(i).ConnectBracingLineTagEND.ToUpper = BraceLineTag.ToUpper Then
                                'IF ANCHOR POINTS TO BRACING LINE THEN UPDATE END CORD
                                nST_MyIdx = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                                If A3(i).IsActive(nST_MyIdx) = True Then
                                    If A3(i).X_END.X > x2 Then
                                        'CHECK IF UPDATED COORDINATE HAS BEEN FOUND
                                        EnfIsFound = True
                                        Enf = Math.Min(Enf, A3(i).X_END.X)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next i

SetNextResult:
                If EnfIsFound = True Then
                    XvalNext = Enf
                Else
                    'NO RANGE FOUND WE'LL JUST PROJECT THAT ERROR ALWAYS LANDS
                    '<0 SO WE CAN ALWAYS TREAT PIECE AS FULLY STABILIZED
                    XvalNext = x2 - 1
                    If IncludeMaxPoint Then
                        XvalNext = Xmax
                        EnfIsFound = True
                    End If
                End If

                Return EnfIsFound
            End Function
            ''' <summary>
            ''' Mirror of the forward search, looking for the nearest braced position before x1.
            ''' When none is found it returns x1 + 1 and False, unless IncludeStartPT makes it
            ''' return Xo and True.
            ''' </summary>
            Public Shared Function BraceLineFindPreviousBracedPositionOnLine(ByRef MyN1 As Integer, ByRef BraceLineTag As String, ByRef x1 As Double, ByRef WS As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef XvalNext As Double, ByRef Xo As Double, Optional IncludeStartPT As Boolean = False) As Boolean
                ' Enf starts at 0, so the result is never below 0, even when an item lies at
                ' negative X.
                Dim Enf As Double = 0
                Dim EnfIsFound As Boolean = False
                Dim nST_MyIdx As Integer
                For i = 0 To WS.Count - 1
                    If WS(i).ConnectedBracingLineTag IsNot Nothing Then
                        If WS(i).ConnectToBracingLine = True And WS(i).ConnectedBracingLineTag.ToUpper = BraceLineTag.ToUpper Then
                            nST_MyIdx = Math.Min(MyN1, WS(i).IsActive.GetUpperBound(0))
                            'ONLY CONSIDER ACTIVE WALE SEGMENTS
                            If WS(i).IsActive(nST_MyIdx) = True Then
                                If WS(i).X_START.X < x1 Then
                                    'WALER TERMINATES AFTER INITIAL POINT
                                    'SET PROSPECTIVE X POS
                                    EnfIsFound = True
                                    'IDENTIFY THE CLOSEST EXTREMITY
                                    Enf = Math.Max(Enf, WS(i).X_START.X)
                                    ' A wale starting before x1 contributes its end, or x1 when it
                                    ' covers x1, which ends the search.
                                    Enf = Math.Max(Enf, Math.Min(WS(i).X_END.X, x1))
                                    'CHECK TO SEE IF MINIMUM RESPECTIVE POINT IS FOUND
                                    If Enf = x1 Then GoTo SetPreviousResult
                                End If
                            End If
                        End If
                    End If
                Next i

                For i = 0 To A3.Count - 1
                    If A3(i).ConnectBracingLineTagStart IsNot Nothing Then
                        If A3(i).ConnectToBracingLineStart = True And A3(i).ConnectBracingLineTagStart.ToUpper = BraceLineTag.ToUpper Then
                            'IF ANCHOR POINTS TO BRACING LINE THEN UPDATE END CORD
                            nST_MyIdx = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                            If A3(i).IsActive(nST_MyIdx) = True Then
                                If A3(i).X_START.X < x1 Then
                                    'CHECK IF UPDATED COORDINATE HAS BEEN FOUND
                                    EnfIsFound = True
                                    Enf = Math.Max(Enf, A3(i).X_START.X)
                                End If
                            End If
                        End If
                    End If
                    If A3(i).UseNode2 AndAlso A3(i).ConnectBracingLineTagEND IsNot Nothing Then
                        If A3(i).ConnectToBracingLineEND = True And A3(i).ConnectBracingLineTagEND.ToUpper = BraceLineTag.ToUpper Then
                            'IF ANCHOR POINTS TO BRACING LINE THEN UPDATE END CORD
                            nST_MyIdx = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                            If A3(i).IsActive(nST_MyIdx) = True Then
                                If A3(i).X_END.X < x1 Then
                                    'CHECK IF UPDATED COORDINATE HAS BEEN FOUND
                                    EnfIsFound = True
                                    Enf = Math.Max(Enf, A3(i).X_END.X)
                                End If
                            End If
                        End If
                    End If
                Next i

SetPreviousResult:
                If EnfIsFound Then
                    XvalNext = Enf
                Else
                    'NO RANGE FOUND WE'LL JUST PROJECT THAT ERROR ALWAYS LANDS
                    '>L SO WE CAN ALWAYS TREAT PIECE AS FULLY STABILIZED
                    XvalNext = x1 + 1
                    If IncludeStartPT Then
                        EnfIsFound = True
                        XvalNext = Xo
                    End If
                End If
                Return EnfIsFound
            End Function
            ''' <summary>
            ''' Returns the perimeter index of the first bracing line with this tag (case ignored)
            ''' and sets WallSegIndx and BLineIndx. On no match it returns -1 and leaves both
            ''' outputs unchanged, so callers must set them first.
            ''' </summary>
            Public Shared Function GetWallPerimeterAndSegByTag(ByRef BraceLineTag As String, ByRef WallSegIndx As Integer, ByRef WP As List(Of WallPerimeter), ByRef BLineIndx As Integer) As Integer
                GetWallPerimeterAndSegByTag = -1
                If WP.Count = 0 Then Exit Function
                For i = 0 To WP.Count - 1
                    For j = 0 To WP(i).SEGS.Count - 1
                        For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                            If BraceLineTag.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                GetWallPerimeterAndSegByTag = i
                                WallSegIndx = j
                                BLineIndx = k
                                Exit Function
                            End If
                        Next k
                    Next j
                Next i
            End Function

        End Class

        Public Class WaleSegmentToBracingLine

            ''' <summary>
            ''' The wale covers the whole line, with X running from 0 to the last point's X minus
            ''' the first. Points at 12 and 30 give 0 to 18. Without points the wale has zero length
            ''' at 0.
            ''' </summary>
            Public Shared Sub AddWaleSegmentToListOnBracingLine(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0)
                'MAKE A NEW WALE SEGMENT CONNECTED TO BRACELINE BL3
                'AT POSITIONS X2>=X>=X1 (RELATIVE TO CS AT BRACELINE X=0)
                'WSEG HAS BEEN FOUND TO HAVE INTERSECTION WITH IT'S VERTICES WITH BL3
                'NUMBER OF STAGES IN MODEL = nst (ALL STAGES SHOULD BE ACTIVE
                'CSTAGE IS THE ACTIVE STATGE NUMBER (SO ALL WALE STAGES>=CSTAGE ARE ACTIVATED)
                'CREATE A WALE THAT MATCHES POINT LOCATION IN X SPACE
                'AND FILL IN IS ACTIVE VALUES FROM 0 TO NST
                Dim X1 As Double = 0
                Dim X2 As Double = 0


                If BL3.PT IsNot Nothing Then
                    Dim Ncount As Integer = BL3.PT.Count - 1
                    X1 = 0
                    X2 = BL3.PT(Ncount).X - BL3.PT(0).X
                End If
                AddWaleSegmentToListOnBracingLine(P3, WL, BL3, WSEG, WP_Index, WallSegIndx, X1, X2, nST, MyN, WaleSecIndex)

            End Sub
            ''' <summary>
            ''' Appends the new wale named WL- plus its position in the list; the eleventh wale is
            ''' WL-11.
            ''' </summary>
            Public Shared Sub AddWaleSegmentToListOnBracingLine(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef x1 As Double, ByRef x2 As Double, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0)
                'MAKE A NEW WALE SEGMENT CONNECTED TO BRACELINE BL3
                'AT POSITIONS X2>=X>=X1 (RELATIVE TO CS AT BRACELINE X=0)
                'WSEG HAS BEEN FOUND TO HAVE INTERSECTION WITH IT'S VERTICES WITH BL3
                'NUMBER OF STAGES IN MODEL = nst (ALL STAGES SHOULD BE ACTIVE
                'CSTAGE IS THE ACTIVE STATE NUMBER (SO ALL WALE STAGES>=CSTAGE ARE ACTIVATED)
                'CREATE A WALE THAT MATCHES POINT LOCATION IN X SPACE
                'AND FILL IN IS ACTIVE VALUES FROM 0 TO NST
                Dim tempW As WaleSegment = New WaleSegment(False, P3)
                tempW = CreateWaleSegmentToBracingLine(P3, BL3, WSEG, x1, x2, WP_Index, WallSegIndx, nST, MyN, WaleSecIndex, True)
                tempW.Name = "WL-" & CStr(WL.Count + 1)
                WL.Add(tempW)

            End Sub
            ''' <summary>
            ''' Creates a wale tied to BL3 between x1 and x2, measured along the line from its
            ''' start. The wall segment nodes give its plan ends.
            ''' </summary>
            Public Shared Function CreateWaleSegmentToBracingLine(ByRef P3 As Project3D_Deep, ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef x1 As Double, ByRef x2 As Double, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0, Optional SetWaleTag As Boolean = True) As WaleSegment
                'MAKE A NEW WALE SEGMENT CONNECTED TO BRACELINE BL3
                'AT POSITIONS X2>=X>=X1 (RELATIVE TO CS AT BRACELINE X=0)
                'WSEG HAS BEEN FOUND TO HAVE INTERSECTION WITH IT'S VERTICES WITH BL3
                'NUMBER OF STAGES IN MODEL = nst (ALL STAGES SHOULD BE ACTIVE
                'CSTAGE IS THE ACTIVE STATE NUMBER (SO ALL WALE STAGES>=CSTAGE ARE ACTIVATED)
                'CREATE A WALE THAT MATCHES POINT LOCATION IN X SPACE
                'AND FILL IN IS ACTIVE VALUES FROM 0 TO NST
                Dim tempW As WaleSegment = New WaleSegment(SetWaleTag, P3)

                tempW.ConnectToBracingLine = True
                tempW.ConnectedBracingLineTag = BL3.Tag
                tempW.StartPT.N1 = WSEG.N1
                tempW.StartPT.NodeTAG = P3.ReturnPointInfoTag(tempW.StartPT)
                tempW.EndPT.N1 = WSEG.N2
                tempW.EndPT.NodeTAG = P3.ReturnPointInfoTag(tempW.EndPT)
                tempW.X_START.X = x1
                tempW.X_END.X = x2
                ' Elevation is taken at mid span. A result of exactly -1 from the first call
                ' triggers a second call with the first flag False.
                tempW.Z = BL3.GetElevationAtL(0.5 * (x1 + x2), True, False)
                If tempW.Z = -1 Then tempW.Z = BL3.GetElevationAtL(0.5 * (x1 + x2), False, False)

                tempW.WP_Index = WP_Index
                tempW.WS_Index = WallSegIndx
                ' Both ends get -2; -3 is the value used for re-entrant corners in this file.
                tempW.StartWalerIndex = -2
                tempW.EndWalerIndex = -2
                tempW.UserActive = True
                tempW.WL_Index = WaleSecIndex
                ' IsActive has entries 0 to nST. Stages from MyN on are active and earlier ones
                ' stay False; a MyN above nST leaves the wale inactive throughout.
                ReDim tempW.IsActive(nST)
                For i = MyN To nST
                    tempW.IsActive(i) = True
                Next i
                CreateWaleSegmentToBracingLine = tempW
            End Function
            Public Shared Sub AddWaleSegmentsWithStrutsToTwoBracingLines(ByRef WL As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

                Dim WP1Idx As Integer, WSEG1IDX As Integer
                Dim BL3_1 As BracingLine3D = P3.GetBracingLineByTag(WaleStrutAddConfiguration.WALETAG1, WP1Idx, WSEG1IDX)
                Dim WP2Idx As Integer, WSEG2IDX As Integer
                Dim BL3_2 As BracingLine3D = P3.GetBracingLineByTag(WaleStrutAddConfiguration.WALETAG2, WP2Idx, WSEG2IDX)

                Dim xStart1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 - WaleStrutAddConfiguration.L / 2, 3)
                Dim xEnd1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 + WaleStrutAddConfiguration.L / 2, 3)
                Dim xStart2 As Double = Math.Round(WaleStrutAddConfiguration.LX2 - WaleStrutAddConfiguration.L / 2, 3)
                Dim xEnd2 As Double = Math.Round(WaleStrutAddConfiguration.LX2 + WaleStrutAddConfiguration.L / 2, 3)
                Dim Lrel As List(Of Double) = New List(Of Double)
                Lrel = SetWaleConfigStrutPositions()

                ' The second line gets the positions in reverse order, so strut k joins position k
                ' on wale 1 to the mirrored position on wale 2. For 2.5 and 3.5 on L 6, 2.5 meets
                ' 3.5 and 3.5 meets 2.5.
                Dim myLrel As New List(Of Double)
                For i = Lrel.Count - 1 To 0 Step -1
                    myLrel.Add(Lrel(i))
                Next i

                'GENERATE THE WALES AND STRUTS ON BOTH BRACING LINES
                AddWaleSegmentsWithStrutsToTwoBracingLines(P3, WL, S3, nST, MyN, WaleStrutAddConfiguration.StutSecIndx, WaleStrutAddConfiguration.WaleSecIndx, WaleStrutAddConfiguration.WaleSecIndx, xStart1, xEnd1, BL3_1, P3.WallPerimeters(WP1Idx).SEGS(WSEG1IDX), WP1Idx, WSEG1IDX, Lrel, xStart2, xEnd2, BL3_2, P3.WallPerimeters(WP2Idx).SEGS(WSEG2IDX), WP2Idx, WSEG2IDX, myLrel)

            End Sub
            ''' <summary>
            ''' Adds one wale on each bracing line, then one strut per pair of positions. Positions
            ''' are measured from each wale's start.
            ''' </summary>
            Public Shared Sub AddWaleSegmentsWithStrutsToTwoBracingLines(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef nST As Integer, ByRef MyN As Integer, ByRef STR_Indx1 As Integer, ByRef WALESEC_INDX1 As Integer, ByRef WALESEC_INDX2 As Integer, ByRef xw1_1 As Double, ByRef xw1_2 As Double, ByRef BL3_1 As BracingLine3D, ByRef WSEG1 As WallSegment, ByRef WP_Index1 As Integer, ByRef WallSegIndx1 As Integer, ByRef LX1 As List(Of Double), ByRef xw2_1 As Double, ByRef xw2_2 As Double, ByRef BL3_2 As BracingLine3D, ByRef WSEG2 As WallSegment, ByRef WP_Index2 As Integer, ByRef WallSegIndx2 As Integer, ByRef LX2 As List(Of Double))
                'CREATE THE FIRST WALER ON BRACING LINE
                AddWaleSegmentToListOnBracingLine(P3, WL, BL3_1, WSEG1, WP_Index1, WallSegIndx1, xw1_1, xw1_2, nST, MyN, WALESEC_INDX1)
                ' Read right after each Add, so idx1 and idx2 are the two new wales.
                Dim idx1 As Integer = WL.Count - 1

                AddWaleSegmentToListOnBracingLine(P3, WL, BL3_2, WSEG2, WP_Index2, WallSegIndx2, xw2_1, xw2_2, nST, MyN, WALESEC_INDX2)
                Dim idx2 As Integer = WL.Count - 1
                Dim DL_1 As Double = xw1_2 - xw1_1
                Dim DL_2 As Double = xw2_2 - xw2_1
                'DEFINE STRUT CONNECTION PARAMETERS BASED ON CONFIGURATION
                If LX1.Count = 0 Or LX2.Count = 0 Then Exit Sub
                ' Both wales already exist even when a position list is empty; in that case no
                ' strut is made.
                For i = 0 To Math.Min(LX1.Count, LX2.Count) - 1

                    ' A pair is used only when both positions lie on their wales, from 0 to the
                    ' wale length inclusive. Otherwise the pair is skipped.
                    If LX1(i) >= 0 And LX1(i) <= DL_1 Then
                        If LX2(i) >= 0 And LX2(i) <= DL_2 Then

                            '--------------------------------DEFINE THE OFFSET LENGTHS

                            Dim tempW As Strut3DD = New Strut3DD(True, P3)
                            tempW.Name = "S" + CStr(S3.Count + 1)
                            tempW.UseWaleN1 = True
                            tempW.WL1_Index = idx1
                            tempW.N1 = WSEG1.N1
                            tempW.SP_Index = STR_Indx1
                            tempW.OFFset1 = LX1(i)
                            tempW.UseWaleN2 = True
                            tempW.WL2_Index = idx2
                            tempW.N2 = WSEG2.N1
                            tempW.OFFset2 = LX2(i)
                            ' Stage activation follows the first wale.
                            tempW.ResetActivationsFromWaler(WL(idx1))
                            tempW.WL1_TAG = WL(idx1).Tag
                            tempW.WL2_TAG = WL(idx2).Tag
                            S3.Add(tempW)
                        End If
                    End If

                Next i
            End Sub
            ''' <summary>
            ''' Returns offsets from the wale start, rounded to 3 decimals. Type 1 gives L/2; type 2
            ''' gives L/2 ± HOR_SPACE/2; type 3 gives L/2 - HOR_SPACE, L/2 and L/2 + HOR_SPACE. L 6
            ''' and HOR_SPACE 2 give 1, 3 and 5. Any other type yields an empty list and no struts.
            ''' </summary>
            Public Shared Function SetWaleConfigStrutPositions() As List(Of Double)
                SetWaleConfigStrutPositions = New List(Of Double)
                'GENERATE THE STRUT POSITIONS
                Select Case WaleStrutAddConfiguration.TYPE_CONFIG

                    Case 1
                        'SINGLE STRUT AT MID LENGTH (RELATIVE HORIZONAL DISTANCE)
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2, 3))

                    Case 2
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2 - WaleStrutAddConfiguration.HOR_SPACE / 2, 3))
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2 + WaleStrutAddConfiguration.HOR_SPACE / 2, 3))

                    Case 3
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2 - WaleStrutAddConfiguration.HOR_SPACE, 3))
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2, 3))
                        SetWaleConfigStrutPositions.Add(Math.Round(WaleStrutAddConfiguration.L / 2 + WaleStrutAddConfiguration.HOR_SPACE, 3))


                End Select
            End Function

        End Class
        Public Class BracingLinesForWallPerimeters

            Public Shared Sub ResetBracingLines(ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
                For i = 0 To WP.Count - 1
                    WP(i).ResetBracingLines(P3)
                Next i
            End Sub
        End Class
        Public Class GroundAnchor

            ''' <summary>
            ''' Places one anchor per wall item whose position lies within the X range of BL3, ends
            ''' included, and ties it to the item by tag so it can be relocated with the item later.
            ''' Fewer than two items adds nothing.
            ''' </summary>
            Public Shared Sub AddGroundAnchorRowOnWallItemsBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

                Dim ItemList As List(Of WallItemDx) = WSEG.GetItemList(P3)
                If ItemList.Count <= 1 Then
                    Exit Sub
                End If
                Dim x1 As Double = 0
                Dim x2 As Double = 0
                If BL3.PT IsNot Nothing Then
                    Dim Ncount As Integer = BL3.PT.Count - 1
                    x1 = BL3.PT(0).X
                    x2 = BL3.PT(Ncount).X
                End If
                Dim pos As Double
                For i = 0 To ItemList.Count - 1
                    pos = WSEG.GetWallItemDXRelativePosition(ItemList(i), True).x
                    If pos >= x1 And pos <= x2 Then
                        AddGroundAnchorOnBracingLine(A3, BL3, pos, nST, MyN, P3, ItemList(i).Tag)
                    End If
                Next i

            End Sub


            ''' <summary>
            ''' HorSpacing must be greater than zero. A negative nAnchorsToAdd fills the line
            ''' starting half a spacing past its start: start 0, end 10 and spacing 3 give 1.5, 4.5
            ''' and 7.5.
            ''' </summary>
            Public Shared Sub AddGroundAnchorRowOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, ByRef HorSpacing As Double, ByRef nAnchorsToAdd As Integer, ByRef xStart As Double, ByRef P3 As Project3D_Deep)
                Dim x1 As Double = 0
                Dim x2 As Double = 0
                If BL3.PT IsNot Nothing Then
                    Dim Ncount As Integer = BL3.PT.Count - 1
                    x1 = BL3.PT(0).X
                    x2 = BL3.PT(Ncount).X
                End If
                If nAnchorsToAdd < 0 Then
                    x1 += HorSpacing / 2
                    For x = x1 To x2 Step HorSpacing
                        AddGroundAnchorOnBracingLine(A3, BL3, Math.Round(x, 3), nST, MyN, P3)
                    Next x
                Else
                    Dim pos As Double
                    For i = 0 To nAnchorsToAdd - 1
                        pos = x1 + Math.Round(HorSpacing / 2, 3) + HorSpacing * i
                        AddGroundAnchorOnBracingLine(A3, BL3, Math.Round(pos, 3), nST, MyN, P3)
                    Next i
                End If
            End Sub
            ''' <summary>
            ''' Appends one bracing line anchor at x1 and names it A plus the new count. A non-empty
            ''' wall item tag also attaches it to that item.
            ''' </summary>
            Public Shared Sub AddGroundAnchorOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef x1 As Double, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, Optional AttachToWallItemTag As String = "")
                'ADD A SINGLE ANCHOR AT POINT x1 ON BRACING LINE BL3
                'RELATIVE TO MIDPOINT COORDINATE (=0 ON BL3)
                'NST IS THE NO. OF STAGES IN THE MODEL

                Dim TempA3 As Anchor3D = New Anchor3D(False, P3)
                TempA3 = CreateGroundAnchorBracingLine(BL3, x1, nST, MyN, P3)
                ' In this file, start type 3 goes with a bracing line tag and start type 1 with a
                ' wale.
                TempA3.ConnectedAtStartType = 3
                TempA3.ConnectedAtEndType = 0
                TempA3.ConnectBracingLineTagStart = BL3.Tag
                Dim useDesignSec As Boolean = False
                Dim myElev As Double = 0
                myElev = BL3.GetElevationAtL(x1, True, useDesignSec)
                If useDesignSec = True Then
                    TempA3.X_START.Z = myElev
                Else
                    'USE ZEXPOSED RELATIVE TO THE EXPOSED BASAL LEVEL AS OPPOSED ABSOLUTE COORD
                    myElev = myElev
                End If
                TempA3.Name = "A" & CStr(A3.Count + 1)

                'POSSIBLE SET ATTACHMENT TARGET ITEM ON WALL PERIMETER
                If AttachToWallItemTag <> "" Then
                    TempA3.AttachToWallItem = True
                    TempA3.AttachToWallItemTag = AttachToWallItemTag
                End If
                A3.Add(TempA3)
            End Sub
            ''' <summary>
            ''' Adds a tieback from the wale at WSEG_INDEX, active from stage Min(CurStage, nST) to
            ''' nST. WSEG must be that same wale, because its node is read from WSEG while its
            ''' elevation and tag come from P3.WaleSegments.
            ''' </summary>
            Public Shared Sub AddGroundAnchorToWaleSegmentOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep, ByRef BL3 As BracingLine3D, ByRef CurStage As Integer, ByRef nST As Integer, ByRef WSEG As WaleSegment, ByRef WSEG_INDEX As Integer, ByRef XfromWaleStart As Double, Optional DSindex As Integer = -1, Optional AnchorStep As Integer = 1)
                'THIS SUB ADDS A TIEBACK GROUNDANCHOR ATTACHED TO A SPECIFIED WALE SAGMENT AND TO THE SPECIFIED BRACING LINE
                'IF A BRACING LINE OR A DESIGN SECTION ARE PASSED THROUGH PARMETER
                'THEN PRESTRESSING IS PERFORMED IF A SUPPORT EXISTS ON THE DESIGN SECTION AT THE ELEVATION OF THE WALE
                Dim TempA3 As Anchor3D = New Anchor3D(True, P3)
                ReDim TempA3.IsActive(nST)
                Dim UsePrestress As Boolean = False
                Dim MyPrestress As Double = 0
                For i = Math.Min(CurStage, nST) To nST
                    TempA3.IsActive(i) = True
                Next i
                If DSindex >= 0 Then
                    With P3.DesignSections(DSindex)
                        'TARGET DESIGN SECTION HAS BEEN LOCATED, TRY AND LOCATE A SUPPORT USING THE STUCTURAL SUPPORT DEVICE AT THE SPECIFIED ELEVATION
                        For Each mySUP As Support In .Supports
                            If mySUP.Type = 0 Then
                                'ANCHOR HAS BEEN FOUND, CHECK ELEVATION
                                If Math.Round(mySUP.Z, 3) = Math.Round(P3.WaleSegments(WSEG_INDEX).Z, 3) Then
                                    ' The support must match the wale elevation at 3 decimals. The
                                    ' prestress of its first stage that is both active and
                                    ' prestressed is scaled by AnchorStep, so 200 and 2 give 400.
                                    For i = 0 To mySUP.IsActive.GetUpperBound(0)
                                        If mySUP.IsActive(i) = True And mySUP.IsPrestressed(i) = True Then
                                            UsePrestress = True
                                            MyPrestress = mySUP.Prestress(i) * AnchorStep
                                            ' Exit For leaves only the stage loop, so a later type
                                            ' 0 support at the same elevation overwrites the
                                            ' value.
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End With
                End If
                TempA3.ConnectedAtStartType = 1
                TempA3.WS_Index1 = WSEG_INDEX
                TempA3.StartWalerTag = P3.WaleSegments(WSEG_INDEX).Tag
                TempA3.N1 = WSEG.N1
                TempA3.AutoAngle = True
                If UsePrestress = True Then
                    TempA3.IsPrestressed = True
                    TempA3.Prestress = MyPrestress
                End If
                TempA3.Xoff1 = XfromWaleStart
                TempA3.Xoff2 = 0
                TempA3.ConnectedAtEndType = 0
                'DEFINE FIXED AND FREE LENGTH
                BL3.MatchTiebackSupportToDSatX(XfromWaleStart, P3.DesignSections, TempA3.Lfix, TempA3.Lfree, TempA3.TB_Index, TempA3.angleZ, TempA3.Prestress, TempA3.IsPrestressed)
                TempA3.Name = "A" & CStr(A3.Count + 1)
                A3.Add(TempA3)
            End Sub

            ''' <summary>
            ''' Builds an anchor on BL3 at x1 with default lengths and angle, active from stage MyN
            ''' to nST. The design section match below receives these defaults.
            ''' </summary>
            Public Shared Function CreateGroundAnchorBracingLine(ByRef BL3 As BracingLine3D, ByRef x1 As Double, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Anchor3D
                'ADD A SINGLE ANCHOR AT POINT "X1" ON BRACING LINE BL3
                'RELATIVE TO MIDPOINT COORDINATE (=0 ON BL3)
                'NST IS THE NO. OF STAGES IN THE MODEL
                '----------------------------------------------------------------------------
                'TEMPORARY ANCHOR SECTION DEFINITION FROM CAD
                Dim tempA3 As Anchor3D = New Anchor3D(True, P3)
                tempA3.ConnectedAtStartType = 3
                tempA3.ConnectBracingLineTagStart = BL3.Tag
                tempA3.X_START.X = x1
                tempA3.X_START.Z = BL3.GetElevationAtL(x1, True, False)
                tempA3.UserActive = True
                tempA3.AutoAngle = True
                tempA3.Lfix = 20
                tempA3.Lfree = 15
                tempA3.angleZ = 20
                ' Unit systems above SI use 7 fixed and 5 free instead of 20 and 15.
                If P3.GeneralInfo.UnitSystem > CRSunitSystem.SI Then
                    tempA3.Lfree = 5
                    tempA3.Lfix = 7
                End If
                BL3.MatchTiebackSupportToDSatX(x1, P3.DesignSections, tempA3.Lfix, tempA3.Lfree, tempA3.TB_Index, tempA3.angleZ, tempA3.Prestress, tempA3.IsPrestressed)
                ReDim tempA3.IsActive(nST)

                For i = MyN To nST
                    tempA3.IsActive(i) = True
                Next i

                CreateGroundAnchorBracingLine = tempA3
            End Function


            Public Shared Sub ResetAllElevations(ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep)
                ' Runs backwards so that removing an anchor whose ResetElevations returns False
                ' does not skip the next one.
                For i = A3.Count - 1 To 0 Step -1
                    If A3(i).ResetElevations(P3) = False Then
                        A3.RemoveAt(i)
                    End If
                Next i
            End Sub

            ''' <summary>
            ''' Drops anchors without start and end nodes, or whose bracing line or wall item tag no
            ''' longer resolves. The other anchors attached to wall items are moved onto their item.
            ''' </summary>
            Public Shared Sub RepositionAnchorsAttachedToWallItems(ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
                Dim i As Integer
                Dim TempA As Anchor3D

                If A3.Count = 0 Then Exit Sub
                ' Runs backwards so each removal leaves the indexes still to be visited unchanged.
                For i = A3.Count - 1 To 0 Step -1
                    TempA = A3(i)
                    Dim NS = TempA.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3)
                    If NS Is Nothing Then
                        A3.Remove(TempA)
                        Continue For
                    ElseIf NS.Count = 0 Then
                        A3.Remove(TempA)
                        Continue For
                    End If

                    If TempA.AttachToWallItem = True Then
                        If TempA.ConnectToBracingLineStart Then
                            ' Anchors without an item tag are kept as they are.
                            If TempA.AttachToWallItemTag = "" Then Continue For
                            Dim myWPi As Integer = -1
                            Dim myWSegIdx As Integer = -1
                            Dim myBray As Integer = -1
                            Dim myBraceLineTag As String = TempA.ConnectBracingLineTagStart
                            Dim myWallItemTAG As String = TempA.AttachToWallItemTag

                            myWPi = BracingLineUtilities.GetWallPerimeterAndSegByTag(myBraceLineTag, myWSegIdx, WP, myBray)

                            If myWPi >= 0 And myWSegIdx >= 0 Then
                            Else
                                A3.Remove(TempA)
                                Continue For
                            End If

                            Dim myWI As WallItemDx = P3.GetWallItemByTag(myWallItemTAG, myWPi, myWSegIdx)
                            If myWI IsNot Nothing Then
                                Dim myVertex = WP(myWPi).SEGS(myWSegIdx).GetWallItemDXRelativePosition(myWI, False)
                                ' The anchor goes to the item position plus half the wall section
                                ' width, so 4.2 with width 0.6 gives 4.5. Without a matching wall
                                ' section, no shift is added.
                                TempA.X_START.X = myVertex.x
                                Dim myWall = Wall.ReturnFromTag(P3.WallSections, myWI.SectionTag)
                                If myWall IsNot Nothing Then TempA.X_START.X += myWall.W / 2
                                TempA.ResetElevations(P3)
                            Else
                                A3.Remove(TempA)
                                Continue For
                            End If
                        End If
                    End If
                    If A3.Count = 0 Then Exit Sub
                Next i
            End Sub
            ''' <summary>
            ''' Takes the perimeter index from the bracing line tag, otherwise from the first wale,
            ''' otherwise returns -1.
            ''' </summary>
            Public Shared Function GetWallPerimeterIndex(ByRef A3 As Anchor3D, ByRef P3 As Project3D_Deep) As Integer
                If A3.ConnectToBracingLineStart Then
                    Dim myWPi As Integer = -1
                    Dim myWSegIdx As Integer = -1
                    Dim myBray As Integer = -1
                    Dim myBraceLineTag As String = A3.ConnectBracingLineTagStart
                    Dim myWallItemTAG As String = A3.AttachToWallItemTag
                    GetWallPerimeterIndex = BracingLineUtilities.GetWallPerimeterAndSegByTag(myBraceLineTag, myWSegIdx, P3.WallPerimeters, myBray)
                ElseIf A3.UseWale1 Then
                    GetWallPerimeterIndex = P3.WaleSegments(A3.WS_Index1).GetWallPerimeterIndex(A3.WS_Index1, P3.WallPerimeters)
                Else
                    GetWallPerimeterIndex = -1
                End If

            End Function
            ''' <summary>
            ''' Renames anchors per wall item over all segments. An empty BASE_DES uses each item's
            ''' name as the base. Otherwise items are numbered 1, 2, 3 in segment and item order and
            ''' that number is the base, so the fifth item gives 5-A.
            ''' </summary>
            Public Shared Sub RenameAnchorsAttachedToWallPerimeterItems(ByRef A3 As List(Of Anchor3D), ByRef WP As WallPerimeter, ByRef BASE_DES As String, ByRef P3 As Project3D_Deep)
                Dim MYBASE_DES As String
                If BASE_DES <> "" Then
                    MYBASE_DES = BASE_DES
                End If
                Dim AnchorSettlingCounter As Integer = 0
                Dim DIV_CHAR As String = "-"

                For j = 0 To WP.SEGS.Count - 1
                    Dim myList_ = WP.SEGS(j).GetItemList(P3)
                    If myList_.Count > 0 Then
                        For k = 0 To myList_.Count - 1
                            If BASE_DES = "" Then
                                MYBASE_DES = myList_(k).Name
                            Else
                                AnchorSettlingCounter += 1
                                MYBASE_DES = CStr(AnchorSettlingCounter)
                            End If
                            RenameAnchorsAttachedToPileWallItem(A3, myList_(k), MYBASE_DES, DIV_CHAR, P3)
                        Next k
                    End If
                Next j
            End Sub
            ''' <summary>
            ''' Letters the anchors of one item by elevation rank, and only bracing line anchors are
            ''' considered. Anchors at the same elevation (3 decimals) share a letter, so item P4
            ''' with anchors at two levels gets P4-A and P4-B.
            ''' </summary>
            Public Shared Sub RenameAnchorsAttachedToPileWallItem(ByRef A3 As List(Of Anchor3D), ByRef WI As WallItemDx, ByRef BASE_DES As String, ByRef DIV_CHAR As String, ByRef P3 As Project3D_Deep)
                If A3.Count = 0 Then Exit Sub
                'ASSIGN LABELS TO SELECTED ANCHORS
                ' LOCATE ALL ANCHORS TO BE RENAMED AND STORE INDEXES
                Dim AnchorIndexToBeRenamed = New List(Of Integer)
                Dim AnchorElevList = New List(Of Double)
                For i = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart Then
                        If A3(i).AttachToWallItemTag = WI.Tag Then
                            AnchorIndexToBeRenamed.Add(i)
                            AnchorElevList.Add(A3(i).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3))
                        End If
                    End If
                Next i
                If AnchorElevList.Count = 0 Then Exit Sub
                MOD_Math.ListRemoveDuplicates(AnchorElevList)
                Dim N As Double = AnchorElevList.Count - 1
                Dim ARR(N) As Double
                For i = 0 To N
                    ARR(i) = AnchorElevList(i)
                Next i
                Array_Sort(ARR, True)
                ' 64 is one below the code of A. A 27th distinct elevation goes past Z to the next
                ' character.
                Dim IASC As Integer = 64
                For i = 0 To N
                    IASC += 1
                    For W = 0 To AnchorIndexToBeRenamed.Count - 1
                        If Math.Round(A3(AnchorIndexToBeRenamed(W)).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3), 3) = Math.Round(ARR(i), 3) Then
                            A3(AnchorIndexToBeRenamed(W)).Name = BASE_DES & DIV_CHAR & ChrW(IASC)
                        End If
                    Next
                Next
            End Sub

        End Class
        ''' <summary>
        ''' Shared settings read by AddWaleSegmentsWithStrutsToTwoBracingLines and
        ''' SetWaleConfigStrutPositions. They hold one configuration for the whole program and must
        ''' be set before those calls.
        ''' </summary>
        Public Class WaleStrutAddConfiguration
            Public Shared WaleSecIndx As Integer
            Public Shared StutSecIndx As Integer
            Public Shared L As Double
            Public Shared HOR_SPACE As Double
            Public Shared OptAddMult As Boolean
            Public Shared WALETAG1 As String
            Public Shared WALETAG2 As String
            Public Shared LX1 As Double
            Public Shared LX2 As Double
            Public Shared TYPE_CONFIG As Integer = 1
            Public Shared KeepNormal As Boolean = True
            Public Shared RoundDistances As Boolean = True
            Public Shared RoundDL As Double = 0.5
        End Class
        Public Class Perimeters
            ''' <summary>
            ''' Reads a tab-separated file whose first line is a header. Each row is either name, X,
            ''' Y, Z or X, Y, Z; rows with other column counts are skipped. Returns Nothing when no
            ''' row is read.
            ''' </summary>
            Public Shared Function ImportPerimeterFromFile(ByRef fname As String, ByRef P3 As Project3D_Deep, Optional ResetNodes As Boolean = False) As Perimeter3D
                ImportPerimeterFromFile = New Perimeter3D(True) With {.Name = "New Perimeter"}
                Dim LUN As Integer = 139
                ' Closes file number 139 first, in case an earlier import stopped with it open,
                ' for example when CDbl threw on a bad number.
                FileClose(LUN)

                Dim myNodeIdx As Integer = P3.NODES.Count - 1
                ' ResetNodes clears every node of the project before the import.
                If ResetNodes Then
                    P3.NODES.Clear()
                    myNodeIdx = -1
                End If
                Dim myN As Integer = myNodeIdx
                Dim NODES As List(Of NODE) = New List(Of NODE)
                FileOpen(LUN, fname, OpenMode.Input)
                Dim colname As String() = LineInput(LUN).Split(vbTab)
                While Not EOF(LUN)
                    Dim stemp As String() = LineInput(LUN).Split(vbTab)
                    Dim mynode As NODE = New NODE(True)
                    mynode.Index = -1
                    ' Counted for every row, skipped ones included, so automatic names can jump.
                    ' With 5 nodes already present, the first X, Y, Z row is N6.
                    myNodeIdx += 1
                    If stemp.GetUpperBound(0) = 3 Then
                        mynode.Name = stemp(0)
                        ' CDbl follows the current culture, so the decimal separator in the file
                        ' must match it.
                        mynode.X = CDbl(stemp(1))
                        mynode.Y = CDbl(stemp(2))
                        mynode.Z = CDbl(stemp(3))
                        mynode.Index = myNodeIdx
                    End If
                    If stemp.GetUpperBound(0) = 2 Then
                        mynode.Name = "N" & CStr(myNodeIdx + 1)
                        mynode.X = CDbl(stemp(0))
                        mynode.Y = CDbl(stemp(1))
                        mynode.Z = CDbl(stemp(2))
                        mynode.Index = myNodeIdx
                    End If
                    If mynode.Index >= 0 Then NODES.Add(mynode)
                End While

                FileClose(LUN)
                If NODES.Count > 0 Then
                    Dim myCount = NODES.Count - 1
                    ' A last point equal to the first in plan (exact X and Y) closes the perimeter
                    ' and is dropped.
                    If NODES(0).X = NODES(myCount).X And NODES(0).Y = NODES(myCount).Y Then
                        NODES.RemoveAt(myCount)
                        ImportPerimeterFromFile.IsOpen = False
                    End If
                    ImportPerimeterFromFile.PTS.Clear()
                    For i = 0 To NODES.Count - 1
                        ' Cloned into P3.NODES; the perimeter stores the new index and tag.
                        P3.NODES.Add(NODES(i).Clone(True))
                        myN = P3.NODES.Count - 1
                        ImportPerimeterFromFile.AddNode(myN, P3.NODES(myN).TAG, False)
                    Next i
                Else
                    ImportPerimeterFromFile = Nothing
                End If
            End Function
            ''' <summary>
            ''' Fills PER from PT, creating nodes in NN; a PT of Nothing clears PER. With
            ''' ExamineExistingNodes, existing nodes are reused by exact plan match, and TOL serves
            ''' only the closing test.
            ''' </summary>
            Public Shared Sub GeneratePerimeterAndNodesFromDpoints(ByRef PER As Perimeter3D,
                                                                   ByRef NN As List(Of NODE),
                                                                   ByRef PT() As Dpoint,
                                                                   Optional Z As Double = 0,
                                                                   Optional ExamineExistingNodes As Boolean = False,
                                                                   Optional TOL As Double = 0)

                Dim PT_count As Integer = -1
                If PT IsNot Nothing Then
                    PT_count = PT.GetUpperBound(0)
                Else
                    PER.PTS.Clear()
                    Exit Sub
                End If
                Dim NN_COUNT = -1
                If NN IsNot Nothing Then NN_COUNT = NN.Count - 1

                PER.PTS.Clear()
                For i = 0 To PT_count
                    PER.PTS.Add(New PerimeterPointInfo)
                Next i
                If ExamineExistingNodes = True And NN_COUNT >= 0 Then
                    For i = 0 To PT_count
                        ' Matching here uses tolerance 0, not TOL.
                        Dim myNidx As Integer = DpointArrayMatchesNodeAtPlan(PT(i), NN, 0)
                        ' The last point is handled separately. Within TOL of the first point it
                        ' closes the perimeter and is dropped; otherwise it gets a new node, even
                        ' if one already exists there.
                        If i < PT_count Then
                            '----------------- NODE APPLICATION : IF P(i)<> PT(0)
                            If myNidx < 0 Then
                                NN.Add(New NODE(True))
                                NN_COUNT = NN.Count - 1
                                NN(NN_COUNT).X = PT(i).X
                                NN(NN_COUNT).Y = PT(i).Y
                                NN(NN_COUNT).Z = Z
                                ' Index holds the point's position in PT, not the node's position
                                ' in NN.
                                NN(NN_COUNT).Index = i
                                NN(NN_COUNT).Name = "N" & CStr(NN_COUNT + 1)
                                PER.PTS(i).N1 = NN_COUNT
                                PER.PTS(i).NodeTAG = NN(NN_COUNT).TAG
                            Else
                                PER.PTS(i).N1 = myNidx
                                PER.PTS(i).IsVAR = False
                                PER.PTS(i).NodeTAG = NN(myNidx).TAG
                            End If
                        Else
                            'NODE APPLICATION, CHECK IF PT(0) HAS BEEN PREVIOUSLY STORED
                            '-------------------------------------------------------------
                            If DPointWithinTolerance(PT(i), PT(0), TOL) Then
                                'PERIMETER IS CLOSED AS LAST ADDED POINT PT(I) IS IN FACT PT(0)
                                PER.PTS.RemoveAt(PT_count)
                                PER.IsOpen = False
                            Else
                                NN.Add(New NODE(True))
                                NN_COUNT = NN.Count - 1
                                NN(NN_COUNT).X = PT(i).X
                                NN(NN_COUNT).Y = PT(i).Y
                                NN(NN_COUNT).Z = Z
                                NN(NN_COUNT).Index = i
                                NN(NN_COUNT).Name = "N" & CStr(NN_COUNT + 1)
                                PER.PTS(i).N1 = NN_COUNT
                                PER.PTS(i).NodeTAG = NN(NN_COUNT).TAG
                            End If


                        End If
                    Next i
                Else
                    'ADD ALL NODES
                    For i = 0 To PT_count
                        ' Without examination every point gets a new node, and a repeated first
                        ' point is kept, so the perimeter is not closed here.
                        NN.Add(New NODE(True))
                        NN_COUNT = NN.Count - 1
                        NN(NN_COUNT).X = PT(i).X
                        NN(NN_COUNT).Y = PT(i).Y
                        NN(NN_COUNT).Z = Z
                        NN(NN_COUNT).Index = i
                        NN(NN_COUNT).Name = "N" & CStr(NN_COUNT + 1)
                        PER.PTS(i).N1 = NN_COUNT
                        PER.PTS(i).NodeTAG = NN(NN_COUNT).TAG
                    Next i
                End If
            End Sub
            ''' <summary>
            ''' Returns the first node matching PT in plan, or -1. TOL 0 needs exact X and Y;
            ''' otherwise a square of ±TOL is used, so TOL 0.01 matches (5.008, 4.995) with a node
            ''' at (5, 5).
            ''' </summary>
            Public Shared Function DpointArrayMatchesNodeAtPlan(ByRef PT As Dpoint, ByRef NN As List(Of NODE),
                                                      Optional TOL As Double = 0) As Integer
                'CHECK TO SEE IF NODE IN LIST OF NODES (IF PRESENT: RETURN INDEX OF NN)
                '---------------------------------------------------------------------
                DpointArrayMatchesNodeAtPlan = -1
                If NN Is Nothing Then Exit Function
                If TOL = 0 Then
                    For i = 0 To NN.Count - 1
                        If PT.X = NN(i).X Then
                            If PT.Y = NN(i).Y Then
                                Return i
                            End If
                        End If
                    Next i
                Else
                    'CONSIDER TOLERANCE FOR DPOINT AND NODE COINCIDENCE
                    For i = 0 To NN.Count - 1
                        If PointIsWithin(PT.X, NN(i).X - TOL, NN(i).X + TOL) = True Then
                            If PointIsWithin(PT.Y, NN(i).Y - TOL, NN(i).Y + TOL) = True Then
                                Return i
                            End If
                        End If
                    Next i
                End If
            End Function
            ''' <summary>
            ''' Square plan test of ±TOL on X and on Y.
            ''' </summary>
            Public Shared Function DPointWithinTolerance(ByRef PT As Dpoint, ByRef NN As Dpoint,
                                                         ByRef TOL As Double) As Boolean
                If PointIsWithin(PT.X, NN.X - TOL, NN.X + TOL) = True Then
                    If PointIsWithin(PT.Y, NN.Y - TOL, NN.Y + TOL) = True Then
                        Return True
                    End If
                End If
                Return False
            End Function
            ''' <summary>
            ''' Walks WP backwards because perimeters are deleted. A perimeter flagged
            ''' UsePerimeterOnly is removed whole, whatever iPER is. Others lose the segments
            ''' matching perimeter iPER and are removed when none is left.
            ''' </summary>
            Public Shared Sub DeleteItemsAttachedToPerimeter(ByVal iPER As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef P3 As Project3D_Deep, Optional DeleteSurfaces As Boolean = False)
                'PROCEDURE DELETES ALL ITEMS ATTACHED TO PERIMITER INDEX iPER
                If WP.Count > 0 Then
                    For i = WP.Count - 1 To 0 Step -1
                        If WP(i).UsePerimeterOnly = True Then
                            For j = WP(i).SEGS.Count - 1 To 0 Step -1
                                WP(i).RemoveSegment3D(j, i, P3)
                            Next j
                            P3.Delete_WallPerimeter3D(WP, i)
                        Else
                            For j = WP(i).SEGS.Count - 1 To 0 Step -1
                                If WP(i).SEGS(j).SegmentMatchesPerimeterNodes(P3.Perimeters3D(iPER)) = True Then
                                    WP(i).RemoveSegment3D(j, i, P3)
                                End If
                            Next j
                            If WP(i).SEGS.Count = 0 Then
                                P3.Delete_WallPerimeter3D(WP, i)
                            End If
                        End If
                    Next i
                End If
            End Sub
        End Class
        Public Class StrutSmartGeneration
            ''' <summary>
            ''' Gathers the wales of perimeter iWP within 0.5 of ELEV, regardless of active status,
            ''' and runs the strut generator on them. If no wale is found, nothing happens.
            ''' </summary>
            Public Shared Sub GenerateConfigurationAtElevation(ByRef ELEV As Double, ByRef IsActive() As Boolean, ByRef nST As Integer, ByRef iWP As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef SHOR As Double, ByRef S3 As List(Of Strut3DD), ByRef STRUT_SEC_INDEX As Integer, ByVal UseHydraulicStrutsB As Boolean, ByRef P3 As Project3D_Deep, Optional ByVal ConsiderActiveStatus As Boolean = False)
                Dim WL_Idx = New List(Of Integer)
                'EXTRACT ALL WALESEGMENT ATTACHED TO WALLPERIMETER WP(IWP)
                '--------------------------------------------------------
                WL_Idx = GenerateWalerListAtWallPerimeterAndElevation(ELEV, -1, nST, iWP, WP, WL, False)
                '--------------------------------------------------------
                If WL_Idx Is Nothing Then Exit Sub
                If WL_Idx.Count = 0 Then Exit Sub
                'GENERATE THE STRUTS OF THE CONFIGURATION
                '*************************************************************************
                GenerateConfiguration(IsActive, nST, iWP, WP, WL, WL_Idx, S3, SHOR, STRUT_SEC_INDEX, P3.NODES, P3.NODES_VAR, UseHydraulicStrutsB, P3)

            End Sub
            ''' <summary>
            ''' The elevation tolerance is 0.5, so wales at 4.6 and 5.4 both belong to ELEV 5. An
            ''' empty WL gives Nothing, not an empty list.
            ''' </summary>
            Public Shared Function GenerateWalerListAtWallPerimeterAndElevation(ByRef ELEV As Double, ByRef MyN As Integer, ByRef nST As Integer, ByRef iWP As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), Optional ByVal ConsiderActiveStatus As Boolean = False) As List(Of Integer)
                Dim WL_Idx = New List(Of Integer)
                Dim BoundaryTOL As Double = 0.5
                If WL.Count = 0 Then Return Nothing
                If ConsiderActiveStatus = False Then
                    For i = 0 To WL.Count - 1
                        If WL(i).GetWallPerimeterIndex(WL(i).WS_Index, WP) = iWP Then
                            If VAL_IsWithinTolerance(WL(i).Z, ELEV, BoundaryTOL) Then
                                'CONSIDER ALL THE WALER OBJECTS THAT ARE WITHIN THE REQUESTED NUMBER OF STAGES
                                WL_Idx.Add(i)
                            End If
                        End If
                    Next i
                Else
                    For i = 0 To WL.Count - 1
                        If WL(i).GetWallPerimeterIndex(WL(i).WS_Index, WP) = iWP Then
                            ' The stage is clamped to the last entry of the wale's IsActive, so a
                            ' MyN past that end reads the final stage.
                            Dim ms = Math.Min(MyN, WL(i).IsActive.GetUpperBound(0))
                            If WL(i).IsActive(ms) = True Then
                                If VAL_IsWithinTolerance(WL(i).Z, ELEV, BoundaryTOL) Then
                                    'CONSIDER ALL THE WALER OBJECTS THAT ARE WITHIN THE REQUESTED NUMBER OF STAGES
                                    WL_Idx.Add(i)
                                End If
                            End If
                        End If
                    Next i

                End If
                Return WL_Idx
            End Function
            Public Shared Sub GenerateConfiguration(ByRef IsActive() As Boolean,
                                                           ByRef nST As Integer,
                                                           ByRef iWP As Integer,
                                                           ByRef WP As List(Of WallPerimeter),
                                                           ByRef WL As List(Of WaleSegment),
                                                           ByRef iWL As List(Of Integer),
                                                           ByRef STR3 As List(Of Strut3DD),
                                                           ByRef sHOR As Double,
                                                           ByRef StrutSec As Integer,
                                                           ByRef NN As List(Of NODE),
                                                           ByRef NV As List(Of NODE_VAR),
                                                            ByRef UseHydraulicStruts As Boolean,
                                                            ByRef P3 As Project3D_Deep)


                'SORT LIST IN DECREASING ORDER FROM LONGEST WALER TO SHORTEST
                '-------------------------------------------------------------
                Dim IWLm = New List(Of Integer)
                ' Wales are handled longest first. posL, both passes below and
                ' HandleAddReentrantStruts all index by position in IWLm, so posL(i) must stay
                ' paired with IWLm(i).
                IWLm = SortedWalerListBasedOnLength(iWL, WL, NN, NV, WP, False)

                Dim N = IWLm.Count - 1
                'LSTRUT STORES THE LIST OF VALID STRUT POSITIONS RELATIVE TO STARTX OF INITIAL WALE 
                'THE NODE_INT WILL BE STORED IN A SEPARATE ARRAY AS ONLY NODES FROM MAIN_WALE WILL BE STORED ^2

                'SET UP A LIST OF RELATIVE POSSIBLE STRUT POSITIONS (THIS WILL ENSURE THAT THE HORIZONTAL ANGLE
                'BETWEEN SUCCESSIVE STRUT-WALE ELEMENTS THIS IS OF PRIMORDIAL IMPORTANCE BECAUSE IT IS OFTEN
                'ASSUMED THAT THE WALE ELEMENTS BEHAVE INDEPENDENTLY (=> ANGLE BETWEEN STRUT ELEMENTS MUST BE 90 DEG)
                Dim posL = New List(Of RelStrutPositionList)
                ' Each wale starts with two free entries, one at 0 and one at its full length,
                ' both with StrutIndexPos -1. Candidate positions are later generated between
                ' these two ends.
                For i = 0 To N
                    posL.Add(New RelStrutPositionList(WL(IWLm(i)).Tag, IWLm(i)))
                    Dim temp1 As RelStrutPosition = New RelStrutPosition()
                    temp1.StrutIndexPos = -1
                    temp1.x = 0
                    posL(i).R.Add(temp1)
                    Dim temp2 As RelStrutPosition = New RelStrutPosition()
                    temp2.StrutIndexPos = -1
                    temp2.x = WL(IWLm(i)).ReturnLength(NN, NV, WP, WL, False)
                    posL(i).R.Add(temp2)
                Next i


                'PULL RE-ENTRANT WALESEGMENTS (THAT HAVE BEEN ASSIGNED -3 NOTATION)
                'AND GENERATE ALL STRUTS (DEFINED AT THE WALESEGMENT LEVEL)
                Dim tempLSTRUT = New List(Of RelPositionFromStart)
                ' Re-entrant corner struts are placed before any other strut. They take their wale
                ' positions first, and the later passes must keep clear of them.
                GenerateStrutsForReEntrantCorners(IWLm, WL, WP, NN, NV, posL, tempLSTRUT, P3)



                'ADJUST THE RELATIVE POSITIONS ON THE INITIAL AND FINAL WALESEGEMENTS
                'DETERMINE THE OPTIMAL SEPARATION DISTANCE OF STRUTS FROM EACH-OTHER TO QUALIFY ACCORDING TO THE ESE RECOMMENDATION
                'THESE OFFSET IS CONSISTENT WITH ALL THE STRUT CONSIDERED FROM WALE #0 (SAME END)
                'APPLY INITIAL STRUT POSITIONS WITH OPT SPACING
                ' 1- DESIGN ONLY WITH :=> CFI = 0.4DH, RFI = 0.5DH AND CONSIDER STRUT SETUP TO OPTIMIZE WALER CAPACITY
                ' 2- REDUCE STRUT SPACING TO OPTIMIZE RESULT
                Dim DELTA1 As Double = 0.4 * sHOR ' <= MINIMUM RATIO ALLOWED
                ' DELTA1 is the clearance required when a position is inserted on a wale. DELTA2
                ' is the minimum wale length passed to the candidate generator. With sHOR 5 they
                ' are 2 and 2.5.
                Dim DELTA2 As Double = 0.5 * sHOR ' <= ADEQUATE RATIO DESIRED

                Dim iWALE1 As Integer
                Dim LIST1 As List(Of RelPositionFromStart)
                Dim N1 As Integer
                '************************* SINGLE PASS FULL STRUT SPACING FOL DESIGN AND DCR OPTIMISATION *************************
                For i = 0 To N
                    ' An exception during one wale's search abandons only that wale; the loop
                    ' carries on with the next one.
                    Try
                        iWALE1 = IWLm(i)
                        Dim LPOS As New List(Of Double)
                        LPOS = GenInitialListOfPossibleStrutPos(posL(i), sHOR, -1, DELTA2)
                        If LPOS IsNot Nothing Then
                            If LPOS.Count > 0 Then


                                N1 = LPOS.Count - 1
                                'ITERATE ON ALL PROSPECTIVE WALER STARTING POSITIONS
                                For j = 0 To N1
                                    LIST1 = New List(Of RelPositionFromStart)
                                    ' The perpendicular and 45 degree directions are tried first.
                                    ' The 20 and 30 degree directions are used only when the three
                                    ' standard directions give Nothing.
                                    LIST1 = GenStrutFromThreeAngles(LPOS(j), WP, WL, iWALE1, IWLm, NN, NV, posL, tempLSTRUT, False)
                                    If LIST1 Is Nothing Then
                                        LIST1 = GenStrutFromExpandedAngles(LPOS(j), WP, WL, iWALE1, IWLm, NN, NV, posL, tempLSTRUT, False)
                                    End If
                                    If LIST1 Is Nothing Then
                                    ElseIf LIST1.Count > 0 Then
                                        Dim k1 As Integer = 0
                                        ' Candidates arrive sorted by penalized length. The
                                        ' shortest one that passes the spacing and intersection
                                        ' checks is kept, and the rest are dropped.
                                        For k1 = 0 To LIST1.Count - 1
                                            If AddStrutPosItem(LIST1(k1), tempLSTRUT, posL, i, LPOS(j), True, False, DELTA1) = True Then Exit For
                                        Next k1
                                    End If

                                Next j
                            End If
                        End If
                    Catch ex As Exception
                        iWALE1 = iWALE1
                    End Try

                Next i
                '**************************************************************************************************************
                '************************* ITERATIVE PROCESS ON 2 PASSES TO POSSIBLY IMPORVE THE SOLUTION   *************************
                '**************************************************************************************************************

                For i = 0 To N
                    iWALE1 = IWLm(i)
                    Dim LPOS = New List(Of Double)
                    LPOS = GenInitialListOfPossibleStrutPos(posL(i), sHOR, -1, DELTA2)
                    Try
                        If LPOS IsNot Nothing Then
                            If LPOS.Count > 0 Then
                                N1 = LPOS.Count - 1
                                'ITERATE ON ALL PROSPECTIVE WALER STARTING POSITIONS
                                For j = 0 To N1
                                    LIST1 = New List(Of RelPositionFromStart)
                                    ' In this second pass a result from the three standard angles
                                    ' is never added. Only positions that need the expanded angles
                                    ' can gain a strut here.
                                    LIST1 = GenStrutFromThreeAngles(LPOS(j), WP, WL, iWALE1, IWLm, NN, NV, posL, tempLSTRUT, False)
                                    If LIST1 Is Nothing Then
                                        LIST1 = GenStrutFromExpandedAngles(LPOS(j), WP, WL, iWALE1, IWLm, NN, NV, posL, tempLSTRUT, False)
                                        If LIST1 IsNot Nothing Then
                                            If LIST1.Count > 0 Then
                                                Dim k1 As Integer = 0
                                                For k1 = 0 To LIST1.Count - 1
                                                    If AddStrutPosItem(LIST1(k1), tempLSTRUT, posL, i, LPOS(j), True, False, DELTA1) = True Then Exit For
                                                Next k1
                                            End If
                                        End If
                                    End If

                                Next j
                            End If
                        End If
                    Catch ex As Exception
                        iWALE1 = iWALE1
                    End Try


                Next i
                '*****************************************************************************************
                'ADD ALL REMAINING STRUTS IN THE SEQUENCE OF INCREASING X-VALUE STRUTS
                If tempLSTRUT.Count = 0 Then Exit Sub
                ' Struts are created in the order they were accepted into tempLSTRUT. Their names
                ' follow the count of S3 at that moment.
                For i = 0 To tempLSTRUT.Count - 1
                    AddStrutFromSTRpos(P3, tempLSTRUT(i), WL, IsActive, STR3, StrutSec, nST, UseHydraulicStruts)
                Next i
                'SET RE-ENTRANT CORNERS (USE SETWALERSETTINGSFORREENTRANTCORNER=FALSE)
                '******************************************************************************************************************
                '                                               SET RE-ENTRANT WALERSTRUT SETTINGS
                '******************************************************************************************************************
                If ExamineWalersForReEntrantCorners(IWLm, WL, WP, NN, NV, P3) = True Then
                    Dim MsgStr As String = "Re-entrant corner(s) found. It is recommended that you set the waler connection at these corners so that the ends are free but axial load from one waler is acting on the other." & vbNewLine
                    MsgStr = MsgStr & "Would you like to use these settings?"

                    ' The prompt comes after all struts exist. Answering Yes changes only the end
                    ' settings of the wales, not the struts already created.
                    If MsgBox(MsgStr, MsgBoxStyle.YesNo, MyProgName & ":  Apply Recommended Settings?") = vbYes Then
                        SetWalersSettingsForReEntrantCorners(IWLm, WL, WP, NN, NV, P3)
                    End If

                End If
                '***************************************************************************************************************
            End Sub
            Public Shared Function AddStrutPosItem(ByRef tempLSTRUT As RelPositionFromStart, ByRef STRpos As List(Of RelPositionFromStart), ByRef posL As List(Of RelStrutPositionList), ByRef iPOS As Integer, ByRef LposOnWale1 As Double, Optional ConsiderIntersectionWithOtherStruts As Boolean = True, Optional DoNotConsiderStartEnds As Boolean = False, Optional Dclear As Double = -1) As Boolean
                'ADDS A WALE STRUT TO LIST OF WALE STRUTS ENSURING NO INTERSECTION OR VIOLATION OF SPACING CRITERIA
                'TEMPLSTRUT IS THE STRUT TO BE ADDED
                'STRPOS IS THE LIST OF ALL OTHER STRUTS
                'POSL LISTS POSSIBLE STRUT CONNECTION POSITIONS ON WALES
                'IPOS INDICATES THE FIRST WALE NUMBER
                If tempLSTRUT Is Nothing Then
                    Return False
                ElseIf ConsiderIntersectionWithOtherStruts = True AndAlso tempLSTRUT.IntersectsWithOtherStruts(STRpos, DoNotConsiderStartEnds = True) = True Then
                    Return False
                Else
                    'ADD CURRENT STRUT POINT ON SECOND WALE AND EXPLORE SPACING REQUIREMENTS ON SECOND WALE
                    Dim TMP1 As RelStrutPosition = New RelStrutPosition()
                    ' The wale 2 point is inserted before the wale 1 point. Both get StrutIndexPos
                    ' equal to STRpos.Count, which is the index the strut takes if it is accepted.
                    TMP1.x = tempLSTRUT.x2
                    TMP1.IsWale1 = False
                    TMP1.StrutIndexPos = STRpos.Count
                    ' WaleIndex2 must be a wale that has an entry in posL.
                    Dim iTEMP As Integer = GetMatchingIndexForWaler(tempLSTRUT.WaleIndex2, posL)
                    Dim R21 As Boolean = posL(iTEMP).InsertAtX(TMP1, Dclear)
                    'ADD CURRENT STRUT POINT ON FIRST WALE AND EXPLORE SPACING REQUIREMENTS ON FIRST WALE
                    Dim TMP2 As RelStrutPosition = New RelStrutPosition()
                    TMP2.x = LposOnWale1
                    TMP2.IsWale1 = True
                    TMP2.StrutIndexPos = STRpos.Count
                    ' The strut is kept only if both wales accept their point at the Dclear
                    ' spacing.
                    Dim R11 As Boolean = posL(iPOS).InsertAtX(TMP2, Dclear)
                    'ADD CURRENT STRUT TO THE LIST OF STRUTS IF STRUT IS AN ADEQUATE SPACING
                    If R11 = False Or R21 = False Then
                        If R21 Then
                            ' The wale 2 point either was inserted or filled a free entry: free
                            ' that entry again and take out the inserted one.
                            For Each p In posL(iTEMP).R
                                If p.StrutIndexPos = STRpos.Count AndAlso p.IsWale1 = False Then p.StrutIndexPos = -1
                            Next
                            posL(iTEMP).R.Remove(TMP1)
                        End If
                        Return False
                    Else
                        STRpos.Add(tempLSTRUT)
                        Return True
                    End If
                End If

            End Function
            Public Shared Function GenStrutFromThreeAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart), ByVal OptConsiderWalerExt As Boolean) As List(Of RelPositionFromStart)
                'GENERATES A LIST OF STRUTS.
                'ON EACH WALER THE STRUT PENETERATES, STORES THE VALUE OF POSITION
                'ALSO STORES THE LENGTH OF WALER FROM STARTX TO 1ST POSSIBLE
                'STRUCTURAL SUPPORT
                'WL IS THE ARRAY OF ALL WALER OBJECT IN PROJECT
                'NST IS THE NO OF STAGES IN MODEL
                'LFROMSTART =ISEG:POSITION FROM STARTX TO CURRENT STRUT
                'LSTRUT( IS RESTIFIED ALONG WITH LIST OF NODES
                'NOTE: FOLLOWING IS A DEFAULT VALUE IT SHOULD BE EXTENDED `
                'TO MAKE DYNAMIC STRUCTURE
                'ON THIS ROUTINE, POSSIBLE STRUTS ARE DETECTED AT 45, 90 AND 135 DEG
                '-----------------------------------------------------------
                'DEFINE THE THREE ANALYSIS ANGLES BASED ON THE WALE ANGLE BEING ANALYZED
                Dim HorAngNod1 As Double = WL(iSEG).GetHorizontalAngleRAD(NN, NV, WP, False)
                Dim HORangIN As List(Of Double)
                HORangIN = New List(Of Double)
                HORangIN.Add(HorAngNod1 - Math.PI / 4)
                HORangIN.Add(HorAngNod1 - Math.PI / 2)
                HORangIN.Add(HorAngNod1 - 3 * Math.PI / 4)
                'BEST ANGLE ARE GIVEN TO END PORTION OF WALE #1
                Dim LenBiasES As List(Of Double)
                LenBiasES = New List(Of Double)
                ' The 1.5 penalty on the oblique directions means a 45 or 135 degree strut wins
                ' only when it is shorter than two thirds of the perpendicular one. For a
                ' perpendicular length of 10, 6 x 1.5 = 9 wins, but 7 x 1.5 = 10.5 does not.
                LenBiasES.Add(1.5)
                LenBiasES.Add(1.0)
                LenBiasES.Add(1.5)
                'DECISION ON STRUT DETECTION MADE ON THE LINE COINCIDING WITH WALER POINTS
                '--------------------------------------------------------------------------------
                Return GenStrutFromAngles(LfromStart, WP, WL, iSEG, iWL, NN, NV, PosL, STRPOS, HORangIN, OptConsiderWalerExt, LenBiasES)
                '--------------------------------------------------------------------------------
            End Function
            Public Shared Function GenStrutFromExpandedAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart), ByRef OptConsiderWalerEXT As Boolean) As List(Of RelPositionFromStart)
                'GENERATES A LIST OF STRUTS.
                'ON EACH WALER THE STRUT PENETERATES, STORES THE VALUE OF POSITION
                'ALSO STORES THE LENGTH OF WALER FROM STARTX TO 1ST POSSIBLE
                'STRUCTURAL SUPPORT
                'WL IS THE ARRAY OF ALL WALER OBJECT IN PROJECT
                'NST IS THE NO OF STAGES IN MODEL
                'LFROMSTART =ISEG:POSITION FROM STARTX TO CURRENT STRUT
                'LSTRUT( IS RESTIFIED ALONG WITH LIST OF NODES
                'NOTE: FOLLOWING IS A DEFAULT VALUE IT SHOULD BE EXTENDED `
                'TO MAKE DYNAMIC STRUCTURE
                '
                'ADD 70 DEG, 60 DEG AND 60 AND 70 WALE ANGLE DEVIATION
                'DEFINE THE ANALYSIS ANGLES BASED ON THE WALE ANGLE BEING ANALYZED
                Dim HorAngNod1 As Double = WL(iSEG).GetHorizontalAngleRAD(NN, NV, WP, False)
                Dim HORangIN As List(Of Double)
                HORangIN = New List(Of Double)
                ' These directions lie 20 and 30 degrees off the wale line at either end, which is
                ' 70 and 60 degrees away from the perpendicular. With a wale angle of 0 they are
                ' -20, -30, -150 and -160 degrees.
                HORangIN.Add(HorAngNod1 - (Math.PI / 2 - RAD(70)))
                HORangIN.Add(HorAngNod1 - (Math.PI / 2 - RAD(60)))
                HORangIN.Add(HorAngNod1 - (Math.PI / 2 + RAD(60)))
                HORangIN.Add(HorAngNod1 - (Math.PI / 2 + RAD(70)))
                'BEST ANGLE ARE GIVEN TO END PORTION OF WALE #1
                Dim LenBiasES As List(Of Double)
                LenBiasES = New List(Of Double)
                ' The flatter outer directions carry the 1.5 penalty, so the 30 degree ones are
                ' preferred at equal length.
                LenBiasES.Add(1.5)
                LenBiasES.Add(1.0)
                LenBiasES.Add(1.0)
                LenBiasES.Add(1.5)
                'DECISION ON STRUT DETECTION MADE ON THE LINE COINCIDING WITH WALER POINTS
                '--------------------------------------------------------------------------------
                Return GenStrutFromAngles(LfromStart, WP, WL, iSEG, iWL, NN, NV, PosL, STRPOS, HORangIN, OptConsiderWalerEXT, LenBiasES)
                '--------------------------------------------------------------------------------
            End Function
            Public Shared Function GenStrutFromAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart), ByRef angSearch As List(Of Double), ByRef OptConsiderWalerEXT As Boolean, Optional LengthPenalty As List(Of Double) = Nothing, Optional DoNotConsiderStartEnds As Boolean = False) As List(Of RelPositionFromStart)
                'Find the list of vertices from other WALER that encounters the STRUT from tip to the base.
                'Include the list of length of each WALER; nInts will be a node object containing x,yz coordinates
                'Of intercept & LONG(Y) gives the length(X) of WALER from wale's startx
                'NOTE: Although in most case I replace the global WL list by the user given IW list, i need
                'to input the primary list because I do not yet know how to call WL with array that is empty
                'Since MAINWALE may not have an equivalent match in the cross wale so I will search from the
                'list of all user defined struts. Note that the MAINWALE or mainstrutIs has its id=IWPRI
                'Obviously I must neglect that item on the list but the plate integer associated with it
                'also naturally compares to it.
                'A penalty is added on length where KPen>1, penaltyCOEF>1
                '------------------- NOTE -------------------
                'function return nothing on failure of elevation adjustment or value less or equal nothing on list count zero
                '--------------------------------------------
                Dim tempLSTRUT As RelPositionFromStart
                Dim ND1 As NODE = New NODE(False)
                'DEFINE CURRENT SEARCH POSTION ON BASE WALE BASED ON LFROMSTART
                'IT BY DEFAULT ADJUST LFROMSTART ON WALE
                If WL(iSEG).GetNodeAtLengthFromStart(LfromStart, NN, NV, WP, ND1, WL, OptConsiderWalerEXT) = False Then
                    ' A start position that cannot be turned into a node on the base wale ends the
                    ' search with Nothing, not with an empty list.
                    Return Nothing
                End If
                Dim nAng As Integer = angSearch.Count - 1
                Dim LintW2(nAng) As Double 'POSITION OF THE INTERCEPT ALONG THE INTERSECTED WALE
                Dim min_Dcrit(nAng) As Double 'DISTANCE FROM THE SEARCH NODE TO THE INTERCEPT
                Dim NodeW2(nAng) As NODE
                Dim indW2(nAng) As Integer
                Dim min = New Double()
                Dim ncrit = New Integer()
                min = 1000000
                ncrit = -1
                Dim LIM_IOR As Double
                Dim Lpen() As Double
                ' LIM_IOR rejects a strut whose angle at the second wale has |cos| above cos 25
                ' degrees, about 0.906. That means an angle under 25 or over 155 degrees.
                LIM_IOR = RAD(25)
                ReDim Lpen(nAng)
                Dim LIST = New List(Of RelPositionFromStart)
                Dim tempIND = New List(Of Integer)
                Dim tempMIN = New List(Of Double)
                'FIRST STEP: LOOK FOR MINIMUM SRT (S)
                'SECOND STEP: LOOK FOR ANGLE AT WALE #1 WITH SLIGHTLY LARGER S>S(MIN)
                For j = 0 To angSearch.Count - 1
                    Lpen(j) = 1.0
                    ' Without a penalty list every direction weighs 1.0, so plan distance alone
                    ' decides.
                    If Not LengthPenalty Is Nothing Then Lpen(j) = LengthPenalty(j)
                    NodeW2(j) = New NODE(False)
                    'AFTER ADJUSTING THE INITIAL VALUES, SEARCH FOR INTERCEPTED WALE
                    DetermineClosestIntersectedWaler(ND1, angSearch(j), WP, WL, iSEG, iWL, indW2(j), NodeW2(j), min_Dcrit(j), NN, NV, LintW2(j), OptConsiderWalerEXT)
                    'WALE INTERCEPTED BY ANALYSIS LINE
                    If indW2(j) >= 0 Then
                        'CONSIDER ANGLE CRITERIA AND DETERMINE IF T2 BRANCH SHOULD BE CREATED
                        'SET VALUE FOR STRUT FROM THE COMBINATION OF ANGLES
                        'AND CREATE THE ASSOCIATED STRUTS. CONTRARY TO SIMPLE GENERATION
                        'THE DIMENSIONS MUST BE WRITTEN WITHOUT THE CONCERN ABOUT INTERSECTION
                        '---------------------------------------------------------------------------------------------------------
                        tempLSTRUT = New RelPositionFromStart()
                        tempLSTRUT.WaleIndex1 = iSEG
                        tempLSTRUT.x1 = LfromStart
                        tempLSTRUT.x2 = LintW2(j)
                        tempLSTRUT.WaleIndex2 = indW2(j)
                        Copy_Node3D(ND1, tempLSTRUT.ND1)
                        Copy_Node3D(NodeW2(j), tempLSTRUT.ND2)
                        'CHECK TO SEE IF STRUT MATCHES POSITION DISTANCE FROM PREVIOUSLY STRUT
                        If tempLSTRUT.IntersectsWithOtherStruts(STRPOS, DoNotConsiderStartEnds = True) Then Continue For
                        'CHECK IF ANGLE @WALE2 IS ADEQUATE FOR ENSUING USE
                        If WaleToStrutAngleOnWaler2IsAdequate(tempLSTRUT, ND1, WL(tempLSTRUT.WaleIndex2), NN, NV, WP, LIM_IOR, WL, OptConsiderWalerEXT) = False Then Continue For
                        ' The angle test at the second wale is reached only by candidates that
                        ' cross no strut already accepted.
                        If LintW2(j) < min Then
                            Dim iTEMP As Integer = -1
                            For k = 0 To PosL.Count - 1
                                If indW2(j) = PosL(k).WaleIndex Then
                                    iTEMP = k
                                    Exit For
                                End If
                            Next k
                            'VALIDATE SPACING REQUIREMENT->A-any new strut should be orthogonal to all other struts (at least a minimum angles)
                            'B-any new strut should not infringe on the minimum distance requirement SMIN
                            If iTEMP < 0 Then Continue For
                            ' The intersected wale must have an entry in PosL and must accept the
                            ' intercept point; otherwise this direction is skipped.
                            If PosL(iTEMP).XcanBeInserted(LintW2(j), -1) = False Then Continue For
                            tempMIN.Add(min_Dcrit(j) * Lpen(j))
                            LIST.Add(tempLSTRUT)
                            If (min_Dcrit(j) * Lpen(j)) <= min Then ncrit = j : min = min_Dcrit(j) * Lpen(j)
                            '--------------------------------------------------------------------------------------------------
                        End If
                    End If
                Next j
                ' A list is returned only when ncrit was set. It holds every surviving candidate,
                ' sorted by penalized length with the shortest first.
                If ncrit >= 0 Then
                    'Now increase the length of wale 1 so that the new strut is forces
                    'to be perpendicular to the previous strut
                    If LIST.Count > 1 Then
                        'sort the increasing list of strut
                        '8888888888888888888888888888888888888888888888888888 SORTING ORDER BY INCREASING VALUES OF MIN8888888888888888888888888888888888888888888888888888888888888888
                        For i = 0 To LIST.Count - 2
                            ' Exchange sort that swaps the penalty values and the strut records
                            ' together, so tempMIN(k) keeps describing LIST(k).
                            For j = i + 1 To LIST.Count - 1
                                If tempMIN(i) > tempMIN(j) Then
                                    SwapValues(tempMIN(i), tempMIN(j))
                                    tempLSTRUT = New RelPositionFromStart
                                    LIST(i).CopyTo(tempLSTRUT)
                                    LIST(j).CopyTo(LIST(i))
                                    tempLSTRUT.CopyTo(LIST(j))
                                End If
                            Next
                        Next
                    End If
                    Return LIST
                Else
                    Return Nothing
                End If
            End Function
            Public Shared Sub DetermineClosestIntersectedWaler(ByRef nC As NODE,
                                                                ByRef angHOR As Double,
                                                                ByRef WP As List(Of WallPerimeter),
                                                                ByRef WL As List(Of WaleSegment),
                                                                ByRef iSEG As Integer,
                                                                ByRef iWL As List(Of Integer),
                                                                ByRef valWLcrit As Integer,
                                                                ByRef nIntCrit As NODE,
                                                                ByRef LtotCrit As Double,
                                                                ByRef NN As List(Of NODE),
                                                                ByRef NV As List(Of NODE_VAR),
                                                                ByRef LinterCrit As Double,
                                                                ByVal OptConsiderWalerEXT As Boolean)
                'Find the list of vertices from other WALER that encounters the STRUT from tip to the base.
                'Include the list of length of each WALER; nInts will be a node object containing x,yz coordinates
                'Of intercept & LONG(Y) gives the length(X) of WALER from wale's startx
                '---------------------------------------------------------------------------------------------
                Dim valWL = New List(Of Integer)
                Dim nInt = New List(Of NODE)
                Dim Lint = New List(Of Double)
                Dim LtotX = New List(Of Double)
                GenListOfIntersectedWalers(nC, angHOR, WP, WL, iSEG, iWL, valWL, nInt, Lint, NN, NV, OptConsiderWalerEXT)
                ' When no wale is intersected, all numeric outputs are -1 and nIntCrit is left as
                ' it was passed in.
                If valWL Is Nothing Then valWLcrit = -1 : LtotCrit = -1 : LinterCrit = -1 : Exit Sub
                If valWL.Count = 0 Then valWLcrit = -1 : LtotCrit = -1 : LinterCrit = -1 : Exit Sub
                Dim N As Integer = valWL.Count - 1
                For i = 0 To N
                    LtotX.Add(Node_DistancePlan(nC, nInt(i)))
                Next i
                '****************************************************
                'DETERMINING CRITICAL VALUES
                Dim minV As Double = LtotX(0)
                ' Entry 0 is the default result. A later entry replaces it only when its distance
                ' is above 0 and smaller, so a zero distance is skipped unless it sits in entry 0.
                Dim minIND As Integer = 0
                valWLcrit = 0
                For k = 0 To valWL.Count - 1
                    If LtotX(k) > 0 And LtotX(k) < minV Then
                        minV = LtotX(k)
                        minIND = k
                    End If
                Next k
                valWLcrit = valWL(minIND)
                nIntCrit = nInt(minIND)
                LtotCrit = LtotX(minIND)
                LinterCrit = Lint(minIND)
            End Sub
            Public Shared Sub GenListOfIntersectedWalers(ByRef nC As NODE,
                                                   ByRef angHOR As Double,
                                                   ByRef WP As List(Of WallPerimeter),
                                                   ByRef WL As List(Of WaleSegment),
                                                   ByRef iSEG As Integer,
                                                   ByRef iWL As List(Of Integer),
                                                   ByRef valWL As List(Of Integer),
                                                   ByRef nInt As List(Of NODE),
                                                   ByRef Lint As List(Of Double),
                                                   ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                                   ByVal OptConsiderWalerEXT As Boolean)
                'Find the list of vertices from other WALER that encounters the STRUT from tip to the base.
                'Include the list of length of each WALER; nInts will be a node object containing x,yz coordinates
                'Of intercept & LONG(Y) gives the length(X) of WALER from Wale1 ' startx
                '--------------------------vertext(0-5)
                '--------------------------Wi i=iWL(i) i=0...5
                '--------------------------Noo,No1,No2,No3,No4,No5      N1
                '---------------------------------------------------------------------------------------------
                Dim nInt1 As NODE
                Dim i As Integer
                ' At least two wales must be listed. The base wale iSEG is skipped, and a negative
                ' result from the intersection call means no hit.
                If iWL.Count > 1 And WL.Count > 1 Then
                    For i = 0 To iWL.Count - 1
                        'avoid main wale in generating intercepts
                        If Not iWL(i) = iSEG Then
                            Dim temp As Double = WL(iWL(i)).LineWaleSegmentIntersectionFromStart(nC, angHOR, NN, NV, WP, nInt1, WL, OptConsiderWalerEXT)
                            If temp >= 0 Then
                                valWL.Add(iWL(i))
                                nInt.Add(nInt1)
                                Lint.Add(temp)
                            End If
                        End If
                    Next i
                End If
            End Sub
            ''' <summary>
            ''' Returns the indexes of iWL reordered by wale length, longest first unless
            ''' SortIncreasing is set. Lengths and indexes are swapped together so they stay paired;
            ''' iWL itself is not reordered.
            ''' </summary>
            Public Shared Function SortedWalerListBasedOnLength(ByRef iWL As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), Optional ByVal SortIncreasing As Boolean = False) As List(Of Integer)
                'SORT LIST IN DECREASING ORDER FROM LONGEST WALER TO SHORTEST
                '-------------------------------------------------------------
                Dim StoreIND = New List(Of Integer)
                Dim ListLengthsW = New List(Of Double)
                For i = 0 To iWL.Count - 1
                    Dim tempDB1 As Double = WL(iWL(i)).ReturnLength(NN, NV, WP, WL, False)
                    ListLengthsW.Add(tempDB1)
                    StoreIND.Add(iWL(i))
                Next i
                If SortIncreasing = True Then
                    If iWL.Count > 1 Then
                        'sort the increasing list of WALER
                        For i = 0 To iWL.Count - 2
                            For j = i + 1 To iWL.Count - 1
                                If ListLengthsW(i) > ListLengthsW(j) Then
                                    SwapValues(ListLengthsW(i), ListLengthsW(j))
                                    SwapValues(StoreIND(i), StoreIND(j))
                                End If
                            Next j
                        Next i

                    End If
                Else
                    'SORT LIST (MODE SORTING DECREASING)
                    If iWL.Count > 1 Then
                        'sort the decreasing list of WALER
                        For i = 0 To iWL.Count - 2
                            For j = i + 1 To iWL.Count - 1
                                If ListLengthsW(i) < ListLengthsW(j) Then
                                    SwapValues(ListLengthsW(i), ListLengthsW(j))
                                    SwapValues(StoreIND(i), StoreIND(j))
                                End If
                            Next j
                        Next i
                    End If

                End If
                Return StoreIND
            End Function
            ''' <summary>
            ''' Builds candidate positions on one wale from its current entries in POS. The last
            ''' entry is taken as the wale length.
            ''' </summary>
            Public Shared Function GenInitialListOfPossibleStrutPos(ByRef POS As RelStrutPositionList, ByRef Shor As Double, ByRef sInit As Double, Optional ByVal Smin As Double = -1) As List(Of Double)
                'DETERMINES A POSSIBLE STRUT OFFSET LIST ON A GIVEN WALE
                'MAINTAINS CF=FC2=0.4DH
                'LPOS(N,CF=FC2=0.4DH SIZES AS ROOM ARE NEEDED O SET <TO0.4DH SO SORT FROM LARGEST
                'AT LEAST THREE SPACES ARE OFFERED WHEN POSSIBLE
                'SPACING ON WALER WILL VARY IN THE RANGE 1DH<=S<=1.4DH
                'THE LISTPOS(I IS A 20-ITEM LIST AND LPOS LISTS THE m=0...nMAX NO OF POSSIBLE STRUT
                'SPACINGS
                'VALP GIVES THE RELATIVE POSITION OF ALL 20 SUPPORT CANDIDATE ANGLES ALONG THE WALE
                'LVALP(1...nmp) AND #VALP<20 LIMIT TO RECORD THIS POSITION
                Dim LPOS_m As List(Of Double) = New List(Of Double)
                Dim ValP As List(Of Double)
                ValP = New List(Of Double)
                For i = 0 To POS.R.Count - 1
                    ValP.Add(POS.R(i).x)
                Next i
                '---------------------------------------------------
                Dim Lmax As Double = ValP(ValP.Count - 1)
                LPOS_m = GenInitialListOfPossibleStrutPosNew(ValP, Lmax, Shor, sInit, POS, Smin)
                '---------------------------------------------------
                If LPOS_m IsNot Nothing Then
                    If POS.R.Count > 0 Then
                        ' A wale end with no strut on it is not offered as a candidate. An end
                        ' already holding a strut stays in the list.
                        Dim nR As Integer = POS.R.Count - 1
                        'REMOVE END POSITIONS THAT ARE NOT ALREADY HOLDING A STRUT
                        If LPOS_m.Contains(POS.R(nR).x) And POS.R(nR).StrutIndexPos = -1 Then
                            LPOS_m.Remove(POS.R(nR).x)
                        End If
                        ' RemoveAt(0) relies on 0 being the smallest value in the sorted candidate
                        ' list.
                        If POS.R(0).x = 0 And LPOS_m.Contains(0) And POS.R(0).StrutIndexPos = -1 Then
                            LPOS_m.RemoveAt(0)
                        End If
                    End If
                    'ELIMINATE ALL POSITIONS WITHIN CONCURRENCY DISTANCE FROM SUPPORT POSITION
                    If LPOS_m.Count > 0 Then
                        ' Candidates closer than 0.35 Shor to an interior entry of ValP are
                        ' dropped; with Shor 5 that is 1.75 either side. The first and last
                        ' entries are left out of this test. Iterating backwards keeps removal
                        ' from skipping items.
                        If ValP.Count > 2 Then
                            For i = LPOS_m.Count - 1 To 0 Step -1
                                For j = ValP.Count - 2 To 1 Step -1
                                    If VAL_IsWithinTolerance(LPOS_m(i), ValP(j), 0.35 * Shor) = True Then
                                        LPOS_m.RemoveAt(i)
                                        Exit For
                                    End If
                                Next j
                            Next i
                        End If
                    End If
                End If
                Return LPOS_m
            End Function

            ''' <summary>
            ''' Distributes candidates at spacing Shor along the wale, with the leftover length
            ''' split evenly between both ends.
            ''' </summary>
            Public Shared Function GenInitialListOfPossibleStrutPos(ByRef ValP As List(Of Double), ByRef Lmax As Double, ByRef Shor As Double, ByRef sInit As Double, Optional ByVal Smin As Double = -1) As List(Of Double)
                'DETERMINES A POSSIBLE STRUT OFFSET LIST ON A GIVEN WALE
                'MAINTAINS CF=FC2=0.4DH
                'LPOS(N,CF=FC2=0.4DH SIZES AS ROOM ARE NEEDED O SET <TO0.4DH SO SORT FROM LARGEST
                'AT LEAST THREE SPACES ARE OFFERED WHEN POSSIBLE
                'SPACING ON WALER WILL VARY IN THE RANGE 1DH<=S<=1.4DH
                'THE LISTPOS(I IS A 20-ITEM LIST AND LPOS LISTS THE m=0...nMAX NO OF POSSIBLE STRUT
                'SPACINGS
                'VALP GIVES THE RELATIVE POSITION OF ALL 20 SUPPORT CANDIDATE ANGLES ALONG THE WALE
                'LVALP(1...nmp) AND #VALP<20 LIMIT TO RECORD THIS POSITION
                Dim ndpTEMP As List(Of Double)  'TEMPORARY LIST VAL INDICATES NO STRUT LOCATION AND EXT IS GIVEN TO STRUT EXTREMITIES
                ndpTEMP = New List(Of Double)

                If Smin > 0 Then
                    ' A wale not longer than Smin or Shor gets no candidates, and Nothing is
                    ' returned.
                    If Lmax <= Smin Then
                        Return Nothing
                    End If
                End If
                If Lmax <= Shor Then Return Nothing

                Dim Nmax As Integer = Int(Lmax / Shor)
                ' VAL0 is half the length left after whole spacings. For example, Lmax 23 and Shor
                ' 5 give 4 spacings with 3 left over, so VAL0 is 1.5. A positive sInit replaces
                ' this value.
                Dim DBcr0 = Math.Round((Lmax - Nmax * Shor) / 2, 3)
                Dim delta1 As Double = Shor
                Dim VAL0 = DBcr0
                If sInit > 0 Then
                    VAL0 = Math.Round(sInit, 3)
                End If
                Nmax = Int((Lmax - 2 * VAL0) / Shor)
                Dim DBmp As Double = VAL0
                ndpTEMP.Add(VAL0)
                If Nmax > 0 Then
                    ' With room for only one spacing, the single interior candidate goes at mid
                    ' length.
                    If Nmax = 1 Then
                        ndpTEMP.Add(Lmax / 2)
                    Else
                        delta1 = Math.Round((Lmax - 2 * VAL0 - (Nmax - 2) * Shor) / 2, 3)
                        If delta1 > 0 Then
                            DBmp = DBmp + delta1
                            ndpTEMP.Add(DBmp)
                            For j = 1 To Int((Lmax - 2 * VAL0 - 2 * delta1) / Shor)
                                DBmp = DBmp + Shor
                                ndpTEMP.Add(DBmp)
                            Next j
                            DBmp = DBmp + delta1
                            ndpTEMP.Add(DBmp)
                        Else
                            For j = 1 To Int((Lmax - 2 * VAL0) / Shor)
                                DBmp = DBmp + Shor
                                ndpTEMP.Add(DBmp)
                            Next j
                        End If
                    End If
                End If
                DBmp = Lmax - VAL0
                ndpTEMP.Add(DBmp)
                'ELIMINATE ALL ANGLES WITHIN CONCURRENCY DISTANCE FROM SUPPORT POSITION
                'ELIMINATE EXTREMITY POSITION CONCURRENCY OF SPACING ONLY INTERNAL ANGLES
                If ndpTEMP.Count > 0 Then
                    ' Candidates within 0.5 Shor of an interior entry of ValP are dropped. The
                    ' first and last entries of ValP are excluded from this test.
                    If ValP.Count > 2 Then
                        For i = ndpTEMP.Count - 1 To 0 Step -1
                            For j = ValP.Count - 2 To 1 Step -1
                                If VAL_IsWithinTolerance(ndpTEMP(i), ValP(j), 0.5 * Shor) = True Then
                                    ndpTEMP.RemoveAt(i)
                                    Exit For
                                End If
                            Next j
                        Next i
                    End If
                End If
                Return ndpTEMP
            End Function
            ''' <summary>
            ''' Returns the first posL entry for this wale, or -1 when posL is Nothing, empty or has
            ''' no entry for it.
            ''' </summary>
            Public Shared Function GetMatchingIndexForWaler(ByRef WaleIndex As Integer, ByRef PosL As List(Of RelStrutPositionList)) As Integer
                If PosL Is Nothing Then Return -1
                If PosL.Count = 0 Then Return -1
                For i = 0 To PosL.Count - 1
                    If PosL(i).WaleIndex = WaleIndex Then
                        Return i
                    End If
                Next i
                Return -1
            End Function
            ''' <summary>
            ''' Builds a Strut3DD from a search result. Node N1 of each end comes from its wale, and
            ''' the second end is wired only when WaleIndex2 is 0 or more.
            ''' </summary>
            Public Shared Sub AddStrutFromSTRpos(ByRef P3 As Project3D_Deep, ByRef STRpos As RelPositionFromStart, ByRef WL As List(Of WaleSegment), ByRef IsActive() As Boolean, ByRef S3 As List(Of Strut3DD), ByRef SEC_INDX As Integer, ByRef nST As Integer, ByVal UseHydraulicStrutB As Boolean, Optional ByVal NewStrutName As String = "")

                Dim tempS3 As Strut3DD = New Strut3DD(True, P3)
                tempS3.UseWaleN1 = True
                tempS3.N1 = WL(STRpos.WaleIndex1).N1

                If STRpos.WaleIndex2 >= 0 Then
                    tempS3.N2 = WL(STRpos.WaleIndex2).N1
                    tempS3.UseWaleN2 = True
                End If
                tempS3.UserActive = True
                tempS3.OFFset1 = STRpos.x1
                tempS3.OFFset2 = STRpos.x2
                tempS3.WL1_Index = STRpos.WaleIndex1
                If tempS3.WL1_Index >= 0 Then tempS3.WL1_TAG = WL(tempS3.WL1_Index).Tag
                tempS3.WL2_Index = STRpos.WaleIndex2
                If tempS3.WL2_Index >= 0 Then tempS3.WL2_TAG = WL(tempS3.WL2_Index).Tag
                ' CInt(True) is -1 in Visual Basic, so hydraulic struts get type -1 and the others
                ' 0.
                tempS3.StrutSectionType = CInt(UseHydraulicStrutB) 'CONVERT BOOLEAN TO INTEGER
                ReDim tempS3.IsActive(nST)
                ' Stages past the end of IsActive repeat its last entry. For example, three
                ' entries and nST 5 give stages 3 to 5 the value of entry 2.
                For k = 0 To nST
                    tempS3.IsActive(k) = IsActive(Math.Min(k, IsActive.GetUpperBound(0)))
                Next k
                If NewStrutName <> "" Then
                    tempS3.Name = NewStrutName
                Else
                    tempS3.Name = "S" + CStr(S3.Count + 1)
                End If
                S3.Add(tempS3)
            End Sub
            Public Shared Function WaleToStrutAngleOnWaler2IsAdequate(ByRef R As RelPositionFromStart, ByRef N1 As NODE, ByRef WL2 As WaleSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef AngLimRAD As Double, ByRef WLS As List(Of WaleSegment), ByVal OptConsiderWalerExt As Boolean) As Boolean
                Dim NWall2 = New List(Of NODE)
                NWall2 = WL2.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerExt)
                ' Uses the second node of the second wale. The strut is rejected when |cos| of the
                ' angle exceeds |cos AngLimRAD|, that is, when it meets that wale too flat.
                If Math.Abs(Math.Cos(FindAngle_From3Points(R.ND2, N1, NWall2(1)))) > Math.Abs(Math.Cos(AngLimRAD)) Then Return False Else Return True
            End Function
            ''' <summary>
            ''' Runs HandleAddReentrantStruts for every pair of listed wales that forms a re-entrant
            ''' corner, then for the last-first pair in that order. Fewer than three wales do
            ''' nothing.
            ''' </summary>
            Public Shared Sub GenerateStrutsForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef posL As List(Of RelStrutPositionList), ByRef STRpos As List(Of RelPositionFromStart), ByRef P3 As Project3D_Deep)
                If iWL1 IsNot Nothing Then
                    If iWL1.Count > 2 Then
                        Dim NWLs As Integer = iWL1.Count - 1
                        For i1 = 0 To NWLs - 1
                            For i2 = i1 + 1 To NWLs
                                If WL(iWL1(i1)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(i2)), NN, NV, WP, P3, -1) Then
                                    HandleAddReentrantStruts(iWL1, WL, WP, NN, NV, posL, STRpos, i1, i2)
                                End If
                            Next i2
                        Next i1
                        If WL(iWL1(NWLs)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(0)), NN, NV, WP, P3, -1) Then
                            HandleAddReentrantStruts(iWL1, WL, WP, NN, NV, posL, STRpos, NWLs, 0)
                        End If
                    End If
                End If
            End Sub
            ''' <summary>
            ''' Adds one strut from each wale of a re-entrant corner, each running in the direction
            ''' of the other wale.
            ''' </summary>
            Public Shared Sub HandleAddReentrantStruts(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef posL As List(Of RelStrutPositionList), ByRef STRpos As List(Of RelPositionFromStart), ByRef i1 As Integer, ByRef i2 As Integer)
                Dim Nw1 As List(Of NODE) = WL(iWL1(i1)).GetStartEndNodes(NN, NV, WP, WL, False)
                Dim Nw2 As List(Of NODE) = WL(iWL1(i2)).GetStartEndNodes(NN, NV, WP, WL, False)
                Dim bSt1, bSt2 As Boolean
                ' bSt1 and bSt2 choose which end of each wale is at the corner by comparing
                ' entries 0 and 1 of the node lists in plan. When entry 1 of both lists matches,
                ' both flags are set.
                If NodesMatchPlan(Nw1(1), Nw2(0), False) = True Then bSt1 = True
                If NodesMatchPlan(Nw1(0), Nw2(1), False) = True Then bSt2 = True
                If NodesMatchPlan(Nw2(1), Nw1(1), False) = True Then bSt1 = True : bSt2 = True


                Dim ANG1, ANG2 As List(Of Double)
                ANG1 = New List(Of Double)
                ANG2 = New List(Of Double)
                ANG1.Add(WL(iWL1(i1)).GetHorizontalAngleRAD(NN, NV, WP, Not bSt1))
                ANG2.Add(WL(iWL1(i2)).GetHorizontalAngleRAD(NN, NV, WP, Not bSt2))
                Dim L1 As Double = 0
                ' The strut from wale 1 starts at its full length when bSt1 is set, otherwise at
                ' 0.
                If bSt1 Then
                    L1 = WL(iWL1(i1)).ReturnLength(NN, NV, WP, Nothing, False)
                End If
                'FIND TWO STRUTS ATTACHED TO END PORTIONS OF EACH WALER SEGMENT
                Dim LSTRUT As List(Of RelPositionFromStart)
                LSTRUT = New List(Of RelPositionFromStart)
                ' Only the other wale's angle is searched, and start-end contacts are ignored in
                ' the intersection test, because the strut starts on the corner itself.
                LSTRUT = GenStrutFromAngles(L1, WP, WL, iWL1(i1), iWL1, NN, NV, posL, STRpos, ANG2, False, Nothing, True)
                If LSTRUT IsNot Nothing Then
                    If LSTRUT.Count > 0 AndAlso AddStrutPosItem(LSTRUT(0), STRpos, posL, i1, L1, True, True) Then
                        ' The posL end or start entry is tagged with the strut index, so the
                        ' candidate generator treats that end as already holding a strut.
                        If bSt1 Then
                            'ADD TO THE END
                            Dim idxP As Integer = posL(i1).R.Count - 1
                            posL(i1).R(idxP).StrutIndexPos = STRpos.Count - 1
                        Else
                            posL(i1).R(0).StrutIndexPos = STRpos.Count - 1
                            'ADD TO THE START
                        End If
                    End If
                End If
                Dim L2 As Double = 0
                If bSt2 Then
                    L2 = WL(iWL1(i2)).ReturnLength(NN, NV, WP, Nothing, False)
                End If
                LSTRUT = New List(Of RelPositionFromStart)
                LSTRUT = GenStrutFromAngles(L2, WP, WL, iWL1(i2), iWL1, NN, NV, posL, STRpos, ANG1, False, Nothing, True)
                If LSTRUT IsNot Nothing Then
                    If LSTRUT.Count > 0 AndAlso AddStrutPosItem(LSTRUT(0), STRpos, posL, i2, L2, True, True) Then
                        If bSt2 Then
                            'ADD TO THE END
                            Dim idxP As Integer = posL(i2).R.Count - 1
                            posL(i2).R(idxP).StrutIndexPos = STRpos.Count - 1
                        Else
                            posL(i2).R(0).StrutIndexPos = STRpos.Count - 1
                            'ADD TO THE START
                        End If
                    End If
                End If
            End Sub
            ''' <summary>
            ''' Merges the existing entries with edge and central fill points. The result is sorted
            ''' and still contains the existing entries, including 0 and Lmax.
            ''' </summary>
            Public Shared Function GenInitialListOfPossibleStrutPosNew(ByRef ValP As List(Of Double), ByRef Lmax As Double, ByRef Shor As Double, ByRef sInit As Double, ByRef POS As RelStrutPositionList, Optional ByVal Smin As Double = -1) As List(Of Double)
                'DETERMINES A POSSIBLE STRUT OFFSET LIST ON A GIVEN WALE
                'MAINTAINS CF=FC2=0.4DH
                'LPOS(N,CF=FC2=0.4DH SIZES AS ROOM ARE NEEDED O SET <TO0.4DH SO SORT FROM LARGEST
                'AT LEAST THREE SPACES ARE OFFERED WHEN POSSIBLE
                'SPACING ON WALER WILL VARY IN THE RANGE 1DH<=S<=1.4DH
                'THE LISTPOS(I IS A 20-ITEM LIST AND LPOS LISTS THE m=0...nMAX NO OF POSSIBLE STRUT
                'SPACINGS
                'VALP GIVES THE RELATIVE POSITION OF ALL 20 SUPPORT CANDIDATE ANGLES ALONG THE WALE
                'LVALP(1...nmp) AND #VALP<20 LIMIT TO RECORD THIS POSITION
                '----------------------------------------------------------
                'IMPROVE THE LITTERAR FOR NEW LIST FORMING
                '   ALGORITHM:  REQUIREMENT: ADJACENT SPACING OF 2.15 BETWEEN TOP AND SIDE
                '               COEF(c) INDICATES MOST INTERIOR POINT SEPARATION COEFFICIENT
                '               SPACING(s) INDICATES SEPARATION BETWEEN AXIAL STRUTS
                '               PROFILE:                                                             H=N1*L1+2*C*L1+C*L1B+N2*L2+2*C*L2+C*L2B
                '               SINGLE STRUT NEEDED PER FACE (I.E. SMIN<=L<2.5SMIN) SO L1=c=L21 AS POSSIBLE
                '               SINGLE AXIAL STRUT AT ENDS
                '               ASSUME THAT BETWEEN V1..V2 THE FOLLOWING ALGORITHM IS APPLICABLE
                '               H=N*s+2*c*s+c*s
                'IMPROVEMENT MADE ON 26/02:2015
                If Smin > 0 Then
                    If Lmax <= Smin Then
                        Return Nothing
                    End If
                End If
                If Lmax <= Shor Then Return Nothing
                ' SminFree is 1.25 Shor, the gap that must be exceeded before points are added
                ' between two entries; Shor 4 gives 5.
                Dim SminFree As Double = 1.25 * Shor 'MINIMUM FREE SPACING BETWEEN FREE CENTRAL SUPPORTS
                Dim SminEdge As Double = Smin
                ' Int truncates, so the default edge distance is a whole number: Shor 5 gives 2,
                ' and Shor 4 gives 1 (from 1.6).
                If Smin < 0 Then SminEdge = Int(0.4 * Shor)
                Dim centPT As New List(Of Double)
                centPT.AddRange(ValP)
                Dim nEnd As Integer = ValP.Count - 1
                'MAKE SURE THAT END POSITION IS CORRECTLY IDENTIFIED
                'CASE 2.
                Dim ptSup As List(Of Double) = New List(Of Double)
                ' Right edge points are added only when the end entry holds no strut. ValP(nEnd -
                ' 1) is the entry just before the end.
                If POS.EndPosHasStrut = False Then ptSup = AddCandidateToRightEdge(Lmax, ValP(nEnd - 1), Shor, SminEdge)
                If ptSup IsNot Nothing Then
                    centPT.InsertRange(nEnd, ptSup)
                End If
                centPT.Sort()
                'AT THIS STAGE WE ONLY HAVE INTERVALS OF VALUES DISTANT BY S>=SIMIN
                'ADD CENTRAL POINTS
                If nEnd >= 3 Then
                    ' Only gaps between interior entries are filled here, which needs at least
                    ' four entries. Gaps touching the first or last entry are left to the edge
                    ' routines.
                    Dim ic As Integer
                    For ic = nEnd - 2 To 1 Step -1
                        Dim tList = New List(Of Double)
                        tList = AddCandidateToCenterPoints(ValP(ic + 1), ValP(ic), Shor, SminFree)
                        If tList IsNot Nothing Then
                            centPT.InsertRange(ic + 1, tList)
                        End If
                    Next
                    centPT.Sort()
                End If
                'INCLUDE SUPPORT POINTS IF NECESSARY
                Dim ptSup_begin = New List(Of Double)
                If POS.StartPosHasStrut() = False Then
                    ' Once the list is sorted, centPT(1) is the first value after 0. The left edge
                    ' fill works back from that point.
                    ptSup_begin = AddCandidateToLeftEdge(Lmax, centPT(1), Shor, SminEdge)

                End If
                If ptSup_begin IsNot Nothing Then
                    If ptSup_begin.Count > 0 Then
                        ' The left edge routine returns points in decreasing order. Reversing them
                        ' and the final Sort keep the list ascending.
                        ptSup_begin.Reverse()
                        centPT.InsertRange(1, ptSup_begin)
                    End If
                End If
                centPT.Sort()
                Return centPT
            End Function
            ''' <summary>
            ''' Worked numbers with Shor 5 and SminEdge 2: startX1 0 and Lmax 14 give 5 and 10.
            ''' startX1 8 and Lmax 12 give only 10, the point SminEdge short of the end.
            ''' </summary>
            Public Shared Function AddCandidateToRightEdge(ByRef Lmax As Double, ByRef startX1 As Double, ByRef Shor As Double, ByRef SminEdge As Double) As List(Of Double)

                'CENTPT IS THE INITIAL LIST OF SELECTED POINTS ON WALER (FREE AND SUPPORTED POINTS ARE SAMED)
                'SHOR IS THE OPTIMAL HORIZONTAL SPACING DH
                'SFREE IF THE MINIMUM SPACING BETWEEN FREE SUPPORT POINTS
                'SMAX IS THE MAXIMUM SPACING BETWEEN FREE SUPPORT POINTS
                '------------------------------------------------------------
                'IMPROVE THE LITTERAR FOR NEW LIST FORMING
                '   ALGORITHM:  REQUIREMENT: ADJACENT SPACING OF 2.15 BETWEEN TOP AND SIDE
                '               COEF(c) INDICATES MOST INTERIOR POINT SEPARATION COEFFICIENT
                '               SPACING(s) INDICATES SEPARATION BETWEEN AXIAL STRUTS
                '               PROFILE:                                                             H=N1*L1+2*C*L1+C*L1B+N2*L2+2*C*L2+C*L2B
                '               SINGLE STRUT NEEDED PER FACE (I.E. SMIN<=L<2.5SMIN) SO L1=c=L21 AS POSSIBLE
                '               SINGLE AXIAL STRUT AT ENDS
                '               ASSUME THAT BETWEEN V1..V2 THE FOLLOWING ALGORITHM IS APPLICABLE
                '               H=N*s+2*c*s+c*s
                '               ITER 1 USING C=1.5 ALL DEFAULT LOCATIONS DEFINED UNTIL THE CENTRAL AXIAL STRUTS
                'START X1 remains the position of the last valid point that led to a valid hor distance between hor and central struct
                Dim XPos As List(Of Double)
                XPos = New List(Of Double)
                Dim LimL = startX1 'LIMIT ON LEFT

                ' No point is added when the remaining span leaves no room beyond SminEdge from
                ' the end.
                Dim LimR = Lmax 'LIMIT ON RIGHT
                'CH..CKING IF THE SETUP ADDS A CENTRAL STRUT
                'WALE EDGE DISTANCE IS ASSUMED TO BE OPTIMAL DISTANCE
                'IS CHECKED OF INTERNAL
                If LimR - SminEdge <= LimL Then Return Nothing
                'ELSE CHECD SFREE IF L>=2S(FREE)
                If LimL + Shor > LimR And LimL + SminEdge < LimR - SminEdge Then
                    ' If one full spacing would overshoot the end but there is room, a single
                    ' point is placed SminEdge from the end.
                    XPos.Add(LimR - SminEdge)
                    Return XPos
                Else
                    Dim nL As Double = LimL
                    Dim nR As Double = nL + Shor
                    ' Steps by Shor from startX1. A step landing within SminEdge of the end is
                    ' pulled back to LimR - SminEdge, provided that still leaves SminEdge from the
                    ' previous point.
                    Do Until nL >= LimR
                        If nR < LimR - SminEdge Then
                            XPos.Add(nR)
                        ElseIf nR >= LimR - SminEdge And nL + SminEdge <= LimR - SminEdge Then
                            XPos.Add(LimR - SminEdge)
                            nL = LimR - SminEdge
                        End If
                        nR += Shor
                        nL = nR
                    Loop
                    Return XPos
                End If

            End Function
            ''' <summary>
            ''' Mirror of the right edge routine, stepping down from startX towards 0. With Shor 5
            ''' and SminEdge 2, startX 13 gives 8 and 3, and startX 12 gives 7.
            ''' </summary>
            Public Shared Function AddCandidateToLeftEdge(ByRef Lmax As Double,
                                               ByRef startX As Double,
                                               ByRef Shor As Double,
                                               ByRef SminEdge As Double) As List(Of Double)

                'CENTPT IS THE INITIAL LIST OF SELECTED POINTS ON WALER (FREE AND SUPPORTED POINTS ARE SAMED)
                'SHOR IS THE OPTIMAL HORIZONTAL SPACING DH
                'SFREE IF THE MINIMUM SPACING BETWEEN FREE SUPPORT POINTS
                'SMAX IS THE MAXIMUM SPACING BETWEEN FREE SUPPORT POINTS
                '------------------------------------------------------------
                'IMPROVE THE LITTERAR FOR NEW LIST FORMING
                '   ALGORITHM:  REQUIREMENT: ADJACENT SPACING OF 2.15 BETWEEN TOP AND SIDE
                '               COEF(c) INDICATES MOST INTERIOR POINT SEPARATION COEFFICIENT
                '               SPACING(s) INDICATES SEPARATION BETWEEN AXIAL STRUTS
                '               PROFILE:                                                             H=N1*L1+2*C*L1+C*L1B+N2*L2+2*C*L2+C*L2B
                '               SINGLE STRUT NEEDED PER FACE (I.E. SMIN<=L<2.5SMIN) SO L1=c=L21 AS POSSIBLE
                '               SINGLE AXIAL STRUT AT ENDS
                '               ASSUME THAT BETWEEN V1..V2 THE FOLLOWING ALGORITHM IS APPLICABLE
                '               H=N*s+2*c*s+c*s
                '               ITER 1 USING C=1.5 ALL DEFAULT LOCATIONS DEFINED UNTIL THE CENTRAL AXIAL STRUTS
                'START X1 remains the position of the last valid point that led to a valid hor distance between hor and central struct
                Dim XPos As List(Of Double)
                XPos = New List(Of Double)
                Dim LimL = 0.0 'LIMIT ON LEFT
                ' When startX is already within SminEdge of 0, nothing is added.
                Dim LimR = SminEdge  'LIMIT ON RIGHT
                'CHECKING THE SETUP ADDS A CENTRAL STRUT
                'WALE EDGE DISTANCE IS ASSUMED TO BE OPTIMAL DISTANCE
                'IS CHECKED OF INTERNAL
                If startX <= LimR Then Return Nothing
                'ELSE CHECD SFREE IF L>=2S(FREE)
                If startX - Shor < LimL And startX - SminEdge > LimR Then
                    XPos.Add(LimR)
                    Return XPos
                Else
                    Dim nL As Double = startX
                    Dim nR As Double = nL - Shor

                    Do Until nL <= LimL
                        If nR > LimR Then
                            XPos.Add(nR)
                        ElseIf nR <= LimR And nL - SminEdge >= LimR Then
                            XPos.Add(LimR)
                            nL = LimR
                        End If
                        nR += -Shor
                        nL = nR
                    Loop
                    Return XPos
                End If

            End Function
            ''' <summary>
            ''' Fills the gap between two existing entries with evenly spaced points. For example,
            ''' startX 6, LimR 18 and Shor 5 give CInt(12 / 5) = 2 points, at 10 and 14.
            ''' </summary>
            Public Shared Function AddCandidateToCenterPoints(ByRef LimR As Double,
                                                               ByRef startX As Double,
                                                                  ByRef Shor As Double,
                                                                  ByRef Smax As Double) As List(Of Double)
                'DETERMINES A POSSIBLE STRUT OFFSET LIST ON A GIVEN WALE
                'MAINTAINS CF=FC2=0.4DH
                'LPOS(N,CF=FC2=0.4DH SIZES AS ROOM ARE NEEDED O SET <TO0.4DH SO SORT FROM LARGEST
                'AT LEAST THREE SPACES ARE OFFERED WHEN POSSIBLE
                'SPACING ON WALER WILL VARY IN THE RANGE 1DH<=S<=1.4DH
                'THE LISTPOS(I IS A 20-ITEM LIST AND LPOS LISTS THE m=0...nMAX NO OF POSSIBLE STRUT
                'SPACINGS
                'VALP GIVES THE RELATIVE POSITION OF ALL 20 SUPPORT CANDIDATE ANGLES ALONG THE WALE
                'LVALP(1...nmp) AND #VALP<20 LIMIT TO RECORD THIS POSITION
                '----------------------------------------------------------
                Dim XPos = New List(Of Double)
                'SMAX IS THE MEASURED DISTANCE BETWEEN THE PTLEFT AND PTRIGHT
                'IMPROVE THE LITTERAR FOR NEW LIST FORMING
                '   ALGORITHM:  REQUIREMENT: ADJACENT SPACING OF 2.15 BETWEEN TOP AND SIDE
                '               COEF(c) INDICATES MOST INTERIOR POINT SEPARATION COEFFICIENT
                '               SPACING(s) INDICATES SEPARATION BETWEEN AXIAL STRUTS
                '               PROFILE:                                                             H=N1*L1+2*C*L1+C*L1B+N2*L2+2*C*L2+C*L2B
                '               SINGLE STRUT NEEDED PER FACE (I.E. SMIN<=L<2.5SMIN) SO L1=c=L21 AS POSSIBLE
                '               SINGLE AXIAL STRUT AT ENDS
                '               ASSUME THAT BETWEEN V1..V2 THE FOLLOWING ALGORITHM IS APPLICABLE
                '               H=N*s+2*c*s+c*s
                '               ITER 1 USING C=1.5 ALL DEFAULT LOCATIONS DEFINED UNTIL THE CENTRAL AXIAL STRUTS
                Dim L As Double = startX
                ' Gaps not larger than Smax, which the caller passes as SminFree, are left empty.
                If LimR - L <= Smax Then Return Nothing
                'LEFT DISTANCE CHECK
                Dim DB = LimR - L
                ' CInt rounds to the nearest whole number with ties to even, so 12.5 / 5 gives 2,
                ' not 3.
                Dim DBmax As Integer = CInt(DB / Shor)
                Dim K As Integer
                Dim XB As Double
                For K = 1 To DBmax
                    ' These points are rounded to one decimal, unlike the three decimals used
                    ' elsewhere in this file.
                    XB = Math.Round(startX + (DB) * K / (DBmax + 1), 1)
                    XPos.Add(XB)
                Next K
                Return XPos
            End Function
            ''' <summary>
            ''' Needs at least three wales. Every pair is tested, then the last and first wales
            ''' again in that order. Returns False when no corner is found.
            ''' </summary>
            Public Shared Function ExamineWalersForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep) As Boolean
                If iWL1 Is Nothing Then Return False
                If iWL1.Count <= 2 Then Return False
                Dim NWLs As Integer = iWL1.Count - 1
                For i1 = 0 To NWLs - 1
                    For i2 = i1 + 1 To NWLs
                        If WL(iWL1(i1)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(i2)), NN, NV, WP, P3, -1) Then
                            Return True
                        End If
                    Next i2
                Next i1
                If WL(iWL1(NWLs)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(0)), NN, NV, WP, P3, -1) Then Return True
            End Function
            Public Shared Sub SetWalersSettingsForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep)
                If iWL1 IsNot Nothing Then
                    If iWL1.Count > 2 Then
                        Dim NWLs As Integer = iWL1.Count - 1
                        For i1 = 0 To NWLs - 1
                            For i2 = i1 + 1 To NWLs
                                If WL(iWL1(i1)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(i2)), NN, NV, WP, P3, -1) Then
                                    SetReEntrantCornerWaleSettings(WL(iWL1(i1)), WL(iWL1(i2)), NN, NV, WP)
                                End If
                            Next i2
                        Next i1
                        If WL(iWL1(NWLs)).WallSegmentFormsReentrantCorner(WL, False, WL(iWL1(0)), NN, NV, WP, P3, -1) Then
                            SetReEntrantCornerWaleSettings(WL(iWL1(NWLs)), WL(iWL1(0)), NN, NV, WP)
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Marks the meeting ends of two wales with -3. The last two arguments fill bS2 and
            ''' then bS1; each flag picks the start (True) or the end index of its own wale.
            ''' </summary>
            Public Shared Sub SetReEntrantCornerWaleSettings(ByRef w1 As WaleSegment,
                                                         ByRef w2 As WaleSegment,
                                                         ByRef NN As List(Of NODE),
                                                         ByRef NV As List(Of NODE_VAR),
                                                         ByRef WP As List(Of WallPerimeter))
                Dim bS1, bS2 As Boolean
                w1.GetAngleBetweenMatchingWales(Nothing, w2, NN, NV, WP, False, bS2, bS1)
                If bS1 Then
                    w1.StartWalerIndex = -3
                Else
                    w1.EndWalerIndex = -3
                End If
                If bS2 Then
                    w2.StartWalerIndex = -3
                Else
                    w2.EndWalerIndex = -3
                End If

            End Sub
        End Class
        Public Class WallPerimeterWiz

            ''' <summary>
            ''' Order matters: the model is refreshed, wall items and bracing lines are made,
            ''' anchors are placed on those items, and the items are renamed last.
            ''' </summary>
            Public Shared Sub GenerateWallItemsAndBracingLinesAndAnchors(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWallSecIndx As Integer, ByRef WLSEC() As Wall, ByRef DSindx As Integer, ByRef WPindex As Integer, ByRef P3 As Project3D_Deep, Optional CheckIfSupportIsTieback As Boolean = True)
                P3.UpdateWallSectionsInModel()
                P3.UpdateWallPerimetersInModel()
                'added 2018 (to definitively refresh all elements)
                GenerateWallItemsAndBracingLines(WP, DS, WallIndex, MyWallSecIndx, WLSEC, DSindx, P3)
                AddGroundAnchorsOnWallBracingLinesOnWallItems(WP, DS, WallIndex, WPindex, P3, CheckIfSupportIsTieback)
                RenameWallItemsInPerimeter(WP, P3.DxLinkWrap, True, "P", "S")
            End Sub
            Public Shared Sub GenerateWallItemsAndBracingLines(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWallSecIndx As Integer, ByRef WLSEC() As Wall, ByRef DSindx As Integer, ByRef P3 As Project3D_Deep)
                If WP.SEGS.Count = 0 Then Exit Sub

                Dim myD As Integer
                Dim ltemp = New List(Of Integer)
                ' A wall with no support gets no items or bracing lines.
                myD = DS.ListOfSupportsAtWallWithoutStages(WallIndex, True).Count
                If myD = 0 Then Exit Sub
                'FOR EVERY WALL SEGMENT, GENERATE A SET OF WALL ITEMS AND ASSIGN IT BRACING LINES
                For i = 0 To WP.SEGS.Count - 1
                    WP.SEGS(i).DSindex = DSindx
                    WP.SEGS(i).WallIndex = WallIndex
                    WP.SEGS(i).SetBracingLinesFromDS(WP, P3.DesignSections, P3.NODES, P3.NODES_VAR, P3)
                    ' Every segment uses the same section, WLSEC(MyWallSecIndx).
                    GenerateWallItemsForWallSegment(WP.SEGS(i), P3, WLSEC(MyWallSecIndx), WP)
                Next i
            End Sub
            Public Shared Sub GenerateWallItemsForWallPerimeter(ByRef WP As WallPerimeter,
                                                                ByRef P3 As Project3D_Deep,
                                                                ByRef WALLSEC As Wall)

                For Each mySEG As WallSegment In WP.SEGS
                    GenerateWallItemsForWallSegment(mySEG, P3, WALLSEC, WP)
                Next

            End Sub
            Public Shared Sub GenerateWallItemsForWallPerimeter(ByRef WP As WallPerimeter, ByRef P3 As Project3D_Deep, ByRef WALLSEC() As Wall, ByVal SetSingleSections As Boolean)

                For Each mySEG As WallSegment In WP.SEGS
                    GenerateWallItemsForWallSegment(mySEG, P3, WALLSEC(mySEG.WallSectionIndex), WP, SetSingleSections)
                Next
            End Sub
            ''' <summary>
            ''' Rebuilds the items of one segment. The single section setting returns before the
            ''' model update.
            ''' </summary>
            Public Shared Sub GenerateWallItemsForWallSegment(ByRef WSEG As WallSegment, ByRef P3 As Project3D_Deep, ByRef WALLSEC As Wall, ByRef WP As WallPerimeter, Optional ByVal SetSingleSection As Boolean = False)
                Dim TEMPmySEGW As WallSegmentDx = WSEG.GetSegmentDx(P3)
                Dim sKey As String = WALLSEC.Tag
                TEMPmySEGW.useSingleSection = SetSingleSection
                TEMPmySEGW.ItemList.Clear()
                If TEMPmySEGW.useSingleSection = True Then
                    TEMPmySEGW.SetSingleSection(sKey)
                    Exit Sub
                Else
                    If WALLSEC.WallType = WSECtype.DIAPHRAGM Then
                        ' Diaphragm walls use AutoComplete_DK with half the section's S.
                        TEMPmySEGW.AutoComplete_DK(sKey, True, True, WALLSEC.S / 2)
                        TEMPmySEGW.useSingleSection = False
                        WSEG.UseIndividualElements = True
                        ' The items are stored as a serialized clone, so later changes to
                        ' TEMPmySEGW do not reach WSEG.Items.
                        WSEG.Items = Utilities.XML.CloneThroughSerialization(TEMPmySEGW)
                    Else
                        WSEG.UseIndividualElements = True
                        TEMPmySEGW.AutoComplete(sKey, True, True)
                        TEMPmySEGW.useSingleSection = False
                        WSEG.Items = Utilities.XML.CloneThroughSerialization(TEMPmySEGW)
                    End If
                End If
                'UPDATE MODEL ITEM LISTS
                Dim mySEGS As New List(Of WallSegment)
                mySEGS.Add(WSEG)
                P3.UpdateWallSegmentsInModel(mySEGS, WP, P3)
                TEMPmySEGW = WSEG.GetSegmentDx(P3) 'UPDATES THE DX AFTER UPDATE ITEM LIST AT WALL SEGMENT LEVE


            End Sub
            ''' <summary>
            ''' Each bracing line j of a segment is paired with support ltemp(j), so a segment needs
            ''' no more bracing lines than supports. Anchors are named by row letter plus a count
            ''' that runs over all segments: row 0 gives A1, A2, and row 1 gives B1.
            ''' </summary>
            Public Shared Sub AddGroundAnchorsOnWallBracingLinesOnWallItems(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWPindex As Integer, ByRef P3 As Project3D_Deep, Optional CheckIfSupportIsTieback As Boolean = False)
                Dim ltemp As List(Of Integer)
                ltemp = New List(Of Integer)
                ltemp = DS.ListOfSupportsAtWallWithoutStages(WallIndex, True)
                If ltemp.Count = 0 Then Exit Sub
                Dim nAnch = New List(Of Integer)
                For j = 0 To ltemp.Count - 1
                    nAnch.Add(0)
                Next j
                Dim NstagesMax As Integer = DS.GetNumberOfStages
                For i = 0 To WP.SEGS.Count - 1
                    For j = 0 To WP.SEGS(i).BracingLines.Count - 1
                        Dim myStage As Integer
                        myStage = DS.GetSupportFirstStage(DS.Supports(ltemp(j)))
                        Dim OKtieback As Boolean = True
                        If CheckIfSupportIsTieback = True Then
                            If DS.Supports(ltemp(j)).Type <> SupportType.GroundAnchor Then OKtieback = False
                        End If
                        ' A support with a negative first stage gets no anchors. With
                        ' CheckIfSupportIsTieback set, only ground anchor supports get them.
                        If myStage >= 0 And OKtieback = True Then
                            Dim AN1 As Integer = P3.Anchors3D.Count
                            GroundAnchor.AddGroundAnchorRowOnWallItemsBracingLine(P3.Anchors3D, WP.SEGS(i).BracingLines(j), WP.SEGS(i), MyWPindex, i, NstagesMax, myStage, P3)
                            Dim AN2 As Integer = P3.Anchors3D.Count
                            For k = AN1 To AN2 - 1
                                nAnch(j) += 1
                                P3.Anchors3D(k).Name = ChrW(65 + j) & CStr(nAnch(j))
                            Next
                        End If
                    Next
                Next i
            End Sub
            ''' <summary>
            ''' Counters run over the whole perimeter, so after sorting items by position the names
            ''' continue from one segment to the next. Single section segments only get new
            ''' prefixes. With NameSecondary False, secondary items share the main counter.
            ''' </summary>
            Public Shared Sub RenameWallItemsInPerimeter(ByRef WP As WallPerimeter, dxWrapper As DxLinkWrapperClass, ByRef NameSecondary As Boolean, ByRef PrefixMain As String, ByRef PrefixSec As String)

                Dim wPerimeterDx = dxWrapper.internalProject.CurrentModel.GetWallPerimeter(WP.Tag)
                If wPerimeterDx Is Nothing Then Exit Sub
                Dim PILENdx As Integer = 1
                Dim PILESdx As Integer = 1

                For Each multiSpans In wPerimeterDx.WallSegments
                    UpdateSegmentPrefixes(multiSpans, PrefixMain, PrefixSec)
                    If multiSpans.useSingleSection Then

                    Else
                        multiSpans.SortItemListByPosition()
                        For Each element In multiSpans.ItemList
                            If element.isSecondary And NameSecondary Then
                                element.Name = multiSpans.itemSecondaryKeyManager.getNameForIndex(PILESdx)
                                PILESdx += 1
                            Else
                                element.Name = multiSpans.itemKeyManager.getNameForIndex(PILENdx)
                                PILENdx += 1
                            End If

                        Next
                    End If
                Next

            End Sub
            Public Shared Sub UpdateSegmentPrefixes(ByVal seg As WallSegmentDx, ByRef prefixMain As String, ByRef prefixSecondary As String)

                If seg IsNot Nothing Then

                    seg.SetPrefixes(prefixMain, prefixSecondary)
                End If
            End Sub

        End Class
        Public Class Surface3Dtool
            ''' <summary>
            ''' Rebuilds Zuser of S3 from the distinct start elevations of the anchors on perimeter
            ''' iWP, each lowered by DELTA_EL, with FINAL_EL as the last level. Optionally resets
            ''' the anchor activations to follow those levels.
            ''' </summary>
            Public Shared Sub RegenFromAnchorLevelsInWallPerimeter(ByRef WP As WallPerimeter,
                                                            ByRef iWP As Integer,
                                                            ByRef A3 As List(Of Anchor3D),
                                                            ByRef S3 As Surface3D,
                                                            ByRef DELTA_EL As Double,
                                                            ByRef FINAL_EL As Double,
                                                            ByRef P3 As Project3D_Deep,
                                                            Optional ResetAnchorActivations As Boolean = True)
                '------------------ DEFINE LIST OF ANCHORS ATTACHED TO TARGET PERIMETER
                '    'STORE INDEXES OF ALL ANCHROS ATTACHED TO PERIMETER
                'CALCULATE THE MINIMUM ANCHOR ELEVATION (Y COORDINATE_ALL ANGLES)

                '------------------ MODIFYING ANCHORS ON THE WALL PERIMETER
                'MODIFY y3 COORDINATES OF ALL PRESTRESSED ANCHOR POINTS
                '----------------------------DEFINE LIST OF UNIQUE ELEVATIONS
                'REPOSITION THE SURCHARGE (NODE) DEFINITIONS ON THE

                If A3.Count = 0 Then Exit Sub
                Dim iAnchorsOnPerimeter = New List(Of Integer)
                For i = 0 To A3.Count - 1
                    If GroundAnchor.GetWallPerimeterIndex(A3(i), P3) = iWP Then
                        iAnchorsOnPerimeter.Add(i)
                    End If
                Next i

                Dim N = iAnchorsOnPerimeter.Count - 1
                If N < 0 Then Exit Sub
                Dim Lelev(N) As Double
                If iAnchorsOnPerimeter.Count = 0 Then Exit Sub
                For i = 0 To iAnchorsOnPerimeter.Count - 1
                    Lelev(i) = A3(iAnchorsOnPerimeter(i)).GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)(0).Z
                Next i
                Array_removeDuplicate(Lelev)
                Array_Sort(Lelev, True)
                ' N becomes the index of FINAL_EL, which is appended after the sorted levels. Only
                ' the levels before it are lowered by DELTA_EL.
                N = Lelev.GetUpperBound(0) + 1
                ReDim Preserve Lelev(N)
                Lelev(N) = FINAL_EL
                'CREATE BEGINING OF MODEL SO Zsup ORGINAL IS REPLACED
                For i = 0 To N - 1
                    Lelev(i) = Lelev(i) - DELTA_EL
                Next i
                ' Frame results are marked stale because the levels change.
                P3.Frame3DisCalculated = False 'reset results
                'UPDATE TOTAL NUMBER OF INSERTIONS (SUCCIONS) SECTIONS
                'REPLACES OLD USER AUGMENTED SECTION NUMBERS BY MINIMUM OF 1
                ReDim Preserve S3.Zuser(0)
                ' Zuser(0) and IsActive(0) are kept; everything after them is rebuilt.
                ReDim Preserve S3.IsActive(0)
                Dim NEXP As Integer = 0


                ' Every level except the last is entered twice. Levels e1, e2 and FINAL_EL give
                ' Zuser = [kept, e1, e1, e2, e2, FINAL_EL] and NEXP = 5.
                For i = 0 To N
                    NEXP += 1
                    ReDim Preserve S3.Zuser(NEXP)
                    ReDim Preserve S3.IsActive(NEXP)
                    S3.Zuser(NEXP) = Lelev(i)
                    S3.IsActive(NEXP) = True
                    If i < N Then
                        NEXP += 1
                        ReDim Preserve S3.Zuser(NEXP)
                        ReDim Preserve S3.IsActive(NEXP)
                        S3.Zuser(NEXP) = Lelev(i)
                        S3.IsActive(NEXP) = True
                    End If
                Next i
                If ResetAnchorActivations Then
                    For i = 0 To iAnchorsOnPerimeter.Count - 1
                        Dim ia = iAnchorsOnPerimeter(i)
                        ' ReDim without Preserve clears every stage to False before the new
                        ' activation is set.
                        ReDim A3(ia).IsActive(NEXP)
                    Next i
                    For i = 1 To NEXP - 1
                        For j = 0 To iAnchorsOnPerimeter.Count - 1
                            Dim ia = iAnchorsOnPerimeter(j)
                            ' SetActive is called with the stage after each level lying below the
                            ' anchor start. An anchor at 10 with Zuser(1) at 9.5 gives
                            ' SetActive(2, NEXP).
                            If A3(ia).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3) > S3.Zuser(i) Then
                                A3(ia).SetActive(i + 1, NEXP)
                            End If
                        Next j
                    Next i
                End If

            End Sub
        End Class
    End Class
End Module
