' Reads project-level data from the FHWA database for the FHWADataRetriever class, using the
' shared dbConnection helper to create connections, commands and parameters and the SafeGet
' helpers to read columns. It answers three kinds of question: whether a project has CPT or SPT
' data, which projects exist for a selection list, and a per-project statistics summary for
' preview. HasSPTData works on a connection the caller has already opened, while the Quick and
' Check methods open and dispose their own. The statistics method runs four independent queries on
' one connection, each in its own Try. Presence checks turn failures into False, list methods
' rethrow them wrapped, and statistics record them as dictionary entries.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Module MOD_ImportFHWAdatabase

    Partial Public Class FHWADataRetriever

        ''' <summary>
        ''' Check if project has SPT data using an open connection
        ''' </summary>
        Public Function HasSPTData(connection As IDbConnection, projectKey As Integer) As Boolean
            ' The caller owns the connection: it must already be open, and it is neither opened
            ' nor closed here, so one connection can serve several checks. Any exception,
            ' including a COUNT value that CInt cannot convert, lands in the Catch and reads as
            ' False.
            Try
                ' Simple query to check if project has SPT bores
                Dim sql As String = "
            SELECT COUNT(*) as BoringCount
            FROM tbl_Exploration
            WHERE lng_KeyProject = ? 
            AND txt_KeyExplorationType = 'BOR'"

                Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    ' The single ? placeholder in the SQL is filled by the one parameter attached
                    ' to cmd here, so the SQL and the parameter calls must stay in step if another
                    ' condition is added.
                    dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                    Dim result = cmd.ExecuteScalar()
                    ' The boring table is only queried when at least one BOR exploration exists.
                    ' For example, 0 BOR rows skip straight to the final Return False, and 3 BOR
                    ' rows with no positive blow count still return False from the second query.
                    If result IsNot Nothing AndAlso CInt(result) > 0 Then
                        ' Check if any SPT data exists in tbl_ExplorationBoring
                        sql = "
                    SELECT COUNT(*) 
                    FROM tbl_ExplorationBoring 
                    WHERE lng_KeyProject = ? 
                    AND dbl_FieldBlowCount IS NOT NULL 
                    AND dbl_FieldBlowCount > 0"

                        ' The second command runs on the same open connection after the first
                        ' ExecuteScalar has finished. A boring whose blow counts are all null or
                        ' zero does not count as SPT data.
                        Using cmd2 As IDbCommand = dbConnection.CreateCommand(sql, connection)
                            dbConnection.CreateParameter("@ProjectKey2", projectKey, cmd2)
                            Dim sptCount = cmd2.ExecuteScalar()
                            Return sptCount IsNot Nothing AndAlso CInt(sptCount) > 0
                        End Using
                    End If
                End Using

            Catch ex As Exception
                Return False
            End Try

            ' Reached only when the BOR count is zero or ExecuteScalar returned Nothing.
            Return False
        End Function

        ''' <summary>
        ''' Quick check if project has CPT data without loading full project info
        ''' </summary>
        Public Function QuickCheckForCPTData(projectKey As Integer) As Boolean
            ' Opens a short-lived connection just for this check and hands it to HasCPTData. The
            ' Using disposes the connection even on the early Return, and any connection or query
            ' failure collapses into False, so False means either no CPT data or an error.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()
                    Return HasCPTData(connection, projectKey)
                End Using
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Quick check if project has SPT data without loading full project info  
        ''' </summary>
        Public Function QuickCheckForSPTData(projectKey As Integer) As Boolean
            ' Same pattern as the CPT quick check. HasSPTData expects the connection to be open
            ' already, which is why Open is called before delegating.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()
                    Return HasSPTData(connection, projectKey)
                End Using
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Check if project has CPT data
        ''' </summary>
        Private Function CheckForCPTData(projectKey As Integer) As Boolean
            ' Two-step check on its own connection: it counts CPT explorations for the project,
            ' then counts rows in tbl_ExplorationCPT. Unlike the SPT check, any CPT row qualifies,
            ' with no filter on its values.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    Dim sql As String = "
                SELECT COUNT(*) as CPTCount
                FROM tbl_Exploration
                WHERE lng_KeyProject = ? 
                AND txt_KeyExplorationType = 'CPT'"

                    Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                        dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                        Dim result = cmd.ExecuteScalar()
                        ' The CPT table is only queried when at least one CPT exploration exists.
                        ' For example, 2 CPT explorations and 0 rows in tbl_ExplorationCPT give
                        ' False.
                        If result IsNot Nothing AndAlso CInt(result) > 0 Then
                            ' Check if any CPT data exists in tbl_ExplorationCPT
                            sql = "SELECT COUNT(*) FROM tbl_ExplorationCPT WHERE lng_KeyProject = ?"

                            Using cmd2 As IDbCommand = dbConnection.CreateCommand(sql, connection)
                                dbConnection.CreateParameter("@ProjectKey2", projectKey, cmd2)
                                Dim cptCount = cmd2.ExecuteScalar()
                                Return cptCount IsNot Nothing AndAlso CInt(cptCount) > 0
                            End Using
                        End If
                    End Using
                End Using

            Catch ex As Exception
                Return False
            End Try

            ' Reached only when the CPT exploration count is zero or ExecuteScalar returned
            ' Nothing.
            Return False
        End Function

        ''' <summary>
        ''' Check if project has SPT data
        ''' </summary>
        Private Function CheckForSPTData(projectKey As Integer) As Boolean
            ' Runs the same two queries as HasSPTData but opens and disposes its own connection,
            ' so it needs no connection from the caller. For the same database state it gives the
            ' same answer.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    ' Simple query to check if project has SPT bores
                    Dim sql As String = "
                SELECT COUNT(*) as BoringCount
                FROM tbl_Exploration
                WHERE lng_KeyProject = ? 
                AND txt_KeyExplorationType = 'BOR'"

                    Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                        dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                        Dim result = cmd.ExecuteScalar()
                        If result IsNot Nothing AndAlso CInt(result) > 0 Then
                            ' Check if any SPT data exists in tbl_ExplorationBoring
                            sql = "
                        SELECT COUNT(*) 
                        FROM tbl_ExplorationBoring 
                        WHERE lng_KeyProject = ? 
                        AND dbl_FieldBlowCount IS NOT NULL 
                        AND dbl_FieldBlowCount > 0"

                            Using cmd2 As IDbCommand = dbConnection.CreateCommand(sql, connection)
                                dbConnection.CreateParameter("@ProjectKey2", projectKey, cmd2)
                                Dim sptCount = cmd2.ExecuteScalar()
                                Return sptCount IsNot Nothing AndAlso CInt(sptCount) > 0
                            End Using
                        End If
                    End Using
                End Using

            Catch ex As Exception
                Return False
            End Try

            Return False
        End Function


        ''' <summary>
        ''' Get available FHWA projects for dropdown selection - basic project info
        ''' </summary>
        Public Function GetAvailableProjectsSimple() As List(Of FHWAProjectInfo)
            Dim projects As New List(Of FHWAProjectInfo)

            ' Builds one lightweight entry per tbl_Project row, ordered by key, reading only four
            ' columns. Failures are rethrown wrapped with the original as InnerException, so the
            ' caller gets either the full list or an exception, never a partial list.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    Dim sql As String = "
                SELECT 
                    lng_KeyProject,
                    txt_ProjectName,
                    txt_City,
                    txt_StateCode
                FROM tbl_Project 
                ORDER BY lng_KeyProject"

                    Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                        Using reader As IDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                Dim project As New FHWAProjectInfo()
                                project.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                                project.ProjectName = SafeGetString(reader, "txt_ProjectName", "")
                                ' City and state are joined without checking for empty values. An
                                ' empty city with state TX gives ", TX", and both empty give ", ".
                                project.Location = SafeGetString(reader, "txt_City", "") & ", " & SafeGetString(reader, "txt_StateCode", "")
                                ' Engineer is set to a fixed placeholder text and UnitSystem to 1
                                ' for every row; neither comes from the database in this method.
                                project.Engineer = "TBD"
                                project.UnitSystem = 1
                                projects.Add(project)
                            End While
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                Throw New Exception($"Error retrieving available projects: {ex.Message}", ex)
            End Try

            Return projects
        End Function

        ''' <summary>
        ''' Get available FHWA projects for dropdown selection
        ''' </summary>
        Public Function GetAvailableProjects() As List(Of FHWAProjectInfo)
            Dim projects As New List(Of FHWAProjectInfo)

            ' Fuller version of the project list, again ordered by key. It fills Description,
            ' Engineer and DateCreated as well, and it wraps and rethrows errors the same way as
            ' the simple version.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    Dim sql As String = "
                SELECT 
                    lng_KeyProject,
                    txt_ProjectName,
                    txt_Address,
                    txt_City,
                    txt_County,
                    txt_StateCode,
                    txt_CountryCode,
                    dbl_Latitude,
                    dbl_Longitude,
                    txt_GeneralSoilDescription,
                    txt_Owner,
                    txt_DataSourceCompanyAgency,
                    txt_GeotechnicalConsultant,
                    dte_AddDate,
                    mem_Remarks
                FROM tbl_Project 
                ORDER BY lng_KeyProject"

                    Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                        Using reader As IDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                Dim project As New FHWAProjectInfo()
                                project.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                                project.ProjectName = SafeGetString(reader, "txt_ProjectName", "")
                                project.Description = SafeGetString(reader, "mem_Remarks", "")

                                ' Combine city and state for location, filtering out empty values
                                Dim locationParts As New List(Of String)
                                ' Empty parts are dropped before joining. City "Springfield" with
                                ' state "TX" gives "Springfield, TX", an empty city with "TX"
                                ' gives "TX", and both empty give an empty string. Each column is
                                ' read twice, once to test it and once to add it.
                                If Not String.IsNullOrEmpty(SafeGetString(reader, "txt_City", "")) Then
                                    locationParts.Add(SafeGetString(reader, "txt_City", ""))
                                End If
                                If Not String.IsNullOrEmpty(SafeGetString(reader, "txt_StateCode", "")) Then
                                    locationParts.Add(SafeGetString(reader, "txt_StateCode", ""))
                                End If
                                project.Location = String.Join(", ", locationParts)

                                ' The geotechnical consultant is preferred. The data source
                                ' company or agency is used only when the consultant is empty, and
                                ' if both are empty, Engineer stays empty.
                                project.Engineer = SafeGetString(reader, "txt_GeotechnicalConsultant", "")
                                If String.IsNullOrEmpty(project.Engineer) Then
                                    project.Engineer = SafeGetString(reader, "txt_DataSourceCompanyAgency", "")
                                End If
                                project.DateCreated = SafeGetDateTime(reader, "dte_AddDate")
                                project.UnitSystem = 1 ' Default, can be updated later

                                projects.Add(project)
                            End While
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                Throw New Exception($"Error retrieving available projects: {ex.Message}", ex)
            End Try

            Return projects
        End Function

        ''' <summary>
        ''' Returns only the projects whose txt_StateCode equals state, ordered by project name
        ''' rather than by key. It fills fewer fields than GetAvailableProjects: DateCreated and
        ''' UnitSystem are not set here.
        ''' </summary>
        Public Function GetFHWAProjectsByState(state As String) As List(Of FHWAProjectInfo)
            Dim projects As New List(Of FHWAProjectInfo)()

            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    Dim sql As String = "
                SELECT 
                    lng_KeyProject,
                    txt_ProjectName,
                    txt_Title,
                    txt_Address,
                    txt_City,
                    txt_County,
                    txt_StateCode,
                    txt_GeotechnicalConsultant,
                    txt_DataSourceCompanyAgency,
                    mem_Remarks
                FROM tbl_Project 
                WHERE txt_StateCode = ?
                ORDER BY txt_ProjectName"

                    Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                        ' The state is passed as a parameter value rather than pasted into the SQL
                        ' text. Matching follows the database's own comparison rules for
                        ' txt_StateCode.
                        dbConnection.CreateParameter("@State", state, cmd)
                        Using reader As IDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                Dim project As New FHWAProjectInfo()
                                project.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                                project.ProjectName = SafeGetString(reader, "txt_ProjectName", "")
                                ' When txt_ProjectName is empty, txt_Title is used as the name. If
                                ' both are empty, the name stays empty.
                                If String.IsNullOrEmpty(project.ProjectName) Then
                                    project.ProjectName = SafeGetString(reader, "txt_Title", "")
                                End If
                                project.Description = SafeGetString(reader, "mem_Remarks", "")

                                ' Combine city and state for location
                                Dim locationParts As New List(Of String)
                                If Not String.IsNullOrEmpty(SafeGetString(reader, "txt_City", "")) Then
                                    locationParts.Add(SafeGetString(reader, "txt_City", ""))
                                End If
                                ' Unlike GetAvailableProjects, the state code is appended without
                                ' an emptiness check. An empty city with state "TX" gives "TX",
                                ' and a city with an empty state gives "Springfield, ".
                                locationParts.Add(SafeGetString(reader, "txt_StateCode", ""))
                                project.Location = String.Join(", ", locationParts)

                                project.Engineer = SafeGetString(reader, "txt_GeotechnicalConsultant", "")
                                If String.IsNullOrEmpty(project.Engineer) Then
                                    project.Engineer = SafeGetString(reader, "txt_DataSourceCompanyAgency", "")
                                End If

                                projects.Add(project)
                            End While
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                ' The wrapped message includes the requested state, and the original exception is
                ' kept as InnerException.
                Throw New Exception($"Error retrieving projects for state {state}: {ex.Message}", ex)
            End Try

            Return projects
        End Function


        ''' <summary>
        ''' Get statistical information about an FHWA project for preview
        ''' Returns actual pile types from tbl_DeepFoundation
        ''' </summary>
        Public Function GetFHWAProjectStatistics(projectKey As Integer) As Dictionary(Of String, Object)
            Dim stats As New Dictionary(Of String, Object)

            ' Each of the four queries below has its own Try, so one failing query records an
            ' error entry under its own keys while the others still fill theirs. The outer Try
            ' handles failures outside those blocks, such as creating or opening the connection.
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    ' Get actual pile types and counts from tbl_DeepFoundation
                    Try
                        ' The LEFT JOIN keeps piles whose type code has no lookup row; their
                        ' description comes back null. Grouping by code and description gives one
                        ' row per pile type with its count, largest count first.
                        Dim sql As String = "
                    SELECT 
                        df.txt_PileType,
                        lkp.txt_FoundationTypeDescription,
                        COUNT(*) as PileCount
                    FROM tbl_DeepFoundation df
                    LEFT JOIN lkp_DeepFoundationType lkp ON df.txt_PileType = lkp.txt_FoundationTypeCode
                    WHERE df.lng_KeyProject = ?
                    GROUP BY df.txt_PileType, lkp.txt_FoundationTypeDescription
                    ORDER BY COUNT(*) DESC, df.txt_PileType"

                        Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                            dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                            Using reader As IDataReader = cmd.ExecuteReader()
                                Dim pileTypes As New Dictionary(Of String, Integer)
                                Dim pileDescriptions As New Dictionary(Of String, String)
                                Dim totalPiles As Integer = 0

                                While reader.Read()
                                    Dim pileType As String = SafeGetString(reader, "txt_PileType", "Unknown")
                                    Dim description As String = SafeGetString(reader, "txt_FoundationTypeDescription", "")
                                    Dim count As Integer = SafeGetInt32(reader, "PileCount", 0)

                                    ' Create display name with code and description
                                    Dim displayName As String = If(String.IsNullOrEmpty(description), pileType, description)
                                    If Not String.IsNullOrEmpty(description) AndAlso description <> pileType Then
                                        displayName = $"{pileType}: {description}"
                                    End If

                                    ' Assignment by key overwrites rather than adds. If two result
                                    ' rows produce the same display name, only the later count is
                                    ' kept here, while totalPiles still includes both, so
                                    ' TotalPiles can exceed the sum of the PileTypes values.
                                    pileTypes(displayName) = count
                                    ' Keyed by the raw pile type code, not the display name, so
                                    ' lookups by code can recover the description, including an
                                    ' empty one.
                                    pileDescriptions(pileType) = description
                                    totalPiles += count
                                End While

                                ' The key sets differ by branch. PileDescriptions and
                                ' PileTypeSummary are written only when at least one pile row was
                                ' read, so consumers must check for them before reading.
                                If pileTypes.Count > 0 Then
                                    stats("PileTypes") = pileTypes
                                    stats("PileDescriptions") = pileDescriptions
                                    stats("TotalPiles") = totalPiles
                                    stats("UniquePileTypes") = pileTypes.Count

                                    ' Create summary list for quick reference
                                    Dim pileTypeSummary As New List(Of String)
                                    ' Each entry becomes "count name", joined in the dictionary's
                                    ' enumeration order. For example, 12 "P1: Pipe" and 3 "H" give
                                    ' "12 P1: Pipe, 3 H".
                                    For Each kvp In pileTypes
                                        pileTypeSummary.Add($"{kvp.Value} {kvp.Key}")
                                    Next
                                    stats("PileTypeSummary") = String.Join(", ", pileTypeSummary)
                                Else
                                    ' With no piles, PileTypes still holds one sentinel entry with
                                    ' count 0, so it is never empty. UniquePileTypes is 0 rather
                                    ' than 1, and code that counts the dictionary's entries must
                                    ' not treat the sentinel as a real type.
                                    stats("PileTypes") = New Dictionary(Of String, Integer) From {{"No piles found", 0}}
                                    stats("TotalPiles") = 0
                                    stats("UniquePileTypes") = 0
                                End If
                            End Using
                        End Using
                    Catch ex As Exception
                        ' A failed pile query is reported the same way as the empty case, but the
                        ' exception message is placed into the sentinel key.
                        stats("PileTypes") = New Dictionary(Of String, Integer) From {{$"Error: {ex.Message}", 0}}
                        stats("TotalPiles") = 0
                        stats("UniquePileTypes") = 0
                    End Try

                    ' Get load test count
                    Try
                        Dim sql As String = "
                    SELECT COUNT(*) as LoadTestCount
                    FROM tbl_LoadTest
                    WHERE lng_KeyProject = ?"

                        Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                            dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                            Dim result = cmd.ExecuteScalar()
                            ' ExecuteScalar returning Nothing gives 0. A value CInt cannot convert
                            ' throws and is caught below, which also gives 0, so a failure is
                            ' indistinguishable from a project with no load tests.
                            stats("LoadTestCount") = If(result IsNot Nothing, CInt(result), 0)
                        End Using
                    Catch ex As Exception
                        stats("LoadTestCount") = 0
                    End Try

                    ' Get exploration type counts for context
                    Try
                        Dim sql As String = "
                    SELECT 
                        txt_KeyExplorationType,
                        COUNT(*) as ExplorationCount
                    FROM tbl_Exploration
                    WHERE lng_KeyProject = ?
                    GROUP BY txt_KeyExplorationType
                    ORDER BY COUNT(*) DESC"

                        Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                            dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                            Using reader As IDataReader = cmd.ExecuteReader()
                                Dim explorationTypes As New Dictionary(Of String, Integer)
                                Dim totalExplorations As Integer = 0

                                While reader.Read()
                                    Dim explorationType As String = SafeGetString(reader, "txt_KeyExplorationType", "Unknown")
                                    Dim count As Integer = SafeGetInt32(reader, "ExplorationCount", 0)

                                    ' Get description for exploration type
                                    Dim description As String = GetExplorationTypeDescription(explorationType)
                                    ' Counts are stored under the descriptive name, not the raw
                                    ' code. Because the lookup upper-cases its input, rows coded
                                    ' "bor" and "BOR" would both map to the BOR description, where
                                    ' the later count overwrites the earlier one while
                                    ' totalExplorations adds both.
                                    explorationTypes(description) = count
                                    totalExplorations += count
                                End While

                                ' Written even when no rows came back, giving an empty dictionary
                                ' and a total of 0. The pile section inserts a sentinel entry
                                ' instead.
                                stats("ExplorationTypes") = explorationTypes
                                stats("TotalExplorations") = totalExplorations
                            End Using
                        End Using
                    Catch ex As Exception
                        stats("ExplorationTypes") = New Dictionary(Of String, Integer) From {{"Error getting explorations", 0}}
                        stats("TotalExplorations") = 0
                    End Try

                    ' Get construction methods for context
                    Try
                        Dim sql As String = "
                    SELECT 
                        df.txt_ConstructionMethodCode,
                        lkp.txt_ConstrMethodDescription,
                        COUNT(*) as MethodCount
                    FROM tbl_DeepFoundation df
                    LEFT JOIN lkp_ConstructionMethod lkp ON df.txt_ConstructionMethodCode = lkp.txt_ConstrMethodCode
                    WHERE df.lng_KeyProject = ?
                    GROUP BY df.txt_ConstructionMethodCode, lkp.txt_ConstrMethodDescription
                    ORDER BY COUNT(*) DESC"

                        Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                            dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                            Using reader As IDataReader = cmd.ExecuteReader()
                                Dim constructionMethods As New Dictionary(Of String, Integer)

                                While reader.Read()
                                    Dim methodCode As String = SafeGetString(reader, "txt_ConstructionMethodCode", "Unknown")
                                    Dim methodDesc As String = SafeGetString(reader, "txt_ConstrMethodDescription", "")
                                    Dim count As Integer = SafeGetInt32(reader, "MethodCount", 0)

                                    ' Unlike the pile display name, the code is always prefixed
                                    ' whenever a description exists, even if the description
                                    ' equals the code. For example, code "C" with description "C"
                                    ' gives "C: C".
                                    Dim displayName As String = If(String.IsNullOrEmpty(methodDesc), methodCode, $"{methodCode}: {methodDesc}")
                                    constructionMethods(displayName) = count
                                End While

                                stats("ConstructionMethods") = constructionMethods
                            End Using
                        End Using
                    Catch ex As Exception
                        stats("ConstructionMethods") = New Dictionary(Of String, Integer) From {{"Error getting methods", 0}}
                    End Try

                End Using

            Catch ex As Exception
                ' If database connection fails, provide basic error info
                stats("PileTypes") = New Dictionary(Of String, Integer) From {{$"Database Error: {ex.Message}", 0}}
                ' Only these four keys are set on this path. ExplorationTypes, TotalExplorations
                ' and ConstructionMethods are absent, and any values the inner blocks already
                ' wrote under these keys are overwritten.
                stats("LoadTestCount") = 0
                stats("TotalPiles") = 0
                stats("UniquePileTypes") = 0
            End Try

            ' Every path returns a dictionary rather than throwing, so errors appear only as
            ' entries and zero counts inside it.
            Return stats
        End Function

        ''' <summary>
        ''' Helper function to get exploration type descriptions
        ''' </summary>
        Private Function GetExplorationTypeDescription(exploType As String) As String
            ' Lookup is case-insensitive through ToUpper. A Nothing input yields Nothing from the
            ' ?. operator, matches no Case, and falls to Case Else, which returns "Unknown".
            Select Case exploType?.ToUpper()
                Case "BOR"
                    Return "BOR: Standard Penetration Test Boring"
                Case "CPT"
                    Return "CPT: Cone Penetration Test"
                Case "PMT"
                    Return "PMT: Pressuremeter Test"
                Case "DMT"
                    Return "DMT: Dilatometer Test"
                Case "VST"
                    Return "VST: Vane Shear Test"
                Case "DYN"
                    Return "DYN: Dynamic Measurements"
                Case "GWM"
                    Return "GWM: Groundwater Monitoring"
                Case Else
                    ' Unrecognised codes are returned unchanged, so for example "XYZ" shows as
                    ' "XYZ". Only null or empty input becomes "Unknown".
                    Return If(String.IsNullOrEmpty(exploType), "Unknown", exploType)
            End Select
        End Function

    End Class

End Module
