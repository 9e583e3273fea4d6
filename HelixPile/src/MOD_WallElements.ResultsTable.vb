' Builds text tables that report one wall element's analysis results and its shear reinforcement
' checks, and scans a list of elements for an extreme moment of one wall. GenerateResultsTable
' lays out a column-by-row string grid for one stage. Row 0 holds names, row 1 units, and each
' later row one node with moments, shears, capacities, axial force and optional envelope and hoop
' columns, optionally divided by a section's S. ReturnWallElementArraysWithShearR uses
' ExamineIfShearRchecked to pick the elements of one wall that have a checked, active stage, and
' PassShearReinforcementToTable writes one row per element. Return_CriticalMomentLine folds stage,
' envelope and capacity moments into a running value that the caller seeds.
Partial Module MOD_WallElements
    Partial Public Class WallElement

        'MEMBER PROPERTIES
        'RESULTS ENVELOPES, TABLE MUST BE FILLED OUT BY EXPLICITLY CALLING FILLRESULTS()
        'LOCAL HOOP
        'GLOBAL

        'RESULTS REINFORCEMENT
        Public Sub GenerateResultsTable(ByVal MyWW As WallElement, ByVal MyN As Integer, ByRef TableS(,) As String, ByRef MyInfo As ProjectInformation, _
                                        ByVal ReportPerUlB As Boolean, ByVal IncludeLocalEnvelopeB As Boolean, ByVal IncludeGlobalEnvelope As Boolean, ByRef WSEC() As Wall, ByVal IncludeHoopB As Boolean)

            Dim MaxColumns As Integer = 12
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim dxI As Integer, dxJ As Integer, MyStr As String
            ' SF divides every reported moment, shear, capacity and axial value. It stays 1 unless
            ' per-unit-length reporting is asked for, and Ustring is the suffix added to moment
            ' units.
            Dim SF As Double = 1, Ustring As String = MyInfo.UnitL, UstringF As String = MyInfo.UnitF
            Dim iPt As Integer
            ' ToN is the last node index of EL, so the table gets ToN + 1 data rows.
            Dim ToN As Integer = MyWW.EL.GetUpperBound(0)

            ' Per-unit-length reporting divides by S of the section assigned to this element at
            ' stage MyN, and that one S is used for every row. A zero S gives infinite or NaN
            ' cells rather than "N/C", since Double division does not throw.
            If ReportPerUlB Then
                SF = WSEC(MyWW.WallProperty(MyN)).S
                Ustring = "/" + Ustring
                UstringF = UstringF + "/" + MyInfo.UnitL
            Else
                ' Without per-length reporting the suffix is cleared, so moment units are the
                ' plain moment unit and UstringF stays the plain force unit.
                Ustring = ""
            End If
            ' EL, Node 0,1
            ' M,V,P 2 -> 7 max
            ' Mcap, Vcap 8->11
            ' Hoop 12->14
            ' Envelopes (optional 12/18)
            dxJ = 9
            'ENVELOPES
            If IncludeLocalEnvelopeB Then
                ' The count starts at 9 for the fixed result columns MI to N. Each envelope option
                ' adds four columns and the hoop option adds two.
                dxJ = dxJ + 1
                dxJ = dxJ + 1
                dxJ = dxJ + 1
                dxJ = dxJ + 1
            End If
            If IncludeGlobalEnvelope Then
                dxJ = dxJ + 1
                dxJ = dxJ + 1
                dxJ = dxJ + 1
                dxJ = dxJ + 1
            End If
            If IncludeHoopB Then
                dxJ = dxJ + 2
            End If
            ' Two more columns cover the node and EL columns, so the upper bound is the last data
            ' column. With all options on, dxJ is 9 + 4 + 4 + 2 = 19 and the bound is 21; with
            ' none the bound is 11, so the cap of 30 does not bind for these layouts. Column 0 is
            ' never written.
            MaxColumns = dxJ + 2
            MaxColumns = Math.Min(MaxColumns, 30)
            ' Rows 0 and 1 are headers, so node iPt lands in row iPt + 2 and the upper row bound
            ' is ToN + 2.
            dxI = CInt(Int(ToN)) + 2
            ' The first index is the column and the second is the row. ByRef lets the caller see
            ' the resized grid, and any previous contents are discarded.
            ReDim TableS(MaxColumns, dxI)
            TableS(1, 0) = "Wall"
            TableS(2, 0) = "EL"
            TableS(1, 1) = "Node"
            ' Unit system 1 prints feet and kip-feet literally; 2 or higher uses the project's own
            ' unit strings.
            Select Case MyInfo.UnitSystem
                Case 1 'English
                    TableS(2, 1) = "(ft)"
                Case Is >= 2
                    TableS(2, 1) = "(" + MyInfo.UnitL + ")"
            End Select

            Try
                dxJ = 3
                ' Each header block writes and advances dxJ only for unit system 1 or for 2 and
                ' above. Any other value writes nothing here and leaves dxJ unchanged.
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "MI"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "k-ft" + Ustring
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "MI"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                        dxJ = dxJ + 1
                End Select
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "MJ"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "k-ft" + Ustring
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "MJ"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                        dxJ = dxJ + 1
                End Select
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "VI"
                        TableS(dxJ, 0) = MyStr
                        ' Shear units use UstringF, which already carries the per-length suffix
                        ' when ReportPerUlB is set.
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "VI"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                End Select
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "VJ"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "VJ"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                End Select
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "Mcap L"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "k-ft" + Ustring
                        dxJ = dxJ + 1
                        MyStr = "Mcap R"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "k-ft" + Ustring
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "Mcap L"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                        dxJ = dxJ + 1
                        MyStr = "Mcap R"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                        dxJ = dxJ + 1
                End Select
                Select Case MyInfo.UnitSystem
                    Case 1
                        MyStr = "VcapL"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                        MyStr = "VcapR"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                    Case Is >= 2
                        MyStr = "VcapL"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                        MyStr = "VcapR"
                        TableS(dxJ, 0) = MyStr
                        TableS(dxJ, 1) = "(" & UstringF & ")"
                        dxJ = dxJ + 1
                End Select
                ' This header sits over the P values written in the data loop.
                TableS(dxJ, 0) = "N"
                TableS(dxJ, 1) = "(" + UstringF + ")"
                dxJ = dxJ + 1
                ' Envelope moment headers always use the project moment unit, even under unit
                ' system 1.
                If IncludeLocalEnvelopeB Then
                    MyStr = "Menv(-)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                    dxJ = dxJ + 1
                    MyStr = "Menv(+)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                    dxJ = dxJ + 1
                    MyStr = "Venv(-)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = UstringF
                    dxJ = dxJ + 1
                    MyStr = "Venv(+)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = UstringF
                    dxJ = dxJ + 1
                End If
                If IncludeGlobalEnvelope Then
                    MyStr = "MenvGlobal(-)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                    dxJ = dxJ + 1
                    MyStr = "MenvGlobal(+)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitM + Ustring
                    dxJ = dxJ + 1
                    MyStr = "VenvGlobal(-)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = UstringF
                    dxJ = dxJ + 1
                    MyStr = "VenvGlobal(+)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = UstringF
                    dxJ = dxJ + 1
                End If
                If IncludeHoopB Then
                    ' Hoop values are not divided by SF, so their unit is force per length
                    ' whatever ReportPerUlB is.
                    MyStr = "HoopMax (+tension)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitF + "/" + MyInfo.UnitL
                    dxJ = dxJ + 1
                    MyStr = "HoopMin (-compress)"
                    TableS(dxJ, 0) = MyStr
                    TableS(dxJ, 1) = MyInfo.UnitF + "/" + MyInfo.UnitL
                    dxJ = dxJ + 1
                End If
                ' After the headers, MaxColumns holds the last column written, which is 11 with no
                ' options.
                MaxColumns = dxJ - 1
            Catch ex As Exception
            End Try
            'TABLE INPUT DATA
            dxI = 2
            ' Each node fills one row. Most values sit in their own Try, so a failed read marks
            ' only that cell: "N/C" for results and "N/A" for the node and EL columns.
            For iPt = 0 To ToN
                Try
                    ' Numbers assigned to these String cells are converted to text implicitly.
                    TableS(1, dxI) = iPt
                Catch ex As Exception
                    TableS(1, dxI) = "N/A"
                End Try
                Try
                    ' EL and all results are rounded to two decimals, while hoop values use the
                    ' project's RoundF.
                    TableS(2, dxI) = Math.Round(MyWW.EL(iPt), 2)
                Catch ex As Exception
                    TableS(2, dxI) = "N/A"
                End Try
                ' dxJ restarts at 3 each row so the data columns line up with the headers written
                ' above, given the same options.
                dxJ = 3
                'MI
                Try
                    ' Moments are negated before scaling and rounding: MI = 30 with SF = 4 prints
                    ' -7.5. Shears, capacities and P keep their sign.
                    TableS(dxJ, dxI) = Math.Round(-MyWW.MI(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'MJ
                Try
                    TableS(dxJ, dxI) = Math.Round(-MyWW.MJ(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'VI
                Try
                    TableS(dxJ, dxI) = Math.Round(MyWW.VI(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'VJ
                Try
                    TableS(dxJ, dxI) = Math.Round(MyWW.VJ(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'MULTL
                MyStr = "Mcap L"
                Try
                    ' Capacities are read at the same node and stage as the demands, so MultL,
                    ' MultR, VultL and VultR need the same shape as MI.
                    TableS(dxJ, dxI) = Math.Round(MyWW.MultL(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'MULTR
                Try
                    TableS(dxJ, dxI) = Math.Round(MyWW.MultR(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'VULTL
                Try
                    TableS(dxJ, dxI) = Math.Round(MyWW.VultL(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'VULTR
                Try
                    TableS(dxJ, dxI) = Math.Round(MyWW.VultR(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'P
                Try
                    ' P is the value shown under the N header.
                    TableS(dxJ, dxI) = Math.Round(MyWW.P(iPt, MyN) / SF, 2)
                Catch ex As Exception
                    TableS(dxJ, dxI) = "N/C"
                End Try
                dxJ = dxJ + 1
                'MenvP
                If IncludeLocalEnvelopeB Then
                    Try
                        ' The local envelopes are not indexed by stage. MenvP is negated and lands
                        ' under Menv(-), while MenvN keeps its sign under Menv(+), matching the
                        ' sign flip applied to MI and MJ.
                        TableS(dxJ, dxI) = Math.Round(-MyWW.MenvP(iPt) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'MenvN
                    Try
                        TableS(dxJ, dxI) = Math.Round(MyWW.MenvN(iPt) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'VenvN
                    Try
                        TableS(dxJ, dxI) = Math.Round(Math.Min(MyWW.VIenvN(iPt), MyWW.VJenvN(iPt)) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'VenvP
                    Try
                        TableS(dxJ, dxI) = Math.Round(Math.Max(MyWW.VIenvP(iPt), MyWW.VJenvP(iPt)) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                End If
                If IncludeGlobalEnvelope Then
                    'MenvPglobal(iel)
                    Try
                        ' The global envelopes follow the same negation and end-combining rules as
                        ' the local ones.
                        TableS(dxJ, dxI) = Math.Round(-MyWW.MenvPglobal(iPt) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'MenvNglobal(iel)
                    Try
                        TableS(dxJ, dxI) = Math.Round(MyWW.MenvNglobal(iPt) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'VenvNglobal(iel)
                    Try
                        TableS(dxJ, dxI) = Math.Round(Math.Min(MyWW.VIenvGlobalN(iPt), MyWW.VJenvGlobalN(iPt)) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                    'VenvPglobal(iel)
                    Try
                        TableS(dxJ, dxI) = Math.Round(Math.Max(MyWW.VIenvGlobalP(iPt), MyWW.VJenvGlobalP(iPt)) / SF, 2)
                    Catch ex As Exception
                        TableS(dxJ, dxI) = "N/C"
                    End Try
                    dxJ = dxJ + 1
                End If
                'HOOP MAX
                If IncludeHoopB Then
                    ' Hoop cells have no Try, so a failed read here leaves the Sub by an exception
                    ' and later rows stay unfilled.
                    TableS(dxJ, dxI) = Math.Round(MyWW.HoopMax(iPt), MyInfo.RoundF)
                    dxJ = dxJ + 1
                    'HOOP MIN
                    TableS(dxJ, dxI) = Math.Round(MyWW.HoopMin(iPt), MyInfo.RoundF)
                    dxJ = dxJ + 1
                End If
                ' Rows advance by one per node, ending at row ToN + 2.
                dxI = dxI + 1
            Next
            MyBrush.Dispose()

        End Sub
        ''' <summary>
        ''' Fills iWEL, in list order, with the positions in WEL of elements that belong to wall
        ''' Windex and have at least one stage that is both active and marked for shear
        ''' reinforcement.
        ''' </summary>
        Public Sub ReturnWallElementArraysWithShearR(ByRef WEL As List(Of WallElement), ByRef Windex As Integer, ByRef iWEL() As Integer)
            ' Returns iWEL, the indexes of active wall elements since pier and spandrel have different arrays and active walls

            Dim NWel As Integer
            Dim iW As Integer, iNWEL As Integer
            NWel = WEL.Count - 1

            ' iWEL is grown only when a match is found, so with no match the caller's array comes
            ' back as passed in.
            iNWEL = -1
            For iW = 0 To NWel
                If WEL(iW).WallIndex = Windex Then
                    If WEL(iW).ExamineIfShearRchecked Then
                        iNWEL = iNWEL + 1
                        ' ReDim Preserve keeps the earlier indexes while growing the array by one
                        ' for each match.
                        ReDim Preserve iWEL(iNWEL)
                        iWEL(iNWEL) = iW
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns True as soon as any stage is both active and has shear reinforcement checked. It
        ''' returns False when no stage qualifies, including when IsActive is empty.
        ''' </summary>
        Public Function ExamineIfShearRchecked() As Boolean

            Dim I As Integer
            ExamineIfShearRchecked = False
            For I = 0 To Me.IsActive.GetUpperBound(0)
                ' The loop runs over IsActive's bounds, so Shear_ReinforcementIsChecked needs at
                ' least as many entries; And evaluates both sides.
                If Me.Shear_ReinforcementIsChecked(I) And Me.IsActive(I) Then
                    ExamineIfShearRchecked = True
                    Exit For
                End If
            Next
        End Function
        ''' <summary>
        ''' Writes row iX of S for element iW. Column 0 labels the stage, 1 marks it examined, and 2
        ''' to 5 hold the spacing verdict, Sv, and max and min spacing. Columns 6 to 8 hold the
        ''' minimum shear area, the provided area and its verdict, and 9 and 10 the size verdict and
        ''' bar size against the minimum. Every active checked stage rewrites the same row, so the
        ''' columns that are always written show the last such stage.
        ''' </summary>
        Public Sub PassShearReinforcementToTable(ByRef S(,) As String, ByRef MyW As WallElement, ByRef iX As Integer, ByVal WSEC() As Wall, ByVal iW As Integer)

            Dim StrO As String
            Dim Str1 As String
            Dim Str2 As String
            Dim Str3 As String = Nothing
            Dim IsOK As Boolean = True, IsOKsize As Boolean = True
            Dim VarMaxS As Double = -1
            Dim VarCTR As Integer = -1, VarCTR2 As Integer
            Dim I As Integer, J As Integer
            ' Columns 0 to 10 of row iX are reset to "N/A" once before the stages, so S
            ' needs a second upper bound of at least 10. Any cell skipped below keeps "N/A".
            For J = 0 To 10
                S(iX, J) = "N/A"
            Next
            For I = 0 To MyW.IsActive.GetUpperBound(0)
                'fill in table
                If MyW.IsActive(I) Then
                    If MyW.Shear_ReinforcementIsChecked(I) Then
                        J = 0
                        ' The label names the last stage to reach this point, since later stages
                        ' overwrite it.
                        S(iX, 0) = "Element " + iW.ToString + ", concrete, stage " + I.ToString
                        J = J + 1
                        Str2 = "Examined."
                        S(iX, J) = Str2
                        If MyW.Shear_MeetsSpacing(I) Then
                            Str2 = "OK: Code requirements satisfied"
                            VarCTR = VarCTR + 1
                        Else
                            Str2 = "Warning: Code req. not satisfied"
                            IsOK = False
                        End If
                        ' VarCTR starts at -1 and IsOK is never reset. Spacing details therefore
                        ' fill columns 2 to 5 for the first stage that meets spacing and for every
                        ' stage from the first failure on. A later passing stage with no earlier
                        ' failure skips them, and the cells keep the earlier stage's values.
                        If VarCTR <= 0 Or IsOK = False Then
                            ' Sv comes from the first diaphragm of the section assigned at stage
                            ' I. It and both spacing limits are rounded to three decimals.
                            StrO = Math.Round(WSEC(MyW.WallProperty(I)).Diaphragm(0).Sv, 3)
                            Str1 = Math.Round(MyW.Shear_MaxSpaceV(I), 3)
                            Str3 = Math.Round(MyW.Shear_MinSpaceV(I), 3)
                            J = J + 1
                            S(iX, J) = Str2
                            J = J + 1
                            S(iX, J) = StrO
                            J = J + 1
                            S(iX, J) = Str1
                            J = J + 1
                            S(iX, J) = Str3

                        Else
                            ' Skipping four columns keeps the minimum-area column at index 6.
                            J = J + 4
                        End If
                        'MIN SHEAR AREA CODE (HOOP)
                        J = J + 1
                        ' VarMaxS keeps the largest non-negative code minimum seen over the stages
                        ' so far; negative values are ignored. With 0.2 at stage 0 and -1 at stage
                        ' 1, stage 1 still shows 0.2.
                        If MyW.Shear_MinShearAreaCode(I) >= 0 Then
                            VarMaxS = Math.Max(VarMaxS, MyW.Shear_MinShearAreaCode(I))
                        End If
                        If VarMaxS >= 0 Then
                            Str2 = Math.Round(VarMaxS, 5)
                        Else
                            ' This text appears only while no stage so far has had a non-negative
                            ' minimum.
                            Str2 = "Min Shear Reinforcement N/A"
                        End If
                        S(iX, J) = Str2
                        'SHEAR AREA PROVIDED
                        J = J + 1
                        If MyW.Shear_ShearAreaProvided(I) >= 0 Then
                            Str2 = Math.Round(MyW.Shear_ShearAreaProvided(I), 5)
                        Else
                            Str2 = "N/A"
                        End If
                        S(iX, J) = Str2
                        J = J + 1
                        If MyW.Shear_MinShearAreaCode(I) >= 0 Then
                            ' Visual Basic stores True as -1, so only that value counts as met.
                            ' This verdict uses the current stage's minimum, not the running
                            ' maximum.
                            If MyW.Shear_MeetsMinArea(I) = -1 Then
                                Str2 = "OK: Min code shear reinf. met"
                            Else
                                Str2 = "Warning: Min code shear reinforcement not met"
                            End If
                        Else
                            Str2 = "Min Shear Reinforcement N/A"
                        End If

                        S(iX, J) = Str2
                        'MINIMUM SIZE TO RESIST SHEAR
                        If MyW.Shear_MinSize(I) >= 0 Then
                            If MyW.Shear_MeetsMinSize(I) Then
                                Str1 = "OK: Meets min size req."
                                If VarCTR2 <= 0 Or IsOKsize = False Then
                                    ' Column 10 shows the diaphragm bar diameter D and the
                                    ' required minimum, each rounded to five decimals and
                                    ' separated by a slash.
                                    Str3 = Math.Round(WSEC(MyW.WallProperty(I)).Diaphragm(0).Rv.D, 5) & "/ " & Math.Round(MyW.Shear_MinSize(I), 5)
                                End If
                            Else
                                Str1 = "Warning: Does not meet min size req."
                                IsOKsize = False
                                Str3 = Math.Round(WSEC(MyW.WallProperty(I)).Diaphragm(0).Rv.D, 5) & "/ " & Math.Round(MyW.Shear_MinSize(I), 5)
                            End If
                        Else
                            ' This case does not advance VarCTR2, so later stages can still write
                            ' the size columns.
                            Str1 = "Check not required or N/A"
                            Str3 = "Check not required or N/A"
                        End If

                        ' VarCTR2 starts at 0 and is incremented for this stage after the write.
                        ' Columns 9 and 10 are written only while no stage has run the size check,
                        ' or after a stage has failed it.
                        If VarCTR2 <= 0 Or IsOKsize = False Then
                            J = J + 1
                            S(iX, J) = Str1
                            J = J + 1
                            S(iX, J) = Str3
                        End If
                        ' Only stages that ran the size check count toward VarCTR2.
                        If MyW.Shear_MinSize(I) >= 0 Then
                            VarCTR2 = VarCTR2 + 1
                        End If

                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Folds moments from every element of wall Windex into MyVAL, which the caller seeds.
        ''' ValueType -1 keeps the most negative value, 0 the largest magnitude and 1 the largest
        ''' positive value; any other value leaves MyVAL unchanged.
        ''' </summary>
        Public Sub Return_CriticalMomentLine(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, _
                        ByRef Windex As Integer, ByRef ValueType As Integer, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean, _
                        ByRef Option_ShowCapacity As Boolean, ByRef OptionActualValues As Boolean, ByRef WallSections() As Wall)
            Dim I As Integer, J As Integer
            ' By default only stage MyN is scanned.
            Dim StageI As Integer = MyN, StageJ As Integer = MyN
            Dim SF As Double
            If OptionAllStagesB Then
                StageI = 0
                ' All-stages mode takes its stage range from the first element, so W must be
                ' non-empty. Each element of wall Windex then needs IsActive and its stage arrays
                ' at least that long.
                StageJ = W(0).IsActive.GetUpperBound(0)
            End If

            Select Case ValueType
                Case -1
                    For I = 0 To W.Count - 1
                        If W(I).WallIndex = Windex Then
                            For J = StageI To StageJ
                                If W(I).IsActive(J) = True Then
                                    ' Each element and stage divides by S of its own section,
                                    ' unless OptionActualValues forces 1.
                                    SF = WallSections(W(I).WallProperty(J)).S
                                    If OptionActualValues Then
                                        SF = 1
                                    End If
                                    ' Example: MminST = -40 with S = 2 gives -20, so a seed of 0
                                    ' becomes -20.
                                    MyVAL = Math.Min(W(I).MminST(J) / SF, MyVAL)
                                    If OptionShow_Envelopes Then
                                        ' Envelope peaks are stored per element, not per stage, so
                                        ' they are compared again for every active stage, each
                                        ' time with that stage's SF.
                                        MyVAL = Math.Min(MyVAL, W(I).MmaxN / SF)
                                    End If
                                    If Option_ShowGlobalEnvelopes Then
                                        MyVAL = Math.Min(MyVAL, W(I).MmaxNglobal / SF)
                                    End If
                                    If Option_ShowCapacity Then
                                        ' Capacity uses node 0 only. MultR is negated so that it
                                        ' compares with the negative moments.
                                        MyVAL = Math.Min(MyVAL, -W(I).MultR(0, J) / SF)
                                    End If
                                End If
                            Next J
                        End If
                    Next I


                Case 0
                    For I = 0 To W.Count - 1
                        If W(I).WallIndex = Windex Then
                            For J = StageI To StageJ
                                If W(I).IsActive(J) = True Then
                                    SF = WallSections(W(I).WallProperty(J)).S
                                    If OptionActualValues Then
                                        SF = 1
                                    End If
                                    ' Both stage extremes enter as magnitudes.
                                    MyVAL = Math.Max(Math.Abs(W(I).MminST(J)) / SF, MyVAL)
                                    MyVAL = Math.Max(Math.Abs(W(I).MmaxST(J)) / SF, MyVAL)
                                    If OptionShow_Envelopes Then
                                        ' MmaxP and MmaxPglobal enter without Abs, while the
                                        ' negative envelopes are made positive.
                                        MyVAL = Math.Max(MyVAL, W(I).MmaxP / SF)
                                        MyVAL = Math.Max(MyVAL, Math.Abs(W(I).MmaxN) / SF)
                                    End If
                                    If Option_ShowGlobalEnvelopes Then
                                        MyVAL = Math.Max(MyVAL, W(I).MmaxPglobal / SF)
                                        MyVAL = Math.Max(MyVAL, Math.Abs(W(I).MmaxNglobal) / SF)
                                    End If
                                    If Option_ShowCapacity Then
                                        ' Capacities enter signed here, so a negative capacity
                                        ' cannot raise a non-negative MyVAL.
                                        MyVAL = Math.Max(MyVAL, W(I).MultR(0, J) / SF)
                                        MyVAL = Math.Max(MyVAL, W(I).MultL(0, J) / SF)

                                    End If
                                End If
                            Next J
                        End If
                    Next I


                Case 1
                    For I = 0 To W.Count - 1
                        If W(I).WallIndex = Windex Then
                            For J = StageI To StageJ
                                If W(I).IsActive(J) = True Then
                                    SF = WallSections(W(I).WallProperty(J)).S
                                    If OptionActualValues Then
                                        SF = 1
                                    End If
                                    ' Only the positive stage maximum, the positive envelopes and
                                    ' the left capacity are compared.
                                    MyVAL = Math.Max(W(I).MmaxST(J) / SF, MyVAL)
                                    If OptionShow_Envelopes Then
                                        MyVAL = Math.Max(MyVAL, W(I).MmaxP / SF)
                                    End If
                                    If Option_ShowGlobalEnvelopes Then
                                        MyVAL = Math.Max(MyVAL, W(I).MmaxPglobal / SF)
                                    End If
                                    If Option_ShowCapacity Then
                                        MyVAL = Math.Max(MyVAL, W(I).MultL(0, J) / SF)
                                    End If
                                End If
                            Next J
                        End If
                    Next I

                Case Else
            End Select


        End Sub
    End Class
End Module
