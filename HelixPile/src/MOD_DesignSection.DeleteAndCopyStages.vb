' Deletes, inserts and copies construction stages in a design section, keeping every stage-indexed
' list in step with the stage list. Deleting works at two levels: the multi-section DeleteStageDS
' syncs each child section from its parent and deletes the stage in both. The single-section
' DeleteStageDS wraps DeleteStage, which walks each subsystem in turn and removes stage MyN from
' it. InsertStage and PasteStage go the other way and use the CopyStage_ helpers to move surface,
' surcharge, line load, water and pile data from one stage index to another.
Partial Module MOD_DesignSection

    Partial Public Class DesignSection
        ' INFO ABOUT THE DESIGN SECTION

        ' SECTION LOADS

        ' STRIP LOADS

        ' TRAINS

        ' SUPPORTS (ABUTMENTS, SHEET PILES, BULKHEADS, ETC...)

        ' SUPPORT ELEMENTS
        ' LINK TO DO TYPE FOR ANALYSIS
        ' SLOPE STABILITY SOIL NAILS

        ' SLOPE STABILITY MONTE CARLO ANALYSIS

        ' SPREAD FOOTINGS
        Public Sub Del_Stage_Surcharges(ByRef S As List(Of Surcharge), ByVal MyN As Integer, ByVal nST As Integer)

            ' On an empty list nS is -1, so the loop below does nothing.
            Dim nS As Integer = S.Count - 1
            ' If MyN is above nST, nothing is removed. Otherwise each surcharge's Q loses
            ' entry MyN, and later entries move down by one.
            If MyN > nST Then Exit Sub
            ' RemoveAt throws if a surcharge's Q has no entry MyN; nothing here catches it, so the
            ' caller's Try decides what happens.
            For i = 0 To nS
                S(i).Q.RemoveAt(MyN)
            Next i

        End Sub

        ''' <summary>
        ''' A deletion in one section has to reach its linked sections too. Each child is first
        ''' refreshed from the parent with Copy_DesignSection while the parent still holds stage
        ''' MyN. Then stage MyN is removed from that child, and finally from the parent.
        ''' </summary>
        Public Sub DeleteStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer, ByRef MyN As Integer, ByRef ResetStageCur As Boolean, ByRef P3 As Project3D_Deep)

            Dim AllChildrenI() As Integer
            Dim DoNotLinkAnalysisTypeB As Boolean

            FindAllChildrenIndexes(AllChildrenI, nSection, P3)
            Dim MyParent As Integer = GetMyDSparent(DS, nSection)

            If AllChildrenI IsNot Nothing Then
                For i = 0 To AllChildrenI.GetUpperBound(0)
                    Try
                        Dim ii As Integer = AllChildrenI(i)
                        ' The second link flag passed to the copy is the inverse of the child's
                        ' own DoNotLinkAnalysisType. For example, a child with True gets False
                        ' here.
                        DoNotLinkAnalysisTypeB = True : If DS(ii).DoNotLinkAnalysisType = True Then DoNotLinkAnalysisTypeB = False
                        ' A failure on one child is swallowed by the Try, so the other children
                        ' and the parent are still processed.
                        DS(MyParent).Copy_DesignSection(DS(ii), True, True, True, True, True, True, False, False, False, False, DS(ii).DoNotLinkAnalysisType, DoNotLinkAnalysisTypeB, True, P3)
                        DS(ii).DeleteStageDS(MyN, P3)
                        ' Clamps the current stage to the new stage count. For example, StageCur 5
                        ' with 4 stages left becomes 4.
                        If ResetStageCur Then DS(ii).StageCur = Math.Min(DS(ii).StageCur, DS(ii).GetNumberOfStages)
                    Catch ex As Exception

                    End Try
                Next i
            End If
            ' The parent is processed even when the section has no children.
            DS(MyParent).DeleteStageDS(MyN, P3)
            If ResetStageCur Then DS(MyParent).StageCur = Math.Min(DS(MyParent).StageCur, DS(MyParent).GetNumberOfStages)

        End Sub
        ''' <summary>
        ''' This is the single-section entry point. Errors inside DeleteStage that no inner Try
        ''' catches end up in the message box below, and the rest of that deletion is skipped.
        ''' </summary>
        Public Sub DeleteStageDS(ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            ' FOR DELETE STAGE OF ALL SOIL MODELS
            IsCalculated = False

            Try
                ' Nstages is refreshed before the deletion and again after it, and once more after
                ' the reset, so it matches the section's final state.
                Nstages = GetNumberOfStages()

                DeleteStage(MyN, Me, P3)

            Catch ex As Exception
                MsgBox(ex.ToString, vbOKOnly + vbApplicationModal, MyProgName & ":  ERROR DELETING STAGE")

            End Try

            Nstages = GetNumberOfStages()
            ' The section is reset as uncalculated because its results no longer match the stage
            ' list.
            ResetCalculatedDesignSection(Me, False)
            Nstages = GetNumberOfStages()
        End Sub
        Public Sub DeleteStage(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            ' This function will delete a stage from the project
            ' Trust me, this is a very complicated subroutine that uses many subroutines within Section to fix up what the
            ' user wants to do.  Deleting Stuff

            Dim i As Integer, j As Integer
            ' KMAX is the stage count before anything is removed. Several steps below compare MyN
            ' against it.
            Dim KMAX As Integer = DS.GetNumberOfStages()


            ' Each subsystem is handled in its own Try, so one failure does not stop the others.
            If KMAX > 0 Then

                ' Reset staging

                Try
                    ' The loop runs from 0 up to and including GetNumberOfWalls.
                    For X As Integer = 0 To DS.GetNumberOfWalls
                        DS.Staging(X).DeleteStage(MyN)
                    Next
                Catch ex As Exception
                    MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error deleting stage for stage options")
                End Try

                Try
                    Delete_StageForCrews(TEAM, MyN)
                Catch ex As Exception

                End Try

                Try
                    Del_Stage_Wall(DS.Staging(0).Wres, MyN, KMAX)
                Catch ex As Exception

                End Try
                Try
                    ' The first element's DeleteStage is given the whole list, so it acts on every
                    ' element. If the list is empty, the exception is swallowed.
                    DS.WallElements(0).DeleteStage(MyN, DS.WallElements)
                Catch ex As Exception

                End Try

                ' WALE BEAMS

                Try
                    DS.WaleBeams(0).DeleteStage(MyN, False, DS.WaleBeams)
                Catch ex As Exception

                End Try

                ' LayerLines
                Try
                    For j = 0 To DS.LayerLines.Count - 1
                        DS.LayerLines(j).RemoveStage(MyN)
                    Next j
                Catch ex As Exception

                End Try
                Try
                    For j = 0 To DS.PorePressureLines.Count - 1
                        DS.PorePressureLines(j).RemoveStage(MyN)
                    Next j
                Catch ex As Exception

                End Try

                Try
                    Dim XW As Integer = DS.Supports.Count - 1
                    ' Del_Stage_Supports receives KMAX so it can compare MyN with the old stage
                    ' count.
                    Del_Stage_Supports(DS.Supports, MyN, KMAX)
                Catch ex As Exception

                End Try

                Try
                    For j = 0 To DS.SoilNails.Count - 1
                        DS.SoilNails(j).DeleteStage(MyN)
                    Next j
                Catch ex As Exception

                End Try
                Try
                    For j = 0 To DS.SoilReinforcements.Count - 1
                        DS.SoilReinforcements(j).DeleteStage(MyN)
                    Next j
                Catch ex As Exception

                End Try
                Try
                    SoilNailFacing.DeleteStage(MyN, DS.SoilNailFacings)
                Catch ex As Exception

                End Try

                Try
                    For j = 0 To DS.SupportElements.Count - 1
                        DS.SupportElements(j).DeleteStage(MyN, KMAX)
                    Next j
                Catch ex As Exception

                End Try

                Try
                    If DS.LineLoads.Count > 0 Then
                        ' Stage data is deleted first. Surface line loads are re-fitted in the
                        ' next step, so they match the shifted stage arrays.
                        LineLoad.Delete_Stage_LineLoads(DS.LineLoads, MyN, KMAX)
                    End If
                Catch ex As Exception

                End Try

                Try
                    For j = 0 To DS.LineLoads.Count - 1
                        If DS.LineLoads(j).IsSurface Then AdjustSurfaceLineLoad(DS.LineLoads(j), DS, P3)
                    Next j
                Catch ex As Exception

                End Try

                Try
                    Dim XW2 As Integer = DS.Surcharges.Count - 1
                    ' Del_Stage_Surcharges leaves everything unchanged when MyN is greater than
                    ' KMAX.
                    Del_Stage_Surcharges(DS.Surcharges, MyN, KMAX)

                Catch ex As Exception

                End Try

                Try
                    For j = 0 To DS.Surcharges.Count - 1
                        ' Surface surcharges are re-fitted only after their stage entries have
                        ' been shifted.
                        If DS.Surcharges(j).IsSurface Then AdjustSurfaceSurcharge(DS.Surcharges(j), DS)
                    Next j
                Catch ex As Exception

                End Try

                ' last stage, delete footing if it is the last stage of all sections...
                Dim ktest As Integer = 0

                Try
                    ' ktest becomes the largest stage count among all sections in the project.
                    Dim NN As Integer = P3.DesignSections.GetUpperBound(0)
                    For s = 0 To NN
                        ktest = Math.Max(ktest, P3.DesignSections(s).GetNumberOfStages)
                    Next s
                Catch ex As Exception

                End Try
                Try
                    ' Footings belong to the project, not to one section. A stage is erased from
                    ' them only if the first footing's IsActive array reaches past ktest. For
                    ' example, an upper bound of 5 with ktest 4 erases, while an upper bound of 4
                    ' does not.
                    If P3.Footings(0).IsActive.GetUpperBound(0) > ktest Then
                        For s = 0 To P3.Footings.Count - 1
                            P3.Footings(s).Erase_Stage(MyN, DS)
                        Next s
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' The groundwater elevation for the remaining stages is set from the first
                    ' staging's water data.
                    Set_GroundWaterEL(DS.Staging(0).Water, MyN, KMAX, DS, 0)
                Catch ex As Exception

                End Try
                Try
                    Dim ktest2 As Integer = DS.GetNumberOfStages
                    ' Buildings use the same test against ktest as footings.
                    If P3.Buildings(0).IsActive.GetUpperBound(0) > ktest Then
                        For s = 0 To P3.Buildings.Count - 1
                            P3.Buildings(s).DeleteStage(MyN, DS, P3)
                        Next s
                    End If
                Catch ex As Exception

                End Try
                Try
                    PrescribedLoad.DeleteStage_PrescribedLoads(DS.PrescribedLoads, MyN)
                Catch ex As Exception

                End Try
                Try
                    For j = 0 To DS.MomentLoads.Count - 1
                        DS.MomentLoads(j).DeleteStage(MyN)
                    Next j
                Catch ex As Exception

                End Try

                Try
                    SOIL_CHANGE.Delete_Stage_ForSoilChange(DS.Soil_Changes, MyN)
                Catch ex As Exception

                End Try

                Try
                    For i = 0 To DS.MAT_Changes.Count - 1
                        DS.MAT_Changes(i).DeleteStage(MyN)
                    Next i
                Catch ex As Exception

                End Try

                ' This call and the two unwrapped calls below are outside any Try. An exception
                ' from them skips the remaining steps and reaches the caller's message box.
                HeelBlocks_DeleteStage(DS, MyN)

                Try
                    If DS.Trains.Count > 0 Then

                        For i = 0 To DS.Trains.Count - 1
                            DS.Trains(i).DeleteStage(MyN)
                        Next i
                    End If
                Catch ex As Exception
                End Try

                ' Embankment base points are rebuilt for every stage and train after the trains'
                ' stage entries have been removed.
                Call TrainTrackLoad.SetEmbankmentBasePTSallStagesAllTrains(DS, P3)

                Try
                    For Each TI In DS.TunnelInstances
                        TI.DeleteStage(MyN)
                    Next
                Catch ex As Exception
                End Try

                Try
                    SoilZone.DeleteStage(MyN, DS.SoilZones)
                Catch ex As Exception
                End Try

                Try
                    StoneColumn.DeleteStage(MyN, DS.StoneColumns)
                Catch ex As Exception
                End Try

                SlopeStabilityStageAssumptions.DeleteStage(MyN, DS.SlopeStageAssumptions)

            End If

        End Sub
        ''' <summary>
        ''' Appends a stage and shifts data upward so that a fresh slot opens at MyN. When MyN is
        ''' the old last index, no data is shifted; the old last stage's name moves to the new last
        ''' slot instead.
        ''' </summary>
        Public Sub InsertStage(ByRef ST As List(Of Stage), ByVal MyN As Integer)
            ' insert a stage in current slope
            Dim j As Integer, K As Integer, NO As String

            Nstages = ST.Count - 1
            K = Nstages
            If MyN = K Then
                ' The old last stage's name is saved here and restored at the end when inserting
                ' at the last index.
                NO = Stages(MyN).name
            End If
            Nstages = Nstages + 1
            K = Nstages
            ' After this call the new last index is K.
            AddStage(Stages(), Nstages)

            If MyN < K - 1 Then
                ' The loop runs downward so that each stage is read before it is overwritten. For
                ' example, with stages 0 to 3 and MyN 1, K is 4 and the copies are 3 to 4, then 2
                ' to 3, then 1 to 2.
                For j = K To MyN + 1 Step -1
                    Stages(j).name = Stages(j - 1).name
                    CopyStage_Surface(ST, j - 1, j)

                    Try
                        CopyStage_Surcharges(Surcharges, j - 1, j)
                        AdjustSurfaceLoads(Me)
                    Catch ex As Exception
                    End Try

                    Try
                        Dim XW As Integer = LineLoads.Count - 1
                        CopyStage_LineLoads(LineLoads, j - 1, j)
                    Catch ex As Exception
                    End Try

                    Try
                        CopyStage_Water(j - 1, j)
                    Catch ex As Exception
                    End Try


                    For Each PL As Pile In PileSupports
                        Try
                            PL.MyPile.CopyStage(j - 1, j)
                        Catch ex As Exception

                        End Try
                    Next

                Next j

                Try
                    ' The opened slot gets the next stage's start date as both its start and end,
                    ' with zero duration and overlap.
                    Stages(MyN).Stage_StartDate = Stages(MyN + 1).Stage_StartDate
                    Stages(MyN).Stage_EndDate = Stages(MyN + 1).Stage_StartDate
                    Stages(MyN).Stage_Duration = 0.0#
                    Stages(MyN).Stage_Overlap = 0.0#
                Catch ex As Exception

                End Try

            End If
            For Each PL As Pile In PileSupports
                ' Each pile also inserts its own stage at MyN, besides the per-stage copies made
                ' in the loop above.
                PL.InsertStage(MyN)
            Next

            Stages(MyN).name = "New stage " & MyN
            ' For example, with stages 0 to 3 and MyN 3, stage 3 becomes "New stage 3" and the
            ' appended stage 4 takes stage 3's old name.
            If MyN = K - 1 Then
                j = Stages.Count - 1
                Stages(j).name = NO

            End If
        End Sub
        ''' <summary>
        ''' The target surface is resized to the source's length, so a longer target is shortened.
        ''' Then each point is assigned, and method settings are copied with fixed flags.
        ''' </summary>
        Public Sub CopyStage_Surface(ByRef ST As List(Of Stage), ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            Dim i As Integer, j As Integer

            j = ST(MyN1).SurfaceL.GetUpperBound(0)
            ReDim Preserve ST(MyN2).SurfaceL(j)
            For i = 0 To j
                ST(MyN2).SurfaceL(i) = ST(MyN1).SurfaceL(i)
            Next i

            CopyStage_Methods(ST(MyN1), ST(MyN2), False, True, False)

        End Sub

        ''' <summary>
        ''' This works like CopyStage_Surface but takes Stage objects directly, and it copies method
        ''' settings only when CopyMethodsB is True.
        ''' </summary>
        Public Sub CopyStage_Surfaces(ByRef ST1 As Stage, ByRef ST2 As Stage, ByRef CopyMethodsB As Boolean)
            Dim i As Integer, j As Integer

            j = ST1.SurfaceL.GetUpperBound(0)
            ReDim Preserve ST2.SurfaceL(j)
            For i = 0 To j
                ST2.SurfaceL(i) = ST1.SurfaceL(i)
            Next i

            If CopyMethodsB = True Then CopyStage_Methods(ST1, ST2, False, True, False)

        End Sub

        Public Sub Copy_Surface(ByRef S1() As Dpoint, ByRef S2() As Dpoint)
            Dim i As Integer, j As Integer
            j = S1.GetUpperBound(0)
            ' An empty source, with upper bound -1, leaves S2 untouched instead of resizing it.
            If j < 0 Then Exit Sub
            ReDim Preserve S2(j)
            For i = 0 To j
                S2(i).X = S1(i).X
                S2(i).Y = S1(i).Y
            Next i

        End Sub
        Public Sub CopyStage_Surcharges(ByRef S As List(Of Surcharge), ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            Dim I As Integer
            For I = 0 To S.Count - 1

                S(I).CopyStage(MyN1, MyN2)

            Next I


        End Sub
        ''' <summary>
        ''' Only IsActive, Px, Pz and Z are copied. Every array must already have index MyN2,
        ''' otherwise it throws.
        ''' </summary>
        Public Sub CopyStage_LineLoads(ByRef L As List(Of LineLoad), ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            Dim i As Integer, n1 As Integer, n2 As Integer
            n1 = MyN1
            n2 = MyN2
            For i = 0 To L.Count - 1
                L(i).IsActive(n2) = L(i).IsActive(n1)
                L(i).Px(n2) = L(i).Px(n1)
                L(i).Pz(n2) = L(i).Pz(n1)
                L(i).Z(n2) = L(i).Z(n1)
            Next i
        End Sub
        Public Sub CopyStage_Water(ByVal MyN1 As Integer, ByVal MyN2 As Integer)
            Stages(MyN1).Water.CopyTo(Stages(MyN2).Water, True, True)

        End Sub
        ''' <summary>
        ''' Overwrites stage N2 with stage N1's surface, pile, surcharge, line load and water data.
        ''' Pasting a stage onto itself does nothing.
        ''' </summary>
        Public Sub PasteStage(ByVal N1 As Integer, ByVal N2 As Integer, ByRef DS As DesignSection)

            If N1 <> N2 Then
                Try

                    If DS.Stages(N2) Is Nothing Then
                        ' A missing target stage is created through the first staging's S list
                        ' before it is copied into.
                        DS.Staging(0).S(N2) = New Stage
                    End If

                    ' If the surface copy fails, the outer Try skips every later copy.
                    CopyStage_Surface(DS.Stages, N1, N2)
                    Try
                        For Each spt As Pile In DS.PileSupports
                            spt.CopyStage(N1, N2)
                        Next spt
                    Catch ex As Exception

                    End Try
                    Try
                        CopyStage_Surcharges(DS.Surcharges, N1, N2)
                        ' Surface loads are re-fitted after the surcharge copy, so they follow the
                        ' pasted surface.
                        AdjustSurfaceLoads(DS)
                    Catch ex As Exception : End Try
                    Try
                        Dim XW As Integer = DS.LineLoads.Count - 1
                        CopyStage_LineLoads(DS.LineLoads, N1, N2)
                    Catch ex As Exception : End Try
                    Try
                        DS.CopyStage_Water(N1, N2)
                    Catch ex As Exception : End Try
                Catch ex As Exception
                End Try
            End If
        End Sub

    End Class
End Module
