Imports System.Xml

''' <summary>
''' The module only holds the sample class, whose sampler type codes double as list and table
''' indices.
''' </summary>
Module MOD_BoreholeSample

    ''' <summary>
    ''' One sample interval in a borehole. Negative blow counts and recovery values mean "no data",
    ''' so check the sign before using them.
    ''' </summary>
    Class BoreHoleSample
        ''' <summary>
        ''' Sample/borehole/pile name
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Database ID (used ONLY for import information)
        ''' </summary>
        Public DataBaseID As Integer = -1
        ''' <summary>
        ''' Start of the borehole/pile/sample
        ''' </summary>
        Public StartDepth As Double
        ''' <summary>
        ''' End of the borehole/pile/sample
        ''' </summary>
        Public EndDepth As Double
        ''' <summary>
        ''' Type: see TYPE CONSTANTS
        ''' </summary>
        Public Type As Integer
#Region "DAME & MOORE RELEVANT INFO"
        ''' <summary>
        ''' Distance from "startDepth" to the actual start of sample;" as reported by D&M in kips, tons, or pounds, if there is not data above this elevation ("startDepth"; same length units).
        ''' If N1,N2,N3 are set as a Dames and Moore style sample (see below), THIS VALUE MUST ALWAYS BE > 0.
        ''' If N1,N2,N3 are set as a Standard Penetration Test, this should generally be 0.
        ''' </summary>
        Public StartDistanceNoData As Double = 0
        ''' <summary>
        ''' This is a length. ModifyUnits converts it together with the depths, and nothing here
        ''' checks its range.
        ''' </summary>
        Public EndDistanceNoData As Double
#End Region

#Region "STANDARD PENETRATION TEST"
        ''' <summary>
        ''' First 6 inches penetration.
        ''' MUST BE BETWEEN 0 and 100.
        ''' This is a GENERAL  attribute as all BoreHoleSampleof type DAME & MOORE and SPT-TYPE must have it ESPECIALLY for its use FOR COMPUTING THE CAPACITY RESISTANCE OF A PILE
        ''' </summary>
        Public N1 As Integer = -1
        ''' <summary>
        ''' Second 6 inches penetration.
        ''' MUST BE BETWEEN 0 and 100, OR <0 for no data (for example, if sampler refused after first set).
        ''' This is a GENERAL  attribute as all BoreHoleSampleof type DAME & MOORE and SPT-TYPE must have it ESPECIALLY for its use FOR COMPUTING THE CAPACITY RESISTANCE OF A PILE
        ''' </summary>
        Public N2 As Integer = -1
        ''' <summary>
        ''' Third 6  inches penetration.
        ''' MUST BE BETWEEN 0 and 100, OR <0 for no data (for example, if sampler refused after first set).
        ''' This is a GENERAL  attribute as all BoreHoleSampleof type DAME & MOORE and SPT-TYPE must have it ESPECIALLY for its use FOR COMPUTING THE CAPACITY RESISTANCE OF A PILE
        ''' </summary>
        Public N3 As Integer = -1
        ''' <summary>
        ''' Used ONLY in CPT testing, for storing the friction values. No longer used.
        ''' </summary>
        Public N4 As Integer = -1
        ''' <summary>
        ''' We compute it as: Nspt=N1+N2+N3 OR, if one or more penetration values, starting from the bottom, are NOT DEFINED,
        ''' as the SUM of the defined penetration values.
        ''' In Any other case Nspt=Nost=-1
        ''' </summary>
        Public NSPT As Integer = -1
        ''' <summary>
        ''' Distance for which the SPT/DAM7 noted value is for (10 or 30 cm, in standard, 4 or 12 inches elsewhere).
        ''' If value is underlying distances (see for example H.Poulos, E. Davis (1980): PILE CAPACITY ANALYSIS
        ''' FUNDAMENTAL OF GEOTHECNICAL ENGINEERING John Wiley & Son (1980) p.336: "From experience it was found that penetration under 3 inches are indicative of those strata that can safely carry the amount of load intended for that pile without undergoing failure or excessive settlement. The standard procedure is then to divide the last figure by 2 and adding the total, resulting in a figure that could be considered as the "penetration resistance NSPT" or "SPT Value" for the stratum"), then put LimitDistanceSPT>0 (and by default, ESCLUDING the last value).
        '''     ''but it does not change for it (Nspt=N1+N2+N3) EXCEPT FOR THE COMPUTATION OF THE PILE CARRYING CAPACITY
        '''    'PLUS N1,N2,N3 say "how much the sampler has sunk" in the points
        ''' </summary>
        Public LimitDistanceSPT As Double = 0.0
#End Region

#Region "CORE BARREL/DRILL WASHED SAMPLE PARAMETERS"
        ''' <summary>
        ''' The total core recovery. If <0, no valid data.
        ''' See also https://it.wikipedia.org/wiki/Core_recovery and/or other information online.
        ''' </summary>
        Public TCR As Double = -1
        ''' <summary>
        ''' The Solid Core Recovery: total length of solid cores > 10cm in length. If <0, no valid data. See also TCR.
        ''' </summary>
        Public SCR As Double = -1
        ''' <summary>
        ''' The Rock Quality Designation. If <0, no valid data.
        ''' See also https://it.wikipedia.org/wiki/Rock_quality_designation and/or other information online.
        ''' </summary>
        Public RQD As Double = -1
        ''' <summary>
        ''' The-Fracturing Index: number of fractures per meter, along the axis of the dill hole
        ''' </summary>
        Public FI As Double = -1

#End Region

#Region "TYPE CONSTANTS"
        'TYPE CONSTANTS
        'DEFINISCI LE CONSTANTI DI TYPE COME AL SOLITO. NOTA CHE QUI PREGASI DI STARE ATTENTI PER EVITARE COLIZIONI DI CODICE CON constsamplerCODES CHE SONO STRINGHE DA 2 O 3 LETTRE!!!!
        Public Const Type_DriveBarrel As Integer = 0
        Public Const Type_CoreSample As Integer = 1
        Public Const Type_Auger As Integer = 2
        Public Const Type_Percussion As Integer = 3
        Public Const Type_SPT As Integer = 4
        Public Const Type_ShelbyTube As Integer = 5
        Public Const Type_PT As Integer = 6
        Public Const Type_SH As Integer = 7
        Public Const Type_C As Integer = 8
        Public Const Type_CA As Integer = 9
        Public Const Type_DamesMoore As Integer = 10
        Public Const Type_Osterberg As Integer = 11
        Public Const Type_Alaska As Integer = 12
        Public Const Type_BeckerClosed As Integer = 13
        Public Const Type_BeckerOpen As Integer = 14
        Public Const Type_Burmeister As Integer = 15
        Public Const Type_DamesMoore140 As Integer = 16
        Public Const Type_DamesMoore300 As Integer = 17
        Public Const Type_DamesMooreOther As Integer = 18
        Public Const Type_Piston As Integer = 19
        Public Const Type_Sonic As Integer = 20
        Public Const Type_TexasCone As Integer = 21
        ''' <summary>
        ''' Type_Unknown must remain the highest value and the constants must run without gaps from
        ''' 0. The listing loops go from 0 to Type_Unknown, so a type placed after it would never be
        ''' listed.
        ''' </summary>
        Public Const Type_Unknown As Integer = 22
