Imports HelixPile.MOD_ImportFHWAdatabase

Partial Module MOD_ImportFHWAdatabase

    ''' <summary>
    ''' Handles unit conversion for FHWA NHI deep foundations database
    ''' FHWA stores all data as SI base units but displays them in imperial units in Access GUI
    ''' This converter reads the actual stored units and field definitions from the database
    ''' </summary>
    Partial Public Class FHWAUnitConverter

#Region "FHWA Unit Conversion"

        ' Unit conversion mapping from any unit to SI base unit

        ' Target working units (metric)

        ' Field unit information from the database

        ''' <summary>
        ''' Structure to hold FHWA field unit information read from database
        ''' </summary>
        Public Structure FHWAFieldUnit
            Public TableName As String          ' e.g., "tbl_Loads"
            Public FieldName As String          ' e.g., "Diameter" 
            Public UnitCategory As String       ' e.g., "SmallLength"
            Public ShouldConvert As Boolean     ' Should this field be converted to metric?
            ''' <summary>
            ''' An empty StoredUnit makes ConvertToDaldaDexMetric return the value as stored.
            ''' </summary>
            Public StoredUnit As String        ' Actual unit stored in database (empty if should not convert)
            Public EnglishUnit As String       ' FHWA's English display unit
            Public EnglishDigits As Integer    ' FHWA's English precision
            Public MetricUnit As String        ' FHWA's metric display unit  
            Public MetricDigits As Integer     ' FHWA's metric precision
        End Structure

        ''' <summary>
        ''' Maps an FHWA unit category and field name to a quantity type for metric conversion
        ''' </summary>
        ''' <param name="unitCategory">FHWA unit category of the field</param>
        ''' <param name="fieldName">Field name in the table</param>
        ''' <returns>The quantity type or "Unknown"</returns>
        Private Shared Function GetDaldaDexQuantityType(unitCategory As String, fieldName As String) As String
            ' Throws if unitCategory or fieldName is Nothing. The returned strings must match the
            ' Case labels in ConvertToDaldaDexMetric exactly, or they fall through to the
            ' TargetUnits lookup.
            Select Case unitCategory.ToLower()
                Case "pressure, stress", "modulus"
                    ' Material properties use MPa, soil stresses use kPa
                    If fieldName.ToLower().Contains("concrete") OrElse fieldName.ToLower().Contains("steel") OrElse fieldName.ToLower().Contains("reinforcement") OrElse fieldName.ToLower().Contains("timber") OrElse fieldName.ToLower().Contains("modulus") Then
                        Return "MaterialStress"
                    End If
                    Return "Stress"
                Case "length"
                    ' Small deformations use cm
                    If fieldName.ToLower().Contains("displacement") OrElse fieldName.ToLower().Contains("settlement") Then
                        Return "SmallLength"
                    End If
                    Return "Length"
                Case "force"
                    Return "Force"
                Case "area"
                    Return "Area"
                Case "unit weight", "density"
                    Return "Density"
                Case "mass/length"
                    Return "Mass/Length"
                Case Else
                    Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Converts a value from FHWA stored units to metric units based on database field definitions
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="fromUnit">The unit of the input value (must be actual stored unit from database)</param>
        ''' <param name="quantityType">The type of quantity for appropriate target unit (for fallback)</param>
        ''' <returns>The converted value or original value if conversion fails</returns>
        Public Shared Function ConvertToDaldaDexMetric(value As Double?, fromUnit As String, quantityType As String) As Double?
            ' Null passes through as null, zero needs no scaling, and an empty unit (StoredUnit
            ' for fields that are not converted) leaves the value as stored.
            If Not value.HasValue OrElse value.Value = 0 OrElse String.IsNullOrEmpty(fromUnit) Then
                Return value
            End If

            Try
                Dim cleanFromUnit As String = CleanUnitString(fromUnit)
                Dim targetUnit As String = ""
                Dim siValue As Double
                Dim resultValue As Double

                ' Handle different unit categories
                Select Case quantityType

                    Case "MaterialStress"

                        targetUnit = "MPa"

                    Case "Stress"

                        targetUnit = "kPa"

                    Case "SmallLength"

                        targetUnit = "cm"

                    Case "Length"

                        targetUnit = "m"

                    Case "Force"

                        targetUnit = "kN"

                    Case "Area"

                        targetUnit = "m2"

                    Case "Density"

                        ' Density and mass/length skip the ConversionToSI round trip. Their
                        ' results come from fixed factors, in kN/m³ and kg/m respectively.
                        Return ConvertDensityToKNPerM3(value.Value, cleanFromUnit)

                    Case "Mass/Length"

                        Return ConvertMassPerLength(value.Value, cleanFromUnit)

                    Case Else

                        targetUnit = GetTargetUnit(quantityType)

                End Select

                ' Check if we have a conversion for the from unit
                If Not ConversionToSI.ContainsKey(cleanFromUnit) Then
                    ' An unrecognised source unit returns the input unchanged, so callers cannot
                    ' tell a converted value from an unconverted one.
                    Console.WriteLine($"Warning: Unknown unit '{cleanFromUnit}' for {quantityType}")
                    Return value
                End If

                ' Convert to SI first, then to target unit
                siValue = value.Value * ConversionToSI(cleanFromUnit)

                ' Convert to target unit
                If Not ConversionToSI.ContainsKey(targetUnit) Then
                    Console.WriteLine($"Warning: Unknown target unit '{targetUnit}' for {quantityType}")
                    ' When ConversionToSI has no key for the target unit (including the "unknown"
                    ' sentinel from GetTargetUnit), the caller gets the SI base value rather than
                    ' a value in the requested unit.
                    Return siValue
                End If

                ' Both factors are relative to one common base. For example, if "ft" maps to
                ' 0.3048 and "m" to 1, then 10 ft becomes 3.048 m.
                resultValue = siValue / ConversionToSI(targetUnit)
                Return resultValue

            Catch ex As Exception
                ' Any exception also returns the input unchanged. This includes the case where the
                ' shared tables have never been filled and are still Nothing.
                Console.WriteLine($"Error converting {value} from {fromUnit} to {quantityType}: {ex.Message}")
                Return value
            End Try
        End Function

        ''' <summary>
        ''' Specialized conversion for mass per length (weight per length)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to kg/m</returns>
        Private Shared Function ConvertMassPerLength(value As Double, fromUnit As String) As Double
            Select Case fromUnit.ToLower()
                Case "kg/m"
                    Return value ' Already in metric units (SI)
                Case "lbf/ft", "lb/ft"
                    ' Mass per length, not force per length. For example, 10 lb/ft gives about
                    ' 14.88 kg/m.
                    Return value * 1.48816 ' Convert lbf/ft to kg/m approximately
                Case Else
                    ' For other mass/length units, attempt to handle generically
                    Return value ' Assume already in kg/m or convert as needed
            End Select
        End Function

        ''' <summary>
        ''' Gets field unit information from the loaded FHWA data
        ''' </summary>
        ''' <param name="tableName">Database table name</param>
        ''' <param name="fieldName">Field name in the table</param>
        ''' <returns>Field unit information or Nothing if not found/loaded</returns>
        Public Shared Function GetFHWAFieldUnit(tableName As String, fieldName As String) As FHWAFieldUnit?

            ' The lookup key is "table.field". Whether matching ignores case depends on how
            ' FHWAFieldUnits was built.
            Dim key As String = $"{tableName}.{fieldName}"

            If FHWAFieldUnits.ContainsKey(key) Then
                Return FHWAFieldUnits(key)
            End If

            Return Nothing ' Field not found or not loaded

        End Function

        ''' <summary>
        ''' Checks if a field should be converted based on FHWA configuration
        ''' </summary>
        ''' <param name="tableName">Database table name</param>
        ''' <param name="fieldName">Field name in the table</param>
        ''' <returns>True if field should be converted to metric, false otherwise</returns>
        Public Shared Function ShouldConvertField(tableName As String, fieldName As String) As Boolean

            Dim fieldUnit As FHWAFieldUnit? = GetFHWAFieldUnit(tableName, fieldName)

            ' A field with no entry counts as not to be converted.
            Return If(fieldUnit?.ShouldConvert, False)

        End Function

        ''' <summary>
        ''' Converts density from common imperial units to metric
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to kN/m³ (metric)</returns>
        Private Shared Function ConvertDensityToKNPerM3(value As Double, fromUnit As String) As Double
            ' fromUnit arrives already cleaned and lower-cased, so variants such as "lb/ft^3" have
            ' been mapped to "lb/ft3" before this match.
            Select Case fromUnit.ToLower()
                Case "kg/m3"
                    ' Multiplies by g/1000. For example, 1000 kg/m³ gives 9.807 kN/m³.
                    Return value * 0.00980665 ' Convert kg/m³ to kN/m³ (g conversion)
                Case "lb/ft3", "pcf"
                    ' For example, 120 pcf gives about 18.85 kN/m³.
                    Return value * 0.157084511467 ' Convert lb/ft³ to kN/m³

                Case "kips/ft3"

                    ' One kip is 1000 lb, so this factor is 1000 times the pcf factor.
                    Return value * 157.084511467 ' Convert kips/ft³ to kN/m³

                Case "g/cm3"

                    ' For example, a density of 1 g/cm³ gives 9.807 kN/m³.
                    Return value * 9.80665 ' Convert g/cm³ to kN/m³

                Case Else

                    ' Try generic conversion using density units

                    If ConversionToSI.ContainsKey(fromUnit) Then

                        ' Treats the ConversionToSI factor as giving kg/m³, then applies the same
                        ' g/1000 factor as the kg/m3 case.
                        Return value * ConversionToSI(fromUnit) * 0.00980665

                    End If

                    ' Fallback

                    Return value

            End Select

        End Function

        ''' <summary>
        ''' Gets the standard target unit for a quantity type (metric)
        ''' </summary>
        ''' <param name="quantityType">The type of quantity</param>
        ''' <returns>The standard target unit (metric)</returns>
        Private Shared Function GetTargetUnit(quantityType As String) As String
            If TargetUnits.ContainsKey(quantityType) Then
                Return TargetUnits(quantityType)
            Else
                ' This sentinel has no special handling. It only leads to the SI-value return when
                ' ConversionToSI lacks the key.
                Return "unknown"
            End If
        End Function

        ''' <summary>
        ''' Cleans unit strings for consistent processing
        ''' </summary>
        ''' <param name="unit">Unit string to clean</param>
        ''' <returns>Cleaned unit string</returns>
        Private Shared Function CleanUnitString(unit As String) As String
            If String.IsNullOrEmpty(unit) Then Return ""

            ' Input is trimmed and lower-cased first, so every Case label below must be lower
            ' case. A few results are mixed case ("kN", "kPa", "MPa"), while an input such as
            ' "kpa" passes through as typed. ConversionToSI lookups therefore see both spellings.
            Dim result As String = unit.Trim().ToLower()

            ' Handle common unit variations
            Select Case result
                ' Imperial force to metric
                Case "pounds/foot^3" : Return "lb/ft3"

                Case "lbf/ft3", "lb/ft^3" : Return "lb/ft3"
                ' Inch-based pressure is normalised to "lbf/in2", but "pounds per square inch"
                ' becomes "psi". Both keys can reach ConversionToSI.
                Case "pounds/inch^2", "lbf/in^2", "lb/in^2" : Return "lbf/in2"
                Case "kilo pounds", "kip(f)", "kilopound", "kilopounds" : Return "kips"

                ' Imperial length to metric
                Case "feet", "foot" : Return "ft"
                Case "inches", "inch" : Return "in"
                Case "meters", "metre", "metres" : Return "m"
                Case "millimeters", "millimetre", "millimetres" : Return "mm"
                Case "centimeters", "centimetre", "centimetres" : Return "cm"

                ' Force units - normalize singular/plural
                Case "kilonewtons", "kilonewton" : Return "kN"
                Case "kilopascals", "kilopascal" : Return "kPa"
                Case "megapascals", "megapascal" : Return "MPa"

                Case "pounds per square inch" : Return "psi"
                Case "pounds per square foot" : Return "psf"
                Case "kips per square foot" : Return "ksf"
                Case "kips per square inch" : Return "ksi"
                Case Else : Return result
            End Select
        End Function

        ''' <summary>
        ''' Convenience method for length conversion to meters (SI base)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to meters</returns>
        Public Shared Function ConvertLengthToMeters(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "Length")
        End Function

        ''' <summary>
        ''' Convenience method for displacement conversion to cm (SI base for small deformations)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to cm</returns>
        Public Shared Function ConvertDisplacementToCm(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "SmallLength")
        End Function

        ''' <summary>
        ''' Convenience method for force conversion to kilonewtons (SI base)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to kN</returns>
        Public Shared Function ConvertForceToKN(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "Force")
        End Function

        ''' <summary>
        ''' Convenience method for stress conversion to kPa (metric working unit for soil)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to kPa</returns>
        Public Shared Function ConvertStressToKPa(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "Stress")
        End Function

        ''' <summary>
        ''' Convenience method for stress conversion to MPa (metric working unit for materials)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to MPa</returns>
        Public Shared Function ConvertStressToMPa(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "MaterialStress")
        End Function

        ''' <summary>
        ''' Convenience method for unit weight (density) conversion to kN/m³ (metric)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to kN/m³</returns>
        Public Shared Function ConvertDensityToKNPerM3(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "Density")
        End Function

        ''' <summary>
        ''' Convenience method for area conversion to m2 (metric)
        ''' </summary>
        ''' <param name="value">Value to convert</param>
        ''' <param name="fromUnit">Source unit</param>
        ''' <returns>Value converted to m2</returns>
        Public Shared Function ConvertAreaToM2(value As Double?, fromUnit As String) As Double?
            Return ConvertToDaldaDexMetric(value, fromUnit, "Area")
        End Function

#End Region ' FHWA Unit Conversion

#Region "Generic Unit Converter"


        ''' <summary>
        ''' System codes are 1 for imperial and 2 for metric. Imperial length is taken as feet. Any
        ''' other code pair returns the value unchanged.
        ''' </summary>
        Public Shared Function ConvertLength(value As Double?, fromSystem As Integer, toSystem As Integer) As Double?

            If Not value.HasValue Then Return Nothing

            Select Case fromSystem
                Case 1 ' Imperial
                    Select Case toSystem
                        Case 1 ' Imperial
                            Return value
                        Case 2
                            Return ConvertLengthToMeters(value, "ft")
                    End Select

                Case 2 ' Metric

                    Select Case toSystem
                        Case 1 ' Imperial
                            ' This reverse direction uses a fixed 0.3048, while the forward
                            ' direction goes through ConversionToSI. Round trips agree only when
                            ' the "ft" factor matches. For example, 3.048 m gives 10 ft.
                            Return value / ft_m

                        Case 2
                            Return value

                    End Select

            End Select

            Return value

        End Function

        ''' <summary>
        ''' Imperial force is taken as kips. Any other code pair returns the value unchanged.
        ''' </summary>
        Public Shared Function ConvertForce(value As Double?, fromSystem As Integer, toSystem As Integer) As Double?

            If Not value.HasValue Then Return Nothing

            Select Case fromSystem
                Case 1 ' Imperial
                    Select Case toSystem
                        Case 1 ' Imperial
                            Return value
                        Case 2
                            Return ConvertForceToKN(value, "kips")
                    End Select

                Case 2 ' Metric

                    Select Case toSystem
                        Case 1 ' Imperial
                            ' For example, 444.822 kN gives 100 kips.
                            Return value / 4.44822 ' kN to kips
                        Case 2
                            Return value
                    End Select
            End Select

            Return value

        End Function

        ''' <summary>
        ''' Imperial displacement is taken as inches and metric displacement as centimetres.
        ''' </summary>
        Public Shared Function ConvertDisplacement(value As Double?, fromSystem As Integer, toSystem As Integer) As Double?

            If Not value.HasValue Then Return Nothing

            Select Case fromSystem
                Case 1 ' Imperial
                    Select Case toSystem
                        Case 1 ' Imperial
                            Return value
                        Case 2
                            Return ConvertDisplacementToCm(value, "in")
                    End Select

                Case 2 ' Metric

                    Select Case toSystem
                        Case 1 ' Imperial
                            ' For example, 25.4 cm gives 10 in.
                            Return value / 2.54 ' cm to in
                        Case 2
                            Return value

                    End Select
            End Select

            Return value

        End Function

        ''' <summary>
        ''' Imperial stress is taken as psf and metric stress as kPa.
        ''' </summary>
        Public Shared Function ConvertStress(value As Double?, fromSystem As Integer, toSystem As Integer) As Double?

            If Not value.HasValue Then Return Nothing

            Select Case fromSystem

                Case 1 ' Imperial

                    Select Case toSystem

                        Case 1 ' Imperial

                            Return value

                        Case 2

                            Return ConvertStressToKPa(value, "psf")

                    End Select

                Case 2 ' Metric

                    Select Case toSystem

                        Case 1 ' Imperial

                            ' For example, 47.88 kPa gives about 1000 psf.
                            Return value / 0.047880259 ' kPa to psf

                        Case 2

                            Return value

                    End Select

            End Select

            Return value

        End Function

