' Rebuilds a ConstructionTeam from its text form, writes one crew line back out, and computes
' production and overtime cost for a single crew subgroup on one day type. The team is nested
' three levels deep: groups in T.Crews, subgroups in SubCrews, and individual crews with their
' Ncrews counts. Each level holds an IsActive flag array indexed by stage. The parsers share a
' read position n that each call advances past what it consumed, so the callees must run in the
' exact order the fields appear in the text. ProductionRate and CrewDensityEff read the stage
' flags, and the stage add, insert, delete, copy and resize routines keep those flag arrays the
' same length at every level.
Partial Module MOD_ProjectManagement

    ''' <summary>
    ''' Reads the team settings from e starting at n and leaves n just past the last stage-flag
    ''' line. Each field is cut out as the text between n and the next separator, converted, and
    ''' then skipped by its length plus the separator width. DIVS is stepped over as one character
    ''' and vbNewLine as two, so DIVS is expected to be a single character. A missing separator
    ''' makes IndexOf return -1, and the following Substring then throws.
    ''' </summary>
    Public Sub TEAM_From_String(ByRef e As String, ByRef n As Integer, ByRef T As ConstructionTeam, ByRef DIVS As String)
        Dim pi As Integer = e.IndexOf(DIVS, n)
        Dim Ns As String = e.Substring(n, pi - n)
        ' CBool and CDbl follow the current culture, so text written with CStr reads back
        ' correctly only under the same culture settings.
        T.EXC_ChargeDownTime = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.EXC_Toverlap = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.TB_ChargeDownTime = CBool(Ns)
        n = n + Ns.Length + 1

        ' The fourth field ends the first settings line, so it is read up to vbNewLine, and n
        ' skips both characters of the CR LF pair.
        pi = e.IndexOf(vbNewLine, n)
        Ns = e.Substring(n, pi - n)
        T.Use_EXC_Overlap = CBool(Ns)
        n = n + Ns.Length + 2

        ' The second line holds five fields: two wall-delay flags, the wall delay time, the slab
        ' curing flag and the curing time.
        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.Use_Wall_Delay_ALL = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.Use_Wall_CONC_Delay = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.Wall_Tdelay = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.SLABS_UseCuring = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(vbNewLine, n)
        Ns = e.Substring(n, pi - n)
        T.Slabs_Tcuring = CDbl(Ns)
        n = n + Ns.Length + 2

        ' The third line holds overtime factor and use-flag pairs for regular days, Saturdays and
        ' Sundays, in that order.
        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_REG = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_REG_USE = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_SAT = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_SAT_USE = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_SUN = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(vbNewLine, n)
        Ns = e.Substring(n, pi - n)
        T.OVER_SUN_USE = CBool(Ns)
        n = n + Ns.Length + 2

        'ST OVER
        pi = e.IndexOf(DIVS, n)
        ' The fourth line holds the regular shift count, then the work flag and shift count for
        ' Saturday and again for Sunday.
        Ns = e.Substring(n, pi - n)
        T.SHIFTS_REG = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.SAT_WORK = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.SHIFTS_SAT = CDbl(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(DIVS, n)
        Ns = e.Substring(n, pi - n)
        T.SUN_WORK = CBool(Ns)
        n = n + Ns.Length + 1

        pi = e.IndexOf(vbNewLine, n)
        Ns = e.Substring(n, pi - n)
        T.SHIFTS_SUN = CDbl(Ns)
        n = n + Ns.Length + 2

        'CREWS
        pi = e.IndexOf(vbNewLine, n)
        ' The stored number is an upper bound, not a count, so 2 produces three groups (indices 0
        ' to 2) and 0 produces one.
        Ns = e.Substring(n, pi - n)
        Dim c1 As Integer = CInt(Ns)
        n = n + Ns.Length + 2

        ' ReDim Preserve resizes the array and keeps any entries already in T, so an existing team
        ' is overwritten in place.
        ReDim Preserve T.Crews(c1)
        For i As Integer = 0 To c1

            pi = e.IndexOf(vbNewLine, n)
            Ns = e.Substring(n, pi - n)
            Dim c2 As Integer = CInt(Ns)
            ' Each group has its own line giving the upper bound of its subgroups, read just
            ' before that group's subgroups.
            ReDim Preserve T.Crews(i).SubCrews(c2)
            n = n + Ns.Length + 2
            For j As Integer = 0 To c2
                pi = e.IndexOf(vbNewLine, n)
                Ns = e.Substring(n, pi - n)
                Dim c3 As Integer = CInt(Ns)
                ' Crews and Ncrews are sized to the same bound, which lets ProductionRate and
                ' CrewDensityEff index them together.
                ReDim Preserve T.Crews(i).SubCrews(j).Crews(c3)
                ReDim Preserve T.Crews(i).SubCrews(j).Ncrews(c3)
                n = n + Ns.Length + 2
                For h As Integer = 0 To c3
                    pi = e.IndexOf(vbNewLine, n)
                    Ns = e.Substring(n, pi - n)
                    ' Each crew is stored as two lines: its multiplicity line, then the
                    ' tab-separated crew line read by Crew_From_String.
                    T.Crews(i).SubCrews(j).Ncrews(h) = CInt(Ns)
                    n = n + Ns.Length + 2

                    Crew_From_String(e, n, T.Crews(i).SubCrews(j).Crews(h), DIVS)
                Next
            Next

        Next
        ' Once every crew is read, one line gives the upper bound of the stage index, and every
        ' IsActive array is sized to it.
        pi = e.IndexOf(vbNewLine, n)
        Ns = e.Substring(n, pi - n)
        Dim nST As Integer = CInt(Ns)
        n = n + Ns.Length + 2
        ' Stage flags come in nesting order: one line for the group, then for each subgroup its
        ' own line followed by one line per crew in that subgroup.
        For i As Integer = 0 To c1
            ReDim Preserve T.Crews(i).IsActive(nST)

            For j As Integer = 0 To nST
                Dim dv As Integer
                Dim xDIV As String
                ' A flag line holds nST+1 values. The first nST end with DIVS and move n by 1; the
                ' last ends with vbNewLine and moves n by 2.
                If j < nST Then
                    dv = 1
                    xDIV = DIVS
                Else
                    xDIV = vbNewLine
                    dv = 2
                End If
                pi = e.IndexOf(xDIV, n)
                Ns = e.Substring(n, pi - n)
                Try
                    T.Crews(i).IsActive(j) = CBool(Ns)
                    n = n + Ns.Length + dv
                Catch ex As Exception
                    n = n
                End Try
            Next j
            ' Subgroup and crew counts come from the arrays sized above, so the flag lines must
            ' match the structure already parsed.
            Dim nCR As Integer = T.Crews(i).SubCrews.GetUpperBound(0)
            For k As Integer = 0 To nCR
                ReDim Preserve T.Crews(i).SubCrews(k).IsActive(nST)
                Dim DIV As Integer
                Dim xDIV As String
                For j As Integer = 0 To nST
                    If j < nST Then
                        DIV = 1
                        xDIV = DIVS
                    Else
                        xDIV = vbNewLine
                        DIV = 2
                    End If
                    pi = e.IndexOf(xDIV, n)
                    Ns = e.Substring(n, pi - n)
                    T.Crews(i).SubCrews(k).IsActive(j) = CBool(Ns)
                    n = n + Ns.Length + DIV
                Next j
                ' Crews and Ncrews share their bound, so either array gives the number of crew
                ' flag lines to read.
                Dim nsC As Integer = T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                For z As Integer = 0 To nsC
                    ReDim Preserve T.Crews(i).SubCrews(k).Crews(z).IsActive(nST)
                    For j As Integer = 0 To nST
                        If j < nST Then
                            DIV = 1
                            xDIV = DIVS
                        Else
                            xDIV = vbNewLine
                            DIV = 2
                        End If
                        pi = e.IndexOf(xDIV, n)
                        Ns = e.Substring(n, pi - n)
                        T.Crews(i).SubCrews(k).Crews(z).IsActive(j) = CBool(Ns)
                        n = n + Ns.Length + DIV
                    Next j
                Next z
            Next k
        Next i

    End Sub

    ''' <summary>
    ''' Reads one crew line at n as seven fields: six end in a tab and the last ends in vbNewLine.
    ''' On return n points at the start of the next line.
    ''' </summary>
    Public Sub Crew_From_String(ByRef e As String, ByRef n As Integer, ByRef C As Crew, ByRef DIVS As String)
        Dim pi As Integer = n
        pi = e.IndexOf(vbTab, n)
        Dim Ss As String = e.Substring(n, pi - n)

        C.ID = Ss
        n = n + Ss.Length + 1

        pi = e.IndexOf(vbTab, n)
        Ss = e.Substring(n, pi - n)
        C.Name = Ss
        n = n + Ss.Length + 1

        pi = e.IndexOf(vbTab, n)
        Ss = e.Substring(n, pi - n)
        C.DES = Ss
        n = n + Ss.Length + 1

        pi = e.IndexOf(vbTab, n)
        Ss = e.Substring(n, pi - n)
        ' PROD, MAT and INST go through CDbl, so a blank or non-numeric field in those places
        ' throws here.
        C.PROD = CDbl(Ss)
        n = n + Ss.Length + 1

        pi = e.IndexOf(vbTab, n)
        Ss = e.Substring(n, pi - n)
        C.UN = Ss
        n = n + Ss.Length + 1

        pi = e.IndexOf(vbTab, n)
        Ss = e.Substring(n, pi - n)
        C.MAT = CDbl(Ss)
        n = n + Ss.Length + 1

        ' INST is the last field, so the read stops at the line break, and n skips two characters
        ' instead of one.
        pi = e.IndexOf(vbNewLine, n)
        Ss = e.Substring(n, pi - n)
        C.INST = CDbl(Ss)
        n = n + Ss.Length + 2

    End Sub

    ''' <summary>
    ''' Appends the crew to e in the same field order and separators that Crew_From_String reads,
    ''' ending the line with vbNewLine so the next record starts on a fresh line.
    ''' </summary>
    Public Sub Crew_To_String(ByRef e As String, ByRef C As Crew, ByRef DIVS As String)
        e = e & C.ID & vbTab
        e = e & C.Name & vbTab
        e = e & C.DES & vbTab
        e = e & CStr(C.PROD) & vbTab
        e = e & C.UN & vbTab
        e = e & CStr(C.MAT) & vbTab
        e = e & CStr(C.INST) & vbNewLine

    End Sub


    ''' <summary>
    ''' Computes, for group nGEN and subgroup nSUB at stage MyN, the daily production PROD, the
    ''' daily overtime-weighted cost DAILY_C and the cost per unit UNIT_C. Day type [Type] 0, 1 or 2
    ''' selects the regular, Saturday or Sunday shift count and overtime factor. A size efficiency
    ''' and the passed EFF_A scale production, while shift efficiencies scale only the second and
    ''' third shifts. Cost is built from PROD times INST of each active crew.
    ''' </summary>
    Public Sub ProductionRate(ByRef MyN As Integer, ByVal nGEN As Integer, ByVal nSUB As Integer, ByVal useALT As Boolean, ByRef T As ConstructionTeam, ByRef EFF_A As Double,
                              ByRef MyW As Wall, ByRef ST As List(Of Stage), ByRef C As COST, ByRef MyI As ProjectInformation,
                              ByRef [Type] As Integer, ByRef PROD As Double, ByRef DAILY_C As Double, ByRef UNIT_C As Double, ByRef WallLength As Double, ByRef Hexc As Double)
        'If crew works only one shift, i can exploit spare time of the single shift with the ovcrcost related to EXCAVATIONS
        'Question2: are only WORKING shift considered? It seems so
        'Question: are the reference SHIFTS already included in the input BASE PROD?
        Dim EFF_S As Double = 1
        Dim ORC As Double
        Dim Phi As Double
        Dim WPR As Double
        Dim W0 As Double
        Dim Use_SF As Boolean = False
        Dim DNA1 As Boolean = False
        'FInd W0
        Select Case nGEN
            Case 0

                ' For walls, the cost-table factors and the size-factor switches come from
                ' C.C_WALL, and nSUB is then reassigned from the wall type, overriding the value
                ' passed in.
                WPR = C.C_WALL.f
                W0 = C.C_WALL.m
                Use_SF = C.C_WALL.Use_SizeFactors
                DNA1 = C.C_WALL.DoNotAllowLessThan1
                ' Wall type and shape type together pick the subgroup index, 0 to 7, and the
                ' reference size ORC that is passed to Size_M along with Phi.
                Select Case MyW.WallType
                    Case 0 'ContiguousRetainingWalls
                        Select Case C.C_WALL.SHP_Type
                            Case 0 'RC beam
                                nSUB = 0
                                ORC = MyW.Beam.D
                                Phi = C.C_WALL.SP_ST_D
                            Case 1 'steel profile
                                nSUB = 1
                                '20260309
                                'brutto depth
                                ''20260130
                                Select Case MyI.UnitSystem
                                    ' The wall width W is scaled by 12 when UnitSystem is 1 and by
                                    ' 100 when it is 2. Any other UnitSystem leaves ORC at zero.
                                    Case 1
                                        ORC = MyW.W * 12
                                    Case 2

                                        ORC = MyW.W * 100
                                End Select
                                Phi = C.C_WALL.SP_ST_D
                        End Select
                    Case 1 'Palificata
                        'pali?????
                        Select Case C.C_WALL.SHP_Type
                            Case 0 'RC pile
                                nSUB = 2
                            Case 1 'steel profiles
                                nSUB = 3

                        End Select
                        ' Pile walls use the passed WallLength as the reference size instead of a
                        ' width.
                        ORC = WallLength
                        Phi = C.C_WALL.SHP_ST_D
                    Case 2 ' setscant
                        nSUB = 4
                        'brutto depth
                        '20260309
                        'brutto depth
                        ''20260130
                        Select Case MyI.UnitSystem
                            Case 1
                                ORC = MyW.W * 12
                            Case 2
                                ORC = MyW.W * 100
                        End Select
                        Phi = C.C_WALL.SCP_ST_D
                    Case 3 ' setscant
                        nSUB = 5
                        'brutto depth
                        '20260309
                        'brutto depth
                        ''20260130
                        Select Case MyI.UnitSystem
                            Case 1
                                ORC = MyW.W * 12
                            Case 2
                                ORC = MyW.W * 100
                        End Select

                        Phi = C.C_WALL.SCP_ST_D
                    Case 4 'Diaphragm wall ( MERIGLIATA)
                        nSUB = 6

                        ' useALT switches to the alternate subgroup 7 in place of 6. Wall types 4
                        ' and 5 share both indices.
                        If useALT Then
                            nSUB = 7
                        End If
                        ORC = WallLength

                        Phi = C.C_WALL.SHP_ST_D
                    Case 5 'micropali
                        nSUB = 6
                        If useALT Then
                            nSUB = 7
                        End If
                        ORC = WallLength

                        Phi = C.C_WALL.SHP_ST_D

                End Select
            Case 1 'EXC STANDARD
                ' Only subgroups 0 and 1 take excavation factors, with the excavation height Hexc
                ' as reference. For higher nSUB these values stay zero and Use_SF stays False, so
                ' no size factor is applied.
                If nSUB <= 1 Then
                    WPR = C.C_EXC.f
                    W0 = C.C_EXC.m
                    ORC = Hexc
                    Phi = C.C_EXC.ST_D
                    Use_SF = CBool(C.C_EXC.Use_Sizefactors)
                End If

            Case 2 'VERSATO CONTROTERRA
                ' Use_SF keeps its initial False here, so these fixed nonzero values never reach
                ' Size_M and EFF_S stays 1 before EFF_A.
                ORC = 1 'evitiamo VB0#
                Phi = 1
                W0 = 2
                WPR = 1 'EVITIAMO 
                DNA1 = False

        End Select
        ' Size_M's result is inverted, so a returned factor of 2 gives EFF_S = 0.5 and halves
        ' production.
        If Use_SF Then
            EFF_S = MOD_COST.Size_M(W0, ORC, Phi, WPR, DNA1)
            EFF_S = 1 / EFF_S
        End If

        ' EFF_A is applied as a plain multiplier; a value of 0 drives production to zero.
        EFF_S = EFF_S * EFF_A
        Dim up As Integer
        ' Only this subgroup's crew list is summed; other subgroups of the same group do not
        ' contribute.
        up = T.Crews(nGEN).SubCrews(nSUB).Crews.GetUpperBound(0)
        Dim SSP1 As Double = 0
        Dim DAILY_BASE As Double
        For i As Integer = 0 To up
            ' Only crews flagged active at stage MyN count. Example: two active crews with PROD 10
            ' and Ncrews 2 each, INST 50, give SSP1 = 40 and DAILY_BASE = 40 × 50 = 2000.
            If T.Crews(nGEN).SubCrews(nSUB).Crews(i).IsActive(MyN) Then
                SSP1 = SSP1 + T.Crews(nGEN).SubCrews(nSUB).Crews(i).PROD * T.Crews(nGEN).SubCrews(nSUB).Ncrews(i)
                DAILY_BASE = DAILY_BASE + T.Crews(nGEN).SubCrews(nSUB).Crews(i).PROD * T.Crews(nGEN).SubCrews(nSUB).Ncrews(i) * T.Crews(nGEN).SubCrews(nSUB).Crews(i).INST
            End If

        Next

        '20260308
        'BASE PROD ARE DAILY VALUES
        'SHIFTS CORRECTION ARE ONLY ON COSTS...
        'EFFECTIVE SHIFTS
        Dim EFF_ST1 As Double = 1
        Dim EFF_ST2 As Double = 1
        Dim EFF_ST3 As Double = 1
        ' Shift efficiencies are stored as percentages, so 80 becomes 0.8. Use flags 0 to 2 gate
        ' SHIFT_EFF entries 1 to 3.
        If T.SHIFT_EFF_USE(0) Then
            EFF_ST1 = T.SHIFT_EFF(1) / 100
        End If
        If T.SHIFT_EFF_USE(1) Then
            EFF_ST2 = T.SHIFT_EFF(2) / 100
        End If
        If T.SHIFT_EFF_USE(2) Then
            EFF_ST3 = T.SHIFT_EFF(3) / 100
        End If
        Dim MyP As Double = 0
        Dim ST_TOT As Double
        ' A Saturday or Sunday with its work flag off jumps straight to Nw, returning PROD,
        ' DAILY_C and UNIT_C all as zero.
        Select Case [Type]
            Case 0
                ST_TOT = T.SHIFTS_REG
            Case 1
                ST_TOT = T.SHIFTS_SAT
                If T.SAT_WORK = False Then
                    ST_TOT = 0
                    GoTo Nw
                End If
            Case 2
                ST_TOT = T.SHIFTS_SUN
                If T.SUN_WORK = False Then
                    ST_TOT = 0
                    GoTo Nw
                End If

        End Select
        Dim Sn1 As Double
        Dim Sn2 As Double
        Dim Sn3 As Double
        ' The shift total splits into a full first shift plus fractions of the second and third.
        ' Example: ST_TOT 2.5 gives Sn1 = 1, Sn2 = 1, Sn3 = 0.5. A total of 1 or less counts as
        ' one full first shift.
        If ST_TOT <= 1 Then
            Sn1 = 1
            Sn2 = 0
            Sn3 = 0

        End If
        If ST_TOT > 1 And ST_TOT <= 2 Then
            'almeno 2 turni
            Sn1 = 1
            Sn2 = ST_TOT - 1
            Sn3 = 0
        End If

        If ST_TOT > 2 And ST_TOT <= 3 Then
            'almeno 3 turni
            Sn1 = 1
            Sn2 = 1
            Sn3 = ST_TOT - 2
        End If
        ' The first shift runs at full rate, the second at EFF_ST1 and the third at EFF_ST2. With
        ' SSP1 40, Sn 1, 1, 0.5, EFF_ST1 0.8 and EFF_ST2 0.6: MyP = 40 × (1 + 0.8 + 0.3) = 84.
        MyP = SSP1 * (Sn1 * 1 + Sn2 * EFF_ST1 + Sn3 * EFF_ST2)

        Dim SSP1_S1 As Double
        Dim SSP1_S2 As Double
        Dim SSP1_S3 As Double
        SSP1_S1 = SSP1 * Sn1 * EFF_S
        SSP1_S2 = SSP1 * Sn2 * EFF_S
        SSP1_S3 = SSP1 * Sn3 * EFF_S
        ' EFF_ST3 scales the whole day's production only for types 2 and 3. Type 3 matches no case
        ' in the shift selection above, so ST_TOT stays 0 and it counts as a single shift.
        If [Type] = 2 Or [Type] = 3 Then
            MyP = MyP * EFF_ST3
            SSP1_S1 = SSP1_S1 * EFF_ST3
            SSP1_S2 = SSP1_S2 * EFF_ST3
            SSP1_S3 = SSP1_S3 * EFF_ST3

        End If

        ' The size and density efficiency is applied last, after the shift weighting, so it scales
        ' every shift equally.
        MyP = MyP * EFF_S
        'ovecoat
        Dim OS As Double = 1
        Dim OS1 As Double = 1
        Dim DAILY_OV As Double = 0
        Dim UNIT_OV As Double = 0
        ' OS is the multiplier for shifts beyond the first, and OS1 is the multiplier for the
        ' first shift. On regular days only OS changes, so the first shift keeps the base cost; on
        ' Saturday and Sunday both take the day's factor.
        Select Case [Type]
            Case 0
                If T.OVER_REG_USE Then
                    OS = T.OVER_REG
                End If
            Case 1
                If T.OVER_SAT_USE Then
                    OS1 = T.OVER_SAT
                    OS = OS1
                End If
            Case 2
                If T.OVER_SUN_USE Then
                    OS1 = T.OVER_SUN
                    OS = OS1
                End If

        End Select
        'CALCOLO SHIFTS
        Dim DC1 As Double
        Dim DC2 As Double
        Dim DC3 As Double
        If Sn1 <= 1 Then

            ' Cost uses DAILY_BASE without shift efficiencies, so a less efficient shift costs the
            ' same but produces less, which raises the unit cost.
            DC1 = DAILY_BASE * Sn1 * OS1
        End If
        'COUNT AT OVERCOAT OF THE 9FIRST SHIFT
        '20260131
        'if sn2>1 then overocust of the remaining time is always overcoat

        'reg shift > sn3>0
        If Sn2 >= 0 Then

            ' Example: DAILY_BASE 2000, Sn2 = 1, OVER_REG 1.3 on a regular day gives DC2 = 2600,
            ' added to a first-shift cost DC1 of 2000.
            DC2 = DAILY_BASE * Sn2 * OS
        End If
        If Sn3 >= 0 Then

            DC3 = DAILY_BASE * Sn3 * OS

        End If

        DAILY_OV = DC1 + DC2 + DC3
        ' The unit cost is the day's weighted cost divided by the day's effective production. With
        ' the figures above, (2000 + 2600 + DC3) / 84.
        UNIT_OV = DAILY_OV / MyP

