' Works out shared x-axis ranges for pile result graphs and draws lateral analysis results for
' every footing of a design section that is active at a given stage. The first draw overload calls
' SetGraphSettingsAndAxTypesForALlFootings to build two parallel lists, one GraphSetting and one
' axis type per selected result flag. Each range spans the stage results of all piles in all
' footings. The second draw overload walks the active footings, drawing side wall results where
' they are used and each pile inside the Y window through DrawLateralAnalysisResults, then draws
' axial load reactions in a final pass. AdjustXaxisLimsForGraphSetting lets callers merge the
' stored ranges for one axis type into their own limits.
Partial Module MOD_DrawHelicalPileResults

    Public Class GraphSettingArrays
        Public MyGR() As GraphSetting
    End Class

    Partial Public Class DrawHelicalPileResults
        Public Const Axis_X As Integer = 0
        Public Const Axis_Y As Integer = 1
        Public Const Axis_Comb As Integer = 2

        ''' <summary>
        ''' Axis types reuse the graph enumeration's values, so an AxType entry can be compared
        ''' directly with graph members; the axial type is backed by graph.SkinFriction.
        ''' </summary>
        Public Const AxType_Pressures As Integer = graph.LateralSoilPressure
        Public Const AxType_Moment As Integer = graph.Moment
        Public Const AxType_Shear As Integer = graph.Shear
        Public Const AxType_Axial As Integer = graph.SkinFriction
        Public Const AxType_DX As Integer = graph.Displacement

        ''' <summary>
        ''' Lateral reaction display modes. The shared settings below start at LateralReact_NotShown
        ''' (0), and LateralReact_LocalXY (5) is declared further down, filling the gap before
        ''' VerticalReact (6).
        ''' </summary>
        Public Const LateralReact_NotShown As Integer = 0
        Public Const LateralReact_Total As Integer = 1
        Public Const LateralReact_BothXY As Integer = 2
        Public Const LateralReact_X As Integer = 3
        Public Const LateralReact_Y As Integer = 4
        Public Const VerticalReact As Integer = 6
        Public Shared ShowPileDirection As Boolean
        Public Shared ShowYYaxisType As Integer = LateralReact_NotShown
        Public Shared ShowOriginalMesh As Boolean
        Public Shared LateralReactionOnPlan As Integer = LateralReact_NotShown

        Public Shared SlabStripResultVisible As Integer = -1
        Public Shared ShowLocalReactions As Boolean = False
        Public Const LateralReact_LocalXY As Integer = 5
        Public Shared ShowSlabStrips As Boolean

        ''' <summary>
        ''' Rebuilds MyGR and AxType as parallel lists: position k of AxType names the result kind
        ''' whose x-range is held in MyGR(k). Both parameters are ByRef and reassigned with New, so
        ''' the caller's own list objects are replaced, not refilled. Flags are scanned in index
        ''' order, so list order follows flag numbers, with pressures for flag 0 ahead of moment for
        ''' flag 8, and so on.
        ''' </summary>
        Public Shared Sub SetGraphSettingsAndAxTypesForALlFootings(ByRef MyN As Integer,
                                                                   ByRef F As List(Of Footing),
                                                                   ByRef MyDrawResults() As Boolean,
                                                                   ByRef MyGR As List(Of GraphSetting),
                                                                   ByRef AxType As List(Of Integer),
                                                                   ByRef OptAxisType As Integer)


            MyGR = New List(Of GraphSetting)
            MyGR.Clear()
            AxType = New List(Of Integer)
            AxType.Clear()
            ' Only indices 0, 8, 9, 10, 42, 51 and 52 produce entries; any other true flag is
            ' ignored, and an all-false flag array leaves both lists empty.
            For i As Integer = 0 To MyDrawResults.GetUpperBound(0)
                If MyDrawResults(i) Then
                    Select Case i
                        ' Each true flag among 0, 51 and 52 adds its own pressures entry, so with
                        ' all three set AxType holds AxType_Pressures three times. Every one of
                        ' those entries is computed the same way, because the range routine checks
                        ' flags 51 and 52 itself.
                        Case 0, 51, 52  'pressures

                            Dim MyGR1 As New GraphSetting
                            Dim AX1 As Integer = AxType_Pressures
                            ' ResetInitVals is False, so the range widens from whatever Xmin and
                            ' Xmax a new GraphSetting starts with.
                            SetGraphSettingXscaleForAllFootings(MyN, F, AxType_Pressures, MyGR1, MyDrawResults, False, OptAxisType)
                            ' The type and the setting are added together to keep both lists the
                            ' same length, which AdjustXaxisLimsForGraphSetting relies on when it
                            ' indexes MyGR with AxType positions.
                            AxType.Add(AX1)
                            MyGR.Add(MyGR1)
                        Case 8  ' Moment
                            Dim MyGR1 As New GraphSetting
                            Dim AX1 As Integer = AxType_Moment
                            SetGraphSettingXscaleForAllFootings(MyN, F, AxType_Moment, MyGR1, MyDrawResults, False, OptAxisType)
                            AxType.Add(AX1)
                            MyGR.Add(MyGR1)
                        Case 9   ' Shear
                            Dim MyGR1 As New GraphSetting
                            Dim AX1 As Integer = AxType_Shear
                            SetGraphSettingXscaleForAllFootings(MyN, F, AxType_Shear, MyGR1, MyDrawResults, False, OptAxisType)
                            AxType.Add(AX1)
                            MyGR.Add(MyGR1)
                        Case 10  ' dx
                            Dim MyGR1 As New GraphSetting
                            Dim AX1 As Integer = AxType_DX
                            SetGraphSettingXscaleForAllFootings(MyN, F, AxType_DX, MyGR1, MyDrawResults, False, OptAxisType)
                            AxType.Add(AX1)
                            MyGR.Add(MyGR1)
                        Case 42  ' axial

                            Dim MyGR1 As New GraphSetting
                            Dim AX1 As Integer = AxType_Axial
                            SetGraphSettingXscaleForAllFootings(MyN, F, AxType_Axial, MyGR1, MyDrawResults, False, OptAxisType)
                            AxType.Add(AX1)
                            MyGR.Add(MyGR1)
                    End Select
                End If
            Next

        End Sub

        ''' <summary>
        ''' Widens MyGR.Xmin and MyGR.Xmax to cover the stage MyN results of every pile in every
        ''' footing of F. For each pile a ReturnMaxMin helper is handed HxE1 and HxT1, which then
        ''' feed the low and high bounds. Example: after a reset to 0, piles giving (-3, 5) and (-7,
        ''' 2) leave Xmin -7 and Xmax 5; because a reset starts both bounds at 0, the range then
        ''' always includes zero. An AxType matching no case leaves MyGR unchanged.
        ''' </summary>
        Public Shared Sub SetGraphSettingXscaleForAllFootings(ByRef MyN As Integer,
                                                              ByRef F As List(Of Footing),
                                                              ByRef AxType As Integer,
                                                              ByRef MyGR As GraphSetting,
                                                              ByRef MyDrawResults() As Boolean,
                                                              ByVal ResetInitVals As Boolean,
                                                              ByRef OptAxisType As Integer)
            If ResetInitVals Then
                MyGR.Xmax = 0
                MyGR.Xmin = 0
            End If

            Select Case AxType
                Case AxType_Pressures

                    Dim HxE1 As Double, HxT1 As Double
                    ' The base soil pressure range is always taken; the wave and flow ranges for
                    ' flags 51 and 52 are folded in afterward over the same piles.
                    For Each R As Footing In F
                        For Each P As FootingPile In R.Piles


                            ReturnMaxMinHreact(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), OptAxisType)
                            MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                            MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                        Next
                    Next
                    ' Flag 51 adds the Uwave results to the same pressure range, so pressure and
                    ' wave curves share one scale.
                    If MyDrawResults(51) Then
                        For Each R As Footing In F
                            For Each P As FootingPile In R.Piles


                                ReturnMaxMinUwave(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), OptAxisType)
                                MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                                MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                            Next
                        Next
                    End If
                    ' Flag 52 does the same for the Uflow results.
                    If MyDrawResults(52) Then
                        For Each R As Footing In F
                            For Each P As FootingPile In R.Piles


                                ReturnMaxMinUflow(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), OptAxisType)
                                MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                                MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                            Next
                        Next
                    End If
                Case AxType_Moment


                    Dim HxE1 As Double, HxT1 As Double
                    For Each R As Footing In F
                        For Each P As FootingPile In R.Piles
                            ' The moment range also depends on the Show_CapacityM value passed
                            ' through, so changing that setting can change the axis limits.
                            ReturnMaxMinMoment(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), Show_CapacityM, OptAxisType)


                            MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                            MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                        Next
                    Next
                Case AxType_Shear
                    Dim HxE1 As Double, HxT1 As Double
                    For Each R As Footing In F
                        For Each P As FootingPile In R.Piles
                            ReturnMaxMinShear(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), OptAxisType)
                            MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                            MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                        Next
                    Next
                Case AxType_Axial
                    Dim HxE1 As Double, HxT1 As Double
                    For Each R As Footing In F
                        For Each P As FootingPile In R.Piles
                            ' The axial range takes flag 37 of MyDrawResults in place of
                            ' OptAxisType.
                            ReturnMaxMinP(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN), MyDrawResults(37))
                            MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                            MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                        Next
                    Next
                Case AxType_DX
                    Dim HxE1 As Double, HxT1 As Double
                    For Each R As Footing In F
                        For Each P As FootingPile In R.Piles
                            ' The displacement range is taken without OptAxisType.
                            ReturnMaxMinDX(MyN, HxE1, HxT1, P.MyPile.MyRes.StressPoints(MyN))
                            MyGR.Xmax = Math.Max(MyGR.Xmax, HxT1)
                            MyGR.Xmin = Math.Min(MyGR.Xmin, HxE1)
                        Next
                    Next


            End Select
        End Sub

        ''' <summary>
        ''' Merges the x-ranges of every entry whose axis type equals AxTypeToMatch into valMin and
        ''' valMax, widening them but never narrowing them, and returns the position of the last
        ''' match. It returns -1 when MyGR is Nothing, empty, or has no matching entry, and in those
        ''' cases valMin and valMax are left untouched. Example: with AxType {Pressures, Moment,
        ''' Pressures} and ranges (-2,4), (0,9), (-5,1), matching Pressures turns valMin 0 and
        ''' valMax 0 into -5 and 4 and returns 2.
        ''' </summary>
        Public Shared Function AdjustXaxisLimsForGraphSetting(ByRef valMin As Double, ByRef valMax As Double, ByRef MyGR As List(Of GraphSetting), ByRef AxType As List(Of Integer), ByRef AxTypeToMatch As Integer) As Integer
            Dim ReturnIndex As Integer = -1
            If MyGR Is Nothing Then Return ReturnIndex

            If MyGR.Count = 0 Then Return -1
            ' Loops over AxType but reads MyGR(i), so both lists must have the same length and
            ' order.
            For i As Integer = 0 To AxType.Count - 1
                If AxType(i) = AxTypeToMatch Then
                    ReturnIndex = i
                    valMax = Math.Max(valMax, MyGR(i).Xmax)
                    valMin = Math.Min(valMin, MyGR(i).Xmin)
                End If
            Next
            Return ReturnIndex
        End Function


        ''' <summary>
        ''' Stops at once when the design section is not calculated. Otherwise it builds fresh graph
        ''' ranges for stage MyN over all footings and hands them to the full overload.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResultsPileCaps(ByRef g As Graphics, ByRef MyN As Integer,
                                                             ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                                             ByRef MyXo As Integer, ByRef MyYo As Integer,
                                                             ByRef Width1 As Double,
                                                             ByRef OffX As Double, ByRef DS As DesignSection, ByRef yMIND3D As Double, ByRef yMAX3D As Double, ByRef OptAxisType As Integer)
            If DS.IsCalculated = False Then Exit Sub
            Dim MyGR As New List(Of GraphSetting)
            Dim AxType As New List(Of Integer)
            SetGraphSettingsAndAxTypesForALlFootings(MyN, DS.Footings, MyDrawResults, MyGR, AxType, OptAxisType)

            DrawLateralAnalysisResultsPileCaps(g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, DS, yMIND3D, yMAX3D, MyGR, AxType, OptAxisType)
        End Sub
        ''' <summary>
        ''' Takes prebuilt MyGR and AxType lists, so ranges computed once can be reused across
        ''' calls.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResultsPileCaps(ByRef g As Graphics, ByRef MyN As Integer,
                                                             ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                                             ByRef MyXo As Integer, ByRef MyYo As Integer,
                                                             ByRef Width1 As Double, ByRef OffX As Double, ByRef DS As DesignSection, ByRef yMIND3D As Double, ByRef yMAX3D As Double, ByRef MyGR As List(Of GraphSetting), ByRef AxType As List(Of Integer), ByRef OptAxisType As Integer)

            ' Jumps to the end label when either the whole section or stage MyN is not calculated;
            ' DS.Stages(MyN) is only read once the section is known to be calculated.
            If DS.IsCalculated = True Then
                If DS.Stages(MyN).IsCalculated = False Then GoTo skipCalculated
            Else
                GoTo skipCalculated
            End If


            ' With no footings nothing is drawn, including axial loads.
            If DS.Footings.Count = 0 Then Exit Sub
            Dim flagDrawLoads As Boolean

            For i As Integer = 0 To DS.Footings.Count - 1
                Dim CurFooting As Footing = DS.Footings(i)
                With CurFooting
                    If .IsActive(MyN) Then

                        ' Becomes True once any footing is active at this stage and stays False
                        ' otherwise, which suppresses the axial load pass below.
                        flagDrawLoads = True
                        If .UseSideWalls Then
                            ' Wall results go first, so this footing's pile graphics are drawn
                            ' after them.
                            Call DrawWallResults.Draw_MyResults(MyN, g, MyXo, MyYo, Width1, DS, False, ModMain.MyFontMedium, ModMain.MyFontSmall, MyDrawResults, 100, yMIND3D, yMAX3D, CurFooting, MyG, -1)


                        End If
                        DrawLateralAnalysisResultsPileCapBase(g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, CurFooting, MyGR, AxType, yMIND3D, yMAX3D, OptAxisType)
                    End If


                End With
            Next
            ' Axial load reactions (flag 26) are drawn in a second pass after every footing's
            ' results. All active footings use the one scale from DetermineLoadDrawingScale.
            If MyDrawResults(26) And flagDrawLoads Then

                Dim LFact As Double = DetermineLoadDrawingScale(DS, MyN, MyG)
                For Each R As Footing In DS.Footings
                    If R.IsActive(MyN) Then
                        DrawAxialLoadReaction(g, MyN, MyG, MyXo, MyYo, R, LFact, yMIND3D, yMAX3D)
                    End If
                Next

            End If
skipCalculated:
        End Sub
        ''' <summary>
        ''' Draws each pile of footing R whose Y coordinate lies within yMIND3D to yMAX3D inclusive;
        ''' piles outside that window are skipped. The same MyGR and AxType ranges are passed to
        ''' every pile, so all piles are drawn to one scale.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResultsPileCapBase(ByRef g As Graphics, ByRef MyN As Integer,
                                                           ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                                           ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef R As Footing, ByRef MyGR As List(Of GraphSetting), ByRef AxType As List(Of Integer), ByRef yMIND3D As Double, ByRef yMAX3D As Double, ByRef OptAxisType As Integer)

            For j As Integer = 0 To R.Piles.Count - 1
                If R.Piles(j).MyPile.MyPile.Y >= yMIND3D And R.Piles(j).MyPile.MyPile.Y <= yMAX3D Then

                    DrawLateralAnalysisResults(g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, R.Piles(j).MyPile.MyPile, R.Piles(j).MyPile.MyRes, MyGR, AxType, OptAxisType)

                End If
            Next

        End Sub



    End Class
End Module
