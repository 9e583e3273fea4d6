' Loads crew price lists from tab-separated text files into a DataTable bound to a DataGrid,
' converts crews to other currencies and units, and writes a construction team out as text. Both
' loaders read the whole file, skip a one-line header, and pass each remaining line to
' Crew_From_String before Crews_ADD_WorkRow adds it as a row. MODIFY_DatabaseCREW_UNITS applies a
' project currency factor and then a unit table. MODIFY_CREW_UNITS applies the same unit table
' alone, and MODIFY_UNITS_TEAM uses it for every crew in a team's crew, subcrew and crew
' hierarchy. TEAM_TO_STRING writes that same hierarchy as counts, crew records and per-stage
' activity flags.
Partial Module MOD_ProjectManagement


    '---OPEN Crews
    Public Sub Open_Default_ExcavationCrews(ByRef DT As DataTable, ByRef DGR As DataGrid, ByVal FileLocation2 As String, _
                                             ByRef tempCUR As Currency, ByRef MyI As Integer, ByRef P3 As Project3D_Deep)

        Dim FILE_NAME As String = ""
        Dim TESTO As String = ""
        Dim READER As String

        Dim A As Boolean

        Dim I As Integer
        Dim S As String

        Dim TESTO_LINE As String
        Dim POSIZ As Integer
        Dim AT As Integer

        Dim TEMP_T As String
        Dim ENT As Integer

        Dim NL As Integer

        Dim C_C As Crew
        Dim cur As Currency

        Dim N_F As Integer
        Dim NF As Integer
        Dim NCrews As Integer



        FILE_NAME = FileLocation2

        '------CARICO FILE CREWS
        N_F = 0
        DT.BeginLoadData()
        DT.Rows.Clear()

        ' The outer Try swallows any error while opening or reading, so the parse below runs on
        ' whatever text was gathered before the failure, possibly none.
        Try
            '----apro il file di input
            NF = 1
            Try
                ' File number 1 is fixed. If the open fails, for instance because number 1 is
                ' still open, it is closed and the open is tried once more.
                FileOpen(NF, FILE_NAME, OpenMode.Input)
            Catch ex As Exception
                FileClose(NF)
                FileOpen(NF, FILE_NAME, OpenMode.Input)
            End Try
            Do While Not EOF(NF)   ' CICLO F-->FINE FILE
                ' LineInput drops the line terminator, so vbCrLf is added back to every line; the
                ' header parse relies on it, and N_F counts every line including the header.
                READER = LineInput(NF)

                N_F = N_F + 1
                TESTO = TESTO & READER & vbCrLf
            Loop
            Smart_DecimalStringReplace(TESTO, ".")

            A = (TESTO.Length <> 0)
        Catch ex As Exception
        End Try
        '------------------FINE CARICAMENTO DATABASE

        ENT = 1
        TEMP_T = TESTO


        NL = 0
        ' The header holds seven fields: six ended by a tab and a last one ended by vbCrLf. Only
        ' the first three are kept, and each step moves NL past the field and its one-character
        ' tab.
        S = TEMP_T
        'pongo uguale a I il prossimo carattere spaziatore (cerco x spazio)
        I = S.IndexOf(vbTab, NL)
        'pongo uguale a TEXT la stringa ricavata dal testo letto dal file a partire dall'indice NL a crescere I-NL
        TESTO_LINE = S.Substring(NL, I - NL)
        cur.DES = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
        cur.CONV = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
        ' The text is implicitly converted to Integer, so a non-numeric third header field raises
        ' an exception here.
        NCrews = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
    
        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
     
        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
 
        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbCrLf, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
   
        NL = NL + TESTO_LINE.Length + 1
        ' The header ends in two characters, CR and LF, so NL moves once more. Example: "EUR",
        ' tab, "1", tab, "4", tab, "a", tab, "b", tab, "c", tab, "d", CrLf is 17 characters; NL
        ' goes 4, 6, 8, 10, 12, 14, 16, then 17, the first character of the first crew line.
        NL = NL + 1

        ' There is one crew per line after the header: a 10-line file gives 9 crews.
        For AT = 1 To N_F - 1

            ' The loop itself never moves NL; Crew_From_String receives the whole text S and that
            ' position for every crew.
            Crew_From_String(S, NL, C_C, vbTab)
            ' Each crew is converted only when MyI is 2, using the currency factor of
            ' P3.DEEP_COST(0). For any other MyI the file values go into the table as read.
            If MyI = 2 Then

                MODIFY_DatabaseCREW_UNITS(C_C, P3.DEEP_COST(0), MyI)


            End If
            Crews_ADD_WorkRow(DT, C_C)
        Next

        ' The table is bound to the grid and its changes are accepted, so every loaded row ends in
        ' the Unchanged state.
        DGR.DataSource = DT
        DT.AcceptChanges()
        DT.EndLoadData()


    End Sub
    ''' <summary>
    ''' Builds one row in the fixed column order ID, Name, DES, UN, MAT, INST, PROD, so DT needs at
    ''' least seven columns in that order. Each assignment has its own Try: a value the column
    ''' rejects becomes " " in the four text columns or 0 in the three numeric ones, and the row is
    ''' still added.
    ''' </summary>
    Public Sub Crews_ADD_WorkRow(ByRef DT As DataTable, ByRef C As Crew)
        Dim B As DataRow   'VARIABILE ROW
        B = DT.NewRow       ' ISTANZIO IL ROW

        Try
            B.Item(0) = C.ID
        Catch ex As Exception
            B.Item(0) = " "
        End Try
        Try
            B.Item(1) = C.Name
        Catch ex As Exception
            B.Item(1) = " "
        End Try
        Try
            B.Item(2) = C.DES
        Catch ex As Exception
            B.Item(2) = " "
        End Try
        Try
            B.Item(3) = C.UN
        Catch ex As Exception
            B.Item(3) = " "
        End Try
        Try
            B.Item(4) = C.MAT
        Catch ex As Exception
            B.Item(4) = 0
        End Try
        Try
            B.Item(5) = C.INST
        Catch ex As Exception
            B.Item(5) = 0
        End Try
        Try
            B.Item(6) = C.PROD
        Catch ex As Exception
            B.Item(6) = 0
        End Try

        ' AcceptChanges after every add leaves no pending changes in the table, whichever caller
        ' adds the row.
        DT.Rows.Add(B)
        DT.AcceptChanges()
    End Sub
    '.........................
    Public Sub Open_Default_Crew(ByRef DT As DataTable, ByRef DGR As DataGrid, ByVal FileLocation2 As String, _
                             ByRef tempCUR As Currency, ByRef MyI As Integer, ByRef P3 As Project3D_Deep)

        ' Reading and header parsing follow Open_Default_ExcavationCrews line for line, so a
        ' change to the file layout has to be made in both loaders.
        Dim FILE_NAME As String = ""
        Dim TESTO As String = ""
        Dim READER As String

        Dim A As Boolean

        Dim I As Integer
        Dim S As String

        Dim TESTO_LINE As String
        Dim POSIZ As Integer
        Dim AT As Integer

        Dim TEMP_T As String
        Dim ENT As Integer

        Dim NL As Integer

        Dim C_C As Crew
        Dim cur As Currency

        Dim N_F As Integer
        Dim NF As Integer
        Dim NCrews As Integer


        FILE_NAME = FileLocation2

        '------CARICO FILE CREWS
        N_F = 0
        DT.BeginLoadData()
        DT.Rows.Clear()

        Try
            '----apro il file di input
            NF = 1
            Try
                FileOpen(NF, FILE_NAME, OpenMode.Input)
            Catch ex As Exception
                FileClose(NF)
                FileOpen(NF, FILE_NAME, OpenMode.Input)
            End Try
            Do While Not EOF(NF)   ' CICLO F-->FINE FILE
                READER = LineInput(NF)

                N_F = N_F + 1
                TESTO = TESTO & READER & vbCrLf
            Loop
            Smart_DecimalStringReplace(TESTO, ".")
            A = (TESTO.Length <> 0)
        Catch ex As Exception
        End Try
        '------------------FINE CARICAMENTO DATABASE

        ENT = 1
        TEMP_T = TESTO


        NL = 0
        S = TEMP_T
        'pongo uguale a I il prossimo carattere spaziatore (cerco x spazio)
        I = S.IndexOf(vbTab, NL)
        'pongo uguale a TEXT la stringa ricavata dal testo letto dal file a partire dall'indice NL a crescere I-NL
        TESTO_LINE = S.Substring(NL, I - NL)
        cur.DES = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
        cur.CONV = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)
        NCrews = TESTO_LINE

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbTab, NL)
        TESTO_LINE = S.Substring(NL, I - NL)

        NL = NL + TESTO_LINE.Length + 1
        I = S.IndexOf(vbCrLf, NL)
        TESTO_LINE = S.Substring(NL, I - NL)

        NL = NL + TESTO_LINE.Length + 1
        NL = NL + 1

        ' As in the excavation list, every line after the header is read: a 10-line file gives 9
        ' crews.
        For AT = 1 To N_F - 1

            Crew_From_String(S, NL, C_C, vbTab)
            If MyI = 2 Then
                MODIFY_DatabaseCREW_UNITS(C_C, P3.DEEP_COST(0), MyI)

            End If
            Crews_ADD_WorkRow(DT, C_C)
        Next
        DGR.DataSource = DT
        ' Here EndLoadData runs before AcceptChanges, the reverse of the excavation loader; both
        ' finish with every loaded row accepted.
        DT.EndLoadData()
        DT.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Converts one crew read from a database file: the currency step first, then the unit step for
    ''' MyI 2 or 1. MAT and INST are divided by the unit factor, and PROD is multiplied by it.
    ''' </summary>
    Public Sub MODIFY_DatabaseCREW_UNITS(ByRef C As Crew, ByRef CS As COST, ByRef MyI As Integer)
        Dim COST_CONV_FACTOR As Double = 1

        ' The currency step runs for every MyI, including values other than 1 and 2. Both prices
        ' are rounded to three decimals at once, so the unit step works on the rounded figures.
        COST_CONV_FACTOR = CS.CUR.CONV

        C.INST = C.INST * COST_CONV_FACTOR
        C.MAT = C.MAT * COST_CONV_FACTOR
        C.INST = Math.Round(C.INST, 3)
        C.MAT = Math.Round(C.MAT, 3)

        Dim A As String
        Dim LEN_F As Double = 1

        LEN_F = 1

        If MyI = 2 Then
            'UNIT CONVERSION
            Try
                ' ToUpper on a Nothing unit throws, and the Catch then leaves the crew with only
                ' the currency step applied. Each If replaces A with a lower- or mixed-case label
                ' that no later upper-case test can match, so at most one factor applies.
                A = C.UN.ToUpper
                If A = "C.Y." Or _
                  A = "CY" Or _
                  A = "C.Y" Then
                    A = "m^3"
                    ' Example: INST 100 per CY becomes 100 / 0.7645548579840001 = 130.795 per m^3,
                    ' and PROD 10 becomes 10 × 0.7645548579840001 = 7.646.
                    LEN_F = 0.7645548579840001
                End If
                If A = "FT" Or _
                    A = "FEET" Or _
                    A = "L.F." Then
                    A = "m"
                    LEN_F = ft_m
                End If
                If A = "CF" Or _
                  A = "C.F." Or _
                  A = "FT^3" Or _
                  A = "FT3" Then
                    A = "m^3"
                    LEN_F = ft_m ^ 3
                End If
                If A = "TONS" Or A = "TON" Then
                    A = "Ton"
                    LEN_F = 0.908
                End If
                ' A is any non-empty text here. An unrecognised unit therefore also passes with
                ' LEN_F still 1: its prices are only rounded, and C.UN becomes its upper-case
                ' form.
                If A <> "" Then
                    C.INST = C.INST * (1 / LEN_F)
                    C.MAT = C.MAT * (1 / LEN_F)

                    C.INST = Math.Round(C.INST, 3)
                    C.MAT = Math.Round(C.MAT, 3)

                    C.PROD = C.PROD * LEN_F

                    C.PROD = Math.Round(C.PROD, 3)
                    C.UN = A


                End If
            Catch ex As Exception

            End Try
        End If


        ' 1.307950619314392 and 1.1013215859030836 are the reciprocals of 0.7645548579840001 and
        ' 0.908 from the MyI = 2 table. A cubic-yard or ton price converted with MyI 2 and then
        ' with MyI 1 therefore returns to its old value, give or take the three-decimal rounding.
        If MyI = 1 Then
            'UNIT CONVERSION

            Try
                A = C.UN.ToUpper
                If A = "M^3" Or _
                    A = "M3" Then
                    A = "m^3"
                    LEN_F = 1.307950619314392
                End If
                If A = "M" Or _
                    A = "METER" Or _
                    A = "METERS" Then
                    A = "ft"
                    LEN_F = 3.280839895013123
                End If
                If A = "CF" Or _
                     A = "C.F." Or _
                     A = "FT^3" Or _
                     A = "FT3" Then
                    A = "m^3"
                    LEN_F = 35.314666721488585
                End If
                If A = "TONS" Or A = "TON" Then
                    A = "Ton"
                    LEN_F = 1.1013215859030836
                End If
                If A <> "" Then
                    C.INST = C.INST * (1 / LEN_F)
                    C.MAT = C.MAT * (1 / LEN_F)

                    C.INST = Math.Round(C.INST, 3)
                    C.MAT = Math.Round(C.MAT, 3)

                    C.PROD = C.PROD * LEN_F

                    C.PROD = Math.Round(C.PROD, 3)
                    C.UN = A


                End If
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Applies the same unit table as MODIFY_DatabaseCREW_UNITS without the currency step, so the
    ''' two tables must be edited together for file and team conversions to agree. A MyI other than
    ''' 1 or 2 leaves the crew unchanged. C is ByRef, so the result lands in the caller's variable
    ''' or array element.
    ''' </summary>
    Public Sub MODIFY_CREW_UNITS(ByRef MyI As Integer, ByRef C As Crew)
        Dim LEN_F As Double = 1

        LEN_F = 1
        Dim A As String
        If MyI = 2 Then
            Try
                A = C.UN.ToUpper
                If A = "C.Y." Or _
                  A = "CY" Or _
                  A = "C.Y" Then
                    A = "m^3"
                    LEN_F = 0.7645548579840001
                End If
                If A = "FT" Or _
                    A = "FEET" Or _
                    A = "L.F." Then
                    A = "m"
                    LEN_F = ft_m
                End If
                If A = "CF" Or _
                  A = "C.F." Or _
                  A = "FT^3" Or _
                  A = "FT3" Then
                    A = "m^3"
                    LEN_F = ft_m ^ 3
                End If
                If A = "TONS" Or A = "TON" Then
                    A = "Ton"
                    LEN_F = 0.908
                End If
                ' Example: a crew in TON with MAT 50 and PROD 20 becomes Ton with MAT 50 / 0.908 =
                ' 55.066 and PROD 20 × 0.908 = 18.16.
                If A <> "" Then
                    C.INST = C.INST * (1 / LEN_F)
                    C.MAT = C.MAT * (1 / LEN_F)

                    C.INST = Math.Round(C.INST, 3)
                    C.MAT = Math.Round(C.MAT, 3)

                    C.PROD = C.PROD * LEN_F

                    C.PROD = Math.Round(C.PROD, 3)
                    C.UN = A


                End If
            Catch ex As Exception

            End Try
        End If

        If MyI = 1 Then
            'UNIT CONVERSION
            Try
                A = C.UN.ToUpper
                If A = "M^3" Or _
                    A = "M3" Then
                    A = "m^3"
                    LEN_F = 1.307950619314392
                End If
                If A = "M" Or _
                    A = "METER" Or _
                    A = "METERS" Then
                    A = "ft"
                    LEN_F = 3.280839895013123
                End If
                If A = "CF" Or _
                     A = "C.F." Or _
                     A = "FT^3" Or _
                     A = "FT3" Then
                    A = "m^3"
                    LEN_F = 35.314666721488585
                End If
                If A = "TONS" Or A = "TON" Then
                    A = "Ton"
                    LEN_F = 1.1013215859030836
                End If
                ' Example: METERS with INST 10 and PROD 5 becomes ft with INST 10 /
                ' 3.280839895013123 = 3.048 and PROD 5 × 3.280839895013123 = 16.404.
                If A <> "" Then
                    C.INST = C.INST * (1 / LEN_F)
                    C.MAT = C.MAT * (1 / LEN_F)

                    C.INST = Math.Round(C.INST, 3)
                    C.MAT = Math.Round(C.MAT, 3)

                    C.PROD = C.PROD * LEN_F

                    C.PROD = Math.Round(C.PROD, 3)
                    C.UN = A


                End If
            Catch ex As Exception

            End Try

        End If

    End Sub
    ''' <summary>
    ''' Visits every crew of every subcrew of every top-level crew in TM. The currency pass runs
    ''' first, so the unit pass works on prices already scaled by CUR_F. GetUpperBound(0) is
    ''' inclusive: an empty array gives -1 and its loop runs zero times, while a Nothing array
    ''' raises an exception that is not caught here.
    ''' </summary>
    Public Sub MODIFY_UNITS_TEAM(ByRef MyI As Integer, ByRef TM As ConstructionTeam, ByVal UnitsChanged As Boolean, ByVal CurrencyChanged As Boolean, ByVal CUR_F As Double)
        
        Dim NCR As Integer = TM.Crews.GetUpperBound(0)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim K1 As Integer
        Dim K2 As Integer
        If CurrencyChanged = True Then
            For I = 0 To NCR
                For J = 0 To TM.Crews(I).SubCrews.GetUpperBound(0)
                    For K = 0 To TM.Crews(I).SubCrews(J).Crews.GetUpperBound(0)
                        ' Only MAT and INST are scaled; PROD is left alone. Example: MAT 12.5 with
                        ' CUR_F 1.1 becomes 13.75.
                        TM.Crews(I).SubCrews(J).Crews(K).MAT = TM.Crews(I).SubCrews(J).Crews(K).MAT * CUR_F
                        TM.Crews(I).SubCrews(J).Crews(K).INST = TM.Crews(I).SubCrews(J).Crews(K).INST * CUR_F

                        TM.Crews(I).SubCrews(J).Crews(K).MAT = Math.Round(TM.Crews(I).SubCrews(J).Crews(K).MAT, 3)
                        TM.Crews(I).SubCrews(J).Crews(K).INST = Math.Round(TM.Crews(I).SubCrews(J).Crews(K).INST, 3)
                    Next
                Next
            Next
        End If

        If UnitsChanged = True Then
            For I = 0 To NCR
                For J = 0 To TM.Crews(I).SubCrews.GetUpperBound(0)
                    For K = 0 To TM.Crews(I).SubCrews(J).Crews.GetUpperBound(0)
                        ' The array element is passed ByRef, so MODIFY_CREW_UNITS writes the
                        ' converted values straight back into the team.
                        MODIFY_CREW_UNITS(MyI, TM.Crews(I).SubCrews(J).Crews(K))
                    Next
                Next
            Next
        End If

    End Sub

    '-----STRING CONSTRUCTION TEAM
    Public Sub TEAM_TO_STRING(ByRef e As String, ByRef T As ConstructionTeam, ByRef DIVS As String, ByRef DS As DesignSection)
        ' Appends to e rather than replacing it: one vbCrLf-ended line per group, with DIVS
        ' between the values on a line. Any reader must take the lines back in exactly this order.
        Dim NCR As Integer
        Dim NSC As Integer
        Dim NC As Integer
        Dim NLAY As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim K1 As Integer
        Dim K2 As Integer
        'STRING EXCAVATION TEAM
        '-------EXCAVATION, CHARGING, DOWN TIME (PREPARATION)
        e = e & T.EXC_ChargeDownTime & DIVS & T.EXC_Toverlap & DIVS & T.TB_ChargeDownTime & DIVS & T.Use_EXC_Overlap & vbCrLf
        '-------TA'DELAY TO BEGIN CONSTRUCTION WITH APPROPRIATE STRENGTH (INCLUDE CYCLE OF SLAB CONCRETE)
        e = e & T.Use_Wall_Delay_ALL & DIVS & T.Use_Wall_CONC_Delay & DIVS & T.Wall_Tdelay & DIVS & T.SLABS_UseCuring & DIVS & T.Slabs_Tcuring & vbCrLf
        '-------OVERTIME
        e = e & T.OVER_REG & DIVS & T.OVER_REG_USE & DIVS & T.OVER_SAT & DIVS & T.OVER_SAT_USE & DIVS & T.OVER_SUN & DIVS & T.OVER_SUN_USE & vbCrLf
        '-------WORK SHIFTS AND NIUMBER OF CREWS
        e = e & T.SHIFTS_REG & DIVS & T.SAT_WORK & DIVS & T.SHIFTS_SAT & DIVS & T.SUN_WORK & DIVS & T.SHIFTS_SUN & vbCrLf
        'NUMBER OF CREWS
        NCR = T.Crews.GetUpperBound(0)
        ' Counts are written as upper bounds, not lengths: a team with three crews writes 2, so a
        ' reader loops from 0 to that number inclusive.
        e = e & NCR & vbCrLf
        'NUMBER OF SUBCREWS FOR CREW
        For I = 0 To NCR
            NSC = T.Crews(I).SubCrews.GetUpperBound(0)
            e = e & NSC & vbCrLf
            'NUMBER OF CREWS FOR SUBCREWS
            For J = 0 To NSC
                NC = T.Crews(I).SubCrews(J).Crews.GetUpperBound(0)
                e = e & NC & vbCrLf
                'N CREWS
                For K = 0 To NC
                    ' Each crew record is preceded by the Ncrews entry at the same index K, so
                    ' Ncrews must be at least as long as the subcrew's Crews array.
                    K1 = T.Crews(I).SubCrews(J).Ncrews(K)
                    e = e & K1 & vbCrLf
                    Crew_To_String(e, T.Crews(I).SubCrews(J).Crews(K), DIVS)
                Next
            Next
        Next
        'BOOLEAN VARIABLES FOR IDENTIFING THE CREWS TO BE USED AT THE STAGE I
        Try
            ' Redim_ContructionTeamForStages is called with DS.Staging(0).S before NLAY is read
            ' from crew 0's IsActive. The Catch repeats both calls once, and a second failure is
            ' not caught.
            Redim_ContructionTeamForStages(T, DS.Staging(0).S)
            NLAY = T.Crews(0).IsActive.GetUpperBound(0)
        Catch ex As Exception
            Redim_ContructionTeamForStages(T, DS.Staging(0).S)
            NLAY = T.Crews(0).IsActive.GetUpperBound(0)
        End Try

        ' NLAY from crew 0 sets the length of every flag line below, so each line gets NLAY + 1
        ' values. The K < NLAY test puts DIVS between values but not after the last; for example,
        ' NLAY 2 with DIVS ";" gives True;False;True.
        e = e & NLAY & vbCrLf
        For I = 0 To NCR
            For K = 0 To NLAY
                e = e & T.Crews(I).IsActive(K)
                If K < NLAY Then
                    e = e & DIVS
                End If
            Next
            e = e & vbCrLf
            ' For each top-level crew, its own flag line comes first. Then, for each subcrew,
            ' comes the subcrew's flag line followed by one line per crew in it.
            NSC = T.Crews(I).SubCrews.GetUpperBound(0)
            For J = 0 To NSC
                For K = 0 To NLAY
                    e = e & T.Crews(I).SubCrews(J).IsActive(K)
                    If K < NLAY Then
                        e = e & DIVS
                    End If
                Next
                e = e & vbCrLf
                NC = T.Crews(I).SubCrews(J).Crews.GetUpperBound(0)
                For K1 = 0 To NC
                    For K = 0 To NLAY
                        e = e & T.Crews(I).SubCrews(J).Crews(K1).IsActive(K)
                        If K < NLAY Then
                            e = e & DIVS
                        End If
                    Next
                    e = e & vbCrLf
                Next
            Next
        Next
    End Sub
End Module