' Non-working days arrive here with MyP, DAILY_OV and UNIT_OV still at their zero initial values.
Nw:
        PROD = MyP
        DAILY_C = DAILY_OV
        UNIT_C = UNIT_OV


    End Sub
    ''' <summary>
    ''' Returns a density efficiency from 0 to 1 for group nGEN at stage MyN, based on how much
    ''' working area each crew has. When CalculateArea is True, MyA is first computed from the stage
    ''' surfaces; otherwise the caller's MyA is used. In both cases MyA is divided per crew in
    ''' place, so the caller sees the changed value whenever the efficiency branch runs.
    ''' </summary>
    Public Function CrewDensityEff(ByRef MyN As Integer, ByRef nGEN As Integer, ByRef nSUB As Integer, ByRef T As ConstructionTeam, ByRef MyW As Wall, ByRef ST As List(Of Stage), ByRef DR_Side As Integer, ByRef C As COST, ByRef MyA As Double, ByVal CalculateArea As Boolean) As Double
        'ENTER MY = IF CALCVULATEAREA=FALSE
        'EXIT MY IF CALCULTEAREA = TRUE
        Dim MyNU As Integer
        ' DR_Side -1 takes the X span of the right surface, from its first point to its last.
        ' DR_Side 1 takes the wall width minus the first X of the left surface. Any other value
        ' leaves MyA as passed.
        If CalculateArea Then
            Select Case DR_Side
                Case -1
                    Dim UPA As Integer = ST(MyN).SurfaceR.GetUpperBound(0)
                    MyA = ST(MyN).SurfaceR(UPA).X - ST(MyN).SurfaceR(0).X
                Case 1
                    MyA = MyW.W - ST(MyN).SurfaceL(0).X
            End Select
            ' With Use_Length the width is multiplied by the excavation length, turning it into an
            ' area.
            If C.Use_Length Then

                MyA = MyA * C.Exc_L
            End If
        End If
        'EFF.A WORKS BUT THE COMPUTED AREA
        'TRANSFERRD CREWS SAME PARAMETERS OF FIRST CREW
        '20251217
        'density control effect applied for säecific crew and not all table
        Dim NC As Integer = T.Crews(nGEN).SubCrews(nSUB).Crews.GetUpperBound(0) + 1
        ' NC counts the entries in this subgroup's crew list, not their Ncrews multiplicities. The
        ' loops below add Ncrews from the other group.
        Dim EFF As Double = 1
        ' Groups 1 and 2 share the working area: when the other group is active at this stage, the
        ' Ncrews of each of its active subgroups are added to the divisor. Group 0 counts only its
        ' own crews.
        Select Case nGEN
            Case 0
                MyNU = NC
                If T.Crews(nGEN).IsActive(MyN) Then
                    MyNU = NC
                End If

            Case 1
                MyNU = NC
                If T.Crews(2).IsActive(MyN) Then
                    Dim UP As Integer = T.Crews(2).SubCrews.GetUpperBound(0)

                    For j As Integer = 0 To UP

                        If T.Crews(2).SubCrews(j).IsActive(MyN) Then
                            For h As Integer = 0 To T.Crews(2).SubCrews(j).Ncrews.GetUpperBound(0)
                                MyNU = MyNU + T.Crews(2).SubCrews(j).Ncrews(h)
                            Next
                        End If
                    Next
                End If
            Case 2
                MyNU = NC
                If T.Crews(1).IsActive(MyN) Then
                    Dim UP As Integer = T.Crews(1).SubCrews.GetUpperBound(0)


                    For j As Integer = 0 To UP
                        If T.Crews(1).SubCrews(j).IsActive(MyN) Then
                            For h As Integer = 0 To T.Crews(1).SubCrews(j).Ncrews.GetUpperBound(0)
                                MyNU = MyNU + T.Crews(1).SubCrews(j).Ncrews(h)
                            Next
                        End If
                    Next

                End If

        End Select

        ' The per-crew area is mapped linearly between EF0 and EF1. Example: EF0 5, EF1 15 and 30
        ' over 3 crews give 10, so EFF = (10 − 5) / 10 = 0.5. If UseEFF is off or the group is
        ' inactive, the result stays 1.
        If T.Crews(nGEN).UseEFF And T.Crews(nGEN).IsActive(MyN) Then
            MyA = MyA / MyNU
            If MyA <= T.Crews(nGEN).EF0 Then
                EFF = 0
            End If
            If MyA > T.Crews(nGEN).EF0 And MyA <= T.Crews(nGEN).EF1 Then
                EFF = (MyA - T.Crews(nGEN).EF0) / (T.Crews(nGEN).EF1 - T.Crews(nGEN).EF0)
            End If
            If MyA > T.Crews(nGEN).EF1 Then
                EFF = 1
            End If

        End If

        Return EFF
    End Function


    ''' <summary>
    ''' Resizes every IsActive array at all three levels to one slot per stage in ST. Preserve keeps
    ''' the existing flags, new slots start False, and a shorter list drops the trailing stages.
    ''' </summary>
    Public Sub Redim_ContructionTeamForStages(ByRef T As ConstructionTeam, ByRef ST As List(Of Stage))
        Dim MyN As Integer = ST.Count - 1
        For i As Integer = 0 To T.Crews.GetUpperBound(0)
            ReDim Preserve T.Crews(i).IsActive(MyN)
            For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                ReDim Preserve T.Crews(i).SubCrews(k).IsActive(MyN)
                For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                    ReDim Preserve T.Crews(i).SubCrews(k).Crews(z).IsActive(MyN)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the flag for stage MyN to MyVAL on every group, subgroup and crew. MyN must already be
    ''' within the arrays.
    ''' </summary>
    Public Sub Reset_ConstructionTeamActive(ByRef MyN As Integer, ByRef T As ConstructionTeam, ByRef MyVAL As Boolean)
        Dim MyNUP As Integer = T.Crews(0).IsActive.GetUpperBound(0)
        For i As Integer = 0 To T.Crews.GetUpperBound(0)
            T.Crews(i).IsActive(MyN) = MyVAL
            For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                T.Crews(i).SubCrews(k).IsActive(MyN) = MyVAL
                For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                    T.Crews(i).SubCrews(k).Crews(z).IsActive(MyN) = MyVAL
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the upper bound of every IsActive array to nS and writes VAL into slot nS. If nS is
    ''' lower than the current bound, the later stages are dropped.
    ''' </summary>
    Public Sub Add_StageForCrews(ByRef T As ConstructionTeam, ByRef nS As Integer, ByVal VAL As Boolean, ByVal SetSameAsBefore As Boolean)
        Dim UPTO As Integer = T.Crews.GetUpperBound(0)
        For i As Integer = 0 To UPTO
            ReDim Preserve T.Crews(i).IsActive(nS)
            T.Crews(i).IsActive(nS) = VAL
            For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                ReDim Preserve T.Crews(i).SubCrews(k).IsActive(nS)
                T.Crews(i).SubCrews(k).IsActive(nS) = VAL
                For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                    ReDim Preserve T.Crews(i).SubCrews(k).Crews(z).IsActive(nS)
                    T.Crews(i).SubCrews(k).Crews(z).IsActive(nS) = VAL
                Next
            Next

        Next
        ' Copying from stage nS-1 overwrites the VAL just written and needs nS of at least 1.
        If SetSameAsBefore Then

            For i As Integer = 0 To UPTO
                T.Crews(i).IsActive(nS) = T.Crews(i).IsActive(nS - 1)
                For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                    T.Crews(i).SubCrews(k).IsActive(nS) = T.Crews(i).SubCrews(k).IsActive(nS - 1)
                    For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                        T.Crews(i).SubCrews(k).Crews(z).IsActive(nS) = T.Crews(i).SubCrews(k).Crews(z).IsActive(nS - 1)
                    Next
                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes stage MyN by moving each later stage down one slot and then shrinking every flag
    ''' array by one. The stage count is read from group 0, which relies on all arrays sharing one
    ''' length.
    ''' </summary>
    Public Sub Delete_StageForCrews(ByRef T As ConstructionTeam, ByRef MyN As Integer)
        Dim MyNUP As Integer = T.Crews(0).IsActive.GetUpperBound(0)
        ' Example: stages 0 to 4 with MyN 1 copy 2→1, 3→2 and 4→3, then shrink to 0 to 3. Deleting
        ' the last stage skips the copy.
        If MyN < MyNUP Then
            'copy next values to before th present evaluation
            For i As Integer = MyN To MyNUP - 1
                Copy_StageForCrews(T, i + 1, i)
            Next
        End If
        MyNUP = MyNUP - 1
        For i As Integer = 0 To T.Crews.GetUpperBound(0)
            ReDim Preserve T.Crews(i).IsActive(MyNUP)
            For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                ReDim Preserve T.Crews(i).SubCrews(k).IsActive(MyNUP)
                For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                    ReDim Preserve T.Crews(i).SubCrews(k).Crews(z).IsActive(MyNUP)
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Copies the stage n1 flags into stage n2 at every level. Both indices must already exist; the
    ''' array sizes are left unchanged.
    ''' </summary>
    Public Sub Copy_StageForCrews(ByRef T As ConstructionTeam, ByRef n1 As Integer, ByRef n2 As Integer)
        'cOPY VALUES OF STAGE n1 TO N2
        For i As Integer = 0 To T.Crews.GetUpperBound(0)
            T.Crews(i).IsActive(n2) = T.Crews(i).IsActive(n1)
            For k As Integer = 0 To T.Crews(i).SubCrews.GetUpperBound(0)
                T.Crews(i).SubCrews(k).IsActive(n2) = T.Crews(i).SubCrews(k).IsActive(n1)
                For z As Integer = 0 To T.Crews(i).SubCrews(k).Crews.GetUpperBound(0)
                    T.Crews(i).SubCrews(k).Crews(z).IsActive(n2) = T.Crews(i).SubCrews(k).Crews(z).IsActive(n1)
                Next
            Next

        Next
    End Sub
    ''' <summary>
    ''' Opens a new stage at MyN by growing every flag array by one and moving the stages from MyN
    ''' onward up one slot. The new stage starts as a copy of the stage that was at MyN.
    ''' </summary>
    Public Sub Insert_StageForCrews(ByRef T As ConstructionTeam, ByRef MyN As Integer)
        Dim MyNUP As Integer = T.Crews(0).IsActive.GetUpperBound(0)
        MyNUP = MyNUP + 1
        ' Add_StageForCrews copies the last old stage into the new slot, so that slot is filled
        ' even when nothing moves.
        Add_StageForCrews(T, MyNUP, False, True)
        ' The copy runs from the top down so each stage is read before it is overwritten. Example:
        ' old stages 0 to 3, MyN 1: copy 3→4, 2→3, 1→2, leaving slot 1 unchanged.
        If MyNUP > 1 And MyN < MyNUP Then

            For n As Integer = MyNUP To MyN + 1 Step -1
                Copy_StageForCrews(T, n - 1, n)
            Next
        End If
    End Sub
End Module