#End Region ' Generic Unit Converter


    End Class 'FHWAUnitConverter

#Region "FHWA Data Retrieval"

    ''' <summary>
    ''' Handles data retrieval from FHWA database with proper unit conversion
    ''' </summary>
    Partial Public Class FHWADataRetriever

        Public Sub New(connString As String)

            ' Only the connection string is held here. Each retrieval opens and closes its own
            ' connection.
            dbConnection = New UniversalDatabaseConnection(connString)

        End Sub

        ''' <summary>
        ''' Public accessor for database connection (for direct queries from ImportFHWA)
        ''' </summary>
        Public ReadOnly Property DatabaseConnection As UniversalDatabaseConnection

            Get

                Return dbConnection

            End Get

        End Property


        ''' <summary>
        ''' Retrieves all data for a FHWA project with unit conversion to metric
        ''' </summary>
        Public Function RetrieveProjectData(projectKey As Integer) As FHWAProjectData

            Dim data As New FHWAProjectData()

            Try

                Using connection As IDbConnection = dbConnection.CreateConnection()

                    ' One open connection serves every load below, and Using closes it even when a
                    ' load throws.
                    connection.Open()

                    ' Load project info
                    data.ProjectInfo = GetProjectInfo(connection, projectKey)

                    ' Load deep foundations
                    data.DeepFoundations = GetDeepFoundations(connection, projectKey)

                    ' Load load tests if needed
                    data.LoadTests = GetLoadTests(connection, data.DeepFoundations)

                    ' Load CPT data
                    data.CPTData = GetCPTData(connection, projectKey)

                    ' Load SPT data
                    data.SPTData = GetSPTData(connection, projectKey)

                    ' Load soil layers
                    data.SoilLayers = GetSoilLayers(connection, data.DeepFoundations)
                    ' Exploration soil layers are found by project key, separately from the
                    ' foundation-linked SoilLayers above.
                    data.ExplorationSoilLayers = GetExplorationSoilLayers(connection, projectKey)

                    ' Load additional data as needed
                    data.Borings = GetBorings(connection, projectKey)

                End Using

            Catch ex As Exception

                ' Nothing partially loaded is returned. The original exception is kept as the
                ' inner exception.
                Throw New Exception($"Error retrieving project data: {ex.Message}", ex)

            End Try

            Return data

        End Function

        ''' <summary>
        ''' Checks if a project has CPT data to determine if soil layers exist
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="projectKey">Project key</param>
        ''' <returns>True if project has CPT data, False otherwise</returns>
        Public Function HasCPTData(connection As IDbConnection, projectKey As Integer) As Boolean

            Try

                ' First query: Check if project has any explorations with CPT type
                Dim query As String = "
            SELECT COUNT(*) as CPTCount
            FROM tbl_Exploration
            WHERE lng_KeyProject = ? 
            AND txt_KeyExplorationType = 'CPT'"

                ' The "?" placeholder is positional, so the one parameter added binds to it
                ' whatever its name.
                Using command As IDbCommand = dbConnection.CreateCommand(query, connection)

                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Dim result = command.ExecuteScalar()

                    ' True needs both a CPT-type exploration and at least one row in
                    ' tbl_ExplorationCPT for the project.
                    If result IsNot Nothing AndAlso CInt(result) > 0 Then

                        ' Second query: Check if CPT data exists for this project
                        query = "SELECT COUNT(*) FROM tbl_ExplorationCPT WHERE lng_KeyProject = ?"

                        Using command2 As IDbCommand = dbConnection.CreateCommand(query, connection)

                            dbConnection.CreateParameter("@ProjectKey2", projectKey, command2)

                            Dim result2 = command2.ExecuteScalar()

                            Return (result2 IsNot Nothing AndAlso CInt(result2) > 0)

                        End Using

                    End If

                End Using

            Catch ex As Exception

                ' Don't fail import
                Return False

            End Try

            ' Reached when the project has no CPT-type exploration.
            Return False

        End Function

    End Class

#End Region 'FHWA_Retriever

End Module
