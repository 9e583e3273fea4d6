' Reads pile-foundation, soil-layer, boring and exploration-assignment records from a database and
' turns each row into a typed object. It also maps metric HP pile section names to their imperial
' names. Every query goes through a UniversalDatabaseConnection, which chooses OleDb or SqlClient
' commands and parameters from the connection string it was built with. Each retrieval method
' takes a connection from its caller, runs one query with "?" placeholders, and reads each column
' through the SafeGet helpers, which return a default instead of throwing. GetBorings also calls
' GetBoringFinalDepth once per boring row, so a second query runs on the same connection while the
' first reader is still open.
Partial Module MOD_ImportFHWAdatabase

    ''' <summary>
    ''' Public class to retrieve data from FHWA database
    ''' </summary>
    Partial Public Class FHWADataRetriever
        ''' <summary>
        ''' Every query method here builds its commands and parameters through this handler, so it
        ''' must be assigned before any of them runs.
        ''' </summary>
        Private dbConnection As UniversalDatabaseConnection

        ''' <summary>
        ''' The members are numbered from 1, so an unassigned variable of this type holds 0, which
        ''' matches no named member.
        ''' </summary>
        Public Enum StatnamicAnalysisPreference
            Conservative = 1
            Standard = 2
            Middendorp = 3
            MaximumCapacity = 4
            DataAvailability = 5
        End Enum

        ''' <summary>
        ''' Get soil layers associated with the foundations (interpreted soil properties)
        ''' </summary>
        Private Function GetSoilLayers(connection As IDbConnection, foundations As List(Of FHWAFoundation)) As List(Of FHWASoilLayer)
            ' Returns one layer per matching row, across all given foundations, ordered by
            ' foundation key and then by depth to bottom.
            Dim layers As New List(Of FHWASoilLayer)()

            ' With no foundations, no query is run and an empty list is returned.
            If foundations.Count = 0 Then
                Return layers
            End If

            ' Get ProjectKey from first foundation (all foundations should have the same project key)
            Dim projectKey = foundations(0).ProjectKey
            ' The keys are written straight into the IN list as text. For example, keys 12 and 15
            ' become "12,15". Only the project key is passed as a parameter.
            Dim foundationKeys = String.Join(",", foundations.Select(Function(f) f.FoundationKey.ToString()))

            Dim sql = String.Format("
SELECT 
    lng_KeyProject,
    lng_KeyDeepFoundation,
    dbl_KeyDepthToBottom,
    dbl_DepthToWater,
    txt_USCSCodeInterpreted,
    txt_ASTMCodeInterpreted,
    txt_PrimarySoilDescriptionCode,
    txt_SecondarySoilDescriptionCode,
    mem_LayerDescription,
    dbl_BlowCountInterpreted,
    dbl_CohesionInterpreted,
    dbl_FrictionAngleInterpreted,
    dbl_UnitWeightInterpreted,
    dbl_CptqcInterpreted,
    dbl_CptfsInterpreted,
    dbl_WaterContentInterpreted,
    dbl_LLInterpreted,
    dbl_PLInterpreted,
    dbl_PIInterpreted
FROM tbl_DeepFoundationSoilLayer 
WHERE lng_KeyProject = ? AND lng_KeyDeepFoundation IN ({0})
ORDER BY lng_KeyDeepFoundation, dbl_KeyDepthToBottom", foundationKeys)

            Using command = dbConnection.CreateCommand(sql, connection)
                ' Only one placeholder is in the SQL, and it is bound by position to this single
                ' parameter.
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim layer As New FHWASoilLayer()

                        ' Keys are 1-based and follow the query's sort order across all
                        ' foundations. They are not a database key and do not restart for each
                        ' foundation.
                        layer.LayerKey = layers.Count + 1
                        layer.FoundationKey = SafeGetInt32(reader, "lng_KeyDeepFoundation", 0)
                        ' A default of 0 is passed, so a null or unreadable depth comes back as 0
                        ' rather than empty, and .Value always has a number to read.
                        layer.DepthToBottom = SafeGetDouble(reader, "dbl_KeyDepthToBottom", 0).Value

                        ' Soil classification
                        layer.USCSCode = SafeGetString(reader, "txt_USCSCodeInterpreted", "")
                        layer.PrimarySoilDescriptionCode = SafeGetString(reader, "txt_PrimarySoilDescriptionCode", "")
                        layer.SoilDescription = SafeGetString(reader, "mem_LayerDescription", "")

                        ' Soil index properties
                        layer.UnitWeight = SafeGetDouble(reader, "dbl_UnitWeightInterpreted")
                        layer.FrictionAngle = SafeGetDouble(reader, "dbl_FrictionAngleInterpreted")
                        layer.Cohesion = SafeGetDouble(reader, "dbl_CohesionInterpreted")

                        ' Undrained shear strength (using water content as a placeholder since Su isn't in this table)
                        layer.UndrainedShearStrength = SafeGetDouble(reader, "dbl_WaterContentInterpreted")

                        layers.Add(layer)
                    End While
                End Using
            End Using

            Return layers
        End Function

        ''' <summary>
        ''' Get exploration soil layers (detailed boring logs) - for display purposes
        ''' </summary>
        Private Function GetExplorationSoilLayers(connection As IDbConnection, projectKey As Integer) As List(Of FHWAExplorationSoilLayer)
            ' Lists every boring-log layer for the project, ordered by exploration name and then
            ' by depth. Each nullable column stays empty when the database has no value.
            Dim layers As New List(Of FHWAExplorationSoilLayer)()

            Dim sql = "
SELECT 
    lng_KeyProject,
    txt_KeyExplorationName,
    dbl_KeyDepthToBottom,
    txt_USCSCode,
    txt_ASTMCode,
    txt_PrimarySoilDescriptionCode,
    txt_SecondarySoilDescriptionCode,
    txt_PlasticityDescriptionCode,
    txt_LayerDescription,
    txt_GeologicUnit,
    dbl_BlowCountInterpreted,
    dbl_BlowIncrement,
    dbl_CohesionInterpreted,
    dbl_FrictionAngleInterpreted,
    dbl_CptqcInterpreted,
    dbl_CptfsInterpreted,
    dbl_UnitWeightInterpreted,
    dbl_ShearVelocityInterpreted,
    dbl_YoungsModulusInterpreted,
    dbl_ShearModulusInterpreted,
    dbl_KoInterpreted,
    dbl_OCRInterpreted,
    dbl_WaterContentInterpreted,
    dbl_LLInterpreted,
    dbl_PLInterpreted,
    dbl_PIInterpreted,
    dbl_RQDInterpreted
FROM tbl_ExplorationSoilLayerBoring 
WHERE lng_KeyProject = ?
ORDER BY txt_KeyExplorationName, dbl_KeyDepthToBottom"

            Using command = dbConnection.CreateCommand(sql, connection)
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim layer As New FHWAExplorationSoilLayer()

                        ' Basic identification
                        layer.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                        layer.ExplorationName = SafeGetString(reader, "txt_KeyExplorationName", "")
                        ' A null or unreadable depth becomes 0, the same as in GetSoilLayers.
                        layer.DepthToBottom = SafeGetDouble(reader, "dbl_KeyDepthToBottom", 0).Value

                        ' Soil classification
                        layer.USCSCode = SafeGetString(reader, "txt_USCSCode", "")
                        layer.ASTMCode = SafeGetString(reader, "txt_ASTMCode", "")
                        layer.PrimarySoilDescriptionCode = SafeGetString(reader, "txt_PrimarySoilDescriptionCode", "")
                        layer.SecondarySoilDescriptionCode = SafeGetString(reader, "txt_SecondarySoilDescriptionCode", "")
                        layer.PlasticityDescriptionCode = SafeGetString(reader, "txt_PlasticityDescriptionCode", "")
                        layer.LayerDescription = SafeGetString(reader, "txt_LayerDescription", "")
                        layer.GeologicUnit = SafeGetString(reader, "txt_GeologicUnit", "")

                        ' Raw test data preserved for display
                        Dim blowCount = SafeGetDouble(reader, "dbl_BlowCountInterpreted")
                        ' CInt rounds halves to the nearest even number, so 12.5 becomes 12 and
                        ' 13.5 becomes 14. A null count stays an empty Integer?.
                        layer.BlowCountInterpreted = If(blowCount.HasValue, CInt(blowCount.Value), New Integer?())
                        layer.BlowIncrement = SafeGetDouble(reader, "dbl_BlowIncrement")
                        layer.CohesionInterpreted = SafeGetDouble(reader, "dbl_CohesionInterpreted")
                        layer.FrictionAngleInterpreted = SafeGetDouble(reader, "dbl_FrictionAngleInterpreted")
                        layer.CptqcInterpreted = SafeGetDouble(reader, "dbl_CptqcInterpreted")
                        layer.CptfsInterpreted = SafeGetDouble(reader, "dbl_CptfsInterpreted")
                        layer.UnitWeightInterpreted = SafeGetDouble(reader, "dbl_UnitWeightInterpreted")

                        ' Dynamic properties
                        layer.ShearVelocityInterpreted = SafeGetDouble(reader, "dbl_ShearVelocityInterpreted")
                        layer.YoungsModulusInterpreted = SafeGetDouble(reader, "dbl_YoungsModulusInterpreted")
                        layer.ShearModulusInterpreted = SafeGetDouble(reader, "dbl_ShearModulusInterpreted")
                        layer.KoInterpreted = SafeGetDouble(reader, "dbl_KoInterpreted")
                        layer.OCRInterpreted = SafeGetDouble(reader, "dbl_OCRInterpreted")

                        ' Atterberg limits
                        layer.WaterContentInterpreted = SafeGetDouble(reader, "dbl_WaterContentInterpreted")
                        layer.LLInterpreted = SafeGetDouble(reader, "dbl_LLInterpreted")
                        layer.PLInterpreted = SafeGetDouble(reader, "dbl_PLInterpreted")
                        layer.PIInterpreted = SafeGetDouble(reader, "dbl_PIInterpreted")
                        layer.RQDInterpreted = SafeGetDouble(reader, "dbl_RQDInterpreted")

                        layers.Add(layer)
                    End While
                End Using
            End Using

            Return layers
        End Function

        ''' <summary>
        ''' Get boring/exploration information
        ''' </summary>
        Private Function GetBorings(connection As IDbConnection, projectKey As Integer) As List(Of FHWABoring)
            ' Returns one FHWABoring per exploration row in the project, ordered by name. Each
            ' boring's final depth is looked up separately.
            Dim borings As New List(Of FHWABoring)()

            Dim sql = "
