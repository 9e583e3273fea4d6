' Moves a design section to new project coordinates, builds MSE support summary tables and checks,
' finds surface surcharges at a given X, and produces warning texts. Most members read the shared
' Staging, Supports, Surcharges and ProjectInfo collections, and stages run from 0 to
' GetNumberOfStages() inclusive. The table builders return String(,) arrays indexed (column, row).
' Row 0 holds the headers and rows 1..NR hold the selected supports, which most builders sort with
' SortSupportElevationList. MoveToProjectXY edits the geometry and clears IsCalculated, so results
' read by the MSE members afterwards need a new calculation.
Imports HelixPile.MODprojectInfo.ProjectInformation
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        Public Name As String
        ''' <summary>
        ''' Overwritten by MoveToProjectXY, where the same angle also sets the Y offsets of walls 1
        ''' and up relative to wall 0.
        ''' </summary>
        Public AngleFromY As Double

        ''' <summary>
        ''' Set to False by MoveToProjectXY, so any geometry move marks stored results as out of
        ''' date.
        ''' </summary>
        Public IsCalculated As Boolean

        ''' <summary>
        ''' Its value 10 is the support type that the Select Case blocks below label Geotextile, so
        ''' adding it next to 8 and 9 selects all three MSE support types.
        ''' </summary>
        Public Const SurchargeMethod_Wedge_SoilThrustFirst As Integer = 10

        ''' <summary>
        ''' Shifts every object horizontally so that wall 0 lands on (xPROJ, yPROJ). Only piles and
        ''' walls also receive the vertical shift. Surcharges, soil zones, tunnels and layer lines
        ''' are moved with a zero Y. The arguments are ByRef but are only read.
        ''' </summary>
        Public Sub MoveToProjectXY(ByRef xPROJ As Double, ByRef yPROJ As Double, ByRef angleNEW As Double)

            ' The offsets must be taken from wall 0 before any loop moves it; computed after the
            ' Staging loop they would both be zero.
            Dim myDX As Double = xPROJ - Staging(0).MyWall.X
            Dim myDY As Double = yPROJ - Staging(0).MyWall.Y

            AngleFromY = angleNEW
            ProjectInfo.Right += myDX
            ProjectInfo.Left += myDX
            MyInfo.Right += myDX
            MyInfo.Left += myDX
            ' Example: wall 0 at (0, 0) moved to (10, 5) gives myDX = 10 and myDY = 5, and each
            ' pile and wall is shifted by exactly those amounts.
            For Each pll In PileSupports
                pll.MyPile.X += myDX
                pll.MyPile.Y += myDY
            Next
            For Each W In Staging
                W.MyWall.X += myDX
                W.MyWall.Y += myDY
                For Each SI In W.S
                    ' Stage contents take only the horizontal shift, through their own MoveDX.
                    SI.MoveDX(myDX)
                Next
            Next
            ' Walls are indexed 0..GetNumberOfWalls(), so this runs only when there is at least a
            ' second wall. It replaces the Y just shifted above with a position on a line through
            ' wall 0 at the new angle.
            If GetNumberOfWalls() > 0 Then
                For i = 1 To GetNumberOfWalls()
                    ' Example: with wall 0 now at (10, 5), wall 1 at X = 30 and
                    ' Math.Sin(RAD(angleNEW)) = 0.5, wall 1 gets Y = 5 + 20 * 0.5 = 15.
                    Staging(i).MyWall.Y = Staging(0).MyWall.Y + (Staging(i).MyWall.X - Staging(0).MyWall.X) * Math.Sin(RAD(angleNEW))
                Next
            End If


            For Each sPR In Surcharges
                Dim yPRO As Double = 0
                sPR.Move(myDX, yPRO)
            Next
            For Each ll In LineLoads
                ll.X += myDX
            Next
            For Each PR In PrescribedLoads
                PR.X += myDX
            Next
            For Each ML In MomentLoads
                ML.X += myDX
            Next

            For Each sc In StoneColumns
                ' Stone columns use a lowercase x member, unlike the other collections.
                sc.x += myDX
            Next

            For Each szONE In SoilZones
                Dim yPRO As Double = 0
                szONE.Move(myDX, yPRO)
            Next

            For Each sp In Supports
                sp.X += myDX
            Next
            For Each ti In TunnelInstances
                Dim myDY0 As Double = 0
                ti.Move(myDX, myDY0)
            Next

            For Each se In SupportElements
                ' Both end nodes move together, so the element keeps its length and orientation.
                se.StartNode.X += myDX
                se.EndNode.X += myDX
            Next
            For Each SR In SoilReinforcements
                SR.X += myDX
                ' All three X values are shifted, so the reinforcement's start, end and reference
                ' positions keep their spacing.
                SR.X1 += myDX
                SR.X2 += myDX
            Next

            For Each sLINE In LayerLines
                sLINE.Move(myDX, 0)
            Next

            IsCalculated = False
        End Sub

        ''' <summary>
        ''' Checks the UseWallAxial flag on every stage of wall 0 only. If any stage has it off, it
        ''' asks the user. On Yes it turns the flag on for every stage of every wall, and on No
        ''' nothing changes.
        ''' </summary>
        Public Sub AdjustForSteepSupportWithAsk()

            Dim allUseWallAxial As Boolean = True
            Dim jstg As Integer
            ' Exit For stops at the first stage without the flag; one such stage is enough to
            ' trigger the question.
            For jstg = 0 To GetNumberOfStages()
                If Staging(0).S(jstg).UseWallAxial = False Then
                    allUseWallAxial = False
                    Exit For
                End If
            Next jstg
            If allUseWallAxial = False Then
                Dim tempAsk As MsgBoxResult = MsgBox("For steep supports it is recommended to consider axial load on all stages. Would you like us to adjust this for all stages?", MsgBoxStyle.YesNo, MyProgName & ": Axial load on wall due to steep support")
                If tempAsk = vbYes Then
                    Dim iWall As Integer
                    For iWall = 0 To GetNumberOfWalls()
                        For jstg = 0 To GetNumberOfStages()
                            Staging(iWall).S(jstg).UseWallAxial = True
                        Next jstg
                    Next iWall
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds a single-stage table for wall Windex and stage MyN with one row per selected MSE
        ''' support. The columns are label with elevation, type, direct sliding FS, eccentricity and
        ''' eccentricity over total length. It returns Nothing when no support qualifies, so callers
        ''' must test for Nothing.
        ''' </summary>
        Public Function MSE_GenerateSummaryEccentricityFSdirect(ByRef Windex As Integer, ByRef MyN As Integer) As String(,)
            Dim lstSupportTypes1 As New List(Of Integer)
            lstSupportTypes1.Add(8)
            lstSupportTypes1.Add(9)
            lstSupportTypes1.Add(SurchargeMethod_Wedge_SoilThrustFirst)
            Dim SelectedSupportsIndex As New List(Of Integer)
            ' Supports of types 8, 9 and 10 are chosen through ReturnSupportList, using this
            ' stage's DR_Side. The order of the returned list is kept, and this table does not
            ' sort it.
            SelectedSupportsIndex = ReturnSupportList(Windex, lstSupportTypes1, MyN, True, False, Staging(Windex).S(MyN).DR_Side)
            If SelectedSupportsIndex Is Nothing Then
                Return Nothing
            ElseIf SelectedSupportsIndex.Count = 0 Then
                Return Nothing
            End If

            Dim NR As Integer = SelectedSupportsIndex.Count

            ' Five columns (0..4) and NR + 1 rows, because row 0 is reserved for the headers.
            Dim myTAB(4, 0 To NR) As String

            Dim ir As Integer = 0
            myTAB(0, ir) = "Support-EL"
            myTAB(1, ir) = "Type"
            myTAB(2, ir) = "FS.direct"
            myTAB(3, ir) = "Ecc (" & ProjectInfo.UnitL & ")"
            myTAB(4, ir) = "Ecc/L"
            For Each indx In SelectedSupportsIndex
                ir += 1
                ' The label joins the support index and its Z rounded to 3 decimals, for example
                ' "4: 12.5".
                myTAB(0, ir) = CStr(indx) & ": " & CStr(Math.Round(Supports(indx).Z, 3))
                Dim TypeTAB As String = "-"
                Select Case Supports(indx).Type
                    Case 9 : TypeTAB = "Geogrid"
                    Case 8 : TypeTAB = "Steelgrid"
                    Case 10 : TypeTAB = "Geotextile"
                End Select
                myTAB(1, ir) = TypeTAB
                ' A sliding FS of zero or less is treated as not calculated for this stage, and
                ' the three numeric cells are left as a single space.
                If Supports(indx).MSE_DirectFSsliding(MyN) > 0 Then
                    myTAB(2, ir) = Math.Round(Supports(indx).MSE_DirectFSsliding(MyN), 3)
                    myTAB(3, ir) = Math.Round(Supports(indx).MSE_Eccentricity(MyN), 3)
                    ' The eccentricity is divided by the full length Lfix + Lfree. Example: Ecc
                    ' 0.6 with Lfix 4 and Lfree 2 gives 0.6 / 6 = 0.1.
                    myTAB(4, ir) = Math.Round(Supports(indx).MSE_Eccentricity(MyN) / (Supports(indx).Lfix + Supports(indx).Lfree), 3)
                Else
                    myTAB(2, ir) = " "
                    myTAB(3, ir) = " "
                    myTAB(4, ir) = " "
                End If

            Next indx

            Return myTAB
        End Function

        ''' <summary>
        ''' Builds an envelope table over all stages for wall Windex. For each MSE support it gives
        ''' the section name, the governing static and seismic direct sliding FS, the eccentricity
        ''' ratios and the F* range. Rows are sorted by elevation, and the method returns Nothing
        ''' when no support of types 8, 9 or 10 exists.
        ''' </summary>
        Public Function MSE_GenerateSummaryEccentricityFSdirectAllStages(ByRef Windex As Integer) As String(,)

            Dim lstSupportTypes1 As New List(Of Integer)
            lstSupportTypes1.Add(8)
            lstSupportTypes1.Add(9)
            lstSupportTypes1.Add(SurchargeMethod_Wedge_SoilThrustFirst)
            Dim SelectedSupportsIndex As New List(Of Integer)
            SelectedSupportsIndex = ReturnSupportListSimple(Windex, lstSupportTypes1)
            If SelectedSupportsIndex Is Nothing Then
                Return Nothing
            ElseIf SelectedSupportsIndex.Count = 0 Then
                Return Nothing
            End If
            SortSupportElevationList(SelectedSupportsIndex)

            Dim NR As Integer = SelectedSupportsIndex.Count

            Dim myTAB(7, 0 To NR) As String

            Dim ir As Integer = 0
            myTAB(0, ir) = "EL (" & ProjectInfo.UnitL & ")"
            myTAB(1, ir) = "Type"
            myTAB(2, ir) = "Section"
            myTAB(3, ir) = "FS.static"
            myTAB(4, ir) = "FS.EQ"
            myTAB(5, ir) = "e.Stat/L)"
            myTAB(6, ir) = "e.EQ/L"
            myTAB(7, ir) = "F*"

            Dim gridIndexes As New List(Of Integer)
            Dim strapIndexes As New List(Of Integer)
            Dim geotextileIndexes As New List(Of Integer)


            For Each indx In SelectedSupportsIndex
                ir += 1
                myTAB(0, ir) = CStr(indx) & ": " & CStr(Math.Round(Supports(indx).Z, 3))
                Dim TypeTAB As String = "-"
                Dim SectionTAB As String = "-"
                Select Case Supports(indx).Type
                    Case 9
                        TypeTAB = "Geogrid"
                        ' Support.Index points into the Project3D list that matches the support
                        ' type, so the section name comes from GeoGrids, SteelStrips or
                        ' GeoTextiles.
                        SectionTAB = Project3D.GeoGrids(Supports(indx).Index).Name
                        If gridIndexes.Contains(Supports(indx).Index) = False Then gridIndexes.Add(Supports(indx).Index)
                    Case 8
                        TypeTAB = "Steel strips"
                        SectionTAB = Project3D.SteelStrips(Supports(indx).Index).Name
                        If strapIndexes.Contains(Supports(indx).Index) = False Then strapIndexes.Add(Supports(indx).Index)
                    Case 10
                        TypeTAB = "Geotextile"
                        SectionTAB = Project3D.GeoTextiles(Supports(indx).Index).Name
                        If geotextileIndexes.Contains(Supports(indx).Index) = False Then geotextileIndexes.Add(Supports(indx).Index)
                End Select
                myTAB(1, ir) = TypeTAB
                myTAB(2, ir) = SectionTAB

                Dim [iS] As Integer = 0

                ' The start values of 1000.1 only matter when no stage qualifies. In that case
                ' hasSTAT or hasEQ stays False and the start value is never written to the table.
                Dim maxFS As Double = 1000.1
                Dim minFS As Double = 1000.1
                Dim minECC As Double = 0
                Dim maxECC As Double = 0
                Dim hasSTAT As Boolean = False
                Dim hasEQ As Boolean = False

                myTAB(7, ir) = "-"
                ' Only active stages with a positive sliding FS count. A stage counts as seismic
                ' when EQ_Use is set and EQ_ax is non-zero, and as static otherwise.
                For [iS] = 0 To GetNumberOfStages()
                    If Supports(indx).IsActive([iS]) Then
                        If Supports(indx).MSE_DirectFSsliding([iS]) > 0 Then
                            If Staging(Windex).S([iS]).EQ_Use And Staging(Windex).S([iS]).EQ_ax <> 0 Then
                                hasEQ = True
                                minFS = Math.Min(minFS, Supports(indx).MSE_DirectFSsliding([iS]))
                                maxECC = Math.Max(maxECC, Supports(indx).MSE_Eccentricity([iS]))
                            Else
                                hasSTAT = True
                                ' Despite the names, maxFS keeps the smallest static FS and minECC
                                ' keeps the largest static eccentricity. Example: static FS values
                                ' 1.8 and 1.5 give 1.5.
                                maxFS = Math.Min(maxFS, Supports(indx).MSE_DirectFSsliding([iS]))
                                minECC = Math.Max(minECC, Supports(indx).MSE_Eccentricity([iS]))
                            End If
                        End If
                    End If
                Next [iS]

                ' F* is shown as one value when its minimum and maximum agree to 3 decimals, for
                ' example 0.8. Otherwise it is shown as a range such as "0.6 to 0.8". It stays "-"
                ' when the maximum is zero or negative.
                Dim myFSstarMin As Double = Supports(indx).ReturnFstarMin
                Dim myFSstarMax As Double = Supports(indx).ReturnFstarMax
                If myFSstarMax > 0 Then
                    If Math.Round(myFSstarMin, 3) = Math.Round(myFSstarMax, 3) Then
                        myTAB(7, ir) = Math.Round(myFSstarMax, 3)
                    Else
                        myTAB(7, ir) = Math.Round(myFSstarMin, 3) & " to " & Math.Round(myFSstarMax, 3)
                    End If

                End If


                ' Every numeric cell starts as a single space, so a support with no qualifying
                ' static or seismic stage leaves those cells blank.
                myTAB(3, ir) = " "
                myTAB(4, ir) = " "
                myTAB(5, ir) = " "
                myTAB(6, ir) = " "
                If hasSTAT Then
                    myTAB(3, ir) = Math.Round(maxFS, 3)
                    ' The governing eccentricity is divided by the full length Lfix + Lfree, in
                    ' the same way as the single-stage table.
                    myTAB(5, ir) = Math.Round(minECC / (Supports(indx).Lfix + Supports(indx).Lfree), 3)

                Else
                    myTAB(3, ir) = " "
                End If
                If hasEQ Then
                    myTAB(4, ir) = Math.Round(minFS, 3)
                    myTAB(6, ir) = Math.Round(maxECC / (Supports(indx).Lfix + Supports(indx).Lfree), 3)
                End If
            Next indx


            Dim myTAB2 As String(,)
            ' The returned array is the same array that was filled above.
            myTAB2 = myTAB
            Return myTAB2

        End Function

        ''' <summary>
        ''' Returns True as soon as any stage has an active MSE support of wall Windex with a
        ''' positive direct sliding FS. It returns False when there are no such supports or none has
        ''' a result.
        ''' </summary>
        Public Function HasMSEsupportsWithFSdirectSliding(ByRef Windex As Integer) As Boolean

            Dim lstSupportTypes1 As New List(Of Integer)
            lstSupportTypes1.Add(8)
            lstSupportTypes1.Add(9)
            lstSupportTypes1.Add(SurchargeMethod_Wedge_SoilThrustFirst)
            Dim SelectedSupportsIndex As New List(Of Integer)
            SelectedSupportsIndex = ReturnSupportListSimple(Windex, lstSupportTypes1)
            If SelectedSupportsIndex Is Nothing Then
                Return False
            ElseIf SelectedSupportsIndex.Count = 0 Then
                Return False
            End If
            SortSupportElevationList(SelectedSupportsIndex)

            Dim NR As Integer = SelectedSupportsIndex.Count

            ' The outer loop runs over stages and the inner loop over supports, and the first
            ' positive FS found ends the search.
            For jstg = 0 To GetNumberOfStages()
                For Each indx In SelectedSupportsIndex
                    If Supports(indx).IsActive(jstg) Then
                        If Supports(indx).MSE_DirectFSsliding(jstg) > 0 Then
                            Return True
                        End If
                    End If
                Next indx
            Next jstg


            Return False
        End Function

        ''' <summary>
        ''' Collects MSE supports of types 8, 9 and 10 from every wall and returns True if at least
        ''' one exists. No results are examined.
        ''' </summary>
        Public Function HasMSEsupports() As Boolean

            Dim lstSupportTypes1 As New List(Of Integer)
            lstSupportTypes1.Add(8)
            lstSupportTypes1.Add(9)
            lstSupportTypes1.Add(SurchargeMethod_Wedge_SoilThrustFirst)
            Dim SelectedSupportsIndex As New List(Of Integer)
            For iW = 0 To GetNumberOfWalls()
                SelectedSupportsIndex.AddRange(ReturnSupportListSimple(iW, lstSupportTypes1))
            Next
            If SelectedSupportsIndex Is Nothing Then
                Return False
            ElseIf SelectedSupportsIndex.Count = 0 Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Collects the distinct section objects (geogrids, steel strips or geotextiles) used by
        ''' supports of the given type. It passes them to that section class's GenerateTable.
        ''' Sections are kept in the elevation order of the first support that uses each one.
        ''' </summary>
        Public Function MSE_GenerateMSESupportSectionsUsedTABLE(ByRef SUPPORT_TYPE_TO_MATCH As Integer) As String(,)

            Dim lstSupportTypes1 As New List(Of Integer)
            lstSupportTypes1.Add(SUPPORT_TYPE_TO_MATCH)
            Dim SelectedSupportsIndex As New List(Of Integer)
            SelectedSupportsIndex = ReturnSupportListSimple(lstSupportTypes1)
            If SelectedSupportsIndex Is Nothing Then
                Return Nothing
            ElseIf SelectedSupportsIndex.Count = 0 Then
                Return Nothing
            End If
            SortSupportElevationList(SelectedSupportsIndex)

            Dim NR As Integer = SelectedSupportsIndex.Count

            Dim ir As Integer = 0

            Dim gridIndexes As New List(Of Integer)
            Dim strapIndexes As New List(Of Integer)
            Dim geotextileIndexes As New List(Of Integer)
            Dim SelectedGeoGrids As New List(Of GeoGrid)
            Dim SelectedSteelStrips As New List(Of SteelStrip)
            Dim SelectedGeoTextiles As New List(Of Geotextile)


            For Each indx In SelectedSupportsIndex
                ir += 1
                ' Each Index is added only once, so several supports sharing a section produce one
                ' table entry.
                If Supports(indx).Type = SUPPORT_TYPE_TO_MATCH Then
                    Select Case Supports(indx).Type
                        Case 9
                            Dim SectionTAB As String = Project3D.GeoGrids(Supports(indx).Index).Name
                            If gridIndexes.Contains(Supports(indx).Index) = False Then
                                gridIndexes.Add(Supports(indx).Index)
                                SelectedGeoGrids.Add(Project3D.GeoGrids(Supports(indx).Index))
                            End If
                        Case 8

                            Dim SectionTAB As String = Project3D.SteelStrips(Supports(indx).Index).Name
                            If strapIndexes.Contains(Supports(indx).Index) = False Then
                                strapIndexes.Add(Supports(indx).Index)
                                SelectedSteelStrips.Add(Project3D.SteelStrips(Supports(indx).Index))
                            End If
                        Case 10

                            Dim SectionTAB As String = Project3D.GeoTextiles(Supports(indx).Index).Name
                            If geotextileIndexes.Contains(Supports(indx).Index) = False Then
                                geotextileIndexes.Add(Supports(indx).Index)
                                SelectedGeoTextiles.Add(Project3D.GeoTextiles(Supports(indx).Index))
                            End If
                    End Select
                End If
            Next indx
            ' For a type other than 8, 9 or 10, no branch returns, so the function returns
            ' Nothing.
            Select Case SUPPORT_TYPE_TO_MATCH
                Case 9
                    Return GeoGrid.GenerateTable(ProjectInfo, SelectedGeoGrids)
                Case 8
                    Return SteelStrip.GenerateTable(ProjectInfo, SelectedSteelStrips)
                Case 10
                    Return Geotextile.GenerateTable(ProjectInfo, SelectedGeoTextiles)
            End Select

        End Function

        ''' <summary>
        ''' Returns the surface surcharges that are not on a wall and have an end at x. With the
        ''' default DX of -1, both values are rounded to 3 decimals and compared for equality. With
        ''' DX of zero or more, VAL_IsWithinTolerance is used instead. It returns Nothing, not an
        ''' empty list, when there are no surcharges at all.
        ''' </summary>
        Public Function ListOfSurfaceSurchargesWithClosePointX(ByRef x As Double, Optional DX As Double = -1) As List(Of Surcharge)
            If Surcharges.Count = 0 Then Return Nothing
            Dim surchList As New List(Of Surcharge)
            If DX < 0 Then
                For Each s In Surcharges
                    If s.IsSurface And s.IsOnWall = False Then
                        ' Example: x = 2.0004 rounds to 2.0 and matches a surcharge whose X1 is
                        ' 2.0. The ElseIf adds each surcharge at most once, even when both ends
                        ' match.
                        If Math.Round(s.X1, 3) = Math.Round(x, 3) Then
                            surchList.Add(s)
                        ElseIf Math.Round(s.X2, 3) = Math.Round(x, 3) Then
                            surchList.Add(s)
                        End If
                    End If
                Next
            Else
                For Each s In Surcharges
                    If s.IsSurface And s.IsOnWall = False Then
                        ' This branch compares x(0) and x(1), while the exact branch compares X1
                        ' and X2.
                        If VAL_IsWithinTolerance(s.x(0), x, DX) Then
                            surchList.Add(s)
                        ElseIf VAL_IsWithinTolerance(s.x(1), x, DX) Then
                            surchList.Add(s)
                        End If
                    End If
                Next
            End If
            Return surchList
        End Function

        ''' <summary>
        ''' Returns the zero-based positions in Surcharges of the surface surcharges, not on a wall,
        ''' whose x(0) or x(1) equals x after rounding both to 3 decimals. It returns Nothing when
        ''' Surcharges is empty.
        ''' </summary>
        Public Function ListOfSurfaceSurchargesIndexesWithClosePointX(ByRef x As Double) As List(Of Integer)
            If Surcharges.Count = 0 Then Return Nothing
            Dim surchList As New List(Of Integer)
            Dim iIndexCounter As Integer = -1
            For Each s In Surcharges
                ' The counter is advanced before the filter, so it stays equal to the item's
                ' position even for skipped surcharges.
                iIndexCounter += 1
                If s.IsSurface And s.IsOnWall = False Then
                    If Math.Round(s.x(0), 3) = Math.Round(x, 3) Then
                        surchList.Add(iIndexCounter)
                    ElseIf Math.Round(s.x(1), 3) = Math.Round(x, 3) Then
                        surchList.Add(iIndexCounter)
                    End If
                End If
            Next

            Return surchList

        End Function

#Region "GENERATE MESSAGES"
        ''' <summary>
        ''' Puts the message into tempBACK and returns True for analysis types 1 and 4. For any
        ''' other type it clears tempBACK and returns False.
        ''' </summary>
        Public Function LEM_WallAnalysisWarning(ByRef tempBACK As String, ByRef valTYPE As Integer) As Boolean

            If valTYPE = 1 Or valTYPE = 4 Then  '1=FHWA, 4=NORVODEX
                tempBACK = "FHWA simple span (and NORVODEX) methods assume a hinge at the excavation subrgade and can severely underpredict support and wall loads in softer soils."
                Return True
            Else
                tempBACK = ""
                Return False
            End If
        End Function

        ''' <summary>
        ''' Wraps the parameterless overload. When stages are found, it writes a message listing
        ''' them into tempBack. When none are found, tempBack is left as the caller passed it. The
        ''' caller receives the stage list in both cases.
        ''' </summary>
        Public Function Water1D_ZeroPressureWarning(ByRef tempBack As String) As List(Of Integer)
            Dim myLIst As List(Of Integer) = Water1D_ZeroPressureWarning()
            If myLIst.Count > 0 Then
                tempBack = "Water pressures below water table zero for 1D flow. This is likely taking place because of a low permeability clay above a high permeability layer." & vbCrLf
                tempBack = tempBack & "Stages: "
                For Each s In myLIst
                    ' Each stage number is followed by ", ", so the list keeps that separator
                    ' before the closing question.
                    tempBack = tempBack & CStr(s) & ", "
                Next
                tempBack = tempBack & " would you like to change to a 2D flownet analysis?"
            End If
            Return myLIst
        End Function

        ''' <summary>
        ''' Returns, in ascending order without duplicates, each stage where some wall in water mode
        ''' 2 has a node below the water level with zero pressure on that side. Water.Z is checked
        ''' against WpresL, and Water.Zexc against WpresR.
        ''' </summary>
        Public Function Water1D_ZeroPressureWarning() As List(Of Integer)
            Dim LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D As New List(Of Integer)

            Dim jstg As Integer
            Dim iWall As Integer

            For jstg = 0 To GetNumberOfStages
                For iWall = 0 To GetNumberOfWalls()
                    If Staging(iWall).S(jstg).Water.Mode = 2 Then
                        Dim zW As Double = Staging(iWall).S(jstg).Water.Z
                        Dim zWexc As Double = Staging(iWall).S(jstg).Water.Zexc
                        'find noes below W.table...
                        For iNodes = 0 To Staging(iWall).Wres.Nd
                            If Staging(iWall).Wres.RES.EL(iNodes) < zW Then
                                If Staging(iWall).Wres.WpresL(iNodes, jstg) = 0 Then
                                    ' A hit ends the node scan for this wall. Contains keeps a
                                    ' stage from being added twice when another wall already
                                    ' flagged it.
                                    If (LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D.Contains(jstg)) Then Exit For
                                    LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D.Add(jstg)
                                    Exit For
                                End If
                            End If
                            ' This check runs even when the left-side check did not fire for the
                            ' node, so a zero right-side pressure below Zexc can also flag the
                            ' stage.
                            If Staging(iWall).Wres.RES.EL(iNodes) < zWexc Then
                                If Staging(iWall).Wres.WpresR(iNodes, jstg) = 0 Then
                                    If (LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D.Contains(jstg)) Then Exit For
                                    LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D.Add(jstg)
                                    Exit For
                                End If
                            End If
                        Next iNodes
                    End If
                Next iWall
            Next
            Return LIST_StagesWithZeroWaterPressure_below_Water_Table_For_1D

        End Function
#End Region


    End Class

End Module
