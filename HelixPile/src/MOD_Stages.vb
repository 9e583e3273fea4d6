' Extends a staged wall model by one construction stage: each routine makes index MyN exist in its
' per-stage data and fills it from stage MyN-1. The stage list gets a new Stage appended, with
' surfaces, wall state, methods and water copied and dates set. Supports and line loads have their
' per-stage arrays grown with ReDim Preserve and chosen values carried over, while surcharges
' delegate to their own methods. Callers should run these routines with the same MyN so every
' per-stage array agrees on the stage count.
Partial Module MOD_Stages

    Public Const TIEBACK_STRMODE_DEFAULT = 0
    Public Const TIEBACK_STRMODE_USER = 1
    Public Const TIEBACK_STRMODE_CODE = 2

    '0 Blum
    '1 FHWA_ESTIMATED_SPAN
    '2 SimpleSpanWithMomentReversal
    '3 CT_SHORING
    '4 NORVODEX
    Public Const WallAnalysis_LEM_Blum = 0
    Public Const WallAnalysis_LEM_FHWA_SimpleSpan = 1
    Public Const WallAnalysis_LEM_SimpleSpan_WithNegativeMoments = 2
    Public Const WallAnalysis_LEM_CT_Shoring_WithNegativeMoments = 3
    Public Const WallAnalysis_LEM_NORVODEX = 4

