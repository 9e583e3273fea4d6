' Inserts, copies and pastes construction stages across a design section and its 3D project,
' keeping the per-stage lists in step with the stage index. InsertStage duplicates a stage at a
' position and widens each per-stage collection by one. When the insertion is not at the end, it
' also shifts stage data one place toward the end so existing items keep their stage. PasteStage
' overwrites one stage's data with another's, and the CopyStage helpers do the per-item copying.
' Most steps are wrapped so that a failure in one item group is swallowed and the remaining groups
' still run.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_LineLoads
Imports HelixPile.ModMain
Imports HelixPile.MOD_PrescribedConditions
Imports HelixPile.MOD_ProjectManagement
Imports HelixPile.MOD_SlopeStabilityStage
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StoneColumn
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_SupportElement
Imports HelixPile.MOD_SlopeStabl


Partial Module MOD_Stages

    ''' <summary>
    ''' Removes the entry at index MyN from each surcharge's Q list. A surcharge whose list is too
    ''' short to hold that index is left unchanged, and an empty surcharge list returns at once.
    ''' </summary>
    Public Sub Del_Stage_Surcharges(ByRef S As List(Of MOD_StripSurcharges.Surcharge), MyN As Integer, nST As Integer)
        If S.Count = 0 Then
            Exit Sub
        End If
        For i = 0 To S.Count - 1
            If S(i).Q.Count - 1 >= MyN Then S(i).Q.RemoveAt(MyN)
        Next
    End Sub

    Public Sub InsertStage(MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        Dim nST1 As Integer
        Dim i As Integer
        Dim NewN As String

        ' Refreshes the stored count before using it. nST1 keeps the count from before insertion,
        ' and is used below to tell an insertion at the end (MyN = nST1) from one in the middle.
        DS.Nstages = DS.GetNumberOfStages
        nST1 = DS.Nstages

        If MyN = nST1 Then
            NewN = DS.Staging(0).S(MyN).Name

        End If

        DS.Nstages = DS.Nstages + 1
        Dim NewStage As Integer = DS.Nstages

        ' The loop runs to GetNumberOfWalls inclusive, so Staging(0) and each wall's staging all
        ' get the copy. Inserting the copy at MyN pushes the original to MyN+1, so the new stage
        ' starts as a duplicate of the stage it precedes.
        For J = 0 To DS.GetNumberOfWalls

            Dim S As New Stage
            DS.Staging(J).S(MyN).Copy(S, True, True, True, True)
            DS.Staging(J).S.Insert(MyN, S)
        Next

        ' Supports, line loads, surcharges and prescribed loads get a slot appended at the end.
        ' Their data is moved into place by the shift below, while heel blocks insert at MyN
        ' directly.
        AddStageForSupports(DS.Supports, DS.Nstages)
        If DS.HeelBlocks.Count > 0 Then
            Try
                For i = 0 To DS.HeelBlocks.Count - 1
                    DS.HeelBlocks(i).InsertStage(MyN)
                Next
            Catch ex As Exception

            End Try
        End If


        DS.AddStageForLineLoads(DS.LineLoads, DS.Nstages)
        DS.AddStageForSurcharges(DS.Surcharges, DS.Nstages)
        MOD_PrescribedConditions.PrescribedLoad.AddStage_PrescribedLoads(DS.PrescribedLoads)
        ' Only a middle insertion needs shifting; when MyN equals the old count, the appended slot
        ' already lines up.
        If MyN < nST1 Then

            ' Walks from the last stage down to MyN+1, copying stage i-1 into stage i, so each
            ' stage is copied before it is overwritten. For example, with 5 stages after insertion
            ' and MyN = 2, stage 4 goes to 5, then 3 to 4, then 2 to 3.
            For i = DS.Nstages To MyN + 1 Step -1

                Try
                    If DS.Surcharges.Count = 0 Then
                        Exit Try
                    End If
                    CopyStage_Surcharges(DS.Surcharges, i - 1, i)
                    MOD_DesignSection.AdjustSurfaceLoads(DS)
                Catch ex As Exception
                End Try

                Try
                    If DS.LineLoads.Count > 0 Then
                        MOD_LineLoads.LineLoad.CopyStage_LineLoads(DS.LineLoads, i - 1, i)
                    End If
                Catch ex As Exception

                End Try

                Try
                    CopyStage_Supports(DS.Supports, i - 1, i)
                Catch ex As Exception

                End Try

            Next

            For Each SE In DS.SupportElements
                SE.InsertStage(MyN)
            Next

            Try
                For i = 0 To P3.Footings.Count - 1
                    P3.Footings(i).Insert_Stage(MyN, DS)
                Next

            Catch ex As Exception
            End Try

            Try
                DS.WallElements(0).InsertStage(MyN, DS.WallElements)
            Catch ex As Exception

            End Try

            Try
                DS.WaleBeams(0).InsertStage(MyN, False, DS.WaleBeams)
            Catch ex As Exception

            End Try

            ' The new stage's start and end both take the following stage's start date, with no
            ' duration and no overlap.
            Try
                DS.Staging(0).S(MyN).Stage_StartDate = DS.Staging(0).S(MyN + 1).Stage_StartDate
                DS.Staging(0).S(MyN).Stage_EndDate = DS.Staging(0).S(MyN + 1).Stage_StartDate
                DS.Staging(0).S(MyN).Stage_Duration = 0
                DS.Staging(0).S(MyN).Stage_Overlap = 0
            Catch ex As Exception

            End Try


            Try
                Insert_StageForCrews(MOD_ProjectManagement.TEAM, MyN)
            Catch ex As Exception

            End Try

            Try
                For j = 0 To P3.Buildings.Count - 1
                    P3.Buildings(j).InsertStage(MyN, DS, P3)
                Next
            Catch ex As Exception
            End Try


            ' Shifts each prescribed load's IsActive flags one place toward the end, from MyN+1
            ' upward. It runs in descending order so no flag is overwritten before it is copied.
            Try
                For i = 0 To DS.PrescribedLoads.Count - 1
                    If MyN >= DS.GetNumberOfStages Then Exit Try
                    For j = DS.GetNumberOfStages To MyN + 1 Step -1
                        DS.PrescribedLoads(i).IsActive(j) = DS.PrescribedLoads(i).IsActive(j - 1)
                    Next
                Next
            Catch ex As Exception
            End Try

            Try
                For i = 0 To DS.MomentLoads.Count - 1
                    DS.MomentLoads(i).InsertStage(MyN)
                Next
            Catch ex As Exception

            End Try
            Try
                ' Activation and final stage indices at or after MyN move up by one so they still
                ' name the same stage. For example, with MyN = 2, nACT = 3 becomes 4 while nACT =
                ' 1 stays.
                For i = 0 To DS.Soil_Changes.Count - 1
                    If DS.Soil_Changes(i).nACT >= MyN Then DS.Soil_Changes(i).nACT += 1

                    If DS.Soil_Changes(i).nFIN >= MyN Then DS.Soil_Changes(i).nFIN += 1
                Next
            Catch ex As Exception

            End Try
        End If

        ' These collections handle the insertion themselves and are updated for both end and
        ' middle insertions.
        MOD_TrainLoads.TrainTrackLoad.InsertStageForList(DS.Trains, MyN)
        MOD_SoilZone.SoilZone.InsertStage(MyN, DS.SoilZones)
        MOD_StoneColumn.StoneColumn.InsertStage(MyN, DS.StoneColumns)
        For Each TI In DS.TunnelInstances
            TI.InsertStage(MyN)
        Next


        ' MyN now holds the copy, so the copy is the stage that receives the new name.
        DS.Staging(0).S(MyN).Name = "New stage " & MyN

        ' For an end insertion, the stage at the index equal to the new stage count is renamed.
        ' For example, with an old count of 5 and MyN = 5, index 5 becomes "New stage 5" and index
        ' 6 becomes "Stage 6".
        If MyN = nST1 Then
            Dim NST As Integer = DS.GetNumberOfStages
            NewN = "Stage " & NST
            DS.Staging(0).S(NST).Name = NewN

        End If

        ' The wall stagings 1 to N mirror the name given in Staging(0).
        If DS.GetNumberOfWalls > 0 Then
            For j = 1 To DS.GetNumberOfWalls
                DS.Staging(j).S(MyN).Name = DS.Staging(0).S(MyN).Name
            Next
        End If


        SlopeStabilityStageAssumptions.InsertStage(MyN, DS.SlopeStageAssumptions)

        ' Soil nails and facings are checked for Nothing first, unlike the collections above.
        If DS.SoilNails IsNot Nothing Then
            For Each SN In DS.SoilNails
                SN.InsertStage(MyN)
            Next
        End If

        If DS.SoilNailFacings IsNot Nothing Then
            For Each SNF In DS.SoilNailFacings
                SNF.InsertStage(MyN)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes stage MyN2's left and right surface point arrays the same length as MyN1's and copies
    ''' their points. It then gives MyN2 clones of MyN1's three pressure envelopes. A missing
    ''' envelope on the source is created first so Clone has an object to call on, which also leaves
    ''' the source holding an empty envelope.
    ''' </summary>
    Public Sub CopyStage_Surface(ByRef ST As List(Of Stage), MyN1 As Integer, MyN2 As Integer)
        Dim i As Integer
        Dim nL As Integer = ST(MyN1).SurfaceL.GetUpperBound(0)
        Dim nR As Integer = ST(MyN1).SurfaceR.GetUpperBound(0)
        ReDim Preserve ST(MyN2).SurfaceL(nL)
        ReDim Preserve ST(MyN2).SurfaceR(nR)

        For i = 0 To nL
            ST(MyN2).SurfaceL(i) = ST(MyN1).SurfaceL(i)
        Next
        For i = 0 To nR
            ST(MyN2).SurfaceR(i) = ST(MyN1).SurfaceR(i)
        Next

        ST(MyN2).DR_PRESS = New ModMain.CustomPressureEnvelope

        If ST(MyN1).DR_PRESS Is Nothing Then
            ST(MyN1).DR_PRESS = New CustomPressureEnvelope
        End If

        ST(MyN2).DR_PRESS = ST(MyN1).DR_PRESS.Clone

        ST(MyN2).UPRESSL = New CustomPressureEnvelope

        If ST(MyN1).UPRESSL Is Nothing Then
            ST(MyN1).UPRESSL = New CustomPressureEnvelope
        End If


        ST(MyN2).UPRESSL = ST(MyN1).UPRESSL.Clone

        ST(MyN2).UPRESSR = New CustomPressureEnvelope


        If ST(MyN1).UPRESSR Is Nothing Then
            ST(MyN1).UPRESSR = New CustomPressureEnvelope
        End If

        ST(MyN2).UPRESSR = ST(MyN1).UPRESSR.Clone

        ' Runs on the source stage with the target passed in, copying the method settings selected
        ' by the flags.
        ST(MyN1).Copy_Methods(ST(MyN2), False, True, False, False, False)


    End Sub

    ''' <summary>
    ''' Resizes S2 to S1's upper bound and copies X and Y for each point. An empty S1 has an upper
    ''' bound of -1, so the method returns with S2 untouched.
    ''' </summary>
    Public Sub Copy_Surface(ByRef S1() As MODgraphs.Dpoint, ByRef S2() As MODgraphs.Dpoint)
        Dim J As Integer
        Dim N As Integer = S1.GetUpperBound(0)
        If N < 0 Then Return
        ReDim Preserve S2(N)
        For J = 0 To N
            S2(J).X = S1(J).X
            S2(J).Y = S1(J).Y
        Next J


    End Sub

    ''' <summary>
    ''' Copies the surcharges from stage N1 to stage N2
    ''' </summary>
    ''' <param name="S">LIst of surcharges</param>
    ''' <param name="MyN1">Stage to copy from</param>
    ''' <param name="MyN2">Stage to copy to</param>
    ''' <remarks></remarks>
    Public Sub CopyStage_Surcharges(ByRef S As List(Of Surcharge), MyN1 As Integer, MyN2 As Integer)
        ' Each surcharge holds its own per-stage values, so the copy is delegated item by item.
        For i = 0 To S.Count - 1
            S(i).CopyStage(MyN1, MyN2)
        Next
    End Sub


    Public Sub CopyStage_Supports(ByRef SP As List(Of Support), MyN1 As Integer, MyN2 As Integer)

        ' On Error Resume Next lets a support whose copy fails be skipped, so the remaining
        ' supports are still copied.
        On Error Resume Next
        Dim N As Integer

        Dim J As Integer = SP.Count - 1
        If J < 0 Then Return

        For N = 0 To J
            SP(N).CopyStage(MyN1, MyN2)
        Next N


    End Sub

    ''' <summary>
    ''' Overwrites stage N2 with stage N1 for the wall stagings and the per-stage items, and pasting
    ''' a stage onto itself returns at once. Unlike InsertStage, no list changes length. For moment
    ''' loads, prescribed loads, wall elements and wale beams, only the IsActive flag is carried
    ''' over.
    ''' </summary>
    Public Sub PasteStage(N1 As Integer, N2 As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        'Copies stage  N1 to stage N2

        Dim J As Integer
        Dim i As Integer, K As Integer
        Dim N As Integer

        If N1 = N2 Then Exit Sub

        Try
            For J = 0 To DS.GetNumberOfWalls
                ' The last Copy flag is False here but True in InsertStage, so a paste leaves that
                ' part of N2 as it was.
                DS.Staging(J).S(N1).Copy(DS.Staging(J).S(N2), True, True, True, False)
            Next J
            Try

                N = DS.Supports.Count - 1
                CopyStage_Supports(DS.Supports, N1, N2)

            Catch ex As Exception
            End Try

            Try
                For Each Suppel In DS.SupportElements
                    Suppel.CopyStage(N1, N2)
                Next
            Catch ex As Exception
            End Try

            Try
                If DS.Surcharges.Count > 0 Then
                    CopyStage_Surcharges(DS.Surcharges, N1, N2)
                    MOD_DesignSection.AdjustSurfaceLoads(DS)
                End If

            Catch ex As Exception
            End Try


            Try
                If DS.LineLoads.Count > 0 Then
                    LineLoad.CopyStage_LineLoads(DS.LineLoads, N1, N2)
                End If

            Catch ex As Exception
            End Try


            Try

                K = P3.Footings.Count - 1
                For i = 0 To K
                    P3.Footings(i).CopyStage(N1, N2, DS)
                Next i
            Catch ex As Exception
            End Try

            Try
                Copy_StageForCrews(TEAM, N1, N2)

            Catch ex As Exception
            End Try

            Try
                For i = 0 To DS.MomentLoads.Count - 1
                    DS.MomentLoads(i).IsActive(N2) = DS.MomentLoads(i).IsActive(N1)
                Next
            Catch ex As Exception
            End Try

            Try
                For i = 0 To DS.PrescribedLoads.Count - 1
                    DS.PrescribedLoads(i).IsActive(N2) = DS.PrescribedLoads(i).IsActive(N1)
                Next
            Catch ex As Exception

            End Try


        Catch ex As Exception
        End Try
        ' These groups run after the outer Try. A failure in the wall stage copy skips every group
        ' inside that Try, but it does not skip these.
        If DS.SoilNails.Count > 0 Then
            Try
                For i = 0 To DS.SoilNails.Count - 1
                    DS.SoilNails(i).CopyStageInput(N1, N2)
                Next
            Catch ex As Exception
            End Try
        End If

        If DS.WallElements.Count <> 0 Then
            Try
                For i = 0 To DS.WallElements.Count - 1
                    DS.WallElements(i).IsActive(N2) = DS.WallElements(i).IsActive(N1)
                Next
            Catch ex As Exception
            End Try
        End If

        If DS.WaleBeams.Count <> 0 Then
            Try
                For i = 0 To DS.WaleBeams.Count - 1
                    DS.WaleBeams(i).IsActive(N2) = DS.WaleBeams(i).IsActive(N1)
                Next
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' On Error Resume Next means Recheck_Stages still runs if the loads and water recheck fails.
    ''' Loads and water are always rechecked before stages.
    ''' </summary>
    Public Sub Recheck_StagesAndItems(ByRef DS As DesignSection, ByRef nW1 As Integer, ByRef P3 As Project3D_Deep)

        On Error Resume Next
        Recheck_LoadsWaterAndOthers(DS, nW1, P3)

        Recheck_Stages(DS.ProjectInfo, DS, P3)

    End Sub

End Module
