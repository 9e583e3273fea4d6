' Turns imported ground-investigation records into the program's own objects through the
' DingoImporter class. AdjustSoilForSecondaryCode matches a free-text soil description against
' keyword rules and overwrites a Soil's values; every matching rule runs in order, so later rules
' win. GeneratePressureEnvelopes groups piezometric readings by location and builds one
' pressure-versus-elevation envelope per location. SPT results, optionally first read from a
' table, are grouped per location into SPT_Record objects with blow counts split over three
' drives. CPT points are grouped per location into CPTlog objects, and each sample is filled,
' back-filled, given stresses and then processed.
Partial Friend Module MOD_ImportDingo

    Partial Public Class DingoImporter

        ' This class handles importing data from Dingo files.

        ''-------------------------SOILS

        Public Shared Sub AdjustSoilForSecondaryCode(ByRef s As Soil, ByRef secondaryCode As String, Optional FRsand As Double = 32, Optional FRclay As Double = 26, Optional FRsiltyClay As Double = 22, Optional FRgravel As Double = 40, Optional Su As Double = 40, Optional SuSiltyClay As Double = 35, Optional Esand As Double = 30000, Optional Eclay As Double = 20000, Optional Egravel As Double = 60000)
            ' A Nothing code leaves the soil untouched; the ByRef soil only changes when one of
            ' the rules below matches.
            If secondaryCode Is Nothing Then
                Return
            End If
            ' TrimEnd removes every trailing dot, so "Sand.." becomes "Sand"; since the code is
            ' passed ByRef, the caller's variable also loses its dots.
            If secondaryCode.EndsWith(".") Then
                secondaryCode = secondaryCode.TrimEnd(".")
            End If
            ' Reached by a code made only of dots, e.g. "..." trims to "" and returns without
            ' changes.
            If secondaryCode = "" Then
                Return
            End If

            ' The rules are not exclusive: each matching block runs top to bottom and overwrites
            ' what earlier ones set. "Stiff Clay" first lands here by ending in "clay", then the
            ' stiff rules raise Su to 150. Only the first test is case-sensitive on upper-case
            ' "CLAY"; a code like "silty clay with gravel" matches none of these tests and skips
            ' this block.
            If secondaryCode.Contains("CLAY") Or secondaryCode.ToLower.StartsWith("clay") Or secondaryCode.ToLower.EndsWith("clay") Or secondaryCode.ToLower.EndsWith("clay.") Or secondaryCode.ToLower.Contains("stiff clay") Or secondaryCode.ToLower.Contains("firm clay") Then
                s.SoilType = 1
                s.Su = Su
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                ' This second assignment is the one kept for this block, so m ends at 0.8 unless a
                ' later rule sets it.
                s.m = 0.8
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                s.PYmodel = 6
                s.e50 = 0.02
            End If
            ' A "sandy clay" code also passed the general block above by ending in "clay"; this
            ' block adds c as a tenth of Su, e.g. Su 40 gives c 4.
            If secondaryCode.ToLower.StartsWith("sandy clay") Then
                s.SoilType = 1
                s.Su = Su
                s.c = Su / 10
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                s.PYmodel = 6
                s.e50 = 0.02
            End If

            ' Uses fixed values instead of the optional parameters, so a caller's Su or Eclay has
            ' no effect for organic clay.
            If secondaryCode.ToLower.StartsWith("organic clay") Then
                s.SoilType = 1
                s.Su = 15
                s.E = 5000
                s.m = 1
                s.FR = 20
                s.IsUndrained = True
                'Calibrated from the Great Belt Load test
                s.PYmodel = 6
                s.e50 = 0.06
            End If
            ' kReese, gd and Model are set only by this rule, and no later rule resets them; a
            ' code like "peat and soft clay" still gets SoilType 1 and the soft-clay values from
            ' the block further down.
            If secondaryCode.ToLower.StartsWith("peat") Then
                s.SoilType = 2
                s.Su = 15
                s.E = 2500 'kPa
                s.m = 0.8
                s.FR = 10
                s.IsUndrained = True
                'Calibrated from the Great Belt Load test
                s.PYmodel = 2
                s.kReese = 2000
                s.e50 = 0.06
                s.gt = 14
                s.gd = 14
                s.Model = 1

            End If
            ' Matches exactly the same codes as the earlier sandy-clay block and rewrites the same
            ' values; the c set there is left as it was.
            If secondaryCode.ToLower.StartsWith("sandy clay") Then
                s.SoilType = 1
                s.Su = Su
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                s.PYmodel = 6
                s.e50 = 0.02
            End If
            ' Soft clays get fixed low values. The next block's test is a superset of this one and
            ' also catches wordings with words between, such as "soft grey clay".
            If secondaryCode.ToLower.StartsWith("soft clay") Or secondaryCode.ToLower.StartsWith("soft silty clay") Then
                s.SoilType = 1
                s.Su = 22
                s.E = 8000
                s.m = 1
                s.FR = 20
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                s.PYmodel = 6
                s.e50 = 0.04
            End If
            If secondaryCode.ToLower.Contains("soft") And secondaryCode.ToLower.Contains("clay") Then
                s.SoilType = 1
                s.Su = 22
                s.E = 8000
                s.m = 1
                s.FR = 20
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                s.PYmodel = 6
                s.e50 = 0.04
            End If
            ' Does not need "clay". A code like "soft to firm clay" first gets the soft values
            ' above, then these overwrite Su to 45 and E to 12000.
            If secondaryCode.ToLower.Contains("soft to firm") Then
                s.SoilType = 1
                s.Su = 45
                s.E = 12000
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.PYmodel = 6
                s.e50 = 0.02
            End If
            ' Stiff clays switch to PYmodel 4 and set OCR. "firm to stiff clay" contains "stiff
            ' clay" and gets Su 150 here, but the firm-to-stiff rule further down runs later and
            ' resets Su to 100.
            If secondaryCode.ToLower.Contains("stiff clay") Then
                s.SoilType = 1
                s.Su = 150
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 1.5
                s.PYmodel = 4
                s.e50 = 0.001
            End If
            ' Superset of the previous test, catching codes such as "stiff brown clay".
            If secondaryCode.ToLower.Contains("stiff") And secondaryCode.ToLower.Contains("clay") Then
                s.SoilType = 1
                s.Su = 150
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 1.5
                s.PYmodel = 4
                s.e50 = 0.001
            End If
            ' "firm gault clay" ends with Su 60 and OCR 1.4, but "firm to stiff gault clay" is
            ' later overwritten to Su 100 by the next rule.
            If secondaryCode.ToLower.Contains("firm") And secondaryCode.ToLower.Contains("gault clay") Then
                s.SoilType = 1
                s.Su = 60
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 1.4
                s.PYmodel = 6
                s.e50 = 0.02
            End If
            ' Placed after the stiff rules so its Su of 100 replaces their 150 for firm-to-stiff
            ' codes.
            If secondaryCode.ToLower.Contains("firm to stiff") And secondaryCode.ToLower.Contains("clay") Then
                s.SoilType = 1
                s.Su = 100
                s.E = Eclay
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 1.5
                s.PYmodel = 4
                s.e50 = 0.001
            End If
            ' With the default Eclay of 20000, E becomes 30000. Because this runs after the stiff
            ' rules, "stiff to hard clay" ends with Su 250 and OCR 2.
            If secondaryCode.ToLower.Contains("hard clay") Then
                s.SoilType = 1
                s.Su = 250
                s.E = Eclay * 1.5
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 2
                s.PYmodel = 4
                s.e50 = 0.001
            End If
            If secondaryCode.ToLower.Contains("hard") And secondaryCode.ToLower.Contains("clay") Then
                s.SoilType = 1
                s.Su = 250
                s.E = Eclay * 1.5
                s.m = 1
                s.FR = FRclay
                s.IsUndrained = True
                'Calibrated from the OED Load test - Poulos/Davis
                'And the new Leverarm data
                s.OCR = 2
                s.PYmodel = 4
                s.e50 = 0.001
            End If

            ' Gravel rules set SoilType 3 but leave Su and IsUndrained as any clay rule set them.
            ' Math.Min keeps c at 5 or below while keeping a smaller value, e.g. c 4 stays 4 and c
            ' 10 becomes 5.
            If secondaryCode.ToLower.StartsWith("gravel") Or secondaryCode.ToLower.EndsWith("gravel") Or secondaryCode.ToLower.EndsWith("gravels") Or secondaryCode.ToLower.EndsWith("gravel.") Then
                s.SoilType = 3
                s.E = Egravel
                s.FR = FRgravel
                s.c = Math.Min(s.c, 5)
                s.m = 0.5
            End If
            ' "clayey gravel" has already passed the gravel block by ending in "gravel" and the
            ' first clay block by starting with "clay"; this block then fixes c at 3 and m at 0.4.
            If secondaryCode.ToLower.Contains("clayey gravel") Then
                s.SoilType = 3
                s.E = Egravel
                s.FR = FRgravel
                s.c = 3
                s.gt = 19
                s.m = 0.4
            End If
            ' Codes starting with "sandy" are skipped so "sandy clay" keeps its clay values, while
            ' codes ending in "sand", such as "silty sand" or "clayey sand", become SoilType 0.
            ' IsUndrained is not reset here, so "clayey sand" keeps the True set by the first clay
            ' block.
            If secondaryCode.ToLower.StartsWith("sand") Or secondaryCode.ToLower.EndsWith("sand") Then
                If Not secondaryCode.ToLower.StartsWith("sandy") Then
                    s.SoilType = 0
                    s.FR = FRsand
                    s.E = Esand
                    s.m = 0.5

                End If
            End If
            s.Name = s.Name

        End Sub


        ''' <summary>
        ''' Readings without a location, depth or head are dropped before grouping. Each location
        ''' gives one envelope named by its id, with points in increasing depth. GroupBy keys are
        ''' unique, so the dictionary Add never meets a duplicate.
        ''' </summary>
        Public Function GeneratePressureEnvelopes(ByVal piezometricData As List(Of DingoPiezometricHead), ByVal groundElevation As Double, Optional ByVal gw As Double = 10) As List(Of CustomPressureEnvelope)
            Dim pressureEnvelopes As New Dictionary(Of String, CustomPressureEnvelope)

            Dim locationGroups = piezometricData.Where(Function(p) p.LocationId IsNot Nothing AndAlso p.TopDepth.HasValue AndAlso p.PiezometricHead.HasValue).GroupBy(Function(p) p.LocationId)

            For Each locationGroup In locationGroups
                Dim locationId As String = locationGroup.Key
                Dim pressureEnvelope As New CustomPressureEnvelope()
                pressureEnvelope.Name = locationId

                Dim orderedPiezos = locationGroup.OrderBy(Function(p) p.TopDepth.Value)

                For Each piezometricHead In orderedPiezos
                    Dim depth As Double = piezometricHead.TopDepth.Value
                    Dim head As Double = piezometricHead.PiezometricHead.Value

                    ' Create the negative depth and calculated u
                    Dim z As Double = -depth
                    ' Worked example with gw 10 and ground elevation 12: head 5 at depth 2 gives u
                    ' 30 at Y 10; head 5 at depth 8 gives u -30 at Y 4.
                    Dim u = (head - depth) * gw
                    pressureEnvelope.PT.Add(New Dpoint() With {.X = u, .Y = z + groundElevation})

                Next

                pressureEnvelopes.Add(locationId, pressureEnvelope)
            Next

            Return pressureEnvelopes.Values.ToList()
        End Function

        ''' <summary>
        ''' The list is replaced before the check, so a file without SPT results leaves the project
        ''' with an empty list and no earlier records.
        ''' </summary>
        Public Sub ImporSPTrecordsToDaldaDex(ByRef d As DingoFile, ByRef P3 As Project3D_Deep)
            P3.SPT_Records = New List(Of SPT_Record)
            If d.SPTResults Is Nothing OrElse d.SPTResults.Count = 0 Then
                Exit Sub
            End If
            P3.SPT_Records = ParseSPTDataFromDingo(d.SPTResults)
        End Sub
        ''' <summary>
        ''' One record per location; results with a blank or Nothing location id are skipped. Header
        ''' fields get fixed defaults because the results carry none.
        ''' </summary>
        Public Function ParseSPTDataFromDingo(ByVal dingoSPTResults As List(Of DingoSPTResult)) As List(Of SPT_Record)
            Dim sptRecords As New List(Of SPT_Record)


            Dim groupedResults = dingoSPTResults.GroupBy(Function(s) s.LocationId)

            For Each resultGroup In groupedResults
                Dim locationId As String = resultGroup.Key
                If String.IsNullOrWhiteSpace(locationId) Then Continue For

                Dim sptRecord As New SPT_Record()
                sptRecord.Name = locationId
                sptRecord.MyDate = DateTime.Now  ' Assuming the current date if not available in the Dingo file
                sptRecord.MyOperator = "Unknown" ' Assuming unknown operator if not available
                sptRecord.MyCompany = "Unknown"  ' Assuming unknown company if not available
                sptRecord.WaterEL = 0.0  ' Assuming a default water level if not available
                sptRecord.nEfficiency = 70.0  ' Assuming a default efficiency if not available
                sptRecord.TopEL = 0.0  ' Assuming a default top elevation if not available
                sptRecord.IsTexasCone = False  ' Assuming a default cone type if not available
                sptRecord.HammerType = 0  ' Assuming a default hammer type if not available

                ' Convert filled Depth property (DP) from Dingo SPT results
                Dim sortedResults = resultGroup.OrderBy(Function(s) s.Depth).ToList()


                If sortedResults.Count > 0 Then
                    ' When the shallowest depth is negative, depths are measured down from the
                    ' deepest value: -10, -4, -1 become 9, 3, 0. The list is not re-sorted, so
                    ' afterwards depths run in decreasing order. OrderBy puts a missing depth
                    ' first, and comparing it gives Nothing, which If treats as False, so no flip
                    ' happens.
                    If sortedResults(0).Depth < 0 Then
                        Dim maxDepth As Double = sortedResults(sortedResults.Count - 1).Depth.Value
                        For Each sptResult In sortedResults
                            sptResult.Depth = maxDepth - sptResult.Depth
                        Next
                    End If
                End If

                ' One entry per result in the location group, including results with a missing
                ' depth, which get Z 0.
                sptRecord.DP = New SPT_Point(sortedResults.Count - 1) {}
                For i As Integer = 0 To sortedResults.Count - 1
                    Dim point As New SPT_Point()
                    point.Z = sortedResults(i).Depth.GetValueOrDefault(0.0)
                    ' A missing test value gives 0.
                    point.SPT = sortedResults(i).TestValue.GetValueOrDefault(sortedResults(i).TestValue.GetValueOrDefault(0))

                    ' Parse MainDrive string like "0,0,6" into SPT1, SPT2, SPT3
                    If Not String.IsNullOrEmpty(sortedResults(i).MainDrive) Then
                        ' With three or more parts only the first three are used, and a part that
                        ' fails TryParse becomes 0. With exactly two parts none of the three
                        ' drives is assigned here.
                        Dim parts() As String = sortedResults(i).MainDrive.Split(","c)
                        If parts.Length >= 3 Then
                            Integer.TryParse(parts(0).Trim(), point.SPT1)
                            Integer.TryParse(parts(1).Trim(), point.SPT2)
                            Integer.TryParse(parts(2).Trim(), point.SPT3)
                        ElseIf parts.Length = 1 Then
                            ' Try to parse a single number, like "2", and distribute
                            Dim val As Integer
                            ' The remainder goes to the third drive, e.g. "7" gives 2, 2, 3.
                            If Integer.TryParse(parts(0).Trim(), val) Then
                                point.SPT1 = val \ 3
                                point.SPT2 = val \ 3
                                point.SPT3 = val - (point.SPT1 + point.SPT2)
                            End If
                        End If
                    Else
                        ' Distribute SPT value between the three drives if possible
                        Dim total As Integer = CInt(point.SPT)
                        ' Same split applied to the test value, e.g. 10 gives 3, 3, 4.
                        point.SPT1 = total \ 3
                        point.SPT2 = total \ 3
                        point.SPT3 = total - (point.SPT1 + point.SPT2)
                    End If

                    point.RQD = 0.0  ' RQD not present in DingoSPTResult
                    point.REC = 0.0  ' REC not present in DingoSPTResult
                    sptRecord.DP(i) = point
                Next


                sptRecords.Add(sptRecord)
            Next

            Return sptRecords
        End Function

        ''' <summary>
        ''' Reads the LOCA_ID, ISPT_TOP, ISPT_CORR and ISPT_SPTN columns by name; a cell that fails
        ''' to parse leaves its field unset. Drive strings are left empty, so ParseSPTDataFromDingo
        ''' later splits the test value evenly over the three drives.
        ''' </summary>
        Public Function ConvertTableToSPTResults(ByVal tableData As Microsoft.Office.Interop.Excel.DataTable) As List(Of DingoSPTResult)
            Dim sptResults As New List(Of DingoSPTResult)()

            For Each row As DataRow In tableData.Rows
                Dim sptResult As New DingoSPTResult()
                sptResult.LocationId = row("LOCA_ID").ToString()

                Dim depthValue As Double
                If Double.TryParse(row("ISPT_TOP").ToString(), depthValue) Then
                    sptResult.Depth = depthValue
                End If

                Dim correctedValue As Double
                If Double.TryParse(row("ISPT_CORR").ToString(), correctedValue) Then
                    sptResult.CorrectedValue = correctedValue
                End If

                Dim testValue As Integer
                If Integer.TryParse(row("ISPT_SPTN").ToString(), testValue) Then
                    sptResult.TestValue = testValue
                End If

                sptResult.SeatingDrive = ""
                sptResult.MainDrive = ""
                sptResult.Remarks = ""

                sptResults.Add(sptResult)
            Next

            Return sptResults
        End Function

        ''' <summary>
        ''' Clears the existing list instead of replacing it, so a file without CPT points leaves
        ''' the project with no logs. Points are grouped per location, and groups with a blank id
        ''' are skipped.
        ''' </summary>
        Public Sub ImportCPTrecordsToDaldaDex(ByRef d As DingoFile, ByRef P3 As Project3D_Deep)
            If P3.CPTlogs Is Nothing Then
                P3.CPTlogs = New List(Of CPTlog)
            Else
                P3.CPTlogs.Clear()
            End If
            If d.CPTPoints Is Nothing OrElse d.CPTPoints.Count = 0 Then
                Exit Sub
            End If
            Dim groupedLogs = d.CPTPoints.GroupBy(Function(p) p.LocationId)

            ' Default water level if not specified in ProjectInfo
            Dim waterLevel As Double = 0.0
            If d.ProjectInfo IsNot Nothing AndAlso d.ProjectInfo.GroundWaterLevel.HasValue Then
                waterLevel = d.ProjectInfo.GroundWaterLevel.Value
            End If

            For Each group In groupedLogs
                Dim LogId As String = group.Key
                If String.IsNullOrWhiteSpace(LogId) Then Continue For

                ' Create a new CPTlog instance
                Dim cptLog As New CPTlog(2)
                cptLog.Name = LogId

                cptLog.WaterDepth = 0
                cptLog.nKT = 15

                ' Sort CPT data points by depth
                Dim sortedPoints = group.Where(Function(p) p.Depth.HasValue AndAlso (p.QtValue.HasValue OrElse p.QcValue.HasValue)).OrderBy(Function(p) p.Depth).ToList()


                ' Overwrites the zero set above with the project groundwater level, or 0 when none
                ' is given.
                cptLog.WaterDepth = waterLevel

                ' Determine reference elevation from DingoLocation if available
                Dim refElevation As Double = 0.0
                ' The location's ground level wins over the project reference. A failed TryParse
                ' sets refElevation to 0.
                Dim loc = d.Locations.Find(Function(l) l.Id = LogId)
                If loc IsNot Nothing AndAlso Not String.IsNullOrEmpty(loc.GroundLevel) Then
                    Double.TryParse(loc.GroundLevel, refElevation)
                ElseIf d.ProjectInfo IsNot Nothing AndAlso d.ProjectInfo.Reference IsNot Nothing Then
                    Double.TryParse(d.ProjectInfo.Reference, refElevation)
                End If
                cptLog.z = refElevation

                ' There is one slot per point. Points without a depth, or with neither qt nor qc,
                ' were dropped above.
                ReDim cptLog.Samples(sortedPoints.Count - 1)
                ' An empty point list gives an empty Samples array, so the loop is skipped and the
                ' log is not added at the end.
                For i As Integer = 0 To sortedPoints.Count - 1
                    Dim point As CPTDataPointDingo = sortedPoints(i)

                    cptLog.Samples(i) = New CPTlogPoint()
                    cptLog.Samples(i).MyData = New CPT_RAW_DATA()

                    ' Assign transformed values to CPTlogPoint.MyData
                    If point.QcValue.HasValue Then
                        cptLog.Samples(i).MyData.qc = point.QcValue.Value
                    End If
                    cptLog.Samples(i).MyData.fs = If(point.FsValue.HasValue, point.FsValue.Value, 0.0)
                    cptLog.Samples(i).MyData.qt = If(point.QtValue.HasValue, point.QtValue.Value, 0.0)
                    cptLog.Samples(i).MyData.u2 = If(point.U2Value.HasValue, point.U2Value.Value, 0.0)
                    ' u2 falls back to u0, then u1, and stays 0 when none of the three is given.
                    If Not point.U2Value.HasValue AndAlso point.U0Value.HasValue Then
                        cptLog.Samples(i).MyData.u2 = point.U0Value.Value
                    ElseIf Not point.U2Value.HasValue AndAlso Not point.U0Value.HasValue AndAlso point.U1Value.HasValue Then
                        cptLog.Samples(i).MyData.u2 = point.U1Value.Value
                    End If
                    ' Assign qc (derived from qt and u2 if missing)
                    If point.QcValue.HasValue Then
                        ' Runs after u2 is resolved because the derivation uses it. Points without
                        ' both qt and qc were filtered out, so a missing qc means qt was given.
                        cptLog.Samples(i).MyData.qc = point.QcValue.Value
                    Else
                        cptLog.Samples(i).MyData.qc = CPTlogPoint.Calculate_qc(cptLog.Samples(i).MyData.qt, cptLog.Samples(i).MyData.u2, 0.775)
                    End If
                    ' Set depths; ensure StartDepth/EndDepth are consistent with imported data
                    cptLog.Samples(i).StartDepth = point.Depth.Value
                    cptLog.Samples(i).EndDepth = point.Depth.Value
                    ' Conversion runs before the previous sample's end depth is linked, so both
                    ' depths on that line are in converted units.
                    cptLog.Samples(i).ConvertUnitsFromImportToLocal(0, 4, 0, 4, P3.GeneralInfo)
                    ' Each sample's end depth is set to the next sample's start, so the samples
                    ' cover the profile without gaps.
                    If i > 0 Then cptLog.Samples(i - 1).EndDepth = cptLog.Samples(i).StartDepth


                    ' Assign R_f (friction ratio) if provided; otherwise compute it as (fs / qc) * 100
                    If point.RfValue.HasValue Then
                        cptLog.Samples(i).MyData.Rf = point.RfValue.Value
                    ElseIf cptLog.Samples(i).MyData.qc > 0 Then
                        cptLog.Samples(i).MyData.Rf = (cptLog.Samples(i).MyData.fs / cptLog.Samples(i).MyData.qc) * 100
                    End If

                    If Not point.QtValue.HasValue Then
                        ' qt was stored as 0 when missing, so it is back-filled here from the qc
                        ' and u2 already set.
                        cptLog.Samples(i).MyData.qt = CPTlogPoint.Calculate_qt(cptLog.Samples(i).MyData.qc, cptLog.Samples(i).MyData.u2, 0.775)
                    End If

                    ' Calculate effective stresses and hydrostatics
                    Dim z As Double = point.Depth.Value
                    ' The level defaults to 3 and is replaced by the groundwater level when given.
                    ' With level 3: z 5 gives total 95, pore 20, effective 75; z 2 gives total 38,
                    ' pore 0, effective 38. The raw depth is used, not the converted StartDepth.
                    Dim grndElevation As Double = 3
                    If d.ProjectInfo Is Nothing OrElse d.ProjectInfo.GroundWaterLevel Is Nothing Then
                        ' Use default water level if none provided
                    Else
                        grndElevation = CType(d.ProjectInfo.GroundWaterLevel, Double)
                    End If
                    Dim sigma_vt As Double = 19 * z
                    Dim sigma_veff As Double = sigma_vt - 10 * Math.Max(0, z - grndElevation)
                    cptLog.Samples(i).SVt = sigma_vt
                    cptLog.Samples(i).SVeffect = sigma_veff
                    cptLog.Samples(i).Ustatic = 10 * Math.Max(0, z - grndElevation)

                    ' Process the data point
                    Try
                        Dim gammaW As Double = 10
                        Dim gammaInSitu As Double = 15
                        cptLog.Samples(i).ProcessDataPoint(cptLog.Samples(i).MyData, sigma_veff, sigma_vt, P3.GeneralInfo, gammaW, gammaInSitu)
                    Catch ex As Exception
                        ' Handle any errors in processing
                        Console.WriteLine($"Error processing CPT data point: {ex.Message}")
                    End Try


                    If (cptLog.Samples(i).MyData.qc < 0 Or cptLog.Samples(i).MyData.qt < 0 Or cptLog.Samples(i).MyData.Q_t < 0 Or cptLog.Samples(i).MyData.Fratio < 0) Then
                        i = i
                    End If
                Next
                ' The last end depth is extended by the last spacing: starts 9.8 and 10.0 give an
                ' end of 10.2, which becomes Test_Depth. With one or two samples, the last end
                ' depth stays equal to its start and Test_Depth is not set here.
                If cptLog.Samples.Count > 2 Then
                    Dim i = cptLog.Samples.Count - 1
                    Dim dx = cptLog.Samples(i).StartDepth - cptLog.Samples(i - 1).StartDepth
                    cptLog.Samples(i).EndDepth = cptLog.Samples(i).StartDepth + dx
                    cptLog.Test_Depth = cptLog.Samples(i).EndDepth
                End If
                ' Locations whose points were all filtered out add no log.
                If cptLog.Samples.Length > 0 Then
                    P3.CPTlogs.Add(cptLog)
                End If
            Next
        End Sub

    End Class

End Module
