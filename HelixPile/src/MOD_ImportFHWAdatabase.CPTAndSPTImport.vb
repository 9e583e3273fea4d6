Imports HelixPile.MODBoringLog
Imports HelixPile.MODlithologyDescriptions
Imports HelixPile.MODSoils
Imports System.Text.RegularExpressions

Partial Module MOD_ImportFHWAdatabase

#Region "Import helpers: CPT data"

    ''' <summary>
    ''' Replaces P3.CPTlogs outright, so any CPT logs already on the project are dropped. Each
    ''' exploration that throws is skipped and does not stop the others.
    ''' </summary>
    Private Sub ImportCPTDataFromFHWA(ByVal projectData As FHWAProjectData, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' Group CPT points by exploration
        Dim cptGroups = projectData.CPTData.GroupBy(Function(c) c.ExplorationName)

        ' Initialize the CPT logs collection
        P3.CPTlogs = New List(Of MOD_ImportCPT.CPTlog)

        ' Infer water table depth
        Dim defaultWaterDepth As Double = 3.0  ' Only as last resort if no data available

        ' Try to infer from project data first
        If projectData.ProjectInfo.GroundWaterLevel.HasValue Then
            ' A negative project level is used as is, without unit conversion, and the boring
            ' fallback is skipped.
            If projectData.ProjectInfo.GroundWaterLevel < 0 Then
                defaultWaterDepth = projectData.ProjectInfo.GroundWaterLevel.Value
            Else
                Dim waterDepthResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                projectData.ProjectInfo.GroundWaterLevel, "tbl_Project", "dbl_DepthToWaterStatic")

                If waterDepthResult.HasValue AndAlso waterDepthResult.Value > 0 Then
                    defaultWaterDepth = waterDepthResult.Value
                    Console.WriteLine($"Using project water table depth: {defaultWaterDepth} m below ground")
                End If

                ' Borings are consulted only while the depth is still exactly 3.0. A converted
                ' project value of exactly 3.0 therefore also falls through to the boring average.
                If defaultWaterDepth = 3.0 AndAlso projectData.Borings IsNot Nothing AndAlso projectData.Borings.Count > 0 Then
                    ' Try to infer from boring logs
                    Dim waterDepths As New List(Of Double)()
                    For Each boring In projectData.Borings
                        ' Borings with no level, or a level of zero or less, are ignored.
                        If boring.WaterLevel.HasValue AndAlso boring.WaterLevel.Value > 0 Then
                            Dim boringWaterResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                            boring.WaterLevel, "tbl_Exploration", "dbl_DepthToWaterStatic")
                            If boringWaterResult.HasValue Then
                                waterDepths.Add(boringWaterResult.Value)
                            End If
                        End If
                    Next

                    If waterDepths.Count > 0 Then
                        ' One averaged depth is applied to every CPT log in the project.
                        defaultWaterDepth = waterDepths.Average()
                        Console.WriteLine($"Using average boring water table depth: {defaultWaterDepth:F1} m below ground")
                    End If
                End If
            End If
        End If

        Dim CC As Integer = -1

        ' Process each CPT exploration
        For Each group In cptGroups
            Try
                ' Counts every group attempted, including groups that fail.
                CC += 1

                ' Create new CPT log
                Dim cpt As New MOD_ImportCPT.CPTlog(P3.GeneralInfo.UnitSystem)

                ' Set name and water depth
                cpt.Name = group.Key
                ' The group key itself is untrimmed. Names that differ only by trailing spaces
                ' become separate logs that end up with the same name.
                cpt.Name = cpt.Name.TrimEnd(New Char() {" "c})
                cpt.WaterDepth = defaultWaterDepth

                ' Sort CPT points by depth
                Dim cptPoints = group.OrderBy(Function(p) p.Depth).ToList()

                ' Create array of CPT log points
                cpt.Samples = New MOD_ImportCPT.CPTlogPoint(cptPoints.Count - 1) {}

                ' Set default coefficient for Robertson's chart
                cpt.nKT = 15.0

                ' Process each CPT point
                Dim lastEndDepth As Double = 0.0

                ' Determine depth conversion factor from metadata and validation
                Dim idx As Integer = cptPoints.Count - 1
                ' The decimetre check looks only at the deepest point (the list is sorted by
                ' depth), and its result scales every point in the log. For example, a deepest
                ' converted depth of 300 gives a factor of 0.1, so 300 becomes 30 m.
                Dim depthResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                New Double?(cptPoints(idx).Depth), "tbl_ExplorationCPT", "dbl_KeyDepth")

                ' Check for depth conversion errors
                Dim depthConversionFactor As Double = 1.0

                ' Handle potential unit issues in CPT depths
                If depthResult.HasValue AndAlso depthResult.Value > 250 Then
                    ' This suggests the depth might be in decimeters instead of meters
                    depthConversionFactor *= 0.1
                End If

                ' A log with a single point keeps 1000. With two or more, the second-point test
                ' below runs last and overrides whatever the first-point tests chose.
                Dim cptConversionFactor As Double = 1000.0 ' Default conversion factor

                ' Determine CPT pressure conversion factor
                If idx > 0 Then
                    ' Check first point for clearly incorrect values
                    If cptPoints(0).ConeResistance >= 50000000 Then
                        ' Extremely large values indicate a different pressure unit
                        cptConversionFactor = 10000.0
                    ElseIf cptPoints(0).ConeResistance >= 100000 Then
                        ' Large values indicate a smaller pressure unit
                        cptConversionFactor = 1000.0
                    End If

                    ' Compare with second point to validate scale
                    If cptPoints(1).ConeResistance < 3000 Then
                        cptConversionFactor = 1.0 ' if < 3 MPa, this must be kPa - no conversion
                    End If
                End If

                For i As Integer = 0 To cptPoints.Count - 1
                    ' Initialize sample if needed
                    cpt.Samples(i) = New MOD_ImportCPT.CPTlogPoint()
                    cpt.Samples(i).MyData = New MOD_ImportCPT.CPT_RAW_DATA()

                    ' Set depth interval
                    Dim pointDepthResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    New Double?(cptPoints(i).Depth), "tbl_ExplorationCPT", "dbl_KeyDepth")

                    Dim depthVal As Double
                    If pointDepthResult.HasValue Then
                        depthVal = pointDepthResult.Value
                    Else
                        ' Without a converter result the raw depth is divided by 1000. The
                        ' decimetre factor is still applied after this.
                        depthVal = cptPoints(i).Depth / 1000  ' Default to meters
                    End If

                    ' Apply depth conversion correction if needed
                    depthVal = depthVal * depthConversionFactor

                    ' The samples form contiguous intervals. The first starts at 0 and each one
                    ' ends at its own depth, for example 0–0.5, 0.5–1.0.
                    cpt.Samples(i).StartDepth = lastEndDepth
                    cpt.Samples(i).EndDepth = depthVal
                    lastEndDepth = depthVal

                    ' Set pore pressure (u)
                    If cptPoints(i).PorePressure IsNot Nothing Then
                        Dim porePressureResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        cptPoints(i).PorePressure, "tbl_ExplorationCPT", "dbl_MeasuredPorePressure")

                        If porePressureResult IsNot Nothing Then
                            ' Pore pressure is scaled by the same factor as qc and fs so that all
                            ' three stay in one unit.
                            cpt.Samples(i).MyData.u2 = porePressureResult.Value / cptConversionFactor
                        Else
                            ' This fallback divides by 1000 only above 1000. It does not use
                            ' cptConversionFactor.
                            If cptPoints(i).PorePressure.Value > 1000 Then
                                cpt.Samples(i).MyData.u2 = cptPoints(i).PorePressure.Value / 1000  ' Default to kPa
                            Else
                                cpt.Samples(i).MyData.u2 = cptPoints(i).PorePressure.Value
                            End If
                        End If
                    Else
                        ' Hydrostatic u2 calculation using consistent water depth
                        If depthVal > defaultWaterDepth Then
                            Dim gamma_water As Double = 10.0 ' kN/m³
                            ' For example, a depth of 5 m with GWT at 3 m gives u2 = 10 × 2 = 20
                            ' kPa.
                            cpt.Samples(i).MyData.u2 = gamma_water * (depthVal - defaultWaterDepth)
                            Console.WriteLine($"Calculated u2 = {cpt.Samples(i).MyData.u2:F1} kPa at depth {depthVal:F1}m (GWT at {defaultWaterDepth:F1}m)")
                        Else
                            cpt.Samples(i).MyData.u2 = 0
                        End If
                    End If

                    ' Set tip resistance (qc)
                    Dim coneResistanceResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    cptPoints(i).ConeResistance, "tbl_ExplorationCPT", "dbl_UncorrectedTipResistance")

                    If coneResistanceResult IsNot Nothing Then
                        cpt.Samples(i).MyData.qc = coneResistanceResult.Value / cptConversionFactor
                    Else
                        If cptPoints(i).CorrectedQT IsNot Nothing Then
                            Dim qtResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                            cptPoints(i).CorrectedQT, "tbl_ExplorationCPT", "dbl_qtCorrectedConeTipResistance")

                            cpt.Samples(i).MyData.qt = qtResult.Value / cptConversionFactor
                            ' Depends on u2 having been set above, which is why pore pressure is
                            ' handled first. For example, qt = 5000 and u2 = 100 give qc = 4980.
                            cpt.Samples(i).MyData.qc = cpt.Samples(i).MyData.qt - 0.2 * cpt.Samples(i).MyData.u2
                        Else
                            cpt.Samples(i).MyData.qc = 0
                            If cptPoints(i).ConeResistance > 100000 Then
                                cpt.Samples(i).MyData.qc = cptPoints(i).ConeResistance.Value / 1000  ' Default to kPa
                            End If
                        End If
                    End If

                    ' Set sleeve friction (fs)
                    If cptPoints(i).SleeveFriction Is Nothing Then
                        ' This throw sits outside the inner Try. A missing sleeve friction on any
                        ' point therefore discards the whole log, which is never added to
                        ' P3.CPTlogs.
                        Throw New Exception
                    Else
                        Dim sleeveFrictionResult As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        cptPoints(i).SleeveFriction, "tbl_ExplorationCPT", "dbl_SleeveFriction")

                        If sleeveFrictionResult IsNot Nothing Then
                            cpt.Samples(i).MyData.fs = sleeveFrictionResult.Value / cptConversionFactor
                        Else
                            cpt.Samples(i).MyData.fs = cptPoints(i).SleeveFriction / cptConversionFactor
                        End If
                    End If

                    ' Set friction ratio (Rf)
                    If cptPoints(i).FrictionRatio IsNot Nothing Then
                        ' Rf is copied without any unit conversion.
                        cpt.Samples(i).MyData.Rf = cptPoints(i).FrictionRatio
                    End If
                    ' Set initial unit weights before the ProcessDataPoint call
                    Try
                        ' Use standard soil characteristics
                        Dim gsoil As Double = 19.0  ' Typical saturated soil unit weight (kN/m³)
                        Dim gwater As Double = 18.0  ' Typical moist soil unit weight (kN/m³)
                        Dim gsat As Double = 10.0  ' Water unit weight (kN/m³)

                        ' Apply soil-based unit weights if soil data is available
                        If P3.Soils IsNot Nothing AndAlso P3.Soils.Count > 1 Then
                            Dim totalUnitWeight As Double = 0
                            Dim totalLayers As Integer = 0

                            ' Calculate average of soil unit weights
                            For Each soil In P3.Soils.Skip(1) ' Skip first soil
                                If soil.gt > 0 Then
                                    totalUnitWeight += soil.gt
                                    totalLayers += 1
                                End If
                            Next

                            If totalLayers > 0 Then
                                gsoil = totalUnitWeight / totalLayers
                                ' For example, an average gt of 20 gives 20 below the water table
                                ' and 19 above it.
                                gwater = gsoil - 1.0  ' Moist soil taken as ~1 kN/m³ lighter than saturated
                                Console.WriteLine($"Using soil-based unit weights: γsat = {gsoil:F1} kN/m³, γmoist = {gwater:F1} kN/m³")
                            End If
                        End If


                        ' Calculate total and effective stresses for this depth
                        Dim sigma_w As Double, sigma As Double
                        ' A point exactly at the water table is treated as above it.
                        If depthVal <= defaultWaterDepth Then
                            ' Above water table - no pore pressure
                            sigma = gwater * depthVal
                            sigma_w = sigma
                        Else
                            ' Below water table - saturated soil
                            sigma = gwater * defaultWaterDepth + gsoil * (depthVal - defaultWaterDepth)
                            ' For example, gwater = 18, gsoil = 19, depth 5 m and GWT 3 m give
                            ' sigma = 18×3 + 19×2 = 92. Then sigma_s = 10×2 = 20 and sigma_w = 72.
                            Dim sigma_s As Double = gsat * (depthVal - defaultWaterDepth)
                            sigma_w = sigma - sigma_s
                        End If

                        ' Process this point with the computed stresses
                        cpt.Samples(i).ProcessDataPoint(cpt.Samples(i).MyData, sigma_w, sigma, P3.GeneralInfo, gsat, gsoil)

                    Catch ex As Exception
                        ' Report errors in pre-processing and continue with the next point
                        Console.WriteLine($"Error processing CPT point at depth {depthVal}m: {ex.Message}")
                    End Try
                Next

                ' Add to project
                P3.CPTlogs.Add(cpt)
                Console.WriteLine($"Imported CPT log '{cpt.Name}' with {cpt.Samples.Length} points using GWT = {defaultWaterDepth:F1}m")
            Catch ex As Exception
                CC = CC
            End Try
        Next

        Console.WriteLine($"Total CPT logs imported: {P3.CPTlogs.Count}")
    End Sub

    ''' <summary>
    ''' Appends to P3.SPT_Records without creating it, so the list must exist before this call.
    ''' There is no Try here, so one failing group stops the remaining ones.
    ''' </summary>
    Private Sub ImportSPTDataFromFHWA(ByVal projectData As FHWAProjectData, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' Group SPT points by exploration
        Dim sptGroups = projectData.SPTData.GroupBy(Function(s) s.ExplorationName)

        For Each group In sptGroups
            ' Create new SPT record
            Dim SR As New MOD_SPT.SPT_Record
            ' Unlike CPT names, SPT names are not trimmed.
            SR.Name = group.Key

            ' Sort SPT points by depth
            Dim sptPoints = group.OrderBy(Function(p) p.Depth).ToList()

            ' Create array of SPT points
            SR.DP = New MOD_SPT.SPT_Point(sptPoints.Count - 1) {}

            ' Process each SPT point
            For i As Integer = 0 To sptPoints.Count - 1
                SR.DP(i) = New MOD_SPT.SPT_Point
                ' Depth is assumed to be in mm here. It does not go through FHWAUnitConverter as
                ' CPT depths do.
                SR.DP(i).Z = sptPoints(i).Depth / 1000  ' Convert mm to m
                SR.DP(i).SPT = sptPoints(i).SPTValue
                SR.DP(i).RQD = sptPoints(i).RQD

                ' SPT1 - First 6 inches or a third of N if no data
                If sptPoints(i).BlowCount1.HasValue Then
                    SR.DP(i).SPT1 = sptPoints(i).BlowCount1.Value
                Else
                    ' Integer division. For example, N = 10 gives 3.
                    SR.DP(i).SPT1 = sptPoints(i).SPTValue \ 3
                End If

                ' SPT2 - Second 6 inches or a third of N if no data
                If sptPoints(i).BlowCount2.HasValue Then
                    SR.DP(i).SPT2 = sptPoints(i).BlowCount2.Value
                Else
                    SR.DP(i).SPT2 = sptPoints(i).SPTValue \ 3
                End If

                ' SPT3 - Third 6 inches or the remainder of N if no data
                If sptPoints(i).BlowCount3.HasValue Then
                    SR.DP(i).SPT3 = sptPoints(i).BlowCount3.Value
                Else
                    ' Takes the remainder so the three increments still add up to N. For example,
                    ' N = 10 with 3 and 3 gives 4.
                    SR.DP(i).SPT3 = sptPoints(i).SPTValue - (SR.DP(i).SPT1 + SR.DP(i).SPT2)
                End If
            Next

            ' Add to project
            P3.SPT_Records.Add(SR)
        Next
    End Sub
#End Region

End Module