#Region "ADDSTAGE"
    ''' <summary>
    ''' MyN must equal ST.Count before the call, so the appended Stage lands at index MyN; with
    ''' stages 0 to 2 present, MyN is 3. MyN of 0 fails, since stage MyN-1 is read throughout.
    ''' </summary>
    Public Sub AddStage_ForStage(ByRef ST As List(Of MOD_StageClass.Stage), ByVal MyN As Integer, ByVal CopyCustomSlopes As Boolean)
        Dim N, I As Integer
        N = MyN - 1
        ST.Add(New MOD_StageClass.Stage)
        ' The previous stage's left-surface upper bound sizes the new stage's array, so both
        ' surfaces end with the same number of points.
        I = ST(N).SurfaceL.GetUpperBound(0)
        'RedimPreserve
        ReDim Preserve ST(MyN).SurfaceL(I)
        For N = 0 To I
            ST(MyN).SurfaceL(N) = ST(MyN - 1).SurfaceL(N)
        Next N
        ST(MyN).BaseWallIsActive = ST(MyN - 1).BaseWallIsActive
        ' N is reset here because the copy loop above reused it as its counter.
        N = MyN - 1
        I = ST(N).SurfaceR.GetUpperBound(0)
        'RedimPreserve
        ReDim Preserve ST(MyN).SurfaceR(I)
        For N = 0 To I
            ST(MyN).SurfaceR(N).Y = ST(MyN - 1).SurfaceR(N).Y
            ST(MyN).SurfaceR(N).X = ST(MyN - 1).SurfaceR(N).X
            ' This whole-element assignment supersedes the separate X and Y copies just before it.
            ST(MyN).SurfaceR(N) = ST(MyN - 1).SurfaceR(N)
        Next N
        ' The new stage starts with its flow net unmarked, whatever the previous stage's state
        ' was.
        ST(MyN).FlowNetIsCalculated = False
        ' Methods are copied from the previous stage into the new one, with CopyCustomSlopes
        ' passed through from the caller.
        ST(MyN - 1).Copy_Methods(ST(MyN), True, True, CopyCustomSlopes, False, False)
        ST(MyN - 1).CopyStage_WaterData(ST(MyN - 1).Water, ST(MyN).Water)

        ' The new stage begins at the previous stage's end date and runs 30 days, so an end of day
        ' D gives D+30. If reading or adding the dates throws, the same 30-day span starts from
        ' today instead.
        Try
            ST(MyN).Stage_StartDate = ST(MyN - 1).Stage_EndDate
            ST(MyN).Stage_EndDate = DateAdd(DateInterval.Day, 30.0, ST(MyN).Stage_StartDate)
            ST(MyN).Stage_Overlap = 0
            ST(MyN).Stage_Duration = 30
        Catch ex As Exception
            ST(MyN).Stage_StartDate = Date.Today
            ST(MyN).Stage_EndDate = DateAdd(DateInterval.Day, 30.0, ST(MyN).Stage_StartDate)
            ST(MyN).Stage_Overlap = 0
            ST(MyN).Stage_Duration = 30
        End Try

    End Sub
    ''' <summary>
    ''' Each per-stage array is extended to upper bound MyN, and only the listed settings are copied
    ''' from stage MyN-1. Arrays not assigned below, such as capacities, moments and shears, keep
    ''' their element type's default at the new index when they grew.
    ''' </summary>
    Public Sub AddStageForSupports(ByRef MySP As List(Of MOD_Supports.Support), ByVal MyN As Integer)
        Dim I, N As Integer
        ' With no supports there is nothing to extend.
        If MySP.Count = 0 Then Exit Sub
        N = MyN - 1
        For I = 0 To MySP.Count - 1
            ReDim Preserve MySP(I).IsActive(MyN)
            ReDim Preserve MySP(I).Fx(MyN)
            ReDim Preserve MySP(I).RmaxDYNAMIC(MyN)
            ReDim Preserve MySP(I).RminDYNAMIC(MyN)
            ReDim Preserve MySP(I).FxBasic(MyN)

            ReDim Preserve MySP(I).IsPrestressed(MyN)
            ReDim Preserve MySP(I).Prestress(MyN)
            ReDim Preserve MySP(I).IsActive(MyN)
            ReDim Preserve MySP(I).IsFixedatEnd(MyN)
            ReDim Preserve MySP(I).IsFixedatWall(MyN)
            ReDim Preserve MySP(I).AutoLength(MyN)
            ReDim Preserve MySP(I).Pall(MyN)
            ReDim Preserve MySP(I).Pthermal(MyN)
            ReDim Preserve MySP(I).PallGEO(MyN)
            ReDim Preserve MySP(I).Pult(MyN)
            ReDim Preserve MySP(I).PallSTR(MyN)
            ReDim Preserve MySP(I).PultGEO(MyN)
            ReDim Preserve MySP(I).PultSTR(MyN)
            ReDim Preserve MySP(I).ResultsExist(MyN)
            ReDim Preserve MySP(I).StressCheck(MyN)
            ReDim Preserve MySP(I).wL(MyN)
            ReDim Preserve MySP(I).ThermalE(MyN)
            ReDim Preserve MySP(I).Temperature(MyN)
            ReDim Preserve MySP(I).PaccidentH(MyN)
            ReDim Preserve MySP(I).PaccidentY(MyN)
            ReDim Preserve MySP(I).uBottom(MyN)

            ReDim Preserve MySP(I).ML(MyN)
            ReDim Preserve MySP(I).MR(MyN)
            ReDim Preserve MySP(I).MLfactored(MyN)
            ReDim Preserve MySP(I).MRfactored(MyN)
            ReDim Preserve MySP(I).MxULTtop(MyN)

            ReDim Preserve MySP(I).VL(MyN)
            ReDim Preserve MySP(I).VR(MyN)
            ReDim Preserve MySP(I).VLfactored(MyN)
            ReDim Preserve MySP(I).VRfactored(MyN)
            ReDim Preserve MySP(I).VultL(MyN)
            ReDim Preserve MySP(I).VultR(MyN)
            ReDim Preserve MySP(I).TreatSlabAsPlug(MyN)

            ReDim Preserve MySP(I).CapGEOcalc(MyN)
            ReDim Preserve MySP(I).CapSTRcalc(MyN)
            ' Results and stress checks start empty for the new stage.
            MySP(I).ResultsExist(MyN) = False
            MySP(I).StressCheck(MyN) = 0
            MySP(I).IsActive(MyN) = MySP(I).IsActive(N)
            MySP(I).Fx(MyN) = MySP(I).Fx(N)
            ' Prestress is not inherited: every support starts the new stage unprestressed with
            ' zero prestress.
            MySP(I).IsPrestressed(MyN) = False
            MySP(I).Prestress(MyN) = 0
            MySP(I).IsActive(MyN) = MySP(I).IsActive(N)
            MySP(I).IsFixedatEnd(MyN) = MySP(I).IsFixedatEnd(N)
            MySP(I).IsFixedatWall(MyN) = MySP(I).IsFixedatWall(N)
            MySP(I).AutoLength(MyN) = MySP(I).AutoLength(N)
            MySP(I).wL(MyN) = MySP(I).wL(N)
            MySP(I).ThermalE(MyN) = MySP(I).ThermalE(N)
            MySP(I).Temperature(MyN) = MySP(I).Temperature(N)
            MySP(I).TreatSlabAsPlug(MyN) = MySP(I).TreatSlabAsPlug(N)
            MySP(I).PaccidentH(MyN) = MySP(I).PaccidentH(N)
            MySP(I).PaccidentY(MyN) = MySP(I).PaccidentY(N)
        Next I
    End Sub
    ''' <summary>
    ''' Each surcharge resizes and copies its own stage data, and this routine only loops over them.
    ''' </summary>
    Public Sub AddStageForSurcharges(ByRef MySU As List(Of MOD_StripSurcharges.Surcharge), ByVal MyN As Integer)
        Dim I, N As Integer
        If MySU.Count = 0 Then Exit Sub
        N = MyN - 1
        For I = 0 To MySU.Count - 1
            MySU(I).RedimPreserveStages(MyN)
            MySU(I).CopyStage(MyN - 1, MyN)
        Next I
    End Sub
    ''' <summary>
    ''' A Nothing list exits early; an empty list simply skips the loop. Activity, Z, Px and Pz of
    ''' each line load carry over from stage MyN-1.
    ''' </summary>
    Public Sub AddStageForLineLoads(ByRef MyL As List(Of MOD_LineLoads.LineLoad), ByVal MyN As Integer)
        Dim N, I As Integer
        If MyL Is Nothing Then Exit Sub
        N = MyN - 1
        For I = 0 To MyL.Count - 1
            ReDim Preserve MyL(I).IsActive(MyN)
            ReDim Preserve MyL(I).Z(MyN)
            ReDim Preserve MyL(I).Px(MyN)
            ReDim Preserve MyL(I).Pz(MyN)
            MyL(I).IsActive(MyN) = MyL(I).IsActive(N)

            MyL(I).Z(MyN) = MyL(I).Z(N)
            MyL(I).Px(MyN) = MyL(I).Px(N)
            MyL(I).Pz(MyN) = MyL(I).Pz(N)
        Next I
    End Sub
    ''' <summary>
    ''' Only the base-wall active flag is carried from stage nST-1, so nST must be at least 1 and
    ''' within the holder's stage list.
    ''' </summary>
    Public Sub AddStageWall(ByRef S As MOD_StageHolders.StageHolder, ByRef nST As Integer)
        S.S(nST).BaseWallIsActive = S.S(nST - 1).BaseWallIsActive
    End Sub

#End Region

End Module
