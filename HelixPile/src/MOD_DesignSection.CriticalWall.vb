' Finds every wall and wall element, across all design sections, that shares the wall property of
' one chosen item, and picks the one with the highest utilisation. Both overloads first resolve
' the property index from the chosen item. They then scan normal walls through MyWallIndex and
' wall elements through WallProperty, appending each match to the caller's three parallel Item
' arrays at the same index k. The first overload compares stored maxima. The second derives ratios
' from moment and capacity arrays, kept separately for negative (R) and non-negative (L) moments,
' and also reports the stage. Any runtime error jumps to LREND, so results reflect the scan only
' as far as it got.
Imports System.Math

Partial Module MOD_DesignSection
    Public Sub DetermineCriticalWallOrWallement(ByRef iW As Integer, ByRef iD As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS() As MOD_DesignSection.DesignSection, ByRef Item_Index() As Integer, ByRef Item_DS() As Integer, ByRef Item_IsWallElementB() As Boolean, ByRef STRmax As Double, ByRef iDSmax As Integer, ByRef iWmax As Integer, ByRef isWallElementBmax As Boolean)
        Dim i, ii, S As Integer
        Dim iWallIndex As Integer
        ' Starting at 0 means only a positive ratio can set a winner; if none is found, iDSmax and
        ' iWmax stay -1 and isWallElementBmax stays False.
        STRmax = 0
        iDSmax = -1
        iWmax = -1
        isWallElementBmax = False
        ' On any error the remaining scan is skipped, and the outputs and Item arrays keep
        ' whatever was filled before the failure.
        On Error GoTo LREND  'N.B. use of goto, important later on
        ' A wall element's property is looked up per stage, so the stage MyN selects which
        ' property index the chosen element has.
        If IsWallElementB = False Then
            iWallIndex = DS(iD).MyWallIndex(iW)
        Else
            iWallIndex = DS(iD).WallElements(iW).WallProperty(MyN) 'Wall Elements are always stage wise!!!!!
        End If
        ' k is the last filled slot; each match grows all three Item arrays by one, so they stay
        ' the same length. With no match they are left exactly as the caller passed them.
        Dim k = -1
        For i = 0 To DS.GetUpperBound(0)
            ' The loop runs up to and including the value GetNumberOfWalls returns.
            For ii = 0 To DS(i).GetNumberOfWalls
                If DS(i).MyWallIndex(ii) = iWallIndex Then
                    k += 1
                    ReDim Preserve Item_Index(k)
                    ReDim Preserve Item_DS(k)
                    ReDim Preserve Item_IsWallElementB(k)
                    Item_Index(k) = ii
                    Item_DS(k) = i
                    Item_IsWallElementB(k) = False
                    ' Both STRmax and STRmaxM compete against the same running maximum, and the
                    ' strict > keeps the earlier item on ties.
                    If DS(i).Staging(ii).Wres.RES.STRmax > STRmax Then
                        iDSmax = i
                        iWmax = ii
                        isWallElementBmax = False
                        STRmax = DS(i).Staging(ii).Wres.RES.STRmax
                    End If
                    If DS(i).Staging(ii).Wres.RES.STRmaxM > STRmax Then
                        iDSmax = i
                        iWmax = ii
                        isWallElementBmax = False
                        STRmax = DS(i).Staging(ii).Wres.RES.STRmaxM
                    End If
                End If
            Next ii
            ' Sections without wall elements go straight to the next section.
            If DS(i).WallElements.Count = 0 Then Continue For 'staging loop
            For ii = 0 To DS(i).WallElements.Count - 1
                ' Each stage is matched separately, so an element whose property equals iWallIndex
                ' in three stages is appended three times with the same i and ii.
                For S = 0 To DS(i).GetNumberOfStages
                    If DS(i).WallElements(ii).WallProperty(S) = iWallIndex Then
                        k += 1
                        ReDim Preserve Item_Index(k)
                        ReDim Preserve Item_DS(k)
                        ReDim Preserve Item_IsWallElementB(k)
                        Item_Index(k) = ii
                        Item_DS(k) = i
                        Item_IsWallElementB(k) = True
                        ' The per-stage values STRmaxST(S) and STRmaxMST(S) of the matching stage
                        ' are compared, not one overall maximum of the element.
                        If DS(i).WallElements(ii).STRmaxST(S) > STRmax Then
                            iDSmax = i
                            iWmax = ii
                            isWallElementBmax = True
                            STRmax = DS(i).WallElements(ii).STRmaxST(S)
                        End If
                        If DS(i).WallElements(ii).STRmaxMST(S) > STRmax Then
                            iDSmax = i
                            iWmax = ii
                            isWallElementBmax = True
                            STRmax = DS(i).WallElements(ii).STRmaxMST(S)
                        End If
                    End If
                Next S
            Next ii
        Next i
