' Reads one project's header record and all of its deep foundation records through parameterized
' queries, mapping each row into FHWAProjectInfo or FHWAFoundation objects. GetProjectInfo fills
' identification, location and contact fields, and builds two display summaries, Location and
' Engineer, by joining only the non-empty parts. GetDeepFoundations walks every foundation row for
' a project in pile-designation order. For each row it runs further queries on the same connection
' for lookup descriptions, type-specific section properties and, for "BC" piles only, a bottom
' clean-out method. Lookup failures become empty strings, and section-property failures become an
' "Error" dictionary entry, so neither stops the import.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Module MOD_ImportFHWAdatabase

#Region "Classes"


    Partial Public Class FHWADataRetriever


#Region "ProjectInfo"



        ''' <summary>
        ''' Gets detailed project information from tbl_Project by ProjectKey
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="projectKey">Project key to retrieve</param>
        ''' <returns>FHWAProjectInfo object containing mapped project information</returns>
        Private Function GetProjectInfo(connection As IDbConnection, projectKey As Integer) As FHWAProjectInfo
            ' The key is set before the query runs, so a project with no matching row still comes
            ' back carrying its key, with every other field left at its initial value.
            Dim projectInfo As New FHWAProjectInfo()
            projectInfo.ProjectKey = projectKey

            ' The single ? placeholder is positional and is bound to projectKey by the one
            ' CreateParameter call below.
            Dim sql As String = "
    SELECT 
        lng_KeyProject,
        txt_SourceDb,
        txt_ProjectName,
        txt_Address,
        txt_City,
        txt_County,
        txt_StateCode,
        txt_CountryCode,
        txt_USCSPredominant,
        txt_ASTMPredominant,
        dbl_Latitude,
        dbl_Longitude,
        txt_VerticalDatumCode,
        txt_HorizontalDatumCode,
        txt_GeologicProvinceCode,
        txt_GeologicUnit,
        txt_GeneralSoilDescription,
        txt_ProjectID,
        txt_Title,
        mem_Remarks,
        txt_Owner,
        txt_DataSourceCompanyAgency,
        txt_DataSourceFirstname,
        txt_DataSourceLastname,
        txt_DataSourcePhone,
        txt_DataSourceEmail,
        txt_PrimeConsultant,
        txt_GeotechnicalConsultant,
        txt_GeneralContractor,
        txt_Publication,
        txt_CreatedBy,
        dte_AddDate,
        txt_ModifiedBy,
        dte_ModifiedDate
    FROM tbl_Project 
    WHERE lng_KeyProject = ?"

            Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                ' Use CreateParameter
                dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                Using reader As IDataReader = cmd.ExecuteReader()
                    ' Only the first row is read, and a missing row skips all mapping. In that
                    ' case the caller receives the object with only ProjectKey assigned by this
                    ' method.
                    If reader.Read() Then

                        ' ===== PRIMARY IDENTIFICATION (Tab 1) =====
                        projectInfo.ProjectName = SafeGetString(reader, "txt_ProjectName", "")

                        ' Falls back to the title when the project name is empty. Title is still
                        ' read on its own below, so both properties may end up holding the same
                        ' text.
                        If String.IsNullOrEmpty(projectInfo.ProjectName) Then
                            projectInfo.ProjectName = SafeGetString(reader, "txt_Title", "")
                        End If

                        projectInfo.Title = SafeGetString(reader, "txt_Title", "")
                        projectInfo.ProjectID = SafeGetString(reader, "txt_ProjectID", "")
                        ' The memo remarks column is stored as Description.
                        projectInfo.Description = SafeGetString(reader, "mem_Remarks", "")

                        ' ===== LOCATION (Tab 2) =====
                        projectInfo.MyAddress = SafeGetString(reader, "txt_Address", "")
                        projectInfo.MyCity = SafeGetString(reader, "txt_City", "")
                        projectInfo.MyState = SafeGetString(reader, "txt_StateCode", "")

                        ' Map country code to full name
                        Dim rawCountryCode As String = SafeGetString(reader, "txt_CountryCode", "")
                        ' MyCountry gets the mapped display name while CountryCode, set further
                        ' down, keeps the raw code. The Location summary uses the mapped name.
                        projectInfo.MyCountry = MapCountryCodeToName(rawCountryCode)

                        ' Extract year from date (report requires just year as string)
                        Dim addDate As DateTime? = SafeGetDateTime(reader, "dte_AddDate")

                        ' A date in any year yields that year's number as text, for example year
                        ' 2005 becomes "2005"; with no date MyYear becomes "".
                        If addDate.HasValue Then
                            projectInfo.MyYear = addDate.Value.Year.ToString()
                            ' DateCreated is assigned only when a date exists. Otherwise it keeps
                            ' whatever value the new object started with.
                            projectInfo.DateCreated = addDate ' Keep full date for date-range filtering
                        Else
                            projectInfo.MyYear = ""
                        End If

                        projectInfo.County = SafeGetString(reader, "txt_County", "")
                        ' StateCode and MyState are read from the same txt_StateCode column, so
                        ' they always hold the same text.
                        projectInfo.StateCode = SafeGetString(reader, "txt_StateCode", "")
                        projectInfo.CountryCode = SafeGetString(reader, "txt_CountryCode", "")

                        ' ===== BUILD LOCATION SUMMARY =====
                        Dim locationParts As New List(Of String)

                        ' Each part is added only when non-empty, in the fixed order address,
                        ' city, county, state, country. This keeps the joined summary free of
                        ' empty segments and doubled separators.
                        If Not String.IsNullOrEmpty(projectInfo.MyAddress) Then locationParts.Add(projectInfo.MyAddress)
                        If Not String.IsNullOrEmpty(projectInfo.MyCity) Then locationParts.Add(projectInfo.MyCity)
                        ' The word " County" is appended here, so a county stored as "Story"
                        ' appears as "Story County".
                        If Not String.IsNullOrEmpty(projectInfo.County) Then locationParts.Add(projectInfo.County & " County")
                        If Not String.IsNullOrEmpty(projectInfo.MyState) Then locationParts.Add(projectInfo.MyState)

                        If Not String.IsNullOrEmpty(projectInfo.MyCountry) Then
                            Dim country As String = projectInfo.MyCountry.ToUpper()

                            ' Compares against the upper-cased mapped name. Codes "US" and "USA"
                            ' map to "United States", which becomes "UNITED STATES" here and is
                            ' left out of the summary, while any other country is appended.
                            Select Case country
                                Case "USA", "UNITED STATES"
                                    ' Skip for USA
                                Case Else
                                    locationParts.Add(projectInfo.MyCountry)
                            End Select
                        End If

                        ' Worked example: city "Ames", county "Story", state "IA", country code
                        ' "US" and no address give "Ames, Story County, IA". With every part
                        ' empty, Location is "".
                        projectInfo.Location = String.Join(", ", locationParts)

                        ' ===== BUILD ENGINEER/ORGANIZATION SUMMARY =====
                        Dim engineerParts As New List(Of String)

                        ' These three values are kept on the object and also feed the Engineer
                        ' summary. The prime consultant is read into a local only, so it appears
                        ' in the summary alone.
                        projectInfo.GeotechnicalConsultant = SafeGetString(reader, "txt_GeotechnicalConsultant", "")
                        projectInfo.DataSourceCompany = SafeGetString(reader, "txt_DataSourceCompanyAgency", "")
                        projectInfo.GeneralContractor = SafeGetString(reader, "txt_GeneralContractor", "")

                        Dim primeConsultant As String = SafeGetString(reader, "txt_PrimeConsultant", "")

                        ' Summary order is geotech, prime, source company, contact, contractor,
                        ' each labelled and added only when non-empty.
                        If Not String.IsNullOrEmpty(projectInfo.GeotechnicalConsultant) Then engineerParts.Add("Geotech: " & projectInfo.GeotechnicalConsultant)
                        If Not String.IsNullOrEmpty(primeConsultant) Then engineerParts.Add("Prime: " & primeConsultant)
                        If Not String.IsNullOrEmpty(projectInfo.DataSourceCompany) Then engineerParts.Add("Source: " & projectInfo.DataSourceCompany)

                        Dim firstName As String = SafeGetString(reader, "txt_DataSourceFirstname", "")
                        Dim lastName As String = SafeGetString(reader, "txt_DataSourceLastname", "")
                        Dim phone As String = SafeGetString(reader, "txt_DataSourcePhone", "")
                        Dim email As String = SafeGetString(reader, "txt_DataSourceEmail", "")

                        ' A contact entry is built when at least one name part exists. Phone and
                        ' email alone, with both names empty, add nothing.
                        If Not String.IsNullOrEmpty(firstName) OrElse Not String.IsNullOrEmpty(lastName) Then

                            ' Trim removes the joining space when one name part is empty, so a
                            ' first name only gives just that name with no trailing space.
                            Dim contactName As String = (firstName & " " & lastName).Trim()

                            If Not String.IsNullOrEmpty(phone) Then

                                contactName &= " (" & phone & ")"

                            End If

                            ' The email is appended after the phone without brackets. Example:
                            ' "First Last (phone) email".
                            If Not String.IsNullOrEmpty(email) Then

                                contactName &= " " & email

                            End If

                            engineerParts.Add("Contact: " & contactName)

                        End If

                        If Not String.IsNullOrEmpty(projectInfo.GeneralContractor) Then engineerParts.Add("Contractor: " & projectInfo.GeneralContractor)

                        ' Entries are joined with " | ". Example: a geotech firm G and a
                        ' contractor C with nothing else give "Geotech: G | Contractor: C".
                        projectInfo.Engineer = String.Join(" | ", engineerParts)

                        ' ===== OWNERSHIP INFO =====
                        projectInfo.Owner = SafeGetString(reader, "txt_Owner", "")

                        ' ===== GEOLOGIC/SOIL CONDITIONS =====
                        projectInfo.GeneralSoilDescription = SafeGetString(reader, "txt_GeneralSoilDescription", "")

                        ' ===== COORDINATES (convert to string, report uses string) =====
                        Try
                            ' The null-conditional skips ToString when no value comes back, so a
                            ' missing coordinate leaves Latitude as Nothing rather than "".
                            projectInfo.Latitude = SafeGetDouble(reader, "dbl_Latitude", Nothing)?.ToString()
                            projectInfo.Longitude = SafeGetDouble(reader, "dbl_Longitude", Nothing)?.ToString()
                        Catch ex As Exception
                            ' Any exception from either coordinate read clears both values. A
                            ' latitude already read is overwritten with "" if the longitude read
                            ' fails.
                            projectInfo.Latitude = ""
                            projectInfo.Longitude = ""
                        End Try

                        ' Set to 1 for every project, whatever the stored data contains.
                        projectInfo.UnitSystem = 1 ' Fixed to 1 (English units)

                        ' ===== DEBUG OUTPUT =====
                        Console.WriteLine($"Project Info Retrieved for Project {projectKey}:")
                        Console.WriteLine($"  Name: {projectInfo.ProjectName}")
                        Console.WriteLine($"  Address: {projectInfo.MyAddress}")
                        Console.WriteLine($"  City: {projectInfo.MyCity}")
                        Console.WriteLine($"  State: {projectInfo.MyState}")
                        Console.WriteLine($"  Country: {projectInfo.MyCountry}")
                        Console.WriteLine($"  Year: {projectInfo.MyYear}")

                    End If
                End Using
            End Using

            ' Returned whether or not a row was found, so callers cannot tell a missing project
            ' from one whose fields are all empty, except by inspecting the fields.
            Return projectInfo
        End Function

        ''' <summary>
        ''' Normalises a country code to a display name by upper-casing and trimming before matching
        ''' two-letter, three-letter and a few informal forms. For example, "gb " gives "United
        ''' Kingdom" and "Ger" gives "Germany".
        ''' </summary>
        Private Function MapCountryCodeToName(countryCode As String) As String
            ' Null or empty input returns "", which the Location summary then leaves out.
            If String.IsNullOrEmpty(countryCode) Then Return ""

            Select Case countryCode.ToUpper().Trim()
                Case "USA", "US"
                    Return "United States"
                Case "CAN", "CA", "CANADA"
                    Return "Canada"
                Case "MEX", "MX", "MEXICO"
                    Return "Mexico"
                Case "GBR", "GB", "UK"
                    Return "United Kingdom"
                Case "FRA", "FR"
                    Return "France"
                Case "DEU", "DE", "GER"
                    Return "Germany"
                Case "JPN", "JP"
                    Return "Japan"
                Case "AUS", "AU"
                    Return "Australia"
                Case "BRA", "BR"
                    Return "Brazil"
                Case "CHN", "CN"
                    Return "China"
                Case "IND", "IN"
                    Return "India"
                Case "RUS", "RU"
                    Return "Russia"
                ' Unrecognised input is returned exactly as passed, without the trim or
                ' upper-casing used for matching. So " nz" comes back as " nz" and is appended to
                ' Location as written.
                Case Else
                    ' Return as-is if unknown code, so data isn't lost
                    Return countryCode
            End Select
        End Function
