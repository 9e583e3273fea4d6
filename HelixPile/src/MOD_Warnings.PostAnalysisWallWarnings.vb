Option Explicit On
Option Strict Off

Imports DeepEx
Imports DeepEx.soil
Imports DeepEx.soil.SoilStrength
Partial Module MOD_Warnings

    ''' <summary>
    ''' Builds one root node per design section with one child per warning. Nodes are addressed by
    ''' position, so the tree must be empty on entry for e.Nodes(t) to be section t.
    ''' </summary>
    Sub WarningsToTreeView(ByRef DS() As MOD_DesignSection.DesignSection, ByRef e As TreeView)
        Try
            Dim t, s, Stop1 As Integer
            Dim dum As String
            For t = 0 To DS.GetUpperBound(0)
                e.Nodes.Add("DS: " & DS(t).Name)

                ' Image 0 is a section. For children, 1 is unresolved and vital, 3 is unresolved
                ' and not vital, and 2 is resolved.
                e.Nodes(t).ImageIndex = 0
                e.Nodes(t).SelectedImageIndex = 0


                Stop1 = DS(t).MyWarnings.Count - 1

                If Stop1 >= 0 Then
                    For s = 0 To Stop1                      'Add a node for each warning
                        ' The number shown is the warning's position in MyWarnings. The stage is
                        ' appended only when StageNo >= 0, for example "2: Subject, Stage: 3".
                        dum = s & ": " & DS(t).MyWarnings(s).Subject
                        If DS(t).MyWarnings(s).StageNo >= 0 Then
                            dum = s & ": " & DS(t).MyWarnings(s).Subject & ", Stage: " & DS(t).MyWarnings(s).StageNo

                        End If
                        e.Nodes(t).Nodes.Add(dum)
                        If Not DS(t).MyWarnings(s).IsResolved Then 'Set image index
                            If DS(t).MyWarnings(s).Vital Then
                                e.Nodes(t).Nodes(s).ImageIndex = 1
                                e.Nodes(t).Nodes(s).SelectedImageIndex = 1
                            Else
                                e.Nodes(t).Nodes(s).ImageIndex = 3
                                e.Nodes(t).Nodes(s).SelectedImageIndex = 3
                            End If
                        Else
                            e.Nodes(t).Nodes(s).ImageIndex = 2
                            e.Nodes(t).Nodes(s).SelectedImageIndex = 2
                        End If
                    Next
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Each check sits in its own Try, so an exception in one check drops only that check's
    ''' warnings and the later checks still run. Warnings collect in W, and STW supplies the
    ''' standard warning templates by index.
    ''' </summary>
    Sub PerformPostAnalysisWarningChecks(ByRef DS As MOD_DesignSection.DesignSection, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep)

        'Wall Capacity----------------------------------------------------------
        Dim Nwalls, j As Integer
        Dim BuildingsExistB As Boolean
        Dim Nw As Integer
        Nw = DS.GetNumberOfWalls()
        For j = 0 To Nw

            Try

                Warnings_WallCapacity(DS.Staging(j).Wres, DS_Index, j, W, STW, DS.Staging(j).S)

            Catch ex As Exception

            End Try

        Next

        'New Wall element warnings---------------------------------------------------- 
        Dim e As Integer
        Try
            ' With no wall elements modelled, the element capacity and reinforcement checks are
            ' skipped entirely.
            If DS.WallElements.Count = 0 Then Exit Try  'No wall structure modeled

            Nwalls = DS.WallElements.Count - 1
            For e = 0 To Nwalls
                Warnings_WallElementCapacity(DS.WallElements(e), DS_Index, DS.WallElements(e).WallIndex, W, STW, e) '2/17/2014
                Warnings_WallElementReinforcement(DS.WallElements(e), W, STW, DS_Index, DS.WallElements(e).WallIndex, P3.WallSections, e)
            Next e


        Catch ex As Exception

        End Try

        'Toe Factor of safety for classical methods-----------------------------------------
        Dim DoThis As Boolean = True 'Default
        If DS.UseConventional Then  'Only relevant if using classical soil-structure interaction 
            Nw = DS.GetNumberOfWalls()
            For j = 0 To Nw
                DoThis = True
                'Skip Tieback checks for walls with MyTopTieback GeneralType = Tieback--------------------------------------------
                If DS.UseRT_Wall(j) And DS.Staging(j).RT_Wal.GeneralType = RT_WallType.Tieback Then
                    DoThis = False
                End If
                Try
                    If DoThis Then
                        Warnings_WallToeFS_Classical(DS.Staging(j).S, W, STW, DS_Index, j)
                    End If

                Catch ex As Exception

                End Try
            Next
        End If

        Try
            Warnings_SupportResults(DS, DS_Index, W, STW, P3)

        Catch ex As Exception

        End Try

        Try
            ' This check writes its warnings to DS.MyWarnings instead of W.
            Warnings_TiebackSupportsLGEO_vs_STR(DS, DS_Index, DS.MyWarnings, STW, DS.ProjectInfo) '20200713: Add warning if external tieback gets more load than default LGEO value is significant

        Catch ex As Exception

        End Try

        'GroundWater Flow-----------------------------------------
        Try
            'Seepage checks
            Warnings_GroundWaterFlow(DS, DS_Index, W, STW)

        Catch ex As Exception

        End Try


        'Wall Displacement-----------------------------------------
        Try
            Try
                ' Buildings or footings anywhere in the project switch every wall to the building
                ' displacement limit.
                If P3.Buildings.Count > 0 Then BuildingsExistB = True
                If P3.Footings.Count > 0 Then BuildingsExistB = True
            Catch ex2 As Exception
                ' If reading either collection throws, the flag becomes False, even if the
                ' buildings count had already set it to True.
                BuildingsExistB = False
            End Try

            For e = 0 To DS.GetNumberOfWalls()
                Warnings_WallDisplacement(DS.Staging(e).Wres, W, STW, DS_Index, e, BuildingsExistB)
            Next

        Catch ex As Exception

        End Try

        Try
            Warnings_BasalStability(DS, DS_Index, W, STW)

        Catch ex As Exception

        End Try

        Try
            For e = 0 To DS.GetNumberOfWalls
                Warnings_WallReinforcement(DS.Staging(e).Wres, W, STW, DS_Index, e, DS.GetWallSection(e, P3))
            Next
        Catch

        End Try

        Try
            Warnings_SlopeStability(DS, DS_Index, 0, W, STW)

        Catch ex As Exception

        End Try

        Try
            Warnings_WaleBeams(DS, DS_Index, W, STW)
        Catch ex As Exception

        End Try
        Try
            Warnings_Axisymmetric(DS, DS_Index, W, STW, P3)
        Catch ex As Exception
        End Try

    End Sub

    Sub Warnings_WallCapacity(ByRef MyW As MOD_WallResults.WallResults, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef ST As List(Of Stage))

        Try
            ' Together with the EL(i) test below, this limits a stage to the band from Top - L up
            ' to Top. Stages whose EL(i) falls outside that band add no moment or shear ratios.
            Dim Total_length As Double = MyW.RES.Top - MyW.RES.L
            Dim Load_length, MaxI_a_Posm, MaxI_a_Negm, MaxI_a_Posv, MaxI_a_Negv, MaxM_pos, MaxM_Neg, MaxV_pos, MaxV_Neg As Double
            Dim j, i As Integer
            For i = 0 To MyW.RES.M.GetUpperBound(1)      '(stage)
                MaxI_a_Posm = 0
                MaxI_a_Negm = 0
                MaxI_a_Posv = 0
                MaxI_a_Negv = 0
                MaxM_pos = 0
                MaxM_Neg = 0
                ' The maxima are reset for each stage, so each stage can add at most one warning
                ' of each kind. Stages where the base wall is inactive are skipped.
                If ST(i).BaseWallIsActive Then
                    For j = 0 To MyW.RES.M.GetUpperBound(0)  'each node
                        Load_length = 0
                        'Allow results to be reported at least above the exposed toe---------------------------------
                        If MyW.RES.EL(i) <= MyW.RES.Top AndAlso Total_length <= MyW.RES.EL(i) Then

                            'Moment utilization-------------------------------------------------
                            Try
                                If MyW.RES.M(j, i) < 0 Then
                                    If MyW.RES.MultR(j, i) > 0 Then

                                        ' The utilisation is |M / capacity|. For example, M = -150
                                        ' with MultR = 120 gives 1.25, which is above 1 and raises
                                        ' a warning carrying 150. Negative moments are checked
                                        ' against MultR and positive ones against MultL.
                                        Load_length = Math.Abs(MyW.RES.M(j, i) / MyW.RES.MultR(j, i))

                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If

                                    ' Only the node with the highest ratio in this stage sets the
                                    ' reported moment, so the warning shows the governing moment
                                    ' rather than the largest one.
                                    If MaxI_a_Negm < Load_length Then
                                        MaxI_a_Negm = Math.Max(MaxI_a_Negm, Load_length)
                                        MaxM_Neg = Math.Abs(MyW.RES.M(j, i))
                                    End If
                                ElseIf MyW.RES.M(j, i) > 0 Then
                                    If MyW.RES.MultL(j, i) > 0 Then

                                        Load_length = Math.Abs(MyW.RES.M(j, i) / MyW.RES.MultL(j, i))
                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If

                                    If MaxI_a_Posm < Load_length Then
                                        MaxI_a_Posm = Math.Max(MaxI_a_Posm, Load_length)
                                        MaxM_pos = Math.Abs(MyW.RES.M(j, i))
                                    End If

                                End If
                            Catch
                            End Try

                            'Positive Vertical shear
                            Try
                                If MyW.RES.VI(j, i) < 0 Then
                                    If MyW.RES.VultR(j, i) > 0 Then

                                        Load_length = Math.Abs(MyW.RES.VI(j, i) / MyW.RES.VultR(j, i))

                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If

                                    If MaxI_a_Negv < Load_length Then
                                        MaxI_a_Negv = Math.Max(MaxI_a_Negv, Load_length)
                                        MaxV_Neg = Math.Abs(MyW.RES.VI(j, i))
                                    End If

                                ElseIf MyW.RES.VI(j, i) > 0 Then
                                    If MyW.RES.VultL(j, i) > 0 Then

                                        Load_length = Math.Abs(MyW.RES.VI(j, i) / MyW.RES.VultL(j, i))
                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If

                                    If MaxI_a_Posv < Load_length Then
                                        MaxI_a_Posv = Math.Max(MaxI_a_Posv, Load_length)
                                        MaxV_pos = Math.Abs(MyW.RES.VI(j, i))
                                    End If

                                End If
                            Catch

                            End Try
                            'Negative Vertical shear
                            Load_length = 0
                            Try
                                If MyW.RES.VJ(j, i) < 0 Then
                                    If MyW.RES.VultR(j, i) > 0 Then

                                        Load_length = Math.Abs(MyW.RES.VJ(j, i) / MyW.RES.VultR(j, i))

                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If

                                    If MaxI_a_Negv < Load_length Then
                                        MaxI_a_Negv = Math.Max(MaxI_a_Negv, Load_length)
                                        MaxV_Neg = Math.Abs(MyW.RES.VJ(j, i))
                                    End If

                                ElseIf MyW.RES.VJ(j, i) > 0 Then
                                    If MyW.RES.VultL(j, i) > 0 Then

                                        Load_length = Math.Abs(MyW.RES.VJ(j, i) / MyW.RES.VultL(j, i))
                                    Else
                                        'greater than allowed
                                        Load_length = 1000
                                    End If
                                    If MaxI_a_Posv < Load_length Then
                                        MaxI_a_Posv = Math.Max(MaxI_a_Posv, Load_length)
                                        MaxV_pos = Math.Abs(MyW.RES.VJ(j, i))
                                    End If

                                End If
                            Catch

                            End Try
                        End If

                    Next

                    ' Standard warnings 0 to 3 are positive moment, negative moment, positive
                    ' shear and negative shear. A ratio of exactly 1 does not warn.
                    If MaxI_a_Posm > 1 Then
                        'Add warning for each direction, and for shear along and across
                        STW(0).AddFromStandardWarning(W, STW(0), DS_Index, Windex, i, i, "", Math.Round(MaxM_pos, 3), "")
                    End If

                    If MaxI_a_Negm > 1 Then
                        'Add warning for each direction, and for shear along and across
                        STW(1).AddFromStandardWarning(W, STW(1), DS_Index, Windex, i, i, "", Math.Round(MaxM_Neg, 3), "")
                    End If

                    If MaxI_a_Posv > 1 Then
                        'Add warning for each direction, and for shear along and across
                        STW(2).AddFromStandardWarning(W, STW(2), DS_Index, Windex, i, i, "", Math.Round(MaxV_pos, 3), "")
                    End If

                    If MaxI_a_Negv > 1 Then
                        'Add warning for each direction, and for shear along and across
                        STW(3).AddFromStandardWarning(W, STW(3), DS_Index, Windex, i, i, "", Math.Round(MaxV_Neg, 3), "")
                    End If

                End If

            Next i
        Catch
        End Try

    End Sub

    'Toe factors of safety--------------------------------------------------------
    Sub Warnings_WallToeFS_Classical(ByRef ST As List(Of Stage), ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_index As Integer, ByRef Windex As Integer)
        Dim WElstr As String
        Dim FS As Double
        Dim index As Integer
        Try
            If Windex = 0 Then WElstr = " (1st wall)"
            If Windex = 1 Then WElstr = " (Right wall)"
            ' Walls beyond the second get no space or parentheses. For example, Windex 2 gives
            ' "Wall2".
            If Windex > 1 Then WElstr = "Wall" & Windex

            Dim Stage As Integer
            For Stage = 0 To ST.Count - 1
                'Toe stability with classical soil structure interaction options
                If (Not ST.Item(Stage).UseMultipleCodes) And (Not ST.Item(Stage).SoilCode_Use) Then
                    If ST.Item(Stage).Use_FS_ROT Then

                        FS = ST.Item(Stage).ToeFSrot
                        index = 12
                        If STW(index).CompareToValue(STW(index), FS, ST.Item(Stage).ToeFS_required.FS_toe_Rotation) Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Rotation)
                        End If
                    End If

                    If ST.Item(Stage).Use_FS_PAS Then

                        FS = ST.Item(Stage).ToeFSpas
                        index = 13
                        If STW(index).CompareToValue(STW(index), FS, ST.Item(Stage).ToeFS_required.FS_toe_Passive) Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Passive)
                        End If
                    End If

                    If ST.Item(Stage).Use_FS_Embed Then
                        FS = ST.Item(Stage).ToeFSembed
                        index = 14

                        If STW(index).CompareToValue(STW(index), FS, ST.Item(Stage).ToeFS_required.FS_toe_Length) Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Length)
                        End If
                    End If
                Else
                    'Toe stability with classical soil structure interaction options
                    If ST.Item(Stage).Use_FS_ROT Then
                        FS = ST.Item(Stage).ToeFSrot
                        index = 12

                        ' When multiple codes or a soil code apply, the toe safety factors are
                        ' taken as already factored, so the trigger is FS < 1 instead of the
                        ' stage's required value.
                        If FS < 1 Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Rotation)
                            ' This writes Recommend onto the last entry of W, so the warning added
                            ' just above must be the last item in W. If no required value is
                            ' available, 1 is recommended.
                            W(W.Count - 1).Recommend = 1
                            If ST.Item(Stage).ToeFS_required.FS_toe_Rotation.IsAvailable Then
                                W(W.Count - 1).Recommend = ST.Item(Stage).ToeFS_required.FS_toe_Rotation.FSval
                            End If

                        End If
                    End If

                    If ST.Item(Stage).Use_FS_PAS Then
                        FS = ST.Item(Stage).ToeFSpas
                        index = 13
                        If FS < 1 Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Passive)
                            W(W.Count - 1).Recommend = 1
                            If ST.Item(Stage).ToeFS_required.FS_toe_Passive.IsAvailable Then
                                W(W.Count - 1).Recommend = ST.Item(Stage).ToeFS_required.FS_toe_Passive.FSval
                            End If
                        End If
                    End If

                    If ST.Item(Stage).Use_FS_Embed Then
                        FS = ST.Item(Stage).ToeFSembed
                        index = 14
                        If FS < 1 Then
                            STW(index).AddFromStandardWarning(W, STW(index), DS_index, Windex, Stage, Stage, "", FS, WElstr, ST.Item(Stage).ToeFS_required.FS_toe_Length)
                            W(W.Count - 1).Recommend = 1
                            If ST.Item(Stage).ToeFS_required.FS_toe_Length.IsAvailable Then
                                W(W.Count - 1).Recommend = ST.Item(Stage).ToeFS_required.FS_toe_Length.FSval
                            End If
                        End If
                    End If

                End If
            Next Stage
        Catch
        End Try


    End Sub

    Sub Warnings_WallDisplacement(ByRef MyW As MOD_WallResults.WallResults, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByVal DS_Index As Integer, ByVal Windex As Integer, ByVal BuildingsExistB As Boolean)

        Try
            Dim I As Integer
            Dim X As Integer
            Dim iMaxStage As Integer
            Dim prevmax, max, min As Double

            For I = 0 To MyW.dx.GetUpperBound(1) 'At current wall stage, (0 is always current)

                ' max and min are never reset between stages, so they build one envelope over all
                ' stages, and iMaxStage ends as the last stage that enlarged it. For example,
                ' stage 0 peaks at 0.01 and stage 1 reaches -0.03 at some node, so the envelope
                ' becomes 0.03 and iMaxStage = 1.
                prevmax = Math.Max(max, Math.Abs(min))
                For X = 0 To MyW.dx.GetUpperBound(0)    'At each node
                    max = Math.Max(max, MyW.dx(X, I))
                    min = Math.Min(min, MyW.dx(X, I))


                Next
                If Math.Max(max, Math.Abs(min)) > prevmax Then iMaxStage = I
            Next

            If Not BuildingsExistB Then
                'assume moderately tolerant of displacement near critical buildings

                Dim dumdoub As Double
                X = 23
                ' The value compared and reported is the envelope over every stage, rounded to 3
                ' decimals, not the value at iMaxStage alone.
                dumdoub = Math.Round(Math.Max(max, Math.Abs(min)), 3)
                ' Standard warning 23 holds the limit used without buildings and 24 the limit used
                ' with them. The stage recorded on the warning is iMaxStage.
                If STW(X).CompareToValue(STW(X), dumdoub) Then
                    Dim dumobj
                    STW(X).AddFromStandardWarning(W, STW(X), DS_Index, Windex, iMaxStage, iMaxStage, "", dumdoub, dumobj)
                End If


            Else
                'When buildings present, increase allowable top displacements
                Dim dumdoub As Double
                X = 24

                dumdoub = Math.Round(Math.Max(max, Math.Abs(min)), 3)
                If STW(X).CompareToValue(STW(X), dumdoub) Then
                    Dim dumobj
                    STW(X).AddFromStandardWarning(W, STW(X), DS_Index, Windex, iMaxStage, iMaxStage, "", dumdoub, dumobj)
                End If
            End If

        Catch
        End Try


    End Sub

End Module
