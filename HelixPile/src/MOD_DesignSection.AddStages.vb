' Adds and removes construction stages on a design section and keeps the per-stage data of its
' objects the same length as the stage list. The project-level AddStage resets results and appends
' a stage to the main staging list through the overload that takes the section and project. It
' then appends a lighter copy to each wall's staging list and can rename the new stage. That
' overload copies the previous stage, then asks walls, lines, supports, loads, reinforcements,
' footings, buildings and other items to grow by one stage, most inside their own Try so one
' failure does not stop the rest. DeleteStage removes a stage and shifts or trims the per-stage
' arrays of lines, piles, loads and footings.
Imports DeepEx
Imports DeepEx.SoilMaterial
Imports GMap.NET.WindowsForms.Markers
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Common3D
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_Plugins
Imports HelixPile.MOD_Project
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StageHolders
Imports HelixPile.MOD_StratigraphyClass
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Linq
Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Adds one stage to the main staging list and to every wall staging list, makes it the
        ''' current stage, and names it UserName on every list when a name is given.
        ''' </summary>
        Public Sub AddStage(ByRef P3 As Project3D_Deep, Optional UserName As String = "")
            ResetCalculatedDesignSection(Me, False)
            Nstages = GetNumberOfStages()
            ' Nstages + 1 is only used to find the stage to copy from (Nstages); the overload
            ' takes the real new index from the list count.
            AddStage(Staging(0).S, Nstages + 1, Me, P3)
            ' Recounted after the add so StageCur and the wall lists below use the new total.
            Nstages = GetNumberOfStages()
            StageCur = Nstages
            If Me.GetNumberOfWalls > 0 Then
                ' A single Try wraps the whole loop, so an exception on one wall skips every wall
                ' after it.
                Try
                    For Iwall = 1 To Me.GetNumberOfWalls()
                        AddStage_ForStage(Staging(Iwall).S, Nstages, False)
                    Next
                Catch ex As Exception

                End Try
            End If
            If UserName <> "" Then
                Dim NST As Integer = GetNumberOfStages()
                ' Starts at 0 so the main staging list is renamed along with each wall list.
                For Iwall = 0 To Me.GetNumberOfWalls()
                    Staging(Iwall).S(NST).Name = UserName
                Next
            End If
        End Sub

        ''' <summary>
        ''' Appends a stage to ST by copying stage MyN - 1, then extends every stage-indexed object
        ''' in DS and the project footings and buildings by one stage.
        ''' </summary>
        Public Sub AddStage(ByRef ST As List(Of Stage), MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Dim N0 As Integer
            N0 = MyN - 1

            ST.Add(New Stage)
            ' MyN is overwritten with the actual new index; the value passed in only fixes N0.
            MyN = ST.Count - 1

            If N0 >= 0 Then
                ' The new stage starts as a full copy of the previous one, with FE_resetdisps
                ' cleared on the copy.
                ST(N0).Copy(ST(MyN), True, True, True, True)
                ST(MyN).FE_resetdisps = False
            End If

            If LangNumber <> 1 Then ST(MyN).Name = "Stage " & MyN
            If LangNumber = 1 Then ST(MyN).Name = "Fase " & MyN

            ST(MyN).FlowNetIsCalculated = False
            ST(MyN).IncludeInReport = ST(N0).IncludeInReport

            Dim Iriv As Integer
            'REDO THE WALL DEFINITION  AT THIS STAGE
            Try
                For Iriv = 0 To DS.GetNumberOfWalls()
                    MOD_Stages.AddStageWall(DS.Staging(Iriv), MyN)
                Next
            Catch ex As Exception

            End Try

            'REDO THE WALL ELEMENTS AT THIS STAGE
            Try
                If DS.WallElements.Count > 0 Then
                    DS.WallElements(0).AddStage(DS.WallElements)
                End If

            Catch ex As Exception

            End Try

            Try
                If DS.WaleBeams IsNot Nothing Then
                    DS.WaleBeams(0).AddStage(False, DS.WaleBeams)
                End If
            Catch ex As Exception

            End Try

            Try  'LAYERS
                ' Jumps to label 21 when there are no layer lines; the other GoTo labels below
                ' follow the same pattern.
                If DS.LayerLines.Count = 0 Then GoTo 21
                For Iriv = 0 To DS.LayerLines.Count - 1
                    DS.LayerLines(Iriv).AddStage(MyN)
                Next
            Catch ex As Exception

            End Try
21:
            Try  'PORE PRESSURES
                If DS.PorePressureLines.Count = 0 Then GoTo 22
                For Iriv = 0 To DS.PorePressureLines.Count - 1
                    DS.PorePressureLines(Iriv).AddStage(MyN)
                Next
            Catch ex As Exception

            End Try
22:

            'PILE SUPPORTS AT THIS STAGE
            Try
                MOD_Stages.AddStageForSupports(DS.Supports, MyN)
            Catch ex As Exception

            End Try

            Try
                For Each tmpitem In DS.SupportElements
                    tmpitem.AddStage()
                Next
            Catch ex As Exception

            End Try

            'TUNNELS
            Try
                For Each tmpitem In DS.TunnelInstances
                    tmpitem.AddStage(MyN)
                Next
            Catch ex As Exception

            End Try

            'ADD SOIL NAILS AT THIS STAGE
            Try
                If DS.SoilNails.Count = 0 Then GoTo 8
                For Iriv = 0 To DS.SoilNails.Count - 1
                    DS.SoilNails(Iriv).AddStage()
                Next
            Catch ex As Exception

            End Try
8:
            'ADD REINFORCEMENTS AT THIS STAGE
            Try
                If DS.SoilReinforcements.Count = 0 Then GoTo 9
                For Iriv = 0 To DS.SoilReinforcements.Count - 1
                    DS.SoilReinforcements(Iriv).AddStage()
                Next
            Catch ex As Exception

            End Try
9:

            'ADD NAIL FACINGS  AT THIS STAGE
            Try
                If DS.SoilNailFacings.Count > 0 Then SoilNailFacing.AddStage(DS.SoilNailFacings)
            Catch ex As Exception

            End Try

            'SURCHARGES
            Try
                AddStageForSurcharges(DS.Surcharges, MyN)
            Catch ex As Exception

            End Try

            'LINE LOADS
            Try
                AddStageForLineLoads(DS.LineLoads, MyN)
            Catch ex As Exception

            End Try

            ' ND is the largest stage count across all design sections of the project, used to
            ' decide whether shared footings and buildings still need a new stage.
            Dim ND As Integer = 0
            Try
                For Iriv = 0 To P3.DesignSections.GetUpperBound(0)
                    ND = Math.Max(ND, P3.DesignSections(Iriv).GetNumberOfStages())
                Next
            Catch ex As Exception

            End Try

            'Footings
            Try
                If P3.Footings.Count = 0 Then GoTo 82
                ' Footings and buildings belong to the project, not the section, so they are only
                ' extended while their IsActive arrays are shorter than ND; a stage added to
                ' several sections does not grow them more than needed.
                If P3.Footings(0).IsActive.GetUpperBound(0) < ND Then
                    For iriv = 0 To P3.Footings.Count - 1
                        P3.Footings(iriv).Add_Stage(MyN, DS)

                    Next
                End If

            Catch ex As Exception

            End Try
82:

            Dim Nst As Integer = MyN
            Try

                ' Chains dates: the new stage starts when the previous one ends and lasts 30 days
                ' with no overlap.
                ST(Nst).Stage_StartDate = ST(Nst - 1).Stage_EndDate
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30

            Catch ex As Exception
                ' Fallback when the previous stage or its end date cannot be read; the stage
                ' starts today with the same 30-day length.
                ST(Nst).Stage_StartDate = Date.Today
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30
            End Try

            ' Overrides the value copied from the previous stage, so a newly added stage is
            ' included in the report.
            ST(MyN).IncludeInReport = True

            Try
                ' The index is re-read from the list count before crews and buildings are
                ' extended.
                Nst = ST.Count - 1
                Add_StageForCrews(TEAM, Nst, False, False)
            Catch ex As Exception

            End Try

            'BUILDINGS
            Try
                Nst = ST.Count - 1
                If P3.Buildings.Count = 0 Then GoTo 128
                If P3.Buildings(0).IsActive.GetUpperBound(0) < ND Then
                    For iriv = 0 To P3.Buildings.Count - 1
                        P3.Buildings(iriv).AddStage(Nst, DS, P3)
                    Next
                End If

            Catch ex As Exception

            End Try
128:

            Try
                PrescribedLoad.AddStage_PrescribedLoads(DS.PrescribedLoads)
            Catch ex As Exception

            End Try

            Try
                For Each TMPITEM In DS.MomentLoads
                    TMPITEM.AddStage()
                Next
            Catch ex As Exception

            End Try

            'fix soil changes
            Try
                ' Soil changes are given the new stage total.
                SOIL_CHANGE.Set_SoilChange_nFIN(DS.Soil_Changes, DS.GetNumberOfStages())
            Catch ex As Exception

            End Try

            ' These calls sit outside any Try, so their exceptions reach the caller and DS.Nstages
            ' is not updated.
            HeelBlocks_AddStage(DS)

            TrainTrackLoad.AddStageForList(DS.Trains)
            TrainTrackLoad.SetEmbankmentBasePTSallStagesAllTrains(DS, P3)

            SoilZone.AddStage(DS.SoilZones)
            StoneColumn.AddStage(DS.StoneColumns)
            DS.Nstages = DS.GetNumberOfStages()

        End Sub

        ''' <summary>
        ''' Lighter add that works on this section's own collections rather than a passed section,
        ''' copying surface, methods and water from stage MyN - 1.
        ''' </summary>
        Public Sub AddStage(ByRef ST As List(Of Stage), MyN As Integer)

            Dim N0 As Integer

            N0 = MyN - 1

            ST.Add(New Stage)
            MyN = ST.Count - 1
            If ST(MyN) Is Nothing Then ST(MyN) = New Stage
            If LangNumber <> 1 Then ST(MyN).Name = "Stage " & MyN
            If LangNumber = 1 Then ST(MyN).Name = "Fase " & MyN

            ' SurfaceL is sized to the previous stage's upper bound and filled element by element
            ' from it.
            Dim IX As Integer = ST(N0).SurfaceL.GetUpperBound(0)
            ReDim Preserve ST(MyN).SurfaceL(IX)

            Dim II As Integer
            For II = 0 To IX
                ST(MyN).SurfaceL(II) = ST(N0).SurfaceL(II)
            Next

            CopyStage_Methods(ST(N0), ST(MyN), True, True, True)

            ST(MyN).FlowNetIsCalculated = False

            ' The copied flag is replaced on the next line, so the new stage is always included in
            ' the report.
            ST(MyN).IncludeInReport = ST(N0).IncludeInReport

            ST(MyN).IncludeInReport = True

            Try
                For IIriv = 0 To LayerLines.Count - 1
                    LayerLines(IIriv).AddStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                For IIriv = 0 To PorePressureLines.Count - 1
                    PorePressureLines(IIriv).AddStage(MyN)
                Next
            Catch ex As Exception

            End Try

            ' Each pile has its own Try, so a failing pile does not stop the others.
            For Each Pil As Pile In PileSupports
                Try
                    Pil.AddStage(MyN)
                Catch ex As Exception

                End Try
            Next

            Try
                AddStageForSurcharges(Surcharges, MyN)
            Catch ex As Exception

            End Try

            Try
                AddStageForLineLoads(LineLoads, MyN)
            Catch ex As Exception

            End Try

            Dim Nst As Integer = MyN

            ' Water is copied outside a Try; an exception here stops the dates, footings and
            ' Nstages update.
            ST(Nst - 1).Water.CopyTo(ST(Nst).Water, True, True)

            Nst = MyN

            Try
                ST(Nst).Stage_StartDate = ST(Nst - 1).Stage_EndDate
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30

            Catch ex As Exception
                ST(Nst).Stage_StartDate = Date.Today
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30
            End Try

            ' Unlike the project overload, footings are extended here with no ND check.
            For Each Footng As Footing In Footings
                Footng.Add_Stage(Nst, Me)
            Next

            ' Nstages holds the last stage index, one less than the list count.
            Nstages = ST.Count - 1

        End Sub

        ''' <summary>
        ''' Used for the wall staging lists: copies surface points, calculation methods and dates
        ''' from the previous stage, without naming the stage or touching other objects.
        ''' </summary>
        Public Sub AddStage_ForStage(ByRef ST As List(Of Stage), MyN As Integer, CopyCustomSlopes As Boolean)

            Dim N0 As Integer, II As Integer

            N0 = MyN - 1

            ST.Add(New Stage)
            MyN = ST.Count - 1

            Dim IX As Integer = ST(N0).SurfaceL.GetUpperBound(0)
            ReDim Preserve ST(MyN).SurfaceL(IX)

            For II = 0 To IX
                ST(MyN).SurfaceL(II) = ST(N0).SurfaceL(II)
            Next

            ST(MyN).FlowNetIsCalculated = False

            ' CopyCustomSlopes is passed straight through; the project-level AddStage passes
            ' False.
            CopyStage_Methods(ST(N0), ST(MyN), True, True, CopyCustomSlopes)

            Dim Nst As Integer = MyN

            Try
                ST(Nst).Stage_StartDate = ST(Nst - 1).Stage_EndDate
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30

            Catch ex As Exception
                ST(Nst).Stage_StartDate = Date.Today
                ST(Nst).Stage_EndDate = DateAdd(DateInterval.Day, 30, ST(Nst).Stage_StartDate)
                ST(Nst).Stage_Overlap = 0
                ST(Nst).Stage_Duration = 30
            End Try

        End Sub

        ''' <summary>
        ''' Each surcharge extends its own stage data.
        ''' </summary>
        Public Sub AddStageForSurcharges(ByRef MySU As List(Of Surcharge), MyN As Integer)
            Dim III As Integer
            For III = 0 To MySU.Count - 1
                MySU(III).AddStage()
            Next
        End Sub

        ''' <summary>
        ''' Removes entry MyN; an out-of-range index is swallowed and the list stays unchanged.
        ''' </summary>
        Sub Del_Stage(ByRef ST As List(Of Stage), MyN As Integer, ByRef IncludeCustomSlopes As Boolean)

            Try
                ST.RemoveAt(MyN)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Grows each line load's IsActive, Z, Px and Pz arrays to upper bound MyN and fills the
        ''' new slot from MyN - 1; e.g. MyN = 3 gives four entries with index 3 copied from index 2.
        ''' MyN must be at least 1.
        ''' </summary>
        Public Sub AddStageForLineLoads(ByRef MyL As List(Of LineLoad), MyN As Integer)

            Dim N0 As Integer
            N0 = MyN - 1
            Dim III As Integer
            For III = 0 To MyL.Count - 1
                ReDim Preserve MyL(III).IsActive(MyN)
                ReDim Preserve MyL(III).Z(MyN)
                ReDim Preserve MyL(III).Px(MyN)
                ReDim Preserve MyL(III).Pz(MyN)

                MyL(III).IsActive(MyN) = MyL(III).IsActive(N0)
                MyL(III).Z(MyN) = MyL(III).Z(N0)
                MyL(III).Px(MyN) = MyL(III).Px(N0)
                MyL(III).Pz(MyN) = MyL(III).Pz(N0)

            Next

        End Sub

        ''' <summary>
        ''' Removes stage MyN and shifts the per-stage data of layer lines, pore pressure lines,
        ''' piles, loads and footings to match.
        ''' </summary>
        Public Sub DeleteStage(ByRef ST As List(Of Stage), MyN As Integer)

            ' N0 is the old last index, taken before removal; piles, line loads and surcharges use
            ' it to know how many entries to shift.
            Dim N0 As Integer = ST.Count - 1

            ' A list holding a single stage is never shortened.
            If ST.Count - 1 <= 0 Then Exit Sub
            Try
                ST.RemoveAt(MyN)
            Catch ex As Exception
                ' The error is shown but the method continues, so the other objects are still
                ' shifted.
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Error deleting stage for stage options")
            End Try

            Dim II As Integer

            Try
                For II = 0 To LayerLines.Count - 1
                    LayerLines(II).RemoveStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                For II = 0 To PorePressureLines.Count - 1
                    PorePressureLines(II).RemoveStage(MyN)
                Next
            Catch ex As Exception

            End Try


            For Each Pil As Pile In PileSupports
                Pil.DeleteStage(MyN, N0)
            Next

            Try
                'LOADS 
                Dim NO As Integer = LineLoads.Count - 1
                Del_Stage_LineLoads(LineLoads, MyN, N0)
            Catch ex As Exception

            End Try

            Try
                Dim III As Integer
                For III = 0 To LineLoads.Count - 1
                    If LineLoads(III).IsSurface Then
                        ' Surface line loads are recalculated against the shifted stages after
                        ' their arrays are trimmed.
                        AdjustSurfaceLineLoad(LineLoads(III), Stages, Me)
                    End If
                Next
            Catch ex As Exception

            End Try

            ' Surcharges are shifted only when there are any, followed by the same surface
            ' recalculation as line loads.
            If Surcharges.Count > 0 Then Del_Stage_Surcharges(Surcharges, MyN, N0)

            Try
                Dim III As Integer
                For III = 0 To Surcharges.Count - 1
                    If Surcharges(III).IsSurface Then
                        AdjustSurfaceSurcharge(Surcharges(III), Stages, Me)
                    End If
                Next
            Catch ex As Exception

            End Try

            For Each Footng As Footing In Footings
                Footng.DeleteStage(MyN, Me)
            Next

        End Sub

        ''' <summary>
        ''' Deletes stage MyN from each line load's arrays, where nST is the old last index; e.g.
        ''' nST = 4, MyN = 2 copies index 3 into 2 and 4 into 3, then trims to upper bound 3.
        ''' </summary>
        Public Sub Del_Stage_LineLoads(ByRef L As List(Of LineLoad), MyN As Integer, nST As Integer)

            Dim NO As Integer = L.Count - 1
            Dim III As Integer, I2 As Integer
            ' A stage beyond the old last index leaves the arrays untouched.
            If MyN > nST Then Exit Sub
            For III = 0 To NO
                For I2 = MyN To nST - 1
                    Dim K As Integer = I2 + 1
                    L(III).IsActive(I2) = L(III).IsActive(K)
                    L(III).Px(I2) = L(III).Px(K)
                    L(III).Pz(I2) = L(III).Pz(K)
                    L(III).Z(I2) = L(III).Z(K)
                Next
                ' When MyN equals nST the shift loop does not run and only this trim removes the
                ' last entry.
                I2 = nST - 1
                ReDim Preserve L(III).IsActive(I2)
                ReDim Preserve L(III).Px(I2)
                ReDim Preserve L(III).Pz(I2)
                ReDim Preserve L(III).Z(I2)
            Next

        End Sub

    End Class

End Module
