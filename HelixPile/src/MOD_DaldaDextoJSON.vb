' Serializes one pile of a design section to JSON and wraps such per-pile documents into
' project-level exports. GenerateDeepFoundationJSON builds a tree of Dictionary and List objects.
' It calls private helpers for the pile configuration, helical anchor, soil layers, groundwater,
' assumptions, load-displacement curves and capacities, then serializes the tree with
' System.Text.Json. If serialization throws, JSONValidationHelper rebuilds the tree with
' infinities replaced by extreme finite values and NaN by null, and serialization is retried once.
' The export routines splice each indented pile string into hand-built text, re-indenting its
' lines, and write the result to disk; CreateJson instead returns the text for the section picked
' by ModMain.nDesignSection.
Imports HelixPile.MSE_Wall
Imports HelixPile.MODwater
Imports System.Text.Json

''' <summary>
''' Groups the exporter and the validation helper; because it is a module, its nested classes can be
''' named elsewhere in the project without the module prefix.
''' </summary>
Module MOD_DaldaDextoJSON

    ''' <summary>
    ''' Holds no instance state, and every member except GenerateLoadingConditionsJSON is Shared.
    ''' The file exporter, both multi-section exporters and CreateJson all call
    ''' GenerateDeepFoundationJSON for each Pile support they find.
    ''' </summary>
    Public Class ExportDaldaDextoJSON

        ''' <summary>
        ''' Shared and default False, so there is one value for the whole process: a change made
        ''' before one export stays in force for every later export until it is reset.
        ''' </summary>
        Public Shared OnlyIncludeCPTfiles As Boolean = False
        ''' <summary>
        ''' Also Shared and default False, and set independently of the flag above.
        ''' </summary>
        Public Shared OnlyIncludeCPTandSPTfiles As Boolean = False

        ' Main function to generate JSON output for a DeepFoundation design
        Public Shared Function GenerateDeepFoundationJSON(ds As DesignSection, pileIndex As Integer, ByRef p3 As Project3D_Deep, ByRef OptPerformLoadTestFitting As Boolean, Optional IncludeLoadTests As Boolean = True) As String
            ' Filled by Generate_AssumptionsQuickTable inside the stage loop and read by
            ' GeneratePileAnalysisAssumptionsJSON, which takes row 0 as labels and row 1 as values
            ' along the second dimension; this one variable is reused for every stage.
            Dim AnalysisAssumptionsArray(,) As String
            ' Outer handler for the whole build. An exception that escapes any step without its
            ' own Try, such as a bad pile, boring or axial load test index, turns the result into
            ' an "Error generating JSON" message instead of JSON.
            Try
                ' Create JSON options for pretty formatting and proper escaping
                Dim options As New System.Text.Json.JsonSerializerOptions
                ' Indented output puts the root opening and closing braces alone on the first and
                ' last lines of the string. The wrapping exporters rely on that layout when they
                ' split the text and drop those two lines to merge the keys into their own object.
                options.WriteIndented = True

                ' Get the Helical_Pile
                Dim pile As Helical_Pile = ds.PileSupports(pileIndex).MyPile
                ' A support with no Helical_Pile yields a plain message rather than JSON, and no
                ' other keys are built.
                If pile Is Nothing Then
                    Return "Error: Selected support is not a Helical_Pile type"
                End If
                ' Root of the tree handed to the serializer. Values are typed Object so strings,
                ' numbers, nested dictionaries and lists can share it; adding a key twice throws,
                ' which the outer Catch would report.
                Dim projObject As New Dictionary(Of String, Object)
                ' Create case identifier
                projObject.Add("case_id", String.Format("DF-{0}-{1:D3}", Date.Now.ToString("yyyy"), pileIndex))

                ' Create main JSON structure
                Dim projectMetadata As New Dictionary(Of String, Object)

                ' Project Metadata
                projectMetadata.Add("name", ds.ProjectInfo.Name.Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), "").Replace(Chr(13) & Chr(10), "").Replace(Chr(13), "").Replace(Chr(10), ""))
                ' Local calendar date at export time, so two exports of an unchanged design on
                ' different days differ in this field and in the year inside case_id.
                projectMetadata.Add("date", Date.Now.ToString("yyyy-MM-dd"))
                ' Analysis mode is copied from the design section as stored, without translation
                ' to text, unlike model_type on the next line.
                projectMetadata.Add("analysis_mode", ds.DaldaDexanalysisMode)
                ' GetModelTypeName maps 0 to "P-Y Analysis", 1 to "Finite Element Analysis" and
                ' any other value to "Unknown".
                projectMetadata.Add("model_type", GetModelTypeName(ds.ModelType))
                ' The unit labels for length, force, cohesion, density, stress, yield strength,
                ' section dimensions and soil bonds are copied from ProjectInfo. The numbers
                ' elsewhere are exported as stored, so a reader needs these labels to interpret
                ' them.
                projectMetadata.Add("unit_length", ds.ProjectInfo.UnitL)
                projectMetadata.Add("unit_force", ds.ProjectInfo.UnitF)
                projectMetadata.Add("unit_cohesion", ds.ProjectInfo.UnitC)
                projectMetadata.Add("unit_soil_density", ds.ProjectInfo.UnitDS)
                projectMetadata.Add("unit_soil_stress", ds.ProjectInfo.UnitS)
                projectMetadata.Add("unit_material_fy", ds.ProjectInfo.UnitFy)
                projectMetadata.Add("unit_section_dimensions", ds.ProjectInfo.UnitD)
                projectMetadata.Add("unit_soil_bonds", ds.ProjectInfo.UnitQ)

                projObject.Add("project_metadata", projectMetadata)


                ' GeneratePileConfigJSON has no outer Try of its own. A failure there, outside its
                ' structural-properties block and the anchor helper, which catch their own errors,
                ' abandons the whole pile and returns the error message.
                projObject.Add("pile_configuration", GeneratePileConfigJSON(pile, ds, p3))

                ' Passes the project's own soil list. The fitting branch below calls the same
                ' helper with FittedSoils, so the measured and fitted profiles share one layout
                ' and the same boring layers.
                projObject.Add("soil_profile", GenerateSoilProfileJSON(ds, p3, p3.Soils))


                ' The range test keeps a negative or stale SPTindex from throwing; with no valid
                ' record the spt_record key is simply absent, so consumers must treat it as
                ' optional.
                If ds.SPTindex >= 0 And ds.SPTindex <= p3.SPT_Records.Count - 1 Then
                    Dim sptRec = p3.SPT_Records(ds.SPTindex)
                    projObject.Add("spt_record", sptRec.CreateJSONDictionary)
                End If

                ' Same guard for the CPT log: an index of -1 or past the end of CPTlogs leaves out
                ' cpt_log rather than failing the export.
                If (ds.CPTindex >= 0 And ds.CPTindex <= p3.CPTlogs.Count - 1) Then
                    Dim cptRec As CPTlog = p3.CPTlogs(ds.CPTindex)
                    projObject.Add("cpt_log", cptRec.ExportToJSON)
                End If

                ' All Stages Info

                Dim stageList As New List(Of Dictionary(Of String, Object))
                ' The loop is inclusive of GetNumberOfStages and indexes Stages(s) directly, so
                ' that value is treated as the last stage index: a result of 2 exports stages 0, 1
                ' and 2.
                For s = 0 To ds.GetNumberOfStages
                    ' Each stage entry starts with three keys. The name is cleaned so double
                    ' quotes become single quotes and line breaks are removed; ground elevation is
                    ' the Y of the first surface point; and the stage's groundwater block follows.
                    Dim ItemDict As New Dictionary(Of String, Object) From {
                    {"Stage", ds.Stages(s).Name.Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), "").Replace(Chr(13) & Chr(10), "").Replace(Chr(13), "").Replace(Chr(10), "")},
                    {"Ground_elevation", ds.Stages(s).SurfaceL(0).Y},
                    {"groundwater", GenerateGroundwaterJSON(ds.Stages(s).Water, ds.Stages(s))}
                    }
                    Dim assumptionsDict As New Dictionary(Of String, Object)
                    ' Refreshes AnalysisAssumptionsArray for stage s and this support before
                    ' conversion, since the same array variable serves every stage.
                    ds.Stages(s).HelicalSettings.Generate_AssumptionsQuickTable(AnalysisAssumptionsArray, s, ds, ModMain.MyFontSmall, ds.PileSupports(pileIndex))
                    ' Turns the refreshed table into category dictionaries keyed by label.
                    assumptionsDict = GeneratePileAnalysisAssumptionsJSON(AnalysisAssumptionsArray)
                    ItemDict.Add("pile_analysis_assumptions", assumptionsDict)
                    ' Loading Conditions
                    ' Add pile head fixity if applicable

                    Dim myPile = ds.PileSupports(pileIndex)

                    ' Fixity is written for every stage, active or not, from the stage's lateral
                    ' assumptions: fixed when the head is fixed against rotation, free otherwise.
                    If ds.Stages(s).HelicalSettings.LateralAssume.HeadIsFixedForRotation Then
                        ItemDict.Add("pile_head_fixity", "fixed")
                    Else
                        ItemDict.Add("pile_head_fixity", "free")
                    End If

                    ' Results, load tests and fitting are attached only where the pile exists in
                    ' this stage; an inactive stage keeps just its name, elevation, groundwater,
                    ' assumptions and fixity.
                    If (myPile.IsActive(s)) Then 'if pile is active in stage, then add the results
                        ' Calculated results are read only from stages that have been calculated
                        ' and only when the support holds a result object, so an uncalculated
                        ' project still exports its inputs.
                        If ds.Stages(s).IsCalculated Then 'add results if calculated
                            If myPile.MyRes Is Nothing = False Then
                                ' The settlement curve for stage s is exported only when
                                ' settlement analysis is switched on for that stage.
                                If ds.Stages(s).HelicalSettings.PerformSettlementAnalysis Then
                                    ' Calculated PY Response Data

                                    Dim pyResponse As Dictionary(Of String, Object) = GeneratePYResponseJSON(myPile.MyRes.PYresponse(s), "Calculated Settlement")
                                    ItemDict.Add("settlement_results", pyResponse)
                                End If
                                ' Only AnalysisType 1 adds lateral_results, read from the
                                ' per-stage LateralPY entry; any other value leaves the key out.
                                If ds.Stages(s).HelicalSettings.LateralAssume.AnalysisType = 1 Then
                                    Dim pyResponse As Dictionary(Of String, Object) = GenerateLateralPYResponseJSON(myPile.MyRes.LateralPY(s), "Calculated Lateral Displacements at pile top")
                                    ItemDict.Add("lateral_results", pyResponse)
                                End If
                            End If
                        End If
                        ' The file and array exporters pass True here, while CreateJson forwards
                        ' its own optional flag, which defaults to False.
                        If IncludeLoadTests Then
                            ' A negative LoadTestIndex means no axial load test is linked to this
                            ' stage, so neither the test data nor its fit ratio is added.
                            If (ds.Stages(s).LoadTestIndex >= 0) Then
                                ' LoadTestRecords is indexed without a range check and outside any
                                ' inner Try, so an index past its end sends the whole pile to the
                                ' outer Catch.
                                Dim loadTest = LoadTestRecords(ds.Stages(s).LoadTestIndex)
                                ' Add Load Test Data
                                Dim loadTestDict As Dictionary(Of String, Object) = loadTest.GenerateLoadTestJSON(loadTest)
                                ItemDict.Add("axial_load_test", loadTestDict)

                                ' Load Test Fitting Results
                                ' Add fitted parameters if they exist for this stage
                                If ds.Stages(s).IsCalculated Then
                                    ' Calculate and add Goodness-of-Fit ratio for Axial Load Test
                                    Dim measuredPY As New PYresponse

                                    ' Use the existing logic from PlotAxialLoadTest to get the target curve
                                    Dim loadTestIdx As Integer = ds.Stages(s).LoadTestIndex
                                    ' logicType is set to 0 just above the Select, so the envelope
                                    ' branch is the one that runs; the other cases come into play
                                    ' only if this value is changed.
                                    Dim logicType As Integer = 0 ' Default to Envelope with Settlement Cap
                                    Select Case logicType
                                        Case 0 ' Envelope with Settlement Cap
                                            ' The cap value is passed through to
                                            ' ExtractEnvelopeWithMaxSettlement as is. The
                                            ' resulting curve is the measured input handed to
                                            ' ReturnInitialRatio together with the design section
                                            ' and stage.
                                            measuredPY = LoadTestRecords(loadTestIdx).ExtractEnvelopeWithMaxSettlement(5) ' Example cap
                                        Case 1 ' Virgin Curve
                                            measuredPY = LoadTestRecords(loadTestIdx).ExtractVirginCurve()
                                        Case 2 ' All Cycles
                                            measuredPY = LoadTestRecords(loadTestIdx).PY
                                    End Select

                                    ' Get the single ratio value
                                    Dim goodnessOfFitRatio As Double = MOD_FitSettlementAnalysis.LoadTestFittingCalculator.ReturnInitialRatio(ds, measuredPY, s)


                                    ' Add the calculated ratio to the JSON dictionary
                                    If (Not Double.IsInfinity(goodnessOfFitRatio) And Not Double.IsNaN(goodnessOfFitRatio)) Then
                                        ' The ratio is written only when finite, because
                                        ' System.Text.Json by default throws on NaN or infinite
                                        ' Doubles; a non-finite ratio leaves the key out instead
                                        ' of forcing the cleaned retry.
                                        ItemDict.Add("Fittness_Ratio_Measured_To_Predicted_AxialResponse", goodnessOfFitRatio)
                                    End If
                                End If
                            End If


                            ' A negative LateralLoadIndex means no lateral load test for this
                            ' stage; the lateral block is also skipped when LoadTestRecordsLat is
                            ' Nothing.
                            If (ds.Stages(s).LateralLoadIndex >= 0) Then
                                ' Check if there is an associated lateral load test for this stage
                                ' Add Load Test Data
                                If Not LoadTestRecordsLat() Is Nothing Then
                                    ' Errors while reading the lateral record, such as an index
                                    ' past its end, are swallowed, so the stage is exported
                                    ' without lateral_load_test instead of failing the pile.
                                    Try
                                        Dim loadTestLat = LoadTestRecordsLat(ds.Stages(s).LateralLoadIndex)
                                        Dim loadTestDictLat As Dictionary(Of String, Object) = loadTestLat.GenerateLoadTestJSON(loadTestLat)
                                        ItemDict.Add("lateral_load_test", loadTestDictLat)
                                    Catch ex As Exception
                                        ' If the record index is out of range or other error occurs, skip adding the load test data
                                        s = s
                                    End Try
                                End If
                            End If
                        End If

                        ' PERFORM LOAD TEST FITTING ANALYSIS
                        If OptPerformLoadTestFitting Then
                            ' Fitting runs when the caller asks for it and the stage has an axial
                            ' load test; it does not depend on IncludeLoadTests or on the stage
                            ' being calculated.
                            If (ds.Stages(s).LoadTestIndex >= 0) Then
                                ' Any exception raised by the fitting is discarded, leaving this
                                ' stage without fitting keys while the rest of the pile still
                                ' exports.
                                Try

                                    ' !!!! If we have a load test, perform the fitting analysis !!!!
                                    Dim AxialSettlementSettings As New GeneticParametersSettlementAnalysis
                                    ' A new settings object and a new calculator are made for each
                                    ' stage; the settings object is read back after the fit for
                                    ' BestRatioFitted.
                                    Dim LoadTestFittingCalculator As New LoadTestFittingCalculator

                                    ' OPTIMIZED FITTING (adjusts soil parameters to match load test data) if possible -> Using Absolute Fit
                                    Dim FittedSoils As List(Of Soil) = LoadTestFittingCalculator.PerformFitForStageWithInSituTestlogic(ds, s, p3, AxialSettlementSettings)

                                    ' Only change the fitting values if the fit was acceptable and the code produced reasonable values
                                    If (Not FittedSoils Is Nothing) Then

                                        ' A returned soil list marks a fit worth reporting. Its
                                        ' description, revised ratio and fitted profile sit beside
                                        ' the initial ratio key under different names, so both
                                        ' ratios can appear in one stage.
                                        ItemDict.Add("Load_Test_Fitting_Description", "The following fitting parameters are the best adjusted soil properties to match the axial load test")
                                        ItemDict.Add("Fittness_Ratio_Measured_To_Predicted_AxialResponse_WithRevisedParamaters", AxialSettlementSettings.BestRatioFitted)
                                        ItemDict.Add("fitted_soil_profile", GenerateSoilProfileJSON(ds, p3, FittedSoils))
                                        ' Read from the stage's helical settings after the fit has
                                        ' run, not from FittedSoils.
                                        ItemDict.Add("fitted_side_resistance_multiplier", ds.Stages(s).HelicalSettings.PHI_SIDE_LOADTESTFIT)

                                        'Add CPT side resistance muliplier if used
                                        If (ds.Stages(s).HelicalSettings.CPT_fsSideMethod > 0 And ds.CPTindex >= 0) Then
                                            ' Added only when a CPT side method above 0 is
                                            ' selected and the design section links a CPT log;
                                            ' otherwise the key is absent.
                                            ItemDict.Add("fitted_cpt_fs_side_percent", ds.Stages(s).HelicalSettings.CPT_fs_PercentToUpper)
                                        End If
                                    Else
                                        ItemDict.Add("Load_Test_Fitting_Description", "Fitting of parameters was not successful. If CPT or SPT are used the initial ratio needs to be within 0.3 to 3 for fitting to make sense.")
                                    End If


                                Catch ex As Exception
                                    s = s

                                End Try
                            End If
                        End If
                    End If


                    ' Every stage is appended, active or not, so the stages list has one entry per
                    ' index from 0 through GetNumberOfStages, in order.
                    stageList.Add(ItemDict)

                Next
                projObject.Add("stages", stageList)

                ' Analysis Results
                projObject.Add("analysis_results", GenerateAnalysisResultsJSON(ds, pile))

                ' ***!!!! THIS IS WHERE WE GENERATE THE JSON STRING!!!!***
                ' Use JsonSerializer to convert the object model to a JSON string
                Try
                    ' First attempt serializes the tree as built. If it throws, for instance on a
                    ' NaN or infinite Double inside a nested dictionary, the fallback below
                    ' retries once on a cleaned copy.
                    Return System.Text.Json.JsonSerializer.Serialize(projObject, options)
                Catch ex As Exception
                    ' ValidateAndCleanDataForJSON rebuilds the tree, replacing infinities with
                    ' MaxValue or MinValue and NaN with Nothing and logging each to the console.
                    ' If this second attempt also throws, the outer Catch returns the error
                    ' message.
                    Return System.Text.Json.JsonSerializer.Serialize(JSONValidationHelper.ValidateAndCleanDataForJSON(projObject, True), options)
                End Try

            Catch ex As Exception
                ' The message replaces the JSON entirely, so callers that parse or splice the
                ' result receive this text in its place.
                Return $"Error generating JSON: {ex.Message}"
            End Try
        End Function

        ' Helper function to generate PY response data for Settlement
        Private Shared Function GeneratePYResponseJSON(pyResponse As PYresponse, sourceName As String) As Dictionary(Of String, Object)
            ' Always returns a dictionary, never Nothing: the source label, then either the curve
            ' with statistics or an error entry.
            Dim json As New Dictionary(Of String, Object)

            Try
                json.Add("source", sourceName)

                ' The array exported as displacement is indexed with the load array's bounds, so
                ' it must be at least as long. A shorter one throws into the Catch below, which
                ' adds an error entry to whatever was built so far.
                If Not pyResponse.P Is Nothing AndAlso pyResponse.P.Length > 0 Then
                    ' Add load-displacement data points
                    Dim loadDisplacementData As New List(Of Dictionary(Of String, Double))

                    For i = 0 To pyResponse.P.GetUpperBound(0)
                        Dim dataPoint As New Dictionary(Of String, Double)
                        dataPoint.Add("load", pyResponse.P(i))
                        dataPoint.Add("displacement", pyResponse.y(i))
                        loadDisplacementData.Add(dataPoint)
                    Next

                    json.Add("load_displacement_data", loadDisplacementData)

                    ' Add key statistics
                    Dim stats As New Dictionary(Of String, Double)
                    ' Both maxima are taken independently, so max_load and max_displacement can
                    ' come from different points of the curve.
                    Dim maxLoad As Double = pyResponse.P.Max()
                    Dim maxDisp As Double = pyResponse.y.Max()

                    stats.Add("max_load", maxLoad)
                    stats.Add("max_displacement", maxDisp)
                    ' IndexOf returns the first point reaching the peak load: for loads {10, 20,
                    ' 20, 15} and displacements {0.1, 0.3, 0.6, 1.0} it returns 1, so
                    ' displacement_at_max_load is 0.3 while max_displacement is 1.0.
                    Dim maxLoadIndex As Integer = Array.IndexOf(pyResponse.P, maxLoad)
                    stats.Add("displacement_at_max_load", pyResponse.y(maxLoadIndex))

                    ' Calculate load at key displacements
                    Dim stepLoads As Double() = {0.25, 0.5, 1.0} ' Standard displacement checkpoints in inches
                    ' Holds only the checkpoints the curve reaches. GetLoadAtDisplacement returns
                    ' -1 for a miss, which the test below filters out, so an interpolated load
                    ' below zero is dropped too.
                    Dim foundStepLoads As New Dictionary(Of String, Double)

                    For Each stepDisp As Double In stepLoads
                        Dim loadAtDisp As Double = GetLoadAtDisplacement(pyResponse, stepDisp)
                        If loadAtDisp >= 0 Then
                            ' The key embeds the Double's default text in the current culture:
                            ' 0.25 gives load_at_0.25_inch and 1.0 gives load_at_1_inch, while a
                            ' culture using a decimal comma writes load_at_0,25_inch.
                            Dim Key = $"load_at_{stepDisp}_inch"
                            foundStepLoads.Add(Key, loadAtDisp)
                        End If
                    Next

                    If foundStepLoads.Count > 0 Then
                        For Each item As KeyValuePair(Of String, Double) In foundStepLoads
                            stats.Add(item.Key, item.Value)
                        Next
                    End If

                    ' Collect the initial portion of the curve (up to 3 points)
                    If pyResponse.P.Length >= 3 Then
                        Dim initialPoints As Integer = Math.Min(3, pyResponse.P.Length)
                        Dim loads As New List(Of Double)
                        Dim displacements As New List(Of Double)

                        For i = 0 To initialPoints - 1
                            loads.Add(pyResponse.P(i))
                            displacements.Add(pyResponse.y(i))
                        Next

                    End If

                    json.Add("statistics", stats)

                Else
                    json.Add("error", "No valid PY response data available")
                End If
            Catch ex As Exception
                json.Add("error", "Error generating PY response JSON: " & ex.Message)
            End Try

            Return json
        End Function

        ' Helper function to generate PY response data for Lateral Analysis
        Private Shared Function GenerateLateralPYResponseJSON(pyResponse As LateralPileStagePYresults, sourceName As String) As Dictionary(Of String, Object)
            ' Same pattern as the settlement helper, without statistics: one entry per element of
            ' PY, or an error entry when PY is Nothing or empty; exceptions are caught and
            ' recorded the same way.
            Dim json As New Dictionary(Of String, Object)

            Try
                json.Add("source", sourceName)

                If Not pyResponse.PY Is Nothing AndAlso pyResponse.PY.Length > 0 Then
                    ' Add load-displacement data points for lateral analysis
                    Dim loadDisplacementData As New List(Of Dictionary(Of String, Double))

                    For i = 0 To pyResponse.PY.GetUpperBound(0)
                        Dim dataPoint As New Dictionary(Of String, Double)
                        dataPoint.Add("lateral_load", pyResponse.PY(i).Fx) ' Lateral force (Fx)
                        dataPoint.Add("lateral_displacement", pyResponse.PY(i).DX) ' Lateral displacement (DX)
                        dataPoint.Add("max pile moment", pyResponse.PY(i).DX) ' Lateral displacement (DX)

                        loadDisplacementData.Add(dataPoint)
                    Next

                    json.Add("load_displacement_data", loadDisplacementData)


                Else
                    json.Add("error", "No valid PY response data available")
                End If
            Catch ex As Exception
                json.Add("error", "Error generating PY response JSON: " & ex.Message)
            End Try

            Return json
        End Function

        ' Helper function to find load at a specific displacement using linear interpolation
        Private Shared Function GetLoadAtDisplacement(pyResponse As PYresponse, targetDisplacement As Double) As Double
            ' Returns -1 as the not-found value on every failure path: no curve data, target
            ' beyond the largest displacement, no bounding pair, or an exception.
            Try
                If pyResponse.P Is Nothing OrElse pyResponse.P.Length = 0 Then
                    Return -1 ' Invalid result
                End If

                ' Handle edge cases
                If targetDisplacement > pyResponse.y.Max() Then
                    ' A target above the largest displacement cannot be interpolated, so that
                    ' checkpoint is reported as not reached and left out of the statistics.
                    Return -1 ' Beyond max displacement in the curve
                End If

                ' Find bounding points for interpolation
                Dim i1 As Integer = -1
                Dim i2 As Integer = -1

                ' Find the two points that bound the target displacement
                For i = 0 To pyResponse.y.GetUpperBound(0)
                    ' Scans in array order for the first point at or below the target whose
                    ' successor lies above it, which relies on displacements rising along the
                    ' curve. For displacements {0, 0.2, 0.4, 0.7} and target 0.5 the scan stops at
                    ' index 2, pairing 0.4 with 0.7.
                    If pyResponse.y(i) <= targetDisplacement Then
                        ' This point's displacement is <= our target
                        If i = pyResponse.y.GetUpperBound(0) OrElse pyResponse.y(i + 1) > targetDisplacement Then
                            ' Next point is > target or this is the last point
                            i1 = i
                            ' On the last point Math.Min keeps i2 equal to i1, and the
                            ' equal-displacement test below then returns that point's load
                            ' directly.
                            i2 = Math.Min(i + 1, pyResponse.y.GetUpperBound(0))
                            Exit For
                        End If
                    End If
                Next

                ' If we couldn't bound the point, return error
                If i1 = -1 OrElse i2 = -1 Then
                    ' Reached when even the first displacement exceeds the target: a curve
                    ' starting at 0.3 asked for 0.25 has no point at or below it.
                    Return -1
                End If

                ' If exact match or same point, return immediately
                If pyResponse.y(i1) = pyResponse.y(i2) Then
                    ' Covers an exact hit on the last point and repeated displacements, and keeps
                    ' the interpolation below from dividing by zero.
                    Return pyResponse.P(i1)
                End If

                ' Linear interpolation: y = y1 + (x - x1) * (y2 - y1) / (x2 - x1)
                Dim x1 As Double = pyResponse.y(i1)
                Dim y1 As Double = pyResponse.P(i1)
                Dim x2 As Double = pyResponse.y(i2)
                Dim y2 As Double = pyResponse.P(i2)

                ' Continuing the example with loads {0, 40, 70, 90}: 70 + (0.5 - 0.4) * (90 - 70)
                ' / (0.7 - 0.4) gives about 76.67.
                Return y1 + (targetDisplacement - x1) * (y2 - y1) / (x2 - x1)
            Catch
                Return -1
            End Try
        End Function

        ' Helper function to generate pile analysis assumptions data grouped by category
        Private Shared Function GeneratePileAnalysisAssumptionsJSON(assumptionsArray As String(,)) As Dictionary(Of String, Object)
            ' Each label is placed in one of ten groups, and only groups with entries become keys,
            ' so consumers must treat every category as optional.
            Dim json As New Dictionary(Of String, Object)

            Try
                ' Group rows into categories for better organization
                Dim generalAssumptions As New Dictionary(Of String, String)
                Dim soilConditionsAssumptions As New Dictionary(Of String, String)
                Dim pileConfigAssumptions As New Dictionary(Of String, String)
                Dim analysisMethodsAssumptions As New Dictionary(Of String, String)
                Dim loadingConditionsAssumptions As New Dictionary(Of String, String)
                Dim bearingCapacityAssumptions As New Dictionary(Of String, String)
                Dim shaftResistanceAssumptions As New Dictionary(Of String, String)
                Dim lateralAnalysisAssumptions As New Dictionary(Of String, String)
                Dim codeAndStandardsAssumptions As New Dictionary(Of String, String)
                Dim safetyFactorAssumptions As New Dictionary(Of String, String)

                ' Categorize each assumption into a logical category
                For i = 0 To assumptionsArray.GetUpperBound(1)
                    ' Columns of the two-row table run along the second dimension. A column with
                    ' an empty label is skipped, while a Nothing value beside a non-empty label
                    ' throws on Trim and ends in the Catch.
                    If Not String.IsNullOrEmpty(assumptionsArray(0, i)) Then
                        Dim Param = assumptionsArray(0, i).Trim()
                        Dim Value = assumptionsArray(1, i).Trim()

                        ' Categorize based on key terms
                        If Param.Contains("Pile type") OrElse Param.Contains("Helical pile") OrElse
                           Param.Contains("Pile diameter") OrElse Param.Contains("Ubraced length") OrElse
                           Param.Contains("Design life") OrElse Param.Contains("Exposure class") Then
                            ' The tests run top to bottom and the first match wins. Contains is a
                            ' case-sensitive substring test, so the phrases, spellings included,
                            ' must occur exactly in the labels built by
                            ' Generate_AssumptionsQuickTable; a label holding both "Pile diameter"
                            ' and "Shaft friction" lands here, not under shaft resistance.
                            pileConfigAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Drain State") OrElse Param.Contains("Water pressures") OrElse
                           Param.Contains("Soil friction") OrElse Param.Contains("Clays Su") OrElse
                           Param.Contains("Soil elasticity") OrElse Param.Contains("CPT side") Then
                            soilConditionsAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Steel Code") OrElse Param.Contains("Concrete Code") OrElse
                           Param.Contains("Timber Code") OrElse Param.Contains("Pile STR code") Then
                            codeAndStandardsAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Depth investigation") OrElse Param.Contains("Pile settlements") OrElse
                           Param.Contains("Lateral analysis") OrElse Param.Contains("Torque method") OrElse
                           Param.Contains("Downdrag") OrElse Param.Contains("Base resist") OrElse
                           Param.Contains("Base stiffness") Then
                            analysisMethodsAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Pile tip resistance") OrElse Param.Contains("Bearing factors") OrElse
                           Param.Contains("Bearing equation") OrElse Param.Contains("Texas Cone") OrElse
                           Param.Contains("DCP") Then
                            bearingCapacityAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Shaft friction") OrElse Param.Contains("Shaft method") OrElse
                           Param.Contains("delta on steel") OrElse Param.Contains("delta on grout") OrElse
                           Param.Contains("Shaft/Cyl.") OrElse Param.Contains("Shaft resist") OrElse
                           Param.Contains("Cylinder method") OrElse Param.Contains("Limit vert. stress") Then
                            shaftResistanceAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("Pile head") OrElse Param.Contains("Cyclic loading") OrElse
                           Param.Contains("Lateral PY") OrElse Param.Contains("Lateral load") Then
                            lateralAnalysisAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("FS ") OrElse Param.Contains("Risk method") OrElse
                           Param.Contains("Risk Rating") OrElse Param.Contains("Geotech") Then
                            ' The "FS " phrase includes its trailing space, so it matches a label
                            ' where FS is followed by a space and not one where FS runs straight
                            ' into other letters.
                            safetyFactorAssumptions.Add(Param, Value)

                        ElseIf Param.Contains("EQ. A") Then
                            loadingConditionsAssumptions.Add(Param, Value)

                        Else
                            ' Labels matching no phrase above land in general, so new assumption
                            ' rows still export without a keyword being added.
                            generalAssumptions.Add(Param, Value)
                        End If
                    End If
                Next

                ' Add categories to the JSON object if they contain items
                If pileConfigAssumptions.Count > 0 Then json.Add("pile_configuration", pileConfigAssumptions)
                If soilConditionsAssumptions.Count > 0 Then json.Add("soil_conditions", soilConditionsAssumptions)
                If codeAndStandardsAssumptions.Count > 0 Then json.Add("design_codes", codeAndStandardsAssumptions)
                If analysisMethodsAssumptions.Count > 0 Then json.Add("analysis_methods", analysisMethodsAssumptions)
                If bearingCapacityAssumptions.Count > 0 Then json.Add("bearing_capacity", bearingCapacityAssumptions)
                If shaftResistanceAssumptions.Count > 0 Then json.Add("shaft_resistance", shaftResistanceAssumptions)
                If lateralAnalysisAssumptions.Count > 0 Then json.Add("lateral_analysis", lateralAnalysisAssumptions)
                If safetyFactorAssumptions.Count > 0 Then json.Add("safety_factors", safetyFactorAssumptions)
                If loadingConditionsAssumptions.Count > 0 Then json.Add("loading_conditions", loadingConditionsAssumptions)
                If generalAssumptions.Count > 0 Then json.Add("general", generalAssumptions)

            Catch ex As Exception
                ' Groups are attached only after the loop, so a failure inside it, such as a
                ' repeated label within one group making Add throw, leaves json holding just this
                ' error entry.
                json.Add("error", "Error generating assumptions JSON: " & ex.Message)
            End Try

            Return json
        End Function

        ' Helper function to generate the pile configuration data
        Private Shared Function GeneratePileConfigJSON(pile As Helical_Pile, designSection As DesignSection, ByRef P3 As Project3D_Deep) As Dictionary(Of String, Object)
            ' Builds the pile's geometry, install details, code values, sections and fins. Only
            ' the structural-properties lookup has its own Try here; any other failure propagates
            ' to GenerateDeepFoundationJSON and replaces the whole pile's output with an error
            ' message.
            Dim PileConfiguration As New Dictionary(Of String, Object)

            ' General Pile
            PileConfiguration.Add("name", If(pile.Name, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " "))
            PileConfiguration.Add("general_type", pile.GeneralType)
            ' general_type keeps the raw code, and this key adds its text from GetGeneralTypeName:
            ' 0 standard, 1 helical, 2 stone column, anything else Unknown.
            PileConfiguration.Add("general_type_name", GetGeneralTypeName(pile.GeneralType))
            PileConfiguration.Add("installation_method", GetPileTypeDescription(pile.PileInstallMethod))
            PileConfiguration.Add("length_free", pile.Lfree)
            PileConfiguration.Add("length_fixed", pile.Lfix)

            ' Coordinates
            Dim coords As New Dictionary(Of String, Double)
            coords.Add("x", pile.X)
            coords.Add("y", pile.Y)
            coords.Add("z", pile.Z)
            PileConfiguration.Add("coordinates", coords)

            ' Orientation
            Dim orientation As New Dictionary(Of String, Double)
            orientation.Add("angle", pile.Angle)
            orientation.Add("angle_plan", pile.AnglePlan)
            PileConfiguration.Add("orientation", orientation)

            ' Shaft properties
            Dim shaftProps As New Dictionary(Of String, Object)
            shaftProps.Add("include_shaft_friction", pile.IncludeShaftFriction)
            shaftProps.Add("is_grouted", pile.ShaftIsGrouted)
            ' Grout diameter, limit and offset appear only for grouted shafts; an ungrouted shaft
            ' exports just the two flags.
            If pile.ShaftIsGrouted Then
                shaftProps.Add("grout_diameter", pile.ShaftGroutDiameter)
                shaftProps.Add("grout_limit_length", pile.ShaftGroutLimitLength)
                shaftProps.Add("grout_offset", pile.ShaftGrout_Offset)
            End If
            PileConfiguration.Add("shaft_properties", shaftProps)
            ' Protection is written here only for install method -1 with UseProtection set; the
            ' helical anchor block writes its own protection entry for any pile with
            ' UseProtection.
            If pile.PileInstallMethod = -1 AndAlso pile.UseProtection Then
                Dim protectProps As New Dictionary(Of String, Object)
                protectProps.Add("protection_type", pile.ProtectionType)
                protectProps.Add("galvanize_thickness", pile.Tgalvanize)
                PileConfiguration.Add("protection", protectProps)
            End If

            ' Code parameters
            Dim codeParams As New Dictionary(Of String, Integer)
            ' Installation specific details
            Dim installDetails As New Dictionary(Of String, Object)
            ' The raw install method is stored first, so installDetails holds at least this key
            ' even for methods with no extra details.
            installDetails.Add("pile_install_method", pile.PileInstallMethod)


            ' Each install method adds its own keys: 2 adds driving details, 1 adds drilling-fluid
            ' details, 3 adds code values and an optional bell, and -1, 0, 4, 5 or any unlisted
            ' value add nothing beyond the raw method.
            Select Case pile.PileInstallMethod
                Case 2 'precast pile
                    installDetails.Add("precast_type_driven", pile.PrecastTypeDriven)
                    installDetails.Add("pile_drive_conditions", pile.PileDriveConditions)
                    installDetails.Add("pile_tip_is_plugged", pile.PileTipIsPlugged)
                    codeParams.Add("drive_sequence_code", pile.DriveSequenceCode)
                    codeParams.Add("drive_sequence2_code", pile.DriveSequence2Code)
                    codeParams.Add("pile_tip_treatment", pile.PileTipTreatment)

                Case 1  ' CIP
                    installDetails.Add("drilling_fluid", pile.DrillingFluid)
                    installDetails.Add("drilling_fluid_name", GetDrillingFluidName(pile.DrillingFluid))
                    codeParams.Add("bottom_clean_out_method", pile.BottomCleanOutMethod)
                    codeParams.Add("concrete_placement_method", pile.ConcretePlacementMethod)

                Case 3 ' Bored  (This is the only one with a Bell Section)
                    codeParams.Add("bottom_clean_out_method", pile.BottomCleanOutMethod)
                    codeParams.Add("concrete_placement_method", pile.ConcretePlacementMethod)
                    ' The bell block is attached to PileConfiguration itself rather than to
                    ' installDetails, and only when UseBelledCaisson is set.
                    If pile.UseBelledCaisson Then
                        Dim BelledSection As New Dictionary(Of String, Double)
                        BelledSection.Add("diameter", pile.BelledDiam)
                        BelledSection.Add("base_height", pile.BelledTbase)
                        BelledSection.Add("height", pile.BelledHeight)
                        PileConfiguration.Add("belled_section", BelledSection)
                    End If
                Case -1 'Helical Driven

                Case 0 ' Non Displacement

                Case 4 ' SCREWED/SCREWCRETE

                Case 5 'GROUT INJECTION

            End Select
            PileConfiguration.Add("installation_details", installDetails)

            ' These codes are appended for every install method, after any method-specific entries
            ' in the same dictionary.
            codeParams.Add("construction_code_method", pile.ConstructionCodeMethod)
            codeParams.Add("deep_foundation_type_code", pile.DeepFoundationTypeCode)
            codeParams.Add("displacement_location", pile.DisplacementLocation)
            PileConfiguration.Add("code_parameters", codeParams)


            ' section information
            Dim sections As New List(Of Dictionary(Of String, Object))

            ' Get information from each section
            Select Case pile.GeneralType

                ' Type 0 writes one segment per element of Li, and type 1 writes one anchor-based
                ' section; any other type leaves the sections list empty.
                Case 0 ' normal linear pile
                    For si = 0 To pile.Li.Count - 1
                        Dim sect = pile.Li(si)
                        Dim sec As New Dictionary(Of String, Object)
                        ' segment_id is 1-based, while previous_section below is exported as
                        ' stored.
                        sec.Add("segment_id", si + 1)
                        sec.Add("depth_from", sect.Li)
                        sec.Add("depth_to", sect.Lf)
                        sec.Add("length", sect.dL)
                        sec.Add("non_helical_index", sect.NonHelicalIndex)
                        sec.Add("is_tapered", sect.IsTampered)
                        ' previous_section is written only when it is 0 or more, so a negative
                        ' value means the key is omitted.
                        If sect.PreviousSection >= 0 Then
                            sec.Add("previous_section", sect.PreviousSection)
                        End If

                        ' section structural properties
                        Dim structProps As New Dictionary(Of String, Object)

                        'add concrete section name
                        Try
                            ' Everything up to the Add of structural_properties sits in this Try,
                            ' so a bad NonHelicalIndex or a failing lookup drops just that key
                            ' while the segment itself is still listed.
                            Dim thisSecNonHelical = P3.NonHelicalSections(pile.Li(si).NonHelicalIndex)

                            ' ct starts empty and is handed to Get_EA with the non-helical
                            ' section; its name, shape description and casing flags are read only
                            ' after that call.
                            Dim ct As New ConcreteSection(0)
                            Dim ea = PileAnalysisCalculator.Get_EA(thisSecNonHelical, P3, P3.GeneralInfo, 1, False, 1.0F, ct)
                            structProps.Add("pile_section_name", ct.Name)
                            structProps.Add("Shape_description", ct.ReturnDescribeShape)
                            structProps.Add("EA", ea)

                            If ct.HasExternalCasing Then
                                Dim ExtSteelStrList As List(Of String) = ct.ReturnExtShapeDescribe()
                                ' Only the first entry of each returned description list is
                                ' exported; a Nothing or empty list adds no key.
                                If (Not ExtSteelStrList Is Nothing AndAlso ExtSteelStrList.Count > 0) Then
                                    structProps.Add("External_Steel_Section", ExtSteelStrList(0))
                                End If
                            End If
                            If ct.HasSteelBeams Then
                                Dim IntSteelStrList As List(Of String) = ct.ReturnIntShapeDescribe()
                                If (Not IntSteelStrList Is Nothing AndAlso IntSteelStrList.Count > 0) Then
                                    structProps.Add("Internal_Steel_Section", IntSteelStrList(0))
                                End If
                            End If
                            sec.Add("structural_properties", structProps)
                        Catch ex As Exception
                        End Try

                        sections.Add(sec)
                    Next
                ' A helical pile is exported as a single section built from its anchor record and
                ' the project's anchor array.
                Case 1 ' helical pile
                    Dim HelicalSection As New Dictionary(Of String, Object)
                    HelicalSection = GenerateHelicalAnchorJSON(pile, P3.HelicalAnchors) 'add this as one section
                    sections.Add(HelicalSection)
            End Select

            ' Add sections to the main object
            PileConfiguration.Add("sections", sections)

            ' fins configuration
            If pile.MyFins.Count > 0 Then
                ' Each fin refers to a shared configuration by CONFIG_TAG. When no configuration
                ' matches, ReturnIndexFromTag gives a negative index and that fin is skipped, so
                ' the fins list can be shorter than MyFins.
                Dim fins As New List(Of Dictionary(Of String, Object))

                For Each item In pile.MyFins
                    Dim II = PileFinConfiguration.ReturnIndexFromTag(P3.PileFinConfigs, item.CONFIG_TAG)
                    If II >= 0 Then
                        Dim fn = P3.PileFinConfigs(II)
                        Dim fin As New Dictionary(Of String, Object)
                        fin.Add("start_position", item.LSTART)
                        fin.Add("from_pile_bottom", item.FromBottom)
                        fin.Add("size", fn.D)
                        fin.Add("length", fn.L)
                        fin.Add("thickness", fn.t)
                        fin.Add("number_of_plates", fn.NPLATES)
                        fins.Add(fin)
                    End If
                Next

                PileConfiguration.Add("fins", fins)
            End If

            Return PileConfiguration
        End Function

        ' Unified helper function to generate detailed helical anchor data
        Private Shared Function GenerateHelicalAnchorJSON(pile As Helical_Pile, helicalAnchors() As Helical_Anchor) As Dictionary(Of String, Object)
            ' The anchor comes from helicalAnchors at pile.Index; an out-of-range index or a
            ' Nothing array throws into the Catch, which returns a dictionary holding just the
            ' error key.
            Dim HelicalAnchor As New Dictionary(Of String, Object)

            Try
                ' Get the helical anchor reference using the pile's index
                Dim anchor As Helical_Anchor = helicalAnchors(pile.Index)

                ' Create a general description that works for all shaft types
                HelicalAnchor.Add("section_name", anchor.Name)
                HelicalAnchor.Add("manufacturer", anchor.MAN)
                ' Contact phone and web address are added only when present, so both keys are
                ' optional.
                If Not String.IsNullOrEmpty(anchor.TEL) Then
                    HelicalAnchor.Add("contact_tel", anchor.TEL)
                End If
                If Not String.IsNullOrEmpty(anchor.WEB) Then
                    HelicalAnchor.Add("website", anchor.WEB)
                End If

                ' Add shaft type information
                ' SCT_PIPE=0 , SCT_SOLID=1  : 'SCT_HOLLOW=2

                HelicalAnchor.Add("section_type", anchor.SectionType)

                ' The value exported as outside_diameter for a pipe is exported as square_size for
                ' the solid and hollow square sections, and wall thickness appears only where the
                ' section has a wall. Any other section type adds neither a name nor a size.
                Select Case anchor.SectionType

                    Case 0 ' SCT_PIPE=0
                        HelicalAnchor.Add("section_type_name", "Pipe Section")
                        HelicalAnchor.Add("outside_diameter", anchor.Dp)
                        HelicalAnchor.Add("wall_thickness", anchor.Tp)
                    Case 1 'SCT_SOLID =1
                        HelicalAnchor.Add("section_type_name", "Solid Square Section")
                        HelicalAnchor.Add("square_size", anchor.Dp)
                    Case 2 'SCT_HOLLOW = 2 ' (square tube)
                        HelicalAnchor.Add("section_type_name", "Hollow Square Section")
                        HelicalAnchor.Add("square_size", anchor.Dp)
                        HelicalAnchor.Add("wall_thickness", anchor.Tp)
                End Select

                ' Add common section properties (relevant for all types)
                Dim sectionProps As New Dictionary(Of String, Double)
                ' The seven section properties are written for every section type, including types
                ' the Select above does not name.
                sectionProps.Add("area", anchor.A) ' Cross-sectional area
                sectionProps.Add("moment_of_inertia", anchor.I) ' Moment of inertia
                sectionProps.Add("section_modulus", anchor.Sxx) ' Section modulus
                sectionProps.Add("plastic_section_modulus", anchor.Zxx) ' Plastic section modulus
                sectionProps.Add("torsional_section_modulus", anchor.Sxy) ' Torsional section modulus
                sectionProps.Add("radius_of_gyration", anchor.r) ' Radius of gyration
                sectionProps.Add("torsional_constant", anchor.J) ' Torsional constant
                HelicalAnchor.Add("section_properties", sectionProps)

                ' Material properties
                Dim materialProps As New Dictionary(Of String, Double)
                materialProps.Add("yield_strength", anchor.Fy) ' Yield strength
                materialProps.Add("ultimate_strength", anchor.Fu) ' Ultimate strength
                materialProps.Add("elastic_modulus", anchor.E) ' Elastic modulus
                ' Concrete values are added only for a pipe section that also has external
                ' reinforced concrete.
                If anchor.SectionType = 0 AndAlso anchor.HasExternalRC Then 'SCT_PIPE
                    materialProps.Add("concrete_strength", anchor.Fc) ' Concrete strength (for pipe type)
                    materialProps.Add("concrete_modulus", anchor.Ec) ' Concrete modulus
                End If
                HelicalAnchor.Add("material_properties", materialProps)

                ' Strength parameters
                Dim strengthParams As New Dictionary(Of String, Double)
                strengthParams.Add("shaft_yield_strength", anchor.Qshaft) ' Yield strength for shaft
                strengthParams.Add("ultimate_tensile_capacity", anchor.QuT) ' Ultimate tensile capacity
                strengthParams.Add("torsional_yield_moment", anchor.Ty) ' Torsional yield moment
                strengthParams.Add("torsional_plastic_moment", anchor.Tplastic) ' Torsional plastic moment
                ' The mechanical connection value is written only when the anchor has such a
                ' connection.
                If (anchor.HasMechanicalConnection) Then
                    strengthParams.Add("mechanical_connection_strength", anchor.QyMechanical) ' Mechanical connection capacity
                End If
                strengthParams.Add("torque_factor", anchor.kT) ' Torque factor for estimating installation loads
                strengthParams.Add("torque_rating", anchor.TorqueRating) ' Torque rating
                HelicalAnchor.Add("strength_parameters", strengthParams)

                ' Add helical plate information if applicable
                If anchor.UseDifferentPlates Then
                    ' Per-plate details are listed only when UseDifferentPlates is set; the
                    ' summary string and helix count further down are written in every case.
                    Dim plates As New List(Of Dictionary(Of String, Object))

                    ' Loop through all plates (check if array is allocated first)
                    If anchor.MyPlates IsNot Nothing Then
                        ' When MyPlates is Nothing the helical_plates key still appears, holding
                        ' an empty list.
                        For i As Integer = 0 To anchor.MyPlates.Length - 1
                            Dim plate As Helical_Plate = anchor.MyPlates(i)
                            Dim plateInfo As New Dictionary(Of String, Object)
                            plateInfo.Add("plate_id", i + 1) ' 1-based index for readability
                            plateInfo.Add("diameter", plate.Dh)
                            plateInfo.Add("thickness", plate.Th)
                            plateInfo.Add("spacing", plate.S)
                            plateInfo.Add("pitch", plate.Pitch)
                            plateInfo.Add("shape", plate.Shape)

                            ' Shape 1 is written as Square, 2 as Rectangle, 3 as Rectangle
                            ' Two-Blade with an extended width, and every other value, including
                            ' 0, as Circular with no extra dimensions.
                            If plate.Shape = 1 Then
                                plateInfo.Add("shape_name", "Square")
                                plateInfo.Add("size", plate.H)
                            ElseIf plate.Shape = 2 Then
                                plateInfo.Add("shape_name", "Rectangle")
                                plateInfo.Add("width", plate.B)
                                plateInfo.Add("height", plate.H)
                            ElseIf plate.Shape = 3 Then
                                plateInfo.Add("shape_name", "Rectangle Two-Blade")
                                plateInfo.Add("width", plate.B)
                                plateInfo.Add("height", plate.H)
                                plateInfo.Add("extended_width", plate.Bext)
                            Else
                                plateInfo.Add("shape_name", "Circular")
                            End If

                            plateInfo.Add("is_concrete", plate.IsConcrete)
                            plateInfo.Add("ultimate_capacity", plate.Qs)
                            plateInfo.Add("allowable_capacity", plate.QsAll)
                            plateInfo.Add("effective_area", plate.AhelixEffective)

                            plates.Add(plateInfo)
                        Next
                    End If
                    HelicalAnchor.Add("helical_plates", plates)
                End If

                HelicalAnchor.Add("helical_plate_description", anchor.Return_HelixStringSummary)
                HelicalAnchor.Add("number_of_helices", anchor.Nhelix)
                HelicalAnchor.Add("initial_helix_offset", anchor.InitialOffset)

                ' Add external casing information if present
                If anchor.HasExternalPipe Then
                    ' Casing geometry comes from the anchor's ExternalPipe, while its length comes
                    ' from the pile's Lexternal.
                    Dim casing As New Dictionary(Of String, Object)
                    casing.Add("diameter", anchor.ExternalPipe.Dp)
                    casing.Add("thickness", anchor.ExternalPipe.Tp)
                    casing.Add("area", anchor.ExternalPipe.A)
                    casing.Add("moment_of_inertia", anchor.ExternalPipe.I)
                    casing.Add("section_modulus", anchor.ExternalPipe.Sxx)
                    casing.Add("length", pile.Lexternal)
                    HelicalAnchor.Add("external_casing", casing)
                End If

                ' Add external reinforced concrete casing information if present
                If anchor.HasExternalRC Then
                    ' Reinforced concrete also takes the pile's Lexternal as its length;
                    ' offset_length is added only for a positive LrcONLY.
                    Dim reinforcedConcrete As New Dictionary(Of String, Object)
                    reinforcedConcrete.Add("shape_description", anchor.RC.ReturnQuickDescribeShape)
                    reinforcedConcrete.Add("length", pile.Lexternal)
                    If pile.LrcONLY > 0 Then
                        reinforcedConcrete.Add("offset_length", pile.LrcONLY)
                    End If
                    HelicalAnchor.Add("external_rc", reinforcedConcrete)
                End If

                ' Add grout information if applicable
                If pile.ShaftIsGrouted Then
                    Dim groutInfo As New Dictionary(Of String, Object)
                    groutInfo.Add("diameter", pile.ShaftGroutDiameter)
                    If Not anchor.SectionType = 1 Then 'because SCT_SOLID steel shafts we do not have an additional concrete shaft.
                        groutInfo.Add("elastic_modulus", anchor.Ec)
                    End If
                    ' ShaftGroutLimitLength is tested as a condition here, while
                    ' GeneratePileConfigJSON exports the same property's value under
                    ' grout_limit_length.
                    If pile.ShaftGroutLimitLength Then
                        groutInfo.Add("limited_length", True)
                        groutInfo.Add("grout_offset", pile.ShaftGrout_Offset)
                    End If
                    HelicalAnchor.Add("grout", groutInfo)
                End If

                ' Add protection information if applicable
                If pile.UseProtection Then
                    Dim protectionInfo As New Dictionary(Of String, Object)
                    protectionInfo.Add("protection_type", pile.ProtectionType)

                    ' Types 0, 1 and 2 receive names, and only type 0 carries a galvanize
                    ' thickness; any other value keeps just the numeric protection_type.
                    Select Case pile.ProtectionType
                        Case 0
                            protectionInfo.Add("protection_name", "Zinc Coated")
                            protectionInfo.Add("galvanize_thickness", pile.Tgalvanize)
                        Case 2
                            protectionInfo.Add("protection_name", "Powder Coated")
                        Case 1
                            protectionInfo.Add("protection_name", "Bare Steel")
                    End Select
                    HelicalAnchor.Add("protection", protectionInfo)
                End If

                ' Add fins information if applicable
                If anchor.HasFins Then
                    Dim finsInfo As New Dictionary(Of String, Object)

                    HelicalAnchor.Add("fins", finsInfo)
                End If

                ' Add helical plate configuration details
                If anchor.HelicalPlateConfigs.Count > 0 Then
                    Dim plateConfigs As New List(Of Object)

                    ' For each entry in the plate configurations
                    For Each config In anchor.HelicalPlateConfigs
                        Dim configInfo As New Dictionary(Of String, Object)

                        plateConfigs.Add(configInfo)
                    Next

                    HelicalAnchor.Add("plate_configurations", plateConfigs)
                End If
            Catch ex As Exception
                HelicalAnchor.Add("error", "Error generating helical anchor JSON: " & ex.Message)
            End Try

            Return HelicalAnchor
        End Function

        ' Helper function to generate soil profile data
        Private Shared Function GenerateSoilProfileJSON(ds As DesignSection, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil)) As List(Of Dictionary(Of String, Object))
            ' Do only layers 1 and higher (skipping zero to preserve centerline pile )
            Dim soilLayers As New List(Of Dictionary(Of String, Object))
            ' BoringIndex is used without a range check and this helper has no Try, so a bad index
            ' fails the whole pile through GenerateDeepFoundationJSON's outer Catch.
            Dim myBoring = P3.Borings(ds.BoringIndex)
            ' For a boring with four layers, entries 1, 2 and 3 are exported, and layer_id keeps
            ' the boring's own index, so ids start at 1.
            For layerIndex = 1 To myBoring.MyLayers.Count - 1


                Dim layerInfo As New Dictionary(Of String, Object)
                layerInfo.Add("layer_id", layerIndex)
                layerInfo.Add("top_elevation", myBoring.MyLayers(layerIndex).EL)
                layerInfo.Add("OCR", myBoring.MyLayers(layerIndex).OCR)
                layerInfo.Add("Ko", myBoring.MyLayers(layerIndex).Ko)
                ' Soil properties specific to this layer
                Dim soilProps As New Dictionary(Of String, Object)
                layerInfo.Add("soil_parameters", soilProps)

                ' LayerIndx maps the boring layer to an entry of MySoils, so passing FittedSoils
                ' swaps the soil properties while elevations, OCR and Ko still come from the
                ' boring.
                Dim sl = MySoils(myBoring.MyLayers(layerIndex).LayerIndx)
                ' The drained or undrained state comes from stage 0's UndrainedAnalysis for every
                ' layer, whichever stage the pile is in; GenerateSoilJSON then receives that
                ' state.
                Dim isUndrainedState = sl.IsUndrainedState(ds.Stages(0).UndrainedAnalysis)

                layerInfo.Add("soil", MySoils(myBoring.MyLayers(layerIndex).LayerIndx).GenerateSoilJSON(isUndrainedState))

                soilLayers.Add(layerInfo)
            Next


            Return soilLayers
        End Function

        ' Helper function to generate analysis results
        Private Shared Function GenerateAnalysisResultsJSON(designSection As DesignSection, pile As Helical_Pile) As Dictionary(Of String, Object)
            ' All values are read from the design section: capacities and utilizations, P-Y
            ' capacities for ModelType 0, and the critical stage indices.
            Dim analysisResults As New Dictionary(Of String, Object)

            ' Computed capacities
            Dim capacities As New Dictionary(Of String, Double)
            capacities.Add("design_compression_capacity", designSection.RmaxComp)
            capacities.Add("design_tension_capacity", designSection.RmaxTension)
            capacities.Add("utilization_compression", designSection.RATmaxCompression)
            capacities.Add("utilization_tension", designSection.RATmaxTension)

            ' Add PY analysis results if available
            If designSection.ModelType = 0 Then
                ' The P-Y figures appear only for ModelType 0 with a positive RmaxComp_PY, so a
                ' zero value is taken as no P-Y result.
                If (designSection.RmaxComp_PY > 0) Then
                    capacities.Add("py_ultimate_compression", designSection.RmaxComp_PY)
                    capacities.Add("py_settlement_at_ultimate", designSection.YmaxComp_PY)
                    capacities.Add("py_allowable_compression", designSection.RallComp_PY)
                    capacities.Add("py_settlement_at_allowable", designSection.YallComp_PY)
                End If
            End If

            analysisResults.Add("computed_capacities", capacities)

            ' Critical stages
            Dim criticalStages As New Dictionary(Of String, Integer)
            ' Critical stage indices are exported as stored, without the 1-based shift used by
            ' GenerateLoadingConditionsJSON.
            criticalStages.Add("critical_compression_stage", designSection.iCritComp)
            criticalStages.Add("critical_tension_stage", designSection.iCritTen)
            analysisResults.Add("critical_stages", criticalStages)

            Return analysisResults
        End Function

        ' Helper function to get model type name
        Private Shared Function GetModelTypeName(modelType As Integer) As String
            Select Case modelType
                Case 0
                    Return "P-Y Analysis"
                Case 1
                    Return "Finite Element Analysis"
                Case Else
                    Return "Unknown"
            End Select
        End Function

        ' Helper function to get general type name
        Private Shared Function GetGeneralTypeName(generalType As Integer) As String
            Select Case generalType
                Case 0
                    Return "Standard Pile"
                Case 1
                    Return "Helical Pile"
                Case 2
                    Return "Stone Column"
                Case Else
                    Return "Unknown"
            End Select
        End Function

        ' Helper function to get drilling fluid name
        Private Shared Function GetDrillingFluidName(fluidType As Integer) As String
            ' Value 0 and unmatched values both return a fallback text, so only 1 and 2 name a
            ' fluid.
            Select Case fluidType
                Case 0
                    Return "None/Unknown"
                Case 1
                    Return "Bentonite"
                Case 2
                    Return "Polymer Slurry"
                Case Else
                    Return "Unknown"
            End Select
        End Function


        ' Helper function to generate groundwater data
        Private Shared Function GenerateGroundwaterJSON(water As GroundWaterStageData, ByRef st As Stage) As Dictionary(Of String, Object)
            ' Elevation and a text description of the pressure mode are always written; the user
            ' profile is added only in the mode-4 case.
            Dim gwInfo As New Dictionary(Of String, Object)

            gwInfo.Add("elevation", water.Z)
            gwInfo.Add("pressure_mode", water.ReturnModeDescription)

            If water.Mode = 4 Then 'included user-defined water pressure profile if applicable
                ' The user profile is taken from the Stage's UPRESSL, not from the water object,
                ' which is why the stage is passed alongside it.
                gwInfo.Add("user_pressures", st.UPRESSL.ReturnDictionaryJson)
            End If


            Return gwInfo
        End Function


        ' Helper function to generate loading conditions data
        Private Function GenerateLoadingConditionsJSON(designSection As DesignSection, pile As Helical_Pile) As List(Of Dictionary(Of String, Object))
            ' Unlike the other helpers this one is not Shared. It lists prestress per active stage
            ' and numbers stages from 1, whereas the stage entries built in
            ' GenerateDeepFoundationJSON carry names rather than numbers.
            Dim loadingConditions As New List(Of Dictionary(Of String, Object))

            ' Get the indexes of stages
            For s = 0 To designSection.GetNumberOfStages
                Dim stage = designSection.Stages(s)
                If pile.IsActive(s) = True Then


                    Dim StageDict As New Dictionary(Of String, Object)
                    StageDict.Add("stage", s + 1)

                    ' is_prestressed and prestress are added together and only for prestressed
                    ' stages, so an entry may hold just its stage number.
                    If pile.IsPrestressed(s) Then
                        StageDict.Add("is_prestressed", True)
                        StageDict.Add("prestress", pile.Prestress(s))
                    End If
                    loadingConditions.Add(StageDict)
                End If
            Next

            Return loadingConditions
        End Function

        ' Convenience function that exports each pile of a DesignSection to its own JSON file
        Public Shared Sub ExportAllPilesToJSON(designSection As DesignSection, outputFolder As String, ByRef P3 As Project3D_Deep, OptPerformFitting As Boolean)
            ' Writes one file per Pile support. Any failure stops the loop and shows a message
            ' box, and the files already written remain.
            Try
                ' Create output directory if it doesn't exist
                If Not System.IO.Directory.Exists(outputFolder) Then
                    System.IO.Directory.CreateDirectory(outputFolder)
                End If

                ' Process each pile in the design section
                For i = 0 To designSection.PileSupports.Count - 1
                    ' Only supports that are a Pile are exported, and the file name keeps the
                    ' support's position i, so skipped supports leave gaps in the numbering.
                    If TypeOf designSection.PileSupports(i) Is Pile Then
                        Dim jsonContent As String = GenerateDeepFoundationJSON(designSection, i, P3, OptPerformFitting, True)

                        ' Create filename
                        Dim fileName As String = $"{designSection.ProjectInfo.Name.Replace(" ", "_")}_Pile_{i}.json"
                        ' Only spaces in the project name become underscores; every other
                        ' character goes into the file name as is, and an existing file of the
                        ' same name is overwritten.
                        Dim filePath As String = System.IO.Path.Combine(outputFolder, fileName)

                        ' Write to file
                        System.IO.File.WriteAllText(filePath, jsonContent)
                    End If
                Next

            Catch ex As Exception
                MsgBox($"Error exporting piles to JSON: {ex.Message}")
            End Try
        End Sub


        ' Exports multiple DesignSections to a single JSON file
        Public Shared Sub ExportMultipleDesignSectionsToJSON(designSections() As DesignSection, outputFilePath As String, ByRef P3 As Project3D_Deep, OptPerformFitting As Boolean)
            ' Builds one document for all sections as text, merging each pile's JSON into it, and
            ' writes it after Regex.Unescape; errors go to a message box and the console instead
            ' of propagating.
            Try
                ' Ensure output directory exists
                Dim outputDir = System.IO.Path.GetDirectoryName(outputFilePath)
                ' GetDirectoryName gives an empty string for a bare file name, in which case no
                ' folder is created and the path is resolved against the working directory.
                If Not String.IsNullOrEmpty(outputDir) AndAlso Not System.IO.Directory.Exists(outputDir) Then
                    System.IO.Directory.CreateDirectory(outputDir)
                End If

                ' Create a StringBuilder to build the complete JSON structure
                Dim sb As New System.Text.StringBuilder

                ' Build JSON structure manually
                sb.AppendLine("{")
                sb.AppendLine("  ""project_metadata"": {")
                ' If P3 is Nothing the ?. chain yields Nothing and the default applies. Each text
                ' field has double quotes turned into single quotes and line breaks into spaces,
                ' because it is inserted between literal quotes in hand-written JSON.
                sb.AppendLine($"    ""project_name"": ""{If(P3?.GeneralInfo.Name, "Unknown_Project").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""description"": ""{If(P3?.GeneralInfo.Description, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""address"": ""{If(P3?.GeneralInfo.MyAddress, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""city"": ""{If(P3?.GeneralInfo.MyCity, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""state"": ""{If(P3?.GeneralInfo.MyState, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""country"": ""{If(P3?.GeneralInfo.MyCountry, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""Year"": ""{If(P3?.GeneralInfo.MyYear, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                ' The reference coordinates are written only when both are non-zero; the numbers
                ' use the current culture's default formatting.
                If Not (P3?.GeneralInfo Is Nothing) AndAlso (P3.GeneralInfo.xREF <> 0 AndAlso P3.GeneralInfo.yREF <> 0) Then
                    sb.AppendLine($"    ""xREF"": {P3.GeneralInfo.xREF},")
                    sb.AppendLine($"    ""yREF"": {P3.GeneralInfo.yREF},")
                End If
                ' Latitude and longitude appear only when a map reference exists.
                If Not ((P3?.MapRef Is Nothing) = True) Then
                    sb.AppendLine($"    ""latitude"": {P3.MapRef.RefLatitude},")
                    sb.AppendLine($"    ""longitude"": {P3.MapRef.RefLongitude},")
                End If
                ' The metadata object closes here, without the comma its last line ends with, so the
                ' fields below belong to the root object.
                sb.Remove(sb.ToString.TrimEnd.Length - 1, 1).AppendLine("  },")
                sb.AppendLine($"  ""export_timestamp"": ""{DateTime.Now:yyyy-MM-ddTHH:mm:ssZ}"",")
                ' The count is the array length, including any entries that are Nothing.
                sb.AppendLine($"  ""total_design_sections"": {designSections.Length},")
                ' Boolean.ToString gives True or False; ToLower turns that into the JSON literals
                ' true and false.
                sb.AppendLine($"  ""perform_fitting"": {OptPerformFitting.ToString().ToLower()},")
                sb.AppendLine("  ""design_sections"": [")

                ' Process every design section
                For currentIndex = 0 To designSections.Length - 1
                    Dim designSection = designSections(currentIndex)

                    ' Separate the design sections with a comma
                    If currentIndex > 0 Then sb.AppendLine(",")

                    ' Add design section wrapper with info at the beginning
                    sb.AppendLine("    {")
                    sb.AppendLine($"      ""design_section_index"": {currentIndex},")
                    ' A Nothing section falls back to DS_ plus its index, and the null-conditional
                    ' lookups on the next lines give -1 and 0 in that case.
                    sb.AppendLine($"      ""design_section_name"": ""{If(designSection?.Name, $"DS_{currentIndex}").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                    sb.AppendLine($"      ""boring_index"": {If(designSection?.BoringIndex, -1)},")
                    sb.AppendLine($"      ""total_piles"": {If(designSection?.PileSupports?.Count, 0)},")
                    ' Opens the piles array together with the first pile's brace; each later pile
                    ' opens with its own comma-prefixed brace, and every pile block closes with
                    ' its own brace below.
                    sb.AppendLine("      ""piles"": [{")

                    ' Process piles
                    If designSection?.PileSupports IsNot Nothing Then
                        ' Counts piles already written, so only the second and later piles get the
                        ' comma-prefixed opening.
                        Dim validPileCount As Integer = 0
                        For pileIdx = 0 To designSection.PileSupports.Count - 1
                            If TypeOf designSection.PileSupports(pileIdx) Is Pile Then
                                If validPileCount > 0 Then sb.AppendLine("     ,{")

                                ' Get pile JSON content
                                Dim pileJson As String = GenerateDeepFoundationJSON(designSection, pileIdx, P3, OptPerformFitting, True)

                                ' Process JSON content line by line
                                Dim lines() As String = pileJson.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)

                                ' The pile JSON is indented, so its root braces occupy those outer
                                ' lines, and the remaining lines become members of the object
                                ' opened above. Blank lines are dropped and indentation is reset
                                ' to eight spaces. A one-line error message contributes no lines
                                ' at all, since the loop then runs from 1 to -1.
                                For lineIdx = 1 To lines.Length - 2  ' Skip first and last lines (braces)
                                    Dim line As String = lines(lineIdx)
                                    If Not String.IsNullOrWhiteSpace(line) Then
                                        sb.AppendLine("        " & line.TrimStart)
                                    End If
                                Next
                                sb.AppendLine("     }")

                                validPileCount += 1
                            End If

                        Next
                    End If

                    ' Close design section wrapper
                    sb.AppendLine()
                    ' Closes this section's piles array; the section's brace follows without a
                    ' newline, and the next section's separating comma is appended before its own
                    ' opening.
                    sb.AppendLine("      ]")
                    sb.Append("    }")  ' No final comma for design section insertion  
                Next
                sb.AppendLine("  ]")
                sb.AppendLine("}") 'close root object

                ' Write the final string
                System.IO.File.WriteAllText(outputFilePath, System.Text.RegularExpressions.Regex.Unescape(sb.ToString))

                ' Reported on the console only after the file write has succeeded.
                System.Console.WriteLine($"Successfully exported {designSections.Length} design sections to {outputFilePath}")

            Catch ex As Exception
                MsgBox($"Error exporting multiple design sections to JSON: {ex.Message}")
                System.Console.WriteLine($"Error exporting multiple design sections to JSON: {ex.Message}")
            End Try
        End Sub

        ' Builds the JSON text for the current design section and returns it
        Public Shared Function CreateJson(ByRef P3 As Project3D_Deep, OptPerformFitting As Boolean, Optional IncludeLoadTests As Boolean = False)
            ' Get all design sections from the project
            Dim designSections() As DesignSection = P3.DesignSections
            ' Declared without As, so the function returns Object holding the String built here.
            ' It writes the same header as ExportMultipleDesignSectionsToJSON but covers only one
            ' section and writes no file.
            Dim sb As New System.Text.StringBuilder

            ' Build JSON structure manually
            sb.AppendLine("{")
            sb.AppendLine("  ""project_metadata"": {")
            sb.AppendLine($"    ""project_name"": ""{If(P3?.GeneralInfo.Name, "Unknown_Project").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""description"": ""{If(P3?.GeneralInfo.Description, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""address"": ""{If(P3?.GeneralInfo.MyAddress, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""city"": ""{If(P3?.GeneralInfo.MyCity, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""state"": ""{If(P3?.GeneralInfo.MyState, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""country"": ""{If(P3?.GeneralInfo.MyCountry, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"    ""Year"": ""{If(P3?.GeneralInfo.MyYear, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            If Not (P3?.GeneralInfo Is Nothing) AndAlso (P3.GeneralInfo.xREF <> 0 AndAlso P3.GeneralInfo.yREF <> 0) Then
                sb.AppendLine($"    ""xREF"": {P3.GeneralInfo.xREF},")
                sb.AppendLine($"    ""yREF"": {P3.GeneralInfo.yREF},")
            End If
            If Not ((P3?.MapRef Is Nothing) = True) Then
                sb.AppendLine($"    ""latitude"": {P3.MapRef.RefLatitude},")
                sb.AppendLine($"    ""longitude"": {P3.MapRef.RefLongitude},")
            End If
            ' project_metadata is not closed before these fields, so they nest inside it. The
            ' extra closing brace at the end matches it, and the trailing comma of the Year or
            ' coordinate line separates them.
            sb.AppendLine($"  ""export_timestamp"": ""{DateTime.Now:yyyy-MM-ddTHH:mm:ssZ}"",")
            sb.AppendLine($"  ""total_design_sections"": {designSections.Length},")
            sb.AppendLine($"  ""perform_fitting"": {OptPerformFitting.ToString().ToLower()},")
            sb.AppendLine("  ""design_sections"": [")

            ' Only processing the current design section index from ModMain
            Dim currentIndex As Integer = ModMain.nDesignSection
            ' ModMain.nDesignSection picks the section and there is no Try here, so an
            ' out-of-range value throws to the caller; total_design_sections above still reports
            ' the length of the whole array.
            Dim designSection = designSections(currentIndex)

            ' Add design section wrapper with info at the beginning
            sb.AppendLine("    {")
            sb.AppendLine($"      ""design_section_index"": {currentIndex},")
            sb.AppendLine($"      ""design_section_name"": ""{If(designSection?.Name, $"DS_{currentIndex}").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
            sb.AppendLine($"      ""boring_index"": {If(designSection?.BoringIndex, -1)},")
            sb.AppendLine($"      ""total_piles"": {If(designSection?.PileSupports?.Count, 0)},")
            sb.AppendLine("      ""piles"": [{")

            ' Process piles
            If designSection?.PileSupports IsNot Nothing Then
                Dim validPileCount As Integer = 0
                For pileIdx = 0 To designSection.PileSupports.Count - 1
                    If TypeOf designSection.PileSupports(pileIdx) Is Pile Then
                        If validPileCount > 0 Then sb.AppendLine("     ,{")

                        ' Get pile JSON content
                        Dim pileJson As String = GenerateDeepFoundationJSON(designSection, pileIdx, P3, OptPerformFitting, IncludeLoadTests)

                        ' Process JSON content line by line
                        Dim lines() As String = pileJson.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)

                        ' Same splice as the file export: the outer brace lines are dropped, and
                        ' an error message on a single line contributes nothing.
                        For lineIdx = 1 To lines.Length - 2  ' Skip first and last lines (braces)
                            Dim line As String = lines(lineIdx)
                            If Not String.IsNullOrWhiteSpace(line) Then
                                sb.AppendLine("        " & line.TrimStart)
                            End If
                        Next
                        sb.AppendLine("     }")

                        validPileCount += 1
                    End If

                Next
            End If

            ' Close design section wrapper
            sb.AppendLine()
            sb.AppendLine("      ]")
            sb.Append("    }")  ' No final comma for design section insertion  
            ' Appended directly after the section's closing brace, so the two share one line of
            ' the text.
            sb.AppendLine("  ]")
            sb.AppendLine("}") 'close project metadata object
            sb.AppendLine("}") 'close root object

            ' Returned without the Regex.Unescape pass that the file exporters apply before
            ' writing.
            Return sb.ToString

        End Function

        ' Exports multiple DesignSections as a JSON array of individual JSON objects
        Public Shared Sub ExportMultipleDesignSectionsToJSONArray(designSections() As DesignSection, outputFilePath As String, ByRef P3 As Project3D_Deep, OptPerformFitting As Boolean)
            ' Builds the text by hand like the other exporters, but each pile's JSON is copied
            ' whole, braces included, into a piles list inside an object that carries
            ' design_section_info. The text is unescaped and written, and errors are reported
            ' rather than thrown.
            Try
                ' Ensure output directory exists
                Dim outputDir = System.IO.Path.GetDirectoryName(outputFilePath)
                If Not String.IsNullOrEmpty(outputDir) AndAlso Not System.IO.Directory.Exists(outputDir) Then
                    System.IO.Directory.CreateDirectory(outputDir)
                End If

                ' Create a StringBuilder to build the complete JSON structure as an array
                Dim sb As New System.Text.StringBuilder

                ' Build JSON array structure manually
                sb.AppendLine("[")

                ' Add project metadata at the top level
                sb.AppendLine("  ""project_metadata"": {")
                sb.AppendLine($"    ""project_name"": ""{If(P3?.GeneralInfo.Name, "Unknown_Project").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""description"": ""{If(P3?.GeneralInfo.Description, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""address"": ""{If(P3?.GeneralInfo.MyAddress, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""city"": ""{If(P3?.GeneralInfo.MyCity, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""state"": ""{If(P3?.GeneralInfo.MyState, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""country"": ""{If(P3?.GeneralInfo.MyCountry, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                sb.AppendLine($"    ""Year"": ""{If(P3?.GeneralInfo.MyYear, "").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                If Not (P3?.GeneralInfo Is Nothing) AndAlso (P3.GeneralInfo.xREF <> 0 AndAlso P3.GeneralInfo.yREF <> 0) Then
                    sb.AppendLine($"    ""xREF"": {P3.GeneralInfo.xREF},")
                    sb.AppendLine($"    ""yREF"": {P3.GeneralInfo.yREF},")
                End If
                If Not ((P3?.MapRef Is Nothing) = True) Then
                    sb.AppendLine($"    ""latitude"": {P3.MapRef.RefLatitude},")
                    sb.AppendLine($"    ""longitude"": {P3.MapRef.RefLongitude},")
                End If

                ' Iterate through each design section and create a JSON object
                For sectionIndex = 0 To designSections.Length - 1
                    ' Add a comma before every section except the first one
                    If sectionIndex > 0 Then
                        ' Later sections begin with a comma and brace appended without a newline,
                        ' so the design_section_info line follows on the same line.
                        sb.Append("  ,{")
                    Else
                        ' Start each design section's JSON object in the array
                        sb.AppendLine("  {")
                    End If
                    Dim designSection = designSections(sectionIndex)

                    ' Add design section info at the beginning
                    sb.AppendLine("    ""design_section_info"": {")
                    sb.AppendLine($"      ""index"": {sectionIndex},")
                    sb.AppendLine($"      ""name"": ""{If(designSection?.Name, $"DS_{sectionIndex}").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                    sb.AppendLine($"      ""boring_index"": {If(designSection?.BoringIndex, -1)},")
                    ' P3.GeneralInfo is dereferenced here without ?., so a Nothing P3 throws at
                    ' this point and ends in the Catch.
                    sb.AppendLine($"      ""project_name"": ""{If(P3.GeneralInfo.Name, "Unknown_Project").Replace(Chr(34), "'").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13) & Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(10), " ")}"",")
                    ' Each section gets its own timestamp, taken when its header is written, so
                    ' sections of one file can show different seconds.
                    sb.AppendLine($"      ""export_timestamp"": ""{DateTime.Now:yyyy-MM-ddTHH:mm:ssZ}""")
                    sb.AppendLine("    }")

                    ' Add the pile data
                    sb.AppendLine("    ""piles"": [")
                    ' Process all piles in this design section
                    If designSection?.PileSupports IsNot Nothing Then
                        ' pileIndex counts the piles written in this section and decides whether a
                        ' separating comma is needed.
                        Dim pileIndex As Integer = 0
                        For j = 0 To designSection.PileSupports.Count - 1
                            If TypeOf designSection.PileSupports(j) Is Pile Then
                                ' Generate the JSON for this pile and append to the output
                                Dim pileJson As String = GenerateDeepFoundationJSON(designSection, j, P3, OptPerformFitting, True)

                                ' Only add a comma if we've already added a pile and this JSON is not empty
                                If Not pileJson = "" And Not pileJson Is Nothing AndAlso pileIndex > 0 Then
                                    ' The comma goes before every pile after the first, on its own
                                    ' line.
                                    sb.AppendLine(",")
                                End If

                                ' We need to properly insert the pile JSON into our object
                                Dim lines() As String = pileJson.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)

                                ' Process the JSON content line by line, indenting as needed
                                For lineIndex = 0 To lines.Length - 1
                                    ' Every line is kept here, root braces included, so each pile
                                    ' appears as a complete object in the list, re-indented to six
                                    ' spaces with blank lines dropped.
                                    Dim line As String = lines(lineIndex)
                                    If Not String.IsNullOrWhiteSpace(line) Then
                                        ' Indent the JSON content to fit with our array structure
                                        sb.AppendLine("      " & line.TrimStart())
                                    End If
                                Next

                                pileIndex += 1
                            End If
                        Next
                    End If

                    ' Close the piles array and design section object
                    sb.AppendLine()
                    sb.AppendLine("    ]")
                    sb.Append("  }")

                Next

                ' Close the JSON array
                sb.AppendLine("]")

                ' Write the string to file

                System.IO.File.WriteAllText(outputFilePath, System.Text.RegularExpressions.Regex.Unescape(sb.ToString))

                System.Console.WriteLine($"Successfully exported {designSections.Length} design sections to JSON array at {outputFilePath}")

            Catch ex As Exception
                MsgBox($"Error exporting multiple design sections to JSON array: {ex.Message}")
                System.Console.WriteLine($"Error exporting multiple design sections to JSON array: {ex.Message}")
            End Try
        End Sub

        ' Function to get the total number of piles across all design sections
        Public Shared Function GetTotalPileCount(designSections() As DesignSection) As Integer
            ' Counts only supports that are Pile, skipping Nothing sections and Nothing support
            ' lists; this is the same filter the exporters use when choosing piles.
            Dim count As Integer = 0

            For Each ds In designSections
                If ds?.PileSupports IsNot Nothing Then
                    For Each support In ds.PileSupports
                        If TypeOf support Is Pile Then
                            count += 1
                        End If
                    Next
                End If
            Next

            Return count
        End Function

        ''' <summary>
        ''' Runs the synchronous export on a thread-pool thread and returns the Task; errors inside
        ''' the export routine are caught and reported there rather than faulting the Task.
        ''' </summary>
        Public Shared Function ExportToJSONfileAsync(P3 As Project3D_Deep, outputFileName As String) As Threading.Tasks.Task
            Return Threading.Tasks.Task.Run(Sub()
                                                ExportToJSONfile(P3, outputFileName)
                                            End Sub)
        End Function

        ''' <summary>
        ''' Exports every design section of P3 with fitting switched on. It then prints a pile count
        ''' computed from DesignSections as that unqualified name resolves in this scope, and
        ''' finally clears the application's wait cursor.
        ''' </summary>
        Public Shared Sub ExportToJSONfile(ByRef P3 As Project3D_Deep, ByRef outputFileName As String)
            ' Run Entire List by Boring and Piles
            ' ==================================
            ExportMultipleDesignSectionsToJSON(P3.DesignSections, outputFileName, P3, True)

            ' Get total pile count
            Dim totalPiles As Integer = GetTotalPileCount(DesignSections)
            Console.WriteLine($"Total piles across all design sections: {totalPiles}")

            Application.UseWaitCursor = False

        End Sub


    End Class


    ' ONE DATA CLEANING AND VALIDATION STEP CALLED WHEN SERIALIZATION FAILS TO AVOID THE FOLLOWING PROBLEMS 
    '   1.   Portable Data Interchange: Properly formatted JSON ensures maximum compatibility between different systems, languages, and platforms when exporting data.
    '    2.   Standard Compliance: Complies with RFC 7159 (the standard for JSON) which Microsoft's System.Text.Json properly enforces. The standard explicitly excludes:
    '   – Platform-specific values like NaN, Infinity, -Infinity
    '    – Many parsers in other languages (Python's json module, PHP's json_decode) will reject these values
    '    3. Error Prevention: Eliminates parsing exceptions/failures when the JSON is consumed by different systems.
    '    4. Data Integrity: Avoids unexpected behavior when numeric values have special representations that aren't truly numbers.
    Public Class JSONValidationHelper

        ' Main function to validate and clean data before JSON serialization
        Public Shared Function ValidateAndCleanDataForJSON(data As Object, Optional logIssues As Boolean = True) As Object
            ' The console markers bracket every warning printed during the walk, which builds a
            ' new tree of dictionaries, lists and values rather than editing the input's
            ' dictionaries.
            If logIssues Then Console.WriteLine("=== JSON Validation Starting ===")
            ' The path starts empty, so top-level keys appear bare, nested keys are joined with
            ' dots and list items get [i]; a NaN ground elevation in the first stage logs as
            ' stages[0].Ground_elevation.
            Dim cleanedData = CleanDataRecursive(data, "", logIssues)
            If logIssues Then Console.WriteLine("=== JSON Validation Complete ===")
            Return cleanedData
        End Function

        ' Recursive function to clean data structures
        Private Shared Function CleanDataRecursive(obj As Object, path As String, logIssues As Boolean) As Object
            ' Nothing stays Nothing and serializes as null.
            If obj Is Nothing Then Return Nothing

            Dim objType = obj.GetType()

            ' Handle numeric types that can have inf/NaN values
            If IsNumericType(objType) Then
                ' GetType on a boxed Nullable value reports the underlying type, so the Nullable
                ' checks match plain Double, Single and the rest; all of these go to
                ' CleanNumericValue.
                Return CleanNumericValue(obj, path, logIssues)
            End If

            ' Handle strings
            If objType = GetType(String) Then
                ' Strings, dates and Booleans cannot hold non-finite values and are returned
                ' unchanged.
                Return obj
            End If

            ' Handle dates - ensure proper serialization
            If objType = GetType(Date) OrElse objType = GetType(Date?) Then
                Return obj
            End If

            ' Handle booleans
            If objType = GetType(Boolean) OrElse objType = GetType(Boolean?) Then
                Return obj
            End If

            ' Handle generic collections (Dictionary, List, etc.)
            If objType.IsGenericType Then
                ' TryCast to Dictionary(Of String, Object) succeeds only for that exact pair of
                ' type arguments; when it fails, the value continues to the List, array and
                ' complex-object checks.
                If objType.GetGenericTypeDefinition() = GetType(Dictionary(Of ,)) Then
                    Dim dict = TryCast(obj, Dictionary(Of String, Object))
                    If dict IsNot Nothing Then
                        Dim cleanedDict As New Dictionary(Of String, Object)
                        For Each kvp In dict
                            Dim newPath = If(String.IsNullOrEmpty(path), kvp.Key, path & "." & kvp.Key)
                            ' Keys are copied unchanged and each value is cleaned under its own
                            ' dotted path.
                            cleanedDict(kvp.Key) = CleanDataRecursive(kvp.Value, newPath, logIssues)
                        Next
                        Return cleanedDict
                    End If
                End If

                If objType.GetGenericTypeDefinition() = GetType(List(Of )) Then
                    ' Any List(Of T) is read through the non-generic IList it implements and
                    ' rebuilt as a List(Of Object), so element types are not preserved.
                    Dim list = TryCast(obj, IList)
                    If list IsNot Nothing Then
                        Dim cleanedList As New List(Of Object)
                        For i = 0 To list.Count - 1
                            Dim newPath = path & "[" & i.ToString() & "]"
                            cleanedList.Add(CleanDataRecursive(list(i), newPath, logIssues))
                        Next
                        Return cleanedList
                    End If
                End If
            End If

            ' Handle arrays
            If objType.IsArray Then
                ' One-dimensional arrays are read through Array.GetValue and returned as a List(Of
                ' Object), so they still serialize as JSON arrays.
                Dim arr = TryCast(obj, Array)
                If arr IsNot Nothing Then
                    Dim cleanedList As New List(Of Object)
                    For i = 0 To arr.Length - 1
                        Dim newPath = path & "[" & i.ToString() & "]"
                        cleanedList.Add(CleanDataRecursive(arr.GetValue(i), newPath, logIssues))
                    Next
                    Return cleanedList
                End If
            End If

            ' Handle complex objects (classes/structs)
            Return CleanComplexObject(obj, path, logIssues)
        End Function

        ' Clean numeric values that might contain inf/NaN
        Private Shared Function CleanNumericValue(value As Object, path As String, logIssues As Boolean) As Object
            Try
                ' Positive infinity becomes Double.MaxValue and negative infinity Double.MinValue,
                ' the most negative finite Double. NaN becomes Nothing, written as null, and
                ' finite values pass through.
                If TypeOf value Is Double Then
                    Dim d = CType(value, Double)
                    If Double.IsPositiveInfinity(d) Then
                        If logIssues Then Console.WriteLine($"WARNING: PositiveInfinity found at path: {path} - replacing with Double.MaxValue")
                        Return Double.MaxValue
                    ElseIf Double.IsNegativeInfinity(d) Then
                        If logIssues Then Console.WriteLine($"WARNING: NegativeInfinity found at path: {path} - replacing with Double.MinValue")
                        Return Double.MinValue
                    ElseIf Double.IsNaN(d) Then
                        If logIssues Then Console.WriteLine($"WARNING: NaN found at path: {path} - replacing with null")
                        Return Nothing
                    End If
                    Return d
                End If

                ' Single gets the same treatment with Single's own limits.
                If TypeOf value Is Single Then
                    Dim f = CType(value, Single)
                    If Single.IsPositiveInfinity(f) Then
                        If logIssues Then Console.WriteLine($"WARNING: PositiveInfinity (Single) found at path: {path} - replacing with Single.MaxValue")
                        Return Single.MaxValue
                    ElseIf Single.IsNegativeInfinity(f) Then
                        If logIssues Then Console.WriteLine($"WARNING: NegativeInfinity (Single) found at path: {path} - replacing with Single.MinValue")
                        Return Single.MinValue
                    ElseIf Single.IsNaN(f) Then
                        If logIssues Then Console.WriteLine($"WARNING: NaN (Single) found at path: {path} - replacing with null")
                        Return Nothing
                    End If
                    Return f
                End If

            Catch ex As Exception
                If logIssues Then Console.WriteLine($"ERROR: Exception cleaning numeric value at path: {path} - {ex.Message}")
            End Try

            ' Integer types and Decimal cannot be non-finite and come back unchanged.
            Return value
        End Function

        ' Clean complex objects by examining their properties
        Private Shared Function CleanComplexObject(obj As Object, path As String, logIssues As Boolean) As Object
            ' Flattens any other object into a dictionary of its readable public instance
            ' properties, each cleaned recursively; if the properties cannot be listed at all, the
            ' whole object becomes Nothing.
            Try
                Dim objType = obj.GetType()
                Dim cleanedDict As New Dictionary(Of String, Object)

                ' Get all public instance properties
                Dim properties = objType.GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)

                For Each prop In properties
                    Try
                        If prop.CanRead Then
                            ' Indexed properties need arguments, so GetValue throws for them and
                            ' the handler below stores Nothing under that property name.
                            Dim value = prop.GetValue(obj)
                            Dim newPath = If(String.IsNullOrEmpty(path), prop.Name, path & "." & prop.Name)
                            cleanedDict(prop.Name) = CleanDataRecursive(value, newPath, logIssues)
                        End If
                    Catch propEx As Exception
                        If logIssues Then Console.WriteLine($"ERROR: Exception reading property {prop.Name} at path: {path} - {propEx.Message}")
                        cleanedDict(prop.Name) = Nothing
                    End Try
                Next

                Return cleanedDict

            Catch ex As Exception
                If logIssues Then Console.WriteLine($"ERROR: Exception cleaning complex object at path: {path} - {ex.Message}")
                Return Nothing
            End Try
        End Function

        ' Check if a type is numeric
        Private Shared Function IsNumericType(type As Type) As Boolean
            ' Covers the built-in integer, floating and Decimal types and their Nullable forms;
            ' only Double and Single values are ever altered by the cleaner.
            Return type = GetType(Double) OrElse type = GetType(Double?) OrElse
                   type = GetType(Single) OrElse type = GetType(Single?) OrElse
                   type = GetType(Decimal) OrElse type = GetType(Decimal?) OrElse
                   type = GetType(Int32) OrElse type = GetType(Int32?) OrElse
                   type = GetType(Int64) OrElse type = GetType(Int64?) OrElse
                   type = GetType(Int16) OrElse type = GetType(Int16?) OrElse
                   type = GetType(Byte) OrElse type = GetType(Byte?) OrElse
                   type = GetType(UInt32) OrElse type = GetType(UInt32?) OrElse
                   type = GetType(UInt64) OrElse type = GetType(UInt64?) OrElse
                   type = GetType(UInt16) OrElse type = GetType(UInt16?) OrElse
                   type = GetType(SByte) OrElse type = GetType(SByte?)
        End Function

        ' Diagnostic function to find problematic values before serialization
        Public Shared Sub ScanForProblematicValues(data As Object, Optional path As String = "")
            ' Read-only diagnostic: it walks the same shapes as the cleaner and prints each NaN or
            ' infinite Double or Single with its path, changing nothing and returning nothing.
            Console.WriteLine("=== Scanning for Problematic JSON Values ===")
            ScanRecursive(data, path)
            Console.WriteLine("=== Scan Complete ===")
        End Sub

        Private Shared Sub ScanRecursive(obj As Object, path As String)
            If obj Is Nothing Then Return

            Dim objType = obj.GetType()

            ' Check numeric types for problematic values
            If IsNumericType(objType) Then
                ' Only Double and Single can be flagged; other numeric types end the branch
                ' without output.
                If TypeOf obj Is Double Then
                    Dim d = CType(obj, Double)
                    If Double.IsInfinity(d) OrElse Double.IsNaN(d) Then
                        Console.WriteLine($"PROBLEMATIC VALUE: {d} at path: {path}")
                        Return
                    End If
                ElseIf TypeOf obj Is Single Then
                    Dim f = CType(obj, Single)
                    If Single.IsInfinity(f) OrElse Single.IsNaN(f) Then
                        Console.WriteLine($"PROBLEMATIC VALUE: {f} at path: {path}")
                        Return
                    End If
                End If

            ' Recursively scan collections and complex objects
            ElseIf objType.IsGenericType AndAlso objType.GetGenericTypeDefinition() = GetType(Dictionary(Of ,)) Then
                ' Walks only Dictionary(Of String, Object) values, joining keys into a dotted path
                ' as the cleaner does.
                Dim dict = TryCast(obj, Dictionary(Of String, Object))
                If dict IsNot Nothing Then
                    For Each kvp In dict
                        Dim newPath = If(String.IsNullOrEmpty(path), kvp.Key, path & "." & kvp.Key)
                        ScanRecursive(kvp.Value, newPath)
                    Next
                End If

            ElseIf objType.IsGenericType AndAlso objType.GetGenericTypeDefinition() = GetType(List(Of )) Then
                Dim list = TryCast(obj, IList)
                If list IsNot Nothing Then
                    For i = 0 To list.Count - 1
                        Dim newPath = path & "[" & i.ToString() & "]"
                        ScanRecursive(list(i), newPath)
                    Next
                End If

            ElseIf objType.IsArray Then
                Dim arr = TryCast(obj, Array)
                If arr IsNot Nothing Then
                    For i = 0 To arr.Length - 1
                        Dim newPath = path & "[" & i.ToString() & "]"
                        ScanRecursive(arr.GetValue(i), newPath)
                    Next
                End If

            ElseIf objType <> GetType(String) Then
                ' Complex object
                Try
                    ' Any other non-String value is walked through its readable public instance
                    ' properties.
                    Dim properties = objType.GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
                    For Each prop In properties
                        Try
                            If prop.CanRead Then
                                Dim value = prop.GetValue(obj)
                                Dim newPath = If(String.IsNullOrEmpty(path), prop.Name, path & "." & prop.Name)
                                ScanRecursive(value, newPath)
                            End If
                        Catch propEx As Exception
                            ' A property that throws is reported, and the scan moves on to the
                            ' next one.
                            Console.WriteLine($"ERROR reading property {prop.Name} at path: {path} - {propEx.Message}")
                        End Try
                    Next
                Catch ex As Exception
                    ' Skip objects we can't introspect
                End Try
            End If
        End Sub

    End Class

End Module
