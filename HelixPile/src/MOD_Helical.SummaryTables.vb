' Builds two-dimensional string tables that report helical pile results for a design section, for
' display or output. Each routine redimensions the ByRef array S, writes parameter labels and unit
' strings from GeneralInfo() into the leading columns, then fills value columns from
' DS.PileSupports(iH) results and loads. Per-stage tables take their stage count from the upper
' bound of Me.IsActive and read DS.Stages by the same index, so the two must line up. Numbers are
' rounded with the project's rounding settings before being stored as text. The critical-stage
' table instead reads stage indices already stored in the results.
Imports System.Math
Imports HelixPile.MOD_GEO_CPT
Imports HelixPile.MOD_HAS

Partial Module MOD_Helical

    Partial Public Class Helical_Pile

        '———————————————————————————————————————————————————————————————————-
        Public Sub GenerateSummaryTableAllStagesHELUltimate(ByRef S(,) As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef iH As Integer)
            ' NoStages is an upper bound, not a count, so the loop below runs NoStages + 1 times
            ' and stage i lands in column i + 3.
            Dim NoStages As Integer = Me.IsActive.GetUpperBound(0)
            Dim a, b As Integer
            ' NoRows is never assigned in this routine, so it stays 0 and the ReDim below gives
            ' rows 0 to 7 only.
            Dim NoRows As Integer
            Dim StructAndGeo As Boolean
            ' Columns 0 to 2 hold the three label parts and columns 3 to NoStages + 3 hold the
            ' stages; with an IsActive upper bound of 2 the array is 8 by 6 and the stages fill
            ' columns 3, 4 and 5.
            ReDim S(7 + NoRows, NoStages + 3)
            'titles
            S(0, 0) = "Parameter"
            S(0, 1) = "  "
            S(0, 2) = "Stage"
            a = 1
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO.Ult"
            S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            a = 2
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO.Ult"
            S(a, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            a = 3
            S(a, 0) = "Capacity"
            S(a, 1) = "Struct.Ult"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"
            a = 4
            S(a, 0) = "Comp.Ult"
            S(a, 1) = "Cylinder"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"
            a = 5
            S(a, 0) = "Comp.Ult"
            S(a, 1) = "Plate"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"
            a = 6
            S(a, 0) = "Tension.Ult"
            S(a, 1) = "Cylinder"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"
            a = 7
            S(a, 0) = "Tension.Ult"
            S(a, 1) = "Plate"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"
            ' With StructAndGeo forced to False, neither this label block nor the matching value
            ' block in the loop runs, so the table keeps rows 0 to 7.
            StructAndGeo = False
            If StructAndGeo = True Then
                a = 8
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Ult"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 9
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.ult y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
                a = 10
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Des"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 11
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.Des y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
            End If

            For i = 0 To NoStages
                ' b is the stage offset past the first two label columns; values go to b + 1
                ' because column 2 also holds a label (the unit or "Stage").
                b = i + 2
                S(0, b + 1) = DS.Stages(i).Name
                a = 1
                ' Math.Round returns a Double, which is turned into its string form on assignment
                ' to the String array.
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultGEO(i), Project3D.GeneralInfo.RoundF)
                a = 2
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultGEOtension(i), Project3D.GeneralInfo.RoundF)
                a = 3
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultSTR(i), Project3D.GeneralInfo.RoundF)
                a = 4
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.FXcylinderMethod_ULT(i), Project3D.GeneralInfo.RoundF)
                a = 5
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.FXindividualPlate_ULT(i), Project3D.GeneralInfo.RoundF)
                a = 6
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.FXcylinderMethod_Tension_ULT(i), Project3D.GeneralInfo.RoundF)
                a = 7
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.FXindividualPlateTension_ULT(i), Project3D.GeneralInfo.RoundF)

                If StructAndGeo = True Then
                    ' Settlement-based cells are written only for stages with a positive PultGEO
                    ' in PYcriteria; for the other stages those cells stay Nothing.
                    If DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO > 0 Then
                        a = 8
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
                        a = 9
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)
                        a = 10
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
                        a = 11
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
                    Else
                    End If
                End If
            Next i


        End Sub
        '———————————————————————————————————————————————————————————————————-
        Public Sub GenerateSummaryTableAllStagesNHUltimate(ByRef S(,) As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef iH As Integer)
            ' Same column layout as the HEL version: stage i is written to column i + 3.
            Dim NoStages As Integer = Me.IsActive.GetUpperBound(0)
            Dim a, b As Integer
            Dim NoRows As Integer
            Dim StructAndGeo As Boolean
            ' NoRows is still 0 here, so the table has rows 0 to 3: the header plus the three
            ' capacity rows.
            ReDim S(3 + NoRows, NoStages + 3)
            'titles
            S(0, 0) = "Parameter"
            S(0, 1) = "  "
            S(0, 2) = "Stage"
            a = 1
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO.Ult"
            S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            a = 2
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO.Ult"
            S(a, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            a = 3
            S(a, 0) = "Capacity"
            S(a, 1) = "Struct.Ult"
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"

            ' StructAndGeo is forced to False, so only the three capacity rows are filled.
            StructAndGeo = False
            If StructAndGeo = True Then
                a = 4
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Ult"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 5
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.ult y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
                a = 6
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Des"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 7
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.Des y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
            End If

            For i = 0 To NoStages
                b = i + 2
                S(0, b + 1) = DS.Stages(i).Name
                a = 1
                ' Rows 1 to 3 use the Pult arrays (ultimate values); the plate and cylinder
                ' breakdown rows of the HEL version are not part of this table.
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultGEO(i), Project3D.GeneralInfo.RoundF)
                a = 2
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultGEOtension(i), Project3D.GeneralInfo.RoundF)
                a = 3
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PultSTR(i), Project3D.GeneralInfo.RoundF)


                If StructAndGeo = True Then
                    If DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO > 0 Then
                        a = 4
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
                        a = 5
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)
                        a = 6
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
                        a = 7
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
                    Else
                    End If
                End If
            Next i

        End Sub
        '———————————————————————————————————————————————————————————————————-
        Public Sub GenerateSummaryTableAllStagesNH(ByRef S(,) As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef iH As Integer)
            Dim NoStages As Integer = Me.IsActive.GetUpperBound(0)
            Dim a, b As Integer
            Dim NoRows As Integer
            Dim StructAndGeo As Boolean
            ' The settlement rows are turned on by the first stage whose PYcriteria PallGEO is
            ' positive. Finding one sets NoRows to 4, so the array grows from 6 rows (0 to 5) to
            ' 10 rows (0 to 9). If PYcriteria is Nothing the scan is skipped and the table stays
            ' at 6 rows.
            If DS.PileSupports(iH).MyRes.PYcriteria IsNot Nothing Then
                ' This scan runs to the upper bound of MyPile.IsActive on the pile support, while
                ' the table loop below uses Me.IsActive.
                For i = 0 To DS.PileSupports(iH).MyPile.IsActive.GetUpperBound(0)
                    If DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO > 0 Then
                        StructAndGeo = True
                        NoRows = 4
                        Exit For
                    Else
                    End If
                Next i
            End If
            ' Rows 0 to 5 are always present: header, two factored-load rows and three capacity
            ' rows.
            ReDim S(5 + NoRows, NoStages + 3)
            'titles
            S(0, 0) = "Parameter"
            S(0, 1) = "  "
            S(0, 2) = "Stage"
            a = 1
            S(a, 0) = "Factored"
            S(a, 1) = "Load"
            S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            a = 2
            S(a, 0) = "Factored"
            S(a, 1) = "Load"
            S(a, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            a = 3
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO."
            S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
            a = 4
            S(a, 0) = "Capacity"
            S(a, 1) = "GEO."
            S(a, 2) = "Tension (" & GeneralInfo().UnitF & ")"
            a = 5
            S(a, 0) = "Capacity"
            S(a, 1) = "Struct."
            S(a, 2) = "(" & GeneralInfo().UnitF & ")"

            If StructAndGeo = True Then
                a = 6
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Ult"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 7
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.ult y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
                a = 8
                S(a, 0) = "Settlement based"
                S(a, 1) = "GEO.Des"
                S(a, 2) = "Comp. (" & GeneralInfo().UnitF & ")"
                a = 9
                S(a, 0) = "Settlement at"
                S(a, 1) = "GEO.Des y"
                S(a, 2) = "(" & GeneralInfo().UnitD & ")"
            End If

            For i = 0 To NoStages
                b = i + 2
                S(0, b + 1) = DS.Stages(i).Name
                a = 1
                ' Compression is shown as Max(load, 0), so a negative value is clipped;
                ' TotalLoadZcomp of -12 shows 0 and 35.4 shows 35.4 (before rounding).
                S(a, b + 1) = Math.Round(Math.Max(DS.PileSupports(iH).MyLoads.TotalLoadZcomp(i), 0), Project3D.GeneralInfo.RoundF)
                a = 2
                ' Tension loads are taken as the negative part and shown as a magnitude; -20 shows
                ' 20 and +5 shows 0.
                S(a, b + 1) = Math.Round(Math.Abs(Math.Min(DS.PileSupports(iH).MyLoads.TotalLoadZtension(i), 0)), Project3D.GeneralInfo.RoundF)
                a = 3
                ' Capacity rows here use the Pall arrays (PallGEO, PallGEOtension, PallSTR), not
                ' the Pult arrays used by the two ultimate tables.
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PallGEO(i), Project3D.GeneralInfo.RoundF)
                a = 4
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PallGEOtension(i), Project3D.GeneralInfo.RoundF)
                a = 5
                S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PallSTR(i), Project3D.GeneralInfo.RoundF)
                If StructAndGeo = True Then
                    ' The rows exist once any stage had a positive PallGEO, but each stage's cells
                    ' are filled only if that stage's PultGEO is positive; otherwise they are left
                    ' Nothing.
                    If DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO > 0 Then
                        a = 6
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
                        a = 7
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)
                        a = 8
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
                        a = 9
                        S(a, b + 1) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
                    Else
                    End If
                End If
            Next i

        End Sub
        '———————————————————————————————————————————————————————————————————-

        Public Sub GenerateSummaryCriticalStage(ByRef S(,) As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef iH As Integer)
            ' Produces a single value column (column 3). Column 2 says which stage each row comes
            ' from, because rows can come from different stages.
            Dim a, b, c As Integer
            'titles
            b = 0
            ' ReDim S(8, 3) gives rows 0 to 8 (header plus eight result rows) and columns 0 to 3.
            ReDim S(8, b + 2 + 1)
            S(0, 0) = " "
            S(0, 1) = "Critical"
            S(0, 2) = "Stage"
            a = 1
            S(a, 0) = "Factored load"
            S(a, 1) = "Compress. (" & GeneralInfo().UnitF & ")"
            ' Column 2 shows the raw integer stage index after the word "Stage", not the stage
            ' name.
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxGEOcomp
            a = 2
            S(a, 0) = "Factored load"
            S(a, 1) = "Tension (" & GeneralInfo().UnitF & ")"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxGEOtension
            a = 3
            S(a, 0) = "CAP. compression"
            S(a, 1) = "GEO. (" & GeneralInfo().UnitF & ")"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxGEOcomp
            a = 4
            S(a, 0) = "CAP. tension"
            S(a, 1) = "GEO. (" & GeneralInfo().UnitF & ")"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxGEOtension
            a = 5
            S(a, 0) = "Structural cap."
            S(a, 1) = "(" & GeneralInfo().UnitF & ")"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxCHK
            a = a + 1
            S(a, 0) = "LOAD/CAP"
            S(a, 1) = "RATIO"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxCHK
            a = a + 1
            S(a, 0) = "LOAD/CAP"
            S(a, 1) = "STRUCTURAL"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxCHK
            a = a + 1
            S(a, 0) = "LOAD/CAP"
            S(a, 1) = "GEOTECH"
            S(a, 2) = "Stage " & DS.PileSupports(iH).MyRes.iSTmaxGEO
            ' Three stage indices drive the values: iSTmaxCHK for the structural and ratio rows,
            ' iSTmaxGEOcomp for the compression rows and iSTmaxGEOtension for the tension rows.
            Dim iSTmaxLOAD, iSTmaxCAPcomp, iSTmaxCAPtension As Integer
            iSTmaxLOAD = DS.PileSupports(iH).MyRes.iSTmaxCHK
            iSTmaxCAPcomp = DS.PileSupports(iH).MyRes.iSTmaxGEOcomp
            iSTmaxCAPtension = DS.PileSupports(iH).MyRes.iSTmaxGEOtension
            c = 3
            ' The column heading is the name of the iSTmaxLOAD stage, even when rows 1 to 4 come
            ' from the compression or tension stages.
            S(0, c) = DS.Stages(iSTmaxLOAD).Name

            a = 1
            ' Same clipping as the per-stage table: the compression load at the critical
            ' compression stage, never below 0.
            S(a, c) = Math.Round(Math.Max(DS.PileSupports(iH).MyLoads.TotalLoadZcomp(iSTmaxCAPcomp), 0), Project3D.GeneralInfo.RoundF)
            a = 2
            ' Tension at its own critical stage, shown as a positive magnitude.
            S(a, c) = Math.Round(Math.Abs(Math.Min(DS.PileSupports(iH).MyLoads.TotalLoadZtension(iSTmaxCAPtension), 0)), Project3D.GeneralInfo.RoundF)
            a = 3
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.PallGEO(iSTmaxCAPcomp), Project3D.GeneralInfo.RoundF)
            ' VB's And evaluates both sides, so the stage setting is read even when PYcriteria is
            ' Nothing. The settlement-based capacity is considered only when results exist and
            ' that stage's HelicalSettings enables DefineCapFromSettlement.
            If DS.PileSupports(iH).MyRes.PYcriteria IsNot Nothing And DS.Stages(iSTmaxCAPcomp).HelicalSettings.DefineCapFromSettlement Then
                ' The settlement-based value replaces the geotechnical one only if it is positive
                ' and lower. With PallGEO 120 and PY PallGEO 95, row 3 shows 95 and is relabelled;
                ' with PY PallGEO 130 the value 120 is kept.
                If DS.PileSupports(iH).MyRes.PYcriteria(iSTmaxCAPcomp).PallGEO > 0 And DS.PileSupports(iH).MyRes.PYcriteria(iSTmaxCAPcomp).PallGEO < DS.PileSupports(iH).MyRes.PallGEO(iSTmaxCAPcomp) Then
                    ' The literal 3 is the same row as a, so the label change matches the value
                    ' being replaced.
                    S(3, 0) = "CAP. Comp. PY"
                    S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(iSTmaxCAPcomp).PallGEO, Project3D.GeneralInfo.RoundF)
                End If
            End If
            a = 4
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.PallGEOtension(iSTmaxCAPtension), Project3D.GeneralInfo.RoundF)
            a = 5
            ' The structural capacity is taken at iSTmaxLOAD (iSTmaxCHK), matching the stage shown
            ' in column 2 for this row.
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.PallSTR(iSTmaxLOAD), Project3D.GeneralInfo.RoundF)
            a = a + 1
            ' The ratio rows are single maximum values, not per-stage arrays, and are rounded to a
            ' fixed 3 decimals rather than the project rounding setting.
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.StressCheckMax, 3)
            a = a + 1
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.StressCheckMaxSTR, 3)
            a = a + 1
            S(a, c) = Math.Round(DS.PileSupports(iH).MyRes.StressCheckMaxGEO, 3)


        End Sub
        ''———————————————————————————————————————————————————————————————————-
        Public Sub GenerateSummaryCorrosionLosses(ByRef S(,) As String, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyRes As MOD_HelicalPileResults.HelicalPileResults)
            ' Unlike the other tables, stage i goes in column i + 2 (b itself), because there are
            ' only two label columns here.
            Dim NoStages As Integer = Me.IsActive.GetUpperBound(0)
            Dim a, b As Integer
            ' Rows 0 to 5 are the header plus five corrosion rows; columns run from 0 to NoStages
            ' + 2.
            ReDim S(5, NoStages + 2)
            'titles
            S(0, 0) = " "
            S(0, 1) = "Stage"

            S(1, 0) = "Design"
            S(1, 1) = "Life (years)"
            S(2, 0) = "Thickness loss"
            S(2, 1) = "Protection"
            ' The protection-loss unit is chosen directly from the unit system (mils or mm)
            ' instead of GeneralInfo().UnitD, which labels the steel-loss row.
            If GeneralInfo().UnitSystem = UNIT_SYSTEM.US_Imperial Then
                S(2, 1) = S(2, 1) & " (mils)"
            Else
                S(2, 1) = S(2, 1) & " (mm)"
            End If
            S(3, 0) = "Thickness loss"
            S(3, 1) = "Steel (" & GeneralInfo().UnitD & ")"
            S(4, 0) = "Steel loss"
            S(4, 1) = "%"
            S(5, 0) = "Other"
            S(5, 1) = "Warning"

            For i = 0 To NoStages
                b = i + 2
                S(0, b) = DS.Stages(i).Name
                ' Values are filled only when the stage examines design life and the pile is
                ' active in that stage; otherwise every row of the column shows "N/A", while the
                ' stage name is still written.
                If DS.Stages(i).HelicalSettings.ExamineDesignLife = True And Me.IsActive(i) = True Then

                    S(1, b) = DS.Stages(i).HelicalSettings.TimeDesign
                    S(2, b) = Math.Round(MyRes.TlossProtect(i), 2)
                    S(3, b) = Math.Round(MyRes.TlossSteel(i), 2)
                    ' Steel loss as a percentage of the anchor's Tp, capped at 100; a loss of 0.3
                    ' with Tp 6 gives 5, and a loss of 8 with Tp 6 would give 133, so 100 is
                    ' shown.
                    S(4, b) = Math.Round(Math.Min(100 * MyRes.TlossSteel(i) / HelicalAnchors(Index).Tp, 100), 2)
                    ' The warning compares steel loss with half the thickness of the first plate
                    ' only (MyPlates(0)); with Th of 10, a loss of 5.2 triggers it and 5 does not.
                    If MyRes.TlossSteel(i) > 0.5 * HelicalAnchors(Index).MyPlates(0).Th Then
                        S(5, b) = "Plate thickness loss >50%"
                    Else
                        S(5, b) = "N/A"
                    End If
                Else
                    S(1, b) = "N/A"
                    S(2, b) = "N/A"
                    S(3, b) = "N/A"
                    S(4, b) = "N/A"
                    S(5, b) = "N/A"
                End If
            Next i


        End Sub
    End Class

End Module