#End Region

        ''' <summary>
        ''' Returns a quick describtion of the sample taker
        ''' </summary>
        ''' <param name="TYP">Type Of Sampler</param>
        ''' <returns>A String Of the Describtion</returns>
        Public Shared Function ReturnSamplerQuickDescribe(ByRef TYP As Integer) As String
            ' Each code returned here must still match GetTypeFromSamplerCode once upper-cased.
            ' For example, "Bpclo" becomes "BPCLO" and maps back to Type_BeckerClosed.
            Select Case TYP
                Case Type_DriveBarrel
                    Return "DB"
                Case Type_CoreSample
                    Return "CS"
                Case Type_Auger
                    Return "HA"
                Case Type_Percussion
                    Return "PR"
                Case Type_SPT
                    Return "SPT"
                Case Type_ShelbyTube
                    Return "SHELB"
                Case Type_PT
                    Return "PITCH"
                Case Type_SH
                    Return "S&H"
                Case Type_C
                    Return "CO"
                Case Type_CA
                    Return "CA"
                Case Type_DamesMoore '10
                    Return "DM"
                Case Type_Osterberg '11
                    Return "OST"
                Case Type_Alaska '12
                    Return "AK"
                Case Type_BeckerClosed '13
                    Return "Bpclo"
                Case Type_BeckerOpen ' 14
                    Return "Bpopn"
                Case Type_Burmeister '15
                    Return "BUR"
                Case Type_DamesMoore140 '16
                    Return "DM140"
                Case Type_DamesMoore300 ' 17
                    Return "DM300"
                Case Type_DamesMooreOther ' 18
                    Return "Dmoth"
                Case Type_Piston
                    Return "PIST"
                Case Type_Sonic
                    Return "SONIC"
                Case Type_TexasCone
                    Return "TEX"
                Case Type_Unknown
                    Return "UNK"
                ' An empty string marks a value outside 0..Type_Unknown. Callers that build lists
                ' never reach this branch.
                Case Else
                    Return "" ' other; not a valid use
            End Select
        End Function
        ''' <summary>
        ''' Returns a full describtion of the sample taker
        ''' </summary>
        ''' <param name="TYP">Type of sampler</param>
        ''' <returns>A String Of The Describtion</returns>
        Public Shared Function ReturnSamplerFull(ByRef TYP As Integer) As String
            Select Case TYP
                Case Type_DriveBarrel
                    Return "Drive barrel"
                Case Type_CoreSample
                    Return "Core sample"
                Case Type_Auger
                    Return "Auger"
                Case Type_Percussion
                    Return "Percusion"
                Case Type_SPT
                    Return "Standard Penetration Test: 2 OD sampler w/ 140 lb @ 30"
                Case Type_ShelbyTube
                    Return "Shelby Tube"
                Case Type_PT
                    Return "Pitcher Barrel"
                Case Type_SH
                    Return "Sprague & Henwood"
                Case Type_C
                    Return "Core barrel"
                Case Type_CA
                    Return "California: 2.5 OD sampler w/140 lb @ 30 "
                Case Type_DamesMoore ' 10
                    Return "Dames Moore sampler"
                Case Type_Osterberg ' 11
                    Return "Osterberg sampler"
                Case Type_Alaska
                    Return "Alaska: 3 OD sampler w/ 340 lb @ 30"
                Case Type_BeckerClosed
                    Return "Becker Penetration Test (Closed-End)"
                Case Type_BeckerOpen
                    Return "Becker Penetration Test (Open-End)"
                Case Type_Burmeister
                    Return "Burmeister: 3.625 OD sampler w/ 250 lb @ 20"
                Case Type_DamesMoore140 '' 16
                    Return "Dames & Moore (3 or 3.25 OD) w/ 140 lb @ 30 inch"
                Case Type_DamesMoore300 ' 17
                    Return "Dames & Moore (3 or 3.25 OD) w/ 300 lb @ 20 inch"
                Case Type_DamesMooreOther
                    Return "Dames & Moore (3 or 3.25 OD) w/ other"
                Case Type_Piston
                    Return "Piston"
                Case Type_Sonic
                    Return "Sonic Core"
                Case Type_TexasCone
                    Return "Texas Cone Penetrometer"
                Case Type_Unknown
                    Return "Unknown"
                Case Else
                    Return "" ' other; not a valid use
            End Select
        End Function
        ''' <summary>
        ''' Parsing is case-insensitive and ignores surrounding spaces, so the mixed-case codes from
        ''' the other functions round-trip. An unknown code returns -1. A Nothing code throws,
        ''' because Trim is called on it.
        ''' </summary>
        Public Shared Function GetTypeFromSamplerCode(samplerCode As String) As Integer
            Select Case samplerCode.Trim.ToUpper
                Case "DB" : Return Type_DriveBarrel
                Case "CS" : Return Type_CoreSample
                Case "HA" : Return Type_Auger
                Case "PR" : Return Type_Percussion
                Case "SPT" : Return Type_SPT
                Case "SHELB" : Return Type_ShelbyTube
                Case "PITCH" : Return Type_PT
                Case "S&H" : Return Type_SH
                Case "CO" : Return Type_C
                Case "CA" : Return Type_CA
                Case "DM" : Return Type_DamesMoore
                Case "OST" : Return Type_Osterberg
                Case "AK" : Return Type_Alaska
                Case "BPCLO" : Return Type_BeckerClosed
                Case "BPOPN" : Return Type_BeckerOpen
                Case "BUR" : Return Type_Burmeister
                Case "DM140" : Return Type_DamesMoore140
                Case "DM300" : Return Type_DamesMoore300
                Case "DMOTH" : Return Type_DamesMooreOther
                Case "PIST" : Return Type_Piston
                Case "SONIC" : Return Type_Sonic
                Case "TEX" : Return Type_TexasCone
                Case "UNK" : Return Type_Unknown
                Case Else : Return -1
            End Select
        End Function

        ''' <summary>
        ''' The list order follows the type values, so each code's index equals its Type constant.
        ''' Keep this list in step with the Select blocks when adding a type.
        ''' </summary>
        Public Shared Function GetAllSamplerCodes() As List(Of String)
            Return {
"DB",
"CS",
"HA",
"PR",
"SPT",
"SHELB",
"PITCH",
"S&H",
"CO",
"CA",
"DM",
"OST",
"AK",
"Bpclo",
"Bpopn",
"BUR",
"DM140",
"DM300",
"Dmoth",
"PIST",
"SONIC",
"TEX",
"UNK"}.ToList()
        End Function

        ''' <summary>
        ''' Keys are the type values 0..Type_Unknown and values are the full descriptions.
        ''' </summary>
        Public Shared Function GetAllSamplerTypes() As Dictionary(Of Integer, String)
            Dim ht As New Dictionary(Of Integer, String)
            For i = 0 To Type_Unknown
                ht.Add(i, ReturnSamplerFull(i))
            Next
            Return ht
        End Function

        ''' <summary>
        ''' One row per type, with the value, the short code and the full description side by side.
        ''' </summary>
        Public Shared Function GetSamplerTypesAsDataTable() As DataTable
            Dim dt As New DataTable()
            dt.Columns.Add("Type", GetType(Integer))
            dt.Columns.Add("Code", GetType(String))
            dt.Columns.Add("Description", GetType(String))
            For i = 0 To Type_Unknown
                dt.Rows.Add(i, ReturnSamplerQuickDescribe(i), ReturnSamplerFull(i))
            Next
            Return dt
        End Function

#Region "Stringhe Descrittive"
        ''' <summary>
        ''' Builds the blow counts as one value per line, for example N1=12, N2=15, N3=20 gives
        ''' "12", "15" and "20" on separate lines.
        ''' </summary>
        Public Function ReturnN1N2N3() As String
            Dim w As New List(Of String)

            ' Without a first blow count there is nothing to show, so the caller gets Nothing
            ' rather than an empty string.
            If N1 < 0 Then Return Nothing
            w.Add(N1)
            ' N2 and N3 are checked separately, so a defined N3 is still listed when N2 is
            ' negative.
            If N2 >= 0 Then w.Add(N2)
            If N3 >= 0 Then w.Add(N3)

            ' The limited penetration distance is attached to the last listed count. For example,
            ' LimitDistanceSPT=4 in inch units turns "20" into 20/4 followed by an inch mark.
            If LimitDistanceSPT > 0 Then
                Dim u As String = """"
                ' Unit systems above 1 label the distance in cm. All others use the inch mark.
                If Project3D.GeneralInfo.UnitSystem > 1 Then u = "cm"
                w(w.Count - 1) = (w(w.Count - 1) & "/" & LimitDistanceSPT & u)
            End If

            Dim t As String = w(0)
            If w.Count > 1 Then
                For i = 1 To w.Count - 1
                    t = t & vbNewLine & w(i)
                Next
            End If

            Return t

        End Function
#End Region


        ''' <summary>
        ''' Copies every value field except DataBaseID, so the copy keeps -1 there.
        ''' </summary>
        Public Function Clone() As BoreHoleSample
            Return New BoreHoleSample() With {
                .Name = Name,
                .StartDepth = StartDepth,
                .EndDepth = EndDepth,
                .Type = Type,
                .StartDistanceNoData = StartDistanceNoData,
                .EndDistanceNoData = EndDistanceNoData,
                .N1 = N1,
                .N2 = N2,
                .N3 = N3,
                .N4 = N4,
                .NSPT = NSPT,
                .LimitDistanceSPT = LimitDistanceSPT,
                .TCR = TCR,
                .SCR = SCR,
                .RQD = RQD,
                .FI = FI
            }
        End Function


        ''' <summary>
        ''' Writes one BoreholeSample element holding every field except DataBaseID. Numbers are
        ''' turned into text by implicit conversion, which follows the current culture's decimal
        ''' separator.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef id As String)
            w.WriteStartElement("BoreholeSample")
            ' ReadFromXML works on child nodes and never reads this attribute back.
            w.WriteAttributeString("ID", id)
            w.WriteElementString("Name", Name)
            w.WriteElementString("StartDepth", StartDepth)
            w.WriteElementString("EndDepth", EndDepth)
            w.WriteElementString("Type", Type)
            w.WriteElementString("N1", N1)
            w.WriteElementString("N2", N2)
            w.WriteElementString("N3", N3)
            w.WriteElementString("N4", N4)
            w.WriteElementString("NSPT", NSPT)
            w.WriteElementString("LimitDistanceSPT", LimitDistanceSPT)

            w.WriteElementString("StartDistanceNoData", StartDistanceNoData)
            w.WriteElementString("EndDistanceNoData", EndDistanceNoData)

            w.WriteElementString("TCR", TCR)
            w.WriteElementString("SCR", SCR)
            w.WriteElementString("RQD", RQD)
            w.WriteElementString("FI", FI)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Nodes are matched by name, so their order does not matter. Unknown names are skipped,
        ''' and absent elements leave the current values unchanged. Numeric text is converted using
        ''' the current culture, and non-numeric text throws.
        ''' </summary>
        Sub ReadFromXML(ByRef w As XmlNodeList)
            For Each a As XmlNode In w
                Select Case a.LocalName
                    Case "Name" : Name = a.InnerText
                    Case "StartDepth" : StartDepth = a.InnerText
                    Case "EndDepth" : EndDepth = a.InnerText
                    Case "Type" : Type = a.InnerText
                    Case "N1" : N1 = a.InnerText
                    Case "N2" : N2 = a.InnerText
                    Case "N3" : N3 = a.InnerText
                    Case "N4" : N4 = a.InnerText
                    Case "NSPT" : NSPT = a.InnerText
                    Case "LimitDistanceSPT" : LimitDistanceSPT = a.InnerText
                    Case "StartDistanceNoData" : StartDistanceNoData = a.InnerText
                    Case "EndDistanceNoData" : EndDistanceNoData = a.InnerText
                    Case "TCR" : TCR = a.InnerText
                    Case "SCR" : SCR = a.InnerText
                    Case "RQD" : RQD = a.InnerText
                    Case "FI" : FI = a.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Converts the lengths in place. Calling it twice scales them twice.
        ''' </summary>
        Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            ' Depths and the no-data distances are long lengths scaled by u.L.
            StartDepth *= u.L : EndDepth *= u.L
            EndDistanceNoData *= u.L
            StartDistanceNoData *= u.L
            ' The SPT limit is a short distance, so it uses its own factor and its own rounding
            ' digits. Blow counts, recovery values and FI are left unscaled.
            LimitDistanceSPT *= u.Dx
            If DoRound Then
                StartDepth = Math.Round(StartDepth, u.rL)
                EndDepth = Math.Round(EndDepth, u.rL)
                EndDistanceNoData = Math.Round(EndDistanceNoData, u.rL)
                StartDistanceNoData = Math.Round(StartDistanceNoData, u.rL)
                LimitDistanceSPT = Math.Round(LimitDistanceSPT, u.rDx)
            End If
        End Sub

    End Class


End Module
