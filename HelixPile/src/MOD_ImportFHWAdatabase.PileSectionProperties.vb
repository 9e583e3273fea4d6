' Reads one row of cross-section properties for a single deep foundation from the table for its
' pile type and returns it as a string-keyed dictionary. Every method takes the same path: it runs
' a parameterized SELECT filtered by foundation and project keys, builds the command and reader
' through dbConnection on the caller's connection, reads the first row, and copies each column
' into a key named after the column without its type prefix. The methods share no state apart from
' the connection passed in and the SafeGet helpers; none of them opens or closes that connection.
' An empty dictionary means no row matched, and an "Error" key carries the message when any step
' throws. Of these readers, only the step taper one converts values, and only it and the timber
' reader write to the console.
Partial Module MOD_ImportFHWAdatabase
    Partial Public Class FHWADataRetriever

#Region "Pile Type Property Methods"

#Region "Standard Pile Types"

        ''' <summary>
        ''' Retrieves H-Pile section properties from database
        ''' Matches: tbl_DescriptionHPile
        ''' </summary>
        Private Function GetHPileSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            ' Created fresh on each call and handed to the caller. Keys use the default
            ' case-sensitive comparison, so any lookup must match the spelling written below
            ' exactly.
            Dim properties As New Dictionary(Of String, Object)

            ' The WHERE clause uses positional ? markers, so values bind in the order they are
            ' added rather than by the @ names given below. Every column read further down has to
            ' appear in this SELECT list.
            Dim sql As String = "
        SELECT 
            txt_HpileCode,
            dbl_WeightPerUnitLength,
            dbl_CrossSectionArea,
            dbl_DepthSection,
            dbl_FlangeWidth,
            dbl_FlangeDepth,
            dbl_WebThickness,
            dbl_MomentInertiaXX,
            dbl_MomentInertiaYY,
            dbl_SteelModulus,
            dbl_SteelYieldStrength
        FROM tbl_DescriptionHPile
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                ' The command and the reader are both in Using blocks, so they are disposed even
                ' when a read throws. The connection is only borrowed and stays as the caller left
                ' it.
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    ' Foundation key first, then project key, matching the order of the ? markers.
                    ' Swapping these two calls would query a different pair of keys without
                    ' raising any error.
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        ' Only the first matching row is read. If nothing matches, the dictionary
                        ' comes back empty with no Error key, which lets a caller tell a missing
                        ' record from a failure.
                        If reader.Read() Then
                            ' Each key is the column name with its type prefix dropped; for
                            ' example, txt_HpileCode becomes HpileCode. Text columns fall back to
                            ' an empty string and numeric columns to Nothing.
                            properties("HpileCode") = SafeGetString(reader, "txt_HpileCode", "")
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("DepthSection") = SafeGetDouble(reader, "dbl_DepthSection", Nothing)
                            properties("FlangeWidth") = SafeGetDouble(reader, "dbl_FlangeWidth", Nothing)
                            properties("FlangeDepth") = SafeGetDouble(reader, "dbl_FlangeDepth", Nothing)
                            properties("WebThickness") = SafeGetDouble(reader, "dbl_WebThickness", Nothing)
                            properties("MomentInertiaXX") = SafeGetDouble(reader, "dbl_MomentInertiaXX", Nothing)
                            properties("MomentInertiaYY") = SafeGetDouble(reader, "dbl_MomentInertiaYY", Nothing)
                            properties("SteelModulus") = SafeGetDouble(reader, "dbl_SteelModulus", Nothing)
                            properties("SteelYieldStrength") = SafeGetDouble(reader, "dbl_SteelYieldStrength", Nothing)
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Any exception, from building the command through reading a column, is caught and
                ' stored as an Error entry rather than rethrown. Values copied before the failure
                ' remain, so one result can hold partial data as well as an Error key.
                properties("Error") = $"H-Pile properties error: {ex.Message}"
            End Try

            ' Returned in every case: filled, empty, or carrying an Error entry.
            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Steel Pipe section properties from database
        ''' Matches: tbl_DescriptionSteelPipe
        ''' </summary>
        Private Function GetSteelPipeSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Thirteen columns are selected. The two YN columns are read as text and the other
            ' eleven as doubles, so no flag is parsed into a Boolean here.
            Dim sql As String = "
        SELECT 
            dbl_WallThickness,
            dbl_OuterDiameter,
            dbl_InnerDiameter,
            dbl_CrossSectionArea,
            dbl_EndArea,
            dbl_MomentInertia,
            dbl_WeightPerUnitLength,
            dbl_SteelModulus,
            dbl_SteelYieldStrength,
            txt_ConcreteFilledYN,
            dbl_ConcreteDepth,
            dbl_ConcreteStrength,
            txt_ArtificialPlugYN
        FROM tbl_DescriptionSteelPipe
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                ' Same command, parameter and reader sequence as the H-pile reader, with the same
                ' positional binding order.
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            ' Values are copied exactly as stored in the table, with no unit
                            ' conversion applied.
                            properties("WallThickness") = SafeGetDouble(reader, "dbl_WallThickness", Nothing)
                            properties("OuterDiameter") = SafeGetDouble(reader, "dbl_OuterDiameter", Nothing)
                            properties("InnerDiameter") = SafeGetDouble(reader, "dbl_InnerDiameter", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("EndArea") = SafeGetDouble(reader, "dbl_EndArea", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            properties("SteelModulus") = SafeGetDouble(reader, "dbl_SteelModulus", Nothing)
                            properties("SteelYieldStrength") = SafeGetDouble(reader, "dbl_SteelYieldStrength", Nothing)
                            ' The flag stays a raw string, so callers have to compare the text
                            ' themselves. When no value can be read, it falls back to an empty
                            ' string rather than to Y or N.
                            properties("ConcreteFilledYN") = SafeGetString(reader, "txt_ConcreteFilledYN", "")
                            properties("ConcreteDepth") = SafeGetDouble(reader, "dbl_ConcreteDepth", Nothing)
                            properties("ConcreteStrength") = SafeGetDouble(reader, "dbl_ConcreteStrength", Nothing)
                            properties("ArtificialPlugYN") = SafeGetString(reader, "txt_ArtificialPlugYN", "")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' The prefix names the pile type, so the message text shows which reader failed.
                properties("Error") = $"Steel pipe properties error: {ex.Message}"
            End Try

            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Drilled Shaft section properties from database
        ''' Matches: tbl_DescriptionDrilledShaft
        ''' </summary>
        Private Function GetDrilledShaftSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' The main, socket and casing diameters are selected as separate columns. None of them
            ' is derived from another here.
            Dim sql As String = "
        SELECT 
            dbl_DiameterMain,
            dbl_DiameterSocket,
            dbl_PermanentCasingInnerDiameter,
            dbl_PermanentCasingThickness,
            dbl_CrossSectionArea,
            dbl_MomentInertia,
            dbl_ConcreteStrength,
            dbl_ConcreteModulus,
            dbl_WeightPerUnitLength,
            txt_ReinforcementCode,
            dbl_ReinforcementTotalXArea,
            dbl_ReinforcementYieldStrength
        FROM tbl_DescriptionDrilledShaft
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        ' If the key pair matches more than one row, the rest are ignored. Which
                        ' row comes first is not fixed, because the query has no ORDER BY.
                        If reader.Read() Then
                            properties("DiameterMain") = SafeGetDouble(reader, "dbl_DiameterMain", Nothing)
                            properties("DiameterSocket") = SafeGetDouble(reader, "dbl_DiameterSocket", Nothing)
                            properties("PermanentCasingInnerDiameter") = SafeGetDouble(reader, "dbl_PermanentCasingInnerDiameter", Nothing)
                            properties("PermanentCasingThickness") = SafeGetDouble(reader, "dbl_PermanentCasingThickness", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("ConcreteStrength") = SafeGetDouble(reader, "dbl_ConcreteStrength", Nothing)
                            properties("ConcreteModulus") = SafeGetDouble(reader, "dbl_ConcreteModulus", Nothing)
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            ' ReinforcementCode is the only text field in this row. The
                            ' reinforcement area and yield strength next to it are read
                            ' independently and are not checked against the code.
                            properties("ReinforcementCode") = SafeGetString(reader, "txt_ReinforcementCode", "")
                            properties("ReinforcementTotalXArea") = SafeGetDouble(reader, "dbl_ReinforcementTotalXArea", Nothing)
                            properties("ReinforcementYieldStrength") = SafeGetDouble(reader, "dbl_ReinforcementYieldStrength", Nothing)
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Same handling as the other readers: partial values stay and the Error key is
                ' added.
                properties("Error") = $"Drilled shaft properties error: {ex.Message}"
            End Try

            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Auger Cast section properties from database
        ''' Matches: tbl_DescriptionAugerCast
        ''' </summary>
        Private Function GetAugerCastSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Ten columns. Compared with the drilled shaft query, this one has a single diameter
            ' and no casing fields, and it adds the reinforcement modulus.
            Dim sql As String = "
        SELECT 
            dbl_Diameter,
            dbl_CrossSectionArea,
            dbl_MomentInertia,
            dbl_ConcreteStrength,
            dbl_ConcreteModulus,
            dbl_WeightPerUnitLength,
            txt_ReinforcementCode,
            dbl_ReinforcementTotalXArea,
            dbl_ReinforcementYieldStrength,
            dbl_ReinforcementModulus
        FROM tbl_DescriptionAugerCast
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        ' Only the first row is used, so every key below is either present
                        ' together or absent together, unless a read throws partway.
                        If reader.Read() Then
                            properties("Diameter") = SafeGetDouble(reader, "dbl_Diameter", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("ConcreteStrength") = SafeGetDouble(reader, "dbl_ConcreteStrength", Nothing)
                            properties("ConcreteModulus") = SafeGetDouble(reader, "dbl_ConcreteModulus", Nothing)
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            ' Text fallback is an empty string, unlike the numeric fields around
                            ' it, which fall back to Nothing.
                            properties("ReinforcementCode") = SafeGetString(reader, "txt_ReinforcementCode", "")
                            properties("ReinforcementTotalXArea") = SafeGetDouble(reader, "dbl_ReinforcementTotalXArea", Nothing)
                            properties("ReinforcementYieldStrength") = SafeGetDouble(reader, "dbl_ReinforcementYieldStrength", Nothing)
                            properties("ReinforcementModulus") = SafeGetDouble(reader, "dbl_ReinforcementModulus", Nothing)
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Failures are recorded only in the dictionary; this reader writes nothing to the
                ' console.
                properties("Error") = $"Auger cast properties error: {ex.Message}"
            End Try

            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Monotube section properties from database
        ''' Matches: tbl_DescriptionMonotube
        ''' </summary>
        Private Function GetMonotubeSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Only five values are stored for this type. No area, inertia or weight column is
            ' selected, so those keys never appear in its result.
            Dim sql As String = "
        SELECT 
            dbl_TopDiameter,
            dbl_TipDiameter,
            dbl_Gauge,
            dbl_TaperAngle,
            dbl_Modulus
        FROM tbl_DescriptionMonotube
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        ' The taper angle and gauge are copied as stored, and no diameter is
                        ' derived from the other here.
                        If reader.Read() Then
                            properties("TopDiameter") = SafeGetDouble(reader, "dbl_TopDiameter", Nothing)
                            properties("TipDiameter") = SafeGetDouble(reader, "dbl_TipDiameter", Nothing)
                            properties("Gauge") = SafeGetDouble(reader, "dbl_Gauge", Nothing)
                            properties("TaperAngle") = SafeGetDouble(reader, "dbl_TaperAngle", Nothing)
                            properties("Modulus") = SafeGetDouble(reader, "dbl_Modulus", Nothing)
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Same error convention as the other readers: the message is prefixed and the
                ' method returns normally.
                properties("Error") = $"Monotube properties error: {ex.Message}"
            End Try

            Return properties
        End Function

#End Region

#Region "Proprietary Pile Types"

        ''' <summary>
        ''' Retrieves Step Taper section properties from database
        ''' Matches: tbl_DescriptionStepTaper
        ''' </summary>
        Private Function GetStepTaperSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Besides the section values, this query returns the two key columns and the audit
            ' columns. The result therefore echoes which foundation and project it belongs to and
            ' who last changed the row.
            Dim sql As String = "
        SELECT 
            lng_KeyProject,
            lng_KeyDeepFoundation,
            dbl_Diameter,
            dbl_Gauge,
            txt_ConcreteFilledYN,
            dbl_SurfaceArea,
            dbl_CrossSectionArea,
            dbl_MomentInertia,
            dbl_Modulus,
            txt_CreatedBy,
            dte_AddDate,
            txt_ModifiedBy,
            dte_ModifiedDate
        FROM tbl_DescriptionStepTaper
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            ' The key columns are read with SafeGetInt32 and a fallback of 0, so a
                            ' missing value shows up as 0 rather than Nothing.
                            properties("KeyProject") = SafeGetInt32(reader, "lng_KeyProject", 0)
                            properties("KeyDeepFoundation") = SafeGetInt32(reader, "lng_KeyDeepFoundation", 0)

                            ' Apply unit conversions from FHWA to DaldaDex for section properties
                            Dim rawDiameter As Double? = SafeGetDouble(reader, "dbl_Diameter", Nothing)
                            ' Step taper is the only pile type here that is converted from FHWA to
                            ' DaldaDex units. Every other method returns values as stored. The
                            ' table and column strings passed to the converter must match the
                            ' SELECT list exactly, since they select the conversion to apply.
                            properties("Diameter") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawDiameter, "tbl_DescriptionStepTaper", "dbl_Diameter")

                            ' The raw value is kept in a local, as with the diameter, so the
                            ' console output below can print it next to the converted figure.
                            Dim rawGauge As Double? = SafeGetDouble(reader, "dbl_Gauge", Nothing)
                            properties("Gauge") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawGauge, "tbl_DescriptionStepTaper", "dbl_Gauge")

                            Dim rawSurfaceArea As Double? = SafeGetDouble(reader, "dbl_SurfaceArea", Nothing)
                            ' Surface area goes through the converter like the other numeric
                            ' fields, but it is not printed to the console. Only diameter and
                            ' gauge show their raw values.
                            properties("SurfaceArea") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawSurfaceArea, "tbl_DescriptionStepTaper", "dbl_SurfaceArea")

                            Dim rawCrossSectionArea As Double? = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("CrossSectionArea") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawCrossSectionArea, "tbl_DescriptionStepTaper", "dbl_CrossSectionArea")

                            Dim rawMomentInertia As Double? = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            ' Moment of inertia and modulus go through the same converter. As a
                            ' result, every numeric section value returned here is in converted
                            ' units.
                            properties("MomentInertia") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawMomentInertia, "tbl_DescriptionStepTaper", "dbl_MomentInertia")

                            Dim rawModulus As Double? = SafeGetDouble(reader, "dbl_Modulus", Nothing)
                            properties("Modulus") = MOD_ImportFHWAdatabase.FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(rawModulus, "tbl_DescriptionStepTaper", "dbl_Modulus")

                            ' Text and date fields are copied without conversion. The date reads
                            ' pass no fallback argument, so what a missing date yields is decided
                            ' inside SafeGetDateTime.
                            properties("ConcreteFilledYN") = SafeGetString(reader, "txt_ConcreteFilledYN", "")
                            properties("CreatedBy") = SafeGetString(reader, "txt_CreatedBy", "")
                            properties("AddDate") = SafeGetDateTime(reader, "dte_AddDate")
                            properties("ModifiedBy") = SafeGetString(reader, "txt_ModifiedBy", "")
                            properties("ModifiedDate") = SafeGetDateTime(reader, "dte_ModifiedDate")

                            ' Add debug output for step taper properties
                            Console.WriteLine($"Step Taper properties for foundation {foundationKey}:")
                            ' These lines read back from the dictionary after it is filled, so
                            ' they show exactly what the caller receives. They run on every
                            ' successful read, whatever the build configuration.
                            Console.WriteLine($"  Diameter: {properties("Diameter")} (converted from {rawDiameter})")
                            Console.WriteLine($"  Gauge: {properties("Gauge")} (converted from {rawGauge})")
                            Console.WriteLine($"  Concrete Filled: {properties("ConcreteFilledYN")}")
                            Console.WriteLine($"  Cross Section Area: {properties("CrossSectionArea")}")
                            Console.WriteLine($"  Modulus: {properties("Modulus")}")

                            ' Debug: Show the actual raw value from database
                            Console.WriteLine($"  Raw diameter from DB: {rawDiameter} -> Converted: {properties("Diameter")}")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Values converted before the failure remain in the dictionary alongside this
                ' entry.
                properties("Error") = $"Step taper properties error: {ex.Message}"
                ' The failure is also written to the console with the foundation key but not the
                ' project key.
                Console.WriteLine($"Error retrieving step taper properties for foundation {foundationKey}: {ex.Message}")
            End Try

            ' Returned in every case. Callers must check for the Error key before using the
            ' converted values.
            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Timber section properties from database
        ''' Matches: tbl_DescriptionTimber
        ''' </summary>
        Private Function GetTimberSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Timber stores a strength and a unit weight rather than a weight per unit length, and
            ' no cross-section area column is selected.
            Dim sql As String = "
        SELECT 
            dbl_TopDiameter,
            dbl_TipDiameter,
            dbl_MomentInertia,
            dbl_Modulus,
            dbl_TaperAngle,
            txt_WoodTypeCode,
            dbl_Strength,
            dbl_UnitWeight
        FROM tbl_DescriptionTimber
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            ' Copied as stored, with no conversion, so these diameters stay in the
                            ' table's own units.
                            properties("TopDiameter") = SafeGetDouble(reader, "dbl_TopDiameter", Nothing)
                            properties("TipDiameter") = SafeGetDouble(reader, "dbl_TipDiameter", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("Modulus") = SafeGetDouble(reader, "dbl_Modulus", Nothing)
                            properties("TaperAngle") = SafeGetDouble(reader, "dbl_TaperAngle", Nothing)
                            properties("WoodTypeCode") = SafeGetString(reader, "txt_WoodTypeCode", "")
                            properties("Strength") = SafeGetDouble(reader, "dbl_Strength", Nothing)
                            properties("UnitWeight") = SafeGetDouble(reader, "dbl_UnitWeight", Nothing)

                            ' Add debug output to verify data retrieval
                            Console.WriteLine($"Retrieved timber properties for foundation {foundationKey}, project {projectKey}: TopDia={properties("TopDiameter")}, TipDia={properties("TipDiameter")}")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Besides this entry, the catch block also logs the error to the console with both
                ' keys.
                properties("Error") = $"Timber properties error: {ex.Message}"
                ' Add debug output for error
                Console.WriteLine($"Error retrieving timber properties for foundation {foundationKey}, project {projectKey}: {ex.Message}")
            End Try

            ' An empty result here means no timber row matched, and no console line was written in
            ' that case.
            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Polyconcrete section properties from database
        ''' Matches: tbl_DescriptionPolyconcrete
        ''' </summary>
        Private Function GetPolyconcreteSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Geometry is held both as core diameter, side count and side length, and as
            ' equivalent diameter and perimeter. All of these are read as stored and none is
            ' recomputed from the others.
            Dim sql As String = "
        SELECT 
            dbl_CoreDiameter,
            lng_NumberOfSides,
            dbl_SideLength,
            dbl_EquivalentDiameter,
            dbl_Perimeter,
            dbl_CrossSectionArea,
            dbl_MomentInertia,
            dbl_WeightPerUnitLength,
            dbl_ConcreteModulus,
            dbl_ConcreteStrength,
            dbl_PrestressPressure,
            txt_PrestressLegacy,
            txt_ReinforceLegacy
        FROM tbl_DescriptionPolyconcrete
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            properties("CoreDiameter") = SafeGetDouble(reader, "dbl_CoreDiameter", Nothing)
                            ' The side count is the only integer read in this method. It falls
                            ' back to 0 rather than Nothing.
                            properties("NumberOfSides") = SafeGetInt32(reader, "lng_NumberOfSides", 0)
                            properties("SideLength") = SafeGetDouble(reader, "dbl_SideLength", Nothing)
                            properties("EquivalentDiameter") = SafeGetDouble(reader, "dbl_EquivalentDiameter", Nothing)
                            properties("Perimeter") = SafeGetDouble(reader, "dbl_Perimeter", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            properties("ConcreteModulus") = SafeGetDouble(reader, "dbl_ConcreteModulus", Nothing)
                            properties("ConcreteStrength") = SafeGetDouble(reader, "dbl_ConcreteStrength", Nothing)
                            properties("PrestressPressure") = SafeGetDouble(reader, "dbl_PrestressPressure", Nothing)
                            ' The two legacy text columns are kept verbatim, with an empty string
                            ' when no value is read.
                            properties("PrestressLegacy") = SafeGetString(reader, "txt_PrestressLegacy", "")
                            properties("ReinforceLegacy") = SafeGetString(reader, "txt_ReinforceLegacy", "")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Same error convention: the message is prefixed and stored, and nothing is
                ' rethrown.
                properties("Error") = $"Polyconcrete properties error: {ex.Message}"
            End Try

            Return properties
        End Function

        ''' <summary>
        ''' Retrieves Concrete Cylinder section properties from database
        ''' Matches: tbl_DescriptionCylinderConcrete
        ''' </summary>
        Private Function GetConcreteCylinderSectionProperties(ByVal connection As IDbConnection, ByVal foundationKey As Integer, ByVal projectKey As Integer) As Dictionary(Of String, Object)
            Dim properties As New Dictionary(Of String, Object)

            ' Nineteen columns, including the key and audit columns, are selected, which makes
            ' this the widest row of any reader here.
            Dim sql As String = "
        SELECT 
            lng_KeyProject,
            lng_KeyDeepFoundation,
            dbl_OuterDiameter,
            dbl_InnerDiameter,
            dbl_WallThickness,
            dbl_CrossSectionArea,
            dbl_MomentInertia,
            dbl_WeightPerUnitLength,
            dbl_CompositeModulus,
            dbl_ConcreteStrength,
            dbl_PrestressPressure,
            dbl_PostTensionStress,
            txt_PrestressYN,
            txt_PostTensionYN,
            txt_ReinforcementYN,
            txt_CreatedBy,
            dte_AddDate,
            txt_ModifiedBy,
            dte_ModifiedDate
        FROM tbl_DescriptionCylinderConcrete
        WHERE lng_KeyDeepFoundation = ? AND lng_KeyProject = ?"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            ' As in the step taper reader, the keys come back as Int32 with 0 as
                            ' fallback. Unlike that reader, none of the numeric values below are
                            ' converted.
                            properties("KeyProject") = SafeGetInt32(reader, "lng_KeyProject", 0)
                            properties("KeyDeepFoundation") = SafeGetInt32(reader, "lng_KeyDeepFoundation", 0)
                            properties("OuterDiameter") = SafeGetDouble(reader, "dbl_OuterDiameter", Nothing)
                            properties("InnerDiameter") = SafeGetDouble(reader, "dbl_InnerDiameter", Nothing)
                            properties("WallThickness") = SafeGetDouble(reader, "dbl_WallThickness", Nothing)
                            properties("CrossSectionArea") = SafeGetDouble(reader, "dbl_CrossSectionArea", Nothing)
                            properties("MomentInertia") = SafeGetDouble(reader, "dbl_MomentInertia", Nothing)
                            properties("WeightPerUnitLength") = SafeGetDouble(reader, "dbl_WeightPerUnitLength", Nothing)
                            ' A single composite modulus column is read. This reader has no
                            ' separate concrete or steel modulus key.
                            properties("CompositeModulus") = SafeGetDouble(reader, "dbl_CompositeModulus", Nothing)
                            properties("ConcreteStrength") = SafeGetDouble(reader, "dbl_ConcreteStrength", Nothing)
                            properties("PrestressPressure") = SafeGetDouble(reader, "dbl_PrestressPressure", Nothing)
                            ' The prestress and post-tension values are read whether or not their
                            ' YN flags are set, so a caller must consult the flag before trusting
                            ' them.
                            properties("PostTensionStress") = SafeGetDouble(reader, "dbl_PostTensionStress", Nothing)
                            ' The three flags are kept as raw strings, with an empty string when
                            ' no value is read.
                            properties("PrestressYN") = SafeGetString(reader, "txt_PrestressYN", "")
                            properties("PostTensionYN") = SafeGetString(reader, "txt_PostTensionYN", "")
                            properties("ReinforcementYN") = SafeGetString(reader, "txt_ReinforcementYN", "")
                            properties("CreatedBy") = SafeGetString(reader, "txt_CreatedBy", "")
                            ' Audit fields are copied like those of the step taper reader, so both
                            ' results carry the same CreatedBy, AddDate, ModifiedBy and
                            ' ModifiedDate keys.
                            properties("AddDate") = SafeGetDateTime(reader, "dte_AddDate")
                            properties("ModifiedBy") = SafeGetString(reader, "txt_ModifiedBy", "")
                            properties("ModifiedDate") = SafeGetDateTime(reader, "dte_ModifiedDate")
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' Failures are recorded in the dictionary only, with no console output.
                properties("Error") = $"Concrete cylinder properties error: {ex.Message}"
            End Try

            ' Returned in every case: filled, empty when no row matched, or carrying an Error
            ' entry.
            Return properties
        End Function

#End Region

#End Region

    End Class

End Module
