' Converts soil classification codes between three forms: the short code text, an integer from 1
' to 32, and a plain description. The integers follow the alphabetical order of the codes, and 0
' stands for "NOT DEFINED". The same 32 codes are spelled out in four separate lists: the two
' Select Case blocks, the rows of the lookup table and the dictionary. Adding, renaming or
' renumbering a code means editing all four in step. Description lookups build the table fresh on
' every call and filter it. The integer overload first goes through GetUSCSCodeString.
Partial Module MODsoils

    Public Class USCSCodeUtility
        ''' <summary>
        ''' Gets the USCS code value from the strings defined in the DataTable lkp_USCSCode
        ''' </summary>
        ''' <param name="uscsCodeStr">The USCS code string</param>
        ''' <returns>The integer value corresponding to the USCS code</returns>
        Public Shared Function GetUSCSCodeValue(ByVal uscsCodeStr As String) As Integer
            ' Nothing, an empty string and all-blank input are caught here, before Trim is called,
            ' so none of them can raise a null reference; all three map to 0.
            If String.IsNullOrWhiteSpace(uscsCodeStr) Then
                Return 0 ' Return "NOT DEFINED" for null or empty strings
            End If

            ' Convert to uppercase for case-insensitive comparison
            Dim normalizedCode As String = uscsCodeStr.Trim.ToUpper()

            ' Match the string with corresponding values
            Select Case normalizedCode
                ' These numbers must stay identical to those in GetUSCSCodeString and
                ' GetAllUSCSCodes. Other code that stores or compares the integers depends on that
                ' agreement.
                Case "CH" : Return 1
                Case "CH-MH" : Return 2
                Case "CL" : Return 3
                Case "CL-CH" : Return 4
                Case "CL-ML" : Return 5
                Case "CL-OL" : Return 6
                Case "GC" : Return 7
                Case "GM" : Return 8
                Case "GP" : Return 9
                Case "GP-GC" : Return 10
                Case "GP-GM" : Return 11
                Case "GW" : Return 12
                Case "GW-GC" : Return 13
                Case "GW-GM" : Return 14
                Case "MH" : Return 15
                Case "ML" : Return 16
                Case "NA" : Return 17
                Case "OH" : Return 18
                Case "OL" : Return 19
                Case "OL/OH" : Return 20
                Case "PT" : Return 21
                Case "ROCK" : Return 22
                Case "SC" : Return 23
                Case "SM" : Return 24
                Case "SM-ML" : Return 25
                Case "SP" : Return 26
                Case "SP-SC" : Return 27
                Case "SP-SM" : Return 28
                Case "SW" : Return 29
                Case "SW-SC" : Return 30
                Case "SW-SM" : Return 31
                Case "UNKNOWN" : Return 32
                ' Any near miss falls through to 0. For example, "OL-OH" does not match "OL/OH",
                ' and "CL ML" with a space does not match "CL-ML".
                Case Else
                    Return 0 ' Return "NOT DEFINED" for unknown strings
            End Select
        End Function

        ''' <summary>
        ''' Gets the USCS code string from the value defined in the DataTable lkp_USCSCode
        ''' </summary>
        ''' <param name="uscsCodeValue">The integer value of the USCS code</param>
        ''' <returns>The USCS code string corresponding to the value</returns>
        Public Shared Function GetUSCSCodeString(ByVal uscsCodeValue As Integer) As String
            ' Inverse of GetUSCSCodeValue: for every n from 1 to 32,
            ' GetUSCSCodeValue(GetUSCSCodeString(n)) gives n back.
            Select Case uscsCodeValue
                Case 1 : Return "CH"
                Case 2 : Return "CH-MH"
                Case 3 : Return "CL"
                Case 4 : Return "CL-CH"
                Case 5 : Return "CL-ML"
                Case 6 : Return "CL-OL"
                Case 7 : Return "GC"
                Case 8 : Return "GM"
                Case 9 : Return "GP"
                Case 10 : Return "GP-GC"
                Case 11 : Return "GP-GM"
                Case 12 : Return "GW"
                Case 13 : Return "GW-GC"
                Case 14 : Return "GW-GM"
                Case 15 : Return "MH"
                Case 16 : Return "ML"
                Case 17 : Return "NA"
                Case 18 : Return "OH"
                Case 19 : Return "OL"
                Case 20 : Return "OL/OH"
                Case 21 : Return "PT"
                Case 22 : Return "ROCK"
                Case 23 : Return "SC"
                Case 24 : Return "SM"
                Case 25 : Return "SM-ML"
                Case 26 : Return "SP"
                Case 27 : Return "SP-SC"
                Case 28 : Return "SP-SM"
                Case 29 : Return "SW"
                Case 30 : Return "SW-SC"
                Case 31 : Return "SW-SM"
                Case 32 : Return "UNKNOWN"
                ' Zero and every unlisted value both yield "NOT DEFINED". GetUSCSCodeValue sends
                ' that text to 0 through its Case Else, so -5 goes to "NOT DEFINED" and then to 0.
                Case 0 : Return "NOT DEFINED"
                Case Else
                    Return "NOT DEFINED" ' Return "NOT DEFINED" for unknown values
            End Select
        End Function

        ''' <summary>
        ''' Creates a DataTable named "lkp_USCSCode" containing all soil type information defined in the system
        ''' </summary>
        ''' <returns>A DataTable with USCS code information</returns>
        Public Shared Function CreateUSCSCodeTable() As DataTable
            ' Create the DataTable with required structure
            Dim dt As New DataTable("lkp_USCSCode")
            ' These column names are repeated as literal strings in AddUSCSCodeRow and in the
            ' filter inside GetUSCSCodeDescription. A rename has to be made in all three places.
            dt.Columns.Add("txt_USCSCode", GetType(String))
            dt.Columns.Add("txt_USCSDescription", GetType(String))
            dt.Columns.Add("txt_CreatedBy", GetType(String))
            dt.Columns.Add("dte_AddDate", GetType(DateTime))
            dt.Columns.Add("txt_ModifiedBy", GetType(String))
            dt.Columns.Add("dte_ModifiedDate", GetType(DateTime))

            ' Add all USCS codes with descriptions
            AddUSCSCodeRow(dt, "CH", "High plasticity clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "CH-MH", "High plasticity clay-silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "CL", "Low plasticity clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "CL-CH", "Low to high plasticity clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "CL-ML", "Low plasticity clay-silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "CL-OL", "Low plasticity clay-organic", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GC", "Clayey gravel", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GM", "Silty gravel", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GP", "Poorly graded gravel", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GP-GC", "Poorly graded gravel with clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GP-GM", "Poorly graded gravel with silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GW", "Well-graded gravel", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GW-GC", "Well-graded gravel with clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "GW-GM", "Well-graded gravel with silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "MH", "High plasticity silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "ML", "Low plasticity silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "NA", "Not applicable", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "OH", "High plasticity organic", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "OL", "Low plasticity organic", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "OL/OH", "Low to high plasticity organic", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "PT", "Peat", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "ROCK", "Rock", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SC", "Clayey sand", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SM", "Silty sand", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SM-ML", "Silty sand-silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SP", "Poorly graded sand", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SP-SC", "Poorly graded sand with clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SP-SM", "Poorly graded sand with silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SW", "Well-graded sand", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SW-SC", "Well-graded sand with clay", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            AddUSCSCodeRow(dt, "SW-SM", "Well-graded sand with silt", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)
            ' The last of 32 rows, one per code in the Select Case lists. No row exists for "NOT
            ' DEFINED", so describing value 0 finds nothing.
            AddUSCSCodeRow(dt, "UNKNOWN", "Unknown soil type", "SW", #7/14/2015 10:28:53 PM#, "SW", #7/14/2015 10:28:53 PM#)

            ' Each call returns a new, uncached table. Its rows were added without AcceptChanges,
            ' so their RowState is Added.
            Return dt
        End Function

        ''' <summary>
        ''' Adds a row to the USCS code DataTable
        ''' </summary>
        Private Shared Sub AddUSCSCodeRow(ByVal dt As DataTable, ByVal code As String, ByVal description As String,
                                 ByVal createdBy As String, ByVal addDate As DateTime,
                                 ByVal modifiedBy As String, ByVal modifiedDate As DateTime)
            ' NewRow gives a row with this table's schema, but the row is not part of the table
            ' until Rows.Add below. The column names used next must match those created in
            ' CreateUSCSCodeTable, or the indexer throws an ArgumentException.
            Dim row As DataRow = dt.NewRow()
            row("txt_USCSCode") = code
            row("txt_USCSDescription") = description
            row("txt_CreatedBy") = createdBy
            row("dte_AddDate") = addDate
            row("txt_ModifiedBy") = modifiedBy
            row("dte_ModifiedDate") = modifiedDate
            dt.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Gets the USCS code description from the USCS code string
        ''' </summary>
        ''' <param name="uscsCode">The USCS code string</param>
        ''' <returns>The description of the USCS code</returns>
        Public Shared Function GetUSCSCodeDescription(ByVal uscsCode As String) As String
            ' All 32 rows are rebuilt on every call, so repeated description lookups each pay for
            ' building a whole table.
            Dim dt As DataTable = CreateUSCSCodeTable()
            ' Single quotes are doubled so the value stays one literal in the filter expression;
            ' for example, O'X becomes 'O''X'. Nothing is turned into an empty string, which
            ' matches no row. Unlike GetUSCSCodeValue, the input is neither trimmed nor
            ' upper-cased here.
            Dim rows() As DataRow = dt.Select($"txt_USCSCode = '{If(uscsCode, "").Replace("'", "''")}'")

            ' Codes are unique across the rows, so at most one row matches and taking the first is
            ' enough.
            If rows.Length > 0 Then
                Return rows(0)("txt_USCSDescription").ToString()
            End If

            ' Returned for Nothing, for empty or unknown text, and for "NOT DEFINED".
            Return "Description not found"
        End Function

        ''' <summary>
        ''' Gets the USCS code description from the USCS code value
        ''' </summary>
        ''' <param name="uscsCodeValue">The integer value of the USCS code</param>
        ''' <returns>The description of the USCS code</returns>
        Public Shared Function GetUSCSCodeDescription(ByVal uscsCodeValue As Integer) As String
            ' Worked example: 3 becomes "CL", which gives "Low plasticity clay". 0 or any
            ' out-of-range value becomes "NOT DEFINED", which has no row and so gives "Description
            ' not found".
            Dim uscsCode As String = GetUSCSCodeString(uscsCodeValue)
            Return GetUSCSCodeDescription(uscsCode)
        End Function

        ''' <summary>
        ''' Gets a dictionary of all USCS codes and their integer values
        ''' </summary>
        ''' <returns>Dictionary with USCS code strings as keys and integer values as values</returns>
        Public Shared Function GetAllUSCSCodes() As Dictionary(Of String, Integer)
            ' A new dictionary is built per call, so a caller that changes it affects no one else.
            ' It uses the default comparer, which is case-sensitive, so "ch" is not a key even
            ' though GetUSCSCodeValue accepts it.
            Dim codes As New Dictionary(Of String, Integer)

            ' Add throws an ArgumentException on a repeated key, so listing a code twice makes
            ' every call to this method fail.
            codes.Add("CH", 1)
            codes.Add("CH-MH", 2)
            codes.Add("CL", 3)
            codes.Add("CL-CH", 4)
            codes.Add("CL-ML", 5)
            codes.Add("CL-OL", 6)
            codes.Add("GC", 7)
            codes.Add("GM", 8)
            codes.Add("GP", 9)
            codes.Add("GP-GC", 10)
            codes.Add("GP-GM", 11)
            codes.Add("GW", 12)
            codes.Add("GW-GC", 13)
            codes.Add("GW-GM", 14)
            codes.Add("MH", 15)
            codes.Add("ML", 16)
            codes.Add("NA", 17)
            codes.Add("OH", 18)
            codes.Add("OL", 19)
            codes.Add("OL/OH", 20)
            codes.Add("PT", 21)
            codes.Add("ROCK", 22)
            codes.Add("SC", 23)
            codes.Add("SM", 24)
            codes.Add("SM-ML", 25)
            codes.Add("SP", 26)
            codes.Add("SP-SC", 27)
            codes.Add("SP-SM", 28)
            codes.Add("SW", 29)
            codes.Add("SW-SC", 30)
            codes.Add("SW-SM", 31)
            codes.Add("UNKNOWN", 32)

            Return codes
        End Function
    End Class
End Module
