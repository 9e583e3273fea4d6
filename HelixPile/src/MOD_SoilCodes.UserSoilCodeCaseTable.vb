' Builds a string grid of the partial factors of user-defined soil codes, exports one code's case
' table to an XML report, and fills factor and requirement objects. The vertical grid routine
' sizes the array from its flags first, then writes one column per selected code, taking each
' code's first case, with labels in column 0. It reads the shared LangNumber to choose English or
' Italian labels. The XML export delegates table building to a separate overload and passes the
' grid to the report object. The remaining routines each fill or return their own objects and do
' not depend on the grid code.
Partial Module MOD_SoilCodes

    'Soil GUI
    ''' <summary>
    ''' Fills s as a vertical table. Column 0 holds the row labels and each used entry of IncludeB
    ''' gets its own column from 1 upwards, in list order. Row positions are fixed by the order of
    ''' the writes below, so the English and Italian loops must add rows in the same order and under
    ''' the same flags.
    ''' </summary>
    Public Sub GenerateUserSoilCodeCaseTableVertical(ByRef s(,) As String, ByRef SCODE As List(Of General_SoilCode), ByRef IncludeB As List(Of MultCodeUse), _
                                                     ByVal IncludeHeaderB As Boolean, ByVal IncludeNailsB As Boolean, ByVal IncludeGravB As Boolean, _
                                                     ByVal IncludeMSE As Boolean, ByVal IncludeOverstress As Boolean)

        ' c2 ends as the highest column index, one per used code with column 0 kept for labels. r2
        ' is the row being written, and numcase is the highest row index the grid must hold.
        Dim c2, r2, numcase As Integer

        r2 = -1
        ' The exception from the count is swallowed, so a failure while reading IncludeB leaves c2
        ' at the count reached so far instead of stopping the routine here.
        Try
            Dim ii As Integer
            c2 = 0
            'Conto quanti utilizzo
            For ii = 0 To IncludeB.Count - 1
                If IncludeB(ii).UseCode = True Then c2 = c2 + 1
            Next
        Catch ex As Exception

        End Try

        ' Each flag adds exactly as many rows as its block writes below: nails 5, gravity 2,
        ' overstress 1 and MSE 1. The header's 3 rows are added at the ReDim. Adding a row to a
        ' language loop without raising these numbers makes the row index run past the array
        ' bound.
        numcase = CANADIAN_CASE_4
        If IncludeNailsB = True Then
            numcase = numcase + 5
        End If

        If IncludeGravB = True Then
            numcase = numcase + 2
        End If

        If IncludeOverstress = True Then
            numcase = numcase + 1
        End If

        If IncludeMSE = True Then
            numcase = numcase + 1
        End If

        ' IncludeHeaderB is compared with 0, which for a Boolean means False. ReDim takes upper
        ' bounds and discards earlier contents. For example, two used codes with headers give s(2,
        ' numcase + 3), which is columns 0 to 2.
        If IncludeHeaderB = 0 Then
            ReDim s(c2, numcase)
        Else
            ReDim s(c2, numcase + 3)
        End If

        Dim jj, kk As Integer

        jj = 0
        Dim sCase As SoilCodeCase

        ' Any LangNumber other than 1 takes the English branch, which ends with Exit Sub; only 1
        ' reaches the Italian loop. Column 0 labels are rewritten on every column pass with the
        ' same text.
        If LangNumber <> 1 Then '=====================ENGLISH ================================

            For ii = 0 To IncludeB.Count - 1
                If IncludeB(ii).UseCode = True Then


                    ' The row index restarts for every column, so every code puts the same factor
                    ' on the same row.
                    r2 = -1

                    ' jj starts at 0, so the first used code lands in column 1. Unused entries do
                    ' not advance it, which keeps the columns contiguous up to c2.
                    jj = jj + 1
                    sCase = New SoilCodeCase  'mod12
                    ' UserCodeIndex selects the code in SCODE, so the order of IncludeB decides
                    ' the column order. Only case S(0) of each code is shown.
                    kk = IncludeB(ii).UserCodeIndex 'MOD12
                    sCase = SCODE(kk).S(0)

                    If IncludeHeaderB = True Then
                        r2 = r2 + 1
                        s(0, r2) = "User Approach"
                        s(jj, r2) = SCODE(kk).Name

                        r2 = r2 + 1
                        s(0, r2) = "Case"
                        s(jj, r2) = SCODE(kk).S(0).Name

                        ' The mode cell reads SLS when the first case is a service case and ULS
                        ' otherwise.
                        r2 = r2 + 1
                        s(0, r2) = "Mode"
                        s(jj, r2) = "ULS"
                        If SCODE(kk).S(0).IsService = True Then
                            s(jj, r2) = "SLS"
                        End If
                    End If

                    ' Overstress is held as a fraction and shown as a percent rounded to one
                    ' decimal; for example, 0.125 is shown as 12.5. A single space fills the cell
                    ' when the case has no overstress.
                    If IncludeOverstress = True Then
                        r2 = r2 + 1
                        s(0, r2) = "Overstress %"
                        s(jj, r2) = " "

                        If sCase.HasOverstress = True Then
                            s(jj, r2) = Math.Round(sCase.Overstress * 100, 1)
                        End If

                    End If

                    ' The numeric factors are stored into the String array by implicit conversion,
                    ' so decimals are written in the current culture's format.
                    r2 = r2 + 1
                    s(0, r2) = "Seismic Multiplier"
                    s(jj, r2) = sCase.F_EQ

                    r2 = r2 + 1
                    s(0, r2) = "Variable Loads"
                    s(jj, r2) = sCase.F_LV

                    r2 = r2 + 1
                    s(0, r2) = "Permanent Loads"
                    s(jj, r2) = sCase.F_LP

                    r2 = r2 + 1
                    s(0, r2) = "Temporary Anchors"
                    s(jj, r2) = sCase.F_ANCH_T

                    r2 = r2 + 1
                    s(0, r2) = "Permanent Anchors"
                    s(jj, r2) = sCase.F_ANCH_P

                    r2 = r2 + 1
                    s(0, r2) = "tan(Friction Angle)"
                    s(jj, r2) = sCase.F_Fr

                    r2 = r2 + 1
                    s(0, r2) = "Eff. Cohesion c'"
                    s(jj, r2) = sCase.F_C

                    r2 = r2 + 1
                    s(0, r2) = "Shear Strength Su"
                    s(jj, r2) = sCase.F_Su

                    r2 = r2 + 1
                    s(0, r2) = "Earth Unfavorable"
                    s(jj, r2) = sCase.F_DriveEarth

                    r2 = r2 + 1
                    s(0, r2) = "Earth Favorable"
                    s(jj, r2) = sCase.F_RES

                    r2 = r2 + 1
                    s(0, r2) = "Water Unfavorable"
                    s(jj, r2) = sCase.F_WaterDR

                    r2 = r2 + 1
                    s(0, r2) = "Water Favorable"

                    s(jj, r2) = sCase.F_WaterRES

                    r2 = r2 + 1
                    s(0, r2) = "HYDraulic Unfavorable"
                    s(jj, r2) = sCase.F_HYDgDST

                    r2 = r2 + 1
                    s(0, r2) = "HYDraulic Favorable"
                    s(jj, r2) = sCase.F_HYDgSTAB

                    r2 = r2 + 1
                    s(0, r2) = "UPLift Unfavorable"
                    s(jj, r2) = sCase.F_gDSTAB

                    r2 = r2 + 1
                    s(0, r2) = "UPLift Favorable"
                    s(jj, r2) = sCase.F_gSTAB

                    ' These two rows correspond to the +2 added to numcase for the gravity flag.
                    If IncludeGravB = True Then
                        r2 = r2 + 1
                        s(0, r2) = "Bearing FS"
                        s(jj, r2) = sCase.F_Bearing

                        r2 = r2 + 1
                        s(0, r2) = "Sliding FS"
                        s(jj, r2) = sCase.F_Sliding
                    End If

                    ' The wall cell is decided in two steps. It takes F_Wall when UseWallFS is set
                    ' and "Service" otherwise, then a service case overwrites either value with "1
                    ' (SLS)". The IsService check must stay after the UseWallFS branch.
                    r2 = r2 + 1
                    s(0, r2) = "Use FS Wall STR"
                    If sCase.UseWallFS = True Then
                        s(jj, r2) = sCase.F_Wall
                    Else
                        s(jj, r2) = "Service"
                    End If

                    If sCase.IsService = True Then
                        s(jj, r2) = "1 (SLS)"
                    End If

                    ' Without user geotechnical factors, the cell is built by string
                    ' concatenation; for example, F_Qskin 1.6 gives "1.6x R_anchor". When user
                    ' factors are allowed, the cell just reads "User".
                    r2 = r2 + 1
                    s(0, r2) = "FS Anchor Qskin"
                    If sCase.AllowFSgeoUSER = False Then
                        s(jj, r2) = sCase.F_Qskin & "x R_anchor"
                    Else
                        s(jj, r2) = "User"
                    End If



                    ' These five rows correspond to the +5 added to numcase for nails.
                    If IncludeNailsB = True Then
                        r2 = r2 + 1
                        s(0, r2) = "Skin qSnails"
                        s(jj, r2) = sCase.F_QskinNails

                        r2 = r2 + 1
                        s(0, r2) = "Pressuremeter PL"
                        s(jj, r2) = sCase.F_PL

                        r2 = r2 + 1
                        s(0, r2) = "tan(friction angle) nail mass"
                        s(jj, r2) = sCase.F_FrNailM

                        r2 = r2 + 1
                        s(0, r2) = "Cohesion c' (nail mass)"
                        s(jj, r2) = sCase.F_CnailM

                        r2 = r2 + 1
                        s(0, r2) = "Undrained Su (nail mass)"
                        s(jj, r2) = sCase.F_SuNailM
                    End If

                    ' The MSE row is written last, so when it is present it takes the final row
                    ' index that its +1 reserved.
                    If IncludeMSE = True Then
                        r2 = r2 + 1
                        s(0, r2) = "MSE Bearing FS"
                        s(jj, r2) = sCase.F_BearingMSE
                    End If

                End If
            Next
            ' Returning here keeps the Italian loop from overwriting the English table in the same
            ' array.
            Exit Sub
        End If

        ' Uses the same column and row bookkeeping as the English loop. Only the label texts and
        ' the fallback words "Servizio", "Utente" and "R_tirante" differ.
        For ii = 0 To IncludeB.Count - 1
            If IncludeB(ii).UseCode = True Then


                r2 = -1

                jj = jj + 1
                sCase = New SoilCodeCase  'mod12
                kk = IncludeB(ii).UserCodeIndex 'MOD12
                sCase = SCODE(kk).S(0)

                ' The three header rows here are the ones reserved by the +3 in the ReDim.
                If IncludeHeaderB = True Then
                    r2 = r2 + 1
                    s(0, r2) = "Approccio personaliz."
                    s(jj, r2) = SCODE(kk).Name

                    r2 = r2 + 1
                    s(0, r2) = "Caso"
                    s(jj, r2) = SCODE(kk).S(0).Name

                    r2 = r2 + 1
                    s(0, r2) = "Tipo"
                    s(jj, r2) = "ULS"
                    If SCODE(kk).S(0).IsService = True Then
                        s(jj, r2) = "SLS"
                    End If
                End If

                ' The overstress cell is formatted as in the English loop: a percent to one
                ' decimal, or a single space.
                If IncludeOverstress = True Then
                    r2 = r2 + 1
                    s(0, r2) = "Overstress %"
                    s(jj, r2) = " "

                    If sCase.HasOverstress = True Then
                        s(jj, r2) = Math.Round(sCase.Overstress * 100, 1)
                    End If

                End If

                r2 = r2 + 1
                s(0, r2) = "Moltiplicatore sismico"
                s(jj, r2) = sCase.F_EQ

                r2 = r2 + 1
                s(0, r2) = "Carichi variabili"
                s(jj, r2) = sCase.F_LV

                r2 = r2 + 1
                s(0, r2) = "Carichi permanenti"
                s(jj, r2) = sCase.F_LP

                r2 = r2 + 1
                s(0, r2) = "Tiranti temporanei"
                s(jj, r2) = sCase.F_ANCH_T

                r2 = r2 + 1
                s(0, r2) = "Tiranti permanenti"
                s(jj, r2) = sCase.F_ANCH_P

                r2 = r2 + 1
                s(0, r2) = "tan(angolo d'attrito)"
                s(jj, r2) = sCase.F_Fr

                r2 = r2 + 1
                s(0, r2) = "Coesione c'"
                s(jj, r2) = sCase.F_C

                r2 = r2 + 1
                s(0, r2) = "Non drenata Su"
                s(jj, r2) = sCase.F_Su

                r2 = r2 + 1
                s(0, r2) = "Terreno sfavorevole"
                s(jj, r2) = sCase.F_DriveEarth

                r2 = r2 + 1
                s(0, r2) = "Terreno favorevole"
                s(jj, r2) = sCase.F_RES

                r2 = r2 + 1
                s(0, r2) = "Acqua sfavorevole"
                s(jj, r2) = sCase.F_WaterDR

                r2 = r2 + 1
                s(0, r2) = "Acqua favorevole"

                s(jj, r2) = sCase.F_WaterRES

                r2 = r2 + 1
                s(0, r2) = "HYD sfavorevole"
                s(jj, r2) = sCase.F_HYDgDST

                r2 = r2 + 1
                s(0, r2) = "HYD favorevole"
                s(jj, r2) = sCase.F_HYDgSTAB

                r2 = r2 + 1
                s(0, r2) = "UPL sfavorevole"
                s(jj, r2) = sCase.F_gDSTAB

                r2 = r2 + 1
                s(0, r2) = "UPL favorevole"
                s(jj, r2) = sCase.F_gSTAB

                If IncludeGravB = True Then
                    r2 = r2 + 1
                    s(0, r2) = "Qbearing FS"
                    s(jj, r2) = sCase.F_Bearing

                    r2 = r2 + 1
                    s(0, r2) = "Qsliding FS"
                    s(jj, r2) = sCase.F_Sliding
                End If

                ' As in the English loop, the service check comes after the UseWallFS branch and
                ' overrides it with "1 (SLS)".
                r2 = r2 + 1
                s(0, r2) = "FS paratia STR"
                If sCase.UseWallFS = True Then
                    s(jj, r2) = sCase.F_Wall
                Else
                    s(jj, r2) = "Servizio"
                End If

                If sCase.IsService = True Then
                    s(jj, r2) = "1 (SLS)"
                End If

                r2 = r2 + 1
                s(0, r2) = "FS Qskin tiranti"
                If sCase.AllowFSgeoUSER = False Then
                    s(jj, r2) = sCase.F_Qskin & "x R_tirante"
                Else
                    s(jj, r2) = "Utente"
                End If

                ' These are the five nail rows; their count must stay equal to the +5 used when
                ' sizing.
                If IncludeNailsB = True Then
                    r2 = r2 + 1
                    s(0, r2) = "Nails qS"
                    s(jj, r2) = sCase.F_QskinNails

                    r2 = r2 + 1
                    s(0, r2) = "Pressiometro PL"
                    s(jj, r2) = sCase.F_PL

                    r2 = r2 + 1
                    s(0, r2) = "tan(ang.attrito) ter. rinforzato"
                    s(jj, r2) = sCase.F_FrNailM

                    r2 = r2 + 1
                    s(0, r2) = "Coesione c' (ter. rinforzato)"
                    s(jj, r2) = sCase.F_CnailM

                    r2 = r2 + 1
                    s(0, r2) = "Non drenata Su (ter. rinforzato)"
                    s(jj, r2) = sCase.F_SuNailM
                End If

                If IncludeMSE = True Then
                    r2 = r2 + 1
                    s(0, r2) = "MSE Bearing FS"
                    s(jj, r2) = sCase.F_BearingMSE
                End If

            End If
        Next


    End Sub

    ''' <summary>
    ''' Builds a vertical table for the case at codeIndex of tempCode, labelled with the code's
    ''' name, and appends it to myXML under a fixed caption.
    ''' </summary>
    Public Sub GenerateSoilCode_toXML(ByRef tempCode As General_SoilCode, ByVal codeIndex As Integer, ByRef myXML As MyXML_Result, ByVal IncludeSoilR As Boolean, ByVal IncludeMSE As Boolean)
        ' With On Error Resume Next, a failure while building or adding the table moves on to the
        ' next statement, so the caller never receives an exception from either step.
        On Error Resume Next
        Dim tS(,) As String

        ' codeIndex indexes tempCode.S directly, so it must lie within that list; an out-of-range
        ' value is absorbed by the error handler above.
        GenerateSoilCodeCaseTableVertical(tS, tempCode.S(codeIndex), True, tempCode.Name, (True), (True), (True), (True), (False), IncludeSoilR, IncludeMSE, Nothing)
        myXML.Add_Table(tS, "Table: Load and resistance factors")

    End Sub

    ''' <summary>
    ''' Returns the object produced by S.Clone, with action-side factors divided by
    ''' FS_EffectActionsLEM. For example, F_LP 1.35 with a divisor of 1.35 becomes 1.0 on the
    ''' result. Resistance-side factors such as F_RES and F_Fr are left as the clone holds them.
    ''' </summary>
    Public Function AdjustSoilCaseForEffectOfActions(ByRef S As SoilCodeCase) As SoilCodeCase
        AdjustSoilCaseForEffectOfActions = S.Clone

        ' The active and at-rest driving factors are scaled in the same way as the earth, seismic
        ' and load factors below.
        AdjustSoilCaseForEffectOfActions.FS_DriveActive = S.FS_DriveActive / S.FS_EffectActionsLEM
        AdjustSoilCaseForEffectOfActions.FS_DriveAtRest = S.FS_DriveAtRest / S.FS_EffectActionsLEM

        AdjustSoilCaseForEffectOfActions.F_DriveEarth = S.F_DriveEarth / S.FS_EffectActionsLEM

        AdjustSoilCaseForEffectOfActions.F_EQ = S.F_EQ / S.FS_EffectActionsLEM
        ' The favourable load factors are divided as well, so favourable and unfavourable loads
        ' keep the same ratio to each other.
        AdjustSoilCaseForEffectOfActions.F_LPfavor = S.F_LPfavor / S.FS_EffectActionsLEM
        AdjustSoilCaseForEffectOfActions.F_LVfavor = S.F_LVfavor / S.FS_EffectActionsLEM

        AdjustSoilCaseForEffectOfActions.F_LP = S.F_LP / S.FS_EffectActionsLEM
        AdjustSoilCaseForEffectOfActions.F_LV = S.F_LV / S.FS_EffectActionsLEM
        ' The water driving factor is divided only when the value carried by the clone is not
        ' exactly 1. With a divisor of 1.35, a water factor of 1 stays 1, while 1.35 becomes 1.0.
        If AdjustSoilCaseForEffectOfActions.F_WaterDR <> 1 Then
            AdjustSoilCaseForEffectOfActions.F_WaterDR = S.F_WaterDR / S.FS_EffectActionsLEM
        End If
    End Function

    ''' <summary>
    ''' Returns minimum safety factors for level 1, 2 or 3, setting IsAvailable and a value for each
    ''' check. Level 1 is the strictest and level 3 the least; for example, FS_toe is 1.25, 1.2 and
    ''' 1.15. Any other Lev returns the new object with nothing set here.
    ''' </summary>
    Public Function SetCN_minFSrequirements(ByVal Lev As Integer) As FS_Requirements
        SetCN_minFSrequirements = New FS_Requirements

        Select Case Lev
            Case 1
                SetCN_minFSrequirements.FS_toe.IsAvailable = True
                SetCN_minFSrequirements.FS_toe.FSval = 1.25

                SetCN_minFSrequirements.FS_toe_Cantilever.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever.FSval = 1.5

                SetCN_minFSrequirements.FS_toe_Cantilever_L.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever_L.FSval = 1.4

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.25

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.25

                ' At every level the circular checks take the largest minimum of the set; at level
                ' 1 this is 2.2, against 1.25 for FS_toe.
                SetCN_minFSrequirements.FS_toe_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Circular.FSval = 2.2

                ' The hydraulic minimum steps down 1.6, 1.5, 1.4 across the three levels.
                SetCN_minFSrequirements.FS_HYD.IsAvailable = True
                SetCN_minFSrequirements.FS_HYD.FSval = 1.6

                ' FS_Basal and FS_Basal_PrandtlCN share the same value at each level: 1.8, 1.6 and
                ' 1.4.
                SetCN_minFSrequirements.FS_Basal.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal.FSval = 1.8

                SetCN_minFSrequirements.FS_Basal_PrandtlCN.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_PrandtlCN.FSval = 1.8

                SetCN_minFSrequirements.FS_Basal_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_Circular.FSval = 2.2

                SetCN_minFSrequirements.FS_toe_Rotation.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Rotation.FSval = 1.25

                SetCN_minFSrequirements.FS_toe_Length.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Length.FSval = 1.25


            ' Each level 2 value lies between the level 1 and level 3 values for the same check;
            ' for example, FS_toe_Cantilever is 1.4, between 1.5 and 1.3.
            Case 2
                SetCN_minFSrequirements.FS_toe.IsAvailable = True
                SetCN_minFSrequirements.FS_toe.FSval = 1.2

                SetCN_minFSrequirements.FS_toe_Cantilever.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever.FSval = 1.4

                SetCN_minFSrequirements.FS_toe_Cantilever_L.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever_L.FSval = 1.35

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.2

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.2

                SetCN_minFSrequirements.FS_toe_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Circular.FSval = 1.9

                SetCN_minFSrequirements.FS_HYD.IsAvailable = True
                SetCN_minFSrequirements.FS_HYD.FSval = 1.5

                SetCN_minFSrequirements.FS_Basal.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal.FSval = 1.6

                SetCN_minFSrequirements.FS_Basal_PrandtlCN.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_PrandtlCN.FSval = 1.6

                SetCN_minFSrequirements.FS_Basal_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_Circular.FSval = 1.9

                SetCN_minFSrequirements.FS_toe_Rotation.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Rotation.FSval = 1.2

                SetCN_minFSrequirements.FS_toe_Length.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Length.FSval = 1.2


            ' At level 3 the toe, passive, rotation and length checks all use 1.15.
            Case 3
                SetCN_minFSrequirements.FS_toe.IsAvailable = True
                SetCN_minFSrequirements.FS_toe.FSval = 1.15

                SetCN_minFSrequirements.FS_toe_Cantilever.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever.FSval = 1.3

                SetCN_minFSrequirements.FS_toe_Cantilever_L.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Cantilever_L.FSval = 1.25

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.15

                SetCN_minFSrequirements.FS_toe_Passive.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Passive.FSval = 1.15

                SetCN_minFSrequirements.FS_toe_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Circular.FSval = 1.7

                SetCN_minFSrequirements.FS_HYD.IsAvailable = True
                SetCN_minFSrequirements.FS_HYD.FSval = 1.4

                SetCN_minFSrequirements.FS_Basal.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal.FSval = 1.4

                SetCN_minFSrequirements.FS_Basal_PrandtlCN.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_PrandtlCN.FSval = 1.4

                SetCN_minFSrequirements.FS_Basal_Circular.IsAvailable = True
                SetCN_minFSrequirements.FS_Basal_Circular.FSval = 1.7

                SetCN_minFSrequirements.FS_toe_Rotation.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Rotation.FSval = 1.15

                SetCN_minFSrequirements.FS_toe_Length.IsAvailable = True
                SetCN_minFSrequirements.FS_toe_Length.FSval = 1.15

        End Select
    End Function

    ''' <summary>
    ''' Empties PR and refills it with exactly three resistance-factor sets, one each for driven,
    ''' drilled and micro piles, in that order.
    ''' </summary>
    Public Sub SetUpCanadian_NBCC_PileResistanceFactors_2005(ByRef PR As List(Of Pile_ResistaceFactorsAASHTO))
        'Pile foundation resistance factors. This is a duty of the geotechnical engineer to nominate

        PR.Clear()
        ' The three entries are added before the setters run because each setter is called on an
        ' element already in the list by its index.
        PR.Add(New Pile_ResistaceFactorsAASHTO)
        PR.Add(New Pile_ResistaceFactorsAASHTO)
        PR.Add(New Pile_ResistaceFactorsAASHTO)
        PR(0).SetCanadian_Driven_NBCC2005()
        PR(1).SetCanadian_DrilledPile_NBCC2005()
        PR(2).SetCANADIAN_Micropile_NBCC2005()
        ' PileType is set to the list position, so driven is 0, drilled 1 and micropile 2. Looking
        ' up PR by PileType finds the matching entry only while this order is kept.
        For ii = 0 To PR.Count - 1
            PR(ii).PileType = ii
        Next
    End Sub

End Module
