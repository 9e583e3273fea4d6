' Post-processes FEM results and gathers support lists for a DesignSection. It averages Ks_Nails
' over a depth, scales wall, wall-element and support results of a stage by that stage's
' F_DriveEarth, and copies axial forces and slab end moments out of FEMres arrays. It also zeroes
' retaining-wall results below the stem and keeps SupportElement stage input in step with the
' stage count. Walls are reached through Me.Staging by wall index, and supports through
' Me.Supports. Support lists are lists of indexes into Me.Supports, filtered by wall, by activity
' at stage MyN and by Type, and optionally ordered top-down by SortSupportElevationList.
' ReturnSupportListAboveElevation builds on ReturnSupportList, which calls ReturnSupportListSimple
' for neighbouring walls.
Imports System.Drawing
Imports System.Math
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_WallGUI
Partial Module MOD_DesignSection
    ''' <summary>
    ''' Collection of Design Sections in the Project
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DesignSection



        ''' <summary>
        ''' on development
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="x"></param>
        ''' <param name="MyDepth"></param>
        ''' <param name="DZ"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnAverageSubgradeModulus(ByRef MyN As Integer, ByRef x As Double, ByRef MyDepth As Double, ByRef DZ As Double, ByRef MySoils As List(Of Soil), ByRef Slabs() As ConcreteSection, ByRef Borings As List(Of Boring), ByRef P3 As Project3D_Deep) As Double
            ' Samples the soil from y - DZ down to y - MyDepth in steps of |DZ| and averages
            ' Ks_Nails. For example, y = 10, DZ = 0.5 and MyDepth = 2 give samples at 9.5, 9, 8.5
            ' and 8, so Tot is divided by 4. If MyDepth is smaller than DZ, the loop does not run
            ' and 0 is returned.
            Dim v As New List(Of Double)
            Dim y As Double = Y_SurfaceGeneral(MyN, x, Me, P3)
            Dim Gcode As New General_SoilCode
            Dim Ave As Double
            Dim Tot As Double
            ' Gcode is reset once and then reused by SoilAt_XYZ_DS for every sample along the
            ' column.
            Reset_SoilCode(Gcode)
            Dim st As Double = y - DZ
            Dim EN As Double = y - MyDepth
            Dim step2 As Double = -Abs(DZ)
            For i = st To EN Step step2
                Dim MySoil As Soil = SoilAt_XYZ_DS(MyN, x, i, MySoils, Gcode, True, False, False, Slabs, Borings, P3)
                v.Add(MySoil.Ks_Nails)
                Tot += MySoil.Ks_Nails
            Next i

            ' The count of v is the divisor. Guarding on it keeps an empty sample range returning
            ' 0 instead of dividing by zero.
            If v.Count > 0 Then Ave = Tot / v.Count
            Return Ave
        End Function
        ''' <summary>
        ''' Returns True at the first GFRP wall found. Staged walls take the flag from w() when they
        ''' are not RT walls, and from P3.RT_WallSections through MyRT_WallIndex otherwise. Wall
        ''' elements are then checked through the wall property they use at stage MyN. False is
        ''' returned only when none of these is GFRP.
        ''' </summary>
        Public Function UsesGFRP(ByRef w() As Wall, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Boolean
            For i = 0 To Me.GetNumberOfWalls()
                If Me.Staging(i).MyWall.UseRT_Wall = False Then
                    If w(Me.Staging(i).MyWall.MyWallIndex).UseGFRP Then Return True
                Else
                    If P3.RT_WallSections(MyRT_WallIndex(i)).UseGFRP Then Return True
                End If
            Next i
            If Me.WallElements.Count > 0 Then
                For Each wel In WallElements
                    If w(wel.WallProperty(MyN)).UseGFRP Then Return True
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Counts the (wall, stage) pairs whose stage is marked IsCalculated, using the function
        ''' name as the implicit accumulator starting at 0. For example, 2 walls with 2 calculated
        ''' stages each return 4, and no calculated stage returns 0.
        ''' </summary>
        Public Function GetNumberOfCalculatedStages() As Integer
            For j = 0 To Me.GetNumberOfWalls()
                For i = 0 To Me.GetNumberOfStages()
                    If Me.Staging(j).S(i).IsCalculated = True Then GetNumberOfCalculatedStages += 1
                Next i
            Next
        End Function
        ''' <summary>
        ''' Sizes the plot-setting arrays and fills them: two surface series, one water series and
        ''' one layer-line series. ReDim Preserve keeps any fields of existing entries that are not
        ''' overwritten below.
        ''' </summary>
        Public Sub SetDataSeriesSettings()
            ReDim Preserve Me.SurfaceSettings(1)
            Me.SurfaceSettings(0).BackColor = Color.White
            Me.SurfaceSettings(0).ForeColor = Color.Black
            Me.SurfaceSettings(0).MarkSize = 5 'Not set to mark specific data point
            Me.SurfaceSettings(0).UseBackColor = True
            ' Surface entry 0 draws plus-marked points, while entry 1 below draws a 4-wide magenta
            ' line without markers.
            Me.SurfaceSettings(0).MarkStyle = ZedGraph.SymbolType.Plus
            Me.SurfaceSettings(1).BackColor = Color.White
            Me.SurfaceSettings(1).ForeColor = Color.Magenta
            Me.SurfaceSettings(1).MarkSize = 0
            Me.SurfaceSettings(1).UseBackColor = False
            Me.SurfaceSettings(1).MarkStyle = 0
            Me.SurfaceSettings(1).UseLine = True
            ' The pen takes its colour from ForeColor set a few lines above, so ForeColor must be
            ' assigned before the pen is built.
            Me.SurfaceSettings(1).MyPen = New Pen(Me.SurfaceSettings(1).ForeColor, 4)

            ReDim Preserve Me.WaterSettings(0)
            Me.WaterSettings(0).MyPen = New Pen(Color.Blue, 2)
            Me.WaterSettings(0).BackColor = Color.White
            Me.WaterSettings(0).ForeColor = Color.Black
            Me.WaterSettings(0).MarkSize = 5 'Not set to mark specific data point
            Me.WaterSettings(0).UseBackColor = True
            Me.WaterSettings(0).MarkStyle = ZedGraph.SymbolType.Plus

            ReDim Preserve Me.LayerLineSettings(0)
            Me.LayerLineSettings(0).MyPen = New Pen(Color.LightGray, 1)
            ' Layer lines are drawn as thin dashed light-grey lines.
            Me.LayerLineSettings(0).MyPen.DashStyle = Drawing2D.DashStyle.Dash
            Me.LayerLineSettings(0).BackColor = Color.White
            Me.LayerLineSettings(0).ForeColor = Color.Black
            Me.LayerLineSettings(0).MarkSize = 5 'Not set to mark specific data point
            Me.LayerLineSettings(0).UseBackColor = True
            Me.LayerLineSettings(0).MarkStyle = ZedGraph.SymbolType.Plus

        End Sub

        ''' <summary>
        ''' Applies the F_DriveEarth factor of each stage's soil code to that stage's wall and
        ''' support results. By default, only stages whose wall-0 stage reports FEM_IsCalculated are
        ''' scaled. Nothing here records that a stage was already scaled.
        ''' </summary>
        Public Sub AdjustWallSupportResultsForSafetyFactorAllStages(Optional CheckFEMcalcStatus As Boolean = True)
            Dim Gcode As New General_SoilCode
            Dim CodeIndex As Integer = Return_CurrentUserSoilCode()
            Reset_SoilCode(Gcode)
            For i = 0 To Me.GetNumberOfStages()
                Dim IsCalculated As Boolean = True
                If CheckFEMcalcStatus = True Then
                    IsCalculated = Me.Staging(0).S(i).FEM_IsCalculated
                End If
                If IsCalculated = True Then
                    ' Return_TempUserCode loads the soil code for stage i into Gcode, and S(0) of
                    ' Gcode then decides whether and by how much to scale.
                    Return_TempUserCode(i, CodeIndex, Gcode)
                    ' Scaling happens when either global-multiplier flag is set or
                    ' FEM_GlobalMultiplierMode is above zero.
                    If Gcode.S(0).UseGlobalMultiplierInParatie Or Gcode.S(0).UseGlobalMultiplierInLEM Or Gcode.S(0).FEM_GlobalMultiplierMode > 0 Then
                        AdjustWallSupportResultsForSafetyFactor(i, Gcode.S(0).F_DriveEarth)
                    End If
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Adjust the Safety Factor category results in LEM analysis (parattie, fixed earth support and free earth support)
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="tempMult"></param>
        ''' <remarks></remarks>
        Public Sub AdjustWallSupportResultsForSafetyFactor(ByRef MyN As Integer, ByRef tempMult As Double)
            ' For stage MyN, every staged wall's Wres moments and shears are multiplied by
            ' tempMult, as are hoop results when the section is a circular pile.
            For i = 0 To Me.GetNumberOfWalls()
                Multiply_WallM(Me.Staging(i).Wres, MyN, tempMult)
                Multiply_WallV(Me.Staging(i).Wres, MyN, tempMult)
                If Me.ShapeType = ShapeTypeEnum.CircularPile Then
                    Multiply_Wall_Hoop(Me.Staging(i).Wres, MyN, tempMult)
                End If
            Next i
            ' Each support's reaction is scaled, and its FEMres moments and shears when present.
            ' An exception leaves the remaining supports unscaled for this call, but wall elements
            ' are still processed.
            Try
                For Each S In Me.Supports
                    Multiply_SupportR(S, MyN, tempMult)
                    If S.FEMres IsNot Nothing Then S.FEMres(MyN).MultMomentsShears(tempMult)
                Next S
            Catch ex As Exception
            End Try
            If Me.WallElements.Count = 0 Then Exit Sub
            For i1 = 0 To WallElements.Count - 1
                ' Only wall elements active at stage MyN are scaled, with the same moment, shear
                ' and circular-pile hoop rule as the staged walls.
                If WallElements(i1).IsActive(MyN) Then
                    WallElements(i1).Multiply_WallM(WallElements(i1), MyN, tempMult)
                    WallElements(i1).Multiply_WallV(WallElements(i1), MyN, tempMult)
                    If Me.ShapeType = ShapeTypeEnum.CircularPile Then
                        WallElements(i1).Multiply_WallHoop(WallElements(i1), MyN, tempMult)
                    End If
                End If
            Next i1
        End Sub
        ''' <summary>
        ''' Calls ReverseMomentsShears on every stage of every support that has FEMres and is active
        ''' in that stage. Supports without FEMres are skipped.
        ''' </summary>
        Public Sub AdjustMomentShearSupportFEM()
            For Each S In Me.Supports
                If S.FEMres IsNot Nothing Then
                    For i = 0 To Me.GetNumberOfStages()
                        If S.IsActive(i) Then S.FEMres(i).ReverseMomentsShears()
                    Next i
                End If
            Next S
        End Sub
        ''' <summary>
        ''' For Type 3 supports with FEMres, each active stage gets end values from the FEM
        ''' stations. ML and VL come from the top values at the first station, and MR and VR from
        ''' the bottom values at the last station. S.M is set from the interior stations.
        ''' </summary>
        Public Sub SetLeftRightMomentsFEMslabs()
            Dim ML As Double
            Dim MR As Double
            For Each S In Me.Supports
                If S.Type = 3 Then
                    If S.FEMres IsNot Nothing Then
                        For i = 0 To Me.GetNumberOfStages()
                            If S.IsActive(i) Then
                                S.ML(i) = S.FEMres(i).Mt(0)
                                S.VL(i) = S.FEMres(i).Qt(0)
                                Dim i2 = S.FEMres(i).x.GetUpperBound(0)
                                S.MR(i) = S.FEMres(i).Mb(i2)
                                S.VR(i) = S.FEMres(i).Qb(i2)
                                ' S.M is set only when there are at least three stations, so that
                                ' interior ones exist. Otherwise S.M for that stage keeps its
                                ' previous value.
                                If i2 >= 2 Then
                                    ML = 0
                                    MR = 0
                                    ' Tracks the largest positive and most negative interior Mb,
                                    ' both starting from 0. For example, interior Mb of 5, -8 and
                                    ' 3 give ML = 5 and MR = -8. Since |-8| > 5, S.M becomes -8,
                                    ' and on equal magnitudes the positive value is kept.
                                    For ix = 1 To S.FEMres(i).x.GetUpperBound(0) - 1
                                        ML = Max(S.FEMres(i).Mb(ix), ML)
                                        MR = Min(S.FEMres(i).Mb(ix), MR)
                                    Next ix
                                    S.M(i) = ML
                                    If Abs(MR) > ML Then S.M(i) = MR
                                End If
                            End If
                        Next i
                    End If
                End If
            Next S
        End Sub
        ''' <summary>
        ''' Sets the FEM force in the Support Element Object according to the FEM results of the anchor member.
        ''' This should be called BEFORE the call to PassSupportElementMomentsFromFEMtoWallsAndSupports sub-routine
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub PassSupportElementAxialForcesFromFEM()
            ' For each support element and each active stage, Type 4 copies the last Nb value of
            ' FEMres into MySupport.Fx. Type 2 keeps its current Fx, and other types are
            ' untouched.
            For Each SE In Me.SupportElements
                ' The Try wraps one element, so a failure skips that element's remaining stages
                ' and moves on to the next element.
                Try
                    For i = 0 To Me.GetNumberOfStages()
                        If SE.IsActive(i) Then
                            Select Case SE.Type
                                Case 2 'GEO GRID REINFORCEMENT
                                    SE.MySupport.Fx(i) = SE.MySupport.Fx(i)
                                Case 4 'STRIPS
                                    SE.MySupport.Fx(i) = SE.FEMres(i).Nb(SE.FEMres(i).Nb.GetUpperBound(0))

                            End Select
                        End If
                    Next i
                Catch ex As Exception
                End Try
            Next SE
        End Sub
        ''' <summary>
        ''' For Type 7 supports, copies the last Nb value of each active stage's FEMres into Fx. A
        ''' failure abandons only that support's remaining stages.
        ''' </summary>
        Public Sub PassSupportPileAxialForcesFromFEM()
            For Each S In Me.Supports
                Try
                    For i = 0 To Me.GetNumberOfStages()
                        If S.IsActive(i) Then
                            Select Case S.Type
                                Case 7 'PILE
                                    S.Fx(i) = S.FEMres(i).Nb(S.FEMres(i).Nb.GetUpperBound(0))
                            End Select
                        End If
                    Next i
                Catch ex As Exception
                End Try
            Next S
        End Sub
        ''' <summary>
        ''' Makes every SupportElement hold one StageInput entry per stage index 0..NG, then
        ''' refreshes its connections. For NG = 4, a list of 3 entries gets copies of entry 2 at
        ''' indexes 3 and 4. A list of 7 entries loses entries 6 and 5.
        ''' </summary>
        Public Sub SupportElementConsistencyCheck()
            Dim NG As Integer = GetNumberOfStages()
            For Each SE In SupportElements
                Dim test = SE.StageInput.Count - 1
                If test <> NG Then
                    If test < NG Then
                        For i = test + 1 To NG
                            Dim SEst As New SupportElementStageParameters
                            ' New stages inherit the last existing stage's parameters, so this
                            ' branch needs at least one entry in StageInput.
                            SE.StageInput(test).CopyTo(SEst)
                            SE.StageInput.Add(SEst)
                        Next i
                    ElseIf test > NG Then
                        ' Removal runs from the end down, so each RemoveAt index is still valid
                        ' when reached.
                        For i = test To NG + 1 Step -1
                            SE.StageInput.RemoveAt(i)
                        Next i
                    End If
                End If
                ' CheckConnections2D runs for every element, whether or not its stage count
                ' changed.
                SE.CheckConnections2D(Me)
            Next
        End Sub
        ''' <summary>
        ''' Resets Sliding and Bearing Factor of Safety for MSE wall
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetMSEFS()
            ' Clears both MSE flags and sets the sliding, bearing and rotation factors to -1 for
            ' every stage entry of every wall. The loop uses each S list's own count rather than
            ' GetNumberOfStages.
            For j = 0 To Me.GetNumberOfWalls()
                For i = 0 To Me.Staging(j).S.Count - 1
                    Me.Staging(j).S(i).HasMSE_FSsliding = False
                    Me.Staging(j).S(i).FS_Sliding_MSE = -1
                    Me.Staging(j).S(i).HasMSE_FSbearing = False
                    Me.Staging(j).S(i).FS_Bearing_MSE = -1
                    Me.Staging(j).S(i).FS_ROT_MSE = -1
                Next i
            Next j
        End Sub
        ''' <summary>
        ''' set the values of the moments to zero below the stem
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub FEM_RTWALL_MOMENTSBELOWSTEM_ADJUST()
            ' For each RT wall that is not of gravity type, zeroes M, VI, VJ and P in all stages
            ' for the nodes below the stem level found by ReturnRTstemFEM.
            For i = 0 To GetNumberOfWalls()
                If Me.UseRT_Wall(i) Then
                    Select Case Me.Staging(i).RT_Wal.Type
                        Case RetainingWallType.Gravity_Retaining_Wall
                        Case Else
                            Dim CriticalIndex As Integer = ReturnRTstemFEM(Me.Staging(i).MyWall, i, Me.Staging(i).Wres)
                            Try
                                If CriticalIndex > 0 Then
                                    ' ReturnRTstemFEM searches a reversed copy of EL, and
                                    ' subtracting its index from GetNd maps it back onto Wres's
                                    ' node order. For example, GetNd 20 and CriticalIndex 6 zero
                                    ' rows 14 down to 0. A CriticalIndex of 0 or less leaves the
                                    ' results as they are.
                                    For j As Integer = Me.Staging(i).Wres.GetNd - CriticalIndex To 0 Step -1
                                        For k = 0 To Me.GetNumberOfStages()
                                            Me.Staging(i).Wres.RES.M(j, k) = 0
                                            Me.Staging(i).Wres.RES.VI(j, k) = 0
                                            Me.Staging(i).Wres.RES.VJ(j, k) = 0
                                            Me.Staging(i).Wres.RES.P(j, k) = 0
                                        Next k
                                    Next j
                                End If
                            Catch ex As Exception
                            End Try
                    End Select
                End If
            Next
        End Sub
        ''' <summary>
        ''' consider only the stem below the stem
        ''' </summary>
        ''' <param name="MyWinst"></param>
        ''' <param name="Windex"></param>
        ''' <param name="MyW"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnRTstem(ByRef MyWinst As WallInstance, ByRef Windex As Integer, ByRef MyW As WallResults) As Integer
            ' The stem level is the RT wall's y(0) plus the smaller of Th and Tt. Find_iAtEL looks
            ' it up in MyW, and walls that are not RT walls return GetNd.
            If MyWinst.UseRT_Wall Then
                Dim LastElevation As Double = Me.Staging(Windex).RT_Wal.y(0) + Min(Me.Staging(Windex).RT_Wal.Th, Me.Staging(Windex).RT_Wal.Tt)
                Return Find_iAtEL(MyW, LastElevation)
            Else
                Return MyW.GetNd
            End If
        End Function
        ''' <summary>
        ''' consider only the stem below the stem
        ''' </summary>
        ''' <param name="MyWinst"></param>
        ''' <param name="Windex"></param>
        ''' <param name="MyW"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnRTstemFEM(ByRef MyWinst As WallInstance, ByRef Windex As Integer, ByRef MyW As WallResults) As Integer
            ' Uses the same stem level as ReturnRTstem, but takes the elevations from
            ' Staging(Windex).Wres rather than MyW.
            If MyWinst.UseRT_Wall Then
                Dim EL() As Double
                Array_Copy(Me.Staging(Windex).Wres.RES.EL, EL, -1)
                ' The search runs on EL reversed, so the returned index counts from the opposite
                ' end of RES.EL.
                Array.Reverse(EL)
                Dim LastElevation As Double = Me.Staging(Windex).RT_Wal.y(0) + Min(Me.Staging(Windex).RT_Wal.Th, Me.Staging(Windex).RT_Wal.Tt)
                Return Find_iAtEL(EL, LastElevation)
            Else
                Return MyW.GetNd
            End If
        End Function
        ''' <summary>
        ''' Tests each consecutive pair of nodes as one segment and stops at the first intersection.
        ''' Nothing, an empty list or a single node gives False.
        ''' </summary>
        Public Function IntersectsLinePath(ByRef v As List(Of Node3D), ByRef nINTER As Node3D) As Boolean
            If v Is Nothing Then Return False
            If v.Count = 0 Then Return False
            For i = 0 To v.Count - 2
                If IntersectsLineSegment(v(i), v(i + 1), nINTER) Then Return True
            Next i
            Return False
        End Function
        ''' <summary>
        ''' Builds the section's plan line from wall 0's X,Y, with end offsets ProjectInfo.Left and
        ''' Right measured from that wall's X along AngleFromY, which is converted by RAD. For
        ''' example, a wall at (10,0) with Left 0, Right 30 and angle 0 gives a line from (0,0) to
        ''' (30,0).
        ''' </summary>
        Public Function IntersectsLineSegment(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef nINTER As Node3D) As Boolean

            Dim MyN1 As New Node3D
            Dim MyN2 As New Node3D
            Dim ang As Double = RAD(Me.AngleFromY)
            MyN1.X = Me.Staging(0).MyWall.X + (Me.ProjectInfo.Left - Me.Staging(0).MyWall.X) * Cos(ang)
            MyN1.Y = Me.Staging(0).MyWall.Y + (Me.ProjectInfo.Left - Me.Staging(0).MyWall.X) * Sin(ang)
            MyN2.X = Me.Staging(0).MyWall.X + (Me.ProjectInfo.Right - Me.Staging(0).MyWall.X) * Cos(ang)
            MyN2.Y = Me.Staging(0).MyWall.Y + (Me.ProjectInfo.Right - Me.Staging(0).MyWall.X) * Sin(ang)
            Return LineSegmentsIntesect(MyN1, MyN2, N1, N2, nINTER)
        End Function
        ''' <summary>
        ''' Removes support elements whose start connection is a Tunnel3D item with the given tag,
        ''' while end connections are not checked. Iterating from the end keeps RemoveAt from
        ''' shifting elements not yet visited.
        ''' </summary>
        Public Sub RemoveItemsConnectedToTunnelInstance(ByRef TAG_TO_MATCH As String)
            If Not Me.SupportElements Is Nothing Then
                If Me.SupportElements.Count > 0 Then
                    For i = Me.SupportElements.Count - 1 To 0 Step -1
                        If Me.SupportElements(i).ConnectionTypeStart = enumSupportLineStru.Tunnel3D Then
                            If Me.SupportElements(i).ConnectStartItemTag = TAG_TO_MATCH Then
                                Me.SupportElements.RemoveAt(i)
                            End If
                        End If
                    Next i
                End If
            End If
        End Sub
        ''' <summary>
        ''' Activates or deactivates supports in the list available all the walls in the project
        ''' </summary>
        ''' <param name="L">is a list of index of support in the Me.Support collection</param>
        ''' <param name="MyN"></param>
        ''' <param name="val">a boolean, True or False</param>
        ''' <remarks></remarks>
        Public Sub DeactivateActivateSupportList(ByRef L As List(Of Integer), ByRef MyN As Integer, ByRef val As Boolean)
            ' Indexes outside 0..Count-1 are skipped silently, and a repeated index just sets the
            ' same flag again.
            Dim UB As Integer = Me.Supports.Count - 1
            For Each ix In L
                If ix >= 0 And ix <= UB Then
                    Me.Supports(ix).IsActive(MyN) = val
                End If
            Next
        End Sub
        ''' <summary>
        ''' returns the library of supports (elevation count three list) for the designated wall in the project
        ''' </summary>
        ''' <param name="windex"></param>
        ''' <param name="TYP_TO_MATCH"></param>
        ''' <param name="MyN"></param>
        ''' <param name="SortElev" >Sort elevations from top to bottom</param>
        ''' <param name="AddOtherWallsAbove">of set to True other walls selected, otherwise return only supports on the selected wall</param>
        ''' <param name="DR_SIDE" >Direct shear side for adding  wall on top or below</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnSupportList(ByRef windex As Integer, ByRef TYP_TO_MATCH As List(Of Integer), ByRef MyN As Integer, ByVal SortElev As Boolean, ByVal AddOtherWallsAbove As Boolean, ByRef DR_SIDE As Integer) As List(Of Integer)
            ' Starts with this wall's supports that are active at MyN and whose Type is in
            ' TYP_TO_MATCH.
            Dim iSP As New List(Of Integer)
            For i = 0 To Me.Supports.Count - 1
                If Me.Supports(i).WallIndex = windex Then
                    If Me.Supports(i).IsActive(MyN) Then
                        If TYP_TO_MATCH.Contains(Me.Supports(i).Type) Then iSP.Add((i))
                    End If
                End If
            Next i

            If Me.GetNumberOfWalls > 0 Then

                If AddOtherWallsAbove Then
                    ' Walks neighbouring walls toward index 0 when DR_SIDE <= 0, and toward the
                    ' last wall otherwise. Each neighbour whose WallTopActive at stage MyN is
                    ' higher than this wall's adds its supports, and the walk stops at the first
                    ' neighbour that is not higher. For example, tops 12, 9 and 5 with windex 2
                    ' add walls 1 and 0, while tops 4, 9 and 5 add only wall 1.
                    If DR_SIDE <= 0 Then 'Active side and walls behind are on the left of the active side
                        If windex <> 0 Then
                            For k = windex - 1 To 0 Step -1
                                If Me.Staging(k).S(MyN).WallTopActive > Me.Staging(windex).S(MyN).WallTopActive Then
                                    iSP.AddRange(ReturnSupportListSimple(k, TYP_TO_MATCH, MyN))
                                Else
                                    Exit For
                                End If
                            Next k
                        End If
                    Else
                        Dim windex2 As Integer = Me.GetNumberOfWalls()
                        If windex <> windex2 Then
                            For k = windex + 1 To windex2
                                If Me.Staging(k).S(MyN).WallTopActive > Me.Staging(windex).S(MyN).WallTopActive Then
                                    iSP.AddRange(ReturnSupportListSimple(k, TYP_TO_MATCH, MyN))
                                Else
                                    Exit For
                                End If
                            Next k
                        End If
                    End If
                End If

            End If
            ' Sorting is left to the caller's flag, so unsorted lists keep Supports order: own
            ' wall first, then neighbours.
            If SortElev = True Then SortSupportElevationList(iSP)
            Return iSP
        End Function
        ''' <summary>
        ''' check only supports above the elevation for first stage
        ''' </summary>
        ''' <param name="Zmin"></param>
        ''' <param name="TYP_TO_MATCH"></param>
        ''' <param name="MyN"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnSupportListAboveElevation(ByRef Zmin As Double, ByRef TYP_TO_MATCH As List(Of Integer), ByRef MyN As Integer) As List(Of Integer)
            ' Merges ReturnSupportList results for every wall, using each wall's own DR_Side at
            ' MyN. An index can appear more than once, because a higher neighbour's supports enter
            ' both its own list and the lower wall's list.
            Dim iSP As New List(Of Integer)
            For i = 0 To Me.GetNumberOfWalls()
                Dim l As New List(Of Integer)
                l = ReturnSupportList(i, TYP_TO_MATCH, MyN, True, True, Me.Staging(i).S(MyN).DR_Side)
                iSP.AddRange(l)
            Next i
            If iSP.Count > 0 Then SortSupportElevationList(iSP)
            'Remove supports below Zmin
            If iSP.Count > 0 Then
                ' Filtering runs backwards after sorting so removals don't skip entries. Supports
                ' exactly at Zmin are kept.
                For i = iSP.Count - 1 To 0 Step -1
                    If Me.Supports(iSP(i)).Z < Zmin Then iSP.RemoveAt(i)
                Next i
            End If
            Return iSP
        End Function
        ''' <summary>
        ''' sort supports from top to bottom
        ''' </summary>
        ''' <param name="v"></param>
        ''' <remarks></remarks>
        Public Sub SortSupportElevationList(ByRef v As List(Of Integer))
            ' Exchange sort putting higher Z first. For Z values 3, 8 and 5, it swaps to 8, 3, 5,
            ' then to 8, 5, 3. SwapValues receives list items ByRef, and VB writes such property
            ' arguments back after the call.
            If v.Count > 1 Then
                For i = 0 To v.Count - 2
                    For j = i + 1 To v.Count - 1
                        If Me.Supports(v(i)).Z < Me.Supports(v(j)).Z Then SwapValues(v(i), v(j))
                    Next j
                Next i
            End If
        End Sub
        ''' <summary>
        ''' select only the supports for the current wall
        ''' </summary>
        ''' <param name="Windex"></param>
        ''' <param name="TYP_TO_MATCH"></param>
        ''' <param name="MyN"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnSupportListSimple(ByVal Windex As Integer, ByRef TYP_TO_MATCH As List(Of Integer), ByRef MyN As Integer) As List(Of Integer)
            ' Same filter as the first pass of ReturnSupportList: matching wall, active at MyN and
            ' a listed Type.
            Dim iSP As New List(Of Integer)
            For i = 0 To Me.Supports.Count - 1
                If Me.Supports(i).WallIndex = Windex Then
                    If Me.Supports(i).IsActive(MyN) Then
                        If TYP_TO_MATCH.Contains(Me.Supports(i).Type) Then iSP.Add(i)
                    End If
                End If
            Next i
            Return iSP
        End Function
        ''' <summary>
        ''' select only the supports for the current wall
        ''' </summary>
        ''' <param name="Windex"></param>
        ''' <param name="TYP_TO_MATCH"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnSupportListSimple(ByVal Windex As Integer, ByRef TYP_TO_MATCH As List(Of Integer))
            ' Like the overload above, but ignores stage activity, so inactive supports are
            ' included.
            Dim iSP As New List(Of Integer)
            For i = 0 To Me.Supports.Count - 1
                If Me.Supports(i).WallIndex = Windex Then
                    If TYP_TO_MATCH.Contains(Me.Supports(i).Type) Then iSP.Add(i)
                End If
            Next i
            Return iSP
        End Function
        ''' <summary>
        ''' select only the supports for the current wall
        ''' </summary>
        ''' <param name="TYP_TO_MATCH"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnSupportListSimple(ByRef TYP_TO_MATCH As List(Of Integer)) As List(Of Integer)
            ' Matches on Type only, across all walls and stages.
            Dim iSP As New List(Of Integer)
            For i = 0 To Me.Supports.Count - 1
                If TYP_TO_MATCH.Contains(Me.Supports(i).Type) Then iSP.Add(i)
            Next i
            Return iSP
        End Function
        ''' <summary>
        ''' Returns the index in iSP with the largest StressCheckGEO at stage MyN, keeping the
        ''' earlier one on ties. If no value exceeds 0, the first index is returned, and the list
        ''' must hold at least one index.
        ''' </summary>
        Public Function ReturnCriticalGeoSupportIndex(ByRef iSP As List(Of Integer), ByRef MyN As Integer) As Integer
            Dim Rmax As Double = 0
            Dim iX = iSP(0)
            For Each i In iSP
                If Me.Supports(i).StressCheckGEO(MyN) > Rmax Then
                    iX = i
                    Rmax = Me.Supports(i).StressCheckGEO(MyN)
                End If
            Next i
            Return iX
        End Function
        ''' <summary>
        ''' True when the SoilReinforcements list has items or any support has Type 9, 8 or
        ''' SurchargeMethod_Wedge_SoilThrustFirst.
        ''' </summary>
        Public Function HasSoilReinforcements() As Boolean
            If Not Me.SoilReinforcements Is Nothing Then
                If Me.SoilReinforcements.Count > 0 Then Return True
            End If
            For Each S In Me.Supports
                If S.Type = 9 Or S.Type = SurchargeMethod_Wedge_SoilThrustFirst Or S.Type = 8 Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Same Type test as HasSoilReinforcements, without looking at the SoilReinforcements list.
        ''' </summary>
        Public Function HasSoilReinforcementSupports() As Boolean
            For Each S In Me.Supports
                If S.Type = 9 Or S.Type = SurchargeMethod_Wedge_SoilThrustFirst Or S.Type = 8 Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Same Type test, limited to supports on wall Windex.
        ''' </summary>
        Public Function HasSoilReinforcementSupports(ByVal Windex As Integer) As Boolean
            For Each S In Me.Supports
                If S.WallIndex = Windex Then
                    If S.Type = 9 Or S.Type = SurchargeMethod_Wedge_SoilThrustFirst Or S.Type = 8 Then Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Hands the same three list objects, in array order, to the instance method of each
        ''' section that has soil reinforcements. Sections without them are skipped.
        ''' </summary>
        Public Shared Sub AdjustSoilReinforcementsIndexesGeoGrids(ByRef DS() As DesignSection, ByRef InitGrid As List(Of Integer), ByRef InitGeotext As List(Of Integer), ByRef InitStrips As List(Of Integer))
            For i = 0 To DS.GetUpperBound(0)
                If DS(i).HasSoilReinforcements Then DS(i).AdjustSoilReinforcementsIndexesGeoGrids(InitGrid, InitGeotext, InitStrips)
            Next i
        End Sub

    End Class

End Module
