' Keeps a design section's per-wall data consistent: stage lists, a top-to-bottom wall order,
' coordinates projected onto the section axis, wall data copied into results, and cleanup of
' loads, supports and elements tied to a wall. Staging holds one entry per wall, and each entry
' carries that wall's stage list S, its MyWall instance, its results Wres and its RT_Wal data.
' GetNumberOfWalls and GetNumberOfStages serve as inclusive upper indices, so loops run from 0 to
' that value. Wall 0's position and AngleFromY define the local axis used by the coordinate
' methods.
Imports HelixPile.MODcalculationsLEM
Imports HelixPile.MODgraphs
Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Number of Stages is LE nST (Set=1 for Spundwall - No excavation stage)
        ''' </summary>
        ''' <param name="nST">Number of Stages is LE nST (Set=1 for Spundwall - No excavation stage)</param>
        Public Sub ResetStages(ByRef nST As Integer)
            ' -1 marks that no stage list exists yet, which sends control to the rebuild branch
            ' below.
            Dim stN As Integer = -1
            ' Makes sure Staging(0) exists before either branch reads or writes it.
            If Staging.Count = 0 Then Staging.Add(New StageHolder)
            If Stages() Is Nothing = False Then stN = Stages() _
           .Count - 1

            ' nST is a highest index, not a count: nST = 2 keeps three stages (0, 1 and 2).
            If stN >= 0 Then

                If stN <> nST Then

                    Dim i As Integer
                    If stN > nST Then
                        ' Deletes from the highest index downward so the indices still to be
                        ' deleted stay valid; for example, five stages (stN = 4) with nST = 2
                        ' delete index 4 and then index 3.
                        For i = stN To nST + 1 Step -1
                            DeleteStage(Stages(), i)
                        Next i
                    Else
                        For i = stN + 1 To nST
                            AddStage(Stages(), i)
                        Next
                    End If
                End If
            Else
                'now one stage is empty
                Staging(0).S = New List(Of Stage)
                ' Builds nST + 1 fresh stages; indexing Stages(I) right after the Add works only
                ' if Stages() returns this same Staging(0).S list.
                Dim I As Integer
                For I = 0 To nST
                    'so the stage should be added
                    Staging(0).S.Add(New Stage)
                    ' Dpoint(1) gives a two-point left surface (indices 0 and 1) for each new
                    ' stage.
                    Stages(I).SurfaceL = New Dpoint(1) {}
                Next
            End If
        End Sub

        Public Sub SetLateralAnalysisModeAllStagesIgnore(ByRef val As Boolean)
            For Each st As Stage In Stages()
                st.HelicalSettings.LateralAssume.IgnoreLateralAnalysisSinglepiles = val
            Next
        End Sub

        ''' <summary>
        ''' Appends one stage for each of the side-method codes 5, 4 and 3 that no existing stage
        ''' uses, so at most three stages are added.
        ''' </summary>
        Public Sub AddStagesForCPTmethods()
            Dim no_of_stages As Integer = GetNumberOfStages()
            Dim FS_exists As Boolean = False
            Dim LCPC_Exists As Boolean = False
            Dim EC7_exists As Boolean = False
            Dim i As Integer
            ' Only CPT_fsSideMethod is checked here; a stage that uses one of these codes for its
            ' tip method alone does not count as existing.
            For i = 0 To no_of_stages
                With Stages(i)
                    If .HelicalSettings.CPT_fsSideMethod = 5 Then FS_exists = True
                    If .HelicalSettings.CPT_fsSideMethod = 4 Then LCPC_Exists = True
                    If .HelicalSettings.CPT_fsSideMethod = 3 Then EC7_exists = True
                End With
            Next
            ' Each append bumps no_of_stages, so later appends go after earlier ones: with stages
            ' 0 to 2 where only code 4 is present, the code-5 stage lands at index 3 and the
            ' code-3 stage at index 4.
            If FS_exists = False Then
                AddStage(Me.Stages, no_of_stages + 1)
                no_of_stages = no_of_stages + 1
                ' The prefix goes in front of whatever name AddStage gave the new stage, and tip
                ' method, tip search 2 and geometric averaging are set to match the side code.
                Stages(no_of_stages).Name = "CPT Eslami - " & Stages(no_of_stages).Name
                Stages(no_of_stages).HelicalSettings.CPT_fsSideMethod = 5
                Stages(no_of_stages).HelicalSettings.CPT_TipMethod = 5
                Stages(no_of_stages).HelicalSettings.CPT_TipSearchMethod = 2
                Stages(no_of_stages).HelicalSettings.CPT_TipUseGeometricAverage = True
            End If
            If LCPC_Exists = False Then
                AddStage(Me.Stages, no_of_stages + 1)
                no_of_stages = no_of_stages + 1
                Stages(no_of_stages).Name = "CPT LCPC - " & Stages(no_of_stages).Name
                Stages(no_of_stages).HelicalSettings.CPT_fsSideMethod = 4
                Stages(no_of_stages).HelicalSettings.CPT_TipMethod = 4
                Stages(no_of_stages).HelicalSettings.CPT_TipSearchMethod = 2
                Stages(no_of_stages).HelicalSettings.CPT_TipUseGeometricAverage = True
            End If
            If EC7_exists = False Then
                AddStage(Me.Stages, no_of_stages + 1)
                no_of_stages = no_of_stages + 1
                Stages(no_of_stages).Name = "CPT EC7 - " & Stages(no_of_stages).Name
                Stages(no_of_stages).HelicalSettings.CPT_fsSideMethod = 3
                Stages(no_of_stages).HelicalSettings.CPT_TipMethod = 3
                Stages(no_of_stages).HelicalSettings.CPT_TipSearchMethod = 2
                Stages(no_of_stages).HelicalSettings.CPT_TipUseGeometricAverage = True
            End If
        End Sub

        ''' <summary>
        ''' Appends an on-wall, elastic, non-surface line load, with one Z, Px and Pz entry per
        ''' stage, all holding the same values.
        ''' </summary>
        Public Sub AddNewWallLineLoad(MyX1 As Double, MyY1 As Double, MyQz As Double, MyQx As Double, MyN As Integer)
            Dim I As Integer
            Dim no_of_stages As Integer = GetNumberOfStages()
            LineLoads.Add(New LineLoad)
            Dim kk As Integer = LineLoads.Count - 1
            LineLoads(kk) = New LineLoad
            LineLoads(kk).name = kk
            LineLoads(kk).X = MyX1
            LineLoads(kk).IsSurface = False
            LineLoads(kk).IsElastic = True
            LineLoads(kk).IsOnWall = True
            LineLoads(kk).KeepBehindWall = False
            ' Each per-stage array runs from 0 to the last stage index, so it has one slot per
            ' stage.
            ReDim LineLoads(kk).IsActive(0 To no_of_stages)
            ReDim Preserve LineLoads(kk).Z(0 To no_of_stages)
            ReDim Preserve LineLoads(kk).Px(0 To no_of_stages)
            ReDim Preserve LineLoads(kk).Pz(0 To no_of_stages)
            For I = 0 To no_of_stages
                LineLoads(kk).Px(I) = MyQx
                LineLoads(kk).Pz(I) = MyQz
                ' Every stage starts inactive; ActivateLineLoad then decides activation from stage
                ' MyN.
                LineLoads(kk).IsActive(I) = False
                LineLoads(kk).Z(I) = MyY1
            Next I
            ActivateLineLoad(LineLoads(kk), True, MyN, no_of_stages)
        End Sub
        ''' <summary>
        ''' Returns wall indices ordered from the highest to the lowest reference elevation, where
        ''' each wall's reference is the lower of its ground level and its active top at the first
        ''' stage in which it is active.
        ''' </summary>
        Public Function WallListFromTopToLowEL() As List(Of Integer)
            WallListFromTopToLowEL = New List(Of Integer)
            Dim i As Integer
            Dim ngt As Integer
            Dim ngb As Integer
            Dim n As Integer = GetNumberOfWalls()
            Dim NG_Take(0 To n) As Integer
            Dim NG(0 To n) As Double
            Dim EL_Wtopmin(0 To n) As Double
            For i = 0 To n
                WallListFromTopToLowEL.Add(i)
                ' The elevation is taken at the stage where each wall first appears, so different
                ' walls may be compared at different stages.
                NG_Take(i) = FirstStageWallActive(i)
                NG(i) = GetGroundLevel(i, NG_Take(i))
                EL_Wtopmin(i) = ReturnActiveWallTop(Staging(i).MyWall, NG_Take(i), i, False)
                ' Example: ground at 5 and active top at 6 give a reference of 5.
                EL_Wtopmin(i) = Math.Min(NG(i), EL_Wtopmin(i))
            Next
            ' Exchange sort, descending; the index list is swapped together with the elevations.
            ' Elevations [2, 5, 3] give the wall order [1, 2, 0]. The strict < leaves walls with
            ' equal elevations unswapped.
            If n > 0 Then
                For ngt = 0 To n - 1
                    For ngb = ngt + 1 To n
                        If EL_Wtopmin(ngt) < EL_Wtopmin(ngb) Then
                            SwapValues(EL_Wtopmin(ngt), EL_Wtopmin(ngb))
                            SwapValues(WallListFromTopToLowEL(ngt), WallListFromTopToLowEL(ngb))
                        End If
                    Next ngb
                Next ngt
            End If
        End Function

        ''' <summary>
        ''' For each wall, copies geometry and section properties into Staging(i).Wres, then copies
        ''' the per-stage base-wall flags.
        ''' </summary>
        Public Sub PassWallInstanceToResultsAllWalls(ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim n As Integer = GetNumberOfWalls()
            For i = 0 To n
                PassWallInstanceDataToWallResults(Staging(i).MyWall, GetWallSection(i, P3), Staging(i).Wres)
                PassBaseWallActiveToWallResults(Staging(i).S, Staging(i).Wres)
            Next i
        End Sub

        Public Sub PassWallInstanceDataToWallResults(ByRef Wi As WallInstance, ByRef Wsec As Wall, ByRef W As WallResults)
            ' W is ByRef, so a WallResults created here replaces the caller's Nothing.
            If W Is Nothing Then W = New WallResults
            W.RES.Top = Wi.Top
            W.RES.L = Wi.L
            W.RES.x = Wi.X
            W.RES.y = Wi.Y

            ' The S, Spass, Sact and Swater values come from the section returned by
            ' GetWallSection, not from the wall instance.
            W.S = Wsec.S
            W.Spass = Wsec.Spass
            W.Sact = Wsec.Sact
            W.Swater = Wsec.Swater

        End Sub

        Public Sub PassBaseWallActiveToWallResults(ByRef ST As List(Of Stage), ByRef W As WallResults)
            Dim nS As Integer = ST.Count - 1
            ' Sizes the flag array to the stage count; an empty stage list gives nS = -1, which
            ' leaves an empty array and skips the loop.
            ReDim Preserve W.BaseWallIsActive(0 To nS)
            Dim i As Integer
            For i = 0 To nS
                W.BaseWallIsActive(i) = ST(i).BaseWallIsActive
            Next
        End Sub

        ''' <summary>
        ''' Returns the indices of walls whose stage-MyN span, from the first left-surface X to
        ''' GetRightXLimit, contains x.
        ''' </summary>
        Public Function ListOfWallsAtX(ByRef x As Double, ByRef MyN As Integer) As List(Of Integer)
            ListOfWallsAtX = New List(Of Integer)
            Dim nw As Integer = GetNumberOfWalls()
            ' nw is the last wall index, so 0 means a single wall, and it is returned without any
            ' span test.
            If nw = 0 Then
                ListOfWallsAtX.Add(0)
                Return ListOfWallsAtX
            End If
            ' Points outside the project bounds go to the first or the last wall.
            If x < ProjectInfo.Left Then
                ListOfWallsAtX.Add(0)
                Exit Function
            End If
            If x > ProjectInfo.Right Then
                ListOfWallsAtX.Add(nw)
                Exit Function
            End If
            Dim i As Integer
            ' Both bounds are inclusive, so an x on a boundary shared by adjacent walls returns
            ' both walls; an x covered by no span returns an empty list.
            For i = 0 To nw
                If x >= Staging(i).S(MyN).SurfaceL(0).X And x <= Staging(i).S(MyN).GetRightXLimit Then
                    ListOfWallsAtX.Add(i)
                End If
            Next i
        End Function
        ''' <summary>
        ''' -1 Means 2nd Wall, 1 = soil side , 0 = in boundaries
        ''' </summary>
        ''' <param name="iW"></param>
        ''' <param name="MyN"></param>
        ''' <param name="x"></param>
        ''' <returns></returns>
        Public Function GetWallSideForX(ByRef iW As Integer, ByRef MyN As Integer, ByRef x As Double) As Integer
            ' Compares x with the last point of the left surface and then the first point of the
            ' right surface; a gap between them returns 0.
            If x <= Staging(iW).S(MyN).SurfaceL(Staging(iW).S(MyN).SurfaceL.GetUpperBound(0)).X Then
                Return -1
            ElseIf x >= Staging(iW).S(MyN).SurfaceR(0).X Then
                Return 1
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Maps a global point to an X on the section axis through wall 0 at AngleFromY, as wall
        ''' 0's X plus or minus the distance from wall 0 to the projected point.
        ''' </summary>
        Public Function GetProjectedXCoordinateToDSlocalXaxis(ByRef x1 As Double, ByRef y1 As Double) As Double
            Dim Ainner As Double = RAD(AngleFromY)
            Dim xp As Double, yp As Double
            ' When the cosine rounds to zero, for example at 90 degrees, the point is returned
            ' unprojected, and the same happens if the projection fails.
            If Math.Round(System.Math.Cos(Ainner), 4) = 0 Then Return x1
            If FindProjectionPointToLine(Staging(0).MyWall.Y, Staging(0).MyWall.X, Ainner, x1, y1, xp, yp) Then
                ' The result is wall 0's X plus the signed distance to the projected point.
                Dim dSign As Double = If(TransformGlobalToLocalCoordinates(xp, yp).X < Staging(0).MyWall.X, -1.0, 1.0)
                Return Staging(0).MyWall.X + dSign * Math.Sqrt((xp - Staging(0).MyWall.X) ^ 2 + (yp - Staging(0).MyWall.Y) ^ 2)
            Else
                Return x1
            End If
        End Function
        ''' <summary>
        ''' Rotates a global point about wall 0's position by minus AngleFromY; a zero angle returns
        ''' the input unchanged.
        ''' </summary>
        Public Function TransformGlobalToLocalCoordinates(ByRef xGlobal As Double, ByRef yGlobal As Double) As Dpoint
            Dim Rglobal As Dpoint
            Rglobal.X = xGlobal
            Rglobal.Y = yGlobal
            If AngleFromY = 0 Then Return Rglobal
            Dim Ainner As Double = RAD(AngleFromY)
            Rotate_Coordinates(Rglobal.X, Rglobal.Y, Staging(0).MyWall.X, Staging(0).MyWall.Y, -Ainner)
            Return Rglobal
        End Function

        ''' <summary>
        ''' Runs the single-stage overload for every stage of wall iW.
        ''' </summary>
        Public Sub PassStageSurfaceToNextWall(ByRef iW As Integer)
            Dim n As Integer = GetNumberOfStages()
            Dim i As Integer
            For i = 0 To n
                PassStageSurfaceToNextWall(iW, i)
            Next
        End Sub

        Public Sub PassStageSurfaceToNextWall(ByRef iW As Integer, ByRef MyN As Integer)
            ' The last wall has no next wall, so nothing is copied.
            If iW = GetNumberOfWalls() Then Exit Sub
            ' The right surface of wall iW becomes the left surface of wall iW + 1 for stage MyN,
            ' which keeps neighbouring walls sharing the same ground line.
            Copy_Surface(Staging(iW).S(MyN).SurfaceR, Staging(iW + 1).S(MyN).SurfaceL)
        End Sub
        ''' <summary>
        ''' Removes every support, on-wall line load, on-wall surcharge, prescribed load, moment
        ''' load and wall element tied to wall iW. Each block restarts its scan after every
        ''' deletion, because the deletion shifts indices or invalidates the enumerator. An
        ''' exception ends only its own block, so the later blocks still run.
        ''' </summary>
        Public Sub RemoveWallItems(ByRef iW As Integer, ByVal nDES As Integer, ByRef P3 As Project3D_Deep)
ReStartSup:
            Dim i As Integer
            Try
                For i = Supports.Count - 1 To 0 Step -1
                    ' A support is removed if either of its ends refers to wall iW.
                    If Supports(i).WallIndexEnd = iW Or Supports(i).WallIndex = iW Then
                        Erase_Support(i, Supports, Me, True, P3)
                        GoTo ReStartSup
                    End If
                Next i
            Catch ex As Exception
            End Try

RestartLL:
            Try
                Dim LL As LineLoad
                For Each LL In LineLoads
                    ' Only loads flagged IsOnWall are removed; other loads that carry the same
                    ' WallIndex stay.
                    If LL.WallIndex = iW And LL.IsOnWall Then
                        LineLoads.Remove(LL)
                        GoTo RestartLL
                    End If
                Next LL
            Catch ex As Exception
            End Try

ReStartSurcharge:
            Try
                For i = Surcharges.Count - 1 To 0 Step -1
                    If Surcharges(i).IsOnWall And Surcharges(i).WallIndex = iW Then
                        Erase_Surcharge(i, Surcharges)
                        GoTo ReStartSurcharge
                    End If
                Next i

            Catch ex As Exception

            End Try

ReStartPrescribedLoads:
            Try
                ' Exit Try skips to the next block when there is nothing to scan.
                If PrescribedLoads.Count = 0 Then Exit Try
                For i = PrescribedLoads.Count - 1 To 0 Step -1
                    If PrescribedLoads(i).WallIndex = iW Then
                        PrescribedLoad.Delete_PrescribedLoad(PrescribedLoads, i)
                        GoTo ReStartPrescribedLoads
                    End If
                Next i

            Catch ex As Exception

            End Try

REstartMomentLoads:
            Try
                If MomentLoads.Count = 0 Then Exit Try
                For i = MomentLoads.Count - 1 To 0 Step -1
                    If MomentLoads(i).WallIndex = iW Then
                        MomentLoad.DeleteMomentLoad(MomentLoads, i)
                        GoTo REstartMomentLoads
                    End If
                Next i

            Catch ex As Exception

            End Try
ReStartWallElements:
            Try
                For i = WallElements.Count - 1 To 0 Step -1

                    If WallElements(i).WallIndex = iW Then
                        ' nDES and P3 are passed through to DeleteWallElement.
                        DeleteWallElement(P3, WallElements, i, Me, nDES)
                        GoTo ReStartWallElements
                    End If
                Next
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Clears only the footing results and the MSE LEM search results; other results are kept.
        ''' </summary>
        Public Sub ResetOtherResults()
            Results.ClearFootings()
            Results.MSE_LEM_Searches.Clear()
        End Sub
        ''' <summary>
        ''' A footing applies if it falls within the zone of any wall, using half the wall's largest
        ''' active length as both extents; a maximum length of 12 gives 6 and 6.
        ''' </summary>
        Public Function FootingIsApplicableToDS(ByRef F As Footing) As Boolean
            Dim ngt As Integer
            For ngt = 0 To GetNumberOfWalls()
                Dim Lmax As Double = GetMaxWallL(ngt)
                If F.IsWithinZone(Staging(ngt).MyWall.X, Staging(ngt).MyWall.Y, AngleFromY, 0.5 * Lmax, 0.5 * Lmax) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Return the Max expected wall length for the particular wall index. Used when auto-checking for footing inclusions
        ''' </summary>
        ''' <param name="iW">WallIndex</param>
        ''' <returns></returns>
        Public Function GetMaxWallL(ByRef iW As Integer) As Double
            ' Takes the largest active top-minus-bottom over all stages; stage lengths 8 and 10
            ' give 10.
            Dim mx As Double
            Dim me1 As Integer
            Dim uT As Boolean
            For me1 = 0 To GetNumberOfStages()
                Dim ElTop As Double = ReturnActiveWallTop(Staging(iW).MyWall, me1, iW, uT)
                Dim ElBot As Double = ReturnActiveWallBottom(Staging(iW).MyWall, me1, iW, uT)
                mx = Math.Max(ElTop - ElBot, mx)
            Next
            ' If no stage yields a positive length, the wall instance's own L is used instead.
            If mx = 0 Then mx = Staging(iW).MyWall.L
            Return mx
        End Function
        ''' <summary>
        ''' Gets the Index for .Results.FootPiles(i) from Footing Item Index
        ''' </summary>
        ''' <param name="FTindex">Footing Item Index</param>
        ''' <returns></returns>
        Public Function GetResultIndexForMatchingFooting(ByRef FTindex As Integer) As Integer
            ' Linear search that returns the first result whose FootingIndex matches, or -1 when
            ' there are no results, the index is negative or nothing matches.
            Dim MyReturn As Integer = -1
            If Results.FootPileRes.Count = 0 Then Return MyReturn
            If FTindex < 0 Then Return MyReturn
            Dim mi As Integer
            For mi = 0 To Results.FootPileRes.Count - 1

                If Results.FootPileRes(mi).FootingIndex = FTindex Then
                    Return mi
                End If
            Next
            Return MyReturn
        End Function

        ''' <summary>
        ''' For each wall that uses an RT wall, copies the section's GeneralType and, for section
        ''' type 14, each block's ShearKeyCap and PHI. The outer Try lets one failing wall leave the
        ''' others unaffected.
        ''' </summary>
        Public Sub PassRTwallTypeFromSections(ByRef P3 As Project3D_Deep)
            Dim mi As Integer
            For mi = 0 To GetNumberOfWalls()
                Try
                    If UseRT_Wall(mi) = False Then Continue For
                    Staging(mi).RT_Wal.GeneralType = P3.RT_WallSections(Staging(mi).MyWall.MyRT_WallIndex).GeneralType

                    If P3.RT_WallSections(Staging(mi).MyWall.MyRT_WallIndex).Type = 14 Then
                        Try
                            ' An exception during the block copy leaves the remaining blocks
                            ' unchanged.
                            For bloci = 0 To P3.RT_WallSections(Staging(mi).MyWall.MyRT_WallIndex).Blocks.Count - 1
                                Staging(mi).RT_Wal.Blocks(bloci).ShearKeyCap = P3.RT_WallSections(Staging(mi).MyWall.MyRT_WallIndex).Blocks(bloci).ShearKeyCap
                                Staging(mi).RT_Wal.Blocks(bloci).PHI = P3.RT_WallSections(Staging(mi).MyWall.MyRT_WallIndex).Blocks(bloci).PHI
                            Next
                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub
        Public Function SVE_DS(ByVal MyN As Integer, ByVal X1 As Double, ByVal EL As Double, ByRef MyB As Boring, ByVal AddWaterAboveY As Boolean, ByRef MySoils As List(Of Soil),
                               ByRef DS As DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef tempUserCode As General_SoilCode,
                               ByRef IncludeSlabsB As Boolean, ByRef Slabs() As ConcreteSection,
                               ByRef p3 As Project3D_Deep, Optional ByRef u As Double = 0) As Double
            Dim Water_Level As Double
            Dim EWal As Integer
            ' The water level is read from stage MyN of DS's wall 0 at X1.
            Water_Level = Water_EL(MyN, X1, DS, EWal, DS.Staging(0).S(MyN))
            ' The pore pressure is returned to the caller through the optional ByRef u as well as
            ' being passed to SVE.
            u = Water_UatXYZ(MyN, DS, X1, EL, 0, DS.ProjectInfo)
            Return SVE(Slabs, MyN, X1, EL, Water_Level, u, MyB, AddWaterAboveY, DS.ProjectInfo.UnitSystem, MySoils, Me, IncludeFieldSurchargesB, UseCustomLineMode, tempUserCode, IncludeSlabsB, p3)
        End Function
        Public Sub SetWaleSupportSpacingToOne()
            If Supports.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To Supports.Count - 1
                ' Only supports of type 6 are changed.
                If Supports(i).Type = 6 Then Supports(i).S = 1

            Next i
        End Sub
        ''' <summary>
        ''' Like SVE_DS, but it computes the pore pressure hydrostatically itself and uses this
        ''' section's boring, the first soil code, water above Y, and no field surcharges or slabs.
        ''' </summary>
        Public Function SVE_FEM(ByRef MyN As Integer, ByRef MyX As Double, ByRef MyY As Double, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep) As Double
            Dim Water_Level As Double
            Dim EWal As Integer
            Water_Level = Water_EL(MyN, MyX, Me, EWal, Staging(0).S(MyN))
            ' u2 = max(0, (water level - Y) * unit weight * ConvG): water at 10, Y at 7, a weight
            ' of 9.81 and ConvG of 1 give 29.43; a point above the water gives 0.
            Dim u2 As Double = Math.Max(0, (Water_Level - MyY) * Staging(0).Water.g * ProjectInfo.ConvG)
            Return SVE(P3.Slabs, MyN, MyX, MyY, Water_Level, u2, P3.Borings(BoringIndex), True, ProjectInfo.UnitSystem, P3.Soils, Me, False, UseCustomLineMode, MOD_SoilCodes.SoilCodes(0), False, P3)
        End Function
        Public Function Ko_AtXYZ(ByRef MyN As Integer, ByRef MyX As Double, ByRef MyY As Double, ByRef Borings As List(Of Boring), ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep) As Double

            ' Uses the boring selected by this section's BoringIndex.
            Return LayerKo_At_XYZ(MyN, MyX, MyY, Borings(BoringIndex), Me, UseCustomLineMode, Soils, P3)

        End Function


        ''' <summary>
        ''' Returns True as soon as one timber indicator is found, otherwise the default False.
        ''' </summary>
        Public Function UsesTimberMaterials(ByRef WSEC() As Wall) As Boolean
            Dim i As Integer
            For i = 0 To GetNumberOfWalls()
                If Staging(i).MyWall.UseRT_Wall = False Then
                    ' RT walls are skipped; other walls are checked through their section's
                    ' WallType 10 or class index 33 or 42.
                    If WSEC(Staging(i).MyWall.MyWallIndex).WallType = 10 Then Return True
                    If WSEC(Staging(i).MyWall.MyWallIndex).WallTypeClassIndex = 33 Or WSEC(Staging(i).MyWall.MyWallIndex).WallTypeClassIndex = 42 Then Return True
                End If
            Next
            If Supports.Count > 0 Then
                For i = 0 To Supports.Count - 1
                    ' Supports of type 1 or 2 count when their strut section type is 2.
                    If (Supports(i).Type = 1 Or Supports(i).Type = 2) AndAlso Supports(i).StrutSectionType = 2 Then Return True

                Next i
            End If
        End Function
        ''' <summary>
        ''' Gives a new tag to each support, support element and heel block whose tag is empty; tags
        ''' that are already set are kept.
        ''' </summary>
        Public Sub CheckEmptyTags()
            For Each S As Support In Supports
                If S.Tag = "" Then
                    ' The counter is advanced before the current tag is read, so each empty item
                    ' receives a fresh tag.
                    TagManager.SetNextTagSupport()
                    S.Tag = TagManager.ReturnCurrentSupportTag
                End If
            Next
            For Each SE As SupportElement In SupportElements
                If SE.Tag = "" Then
                    TagManager.SetNextTagSupportElement()
                    SE.Tag = TagManager.ReturnCurrentSupportElementTag
                End If
            Next
            If HeelBlocks.Count = 0 Then Exit Sub
            For i = 0 To HeelBlocks.Count - 1
                If HeelBlocks(i).TAG = "" Then
                    TagManager.SetNextTagHeelBlock()
                    HeelBlocks(i).TAG = TagManager.ReturnCurrentHeelBlockTag
                End If
            Next
        End Sub

        Public Sub CheckSupportElementCoordinates()

            For Each SP As SupportElement In SupportElements
                Try
                    ' An exception from one element is swallowed so the remaining elements are
                    ' still checked.
                    SP.CheckCoordinates(Me, Nothing)
                Catch ex As Exception
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Removes support elements whose end of connection type 99 names a support tag that no
        ''' longer resolves; ends of other connection types are not checked.
        ''' </summary>
        Public Sub RemoveSupportElementsNotReferenced()
ReStartLoop:
            For Each SE As SupportElement In SupportElements
                Dim RemoveSE As Boolean = False
                Select Case SE.ConnectionTypeStart
                    Case 99
                        If TagManager.ReturnSupportFromTag(Me, SE.ConnectStartItemTag) Is Nothing Then RemoveSE = True
                    Case Else

                End Select
                Select Case SE.ConnectionTypeEnd
                    Case 99
                        If TagManager.ReturnSupportFromTag(Me, SE.ConnectEndItemTag) Is Nothing Then RemoveSE = True
                    Case Else

                End Select
                If RemoveSE Then
                    SupportElements.Remove(SE)
                    ' Removing an item invalidates the For Each enumerator, so the scan restarts
                    ' from the first element.
                    GoTo ReStartLoop
                End If
            Next
        End Sub
        Public Sub DeleteSupportElement(ByRef MyItem As Integer)
            Try
                ' An out-of-range index raises an exception that is swallowed, leaving the list
                ' unchanged.
                SupportElements.RemoveAt(MyItem)
            Catch ex As Exception
            End Try
        End Sub


    End Class
End Module
