' The critical wall of one design section among those sharing the selected item's wall property.
Partial Module MOD_DesignSection
    ''' <summary>
    ''' Lists in VWI/VWE every wall (False) and wall element (True) of DS using the same wall property as the selected item
    ''' (a wall element's property read at stage MyN), as DetermineCriticalWallOrWallement does across sections. Among the
    ''' walls: O1box is the one with the largest |M| (MaxMoment, at stage O5box) and O3box the one with the largest stress
    ''' ratio STRmax/STRmaxM (MaxMoment3, at stage O3Ubox, the stage of its largest |M|). OK1/OK3 tell whether one was found;
    ''' otherwise the indices stay at the selected wall (0 for a wall element).
    ''' </summary>
    Public Sub DetermineCriticalWallOrWallementSingleDS(ByRef iW As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                        ByRef VWI As List(Of Integer), ByRef VWE As List(Of Boolean), ByRef MaxMoment As Double, ByRef O1box As Integer,
                                                        ByRef OK1 As Boolean, ByRef O3Ubox As Integer, ByRef MaxMoment3 As Double, ByRef O3box As Integer, ByRef OK3 As Boolean, ByRef O5box As Integer)
        If VWI Is Nothing Then VWI = New List(Of Integer)
        If VWE Is Nothing Then VWE = New List(Of Boolean)
        VWI.Clear() : VWE.Clear()
        MaxMoment = 0 : MaxMoment3 = 0 : OK1 = False : OK3 = False
        O1box = If(IsWallElementB, 0, iW) : O3box = O1box : O3Ubox = MyN : O5box = MyN
        Dim iWallIndex As Integer = If(IsWallElementB, DS.WallElements(iW).WallProperty(MyN), DS.MyWallIndex(iW))
        Dim nST As Integer = DS.GetNumberOfStages
        For ii As Integer = 0 To DS.GetNumberOfWalls
            If DS.MyWallIndex(ii) <> iWallIndex Then Continue For
            VWI.Add(ii) : VWE.Add(False)
            Dim R = DS.Staging(ii).Wres.RES
            Dim Mw As Double = -1, Sw As Integer = MyN
            If R.M IsNot Nothing Then
                For S As Integer = 0 To Math.Min(nST, R.M.GetUpperBound(1))
                    For iM As Integer = 0 To R.M.GetUpperBound(0)
                        If Math.Abs(R.M(iM, S)) > Mw Then Mw = Math.Abs(R.M(iM, S)) : Sw = S
                    Next
                Next
            End If
            If Mw > MaxMoment OrElse Not OK1 Then MaxMoment = Math.Max(Mw, 0) : O1box = ii : O5box = Sw : OK1 = True
            Dim STR As Double = Math.Max(R.STRmax, R.STRmaxM)
            If STR > MaxMoment3 OrElse Not OK3 Then MaxMoment3 = STR : O3box = ii : O3Ubox = Sw : OK3 = True
        Next
        For ii As Integer = 0 To DS.WallElements.Count - 1
            For S As Integer = 0 To nST
                If DS.WallElements(ii).WallProperty(S) = iWallIndex Then VWI.Add(ii) : VWE.Add(True) : Exit For
            Next
        Next
    End Sub
End Module
