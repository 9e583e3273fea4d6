' Critical wall searches for the steel-section redesign and for the shear reinforcement redesign.
Partial Module MOD_DesignSection
    ''' <summary>
    ''' Steel-section redesign: the wall of DS sharing the selected item's wall property with the largest stress
    ''' ratio (DetermineCriticalWallOrWallementSingleDS). MyMaxStaging is that wall's index, ETAhor its ratio and
    ''' Is_FS_Change tells whether it exceeds 1, so the section has to change.
    ''' </summary>
    Public Sub DetermineCriticalWallOrWallementSingleDSsteelSEC(ByRef iW As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                                ByRef VWI As List(Of Integer), ByRef VWE As List(Of Boolean), ByRef ETAhor As Double,
                                                                ByRef MyMaxStaging As Integer, ByRef Is_FS_Change As Boolean)
        Dim MaxM, MaxM3 As Double, O1, O3U, O3, O5 As Integer, OK1, OK3 As Boolean
        DetermineCriticalWallOrWallementSingleDS(iW, IsWallElementB, MyN, DS, VWI, VWE, MaxM, O1, OK1, O3U, MaxM3, O3, OK3, O5)
        MyMaxStaging = O3 : ETAhor = MaxM3 : Is_FS_Change = OK3 AndAlso ETAhor > 1
    End Sub

    ''' <summary>
    ''' Shear counterpart of the by-side DetermineCriticalWallOrWallement: over all design sections, the walls sharing
    ''' the selected item's wall property (listed with the wall elements in Item_Index/Item_DS/Item_IsWallElementB)
    ''' are scanned per stage and node; a positive shear is checked against VultL (left group *_L), a negative one
    ''' against VultR (right group). Ratio |V|/Vult; a zero capacity gives 100, chosen by the larger |V|. Each group
    ''' returns its ratio, design section, wall, element flag (always False: only walls carry the by-face
    ''' capacities) and stage; indices stay -1 when nothing is found (the right group then keeps the selected wall).
    ''' </summary>
    Public Sub DetermineCriticalWallOrWallementShear(ByRef iW As Integer, ByRef iD As Integer, ByRef IsWallElementB As Boolean, ByRef iNodeMaxV As Integer,
                                                     ByRef DS() As DesignSection, ByRef Item_Index() As Integer, ByRef Item_DS() As Integer, ByRef Item_IsWallElementB() As Boolean,
                                                     ByRef STRmax_L As Double, ByRef iDSmax_L As Integer, ByRef iWmax_L As Integer, ByRef isWallElementBmax_L As Boolean, ByRef iST_MaxL As Integer,
                                                     ByRef STRmax_R As Double, ByRef iDSmax_R As Integer, ByRef iWmax_R As Integer, ByRef isWallElementBmax_R As Boolean, ByRef iST_MaxR As Integer)
        STRmax_L = 0 : iDSmax_L = -1 : iWmax_L = -1 : isWallElementBmax_L = False : iST_MaxL = 0
        STRmax_R = 0 : iDSmax_R = -1 : iWmax_R = -1 : isWallElementBmax_R = False : iST_MaxR = 0
        Dim Vabs_L, Vabs_R As Double
        Dim iWallIndex As Integer = If(IsWallElementB, DS(iD).WallElements(iW).WallProperty(0), DS(iD).MyWallIndex(iW))
        Dim k As Integer = -1
        For i As Integer = 0 To DS.GetUpperBound(0)
            For ii As Integer = 0 To DS(i).GetNumberOfWalls
                If DS(i).MyWallIndex(ii) <> iWallIndex Then Continue For
                k += 1
                ReDim Preserve Item_Index(k), Item_DS(k), Item_IsWallElementB(k)
                Item_Index(k) = ii : Item_DS(k) = i : Item_IsWallElementB(k) = False
                Dim R = DS(i).Staging(ii).Wres.RES
                If R.VI Is Nothing Then Continue For
                For S As Integer = 0 To Math.Min(DS(i).GetNumberOfStages, R.VI.GetUpperBound(1))
                    For iM As Integer = 0 To R.VI.GetUpperBound(0)
                        Dim V As Double = R.VI(iM, S)
                        If R.VJ IsNot Nothing AndAlso Math.Abs(R.VJ(iM, S)) > Math.Abs(V) Then V = R.VJ(iM, S)
                        Dim Right As Boolean = V < 0
                        Dim Vu As Double = If(Right, R.VultR(iM, S), R.VultL(iM, S))
                        Dim Va As Double = Math.Abs(V)
                        Dim STR As Double = If(Vu = 0, 100, Va / Vu)
                        If Right Then
                            If (Vu = 0 AndAlso Va > Vabs_R) OrElse (Vu <> 0 AndAlso STR > STRmax_R) Then Vabs_R = Va : STRmax_R = STR : iDSmax_R = i : iWmax_R = ii : iST_MaxR = S
                        Else
                            If (Vu = 0 AndAlso Va > Vabs_L) OrElse (Vu <> 0 AndAlso STR > STRmax_L) Then Vabs_L = Va : STRmax_L = STR : iDSmax_L = i : iWmax_L = ii : iST_MaxL = S
                        End If
                    Next
                Next
            Next
            For ii As Integer = 0 To DS(i).WallElements.Count - 1
                For S As Integer = 0 To DS(i).GetNumberOfStages
                    If DS(i).WallElements(ii).WallProperty(S) = iWallIndex Then
                        k += 1
                        ReDim Preserve Item_Index(k), Item_DS(k), Item_IsWallElementB(k)
                        Item_Index(k) = ii : Item_DS(k) = i : Item_IsWallElementB(k) = True
                        Exit For
                    End If
                Next
            Next
        Next
        ' The caller reads the right group at once, so it falls back to the selected wall.
        If iDSmax_R < 0 Then iDSmax_R = iD : iWmax_R = If(IsWallElementB, 0, iW)
    End Sub
End Module
