' Estimates building size, labels and tabulates damage costs per building and stage, and places
' buildings on the ground surface. The drawing routines map each building's AveLocation to screen
' pixels through GraphSetting and read costs from WallDamageSummary and DamageStageCosts. The
' ground routines build a triangulated terrain once and move every building so its base sits on
' it, keeping BaseEL equal to the applied shift. The ranking and table routines pass building
' indices rather than objects. Perimeter generation chains wall end nodes into one
' counter-clockwise outline.
Imports HelixPile.CalnotoCad
Imports ValriLix.Dtm
Imports ZedGraph

Partial Module MOD_ExtrudedStructure
    Partial Class ExtrudedStructure
        ''' <summary>Returns the total estimated building floor area estimated by dividing the base area with height per floor.</summary>
        Public Function ReturnTotalEstimatedBuildingFloorArea() As Double
            ' Before computing, TopEL is reset to the highest Z of VertProj when any vertical
            ' projection nodes exist, so this call also updates TopEL. Example: base 200, TopEL
            ' 12, BaseEL 0, BasementH 3 gives height 15; with Hfloor 3 the result is 200*15/3 =
            ' 1000.
            Dim Adesign As Double
            Dim ABase As Double = ReturnBaseArea()
            Dim Height As Double
            If VertProj.Count > 0 Then
                TopEL = VertProj(0).Z
                For Each V As NODE In VertProj
                    TopEL = Math.Max(TopEL, V.Z)
                Next
            End If
            Height = TopEL - BaseEL + BasementH
            ' A zero or negative floor height cannot be divided by, so the base area alone stands
            ' in for the floor area.
            If Hfloor > 0 Then
                Adesign = ABase * Height / Hfloor
            Else
                Adesign = ABase
            End If
            Return Adesign
        End Function
        ''' <summary>
        ''' Draws each building's cost label and then one project-wide summary box; yT1 is passed by
        ''' reference and pushed down so later text lands below the box.
        ''' </summary>
        Public Shared Sub DrawCostAtStageAllBuildings(ByRef g As Graphics, ByRef BL As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep, ByRef MyG As GraphSetting, ByRef iST As Integer, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yT1 As Integer)
            Dim MaxStringCharacters As Double
            Dim B As BuildingDamageCostProfile
            '##########################################################################
            'Draw Costs

            If ((BL.Count = 0) And (P3.UtilityLines.Count = 0)) Then Exit Sub
            ' An analysis mode of 0 means no damage cost analysis, so nothing is drawn.
            If P3.BuildingDamageCostAnalysis.AnalysisMode = 0 Then Exit Sub
            MaxStringCharacters = 6
            ' Labels are assumed 6 characters wide in metric units and 10 in English feet units.
            If P3.GeneralInfo.UnitSystem = eUnitSystem.English_StandardFeet Then MaxStringCharacters = 10
            B = BuildingDamageCostProfile.GetByTag(P3.BuildingDamageCostAnalysis.ProfileTag, P3.BuildingDamageCostProfiles)
            If B IsNot Nothing Then
                ' Per-building labels are skipped when they would be too cramped: with 6
                ' characters the scale must be at least 5 pixels per unit, with 10 characters at
                ' least 3.
                If MaxStringCharacters * MyG.ScaleX >= 30 Then
                    For Each BSE As ExtrudedStructure In BL
                        BSE.DrawCostAtStage(g, MyG, iST, MyBrush, MyFont, B.CurrencyDescribe, Xo, Yo, B.AreaUnits)
                    Next
                End If
                If P3.BuildingDamageSummary.TotalCostAverageMax > 0 Then
                    Dim MYsTRING As String = B.CurrencyDescribe & " " & CStr(Math.Round(P3.BuildingDamageSummary.TotalCostAverageMax, 2)) & ": Total average cost" & vbCrLf
                    MYsTRING &= B.CurrencyDescribe & " " & CStr(Math.Round(P3.BuildingDamageSummary.TotalCost95percentMax, 2)) & ": Total 95% cost" & vbCrLf
                    ' The summary is centred horizontally at the midpoint of the plotted X range.
                    Dim XX As Single = CSng(Xo + MyG.ScaleX * (MyG.Xmax - MyG.Xmin) / 2)
                    Dim myWhiteB As New SolidBrush(Color.FromArgb(235, Color.LightGray))

                    MODgraphs.DrawCenterTextAt(g, MYsTRING, MyFontLarge, Brushes.Black, XX, 60 + yT1, myWhiteB)
                    myWhiteB.Dispose()
                    yT1 += 60
                End If
            End If
        End Sub
        Public Sub DrawCostAtStage(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef iST As Integer, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef UnitCurrency As String, ByRef Xo As Integer, ByRef Yo As Integer, ByRef UnitArea As String)
            Dim MYsTRING As String
            Dim iC As Integer
            Dim XC, YC As Integer
            ' A building with no average cost gets no label at all.
            If WallDamageSummary.TotalCostAverageMax = 0 Then Exit Sub
            MYsTRING = ""

            ' Stages past the last stored one are clamped to the last; with no stored stage costs
            ' iC becomes -1 and an empty label is drawn.
            iC = Math.Min(iST, DamageStageCosts.Count - 1)
            If iC < 0 Then GoTo PLOTMstring
            Select Case BuildingDamageCostAnalysisSettings.ContourResults
                Case BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost, BuildingDamageCostAnalysisSettings.ContourResults_None
                    MYsTRING = UnitCurrency & " " & Math.Round(WallDamageSummary.TotalCostAverageMax, 2)
                    If WallDamageSummary.TotalCostAverageMax <> DamageStageCosts(iC).TOTAL_AVERAGE_COST Then
                        MYsTRING &= vbCrLf
                        MYsTRING &= "(" & UnitCurrency & " " & Math.Round(DamageStageCosts(iC).TOTAL_AVERAGE_COST, 2) & ")@STG"
                    End If
                Case BuildingDamageCostAnalysisSettings.ContourResults_Cost_Average
                    MYsTRING = Math.Round(WallDamageSummary.UnitAreaCostAverage, 2) & " " & UnitCurrency & "/" & UnitArea
                    If WallDamageSummary.UnitAreaCostAverage <> DamageStageCosts(iC).COST_AVERAGE Then
                        MYsTRING &= vbCrLf
                        MYsTRING &= "(" & Math.Round(DamageStageCosts(iC).COST_AVERAGE, 2) & " " & UnitCurrency & "/" & UnitArea & ")@STG"
                    End If
                Case BuildingDamageCostAnalysisSettings.ContourResults_Cost_95
                    MYsTRING = Math.Round(WallDamageSummary.UnitAreaCost95percent, 2) & " " & UnitCurrency & "/" & UnitArea
                    If WallDamageSummary.UnitAreaCost95percent <> DamageStageCosts(iC).COST_95_PERCENT Then
                        MYsTRING &= vbCrLf
                        MYsTRING &= "(" & Math.Round(DamageStageCosts(iC).COST_95_PERCENT, 2) & " " & UnitCurrency & "/" & UnitArea & ")@STG"
                    End If
                Case BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost_95
                    MYsTRING = UnitCurrency & " " & Math.Round(WallDamageSummary.TotalCost95percentMax, 2)
                    If WallDamageSummary.TotalCost95percentMax <> DamageStageCosts(iC).TOTAL_95_COST Then
                        MYsTRING &= vbCrLf
                        MYsTRING &= "(" & UnitCurrency & " " & Math.Round(DamageStageCosts(iC).TOTAL_95_COST, 2) & ")@STG"
                    End If
                Case BuildingDamageCostAnalysisSettings.ContourResults_DamageCategory
                    ' The damage category shows only the maximum index, never a per-stage value.
                    MYsTRING = "CAT. " & WallDamageSummary.DamageIndexMax
            End Select

PLOTMstring:
            ' World to screen: with X 110, Xmin 100, ScaleX 2 and Xo 50 the label starts at pixel
            ' 70; Y is flipped from Ymax so larger Y draws higher on screen.
            XC = Xo + (AveLocation.X - MyG.Xmin) * MyG.ScaleX
            YC = Yo + (MyG.Ymax - AveLocation.Y) * MyG.ScaleY
            g.DrawString(MYsTRING, MyFont, MyBrush, XC, YC)
        End Sub

        Public Shared Sub ApplyDamageModeToList(ByRef L As List(Of ExtrudedStructure), ByRef ValMode As Integer)
            For Each S As ExtrudedStructure In L
                S.DamageAnalysisMode = ValMode
            Next
        End Sub
        ''' <summary>
        ''' Returns Nothing for a negative stage or when no stage costs exist; any stage past the
        ''' end yields the last stored stage, e.g. stage 9 with 4 stored gives index 3.
        ''' </summary>
        Public Function ReturnWallDamageCostAtStage(ByRef MyN As Integer) As BuildingDamageCost
            If MyN < 0 Then Return Nothing
            If DamageStageCosts.Count = 0 Then Return Nothing
            Dim LastN As Integer = DamageStageCosts.Count - 1
            Return DamageStageCosts(Math.Min(LastN, MyN))
        End Function
        ''' <summary>
        ''' Builds a terrain model from the first surface's topo points and drops each building onto
        ''' it; without topo points it falls back to a flat ground level.
        ''' </summary>
        Public Shared Sub SetBuildingsForTopoAtGround(ByRef B As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)
            Dim nDTM As sDtm
            Dim bTopo As Boolean
            If P3.Surfaces3D IsNot Nothing Then
                If P3.Surfaces3D(0).TopoPoints IsNot Nothing Then
                    If P3.Surfaces3D(0).TopoPoints.Points IsNot Nothing Then
                        nDTM = New sDtm
                        ' Initialize, import and Triangulate must run in this order before any
                        ' triangle search or interpolation on the model.
                        Call nDTM.Initialize()
                        Call nDTM.importFromTopoPoints(P3.Surfaces3D(0).TopoPoints.Points)
                        Call nDTM.Triangulate()
                        For Each Bs As ExtrudedStructure In B
                            Call Bs.MoveBuildingForTopoAtGround(nDTM)
                        Next
                        bTopo = True
                    End If
                End If
            End If
            ' Fallback uses the first user elevation of the first surface as level ground for all
            ' buildings.
            If Not bTopo AndAlso P3.Surfaces3D IsNot Nothing Then
                Dim ELgr As Double = P3.Surfaces3D(0).Zuser(0)
                For Each Bs As ExtrudedStructure In B
                    Call Bs.MoveBuildingToNewEL(ELgr)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Shifts the whole building vertically so BaseEL matches the ground found from the terrain
        ''' triangles; if no ground point is found the building is left where it is.
        ''' </summary>
        Public Sub MoveBuildingForTopoAtGround(ByRef nDTM As sDtm)
            Dim VtoSearch As New ValriLix.Dtm.sDtmVertexL
            Dim TFmin As Double
            Dim BFIND As Boolean
            ' Without walls only the ground at the building centre is used.
            If Me.Walls.Count = 0 Then
                VtoSearch.x = AveLocation.X
                VtoSearch.y = AveLocation.Y
                Dim TF As List(Of ValriLix.Dtm.sDtmTriangleL) = nDTM.FindTriangleContainingPointInRange(VtoSearch, True, nDTM.VertexSearchRange)
                If TF IsNot Nothing Then
                    If TF.Count > 0 Then
                        Dim FT As Double = nDTM.InterpolatePointElevationInTriangle(VtoSearch.x, VtoSearch.y, TF(0).id)
                        Dim DZ As Double = FT - BaseEL
                        ' MoveElevations receives the difference, so BaseEL must be updated after
                        ' it, not before, or the shift would read as zero.
                        Call Me.MoveElevations(DZ)
                        BaseEL = FT
                        Return
                    End If
                End If
            Else
                ' With walls the lowest ground among the centre and every wall foot is used, so
                ' the base never sits above the terrain at any of those points.
                VtoSearch.x = AveLocation.X
                VtoSearch.y = AveLocation.Y
                Dim TF As List(Of ValriLix.Dtm.sDtmTriangleL) = nDTM.FindTriangleContainingPointInRange(VtoSearch, True, nDTM.VertexSearchRange)
                If TF IsNot Nothing Then
                    If TF.Count > 0 Then
                        TFmin = nDTM.InterpolatePointElevationInTriangle(VtoSearch.x, VtoSearch.y, TF(0).id)
                        BFIND = True
                    End If
                End If
                For Each W As ExtrudedWall In Me.Walls
                    Dim VW As New ValriLix.Dtm.sDtmVertexL
                    VW.x = W.Foot.x
                    VW.y = W.Foot.y
                    TF = nDTM.FindTriangleContainingPointInRange(VW, True, nDTM.VertexSearchRange)
                    If TF IsNot Nothing Then
                        If TF.Count > 0 Then
                            Dim FT As Double = nDTM.InterpolatePointElevationInTriangle(VW.x, VW.y, TF(0).id)
                            ' The first elevation found seeds the minimum, whether from the centre
                            ' or from a wall foot.
                            If Not BFIND Then TFmin = FT
                            BFIND = True
                            TFmin = Math.Min(TFmin, FT)
                        End If
                    End If
                Next
                If Not BFIND Then Return
                ' Example: BaseEL 10 and lowest ground 8.5 give DZ -1.5, lowering every elevation
                ' by 1.5.
                Dim DZ As Double = TFmin - BaseEL
                Call Me.MoveElevations(DZ)
                BaseEL = TFmin
            End If
        End Sub
        ''' <summary>
        ''' Same shift as the terrain version but to a given level: BaseEL 10 moved to 12 raises
        ''' every elevation by 2.
        ''' </summary>
        Public Sub MoveBuildingToNewEL(ByRef ELground As Double)
            Dim DZ As Double = ELground - BaseEL
            Call MoveElevations(DZ)
            BaseEL = ELground
        End Sub
        ''' <summary>
        ''' Returns indices into L ordered by TotalCostAverageMax, highest first, optionally cut to
        ''' the first MaxNumber entries; L itself is not reordered.
        ''' </summary>
        Public Shared Function ReturnListOfMaxCost(ByRef L As List(Of ExtrudedStructure), Optional ByRef MaxNumber As Integer = -1) As List(Of Integer)
            Dim SortedL As New List(Of Integer)
            Dim SortedSize As New List(Of Double)
            Dim I As Integer
            Dim J As Integer
            For I = 0 To L.Count - 1
                SortedL.Add(I)
                SortedSize.Add(L(I).WallDamageSummary.TotalCostAverageMax)
            Next
            ' Exchange sort moving cost and index together. Example: costs [5, 9, 7] end as
            ' indices [1, 2, 0]; with MaxNumber 2 the result is [1, 2].
            If L.Count > 1 Then
                For I = 0 To L.Count - 2
                    For J = I + 1 To L.Count - 1
                        If SortedSize(I) < SortedSize(J) Then
                            SwapValues(SortedSize(I), SortedSize(J))
                            SwapValues(SortedL(I), SortedL(J))
                        End If
                    Next
                Next
            End If
            ' A MaxNumber of zero or below keeps every index.
            If MaxNumber > 0 Then
                If SortedL.Count > MaxNumber Then SortedL.RemoveRange(MaxNumber, SortedL.Count - MaxNumber)
                SortedL.TrimExcess()
            End If
            Return SortedL
        End Function
        ''' <summary>
        ''' Builds a string table indexed (column, row) with 8 columns; rows 0 and 1 are headings
        ''' and each index in iL, such as those from ReturnListOfMaxCost, fills one data row from
        ''' row 2 on.
        ''' </summary>
        Public Shared Function GenerateDamageSummaryTableListOfBuildings(ByRef L As List(Of ExtrudedStructure), ByRef iL As List(Of Integer), ByRef MyI As ProjectInformation, ByRef CT As COST) As String(,)
            Dim NumBuildings As Integer = iL.Count
            ' VB upper bounds are inclusive, so this allocates 8 columns and NumBuildings+2 rows,
            ' exactly headings plus data.
            Dim myTable(7, NumBuildings + 1) As String
            Dim iRow As Integer
            Dim iC As Integer
            Dim MD As BuildingDamageAssessmentMethods
            'Table heading (row 0 & 1)
            iRow = 0
            myTable(0, iRow) = "Structure" '"Structure"
            myTable(1, iRow) = "x" 'x (RD)
            myTable(2, iRow) = "y" 'y
            myTable(3, iRow) = "Hor." 'Hor
            myTable(4, iRow) = GREEK_DELTA & ".z" 'DZ
            myTable(5, iRow) = "Damage" 'Damage
            myTable(6, iRow) = "Est. Cost" 'Cost
            myTable(7, iRow) = "Est. Cost" 'Cost

            iRow += 1
            myTable(0, iRow) = "Name" 'Name
            myTable(1, iRow) = "(" & MyI.UnitL & ")" 'x (RD)
            myTable(2, iRow) = "(" & MyI.UnitL & ")" 'y (RD)
            myTable(3, iRow) = GREEK_Epsilon & ".h" 'Hor kh
            myTable(4, iRow) = MyI.UnitD 'DZ mm
            myTable(5, iRow) = "Cat." 'Damage
            ' Unit cost heading is currency per squared length unit.
            myTable(6, iRow) = CT.CUR.DES & "/" & MyI.UnitL & "2" 'Cost Euro/m2
            myTable(7, iRow) = CT.CUR.DES 'Cost Euro

            'Table data
            For iC = 0 To iL.Count - 1

                'Name
                iRow += 1
                myTable(0, iRow) = L(iL(iC)).Name

                'x (RD)
                myTable(1, iRow) = Math.Round(L(iL(iC)).AveLocation.X, 0)

                'y (RD)
                myTable(2, iRow) = Math.Round(L(iL(iC)).AveLocation.Y, 0)

                'Hor kh
                myTable(3, iRow) = Math.Round(L(iL(iC)).WallDamageSummary.eH, 6)

                'DZmax mm
                myTable(4, iRow) = Math.Round(L(iL(iC)).WallDamageSummary.DZmax * MyI.ConvLD, MyI.RoundDX)

                'Damage
                If L(iL(iC)).WallDamageSummary.DamageIndexMax > 0 Then
                    ' Only a positive damage index gets a category description; zero or below
                    ' leaves a single blank.
                    MD = New BuildingDamageAssessmentMethods
                    myTable(5, iRow) = MD.ReturnDamageCatDescribe(L(iL(iC)).WallDamageSummary.DamageIndexMax)
                Else
                    myTable(5, iRow) = " "
                End If

                'Cost
                myTable(6, iRow) = Math.Round(L(iL(iC)).WallDamageSummary.UnitAreaCostAverage, 1)
                myTable(7, iRow) = Math.Round(L(iL(iC)).WallDamageSummary.TotalCostAverageMax, 1)

            Next iC
            Return myTable
        End Function
        ''' <summary>Returns the height ( TopEL - BaseEL + BasementH )</summary>
        Public Function ReturnHeight() As Double
            Return TopEL - BaseEL + BasementH
        End Function
        ''' <summary>
        ''' Chains wall end nodes into one perimeter outline, removes repeats, orders it
        ''' counter-clockwise and by default expresses it relative to AveLocation and BaseEL.
        ''' </summary>
        Public Function GeneratePerimeterNodes(Optional ByVal ReferenceToAverageLocation As Boolean = True) As List(Of MitaRen.Vertex)
            Dim Nodes As New List(Of MitaRen.Vertex)
            Dim iConnectedWalls As New List(Of Integer)
            Dim Match1 As Boolean
            Dim Match2 As Boolean

            '1. Loop through walls and search if two walls contain the same node so as to take one wall as first node and the next one as second node of perimeter
            For I = 0 To Walls.Count - 2
                For J = I + 1 To Walls.Count - 1
                    If Walls(I).MatchesWall2(Walls(J), Match1, Match2) Then
                        iConnectedWalls.Add(I) : iConnectedWalls.Add(J)
                        Nodes.Add(New MitaRen.Vertex() With {.x = Walls(I).NN1.X, .y = Walls(I).NN1.Y, .z = Walls(I).NN1.Z})
                        Nodes.Add(New MitaRen.Vertex() With {.x = Walls(I).NN2.X, .y = Walls(I).NN2.Y, .z = Walls(I).NN2.Z})
                        If Walls(I).MyStartMatchesWall1AtEnd(Walls(J)) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(J).NN1.X, .y = Walls(J).NN1.Y, .z = Walls(J).NN1.Z}
                            If Nodes.Contains(PerimNode) Then
                                Exit For
                            Else
                                Nodes.Insert(0, PerimNode)
                                Exit For
                            End If
                        End If
                        If Walls(I).MyStartMatchesWall2AtStart(Walls(J)) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(J).NN2.X, .y = Walls(J).NN2.Y, .z = Walls(J).NN2.Z}
                            If Nodes.Contains(PerimNode) Then
                                Exit For
                            Else
                                Nodes.Insert(0, PerimNode)
                                Exit For
                            End If
                        End If
                        If Walls(I).MyEndMatchesWall2AtStart(Walls(J)) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(J).NN2.X, .y = Walls(J).NN2.Y, .z = Walls(J).NN2.Z}
                            If Nodes.Contains(PerimNode) Then
                                Exit For
                            Else
                                Nodes.Add(PerimNode)
                                Exit For
                            End If
                        End If
                        If Walls(I).MyEndMatchesWall2AtEnd(Walls(J)) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(J).NN1.X, .y = Walls(J).NN1.Y, .z = Walls(J).NN1.Z}
                            If Nodes.Contains(PerimNode) Then
                                Exit For
                            Else
                                Nodes.Add(PerimNode)
                                Exit For
                            End If
                        End If
                        ' Leaves the inner loop after the first match even when none of the four
                        ' end tests held.
                        Exit For
                    End If
                Next J
            Next I

            '2. Search for more walls to connect with Perimeter Nodes
            If Nodes.Count > 1 Then
                For IW = 0 To Walls.Count - 2
                    If iConnectedWalls.Contains(IW) Then Continue For
                    For JW = IW + 1 To Walls.Count - 1
                        If iConnectedWalls.Contains(JW) Then Continue For
                        If NodesMatchPlan(Nodes(0), Walls(JW).NN2, False) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(JW).NN1.X, .y = Walls(JW).NN1.Y, .z = Walls(JW).NN1.Z}
                            If Not Nodes.Contains(PerimNode) Then iConnectedWalls.Add(JW) : Nodes.Insert(0, PerimNode) : Exit For
                        End If
                        If NodesMatchPlan(Nodes(0), Walls(JW).NN1, False) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(JW).NN2.X, .y = Walls(JW).NN2.Y, .z = Walls(JW).NN2.Z}
                            If Not Nodes.Contains(PerimNode) Then iConnectedWalls.Add(JW) : Nodes.Insert(0, PerimNode) : Exit For
                        End If
                        If NodesMatchPlan(Nodes(Nodes.Count - 1), Walls(JW).NN2, False) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(JW).NN1.X, .y = Walls(JW).NN1.Y, .z = Walls(JW).NN1.Z}
                            If Not Nodes.Contains(PerimNode) Then iConnectedWalls.Add(JW) : Nodes.Add(PerimNode) : Exit For
                        End If
                        If NodesMatchPlan(Nodes(Nodes.Count - 1), Walls(JW).NN1, False) Then
                            Dim PerimNode As New MitaRen.Vertex() With {.x = Walls(JW).NN2.X, .y = Walls(JW).NN2.Y, .z = Walls(JW).NN2.Z}
                            If Not Nodes.Contains(PerimNode) Then iConnectedWalls.Add(JW) : Nodes.Add(PerimNode) : Exit For
                        End If
                    Next JW
                Next IW
            Else
                ' With no shared nodes found, the chain is too short to extend, so the start node
                ' of every wall is used in wall order.
                For iW = 0 To Walls.Count - 1
                    Nodes.Add(New MitaRen.Vertex() With {.x = Walls(iW).NN1.X, .y = Walls(iW).NN1.Y, .z = Walls(iW).NN1.Z})
                Next
            End If

            '3. Remove Duplicate Nodes
            ListRemoveDuplicates(Nodes)

            '4. Remove Last Node if repeated
            If Nodes.Count > 1 Then If NodesMatchPlan(Nodes(0), Nodes(Nodes.Count - 1), False) Then Nodes.RemoveAt(Nodes.Count - 1)

            '5. If List is Clockwise reverse list
            If Path_IsClockWise(Nodes) Then Nodes.Reverse()

            '6. If ReferenceToAverageLocation = true then reference to average location
            If ReferenceToAverageLocation Then
                For Each n In Nodes
                    n.x -= AveLocation.X : n.y -= AveLocation.Y : n.z -= BaseEL
                Next
            End If

            Return Nodes
        End Function
        ''' <summary>
        ''' nStages is untyped and CInt rounds, so the I &lt;= nStages test stops an extra stage:
        ''' with 2.6, CInt gives 3 but only stages 0 to 2 are checked.
        ''' </summary>
        Public Function ReturnListOfActiveStages(ByVal nStages) As List(Of Integer)
            Dim LL As New List(Of Integer)
            For I = 0 To CInt(nStages)
                If I <= nStages AndAlso IsActive(I) Then LL.Add(I)
            Next
            Return LL
        End Function
        ''' <summary>
        ''' Flags structures whose AveLocation matches an earlier one after rounding to whole units;
        ''' the later index is added per matching pair, so three coinciding structures 0, 1, 2 give
        ''' [1, 2, 2]. Lists of zero or one structure return Nothing, not an empty list.
        ''' </summary>
        Public Shared Function DuplicateStructures(ByRef L As List(Of ExtrudedStructure)) As List(Of Integer)
            Dim iDuplicate As List(Of Integer)
            If L.Count <= 1 Then Return Nothing
            iDuplicate = New List(Of Integer)
            For I = 0 To L.Count - 2
                For J = I + 1 To L.Count - 1
                    If Math.Round(L(I).AveLocation.X, 0) = Math.Round(L(J).AveLocation.X, 0) And Math.Round(L(I).AveLocation.Y, 0) = Math.Round(L(J).AveLocation.Y, 0) Then iDuplicate.Add(J)
                Next
            Next
            Return iDuplicate
        End Function
        ''' <summary>
        ''' A structure is near when its plan distance to the point is within its own Radius plus
        ''' MyRadius, i.e. the two circles touch or overlap.
        ''' </summary>
        Public Shared Function ListOfStructuresNearPoint(ByRef L As List(Of ExtrudedStructure), ByRef MyPT As NODE, ByRef MyRadius As Double) As List(Of Integer)
            Dim [iS] As New List(Of Integer)
            For i = 0 To L.Count - 1
                If Node_DistancePlan(L(i).AveLocation, MyPT) <= L(i).Radius + MyRadius Then [iS].Add(i)
            Next
            Return [iS]
        End Function
        ''' <summary>
        ''' Only floor triangles with plan coordinates are tested; the result is True when a polygon
        ''' vertex falls inside a floor triangle or a triangle vertex falls inside the polygon.
        ''' </summary>
        Public Function StructureIntersectsPolygon(ByRef MyPoly As sPolylineType) As Boolean
            For Each t As MeshTriangle In Me.Triangles
                If t.TYPE = eTriType.floor Then
                    If t.U IsNot Nothing AndAlso t.U.X IsNot Nothing Then
                        For Each xPt As sVertexType In MyPoly.vertex
                            If t.PointIsWithin(New Node3D() With {.X = xPt.x, .Y = xPt.y}) Then
                                Return True
                            End If
                        Next
                        For I = 0 To t.U.X.GetUpperBound(0)
                            If MyPoly.containsVertex(New sVertexType(t.U.X(I), t.U.Y(I), 0)) Then
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Every wall foot must lie inside the box; a structure with no walls counts as inside.
        ''' </summary>
        Public Function IsWithinBoxLimits(ByRef xMIN As Double, ByRef xMAX As Double, ByRef yMIN As Double, ByRef Ymax As Double) As Boolean
            For Each w As ExtrudedWall In Walls
                If Not w.Foot.IsWithinBoxLimits(xMIN, xMAX, yMIN, Ymax) Then
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Wall 3D footing ID. Starts from 1
        ''' </summary>
        ''' <param name="ID">The structure's main ID</param>
        ''' <param name="iFT">Footing index</param>
        Public Function ReturnFEM3DwallFootingID(ByRef ID As String, ByRef iFT As Integer) As String
            ' Example: ID "B7" with footing 1 gives "EXT_B7_1".
            Return "EXT_" & ID & "_" & CStr(iFT)
        End Function
        ''' <summary>
        ''' Returns every other structure whose rounded AveLocation equals that of structure i, or
        ''' Nothing when the list holds at most one structure.
        ''' </summary>
        Public Shared Function ListOfDuplicateStructures(ByRef i As Integer, ByRef L As List(Of ExtrudedStructure)) As List(Of Integer)
            Dim [iS] As List(Of Integer)
            If L.Count <= 1 Then Return Nothing
            [iS] = New List(Of Integer)
            For j = 0 To L.Count - 1
                If i <> j Then
                    If Math.Round(L(i).AveLocation.X, 0) = Math.Round(L(j).AveLocation.X, 0) And Math.Round(L(i).AveLocation.Y, 0) = Math.Round(L(j).AveLocation.Y, 0) Then [iS].Add(j)
                End If
            Next
            Return [iS]
        End Function
    End Class

End Module