LREND:
    End Sub
    Public Sub DetermineCriticalWallOrWallement(ByRef iW As Integer, ByRef iD As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS() As MOD_DesignSection.DesignSection, ByRef Item_Index() As Integer, ByRef Item_DS() As Integer, ByRef Item_IsWallElementB() As Boolean, ByRef STRmax_R As Double, ByRef iDSmax_R As Integer, ByRef iWmax_R As Integer, ByRef isWallElementBmax_R As Boolean, ByRef iST_MaxR As Integer, ByRef STRmax_L As Double, ByRef iDSmax_L As Integer, ByRef iWmax_L As Integer, ByRef isWallElementBmax_L As Boolean, ByRef iST_MaxL As Integer)
        Dim i, ii, S, iM As Integer
        Dim iWallIndex As Integer
        ' iST_MaxR and iST_MaxL are not reset here, so they keep the caller's values when no match
        ' sets them.
        STRmax_R = 0
        iDSmax_R = -1
        iWmax_R = -1
        isWallElementBmax_R = False
        STRmax_L = 0
        iDSmax_L = -1
        iWmax_L = -1
        isWallElementBmax_L = False
        Dim M As Double
        Dim Mult As Double
        Dim STR As Double
        ' Both start at 0 as Double locals; they hold the absolute moment of the current R and L
        ' winner.
        Dim Mabs_R, Mabs_L As Double
        On Error GoTo LREND  'N.B. use of goto, important later on
        If IsWallElementB = False Then
            iWallIndex = DS(iD).MyWallIndex(iW)
        Else
            iWallIndex = DS(iD).WallElements(iW).WallProperty(MyN) 'Wall Elements are always stage wise!!!!!
        End If
        Dim k = -1
        For i = 0 To DS.GetUpperBound(0)
            For ii = 0 To DS(i).GetNumberOfWalls
                If DS(i).MyWallIndex(ii) = iWallIndex Then
                    'add the entry:
                    k += 1
                    ReDim Preserve Item_Index(k)
                    ReDim Preserve Item_DS(k)
                    ReDim Preserve Item_IsWallElementB(k)
                    Item_Index(k) = ii
                    Item_DS(k) = i
                    Item_IsWallElementB(k) = False
                    ' do the search
                    For S = 0 To DS(i).GetNumberOfStages
                        ' iM runs over the first dimension of the moment array and S over the
                        ' second, so every stored moment of every stage is visited.
                        For iM = 0 To DS(i).Staging(ii).Wres.RES.M.GetUpperBound(0)
                            ' A negative moment is ranked against the R capacity MultR, and a zero
                            ' or positive moment against the L capacity MultL.
                            If DS(i).Staging(ii).Wres.RES.M(iM, S) < 0 Then
                                Mult = DS(i).Staging(ii).Wres.RES.MultR(iM, S)
                                M = Abs(DS(i).Staging(ii).Wres.RES.M(iM, S))
                                ' With zero capacity no ratio exists. The entry is ranked by
                                ' absolute moment and marked with STRmax_R = 100. For example, M =
                                ' -30 with MultR = 0 wins if 30 exceeds Mabs_R.
                                If Mult = 0 Then
                                    If M > Mabs_R Then
                                        Mabs_R = M 'store this as absolute
                                        iDSmax_R = i
                                        iWmax_R = ii
                                        isWallElementBmax_R = False ' this is found in a normal wall
                                        STRmax_R = 100
                                        iST_MaxR = S
                                    End If
                                Else
                                    ' For example, M = -30 with MultR = 20 gives STR = 1.5. After
                                    ' a zero-capacity hit has set 100, a ratio must exceed 100 to
                                    ' replace it. Because ratio hits also update Mabs_R, a later
                                    ' zero-capacity entry must exceed that moment.
                                    STR = M / Mult
                                    If STR > STRmax_R Then
                                        Mabs_R = M 'store this as absolute
                                        iDSmax_R = i
                                        iWmax_R = ii
                                        isWallElementBmax_R = False ' this is found in a normal wall
                                        STRmax_R = STR
                                        iST_MaxR = S
                                    End If
                                End If
                            Else 'left side
                                ' This is the mirror of the R branch: the same ranking rules
                                ' apply, but using MultL and the _L outputs.
                                Mult = DS(i).Staging(ii).Wres.RES.MultL(iM, S)
                                M = Abs(DS(i).Staging(ii).Wres.RES.M(iM, S))
                                If Mult = 0 Then
                                    If M > Mabs_L Then
                                        Mabs_L = M 'store this as absolute
                                        iDSmax_L = i
                                        iWmax_L = ii
                                        isWallElementBmax_L = False ' this is found in a normal wall
                                        STRmax_L = 100
                                        iST_MaxL = S
                                    End If
                                Else
                                    STR = M / Mult
                                    If STR > STRmax_L Then
                                        Mabs_L = M 'store this as absolute
                                        iDSmax_L = i
                                        iWmax_L = ii
                                        isWallElementBmax_L = False ' this is found in a normal wall
                                        STRmax_L = STR
                                        iST_MaxL = S
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Next ii
            If DS(i).WallElements.Count = 0 Then Continue For 'staging loop
            For ii = 0 To DS(i).WallElements.Count - 1
                ' Only the property at stage MyN is matched here, so each element is appended at
                ' most once. Its moments are still scanned over all stages below.
                If DS(i).WallElements(ii).WallProperty(MyN) = iWallIndex Then
                    'add the entry:
                    k += 1
                    ReDim Preserve Item_Index(k)
                    ReDim Preserve Item_DS(k)
                    ReDim Preserve Item_IsWallElementB(k)
                    Item_Index(k) = ii
                    Item_DS(k) = i
                    Item_IsWallElementB(k) = True

                    For S = 0 To DS(i).GetNumberOfStages
                        ' The row count comes from the first dimension of MI, while the moment and
                        ' capacities are read from MJ, MultR and MultL at the same row and stage.
                        For iM = 0 To DS(i).WallElements(ii).MI.GetUpperBound(0)
                            ' The sign of the MJ moment decides the side, as it does for normal
                            ' walls.
                            If DS(i).WallElements(ii).MJ(iM, S) < 0 Then
                                Mult = DS(i).WallElements(ii).MultR(iM, S)
                                M = Abs(DS(i).WallElements(ii).MJ(iM, S))
                                If Mult = 0 Then
                                    If M > Mabs_R Then
                                        Mabs_R = M 'store this as absolute
                                        iDSmax_R = i
                                        iWmax_R = ii
                                        isWallElementBmax_R = True ' this is found in a wall element
                                        STRmax_R = 100
                                        iST_MaxR = S
                                    End If
                                Else
                                    STR = M / Mult
                                    If STR > STRmax_R Then
                                        Mabs_R = M 'store this as absolute
                                        iDSmax_R = i
                                        iWmax_R = ii
                                        isWallElementBmax_R = True ' this is found in a wall element
                                        STRmax_R = STR
                                        iST_MaxR = S
                                    End If
                                End If
                            Else 'left side
                                Mult = DS(i).WallElements(ii).MultL(iM, S)
                                M = Abs(DS(i).WallElements(ii).MJ(iM, S))
                                If Mult = 0 Then
                                    If M > Mabs_L Then
                                        Mabs_L = M 'store this as absolute
                                        iDSmax_L = i
                                        iWmax_L = ii
                                        isWallElementBmax_L = True ' this is found in a wall element
                                        STRmax_L = 100
                                        iST_MaxL = S
                                    End If
                                Else
                                    STR = M / Mult
                                    If STR > STRmax_L Then
                                        Mabs_L = M 'store this as absolute
                                        iDSmax_L = i
                                        iWmax_L = ii
                                        isWallElementBmax_L = True ' this is found in a wall element
                                        STRmax_L = STR
                                        iST_MaxL = S
                                    End If
                                End If
                            End If
                        Next
                    Next

                End If
            Next ii
        Next i
LREND:
        ' These lines also run after an error jump. The -1 sentinels are raised to 0, so "nothing
        ' found" returns section 0 and wall 0; only STRmax_R or STRmax_L still being 0 shows that
        ' no match was found.
        iDSmax_R = Max(iDSmax_R, 0)
        iWmax_R = Max(iWmax_R, 0)
        iDSmax_L = Max(iDSmax_L, 0)
        iWmax_L = Max(iWmax_L, 0)
    End Sub
End Module