#End Region 'PROJECT INFO

#Region "deep foundation"

        ''' <summary>
        ''' Gets deep foundation records from tbl_DeepFoundation table
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="projectKey">Project key to retrieve foundations for</param>
        ''' <returns>List of FHWAFoundation objects</returns>
        Private Function GetDeepFoundations(connection As IDbConnection, projectKey As Integer) As List(Of FHWAFoundation)
            ' An empty list is returned when the project has no foundation rows.
            Dim foundations As New List(Of FHWAFoundation)

            ' Build SQL query
            Dim sql As String = "
SELECT 
    lng_KeyProject,
    lng_KeyDeepFoundation,
    txt_PileDesignation,
    txt_PileType,
    txt_ConstructionMethodCode,
    txt_GeometryCode,
    txt_TipTreatmentCode,
    dbl_GroundElevation,
    dbl_TopElevation,
    dbl_TipElevation,
    dbl_TotalLength,
    dbl_EmbeddedLength,
    dbl_PermanentCasedLength,
    dbl_PermanentCasingBottomElevation,
    dte_InstallStartDate,
    dte_InstallEndDate,
    txt_InstallationSubcontractor,
    dbl_Latitude,
    dbl_Longitude,
    txt_Remarks
FROM tbl_DeepFoundation 
WHERE lng_KeyProject = ?
ORDER BY txt_PileDesignation"

            Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                ' Use CreateParameter to handle Access vs SQL Server conversion
                dbConnection.CreateParameter("@ProjectKey", projectKey, cmd)

                Using reader As IDataReader = cmd.ExecuteReader()
                    ' Each row produces one FHWAFoundation. All lookups for that row finish before
                    ' the next Read.
                    While reader.Read()
                        Dim foundation As New FHWAFoundation()

                        ' Basic identification
                        foundation.FoundationKey = SafeGetInt32(reader, "lng_KeyDeepFoundation", 0)
                        foundation.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                        foundation.PileDesignation = SafeGetString(reader, "txt_PileDesignation", "")

                        ' Pile classification
                        foundation.PileType = SafeGetString(reader, "txt_PileType", "")
                        foundation.ConstructionMethod = SafeGetString(reader, "txt_ConstructionMethodCode", "")

                        ' Physical properties
                        foundation.Length = SafeGetDouble(reader, "dbl_TotalLength", Nothing)
                        ' EmbeddedLength is nullable, as the HasValue check further down relies
                        ' on, so a missing value stays distinct from zero.
                        foundation.EmbeddedLength = SafeGetDouble(reader, "dbl_EmbeddedLength", Nothing)

                        ' Elevation data
                        foundation.GroundElevation = SafeGetDouble(reader, "dbl_GroundElevation", Nothing)
                        ' Only ground and tip elevations are mapped. The top elevation, casing
                        ' bottom elevation and install end date selected by the query are not
                        ' copied to the object.
                        foundation.TipElevation = SafeGetDouble(reader, "dbl_TipElevation", Nothing)

                        ' Installation data
                        foundation.InstallDate = SafeGetDateTime(reader, "dte_InstallStartDate")

                        ' Location data
                        foundation.Latitude = SafeGetDouble(reader, "dbl_Latitude", Nothing)
                        foundation.Longitude = SafeGetDouble(reader, "dbl_Longitude", Nothing)

                        ' Remarks
                        foundation.Remarks = SafeGetString(reader, "txt_Remarks", "")

                        ' Geometry, tip treatment and casing fields are read after the main
                        ' groups. TipTreatmentCode must be set before the tip treatment
                        ' description lookup below uses it.
                        foundation.GeometryCode = SafeGetString(reader, "txt_GeometryCode", "")
                        foundation.TipTreatmentCode = SafeGetString(reader, "txt_TipTreatmentCode", "")
                        foundation.PermanentCasedLength = SafeGetDouble(reader, "dbl_PermanentCasedLength", Nothing)
                        foundation.InstallationSubcontractor = SafeGetString(reader, "txt_InstallationSubcontractor", "")

                        ' Lookup human-readable descriptions
                        foundation.PileTypeDescription = GetPileTypeDescription(connection, foundation.PileType)

                        ' Each description lookup is a separate query per foundation, so a project
                        ' with N piles runs at least 4N extra queries.
                        foundation.ConstructionMethodDescription = GetConstructionMethodDescription(connection, foundation.ConstructionMethod)

                        ' Tip treatment descriptions are keyed on both pile type and treatment
                        ' code, because the lookup table is filtered by the two together.
                        foundation.TipTreatmentDescription = GetTipTreatmentDescription(connection, foundation.PileType,
                                                                                        foundation.TipTreatmentCode)
                        ' The returned dictionary may hold only an "Error" entry instead of
                        ' properties. That happens for an unknown pile type or a failed fetch.
                        foundation.SectionProperties = GetPileSectionProperties(connection, foundation.FoundationKey,
                                                                                foundation.PileType, foundation.ProjectKey)
                        If foundation.EmbeddedLength.HasValue Then
                            Console.WriteLine($"Foundation {foundation.PileDesignation}: Total={foundation.Length} mm, Embedded={foundation.EmbeddedLength} mm")
                        Else
                            Console.WriteLine($"Foundation {foundation.PileDesignation}: Total={foundation.Length} mm, Embedded=NULL")
                        End If

                        ' Upper-casing makes the match case-insensitive, so "bc" also qualifies.
                        ' Only this type gets the extra query, even though the section-property
                        ' dispatcher treats "BC", "MI" and "FC" alike.
                        If foundation.PileType?.ToUpper() = "BC" Then
                            Dim cleanOut As (String, String) = GetBottomCleanOutMethod(connection, foundation.ProjectKey,
                                                                                        foundation.FoundationKey)
                            ' Item1 holds the clean-out method and Item2 its description.
                            foundation.BottomCleanOutMethod = cleanOut.Item1
                            foundation.BottomCleanOutDescription = cleanOut.Item2

                            Console.WriteLine(
                                $"Enhanced foundation {foundation.PileDesignation} with cleanout: {cleanOut.Item1}")
                        End If
                        ' Added after all enrichment, so every list entry already carries its
                        ' descriptions and section properties.
                        foundations.Add(foundation)

                    End While
                End Using
            End Using

            Return foundations
        End Function

        ''' <summary>
        ''' Gets pile type description from lookup table
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="pileType">Pile type code</param>
        ''' <returns>Pile type description or empty string</returns>
        Private Function GetPileTypeDescription(connection As IDbConnection, pileType As String) As String
            ' Empty codes return "" without touching the database.
            If String.IsNullOrEmpty(pileType) Then Return ""

            Try
                Dim sql As String = "SELECT txt_FoundationTypeDescription FROM lkp_DeepFoundationType WHERE txt_FoundationTypeCode = ?"
                Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    ' Use CreateParameter to handle Access vs SQL Server conversion
                    dbConnection.CreateParameter("@PileType", pileType, cmd)

                    ' ExecuteScalar yields Nothing when no row matches. A DBNull value is not
                    ' Nothing, and its ToString gives "", so both cases end up as an empty
                    ' description.
                    Dim result = cmd.ExecuteScalar()
                    Return If(result IsNot Nothing, result.ToString(), "")
                End Using
            Catch
                ' The bare Catch turns any failure, such as a missing lookup table, into "". The
                ' foundation import therefore continues with a blank description.
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Gets construction method description from lookup table
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="constructionMethod">Construction method code</param>
        ''' <returns>Construction method description or empty string</returns>
        Private Function GetConstructionMethodDescription(connection As IDbConnection, constructionMethod As String) As String
            ' Same contract as the pile type lookup: an empty code returns "" with no query.
            If String.IsNullOrEmpty(constructionMethod) Then Return ""

            Try
                Dim sql As String = "SELECT txt_ConstrMethodDescription FROM lkp_ConstructionMethod WHERE txt_ConstrMethodCode = ?"
                Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    ' Use CreateParameter to handle Access vs SQL Server conversion
                    dbConnection.CreateParameter("@ConstructionMethod", constructionMethod, cmd)

                    Dim result = cmd.ExecuteScalar()
                    Return If(result IsNot Nothing, result.ToString(), "")
                End Using
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Gets tip treatment description from lookup table
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="pileType">Pile type code</param>
        ''' <param name="tipTreatmentCode">Tip treatment code</param>
        ''' <returns>Tip treatment description or empty string</returns>
        Private Function GetTipTreatmentDescription(connection As IDbConnection, pileType As String, tipTreatmentCode As String) As String
            ' Both keys are required; if either is empty, no query runs.
            If String.IsNullOrEmpty(pileType) OrElse String.IsNullOrEmpty(tipTreatmentCode) Then Return ""

            Try
                ' The two ? placeholders are bound by position under OleDb and ODBC, not by
                ' parameter name.
                Dim sql As String = "SELECT txt_TipTreatmentDescription FROM lkp_PileTipTreatment WHERE txt_FoundationTypeCode = ? AND txt_TipTreatmentCode = ?"
                Using cmd As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    ' Use CreateParameter to handle Access vs SQL Server conversion
                    dbConnection.CreateParameter("@PileType", pileType, cmd)
                    ' Must follow the pile-type parameter so the values line up with the
                    ' placeholder order in the WHERE clause.
                    dbConnection.CreateParameter("@TipTreatmentCode", tipTreatmentCode, cmd)

                    Dim result = cmd.ExecuteScalar()
                    Return If(result IsNot Nothing, result.ToString(), "")
                End Using
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Gets type-specific section properties for pile
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="foundationKey">Pile foundation key</param>
        ''' <param name="pileType">Pile type code</param>
        ''' <param name="projectKey">Project key for database-specific logic</param>
        ''' <returns>Dictionary containing section properties</returns>
        Private Function GetPileSectionProperties(connection As IDbConnection, foundationKey As Integer,
                                                pileType As String, projectKey As Integer) As Dictionary(Of String, Object)
            ' Replaced by the helper's dictionary on every matched type. This initial instance
            ' survives only on the unknown-type path or when a helper throws.
            Dim sectionProps As New Dictionary(Of String, Object)

            Try
                ' Matching is case-insensitive. A null or empty pileType matches no case and
                ' produces "Unknown pile type: " with nothing after the colon.
                Select Case pileType?.ToUpper()
                    Case "SH"
                        sectionProps = GetHPileSectionProperties(connection, foundationKey, projectKey)
                    ' Closed and open steel pipe codes share one property reader, as do the three
                    ' shaft-type codes on the next case.
                    Case "SPC", "SPO"
                        sectionProps = GetSteelPipeSectionProperties(connection, foundationKey, projectKey)
                    Case "BC", "MI", "FC"
                        sectionProps = GetDrilledShaftSectionProperties(connection, foundationKey, projectKey)
                    Case "AC"
                        sectionProps = GetAugerCastSectionProperties(connection, foundationKey, projectKey)
                    Case "M"
                        sectionProps = GetMonotubeSectionProperties(connection, foundationKey, projectKey)
                    Case "ST"
                        sectionProps = GetStepTaperSectionProperties(connection, foundationKey, projectKey)
                    Case "T"
                        sectionProps = GetTimberSectionProperties(connection, foundationKey, projectKey)
                    Case "SC"
                        sectionProps = GetPolyconcreteSectionProperties(connection, foundationKey, projectKey)
                    Case "CC"
                        sectionProps = GetConcreteCylinderSectionProperties(connection, foundationKey, projectKey)
                    Case Else
                        sectionProps("Error") = $"Unknown pile type: {pileType}"
                End Select
            Catch ex As Exception
                ' Any exception from a helper is stored as an "Error" entry carrying its message.
                ' Callers learn of failures only by checking for this key, not through exceptions.
                sectionProps("Error") = $"Error getting section properties: {ex.Message}"
            End Try

            ' Never Nothing when the Else or Catch paths are taken. On the matched paths it is
            ' whatever the type-specific helper returned.
            Return sectionProps
        End Function

#End Region 'deep foundation
    End Class

#End Region 'Classes



End Module
