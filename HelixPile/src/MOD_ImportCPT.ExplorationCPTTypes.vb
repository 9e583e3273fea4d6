' Maps exploration CPT type codes to integer IDs and lists, tabulates and searches those types. It
' also turns a CPTlog into a nested dictionary ready for JSON, picks a log from a list by name,
' and copies or writes out per-interval CPTlogPoint results. The integer ID is the shared key:
' GetExplorationCPTTypeFromCode, the order of GetAllExplorationCPTTypeCodes, and the loops from 0
' to ExplorationTypeCPT_SeismicCone15cm must stay in step. If one changes, the others must change
' with it. CPTlogPoint.ToString writes a fixed field order, and anything reading it back needs
' that same order and the same version threshold.
Imports System.IO

Partial Module MOD_ImportCPT

    Partial Public Class CPTlog

        ''' <summary>
        ''' The input is trimmed and upper-cased before matching, so " cpt10m " returns 3. Any code
        ''' not listed returns -1. Passing Nothing raises an exception, because Trim is called on
        ''' it.
        ''' </summary>
        Public Function GetExplorationCPTTypeFromCode(ByVal code As String) As Integer
            Select Case code.Trim.ToUpper
                Case "NONE" : Return 0
                Case "UNK" : Return 1
                Case "CPT" : Return 2
                Case "CPT10M" : Return 3
                Case "CPT10S" : Return 4
                Case "CPT15" : Return 5
                Case "EC" : Return 6
                Case "MC" : Return 7
                Case "MEC" : Return 8
                Case "SPC10" : Return 9
                Case "SPC15" : Return 10
                ' IsValidExplorationCPTTypeCode relies on -1 as the only "not found" value, so no
                ' real type may ever use -1.
                Case Else : Return -1 ' Codice non valido
            End Select
        End Function

        ' Verifica se un codice di esplorazione è valido
        Public Function IsValidExplorationCPTTypeCode(ByVal code As String) As Boolean
            ' Validity comes straight from the mapping above, so adding a Case there is enough to
            ' make a new code valid here.
            Return GetExplorationCPTTypeFromCode(code) <> -1
        End Function

        ' Ottiene tutti i codici di esplorazione CPT disponibili
        Public Function GetAllExplorationCPTTypeCodes() As List(Of String)
            ' Each code sits at the list index equal to its ID from GetExplorationCPTTypeFromCode.
            ' For example, codes(3) is "CPT10M", which maps back to 3. Inserting a code out of
            ' order would break that index-to-ID match.
            Dim codes As New List(Of String)
            codes.Add("NONE") '0
            codes.Add("UNK") '1
            codes.Add("CPT") '2
            codes.Add("CPT10M") '3
            codes.Add("CPT10S") '4
            codes.Add("CPT15") '5
            codes.Add("EC") '6
            codes.Add("MC") '7
            codes.Add("MEC") '8
            codes.Add("SPC10") '9
            codes.Add("SPC15") '10

            Return codes
        End Function

        ' Ottiene tutti i tipi di esplorazione CPT disponibili con la descrizione
        Public Function GetAllExplorationCPTTypes() As Dictionary(Of Integer, String)
            Dim types As New Dictionary(Of Integer, String)

            ' The bound is inclusive, so the keys run without gaps from 0 up to
            ' ExplorationTypeCPT_SeismicCone15cm. This assumes the type IDs are contiguous from
            ' zero.
            For i As Integer = 0 To ExplorationTypeCPT_SeismicCone15cm
                types.Add(i, GetExplorationCPTTypeDescription(i))
            Next

            Return types
        End Function

        ' Restituisce un oggetto DataTable con tutti i codici di esplorazione CPT e le descrizioni.
        Public Function GetExplorationCPTTypesAsDataTable() As DataTable
            ' Each row holds an ID with the code and description looked up for that same ID,
            ' giving a three-column table for binding or display.
            Dim table As New DataTable()
            table.Columns.Add("TypeID", GetType(Integer))
            table.Columns.Add("Code", GetType(String))
            table.Columns.Add("Description", GetType(String))

            For i As Integer = 0 To ExplorationTypeCPT_SeismicCone15cm
                table.Rows.Add(i, GetExplorationCPTTypeCode(i), GetExplorationCPTTypeDescription(i))
            Next

            Return table
        End Function

        ' Fornisce informazioni sul tipo di esplorazione CPT
        Public Function GetExplorationCPTTypeInfo(ByVal typeID As Integer) As String
            ' Produces "code - description" for the given ID. Both parts come from the same
            ' typeID, so they always refer to the same type.
            Return String.Format("{0} - {1}",
                               GetExplorationCPTTypeCode(typeID),
                               GetExplorationCPTTypeDescription(typeID))
        End Function

        ' Trova tutti i tipi di esplorazione CPT che contengono il testo specificato nella descrizione
        Public Function FindExplorationCPTTypesByDescription(ByVal partialDesc As String) As List(Of KeyValuePair(Of Integer, String))
            Dim matches As New List(Of KeyValuePair(Of Integer, String))
            ' Both the search text and each description are lower-cased, which makes the match
            ' case-insensitive. Empty or whitespace-only text becomes "", and Contains("") is
            ' true, so every type is returned. Passing Nothing raises an exception at Trim.
            Dim searchText As String = partialDesc.Trim.ToLower()

            For i As Integer = 0 To ExplorationTypeCPT_SeismicCone15cm
                ' The description is looked up twice for each match: once to test it and once to
                ' store it.
                If GetExplorationCPTTypeDescription(i).ToLower.Contains(searchText) Then
                    matches.Add(New KeyValuePair(Of Integer, String)(i, GetExplorationCPTTypeDescription(i)))
                End If
            Next

            Return matches
        End Function

        ' Esporta CPTlog in formato JSON
        Public Function ExportToJSON() As Dictionary(Of String, Object)
            ' Builds a tree of dictionaries and lists that a JSON serializer can turn into an
            ' object; no serialization happens here. Any exception during the build, including one
            ' from a single sample, makes the whole result Nothing, so callers must check for
            ' Nothing.
            Try
                Dim jsonObject As New Dictionary(Of String, Object)

                ' Informazioni generali del CPT
                jsonObject.Add("Name", Me.Name)
                jsonObject.Add("Number_of_Samples", Me.Number_of_Samples)
                jsonObject.Add("Test_Depth", Me.Test_Depth)
                jsonObject.Add("WaterDepth", Me.WaterDepth)
                jsonObject.Add("Units", Me.Units)
                jsonObject.Add("nKT", Me.nKT)
                jsonObject.Add("alpha", Me.alpha)
                jsonObject.Add("Maxqt", Me.Maxqt)
                jsonObject.Add("Maxfs", Me.Maxfs)
                jsonObject.Add("MaxU", Me.MaxU)
                jsonObject.Add("MinU", Me.MinU)

                ' Coordinate
                jsonObject.Add("x", Me.x)
                jsonObject.Add("y", Me.y)
                jsonObject.Add("z", Me.z)
                jsonObject.Add("HasGlobalCoordinates", Me.HasGlobalCoordinates)
                jsonObject.Add("Latitude", Me.Latitude)
                jsonObject.Add("Longitude", Me.Longitude)

                jsonObject.Add("ExplorationTypeCPT", Me.ExplorationTypeCPT)

                ' Campioni/Samples
                Dim samples As New List(Of Dictionary(Of String, Object))
                ' When Samples is Nothing, the "Samples" key is still written, holding an empty
                ' list, so consumers always find the key.
                If Me.Samples IsNot Nothing Then
                    For Each sample As CPTlogPoint In Me.Samples
                        Dim sampleObj As New Dictionary(Of String, Object)

                        ' Profondità
                        sampleObj.Add("StartDepth", sample.StartDepth)
                        sampleObj.Add("EndDepth", sample.EndDepth)

                        ' Dati raw CPT
                        sampleObj.Add("Qt", sample.MyData.qt)
                        sampleObj.Add("Qc", sample.MyData.qc)
                        sampleObj.Add("fs", sample.MyData.fs)
                        sampleObj.Add("u2", sample.MyData.u2)

                        ' Proprietà geotecniche principali
                        sampleObj.Add("MeanIc", sample.MeanIc)
                        sampleObj.Add("SBTn", sample.SBTn)
                        sampleObj.Add("SBTnDescription", sample.SBTnDescription)
                        sampleObj.Add("FrictionRatio", sample.MyData.Fratio) ' Add Friction Ratio

                        ' Angolo di attrito
                        sampleObj.Add("MeanPhi", sample.MeanPhi)

                        ' Coesione non drenata (se disponibile)
                        If sample.MeanSu > 0 Then
                            sampleObj.Add("MeanSu", sample.MeanSu)
                        End If

                        ' Rapporto di sovraconsolidazione (se disponibile)
                        If sample.MeanOCR > 0 Then
                            sampleObj.Add("MeanOCR", sample.MeanOCR)
                        End If

                        ' Tensioni geostatiche
                        sampleObj.Add("Ko", sample.Ko)
                        sampleObj.Add("SVt", sample.SVt)
                        sampleObj.Add("Ustatic", sample.Ustatic)
                        sampleObj.Add("SVeffect", sample.SVeffect)

                        samples.Add(sampleObj)
                    Next
                End If

                jsonObject.Add("Samples", samples)

                Return jsonObject

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' An exact, case-insensitive name match wins first. Otherwise, if LookForBroadMatch is
        ''' set, the code collects the logs whose names start with NameToMatch and returns the one
        ''' with the most Samples. For example, with "CPT1a" (5 samples) and "CPT1b" (8 samples), a
        ''' search for "cpt1" returns the index of CPT1b. An empty list returns -1. An empty
        ''' NameToMatch prefix-matches every log, so the largest one is chosen. The ByRef parameters
        ''' are never reassigned.
        ''' </summary>
        Public Shared Function ReturnIndexFromName(ByRef B As List(Of CPTlog), ByRef NameToMatch As String, Optional ByVal LookForBroadMatch As Boolean = True) As Integer  '<<< ritorna l'indice in B del Massimo number Usable
            If B.Count = 0 Then
                Return -1
            End If
            Dim IndexList As New List(Of Integer)
            '
            ReturnIndexFromName = -1 'non trovato match
            For i As Integer = 0 To B.Count - 1
                If B.Item(i).Name.ToLower = NameToMatch.ToLower Then
                    Return i
                End If
            Next

            '---------------------
            ' Se non esistesse una corrispondenza esatta, ritorna la prima corrispondenza iniziale.
            '----------------------
            If LookForBroadMatch Then
                For i = 0 To B.Count - 1                          'Ci puo essere un problema in caso il nome sia parziale. Cerco con qualche carattere in meno per trovarlo
                    If B.Item(i).Name.ToLower.StartsWith(NameToMatch.ToLower) Then
                        IndexList.Add(i)
                    End If
                Next

                ' A single prefix match is returned directly. With several, the scan replaces the
                ' candidate only on a strictly larger sample count, so ties keep the earliest
                ' index.
                If IndexList.Count > 0 Then
                    If IndexList.Count = 1 Then
                        Return IndexList.Item(0) 'caso 1 solo item
                    End If
                    ' maxIndex is a Double but only ever holds list indexes. It is converted back
                    ' to Integer when used as an index and when returned, with no loss.
                    Dim maxIndex As Double = IndexList.Item(0)
                    For i = 1 To IndexList.Count - 1
                        If B.Item(IndexList.Item(i)).Samples.Count > B.Item(maxIndex).Samples.Count Then
                            maxIndex = IndexList.Item(i)
                        End If
                    Next
                    Return maxIndex
                End If
            End If
            Return -1
        End Function
    End Class

    Partial Public Class CPTlogPoint
        ''' <summary>
        ''' One depth interval of a CPT log, holding the mean and standard deviation of each derived
        ''' parameter, the geostatic stresses and the raw readings in MyData.
        ''' </summary>
        Public StartDepth As Double
        Public EndDepth As Double
        Public Color As Integer
        Public MeanQt As Double
        Public StdDevQt As Double
        Public MeanFriction As Double
        Public StdDevFriction As Double
        Public MeanIc As Double
        Public SBTn As Integer
        Public SBTnDescription As String
        Public MeanKsbt As Double
        Public StdDevKsbt As Double
        Public MeanN60 As Double
        Public StdDevN60 As Double
        Public MeanEs As Double
        Public StdDevEs As Double
        Public MeanDr As Double
        Public StdDevDr As Double
        Public MeanPhi As Double
        Public StdDevPhi As Double
        Public MeanM As Double
        Public StdDevM As Double
        Public MeanG0 As Double
        Public StdDevG0 As Double
        Public MeanSu As Double
        Public StdDevSu As Double
        Public MeanSuRatio As Double
        Public StdDevSuRatio As Double
        Public MeanOCR As Double
        Public StdDevOCR As Double
        Public MeanGamma As Double
        Public StdDevGamma As Double
        Public Ko As Double
        Public SVt As Double
        Public Ustatic As Double
        Public SVeffect As Double
        Public MyData As CPT_RAW_DATA
        ''' <summary>
        ''' Soil type codes numbered 1 to 9.
        ''' </summary>
        Public Const CPT_SoilType_SensitiveFineGrained As Integer = 1
        Public Const CPT_SoilType_OrganicSoilsClay As Integer = 2
        Public Const CPT_SoilType_Clays_SiltyClay_To_Clay As Integer = 3
        Public Const CPT_SoilType_SiltMixtures_ClayeySilt_To_SiltyClay As Integer = 4
        Public Const CPT_SoilType_SandMixtures_SiltySand_to_SandySilt As Integer = 5
        Public Const CPT_SoilType_Sands_CleanSand_To_SiltySand As Integer = 6
        Public Const CPT_SoilType_GravellySand_To_DenseSand As Integer = 7
        Public Const CPT_SoilType_VeryStiffSand_To_ClayeySand As Integer = 8
        Public Const CPT_SoilType_VeryStiffFineGrained As Integer = 9
        ''' <summary>
        ''' Copies from C1 into the existing C2 object and ignores Me, so C2 must already be an
        ''' instance. Depths, Color, SBTn, SBTnDescription and every Mean/StdDev pair are assigned.
        ''' Ko, SVt, Ustatic, SVeffect and MyData are not assigned here.
        ''' </summary>
        Public Sub Copy(ByVal C1 As CPTlogPoint, ByRef C2 As CPTlogPoint)
            C2.StartDepth = C1.StartDepth
            C2.EndDepth = C1.EndDepth
            C2.Color = C1.Color
            C2.MeanQt = C1.MeanQt
            C2.MeanFriction = C1.MeanFriction
            C2.StdDevQt = C1.StdDevQt
            C2.StdDevFriction = C1.StdDevFriction
            C2.MeanIc = C1.MeanIc
            C2.SBTn = C1.SBTn
            C2.SBTnDescription = C1.SBTnDescription
            C2.MeanKsbt = C1.MeanKsbt
            C2.StdDevKsbt = C1.StdDevKsbt
            C2.MeanN60 = C1.MeanN60
            C2.StdDevN60 = C1.StdDevN60
            C2.MeanEs = C1.MeanEs
            C2.StdDevEs = C1.StdDevEs
            C2.MeanDr = C1.MeanDr
            C2.StdDevDr = C1.StdDevDr
            C2.MeanPhi = C1.MeanPhi
            C2.StdDevPhi = C1.StdDevPhi
            C2.MeanM = C1.MeanM
            C2.StdDevM = C1.StdDevM
            C2.MeanG0 = C1.MeanG0
            C2.StdDevG0 = C1.StdDevG0
            C2.MeanSu = C1.MeanSu
            C2.StdDevSu = C1.StdDevSu
            C2.MeanSuRatio = C1.MeanSuRatio
            C2.StdDevSuRatio = C1.StdDevSuRatio
            C2.MeanOCR = C1.MeanOCR
            C2.StdDevOCR = C1.StdDevOCR
            C2.MeanGamma = C1.MeanGamma
            C2.StdDevGamma = C1.StdDevGamma
        End Sub


        ''' <summary>
        ''' Writes the interval as D-delimited text in a fixed order, ending the first line with
        ''' vbCrLf and no trailing delimiter. That line has 32 fields, from EndDepth to
        ''' StdDevSuRatio. Numbers are converted with the current culture's formatting, so D must
        ''' not appear in the formatted values or in SBTnDescription. Otherwise a reader splitting
        ''' on D would get the wrong field count.
        ''' </summary>
        Public Function ToString(ByRef D As String, ByRef MyVER As Double) As String

            Dim StringName As String
            StringName = ""
            StringName = StringName & EndDepth & D
            StringName = StringName & Color & D
            StringName = StringName & MeanDr & D
            StringName = StringName & MeanEs & D
            StringName = StringName & MeanFriction & D
            StringName = StringName & MeanG0 & D
            StringName = StringName & MeanGamma & D
            StringName = StringName & MeanIc & D
            StringName = StringName & MeanKsbt & D
            StringName = StringName & MeanM & D
            StringName = StringName & MeanN60 & D
            StringName = StringName & MeanOCR & D
            StringName = StringName & MeanPhi & D
            StringName = StringName & MeanQt & D
            StringName = StringName & MeanSu & D
            StringName = StringName & MeanSuRatio & D
            StringName = StringName & SBTn & D
            ' In VB, Nothing also compares equal to "", so a missing description is replaced too.
            ' The replacement is written back to the field, which means calling ToString changes
            ' the object.
            If SBTnDescription = "" Then
                SBTnDescription = " "                       'Imposto almeno uno spazio su file per sicurezza xche cosi il numero di elementi e fisso
            End If
            StringName = StringName + SBTnDescription & D
            StringName = StringName & StartDepth & D
            StringName = StringName & StdDevDr & D
            StringName = StringName & StdDevEs & D
            StringName = StringName & StdDevFriction & D
            StringName = StringName & StdDevG0 & D
            StringName = StringName & StdDevGamma & D
            StringName = StringName & StdDevKsbt & D
            StringName = StringName & StdDevM & D
            StringName = StringName & StdDevN60 & D
            StringName = StringName & StdDevOCR & D
            StringName = StringName & StdDevPhi & D
            StringName = StringName & StdDevQt & D
            StringName = StringName & StdDevSu & D
            StringName = StringName & StdDevSuRatio & vbCrLf
            ' From version 12.77 onward, two more lines follow. The first holds 4 fields (Ko, SVt,
            ' Ustatic, SVeffect) and the second holds 12 raw values. A reader must apply the same
            ' threshold to know whether to expect them.
            If MyVER >= 12.77 Then
                StringName = StringName & Ko & D
                StringName = StringName & SVt & D
                StringName = StringName & Ustatic & D
                StringName = StringName & SVeffect & vbCrLf
                ' The raw-data line uses the fixed order Bq, D_u, Fratio, fs, Ic, qc, qt, Q_t,
                ' Q_tn, Rf, St, u2. Reordering it would misalign any file read back.
                StringName = StringName & MyData.Bq & D
                StringName = StringName & MyData.D_u & D
                StringName = StringName & MyData.Fratio & D
                StringName = StringName & MyData.fs & D
                StringName = StringName & MyData.Ic & D
                StringName = StringName & MyData.qc & D
                StringName = StringName & MyData.qt & D
                StringName = StringName & MyData.Q_t & D
                StringName = StringName & MyData.Q_tn & D
                StringName = StringName & MyData.Rf & D
                StringName = StringName & MyData.St & D
                StringName = StringName & MyData.u2 & vbCrLf
            End If
            Return StringName
        End Function


    End Class


End Module
