' Turns a pile-analysis JSON export into ten DataTables and can write them out as CSV files.
' FlattenDaldaDexJSON parses the text once and hands the root element to one extractor per table.
' Most extractors walk the same design_sections, piles and stages nesting and stamp each row with
' the section index, case id and, where relevant, the stage name, so rows in different tables can
' be matched on those keys. Every value read goes through the GetSafe helpers, which return "",
' NaN, -1 or False instead of throwing. ExportTablesToCSV then writes each non-empty table to its
' own file.
Imports System.Text.Json

''' <summary>
''' Enhanced DaldaDex data flattener specifically designed for pile analysis data.
''' Extracts load tests, load-displacement curves, settlement results and analysis results
''' into separate tables.
''' </summary>
Public Class DaldaDexDataFlattener

    ''' <summary>
    ''' Parses DaldaDex JSON and creates structured tables for pile analysis data
    ''' </summary>
    ''' <param name="jsonString">The DaldaDex JSON string</param>
    ''' <returns>Dictionary of DataTables with each table representing a specific aspect of the pile data</returns>
    Public Shared Function FlattenDaldaDexJSON(jsonString As String) As Dictionary(Of String, DataTable)
        ' Builds the result dictionary keyed by table name. A successful call always holds all ten
        ' tables, even those with no rows, because each extractor returns a table whether or not
        ' its JSON section exists.
        Dim result As New Dictionary(Of String, DataTable)

        ' Any failure inside, such as malformed JSON or a section that is not an array where
        ' EnumerateArray expects one, stops the whole call and is rethrown as a new exception. The
        ' caller therefore never receives a partial dictionary.
        Try
            ' Parse the JSON
            Using jsonDoc As JsonDocument = JsonDocument.Parse(jsonString)
            ' JsonElement values are only usable while the JsonDocument is alive, so every
            ' extractor must run inside this Using block before the document is disposed.
            Dim root As JsonElement = jsonDoc.RootElement

            ' Extract and flatten different sections
            result.Add("Projects", ExtractProjectData(root))
            ' Each extractor walks the document on its own from the root, so the order of these
            ' calls only sets the order in which keys are added, not what any table contains.
            result.Add("DesignSections", ExtractDesignSectionsData(root))
            result.Add("Piles", ExtractPileData(root))
            result.Add("SoilLayers", ExtractSoilLayersData(root))
            result.Add("Stages", ExtractStagesData(root))
            result.Add("LoadTests", ExtractLoadTestData(root))
            result.Add("LoadDisplacementCurves", ExtractLoadDisplacementData(root))
            result.Add("SettlementResults", ExtractSettlementData(root))
            result.Add("AnalysisResults", ExtractAnalysisResultsData(root))
            ' FittedSoilLayers comes last here, but ExtractFittedSoilData also runs the whole
            ' SoilLayers walk a second time to get its column layout.
            result.Add("FittedSoilLayers", ExtractFittedSoilData(root))
            End Using

        Catch ex As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception($"Error flattening DaldaDex JSON: {ex.Message}")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Extracts project-level metadata
    ''' </summary>
    Private Shared Function ExtractProjectData(root As JsonElement) As DataTable
        ' Projects always gets exactly one row, taken from the root-level project_metadata object.
        Dim projectDT As New DataTable("Projects")
        projectDT.Columns.Add("ProjectName", GetType(String))
        projectDT.Columns.Add("Description", GetType(String))
        projectDT.Columns.Add("Address", GetType(String))
        projectDT.Columns.Add("City", GetType(String))
        projectDT.Columns.Add("State", GetType(String))
        projectDT.Columns.Add("Country", GetType(String))
        projectDT.Columns.Add("Year", GetType(String))
        projectDT.Columns.Add("Latitude", GetType(Double))
        projectDT.Columns.Add("Longitude", GetType(Double))
        projectDT.Columns.Add("ExportTimestamp", GetType(String))
        projectDT.Columns.Add("TotalDesignSections", GetType(Integer))
        projectDT.Columns.Add("PerformFitting", GetType(Boolean))

        ' A fresh DataRow holds DBNull in every column until a value is assigned.
        Dim projectRow As DataRow = projectDT.NewRow()

        Dim projectMeta As JsonElement
        ' If project_metadata is absent, the row is still added with every column DBNull. If the
        ' object exists but a key is missing or has the wrong JSON type, the column gets the
        ' helper default instead: "", NaN, -1 or False.
        If root.TryGetProperty("project_metadata", projectMeta) Then
            projectRow("ProjectName") = GetSafeStringValue(projectMeta, "project_name")
            projectRow("Description") = GetSafeStringValue(projectMeta, "description")
            projectRow("Address") = GetSafeStringValue(projectMeta, "address")
            projectRow("City") = GetSafeStringValue(projectMeta, "city")
            projectRow("State") = GetSafeStringValue(projectMeta, "state")
            projectRow("Country") = GetSafeStringValue(projectMeta, "country")
            ' TryGetProperty matches names case-sensitively, so this column is filled only from a
            ' key spelled exactly as written here.
            projectRow("Year") = GetSafeStringValue(projectMeta, "Year")
            projectRow("Latitude") = GetSafeDoubleValue(projectMeta, "latitude")
            projectRow("Longitude") = GetSafeDoubleValue(projectMeta, "longitude")
            projectRow("ExportTimestamp") = GetSafeStringValue(projectMeta, "export_timestamp")
            ' The section total is copied from the metadata as stored and is not counted from the
            ' design_sections array, so the two can disagree.
            projectRow("TotalDesignSections") = GetSafeIntValue(projectMeta, "total_design_sections")
            projectRow("PerformFitting") = GetSafeBoolValue(projectMeta, "perform_fitting")
        End If

        ' The single row is added even when it is all DBNull, so the export always writes a
        ' Projects file.
        projectDT.Rows.Add(projectRow)
        Return projectDT
    End Function

    ''' <summary>
    ''' Extracts design sections information
    ''' </summary>
    Private Shared Function ExtractDesignSectionsData(root As JsonElement) As DataTable
        ' DesignSections gets one row per element of the root design_sections array, in array
        ' order.
        Dim designSectionsDT As New DataTable("DesignSections")
        designSectionsDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        designSectionsDT.Columns.Add("DesignSectionName", GetType(String))
        designSectionsDT.Columns.Add("BoringIndex", GetType(Integer))
        designSectionsDT.Columns.Add("TotalPiles", GetType(Integer))

        Dim designSections As JsonElement
        ' A missing design_sections key gives an empty table. A value that exists but is not an
        ' array makes EnumerateArray throw, and FlattenDaldaDexJSON turns that into its own
        ' exception.
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionRow As DataRow = designSectionsDT.NewRow()

                ' A missing or non-integer index becomes -1. The child tables stamp their rows
                ' with the same value through their own reads, so sections without an index all
                ' share -1 as their key.
                sectionRow("DesignSectionIndex") = GetSafeIntValue(section, "design_section_index")
                sectionRow("DesignSectionName") = GetSafeStringValue(section, "design_section_name")
                sectionRow("BoringIndex") = GetSafeIntValue(section, "boring_index")
                ' TotalPiles is copied from the JSON and is not the length of the section's piles
                ' array.
                sectionRow("TotalPiles") = GetSafeIntValue(section, "total_piles")

                designSectionsDT.Rows.Add(sectionRow)
            Next
        End If

        Return designSectionsDT
    End Function

    ''' <summary>
    ''' Extracts individual pile data
    ''' </summary>
    Private Shared Function ExtractPileData(root As JsonElement) As DataTable
        ' Piles gets one row per pile object across all sections, flattening metadata,
        ' configuration, coordinates, orientation, shaft and installation settings into a single
        ' wide row.
        Dim pilesDT As New DataTable("Piles")
        pilesDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        pilesDT.Columns.Add("CaseID", GetType(String))
        pilesDT.Columns.Add("PileName", GetType(String))
        pilesDT.Columns.Add("GeneralType", GetType(Integer))
        pilesDT.Columns.Add("GeneralTypeName", GetType(String))
        pilesDT.Columns.Add("InstallationMethod", GetType(String))
        pilesDT.Columns.Add("LengthFree", GetType(Double))
        pilesDT.Columns.Add("LengthFixed", GetType(Double))
        pilesDT.Columns.Add("CoordinateX", GetType(Double))
        pilesDT.Columns.Add("CoordinateY", GetType(Double))
        pilesDT.Columns.Add("CoordinateZ", GetType(Double))
        pilesDT.Columns.Add("OrientationAngle", GetType(Double))
        pilesDT.Columns.Add("OrientationAnglePlan", GetType(Double))
        pilesDT.Columns.Add("IncludeShaftFriction", GetType(Boolean))
        pilesDT.Columns.Add("IsGrouted", GetType(Boolean))
        pilesDT.Columns.Add("PileInstallMethod", GetType(Integer))
        pilesDT.Columns.Add("TotalSections", GetType(Integer))
        pilesDT.Columns.Add("UnitLength", GetType(String))
        pilesDT.Columns.Add("UnitForce", GetType(String))
        pilesDT.Columns.Add("AnalysisMode", GetType(Integer))
        pilesDT.Columns.Add("ModelType", GetType(String))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                ' The section index is read once per section and repeated on each of that
                ' section's pile rows.
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim pileRow As DataRow = pilesDT.NewRow()

                        pileRow("DesignSectionIndex") = sectionIndex
                        ' A missing case_id gives "". Together with the section index, this is the
                        ' key every per-pile and per-stage table repeats.
                        pileRow("CaseID") = GetSafeStringValue(pile, "case_id")

                        ' Add metadata-level information using direct property access
                        Dim projectMeta As JsonElement
                        ' This project_metadata belongs to the pile object and is separate from
                        ' the root-level one read by ExtractProjectData. The pile's name, units
                        ' and model settings come from it.
                        If pile.TryGetProperty("project_metadata", projectMeta) Then
                            pileRow("PileName") = GetSafeStringValue(projectMeta, "name")
                            pileRow("UnitLength") = GetSafeStringValue(projectMeta, "unit_length")
                            pileRow("UnitForce") = GetSafeStringValue(projectMeta, "unit_force")
                            pileRow("AnalysisMode") = GetSafeIntValue(projectMeta, "analysis_mode")
                            pileRow("ModelType") = GetSafeStringValue(projectMeta, "model_type")
                        End If

                        ' Extract pile configuration details using direct property access
                        Dim pileConfig As JsonElement
                        ' Without pile_configuration, every configuration column stays DBNull.
                        ' That is distinct from the NaN, -1 or False the helpers give for a
                        ' missing key inside an existing object.
                        If pile.TryGetProperty("pile_configuration", pileConfig) Then
                            ' Basic configuration
                            pileRow("GeneralType") = GetSafeIntValue(pileConfig, "general_type")
                            pileRow("GeneralTypeName") = GetSafeStringValue(pileConfig, "general_type_name")
                            pileRow("InstallationMethod") = GetSafeStringValue(pileConfig, "installation_method")
                            pileRow("LengthFree") = GetSafeDoubleValue(pileConfig, "length_free")
                            pileRow("LengthFixed") = GetSafeDoubleValue(pileConfig, "length_fixed")

                            ' Coordinates - direct property access
                            Dim coordinates As JsonElement
                            ' Each nested group works the same way: an absent group leaves its
                            ' columns DBNull, while a group that exists but lacks a key gives NaN
                            ' for that coordinate.
                            If pileConfig.TryGetProperty("coordinates", coordinates) Then
                                pileRow("CoordinateX") = GetSafeDoubleValue(coordinates, "x")
                                pileRow("CoordinateY") = GetSafeDoubleValue(coordinates, "y")
                                pileRow("CoordinateZ") = GetSafeDoubleValue(coordinates, "z")
                            End If

                            ' Orientation - direct property access
                            Dim orientation As JsonElement
                            If pileConfig.TryGetProperty("orientation", orientation) Then
                                pileRow("OrientationAngle") = GetSafeDoubleValue(orientation, "angle")
                                pileRow("OrientationAnglePlan") = GetSafeDoubleValue(orientation, "angle_plan")
                            End If

                            ' Shaft properties - direct property access
                            Dim shaftProps As JsonElement
                            If pileConfig.TryGetProperty("shaft_properties", shaftProps) Then
                                ' GetSafeBoolValue returns False both for an explicit false and
                                ' for a missing key, so these two flags cannot tell "not set" from
                                ' "no".
                                pileRow("IncludeShaftFriction") = GetSafeBoolValue(shaftProps, "include_shaft_friction")
                                pileRow("IsGrouted") = GetSafeBoolValue(shaftProps, "is_grouted")
                            End If

                            ' Installation details - direct property access
                            Dim installDetails As JsonElement
                            If pileConfig.TryGetProperty("installation_details", installDetails) Then
                                ' The integer install method goes in its own column, next to the
                                ' installation_method string read from the configuration.
                                pileRow("PileInstallMethod") = GetSafeIntValue(installDetails, "pile_install_method")
                            End If

                            ' Count sections - direct property access
                            Dim sectionsArray As JsonElement
                            If pileConfig.TryGetProperty("sections", sectionsArray) Then
                                ' Only the number of section elements is stored, for example 3 for
                                ' a three-element array. The sections themselves are not
                                ' flattened, and a non-array value throws.
                                pileRow("TotalSections") = sectionsArray.GetArrayLength()
                            End If
                        End If

                        ' The pile row is added even when neither metadata nor configuration was
                        ' found, so each pile object gives exactly one row.
                        pilesDT.Rows.Add(pileRow)
                    Next
                End If
            Next
        End If

        Return pilesDT
    End Function

    ''' <summary>
    ''' Extracts soil layers data with improved nested handling
    ''' </summary>
    Private Shared Function ExtractSoilLayersData(root As JsonElement) As DataTable
        ' SoilLayers and FittedSoilLayers share this column set, because AddSoilLayerRow writes
        ' these columns by name and is called for both tables.
        Dim soilLayersDT As New DataTable("SoilLayers")
        soilLayersDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        soilLayersDT.Columns.Add("CaseID", GetType(String))
        soilLayersDT.Columns.Add("LayerID", GetType(Integer))
        ' In this table only "Original" is ever written. The "Fitted" rows go into the separate
        ' FittedSoilLayers table.
        soilLayersDT.Columns.Add("LayerType", GetType(String)) ' "Original" or "Fitted"
        soilLayersDT.Columns.Add("TopElevation", GetType(Double))
        soilLayersDT.Columns.Add("SoilName", GetType(String))
        soilLayersDT.Columns.Add("Description", GetType(String))
        soilLayersDT.Columns.Add("SoilType", GetType(Integer))
        soilLayersDT.Columns.Add("SoilTypeName", GetType(String))
        soilLayersDT.Columns.Add("FrictionAngle", GetType(Double))
        soilLayersDT.Columns.Add("DilatancyAngle", GetType(Double))
        soilLayersDT.Columns.Add("Cohesion", GetType(Double))
        soilLayersDT.Columns.Add("UndrainedShearStrength", GetType(Double))
        soilLayersDT.Columns.Add("OCR", GetType(Double))
        soilLayersDT.Columns.Add("UnitWeightTotal", GetType(Double))
        soilLayersDT.Columns.Add("UnitWeightDry", GetType(Double))
        soilLayersDT.Columns.Add("YoungsModulus", GetType(Double))
        soilLayersDT.Columns.Add("PoissonsRatio", GetType(Double))
        soilLayersDT.Columns.Add("HyperbolicFactor", GetType(Double))
        soilLayersDT.Columns.Add("ReferenceStress", GetType(Double))
        soilLayersDT.Columns.Add("HorizontalPermeability", GetType(Double))
        soilLayersDT.Columns.Add("VerticalPermeability", GetType(Double))
        soilLayersDT.Columns.Add("PYModel", GetType(Integer))
        soilLayersDT.Columns.Add("PYModelName", GetType(String))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                ' Section index and case id are read once per section and per pile, then passed to
                ' AddSoilLayerRow for each layer.
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        ' Process original soil layers - direct property access
                        Dim soilProfileProperty As JsonElement
                        ' soil_profile must be an array directly on the pile object. Layers are
                        ' added in array order and are not sorted by elevation.
                        If pile.TryGetProperty("soil_profile", soilProfileProperty) Then
                            For Each layer In soilProfileProperty.EnumerateArray()
                                AddSoilLayerRow(soilLayersDT, layer, caseID, "Original", sectionIndex)
                            Next
                        End If

                        ' Fitted soil layers are processed separately in ExtractFittedSoilData
                    Next
                End If
            Next
        End If

        Return soilLayersDT
    End Function

    ''' <summary>
    ''' Extracts only fitted soil layers data from updated parameters
    ''' </summary>
    Private Shared Function ExtractFittedSoilData(root As JsonElement) As DataTable
        ' Create a basic soil layers table with the same structure as ExtractSoilLayersData
        Dim fittedLayersDT As New DataTable("FittedSoilLayers")

        ' Copy the structure from the soil layers table
        fittedLayersDT = ExtractSoilLayersData(root)
        ' The column layout is obtained by running the full SoilLayers extraction and then
        ' clearing its rows. Clear removes rows but keeps columns, so AddSoilLayerRow finds every
        ' column name it writes.
        fittedLayersDT.Clear()  ' Clear the data but keep the structure

        ' Rename the table
        fittedLayersDT.TableName = "FittedSoilLayers"

        ' Process only fitted soil layers from updated parameters
        Dim designSections As JsonElement
        ' This walks the same section and pile nesting as the other extractors, so fitted rows
        ' carry the same section index and case id keys.
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        ' Extract fitted soil layers from updated_parameters - direct property access
                        Dim updatedParams As JsonElement
                        ' Fitted layers are read only from the pile's
                        ' updated_parameters.fitted_soil_profile. A pile lacking either level adds
                        ' no rows.
                        If pile.TryGetProperty("updated_parameters", updatedParams) Then
                            Dim fittedSoilProfile As JsonElement
                            If updatedParams.TryGetProperty("fitted_soil_profile", fittedSoilProfile) Then
                                For Each layer In fittedSoilProfile.EnumerateArray()
                                    ' These rows are tagged "Fitted", which sets them apart from
                                    ' the "Original" rows if the two tables are later combined.
                                    AddSoilLayerRow(fittedLayersDT, layer, caseID, "Fitted", sectionIndex)
                                Next
                            End If
                        End If
                    Next
                End If
            Next
        End If

        Return fittedLayersDT
    End Function

    ''' <summary>
    ''' Helper function to add a soil layer row to the table
    ''' </summary>
    Private Shared Sub AddSoilLayerRow(dt As DataTable, layer As JsonElement, caseID As String, layerType As String, sectionIndex As Integer)
        ' The target table must have every column named below, or the indexer throws. Both callers
        ' pass tables with the SoilLayers layout.
        Dim row As DataRow = dt.NewRow()

        row("DesignSectionIndex") = sectionIndex
        row("CaseID") = caseID
        row("LayerType") = layerType
        ' layer_id and top_elevation sit on the layer object itself, while the remaining values
        ' come from its nested soil object.
        row("LayerID") = GetSafeIntValue(layer, "layer_id")
        row("TopElevation") = GetSafeDoubleValue(layer, "top_elevation")

        ' Handle soil data element
        Dim soil As JsonElement
        ' Without a soil object, every soil column stays DBNull and only the key, type, id and
        ' elevation columns are filled.
        If layer.TryGetProperty("soil", soil) Then
            row("SoilName") = GetSafeStringValue(soil, "name")
            row("Description") = GetSafeStringValue(soil, "description")
            row("SoilType") = GetSafeIntValue(soil, "soil_type")
            row("SoilTypeName") = GetSafeStringValue(soil, "soil_type_name")
            row("UnitWeightTotal") = GetSafeDoubleValue(soil, "unit_weight_total")
            row("UnitWeightDry") = GetSafeDoubleValue(soil, "unit_weight_dry")
            row("PYModel") = GetSafeIntValue(soil, "py_model")
            row("PYModelName") = GetSafeStringValue(soil, "py_model_name")

            ' Process strength parameters - direct property access
            Dim strengthParams As JsonElement
            ' Strength, elasticity and permeability are optional sub-objects. Each missing group
            ' leaves its own columns DBNull without affecting the others.
            If soil.TryGetProperty("strength_parameters", strengthParams) Then
                row("FrictionAngle") = GetSafeDoubleValue(strengthParams, "friction_angle")
                row("DilatancyAngle") = GetSafeDoubleValue(strengthParams, "dilatancy_angle")
                row("Cohesion") = GetSafeDoubleValue(strengthParams, "cohesion")
                row("UndrainedShearStrength") = GetSafeDoubleValue(strengthParams, "undrained_shear_strength")
                row("OCR") = GetSafeDoubleValue(strengthParams, "ocr")
            End If

            ' Process elasticity parameters - direct property access
            Dim elasticityParams As JsonElement
            If soil.TryGetProperty("elasticity_parameters", elasticityParams) Then
                row("YoungsModulus") = GetSafeDoubleValue(elasticityParams, "youngs_modulus")
                row("PoissonsRatio") = GetSafeDoubleValue(elasticityParams, "poissons_ratio")
                row("HyperbolicFactor") = GetSafeDoubleValue(elasticityParams, "hyperbolic_factor")
                row("ReferenceStress") = GetSafeDoubleValue(elasticityParams, "reference_stress")
            End If

            ' Process permeability - direct property access
            Dim permeability As JsonElement
            If soil.TryGetProperty("permeability", permeability) Then
                row("HorizontalPermeability") = GetSafeDoubleValue(permeability, "horizontal_permeability")
                row("VerticalPermeability") = GetSafeDoubleValue(permeability, "vertical_permeability")
            End If
        End If

        ' The row is appended here, so callers do not add it themselves.
        dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Extracts load test metadata for axial and lateral load tests
    ''' </summary>
    Private Shared Function ExtractLoadTestData(root As JsonElement) As DataTable
        ' LoadTests gets one row per test object, not per stage. A stage with both an axial and a
        ' lateral test gives two rows, with the axial row added first.
        Dim loadTestsDT As New DataTable("LoadTests")
        loadTestsDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        loadTestsDT.Columns.Add("CaseID", GetType(String))
        loadTestsDT.Columns.Add("StageName", GetType(String))
        loadTestsDT.Columns.Add("TestName", GetType(String))
        loadTestsDT.Columns.Add("TestDate", GetType(String))
        loadTestsDT.Columns.Add("TestType", GetType(Integer))
        loadTestsDT.Columns.Add("TestTypeCode", GetType(String))
        loadTestsDT.Columns.Add("TestTypeDescription", GetType(String))
        loadTestsDT.Columns.Add("IsTensionTest", GetType(Boolean))
        loadTestsDT.Columns.Add("IsLateralLoadTest", GetType(Boolean))
        loadTestsDT.Columns.Add("MaxLoad", GetType(Double))
        loadTestsDT.Columns.Add("MaxDisplacement", GetType(Double))
        loadTestsDT.Columns.Add("DisplacementAtMaxLoad", GetType(Double))
        loadTestsDT.Columns.Add("InitialStiffness", GetType(Double))
        loadTestsDT.Columns.Add("FitnessRatioInitial", GetType(Double))
        loadTestsDT.Columns.Add("FitnessRatioFitted", GetType(Double))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        ' Process each stage for load tests - direct property access
                        Dim stagesArray As JsonElement
                        If pile.TryGetProperty("stages", stagesArray) Then
                            For Each stage In stagesArray.EnumerateArray()
                                ' The stage name comes from the key "Stage" and is "" when absent.
                                ' The same read is repeated in the curve, stage and settlement
                                ' extractors, so StageName values match across tables.
                                Dim stageName As String = GetSafeStringValue(stage, "Stage")

                                ' Process axial_load_test if it exists
                                Dim axialLoadTest As JsonElement
                                ' Each test key is checked separately, so a stage with neither
                                ' test adds no rows.
                                If stage.TryGetProperty("axial_load_test", axialLoadTest) Then
                                    AddLoadTestRow(loadTestsDT, axialLoadTest, caseID, stageName, "Axial", stage, sectionIndex)
                                End If

                                ' Process lateral_load_test if it exists
                                Dim lateralLoadTest As JsonElement
                                If stage.TryGetProperty("lateral_load_test", lateralLoadTest) Then
                                    AddLoadTestRow(loadTestsDT, lateralLoadTest, caseID, stageName, "Lateral", stage, sectionIndex)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        Return loadTestsDT
    End Function

    ''' <summary>
    ''' Helper function to add a load test row to the table
    ''' </summary>
    Private Shared Sub AddLoadTestRow(dt As DataTable, loadTest As JsonElement, caseID As String,
                                   stageName As String, testCategory As String, stage As JsonElement, sectionIndex As Integer)
        ' Identity, date and test-type fields come from the test object itself. The tension and
        ' lateral flags are read from the JSON and are not inferred from which stage key held the
        ' test.
        Dim row As DataRow = dt.NewRow()

        row("DesignSectionIndex") = sectionIndex
        row("CaseID") = caseID
        row("StageName") = stageName
        row("TestName") = GetSafeStringValue(loadTest, "name")
        row("TestDate") = GetSafeStringValue(loadTest, "date")
        row("TestType") = GetSafeIntValue(loadTest, "test_type")
        row("TestTypeCode") = GetSafeStringValue(loadTest, "test_type_code")
        row("TestTypeDescription") = GetSafeStringValue(loadTest, "test_type_description")
        row("IsTensionTest") = GetSafeBoolValue(loadTest, "is_tension_test")
        row("IsLateralLoadTest") = GetSafeBoolValue(loadTest, "is_lateral_load_test")

        ' Process statistics if present - direct property access
        Dim statistics As JsonElement
        ' Without a statistics object, the four statistic columns stay DBNull.
        If loadTest.TryGetProperty("statistics", statistics) Then
            row("MaxLoad") = GetSafeDoubleValue(statistics, "max_load")
            row("MaxDisplacement") = GetSafeDoubleValue(statistics, "max_displacement")
            row("DisplacementAtMaxLoad") = GetSafeDoubleValue(statistics, "displacement_at_max_load")
            row("InitialStiffness") = GetSafeDoubleValue(statistics, "initial_stiffness")
        End If

        ' Add fitness ratios from stage level
        row("FitnessRatioInitial") = GetSafeDoubleValue(stage, "Fittness_Ratio_Measured_To_Predicted_AxialResponse")
        ' Both fitness ratios are read from the enclosing stage, not from the test object, so the
        ' axial and lateral rows of the same stage carry identical ratio values. A missing ratio
        ' gives NaN.
        row("FitnessRatioFitted") = GetSafeDoubleValue(stage, "Fittness_Ratio_Measured_To_Predicted_AxialResponse_WithRevisedParamaters")

        dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Extracts load-displacement curve data from both load test and settlement results
    ''' </summary>
    Private Shared Function ExtractLoadDisplacementData(root As JsonElement) As DataTable
        ' LoadDisplacementCurves is in long format: one row per curve point, identified by
        ' section, case, stage, source label and point position.
        Dim curvesDT As New DataTable("LoadDisplacementCurves")
        curvesDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        curvesDT.Columns.Add("CaseID", GetType(String))
        curvesDT.Columns.Add("StageName", GetType(String))
        curvesDT.Columns.Add("DataSource", GetType(String)) ' "LoadTest", "Settlement" or "Lateral"
        curvesDT.Columns.Add("PointIndex", GetType(Integer))
        curvesDT.Columns.Add("Load", GetType(Double))
        curvesDT.Columns.Add("Displacement", GetType(Double))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        Dim stagesArray As JsonElement
                        If pile.TryGetProperty("stages", stagesArray) Then
                            For Each stage In stagesArray.EnumerateArray()
                                Dim stageName As String = GetSafeStringValue(stage, "Stage")

                                ' Extract from axial_load_test if it exists
                                Dim axialLoadTest As JsonElement
                                ' Within a stage, points are appended in a fixed order: axial load
                                ' test, then settlement results, then lateral results. Only
                                ' lateral_results feed the "Lateral" curve; the lateral_load_test
                                ' object is not read here.
                                If stage.TryGetProperty("axial_load_test", axialLoadTest) Then
                                    ExtractCurveData(curvesDT, axialLoadTest, caseID, stageName, "LoadTest", sectionIndex)
                                End If

                                ' Extract from settlement_results if it exists
                                Dim settlementResults As JsonElement
                                If stage.TryGetProperty("settlement_results", settlementResults) Then
                                    ExtractCurveData(curvesDT, settlementResults, caseID, stageName, "Settlement", sectionIndex)
                                End If

                                ' Extract from lateral_results if it exists
                                Dim lateralResults As JsonElement
                                If stage.TryGetProperty("lateral_results", lateralResults) Then
                                    ExtractCurveData(curvesDT, lateralResults, caseID, stageName, "Lateral", sectionIndex)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        Return curvesDT
    End Function

    ''' <summary>
    ''' Helper to extract curve data from any element with load_displacement_data
    ''' </summary>
    Private Shared Sub ExtractCurveData(dt As DataTable, element As JsonElement, caseID As String,
                                    stageName As String, dataSource As String, sectionIndex As Integer)
        ' Look for load_displacement_data array - direct property access
        Dim loadDispArray As JsonElement
        ' An element without load_displacement_data adds nothing. pointIndex restarts at 0 for
        ' each source element and follows array position. Points missing load or displacement are
        ' still kept, with NaN, unlike ProcessSettlementCurveData, which drops them.
        If element.TryGetProperty("load_displacement_data", loadDispArray) Then
            Dim pointIndex As Integer = 0
            For Each point In loadDispArray.EnumerateArray()
                Dim dataRow As DataRow = dt.NewRow()

                dataRow("DesignSectionIndex") = sectionIndex
                dataRow("CaseID") = caseID
                dataRow("StageName") = stageName
                dataRow("DataSource") = dataSource
                dataRow("PointIndex") = pointIndex
                dataRow("Load") = GetSafeDoubleValue(point, "load")
                dataRow("Displacement") = GetSafeDoubleValue(point, "displacement")

                dt.Rows.Add(dataRow)
                ' The index advances for every array element, so it always matches the point's
                ' position in the JSON array.
                pointIndex += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Extracts stage information
    ''' </summary>
    Private Shared Function ExtractStagesData(root As JsonElement) As DataTable
        ' Stages gets one row per stage object of every pile, with flags telling which result
        ' blocks that stage holds.
        Dim stagesDT As New DataTable("Stages")
        stagesDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        stagesDT.Columns.Add("CaseID", GetType(String))
        stagesDT.Columns.Add("StageName", GetType(String))
        stagesDT.Columns.Add("GroundElevation", GetType(Double))
        stagesDT.Columns.Add("GroundwaterElevation", GetType(Double))
        stagesDT.Columns.Add("PileHeadFixity", GetType(String))
        stagesDT.Columns.Add("HasLoadTest", GetType(Boolean))
        stagesDT.Columns.Add("HasSettlementResults", GetType(Boolean))
        stagesDT.Columns.Add("HasLateralResults", GetType(Boolean))
        stagesDT.Columns.Add("HasFittedParameters", GetType(Boolean))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        Dim stagesArray As JsonElement
                        If pile.TryGetProperty("stages", stagesArray) Then
                            For Each stage In stagesArray.EnumerateArray()
                                Dim stageRow As DataRow = stagesDT.NewRow()

                                stageRow("DesignSectionIndex") = sectionIndex
                                stageRow("CaseID") = caseID
                                stageRow("StageName") = GetSafeStringValue(stage, "Stage")
                                ' Ground elevation is read from the stage key "Ground_elevation"
                                ' exactly as spelled. It is NaN when missing or not a number.
                                stageRow("GroundElevation") = GetSafeDoubleValue(stage, "Ground_elevation")
                                stageRow("PileHeadFixity") = GetSafeStringValue(stage, "pile_head_fixity")

                                ' Extract groundwater information using direct property access
                                Dim groundwater As JsonElement
                                ' Without a groundwater object the elevation stays DBNull. If the
                                ' object exists but has no numeric elevation, the value is NaN.
                                If stage.TryGetProperty("groundwater", groundwater) Then
                                    stageRow("GroundwaterElevation") = GetSafeDoubleValue(groundwater, "elevation")
                                End If

                                ' Mark presence of various result types
                                Dim isPresent As JsonElement
                                ' Each flag only tests whether the key exists on the stage; its
                                ' value, even JSON null, is ignored. isPresent just receives the
                                ' unused out value.
                                stageRow("HasLoadTest") = stage.TryGetProperty("axial_load_test", isPresent)
                                stageRow("HasSettlementResults") = stage.TryGetProperty("settlement_results", isPresent)
                                stageRow("HasLateralResults") = stage.TryGetProperty("lateral_results", isPresent)
                                ' This flag checks the stage object itself, not the pile's
                                ' updated_parameters, where ExtractFittedSoilData looks.
                                stageRow("HasFittedParameters") = stage.TryGetProperty("fitted_soil_profile", isPresent)

                                stagesDT.Rows.Add(stageRow)
                            Next
                        End If
                    Next
                End If
            Next
        End If

        Return stagesDT
    End Function

    ''' <summary>
    ''' Extracts settlement results data
    ''' </summary>
    Private Shared Function ExtractSettlementData(root As JsonElement) As DataTable
        ' SettlementResults gets one row per stage that has settlement_results. Stages without
        ' that key add no row.
        Dim settlementDT As New DataTable("SettlementResults")
        settlementDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        settlementDT.Columns.Add("CaseID", GetType(String))
        settlementDT.Columns.Add("StageName", GetType(String))
        settlementDT.Columns.Add("Source", GetType(String))
        settlementDT.Columns.Add("MaxLoad", GetType(Double))
        settlementDT.Columns.Add("MaxDisplacement", GetType(Double))
        settlementDT.Columns.Add("DisplacementAtMaxLoad", GetType(Double))
        settlementDT.Columns.Add("LoadAt1cm", GetType(Double))
        settlementDT.Columns.Add("LoadAt2cm", GetType(Double))
        settlementDT.Columns.Add("LoadAt5cm", GetType(Double))
        settlementDT.Columns.Add("LoadAt10cm", GetType(Double))
        settlementDT.Columns.Add("InitialStiffness", GetType(Double))
        settlementDT.Columns.Add("TotalCurvePoints", GetType(Integer))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim caseID As String = GetSafeStringValue(pile, "case_id")

                        Dim stagesArray As JsonElement
                        If pile.TryGetProperty("stages", stagesArray) Then
                            For Each stage In stagesArray.EnumerateArray()
                                Dim stageName As String = GetSafeStringValue(stage, "Stage")

                                ' Extract settlement results if present
                                Dim settlementResults As JsonElement
                                If stage.TryGetProperty("settlement_results", settlementResults) Then
                                    Dim settlementRow As DataRow = settlementDT.NewRow()

                                    ' Basic information
                                    settlementRow("DesignSectionIndex") = sectionIndex
                                    settlementRow("CaseID") = caseID
                                    settlementRow("StageName") = stageName
                                    ' Source is copied as a string, or "" if absent or not a
                                    ' string.
                                    settlementRow("Source") = GetSafeStringValue(settlementResults, "source")

                                    ' Process statistics if they exist
                                    Dim statistics As JsonElement
                                    ' Stored statistics are written first. When a curve follows,
                                    ' they act only as a fallback.
                                    If settlementResults.TryGetProperty("statistics", statistics) Then
                                        settlementRow("MaxLoad") = GetSafeDoubleValue(statistics, "max_load")
                                        settlementRow("MaxDisplacement") = GetSafeDoubleValue(statistics, "max_displacement")
                                        settlementRow("DisplacementAtMaxLoad") = GetSafeDoubleValue(statistics, "displacement_at_max_load")
                                    End If

                                    ' Calculate interpolated values from load-displacement data
                                    Dim loadDispData As JsonElement
                                    If settlementResults.TryGetProperty("load_displacement_data", loadDispData) Then
                                        ' When a load-displacement curve exists, the computed
                                        ' values overwrite the stored MaxLoad, MaxDisplacement and
                                        ' DisplacementAtMaxLoad. For example, a stored max_load of
                                        ' 500 gives way to 480 if the curve's largest load is 480.
                                        ' Without a curve, the LoadAt, stiffness and point-count
                                        ' columns stay DBNull.
                                        Dim stats = ProcessSettlementCurveData(loadDispData)

                                        ' Store calculated values
                                        settlementRow("MaxLoad") = stats.MaxLoad
                                        settlementRow("MaxDisplacement") = stats.MaxDisplacement
                                        settlementRow("DisplacementAtMaxLoad") = stats.DisplacementAtMaxLoad
                                        settlementRow("LoadAt1cm") = stats.LoadAt1cm
                                        settlementRow("LoadAt2cm") = stats.LoadAt2cm
                                        settlementRow("LoadAt5cm") = stats.LoadAt5cm
                                        settlementRow("LoadAt10cm") = stats.LoadAt10cm
                                        settlementRow("InitialStiffness") = stats.InitialStiffness
                                        ' The point count includes only points whose load and
                                        ' displacement were both numeric.
                                        settlementRow("TotalCurvePoints") = stats.TotalPoints
                                    End If

                                    ' The row is added whether or not statistics or a curve were
                                    ' found.
                                    settlementDT.Rows.Add(settlementRow)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        Return settlementDT
    End Function

    ''' <summary>
    ''' Processes the settlement curve data to calculate statistics
    ''' </summary>
    Private Shared Function ProcessSettlementCurveData(curveData As JsonElement) As SettlementStatistics
        ' Initialize statistics object
        Dim stats As New SettlementStatistics()

        ' Gather data points
        Dim dataPoints As New List(Of Tuple(Of Double, Double))()

        ' All statistics start as NaN and the point count as 0, so a curve with no usable points
        ' leaves NaN in every statistic column and 0 in the count.
        For Each point In curveData.EnumerateArray()
            Dim load As Double = GetSafeDoubleValue(point, "load")
            Dim disp As Double = GetSafeDoubleValue(point, "displacement")

            ' GetSafeDoubleValue returns NaN for a missing or non-numeric value, so this drops any
            ' point lacking a usable load or displacement.
            If Not Double.IsNaN(load) AndAlso Not Double.IsNaN(disp) Then
                dataPoints.Add(Tuple.Create(load, disp))
            End If
        Next

        ' For example, five points where one has no displacement give a count of 4.
        stats.TotalPoints = dataPoints.Count

        ' If we have valid data points, calculate statistics
        If dataPoints.Count > 0 Then
            ' Sort by displacement for interpolation
            Dim sortedByDisp = dataPoints.OrderBy(Function(p) p.Item2).ToList()

            ' Calculate basic statistics
            stats.MaxLoad = dataPoints.Max(Function(p) p.Item1)
            ' The maximum load and maximum displacement are taken independently and may come from
            ' different points. For (100 load, 0.02 displacement) and (90, 0.05), MaxLoad is 100
            ' and MaxDisplacement is 0.05.
            stats.MaxDisplacement = dataPoints.Max(Function(p) p.Item2)

            ' Find displacement at max load
            Dim maxLoadPoint = dataPoints.FirstOrDefault(Function(p) Math.Abs(p.Item1 - stats.MaxLoad) < 0.001)
            ' The maximum-load point always matches itself, so a point is always found. The first
            ' match in original array order wins, within a tolerance of 0.001. If (99.9995, 0.01)
            ' comes before (100, 0.02), the displacement stored is 0.01.
            If maxLoadPoint IsNot Nothing Then
                stats.DisplacementAtMaxLoad = maxLoadPoint.Item2
            End If

            ' Calculate displacement-based loads
            stats.LoadAt1cm = InterpolateLoadAtDisplacement(dataPoints, 0.01)
            ' The targets 0.01, 0.02, 0.05 and 0.1 are used in the curve's own displacement units
            ' with no conversion. Each call returns the end load when the target lies outside the
            ' curve.
            stats.LoadAt2cm = InterpolateLoadAtDisplacement(dataPoints, 0.02)
            stats.LoadAt5cm = InterpolateLoadAtDisplacement(dataPoints, 0.05)
            stats.LoadAt10cm = InterpolateLoadAtDisplacement(dataPoints, 0.1)

            ' Calculate initial stiffness (if we have at least 2 points)
            If sortedByDisp.Count >= 2 Then
                ' Using first two points in curve
                Dim p1 = sortedByDisp(0)
                ' Initial stiffness is the slope between the two smallest-displacement points. For
                ' (0, 0) and (50, 0.005), it is (50 − 0) / (0.005 − 0) = 10000.
                Dim p2 = sortedByDisp(1)

                ' If those two displacements differ by no more than 1e-6, as with two readings at
                ' zero, the stiffness stays NaN.
                If Math.Abs(p2.Item2 - p1.Item2) > 0.000001 Then ' Avoid division by zero
                    stats.InitialStiffness = (p2.Item1 - p1.Item1) / (p2.Item2 - p1.Item2)
                End If
            End If
        End If

        Return stats
    End Function

    ''' <summary>
    ''' Interpolates load at a given displacement value
    ''' </summary>
    Private Shared Function InterpolateLoadAtDisplacement(points As List(Of Tuple(Of Double, Double)), targetDisplacement As Double) As Double
        ' Sort points by displacement
        Dim sortedPoints = points.OrderBy(Function(p) p.Item2).ToList()

        ' Check if target displacement is within range
        For i As Integer = 0 To sortedPoints.Count - 2
            ' The method works on its own copy sorted by displacement, so the caller's order does
            ' not matter. OrderBy keeps equal displacements in their input order. The first
            ' adjacent pair that brackets the target decides the result. When a pair's two
            ' displacements are within 1e-6 of each other, the earlier point's load is returned.
            Dim p1 = sortedPoints(i)
            Dim p2 = sortedPoints(i + 1)

            ' Check if target displacement is between these two points
            If targetDisplacement >= p1.Item2 AndAlso targetDisplacement <= p2.Item2 Then
                ' Avoid division by zero
                If Math.Abs(p2.Item2 - p1.Item2) > 0.000001 Then
                    ' Interpolate load
                    Dim t = (targetDisplacement - p1.Item2) / (p2.Item2 - p1.Item2)
                    ' This is linear interpolation. For points (0, 0) and (100, 0.02) and a target
                    ' of 0.01: t = (0.01 − 0) / (0.02 − 0) = 0.5, giving a load of 0 + 0.5 × 100 =
                    ' 50.
                    Return p1.Item1 + t * (p2.Item1 - p1.Item1)
                Else
                    ' If displacements are essentially the same, use the first point's load
                    Return p1.Item1
                End If
            End If
        Next

        ' If we get here, the target displacement is outside the range of our data
        If sortedPoints.Count > 0 Then
            ' Outside the data range the result is clamped. A target below the smallest
            ' displacement returns the first load, and one above the largest returns the last
            ' load; for a curve ending at (300, 0.03), a target of 0.05 gives 300. A single point
            ' always returns its own load. An empty list falls through to NaN, which the caller in
            ' this file never passes.
            If targetDisplacement <= sortedPoints.First().Item2 Then
                Return sortedPoints.First().Item1
            ElseIf targetDisplacement >= sortedPoints.Last().Item2 Then
                Return sortedPoints.Last().Item1
            End If
        End If

        ' No valid data
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Extracts analysis results data
    ''' </summary>
    Private Shared Function ExtractAnalysisResultsData(root As JsonElement) As DataTable
        ' AnalysisResults gets exactly one row per pile, whether or not that pile has
        ' analysis_results.
        Dim resultsDT As New DataTable("AnalysisResults")
        resultsDT.Columns.Add("DesignSectionIndex", GetType(Integer))
        resultsDT.Columns.Add("CaseID", GetType(String))
        resultsDT.Columns.Add("DesignCompressionCapacity", GetType(Double))
        resultsDT.Columns.Add("DesignTensionCapacity", GetType(Double))
        resultsDT.Columns.Add("UtilizationCompression", GetType(Double))
        resultsDT.Columns.Add("UtilizationTension", GetType(Double))
        resultsDT.Columns.Add("CriticalCompressionStage", GetType(Integer))
        resultsDT.Columns.Add("CriticalTensionStage", GetType(Integer))

        Dim designSections As JsonElement
        If root.TryGetProperty("design_sections", designSections) Then
            For Each section In designSections.EnumerateArray()
                Dim sectionIndex As Integer = GetSafeIntValue(section, "design_section_index")

                Dim pilesArray As JsonElement
                If section.TryGetProperty("piles", pilesArray) Then
                    For Each pile In pilesArray.EnumerateArray()
                        Dim resultRow As DataRow = resultsDT.NewRow()

                        ' Basic information
                        resultRow("DesignSectionIndex") = sectionIndex
                        ' The case id is read directly here rather than kept in a loop variable,
                        ' but it gives the same value the other tables use.
                        resultRow("CaseID") = GetSafeStringValue(pile, "case_id")

                        ' Extract analysis results using direct property access
                        Dim analysisResults As JsonElement
                        ' Without analysis_results, every capacity, utilization and critical-stage
                        ' column stays DBNull.
                        If pile.TryGetProperty("analysis_results", analysisResults) Then
                            ' Extract computed capacities
                            Dim computedCapacities As JsonElement
                            If analysisResults.TryGetProperty("computed_capacities", computedCapacities) Then
                                resultRow("DesignCompressionCapacity") = GetSafeDoubleValue(computedCapacities, "design_compression_capacity")
                                resultRow("DesignTensionCapacity") = GetSafeDoubleValue(computedCapacities, "design_tension_capacity")
                                resultRow("UtilizationCompression") = GetSafeDoubleValue(computedCapacities, "utilization_compression")
                                resultRow("UtilizationTension") = GetSafeDoubleValue(computedCapacities, "utilization_tension")
                            End If

                            Dim criticalStages As JsonElement
                            ' Critical stages are stored as integers, with -1 when missing or not
                            ' an integer number.
                            If analysisResults.TryGetProperty("critical_stages", criticalStages) Then
                                resultRow("CriticalCompressionStage") = GetSafeIntValue(criticalStages, "critical_compression_stage")
                                resultRow("CriticalTensionStage") = GetSafeIntValue(criticalStages, "critical_tension_stage")
                            End If
                        End If

                        ' The row is added even if only its key columns were filled.
                        resultsDT.Rows.Add(resultRow)
                    Next
                End If
            Next
        End If

        Return resultsDT
    End Function

    ''' <summary>
    ''' Safely extracts string values from JsonElement
    ''' </summary>
    Private Shared Function GetSafeStringValue(element As JsonElement, Optional propertyName As String = "") As String
        ' Returns "" for a missing key, JSON null, numbers, booleans, objects and arrays; only
        ' JSON strings pass through. With no property name it reads the element itself, but every
        ' call in this file passes a name.
        Try
            If String.IsNullOrEmpty(propertyName) Then
                ' When no property name supplied, assume the current element IS the string
                Return If(element.ValueKind = JsonValueKind.String, element.GetString(), "")
            Else
                ' When checking a property, use TryGetProperty
                Dim value As JsonElement
                ' TryGetProperty throws InvalidOperationException when the element is not a JSON
                ' object. The Catch turns that into "" as well.
                If element.TryGetProperty(propertyName, value) Then
                    Return If(value.ValueKind = JsonValueKind.String, value.GetString(), "")
                End If
            End If
            Return ""
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Safely extracts double values from JsonElement
    ''' </summary>
    Private Shared Function GetSafeDoubleValue(element As JsonElement, propertyName As String) As Double
        ' NaN is the default for a missing key or a non-numeric value. A quoted number such as
        ' "12.5" has kind String and also gives NaN. Any exception, including calling
        ' TryGetProperty on a non-object, is caught and also gives NaN.
        Try
            Dim value As JsonElement
            ' Make sure we're checking if the value kind is Number before calling GetDouble()
            If element.TryGetProperty(propertyName, value) AndAlso value.ValueKind = JsonValueKind.Number Then
                Return value.GetDouble()
            Else
                Return Double.NaN
            End If
        Catch
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Safely extracts int values from JsonElement
    ''' </summary>
    Private Shared Function GetSafeIntValue(element As JsonElement, propertyName As String) As Integer
        ' -1 is the default for a missing key or a non-number. GetInt32 throws for numbers that
        ' are not whole or do not fit an Int32, such as 2.5 or 3000000000, and the Catch turns
        ' those into -1 as well. A genuine -1 in the JSON cannot be told apart from these
        ' defaults.
        Try
            Dim value As JsonElement
            ' Make sure we're checking if the value kind is Number before calling GetInt32()
            If element.TryGetProperty(propertyName, value) AndAlso value.ValueKind = JsonValueKind.Number Then
                Return value.GetInt32()
            Else
                Return -1
            End If
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Safely extracts boolean values from JsonElement
    ''' </summary>
    Private Shared Function GetSafeBoolValue(element As JsonElement, propertyName As String) As Boolean
        ' Only JSON true gives True. A missing key, false, null, the string "true", a number or a
        ' non-object element all give False.
        Try
            Dim value As JsonElement
            If element.TryGetProperty(propertyName, value) Then
                If value.ValueKind = JsonValueKind.True Then
                    Return True
                ElseIf value.ValueKind = JsonValueKind.False Then
                    Return False
                Else
                    Return False ' Default for non-boolean values
                End If
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Utility function to export all data tables to CSV files
    ''' </summary>
    Public Shared Sub ExportTablesToCSV(tables As Dictionary(Of String, DataTable), outputDirectory As String)
        ' Writes one file per table, named after its dictionary key plus ".csv". The directory is
        ' not created here, and an existing file with the same name is overwritten.
        For Each kvp In tables
            Dim tableName As String = kvp.Key
            Dim dataTable As DataTable = kvp.Value

            ' Tables with no rows are skipped entirely, so no header-only file is written. The
            ' Projects table always has a row, so it is always written.
            If dataTable.Rows.Count > 0 Then
                ' The file name comes from the dictionary key, not from DataTable.TableName. For
                ' dictionaries built by FlattenDaldaDexJSON, the two are the same.
                Dim outputPath As String = System.IO.Path.Combine(outputDirectory, $"{tableName}.csv")
                ExportDataTableToCSV(dataTable, outputPath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Exports a data table to CSV file
    ''' </summary>
    Public Shared Sub ExportDataTableToCSV(dt As DataTable, filePath As String)
        ' StreamWriter with only a path creates or overwrites the file and writes UTF-8. Using
        ' closes the file even if a write throws.
        Using writer As New System.IO.StreamWriter(filePath)
            ' Write header row
            Dim headers As String() = dt.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName).ToArray()
            ' Header names are written without quotes, which only works as long as column names
            ' contain no commas or quotes, as holds for every column defined in this class.
            writer.WriteLine(String.Join(",", headers))

            ' Write data rows
            For Each row As DataRow In dt.Rows
                ' Every value is wrapped in quotes with embedded quotes doubled: He said "hi"
                ' becomes "He said ""hi""". DBNull becomes an empty quoted field, NaN becomes
                ' "NaN", and doubles are formatted using the current culture, so the decimal
                ' separator can vary by machine.
                Dim fields As String() = row.ItemArray.Select(Function(field) $"""{field.ToString().Replace("""", """""")}""").ToArray()
                ' Fields follow the table's column order, so each data line lines up with the
                ' header.
                writer.WriteLine(String.Join(",", fields))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Utility class to store settlement/displacement statistics
    ''' </summary>
    Private Class SettlementStatistics
        ''' <summary>Maximum load value in the curve</summary>
        Public Property MaxLoad As Double = Double.NaN

        ''' <summary>Maximum displacement value in the curve</summary>
        Public Property MaxDisplacement As Double = Double.NaN

        ''' <summary>Displacement value at maximum load</summary>
        Public Property DisplacementAtMaxLoad As Double = Double.NaN

        ''' <summary>Load at 1cm displacement</summary>
        Public Property LoadAt1cm As Double = Double.NaN

        ''' <summary>Load at 2cm displacement</summary>
        Public Property LoadAt2cm As Double = Double.NaN

        ''' <summary>Load at 5cm displacement</summary>
        Public Property LoadAt5cm As Double = Double.NaN

        ''' <summary>Load at 10cm displacement</summary>
        Public Property LoadAt10cm As Double = Double.NaN

        ''' <summary>Initial stiffness</summary>
        Public Property InitialStiffness As Double = Double.NaN

        ''' <summary>Total number of data points in the curve</summary>
        Public Property TotalPoints As Integer = 0
    End Class

End Class