SELECT 
    lng_KeyProject,
    txt_KeyExplorationName,
    txt_KeyExplorationType,
    dte_ExplorationDate,
    dbl_GroundElevation,
    dbl_Easting,
    dbl_Northing,
    dbl_Latitude,
    dbl_Longitude,
    dbl_DepthToWaterStatic,
    txt_USCSCodePredominant,
    txt_ASTMCodePredominant,
    mem_Remarks
FROM tbl_Exploration
WHERE lng_KeyProject = ?
ORDER BY txt_KeyExplorationName"

            Using command = dbConnection.CreateCommand(sql, connection)
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim boring As New FHWABoring()

                        ' BoringKey is a 1-based position in this result, not a value read from
                        ' the table.
                        boring.BoringKey = borings.Count + 1
                        boring.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                        boring.BoringName = SafeGetString(reader, "txt_KeyExplorationName", "")

                        ' Read coordinates from the exploration columns
                        boring.Easting = SafeGetDouble(reader, "dbl_Easting")
                        boring.Northing = SafeGetDouble(reader, "dbl_Northing")
                        boring.GroundElevation = SafeGetDouble(reader, "dbl_GroundElevation")
                        ' The static depth to water is stored as the boring's water level.
                        boring.WaterLevel = SafeGetDouble(reader, "dbl_DepthToWaterStatic")

                        ' Calculate boring depth from exploration layers if possible
                        boring.FinalDepth = GetBoringFinalDepth(connection, projectKey, boring.BoringName)

                        borings.Add(boring)
                    End While
                End Using
            End Using

            Return borings
        End Function

        ''' <summary>
        ''' Get exploration assignments for a specific foundation
        ''' </summary>
        Public Function GetFHWAExplorationAssignments(connection As IDbConnection, projectKey As Integer, foundationKey As Integer) As List(Of FHWAExplorationAssignment)
            ' Returns the explorations linked to one foundation, nearest first, with ties ordered
            ' by name. On any database error, the message goes to the console and the rows read so
            ' far are returned.
            Dim assignments As New List(Of FHWAExplorationAssignment)

            ' Enhanced SQL to get exploration type and distance assignment
            Dim sql = "
        SELECT 
            dfe.txt_KeyExplorationName,
            dfe.dbl_DistanceToExploration,
            e.txt_KeyExplorationType
        FROM tbl_DeepFoundationDistToExploration dfe
        LEFT JOIN tbl_Exploration e ON dfe.txt_KeyExplorationName = e.txt_KeyExplorationName 
            AND dfe.lng_KeyProject = e.lng_KeyProject
        WHERE dfe.lng_KeyProject = ? 
        AND dfe.lng_KeyDeepFoundation = ?
        ORDER BY dfe.dbl_DistanceToExploration ASC, dfe.txt_KeyExplorationName"

            Try
                Using command = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    ' The two parameters are bound by position, so they must be added in the same
                    ' order as the placeholders: project first, then foundation.
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)

                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            Dim assignment As New FHWAExplorationAssignment()

                            assignment.ExplorationName = SafeGetString(reader, "txt_KeyExplorationName", "")
                            assignment.ExplorationType = SafeGetString(reader, "txt_KeyExplorationType", "BOR") ' Default to boring

                            ' Get distance if available, otherwise mark as manual assignment needed
                            Dim distance = SafeGetDouble(reader, "dbl_DistanceToExploration")
                            ' Only a positive distance is kept, divided by 1000. For example, 1500
                            ' becomes 1.5. A null, zero or negative distance leaves Distance empty
                            ' and flags the assignment as manual.
                            If distance.HasValue AndAlso distance.Value > 0 Then
                                assignment.Distance = distance.Value / 1000
                                assignment.IsManualAssignment = False
                            Else
                                assignment.Distance = Nothing
                                assignment.IsManualAssignment = True
                            End If

                            assignments.Add(assignment)
                        End While
                    End Using
                End Using

            Catch ex As Exception
                ' The error is not rethrown, so callers cannot tell a failed query from a
                ' foundation with no assignments.
                Console.WriteLine($"Error getting exploration assignments for foundation {foundationKey}: {ex.Message}")
            End Try

            Return assignments
        End Function

        ''' <summary>
        ''' Create soil key from exploration soil layer data
        ''' </summary>
        Private Function CreateSoilKeyFromExplorationLayer(explorationLayer As FHWAExplorationSoilLayer) As String
            ' Builds a key from the classification code and up to 20 characters of the
            ' description, joined by "_". For example, USCS "SM" with the description "Silty sand
            ' with gravel" gives "SM_Silty_sand_with_grav".
            Dim soilKey As String = ""

            ' Try USCS first, then ASTM
            If Not String.IsNullOrEmpty(explorationLayer.USCSCode) Then
                soilKey = explorationLayer.USCSCode.Trim()
            ElseIf Not String.IsNullOrEmpty(explorationLayer.ASTMCode) Then
                soilKey = explorationLayer.ASTMCode.Trim()
            End If

            ' Add description if available
            If Not String.IsNullOrEmpty(explorationLayer.LayerDescription) Then
                ' The underscore separator is added only when a code is already there. A
                ' description with no code starts the key directly.
                If Not String.IsNullOrEmpty(soilKey) Then soilKey += "_"
                Dim description = explorationLayer.LayerDescription.Trim().Replace(" ", "_")
                ' Math.Min keeps Substring within range when the description is shorter than 20
                ' characters.
                soilKey += description.Substring(0, Math.Min(20, description.Length))
            End If

            ' "UNKNOWN" is used only when both codes and the description are null or empty.
            If String.IsNullOrEmpty(soilKey) Then
                soilKey = "UNKNOWN"
            End If

            Return soilKey
        End Function

        ''' <summary>
        ''' Get final depth for a boring from exploration layers
        ''' </summary>
        Private Function GetBoringFinalDepth(connection As IDbConnection, projectKey As Integer, explorationName As String) As Double?
            ' Returns the deepest dbl_KeyDepth recorded for the named exploration in the project.
            ' It returns Nothing when there are no rows or when the query fails for any reason.
            Try
                Dim sql = "
SELECT MAX(dbl_KeyDepth) as MaxDepth
FROM tbl_ExplorationBoring
WHERE lng_KeyProject = ? AND txt_KeyExplorationName = ?"

                Using command = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@ExplorationName", explorationName, command)

                    Dim result = command.ExecuteScalar()
                    ' MAX over zero rows gives DBNull, not an error. That case falls through to
                    ' the final Return Nothing.
                    If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                        ' CDbl accepts whichever numeric type the provider returns for the column.
                        Return CDbl(result)
                    End If
                End Using
            Catch ex As Exception
                Return Nothing
            End Try

            Return Nothing
        End Function

        ' Helper functions for safe data reading
        Private Function SafeGetString(reader As IDataReader, columnName As String, Optional defaultValue As String = "") As String
            ' A missing column name (GetOrdinal throws), a null value, or a value the reader
            ' cannot return as a string all give defaultValue.
            Try
                Dim ordinal = reader.GetOrdinal(columnName)
                If reader.IsDBNull(ordinal) Then
                    Return defaultValue
                End If
                Return reader.GetString(ordinal)
            Catch
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' Works like SafeGetString. A missing column, a null, or any exception from GetInt32 gives
        ''' defaultValue, which is 0 unless given.
        ''' </summary>
        Private Function SafeGetInt32(reader As IDataReader, columnName As String, Optional defaultValue As Integer = 0) As Integer
            Try
                Dim ordinal = reader.GetOrdinal(columnName)
                If reader.IsDBNull(ordinal) Then
                    Return defaultValue
                End If
                Return reader.GetInt32(ordinal)
            Catch
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' The default is an empty Double? unless the caller passes one. Callers that need a plain
        ''' Double, such as the depth reads, pass 0 so that .Value can be read.
        ''' </summary>
        Private Function SafeGetDouble(reader As IDataReader, columnName As String, Optional defaultValue As Double? = Nothing) As Double?
            Try
                Dim ordinal = reader.GetOrdinal(columnName)
                If reader.IsDBNull(ordinal) Then
                    Return defaultValue
                End If
                Return reader.GetDouble(ordinal)
            Catch
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' This has no default parameter. A missing column, a null, or a failed read all give an
        ''' empty Date?.
        ''' </summary>
        Private Function SafeGetDateTime(reader As IDataReader, columnName As String) As Date?
            Try
                Dim ordinal = reader.GetOrdinal(columnName)
                If reader.IsDBNull(ordinal) Then
                    Return Nothing
                End If
                Return reader.GetDateTime(ordinal)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Maps a numeric SBT code to a soil-type label. CInt rounds first, so 4.4 reads as 4 and
        ''' 5.5 rounds to even, giving 6. Codes outside 1 to 9, and an empty input, give "Unknown".
        ''' </summary>
        Private Function GetSoilTypeFromSBT(sbtCode As Double?) As String
            If Not sbtCode.HasValue Then Return "Unknown"

            ' Robertson 1990 SBT codes
            Select Case CInt(sbtCode.Value)
                Case 1
                    Return "Sensitive fine grained"
                Case 2
                    Return "Organic material"
                Case 3
                    Return "Clay"
                Case 4
                    Return "Silt mixtures"
                Case 5
                    Return "Sand mixtures"
                Case 6
                    Return "Clean sand"
                Case 7
                    Return "Gravelly sand"
                Case 8
                    Return "Very stiff sand"
                Case 9
                    Return "Very stiff fine grained"
                Case Else
                    Return "Unknown"
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Public class for creating a universal database connection handler
    ''' </summary>
    Public Class UniversalDatabaseConnection
        ''' <summary>
        ''' Kept as given, and passed to each new connection that CreateConnection makes.
        ''' </summary>
        Private connectionString As String
        ''' <summary>
        ''' Set once in the constructor. It decides the provider for every connection, command and
        ''' parameter this instance makes.
        ''' </summary>
        Private isAccessDatabase As Boolean

        Public Sub New(connString As String)
            connectionString = connString
            ' Detect if this is an Access database connection
            isAccessDatabase = connString.ToLower().Contains("provider=")
        End Sub

        ''' <summary>
        ''' Returns a new connection of the detected kind. Opening and disposing it are left to the
        ''' caller.
        ''' </summary>
        Public Function CreateConnection() As IDbConnection
            If isAccessDatabase Then
                ' Mono's OleDbConnection throws this from its constructor and again from its
                ' finalizer, which ends the program, so under Mono none is made.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotImplementedException("OleDb is not implemented.")
                Return New OleDb.OleDbConnection(connectionString)
            Else
                Return New SqlClient.SqlConnection(connectionString)
            End If
        End Function

        ''' <summary>
        ''' The cast needs a connection of the same provider kind as this instance, such as one from
        ''' CreateConnection. A connection of the other kind makes the cast throw.
        ''' </summary>
        Public Function CreateCommand(sql As String, connection As IDbConnection) As IDbCommand
            If isAccessDatabase Then
                Return New OleDb.OleDbCommand(sql, CType(connection, OleDb.OleDbConnection))
            Else
                Return New SqlClient.SqlCommand(sql, CType(connection, SqlClient.SqlConnection))
            End If
        End Function

        ''' <summary>
        ''' Adds the parameter to the command and also returns it. The queries in this module bind
        ''' by position with "?", so name is only a label there.
        ''' </summary>
        Public Function CreateParameter(name As String, value As Object, command As IDbCommand) As IDataParameter
            If isAccessDatabase Then
                ' OleDb takes its parameters through the IDbCommand interface. The SqlClient
                ' branch casts first, so it needs a SqlCommand.
                Dim param = New OleDb.OleDbParameter(name, value)
                command.Parameters.Add(param)
                Return param
            Else
                Dim param = New SqlClient.SqlParameter(name, value)
                CType(command, SqlClient.SqlCommand).Parameters.Add(param)
                Return param
            End If
        End Function
    End Class

    ' Enhanced conversion class with more pile types and validation
    Public Class HPPileConverter
        ' Expanded mapping of metric -> imperial pile names
        Private Shared pileNameMap As New Dictionary(Of String, String) From {
            {"HP200X54", "HP8X36"},
            {"HP250X63", "HP10X42"},
            {"HP250X85", "HP10X57"},
            {"HP310X79", "HP12X53"},
            {"HP310X94", "HP12X63"},
            {"HP310X110", "HP12X74"},
            {"HP310X125", "HP12X84"},
            {"HP310X132", "HP12X89"},
            {"HP310X152", "HP12X102"},
            {"HP310X174", "HP12X117"},
            {"HP360X109", "HP14X73"},
            {"HP360X132", "HP14X89"},
            {"HP360X152", "HP14X102"},
            {"HP360X174", "HP14X117"},
            {"HP410X131", "HP16X88"},
            {"HP410X150", "HP16X101"},
            {"HP410X180", "HP16X121"},
            {"HP410X210", "HP16X141"},
            {"HP410X241", "HP16X162"},
            {"HP410X272", "HP16X183"},
            {"HP460X201", "HP18X135"},
            {"HP460X234", "HP18X157"},
            {"HP460X269", "HP18X181"},
            {"HP460X304", "HP18X204"}
        }

        ''' <summary>
        ''' Normalizes the name before lookup. For example, " hp 310 x 79 " becomes "HP310X79" and
        ''' returns "HP12X53". An unlisted name returns Nothing. A null input throws on Trim, is
        ''' caught, and also returns Nothing.
        ''' </summary>
        Public Shared Function ConvertToImperial(metricName As String) As String
            Try
                ' Clean the input
                Dim cleanName = metricName.Trim().ToUpper()
                cleanName = cleanName.Replace(" ", "") ' Remove spaces

                If pileNameMap.ContainsKey(cleanName) Then
                    Return pileNameMap(cleanName)
                End If

                Return Nothing

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function GetAvailableMetricNames() As List(Of String)
            ' Returns a new list, so changes to it do not affect the map.
            Return pileNameMap.Keys.ToList()
        End Function

        Public Shared Function GetAvailableImperialNames() As List(Of String)
            ' Returns a new list in the same enumeration order as the metric names. Index i in
            ' this list pairs with index i there.
            Return pileNameMap.Values.ToList()
        End Function
    End Class

End Module
