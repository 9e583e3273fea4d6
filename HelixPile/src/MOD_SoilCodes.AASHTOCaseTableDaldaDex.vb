' Builds the two-column text tables that list a soil code case's AASHTO-style factors, and copies
' or removes soil code definitions. The table routine sizes the string array from flags and from
' the load types present at a stage. It then writes label and value pairs row by row while
' advancing one shared row index, so its sizing steps and writing steps must count the same
' optional rows. CopySoilCode deep-copies one soil code into another. CopySoilCodes and
' EraseSoilCode both call it, to copy a whole array or to shift entries down when one is removed.
Option Explicit On

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Fills s with label rows in s(0, j) and value rows in s(1, j) for case SC. Because s is
    ''' ByRef, the ReDim replaces the caller's array. Rows are load factors for the load types that
    ''' are shown, an optional nonredundant-pile row, anchor and material factors, and then either a
    ''' block of pile resistance factors or a single risk-based row.
    ''' </summary>
    Public Sub GenerateSoilCodeCaseTableVerticalAASHTO_DaldaDex(ByRef s(,) As String, ByRef SC As MOD_SoilCodes.SoilCodeCase, IncludeHeaderB As Boolean, CodeNameS As String, ByRef ShowAllFactors As Boolean, ByRef MyL As MOD_LoadGroup.LoadGroup, ByRef MyN As Integer, ByRef PR As MOD_SoilCodes.Pile_ResistaceFactorsAASHTO, ByRef MyAASHTOpileType As Integer, ByRef MySideFrictionMethod As Integer, ByRef IsNonRedundantPile As Boolean)
        ' j is the last row written, so it starts at -1 and each row first increments it, making
        ' the first row index 0.
        Dim j As Integer = -1
        Dim i As Integer, n As Integer
        ' LoadTypeDrawn, TotForce and StageForce are indexed by the load type code, from 0 to the
        ' upper bound of the LoadType_Describe list.
        Dim nLoadTypes As Integer = LoadType.LoadType_Describe.GetUpperBound(0)
        Dim LoadTypeDrawn(nLoadTypes) As Boolean
        Dim TotForce(nLoadTypes) As Double
        Dim StageForce(nLoadTypes) As Double

        ' n is the highest row index passed to ReDim. It starts from a constant, and each
        ' conditional block below adds one for every optional row it will cause to be written.
        n = AASHTO_2010_FatigueII
        If SC.AllowFSgeoUSER = False Then
            n = n + 1
        End If
        If SC.HasAdditionalPHIforNonRedundantPiles And IsNonRedundantPile = True Then
            n = n + 1
        End If
        ' With ShowAllFactors set, every load type is marked as drawn and each adds one row,
        ' whether or not any load uses it.
        If ShowAllFactors = True Then
            n = n + (nLoadTypes + 1)
            For i = 0 To nLoadTypes
                LoadTypeDrawn(i) = True
            Next
        Else
            ' Otherwise only loads active at stage MyN are marked. n grows by one per active load
            ' rather than per distinct type, so two active loads of the same type add two to n but
            ' produce one row. Rows that are never written stay Nothing.
            If MyL.MyLoads IsNot Nothing Then
                For i = 0 To MyL.MyLoads.Count - 1
                    If MyL.MyLoads(i).IsActive(MyN) Then
                        LoadTypeDrawn(MyL.MyLoads(i).Type) = True
                        ' Per load type, these sum each active load's FZ at stage MyN and the
                        ' value CalculateStageLoad returns for that force with factor argument 1.
                        TotForce(MyL.MyLoads(i).Type) += MyL.MyLoads(i).FZ(MyN)
                        StageForce(MyL.MyLoads(i).Type) += MyL.MyLoads(i).CalculateStageLoad(MyL.MyLoads(i).FZ(MyN), SC, 1, MyN)
                        n = n + 1
                    End If
                Next
            End If
        End If

        ' In risk-based mode the resistance block writes 1 row instead of 9 (a header and eight
        ' phi rows), so the count drops by 9 - 1 = 8.
        If SC.RiskBasedMethodForPileCapacity > 0 Then n = n - 8

        ' With a header, three more rows are reserved for the code name, the case name and the
        ' column caption. Without one, writing starts directly with the factor rows.
        If IncludeHeaderB = False Then
            ReDim s(1, n)
        Else
            ReDim s(1, n + 3)
            ' LangNumber 1 selects the Italian header labels. Any other value gives the English
            ' ones.
            If LangNumber = 1 Then
                j = j + 1
                s(0, j) = "Codice"
                s(1, j) = CodeNameS
                j = j + 1
                s(0, j) = "Caso"
                s(1, j) = SC.Name
                j = j + 1
                s(0, j) = "Parametro"
                s(1, j) = "FS.max   FS.min"
            Else
                j = j + 1
                s(0, j) = "Code"
                s(1, j) = CodeNameS
                j = j + 1
                s(0, j) = "Case"
                s(1, j) = SC.Name
                j = j + 1
                s(0, j) = "Parameter"
                s(1, j) = "FS.max   FS.min"
            End If
        End If

        ' Uses the same condition that added one to n above, so the count and the rows written
        ' stay in step.
        If SC.HasAdditionalPHIforNonRedundantPiles And IsNonRedundantPile = True Then
            j = j + 1
            s(0, j) = "Nonredundant Pile " & GREEK_PHI
            s(1, j) = Math.Round(SC.PHI_NON_REDUNDANT_PILES, 3) & " additional"
        End If

        ' Load type 2 is written first, then 0 and 1, then the remaining indices in order. Each
        ' index is tied to one specific SC factor field, so moving or renumbering a load type must
        ' keep that pairing.
        If LoadTypeDrawn(2) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(2)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_EQ)
        End If

        If LoadTypeDrawn(0) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(0)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_DeadLoad)
        End If

        If LoadTypeDrawn(1) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(1)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_LiveLoad)
        End If

        If LoadTypeDrawn(3) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(3)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CR)
        End If

        If LoadTypeDrawn(4) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(4)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_DW)
        End If

        If LoadTypeDrawn(5) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(5)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_DDRAG)
        End If

        If LoadTypeDrawn(6) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(6)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_EH)
        End If

        If LoadTypeDrawn(7) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(7)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_EL)
        End If

        If LoadTypeDrawn(8) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(8)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_ES)
        End If

        If LoadTypeDrawn(9) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(9)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_EV)
        End If

        ' From here the indices are named constants, but the pattern is the same: the
        ' LoadTypeDrawn flag decides the row, LoadType_Describe gives the label, and a fixed SC
        ' field gives the factor.
        If LoadTypeDrawn(AASHTO_2010_ServiceIII) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AASHTO_2010_ServiceIII)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_PS)
        End If

        If LoadTypeDrawn(AASHTO_2010_ServiceIV) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AASHTO_2010_ServiceIV)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_SH)
        End If

        If LoadTypeDrawn(AASHTO_2010_FatigueI) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AASHTO_2010_FatigueI)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_BR)
        End If

        If LoadTypeDrawn(AASHTO_2010_FatigueII) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AASHTO_2010_FatigueII)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CE)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_1) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_1)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CT)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_2) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_2)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CV)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_3) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_3)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_FR)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_4) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_4)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_IC)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_5) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_5)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_IM)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_1_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_1_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_LS)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_2_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_2_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_PL)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_3_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_3_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_SE)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_4_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_4_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_TG)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_5_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_5_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_TU)
        End If

        If LoadTypeDrawn(CANADIAN_CASE_6_CRANE) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(CANADIAN_CASE_6_CRANE)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_WA)
        End If

        If LoadTypeDrawn(AREMA_GROUP_I) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AREMA_GROUP_I)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_WL)
        End If

        If LoadTypeDrawn(AREMA_GROUP_IA) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(AREMA_GROUP_IA)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_WS)
        End If

        If LoadTypeDrawn(ASCE7_22_4A) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(ASCE7_22_4A)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_SNOW)
        End If
        If LoadTypeDrawn(ASCE7_22_4A_FLOOD) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(ASCE7_22_4A_FLOOD)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CRANE_DL)
        End If
        If LoadTypeDrawn(ASCE7_22_5A) Then
            j = j + 1
            s(0, j) = LoadType.LoadType_Describe(ASCE7_22_5A)
            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_CRANE_LL)
        End If
        ' When the case carries AS1170 factors, each load type in the two ranges below gets its
        ' own factor. Otherwise every type in both ranges shows the same F_LV value.
        If SC.HasAS1170Factors Then
            ' The factor is chosen by the index's offset from ASCE7_22_7_EQ. For example, index
            ' ASCE7_22_7_EQ + 3 shows FS_AS1170_ROOFS_DISTRIBUTED_OTHER.
            For i = ASCE7_22_7_EQ To ASCE7_22_5A_SLS
                If LoadTypeDrawn(i) Then
                    j = j + 1
                    s(0, j) = LoadType.LoadType_Describe(i)
                    Select Case i
                        Case ASCE7_22_7_EQ
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FLOORS_DISTRIBUTED)
                        Case ASCE7_22_7_EQ + 1
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER)
                        Case ASCE7_22_7_EQ + 2
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT)
                        Case ASCE7_22_7_EQ + 3
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_ROOFS_DISTRIBUTED_OTHER)
                        Case ASCE7_22_7_EQ + 4
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FLOORS_CONCENTRATED)
                        Case ASCE7_22_7_EQ + 5
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC)
                        Case ASCE7_22_7_EQ + 6
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT)
                        Case ASCE7_22_7_EQ + 7
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_ROOFS_CONCENTRATED_OTHER)
                        Case ASCE7_22_7_EQ + 8
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES)
                        Case ASCE7_22_7_EQ + 9
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT)
                    End Select
                End If
            Next

            ' The second range uses offsets 0 to 3 from ASCE7_22_6B_SLS, and the end constant
            ' ASCE7_22_8_EQ_SLS itself maps to FS_AS1170_Fe.
            For i = ASCE7_22_6B_SLS To ASCE7_22_8_EQ_SLS
                If LoadTypeDrawn(i) Then
                    j = j + 1
                    s(0, j) = LoadType.LoadType_Describe(i)
                    Select Case i
                        Case ASCE7_22_6B_SLS
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_Flp_WellDefined)
                        Case ASCE7_22_6B_SLS + 1
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_Flp_NotWellDefined)
                        Case ASCE7_22_6B_SLS + 2
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FPND)
                        Case ASCE7_22_6B_SLS + 3
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_FeU)
                        Case ASCE7_22_8_EQ_SLS
                            s(1, j) = AASHTO_LoadFactor.ReturnAASHTOfactorString(SC.FS_AS1170_Fe)
                    End Select
                End If
            Next
        Else
            ' Without AS1170 factors, each drawn type in both ranges shows F_LV rounded to three
            ' decimals.
            For i = ASCE7_22_7_EQ To ASCE7_22_5A_SLS
                If LoadTypeDrawn(i) Then
                    j = j + 1
                    s(0, j) = LoadType.LoadType_Describe(i)
                    s(1, j) = Math.Round(SC.F_LV, 3)
                End If
            Next
            For i = ASCE7_22_6B_SLS To ASCE7_22_8_EQ_SLS
                If LoadTypeDrawn(i) Then
                    j = j + 1
                    s(0, j) = LoadType.LoadType_Describe(i)
                    s(1, j) = Math.Round(SC.F_LV, 3)
                End If
            Next
        End If

        ' These five anchor and material rows are always written.
        j = j + 1
        s(0, j) = "Temporary anchors"
        s(1, j) = SC.F_ANCH_T
        j = j + 1
        s(0, j) = "Permanent anchors"
        s(1, j) = SC.F_ANCH_P
        j = j + 1
        s(0, j) = "tan(friction angle)"
        s(1, j) = SC.F_Fr
        j = j + 1
        s(0, j) = "Eff. cohesion c'"
        s(1, j) = SC.F_C
        j = j + 1
        s(0, j) = "Shear strength Su"
        s(1, j) = SC.F_Su

        ' This row matches the extra row that n gained when AllowFSgeoUSER is False. The value is
        ' shown as a multiplier text on R_anchor.
        If SC.AllowFSgeoUSER = False Then
            j = j + 1
            s(0, j) = "FS tiebacks"
            s(1, j) = SC.F_Qskin & "x R_anchor"
        End If

        ' Outside risk-based mode, nine rows are written: a caption row, four side-resistance rows
        ' and four tip-resistance rows.
        If SC.RiskBasedMethodForPileCapacity = 0 Then
            ' The first argument picks the soil class. Indices 0, 1, 4 and 5 feed the rows
            ' labelled Sand, Clay, IGM and Rock. Side values also depend on the pile type and the
            ' side friction method.
            Dim phiSideSand As Double = PR.Return_SideResist(0, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideClay As Double = PR.Return_SideResist(1, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideRock As Double = PR.Return_SideResist(5, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideIGM As Double = PR.Return_SideResist(4, MyAASHTOpileType, MySideFrictionMethod)

            ' The uplift side factors use the same soil indices, so each side row can show
            ' compression and uplift together.
            Dim phiSideSandT As Double = PR.Return_SideResistUplift(0, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideClayT As Double = PR.Return_SideResistUplift(1, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideRockT As Double = PR.Return_SideResistUplift(5, MyAASHTOpileType, MySideFrictionMethod)
            Dim phiSideIGMT As Double = PR.Return_SideResistUplift(4, MyAASHTOpileType, MySideFrictionMethod)

            ' Tip factors take only the soil index and pile type, not the side friction method,
            ' and are shown for compression only.
            Dim phiTipSand As Double = PR.Return_TipResist(0, MyAASHTOpileType)
            Dim phiTipClay As Double = PR.Return_TipResist(1, MyAASHTOpileType)
            Dim phiTipRock As Double = PR.Return_TipResist(5, MyAASHTOpileType)
            Dim phiTipIGM As Double = PR.Return_TipResist(4, MyAASHTOpileType)

            j = j + 1
            s(0, j) = "Resistance factors"
            ' This caption row labels the two values packed into each side row below, compression
            ' first and uplift second, separated by spaces.
            s(1, j) = "Comp." & "     " & "Uplift"
            j = j + 1
            s(0, j) = "phi side Sand"
            s(1, j) = Math.Round(phiSideSand, 3) & "   " & Math.Round(phiSideSandT, 3)
            j = j + 1
            s(0, j) = "phi side Clay"
            s(1, j) = Math.Round(phiSideClay, 3) & "   " & Math.Round(phiSideClayT, 3)
            j = j + 1
            s(0, j) = "phi side IGM"
            s(1, j) = Math.Round(phiSideIGM, 3) & "   " & Math.Round(phiSideIGMT, 3)
            j = j + 1
            s(0, j) = "phi side Rock"
            s(1, j) = Math.Round(phiSideRock, 3) & "   " & Math.Round(phiSideRockT, 3)
            j = j + 1
            s(0, j) = "phi bearing Sand"
            s(1, j) = Math.Round(phiTipSand, 3)
            j = j + 1
            s(0, j) = "phi bearing Clay"
            s(1, j) = Math.Round(phiTipClay, 3)
            j = j + 1
            s(0, j) = "phi bearing IGM"
            s(1, j) = Math.Round(phiTipIGM, 3)
            j = j + 1
            s(0, j) = "phi bearing Rock"
            s(1, j) = Math.Round(phiTipRock, 3)
        Else
            ' In risk-based mode this single row replaces the nine-row block, which matches the
            ' subtraction of 8 from n above.
            j = j + 1
            s(0, j) = GREEK_PHI & " piles"
            s(1, j) = "Risk based"
        End If
    End Sub

    ' ----------------------------------------------------------------
    Public Sub CopySoilCode(ByRef UC1 As MOD_SoilCodes.General_SoilCode, ByRef UC2 As MOD_SoilCodes.General_SoilCode)
        ' Makes UC2 a deep copy of UC1: the name, cloned S entries, cloned PileR entries and
        ' cloned ConsequenceFactors. Any exception is caught and ignored, so a failure partway
        ' leaves UC2 partly copied.
        Try
            Dim i As Integer
            ' n is read from UC1 before UC2 is touched. If UC1 or its S list is Nothing, the
            ' exception is raised here and UC2 is left as it was.
            Dim n As Integer = UC1.S.Count - 1

            ' UC2 is ByRef, so a freshly created instance reaches the caller's variable or array
            ' slot.
            If UC2 Is Nothing Then
                UC2 = New MOD_SoilCodes.General_SoilCode
            End If

            UC2.Name = UC1.Name

            ' UC2's existing lists are cleared and refilled with clones, so the two codes share no
            ' S or PileR elements after the copy.
            UC2.S.Clear()
            For i = 0 To n
                UC2.S.Add(UC1.S(i).Clone)
            Next

            Dim nPRF As Integer = UC1.PileR.Count - 1
            UC2.PileR.Clear()
            For Each Pr As PileResistanceFactors In UC1.PileR
                UC2.PileR.Add(Pr.Clone)
            Next

            ' A new list is always assigned. It stays empty when UC1 has no consequence factors,
            ' so UC2 never holds Nothing here and never shares UC1's list.
            UC2.ConsequenceFactors = New List(Of ConsequenceFactor)
            If UC1.ConsequenceFactors IsNot Nothing Then
                For Each elemX As ConsequenceFactor In UC1.ConsequenceFactors
                    UC2.ConsequenceFactors.Add(elemX.Clone)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Replaces UC2 with a new array of the same bounds as UC1 and deep-copies each element into
    ''' it. If UC1 is Nothing, GetUpperBound throws, the exception is swallowed, and UC2 is
    ''' unchanged.
    ''' </summary>
    Public Sub CopySoilCodes(ByRef UC1() As MOD_SoilCodes.General_SoilCode, ByRef UC2() As MOD_SoilCodes.General_SoilCode)
        Try
            Dim i As Integer, n As Integer

            n = UC1.GetUpperBound(0)
            ' ReDim without Preserve leaves every slot Nothing, so CopySoilCode creates a new
            ' General_SoilCode for each one instead of writing into objects the caller already
            ' holds.
            ReDim UC2(n)

            For i = 0 To n
                CopySoilCode(UC1(i), UC2(i))
            Next i

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Removes element nDEL from UC by copying each later element down one slot and then shrinking
    ''' the array by one. nDEL is expected to lie between 0 and the upper bound.
    ''' </summary>
    Public Sub EraseSoilCode(ByRef UC() As General_SoilCode, ByRef nDEL As Integer)
        Try
            Dim i As Integer, n As Integer
            n = UC.GetUpperBound(0)
            ' When the last element is deleted from an array of two or more, dropping the final
            ' slot is enough.
            If (nDEL = n And n > 0) Then
                'deleted element was the last in the list
                ReDim Preserve UC(n - 1)
            ElseIf (n = 0) Then
                ' A one-element array becomes Nothing whatever nDEL is, so callers must handle a
                ' Nothing array afterwards.
                UC = Nothing
            Else
                ' Copies are deep and go into the existing objects, so the objects stay in place
                ' while their contents move down. For example, with upper bound 3 and nDEL = 1,
                ' slot 1 takes slot 2's data, slot 2 takes slot 3's, and slot 3 is dropped. A
                ' reference held elsewhere to the deleted object now sees slot 2's former data.
                For i = nDEL To n - 1
                    CopySoilCode(UC(i + 1), UC(i))
                Next i
                ' After the shift, the last slot duplicates the one before it and is removed. If
                ' nDEL is past the end, the loop does not run but the last element is still
                ' dropped.
                ReDim Preserve UC(n - 1)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
