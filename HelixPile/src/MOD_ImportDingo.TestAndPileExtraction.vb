' Turns parsed AGS tables into typed record lists. Each extractor walks the rows of one
' DingoDataTable, where each row maps field names to raw text, and builds one record per row. It
' copies only the fields present and converts numbers through SafeParseDouble or SafeParseInteger,
' so blank or unreadable text becomes Nothing rather than an error. A null or row-less table
' yields an empty list. A record is kept only when its key (LOCA_ID for ground test tables,
' PILE_ID for pile tables) is non-empty text. The extractors share no state, run in any order, and
' keep input row order without merging duplicates.
Partial Module MOD_ImportDingo

    Partial Public Class DingoImporter

        ' =====================================================================
        ' DINGO-Axv4 AGS 4.1 Importer
        ' Supports ground investigation (AGS 4) and pile data (PILE_, BORE_, DRIV_, PTST_, PSLT_, CYCL_)
        ' =====================================================================

        ' =============================================================== LOADING DATA ===============================================================
        ' =====================================================================
        ' DINGO-Axv4 AGS 4.1 Extraction Methods
        ' =====================================================================

        Protected Function ExtractSPTData(isptTable As DingoDataTable) As List(Of DingoSPTResult)
            Dim sptResults As New List(Of DingoSPTResult)

            ' Returning an empty list rather than Nothing lets callers loop over the result
            ' without a null check; the same guard opens every extractor in this class.
            If isptTable Is Nothing OrElse isptTable.Rows.Count = 0 Then
                Return sptResults
            End If

            For Each row In isptTable.Rows
                Dim sptResult As New DingoSPTResult()

                ' Each field is read only after ContainsKey, because indexing a Dictionary with an
                ' absent key throws; a missing column just leaves that property as the record was
                ' constructed.
                If row.ContainsKey("LOCA_ID") Then sptResult.LocationId = row("LOCA_ID")
                If row.ContainsKey("ISPT_DPTH") Then sptResult.Depth = SafeParseDouble(row("ISPT_DPTH"))
                ' Read after ISPT_DPTH, so when a row has both columns ISPT_TOP wins, and even a
                ' blank ISPT_TOP replaces an earlier ISPT_DPTH value with the parse result for
                ' blank text.
                If row.ContainsKey("ISPT_TOP") Then sptResult.Depth = SafeParseDouble(row("ISPT_TOP")) ' Alternative field name
                If row.ContainsKey("ISPT_NVAL") Then sptResult.TestValue = SafeParseInteger(row("ISPT_NVAL"))
                ' Applied after ISPT_NVAL and so overrides it; the two go through different
                ' parsers, so "12.5" gives Nothing from ISPT_NVAL but 12.5 from ISPT_SPTN.
                If row.ContainsKey("ISPT_SPTN") Then sptResult.TestValue = SafeParseDouble(row("ISPT_SPTN"))
                If row.ContainsKey("ISPT_CVAL") Then sptResult.CorrectedValue = SafeParseDouble(row("ISPT_CVAL"))
                ' Seating and main drive are kept as the row's raw text, not parsed.
                If row.ContainsKey("ISPT_SEAT") Then sptResult.SeatingDrive = row("ISPT_SEAT")
                If row.ContainsKey("ISPT_MAIN") Then sptResult.MainDrive = row("ISPT_MAIN")
                If row.ContainsKey("ISPT_REM") Then sptResult.Remarks = row("ISPT_REM")

                ' Rows whose LOCA_ID is missing or empty are dropped without any count of skipped
                ' rows, while two rows sharing one LOCA_ID both survive.
                If sptResult.LocationId IsNot Nothing AndAlso sptResult.LocationId <> "" Then
                    sptResults.Add(sptResult)
                End If
            Next

            Return sptResults
        End Function

        ''' <summary>
        ''' Builds one AtterbergLimit per LLPL row, following the same guard, copy and LOCA_ID
        ''' filter as the SPT extractor.
        ''' </summary>
        Protected Function ExtractAtterbergLimits(llplTable As DingoDataTable) As List(Of AtterbergLimit)
            Dim atterbergLimits As New List(Of AtterbergLimit)

            If llplTable Is Nothing OrElse llplTable.Rows.Count = 0 Then
                Return atterbergLimits
            End If

            For Each row In llplTable.Rows
                Dim atlt As New AtterbergLimit()

                If row.ContainsKey("LOCA_ID") Then atlt.LocationId = row("LOCA_ID")
                If row.ContainsKey("LLPL_DPTH") Then atlt.Depth = SafeParseDouble(row("LLPL_DPTH"))
                If row.ContainsKey("LLPL_MC") Then atlt.MoistureContent = SafeParseDouble(row("LLPL_MC"))
                If row.ContainsKey("LLPL_LL") Then atlt.LiquidLimit = SafeParseDouble(row("LLPL_LL"))
                If row.ContainsKey("LLPL_PL") Then atlt.PlasticLimit = SafeParseDouble(row("LLPL_PL"))
                ' PI is taken as given and not derived, so a row with LL 45 and PL 20 but no
                ' LLPL_PI leaves PlasticityIndex as constructed rather than 25.
                If row.ContainsKey("LLPL_PI") Then atlt.PlasticityIndex = SafeParseDouble(row("LLPL_PI"))
                If row.ContainsKey("LLPL_DESC") Then atlt.Description = row("LLPL_DESC")

                If atlt.LocationId IsNot Nothing AndAlso atlt.LocationId <> "" Then
                    atterbergLimits.Add(atlt)
                End If
            Next

            Return atterbergLimits
        End Function

        Protected Function ExtractTriaxialTests(trigTable As DingoDataTable) As List(Of DingoTriaxialTest)
            Dim triaxialTests As New List(Of DingoTriaxialTest)

            If trigTable Is Nothing OrElse trigTable.Rows.Count = 0 Then
                Return triaxialTests
            End If

            For Each row In trigTable.Rows
                Dim trig As New DingoTriaxialTest()

                If row.ContainsKey("LOCA_ID") Then trig.LocationId = row("LOCA_ID")
                ' Depth comes from the sample top, and the row mixes TRIG_ and TRIT_ column names,
                ' so each is picked up only if it appears among this one table's row keys.
                If row.ContainsKey("SAMP_TOP") Then trig.Depth = SafeParseDouble(row("SAMP_TOP"))
                If row.ContainsKey("TRIT_CU") Then trig.UndrainedShearStrength = SafeParseDouble(row("TRIT_CU"))
                If row.ContainsKey("TRIG_CELL") Then trig.CellPressure = SafeParseDouble(row("TRIG_CELL"))
                If row.ContainsKey("TRIT_SDIA") Then trig.SpecimenDiameter = SafeParseDouble(row("TRIT_SDIA"))
                If row.ContainsKey("TRIG_TYPE") Then trig.TestType = row("TRIG_TYPE")
                If row.ContainsKey("TRIG_REM") Then trig.Remarks = row("TRIG_REM")

                If trig.LocationId IsNot Nothing AndAlso trig.LocationId <> "" Then
                    triaxialTests.Add(trig)
                End If
            Next

            Return triaxialTests
        End Function

        ' =====================================================================
        ' Private Helper Functions for PILE_, BORE_, DRIV_, PTST_, etc.
        ' =====================================================================

        ''' <summary>
        ''' Extract pile data from PILE_ table
        ''' </summary>
        Protected Function ExtractPiles(pileTable As DingoDataTable) As List(Of DingoPile)
            Dim piles As New List(Of DingoPile)

            If pileTable Is Nothing OrElse pileTable.Rows.Count = 0 Then
                Return piles
            End If

            For Each row In pileTable.Rows
                Dim pile As New DingoPile()

                ' PILE_ID is the key the filter below checks; the bored, driven, test and result
                ' extractors read the same PILE_ID column.
                If row.ContainsKey("PILE_ID") Then pile.Id = row("PILE_ID")
                If row.ContainsKey("PILE_CON") Then pile.Material = row("PILE_CON")
                If row.ContainsKey("PILE_INST") Then pile.InstallationMethod = row("PILE_INST")
                If row.ContainsKey("PILE_LEN") Then pile.Length = SafeParseDouble(row("PILE_LEN"))
                If row.ContainsKey("PILE_GL") Then pile.GroundLevel = SafeParseDouble(row("PILE_GL"))
                If row.ContainsKey("PILE_BASE") Then pile.BaseLevel = SafeParseDouble(row("PILE_BASE"))
                If row.ContainsKey("PILE_SLVD") Then pile.CasingDepth = SafeParseDouble(row("PILE_SLVD"))
                If row.ContainsKey("PILE_CAS") Then pile.CasingType = row("PILE_CAS")
                If row.ContainsKey("PILE_CIRC") Then pile.ShaftCircumference = SafeParseDouble(row("PILE_CIRC"))
                If row.ContainsKey("PILE_ASH") Then pile.ShaftArea = SafeParseDouble(row("PILE_ASH"))
                If row.ContainsKey("PILE_ABS") Then pile.BaseArea = SafeParseDouble(row("PILE_ABS"))
                If row.ContainsKey("PILE_SHAP") Then pile.Shape = row("PILE_SHAP")
                If row.ContainsKey("PILE_DIM") Then pile.Dimension = SafeParseDouble(row("PILE_DIM"))
                If row.ContainsKey("PILE_BDIM") Then pile.BaseDimension = SafeParseDouble(row("PILE_BDIM"))
                If row.ContainsKey("PILE_THCK") Then pile.WallThickness = SafeParseDouble(row("PILE_THCK"))
                If row.ContainsKey("PILE_PURP") Then pile.Purpose = row("PILE_PURP")
                If row.ContainsKey("PILE_DSWL") Then pile.DesignLoad = SafeParseDouble(row("PILE_DSWL"))
                If row.ContainsKey("PILE_REM") Then pile.Remarks = row("PILE_REM")
                If row.ContainsKey("PILE_CSTR") Then pile.ConcreteStrengthClass = row("PILE_CSTR")
                If row.ContainsKey("PILE_CDC") Then pile.ConcreteDesignClass = row("PILE_CDC")
                If row.ContainsKey("PILE_FYTP") Then pile.SupportFluid = row("PILE_FYTP")

                ' Piles without an identifier are dropped; no uniqueness check is made, so
                ' repeated PILE_ID rows give repeated DingoPile entries.
                If pile.Id IsNot Nothing AndAlso pile.Id <> "" Then
                    piles.Add(pile)
                End If
            Next

            Return piles
        End Function

        ''' <summary>
        ''' Extract bored pile installation details from BORE_ table
        ''' </summary>
        Protected Function ExtractBoredDetails(boreTable As DingoDataTable) As List(Of DingoBoredPileDetail)
            Dim boredDetails As New List(Of DingoBoredPileDetail)

            If boreTable Is Nothing OrElse boreTable.Rows.Count = 0 Then
                Return boredDetails
            End If

            For Each row In boreTable.Rows
                Dim bored As New DingoBoredPileDetail()

                If row.ContainsKey("PILE_ID") Then bored.PileId = row("PILE_ID")
                ' Stage times from BORE_PRE through BORE_CONC are copied as raw text, so no date
                ' or time format is checked here.
                If row.ContainsKey("BORE_PRE") Then bored.StartTime = row("BORE_PRE")
                If row.ContainsKey("BORE_SHAF") Then bored.ShaftBoredTime = row("BORE_SHAF")
                If row.ContainsKey("BORE_BASE") Then bored.BaseBoredTime = row("BORE_BASE")
                If row.ContainsKey("BORE_CONC") Then bored.ConcretedTime = row("BORE_CONC")
                If row.ContainsKey("BORE_DIA") Then bored.Diameter = SafeParseDouble(row("BORE_DIA"))
                If row.ContainsKey("BORE_REM") Then bored.Remarks = row("BORE_REM")
                If row.ContainsKey("BORE_GRO") Then bored.GroutDetails = row("BORE_GRO")

                ' Several BORE rows for one pile all stay in the list, in table order.
                If bored.PileId IsNot Nothing AndAlso bored.PileId <> "" Then
                    boredDetails.Add(bored)
                End If
            Next

            Return boredDetails
        End Function

        ''' <summary>
        ''' Extract driven pile installation details from DRIV_ table
        ''' </summary>
        Protected Function ExtractDrivenDetails(drivTable As DingoDataTable) As List(Of DingoDrivenPileDetail)
            Dim drivenDetails As New List(Of DingoDrivenPileDetail)

            If drivTable Is Nothing OrElse drivTable.Rows.Count = 0 Then
                Return drivenDetails
            End If

            For Each row In drivTable.Rows
                Dim driven As New DingoDrivenPileDetail()

                If row.ContainsKey("PILE_ID") Then driven.PileId = row("PILE_ID")
                If row.ContainsKey("DRIV_PRE") Then driven.PreboreTime = row("DRIV_PRE")
                If row.ContainsKey("DRIV_TIM") Then driven.DrivingTime = row("DRIV_TIM")
                If row.ContainsKey("DRIV_INST") Then driven.InstallationRate = SafeParseDouble(row("DRIV_INST"))
                If row.ContainsKey("DRIV_CAST") Then driven.CastTime = row("DRIV_CAST")
                ' Blow counts use the integer parser, so "12.0" or a value beyond Integer range
                ' yields Nothing rather than a number.
                If row.ContainsKey("DRIV_BLOW") Then driven.Blows = SafeParseInteger(row("DRIV_BLOW"))
                If row.ContainsKey("DRIV_PEN") Then driven.Penetration = SafeParseDouble(row("DRIV_PEN"))
                If row.ContainsKey("DRIV_SHOE") Then driven.ShoeDetails = row("DRIV_SHOE")
                If row.ContainsKey("DRIV_GRO") Then driven.GroutDetails = row("DRIV_GRO")
                If row.ContainsKey("DRIV_REM") Then driven.Remarks = row("DRIV_REM")

                ' As with bored details, only an empty or missing PILE_ID excludes a row.
                If driven.PileId IsNot Nothing AndAlso driven.PileId <> "" Then
                    drivenDetails.Add(driven)
                End If
            Next

            Return drivenDetails
        End Function

        ''' <summary>
        ''' Extract pile test metadata from PTST_ table
        ''' </summary>
        Private Function ExtractPileTests(ptstTable As DingoDataTable) As List(Of DingoPileTest)
            Dim pileTests As New List(Of DingoPileTest)

            If ptstTable Is Nothing OrElse ptstTable.Rows.Count = 0 Then
                Return pileTests
            End If

            For Each row In ptstTable.Rows
                Dim ptst As New DingoPileTest()

                If row.ContainsKey("PILE_ID") Then ptst.PileId = row("PILE_ID")
                ' PTST_ID is copied but not required; only PILE_ID decides whether the test is
                ' kept, so a test with an empty PTST_ID still appears.
                If row.ContainsKey("PTST_ID") Then ptst.TestId = row("PTST_ID")
                If row.ContainsKey("PTST_TYPE") Then ptst.LoadingType = row("PTST_TYPE")
                ' Time from installation stays as the source text, unlike PTST_RATE, which is
                ' parsed as a number.
                If row.ContainsKey("PTST_TIM") Then ptst.TimeFromInstall = row("PTST_TIM")
                If row.ContainsKey("PTST_RATE") Then ptst.TestRate = SafeParseDouble(row("PTST_RATE"))
                If row.ContainsKey("PTST_REM") Then ptst.Remarks = row("PTST_REM")

                If ptst.PileId IsNot Nothing AndAlso ptst.PileId <> "" Then
                    pileTests.Add(ptst)
                End If
            Next

            Return pileTests
        End Function

        ''' <summary>
        ''' Extract static load test results from PSLT_ table
        ''' </summary>
        Private Function ExtractStaticLoadTests(psltTable As DingoDataTable) As List(Of DingoStaticLoadTestResult)
            Dim staticLoadTests As New List(Of DingoStaticLoadTestResult)

            If psltTable Is Nothing OrElse psltTable.Rows.Count = 0 Then
                Return staticLoadTests
            End If

            For Each row In psltTable.Rows
                Dim pslt As New DingoStaticLoadTestResult()

                If row.ContainsKey("PILE_ID") Then pslt.PileId = row("PILE_ID")
                If row.ContainsKey("PTST_ID") Then pslt.TestId = row("PTST_ID")
                ' The first load and settlement pair carries no depth; cells 2 to 4 each add a
                ' depth kept as raw text, while their loads and settlements are parsed.
                If row.ContainsKey("PSLT_LOA1") Then pslt.Load = SafeParseDouble(row("PSLT_LOA1"))
                If row.ContainsKey("PSLT_SET1") Then pslt.Settlement = SafeParseDouble(row("PSLT_SET1"))
                If row.ContainsKey("PSLT_TIME") Then pslt.Time = SafeParseDouble(row("PSLT_TIME"))
                If row.ContainsKey("PSLT_LOC2") Then pslt.LoadCell2Depth = row("PSLT_LOC2")
                If row.ContainsKey("PSLT_LOA2") Then pslt.LoadCell2Load = SafeParseDouble(row("PSLT_LOA2"))
                If row.ContainsKey("PSLT_SET2") Then pslt.LoadCell2Settlement = SafeParseDouble(row("PSLT_SET2"))
                If row.ContainsKey("PSLT_LOC3") Then pslt.LoadCell3Depth = row("PSLT_LOC3")
                If row.ContainsKey("PSLT_LOA3") Then pslt.LoadCell3Load = SafeParseDouble(row("PSLT_LOA3"))
                If row.ContainsKey("PSLT_SET3") Then pslt.LoadCell3Settlement = SafeParseDouble(row("PSLT_SET3"))
                If row.ContainsKey("PSLT_LOC4") Then pslt.LoadCell4Depth = row("PSLT_LOC4")
                If row.ContainsKey("PSLT_LOA4") Then pslt.LoadCell4Load = SafeParseDouble(row("PSLT_LOA4"))
                If row.ContainsKey("PSLT_SET4") Then pslt.LoadCell4Settlement = SafeParseDouble(row("PSLT_SET4"))
                If row.ContainsKey("PSLT_DESC") Then pslt.Description = row("PSLT_DESC")

                ' Each PSLT row becomes its own record, so a test yields as many entries as it has
                ' rows, in file order.
                If pslt.PileId IsNot Nothing AndAlso pslt.PileId <> "" Then
                    staticLoadTests.Add(pslt)
                End If
            Next

            Return staticLoadTests
        End Function

        ''' <summary>
        ''' Extract cyclic load test results from CYCL_ table
        ''' </summary>
        Private Function ExtractCyclicLoadTests(cyclTable As DingoDataTable) As List(Of DingoCyclicLoadTestResult)
            Dim cyclicLoadTests As New List(Of DingoCyclicLoadTestResult)

            If cyclTable Is Nothing OrElse cyclTable.Rows.Count = 0 Then
                Return cyclicLoadTests
            End If

            For Each row In cyclTable.Rows
                Dim cycl As New DingoCyclicLoadTestResult()

                If row.ContainsKey("PILE_ID") Then cycl.PileId = row("PILE_ID")
                If row.ContainsKey("PTST_ID") Then cycl.TestId = row("PTST_ID")
                ' Cycle number uses the integer parser; a non-integral value such as "2.5" yields
                ' Nothing.
                If row.ContainsKey("CYCL_CYCL") Then cycl.CycleNumber = SafeParseInteger(row("CYCL_CYCL"))
                If row.ContainsKey("CYCL_LOAD") Then cycl.Load = SafeParseDouble(row("CYCL_LOAD"))
                If row.ContainsKey("CYCL_SET") Then cycl.Settlement = SafeParseDouble(row("CYCL_SET"))
                If row.ContainsKey("CYCL_TIME") Then cycl.Time = SafeParseDouble(row("CYCL_TIME"))
                If row.ContainsKey("CYCL_REM") Then cycl.Remarks = row("CYCL_REM")

                ' Cyclic rows follow the same PILE_ID-only filter, keeping every reading of every
                ' cycle.
                If cycl.PileId IsNot Nothing AndAlso cycl.PileId <> "" Then
                    cyclicLoadTests.Add(cycl)
                End If
            Next

            Return cyclicLoadTests
        End Function

        ''' <summary>
        '''  Safe parse functions for pile-related values
        ''' </summary>
        Private Function SafeParseDouble(value As String) As Double?
            ' Null, empty and all-whitespace text all give Nothing before parsing is tried.
            If String.IsNullOrWhiteSpace(value) Then
                Return Nothing
            End If

            Dim result As Double
            ' Double.TryParse with no culture argument follows the current culture and allows
            ' thousands separators, so under an English culture "1,5" reads as 15, while under a
            ' comma-decimal culture it reads as 1.5.
            If Double.TryParse(value, result) Then
                Return result
            End If
            ' Unparseable text such as "n/a" ends here as Nothing rather than raising an
            ' exception.
            Return Nothing
        End Function

        Private Function SafeParseInteger(value As String) As Integer?
            If String.IsNullOrWhiteSpace(value) Then
                Return Nothing
            End If

            Dim result As Integer
            ' Integer.TryParse accepts only whole numbers with an optional sign and surrounding
            ' spaces, so "7" parses but "7.0" and "1e3" do not.
            If Integer.TryParse(value, result) Then
                Return result
            End If
            ' Overflowing input such as "3000000000" also fails TryParse and lands here as
            ' Nothing.
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Holds one parsed table; the extractors read only Rows, each row a dictionary whose keys are
    ''' field names such as PILE_ID and whose values are the cell text.
    ''' </summary>
    Public Class DingoDataTable
        Public Property TableName As String
        Public Property Headers As String()
        Public Property FieldIds As String()
        Public Property Units As String()
        ''' <summary>
        ''' Rows starts as an empty list, so a new table passes the extractors' Rows.Count check
        ''' with zero rows instead of failing on Nothing.
        ''' </summary>
        Public Property Rows As New List(Of Dictionary(Of String, String))
    End Class

    Partial Public Class DingoFile
    End Class

End Module
