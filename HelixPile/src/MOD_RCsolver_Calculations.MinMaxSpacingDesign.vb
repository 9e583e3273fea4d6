' Designs longitudinal reinforcement for a concrete section. It computes the steel area each load
' case needs, turns that area into candidate bar sizes and counts, and lets the user pick one in a
' dialog. OptimizeConcreteSectionWithMinMaxSpacing drives the path: it filters the shared
' MOD_3D_Project.Rebars table, asks ConcreteSectionDirect_Calculate_As_req for the required area
' per load, and feeds the governing area to one of the two list builders. Each list builder fills
' three parallel arrays (placed area, rebar table index, bar count), which
' SortReinforcementOptionsList reorders and trims and GenerateReinforcementOptionStrings turns
' into display text. Every later step indexes those arrays together, so they must stay in step.
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
#Region "Section reinforcement design with min-max spacing distance"
        'This sub tests circular or rectangular sections with various reinforcement bar sizes, the minimum bars that can be placed 
        'is selected based on the available bar sizes and concrete cover. 
        Public Function OptimizeConcreteSectionWithMinMaxSpacing(ByRef MyS As ConcreteSection, ByRef P3 As Project3D_Deep, ByRef IsCircularB As Boolean, ByRef MyC As ConcreteCode, ByRef CodeIndex As Integer, _
                ByRef ExamineSeismicB As Boolean, ByRef MyI As ProjectInformation, ByRef L As Double, ByRef IncludeWeight As Boolean, ByRef MyFS As Double(), ByRef MyL() As BeamLoad, ByRef MinReb As Double, ByRef MaxReb As Double, _
                ByRef MREB() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef MyResult As String, ByRef MySizeStandard As Integer, ByRef OptCheckStirrupsNo As Boolean, ByRef OptForceMinBars As Boolean, _
                ByRef MinNoBars As Integer, Optional AddDescribe As String = "", Optional TreatAsSlab As Boolean = False, Optional MinSpacing As Double = -1, Optional MaxSpacing As Double = -1) As Boolean

            Dim I As Integer
            ' NL is the upper bound of the load array, so every per-load array below is sized
            ' NL+1, one slot per load case.
            Dim NL As Integer = MyL.GetUpperBound(0)
            Dim mo As MyXML_Result
            ' IsAcceptable1 stays False until the user accepts an option, and it is the function's
            ' result.
            Dim IsAcceptable1 As Boolean = False
            Dim MyQm2 As PointLoading
            Dim E0 As Double
            ' In these per-load arrays, asreqC and RebIndexesTop hold top (or pile) results and
            ' asreqCT and RebIndexesBot hold bottom results, with IsOK and IsOK2 as the matching
            ' success flags.
            Dim asreqC(NL) As Double
            Dim asreqCT(NL) As Double
            Dim IsOK(NL) As Boolean
            Dim IsOK2(NL) As Boolean
            Dim RebIndexesTop(NL) As String
            Dim RebIndexesBot(NL) As String
            Dim MyTypes(NL) As String
            ' MyIndex counts the bars that pass the filters; it starts at -1 so that it stays
            ' negative when none pass, and the function then returns False.
            Dim MyIndex As Integer = -1
            Dim RebNo As Integer = CInt(MyS.RStop(0).N)
            Dim RebIndex As Integer = -1

            ' minD starts large so that any bar with a smaller diameter replaces it; it ends as
            ' the smallest qualifying diameter, with RebIndex as that bar's table index.
            Dim minD As Double = 100000
            Dim AsreqPileBot As Double
            Dim AsreqPileTop As Double
            ' The Bot limits start equal to MinReb and MaxReb and are not changed in this
            ' function, so the two diameter tests below accept the same bars.
            Dim MinRebBot As Double = MinReb
            Dim MaxRebBot As Double = MaxReb
            Dim MyAplacedB() As Double
            Dim MyAplacedT() As Double
            Dim MyREBindexB() As Integer
            Dim MyREBindexT() As Integer
            Dim MyNRebB() As Integer
            Dim MyNRebT() As Integer
            Dim ListTop() As String
            Dim ListBot() As String

            Dim MyPreferredS As ConcreteSection
            ' Both branches apply the same standard filter: MySizeStandard 0 accepts every bar,
            ' otherwise a bar passes when its standard matches or when the smaller of the two
            ' standards is 2, meaning one is 2 and the other is 2 or more; for example, requested
            ' 3 and bar standard 2 give Min = 2 and the bar passes.
            If IsCircularB = False Then
                For I = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                    If MySizeStandard = 0 Or MOD_3D_Project.Rebars(I).Standard = MySizeStandard Or Math.Min(MOD_3D_Project.Rebars(I).Standard, MySizeStandard) = 2 Then
                        If MOD_3D_Project.Rebars(I).D >= MinRebBot And MOD_3D_Project.Rebars(I).D <= MaxRebBot Then
                            If MOD_3D_Project.Rebars(I).D >= MinReb And MOD_3D_Project.Rebars(I).D <= MaxReb Then
                                MyIndex += 1
                                If MOD_3D_Project.Rebars(I).D < minD Then
                                    minD = MOD_3D_Project.Rebars(I).D
                                    RebIndex = I
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                For J = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                    If MOD_3D_Project.Rebars(J).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_3D_Project.Rebars(J).Standard, MySizeStandard) = 2 Then
                        If MOD_3D_Project.Rebars(J).D >= MinReb And MOD_3D_Project.Rebars(J).D <= MaxReb Then
                            MyIndex += 1
                            If MOD_3D_Project.Rebars(J).D < minD Then
                                minD = MOD_3D_Project.Rebars(J).D
                                RebIndex = J
                            End If
                        End If
                    End If
                Next
            End If

            ' Without a candidate bar RebIndex would still be -1 and could not index the table, so
            ' the whole design is skipped and False is returned.
            If MyIndex >= 0 Then
                NL = MyL.GetUpperBound(0)

                ' The trial design works on a copy, so MyS changes only when the user accepts an
                ' option; the copy gets the smallest qualifying bar on both faces before any
                ' required area is computed.
                MyPreferredS = New ConcreteSection(0)
                MyS.Copy(MyPreferredS)

                MyPreferredS.RSbot(0).R.Ast = MOD_3D_Project.Rebars(RebIndex).Ast
                MyPreferredS.RSbot(0).R.D = MOD_3D_Project.Rebars(RebIndex).D
                MyPreferredS.RSbot(0).R.Name = MOD_3D_Project.Rebars(RebIndex).Name
                MyPreferredS.RStop(0).R.Ast = MOD_3D_Project.Rebars(RebIndex).Ast
                MyPreferredS.RStop(0).R.D = MOD_3D_Project.Rebars(RebIndex).D
                MyPreferredS.RStop(0).R.Name = MOD_3D_Project.Rebars(RebIndex).Name

                Dim W As Double = MyS.W

                ' E0 is the self-weight moment wL²/8 of a simply supported span of length L; for
                ' example, a line weight of 5 over L = 6 gives 5*36/8 = 22.5. It stays 0 when
                ' weight is excluded and is added to every load case before that case's factor is
                ' applied.
                If IncludeWeight = True Then
                    E0 = W_Slab(MyS, MyI.UnitSystem, MyI, MCONC(MyS.ConcMatIndex).g) * L ^ 2 / 8
                End If

                If IsCircularB = True Then
                    I = 0
                    RebNo = Math.Max(RebNo, 6)
                End If

                ' Type 4 is designed as a pile with one circular bar layer: every load is checked
                ' with its absolute moment, and the largest required area among the cases that
                ' succeed governs.
                If MyS.Type = 4 Then 'Circular section (Pile)
                    Dim IsOK3 As Boolean = True
                    For I = 0 To NL
                        mo = New MyXML_Result
                        MyQm2 = New PointLoading
                        ' Moment and axial force are both scaled by the load's own factor MyFS(I);
                        ' for example, Mx = -40, E0 = 10 and factor 1.5 give Mxx = (40+10)*1.5 =
                        ' 75.
                        MyQm2.Mxx = (Math.Abs(MyL(I).Mx) + E0) * MyFS(I)
                        MyQm2.N = MyL(I).P * MyFS(I)
                        ' The area left in asreqC(I) is compared against the running maximum only
                        ' when the calculation reports success.
                        IsOK(I) = ConcreteSectionDirect_Calculate_As_req(MyPreferredS, MyTypes(I), MyI, MOD_Concrete.ConcreteCodes(CodeIndex), MyQm2, mo, OptCheckStirrupsNo, True, RebIndexesTop(I), asreqC(I), CodeIndex, MREB, MCONC, MyI, False, -1, False)
                        If IsOK(I) = False Then
                            IsOK3 = False
                        Else
                            AsreqPileBot = Math.Max(AsreqPileBot, asreqC(I))
                        End If
                    Next
                    ' Options are offered only when every load case succeeded; a single failure
                    ' leaves IsAcceptable1 False and the section untouched.
                    If IsOK3 = True Then
                        ' Passing True selects the circular branch of the list builder, which
                        ' places at least 6 bars around the pile whatever the area needs.
                        ReturnRequiredBarsAreaList(AsreqPileBot, True, MySizeStandard, MinRebBot, MaxRebBot, MinReb, MaxReb, MyAplacedB, MyREBindexB, MyNRebB, 6, OptForceMinBars, MinNoBars)
                        ' At most 11 options (indices 0 to 10) survive, ordered from the smallest
                        ' placed area up.
                        SortReinforcementOptionsList(MyREBindexB, MyAplacedB, MyNRebB, 10)
                        GenerateReinforcementOptionStrings(MyAplacedB, MyNRebB, MyREBindexB, MyI, ListTop)
                        ' The dialog returns a list position; because the arrays were sorted
                        ' together, that position indexes MyREBindexB and MyNRebB directly, and a
                        ' negative value leaves MyS unchanged.
                        Dim IsSelected As Integer = (New FRM_OptimizeSlabsSelect(ListTop, "Select circular steel reinforcement for concrete pile:", " ")).MyVAL
                        If IsSelected >= 0 Then
                            ' The pile's single bar ring is stored in the RStop layer.
                            MyS.RStop(0).R.Ast = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Ast
                            MyS.RStop(0).R.D = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).D
                            MyS.RStop(0).R.Name = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Name
                            MyS.RStop(0).R.Standard = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Standard
                            MyS.RStop(0).N = MyNRebB(IsSelected)
                            IsAcceptable1 = True
                        End If
                    End If


                Else
                    Dim IsOK1 As Boolean = True
                    Dim IsOKBottom As Boolean = True
                    Dim U1 As Boolean = False
                    Dim U2 As Boolean = False
                    ' bw, the flange width Bf, is the width used for the spacing test of the top
                    ' layer; for section types 1 and 3 the bottom layer uses the web width Tw
                    ' instead, otherwise both layers use Bf.
                    Dim bw As Double = MyPreferredS.Bf
                    Dim bwT As Double = bw
                    Select Case MyPreferredS.Type
                        Case 1, 3
                            bwT = MyPreferredS.Tw
                    End Select
                    ' Each load case feeds only one face, chosen by the sign of its moment:
                    ' negative moments size the top steel (asreqC, AsreqPileTop) and zero or
                    ' positive moments size the bottom steel (asreqCT, AsreqPileBot). U1 and U2
                    ' record whether any case reached each face.
                    For I = 0 To NL
                        mo = New MyXML_Result
                        MyQm2 = New PointLoading
                        If MyL(I).Mx < 0 Then
                            MyQm2.Mxx = (Math.Abs(MyL(I).Mx) + E0) * MyFS(I)
                            MyQm2.N = MyL(I).P * MyFS(I)
                            ' TreatAsSlab is passed through on both faces of this branch, while
                            ' the pile branch passes False.
                            IsOK(I) = ConcreteSectionDirect_Calculate_As_req(MyPreferredS, MyTypes(I), MyI, MOD_Concrete.ConcreteCodes(CodeIndex), MyQm2, mo, OptCheckStirrupsNo, True, RebIndexesTop(I), asreqC(I), CodeIndex, MREB, MCONC, MyI, TreatAsSlab, -1, False)
                            U1 = True
                            If IsOK(I) = False Then
                                IsOK1 = False
                            Else
                                AsreqPileTop = Math.Max(AsreqPileTop, asreqC(I))
                            End If
                        Else
                            MyQm2.Mxx = (Math.Abs(MyL(I).Mx) + E0) * MyFS(I)
                            MyQm2.N = MyL(I).P * MyFS(I)
                            IsOK2(I) = ConcreteSectionDirect_Calculate_As_req(MyPreferredS, MyTypes(I), MyI, MOD_Concrete.ConcreteCodes(CodeIndex), MyQm2, mo, OptCheckStirrupsNo, True, RebIndexesBot(I), asreqCT(I), CodeIndex, MREB, MCONC, MyI, TreatAsSlab, -1, False)
                            U2 = True
                            If IsOK2(I) = False Then
                                IsOKBottom = False
                            Else
                                AsreqPileBot = Math.Max(AsreqPileBot, asreqCT(I))
                            End If
                        End If
                    Next
                    ' Design continues unless both faces had a failed case; a face with a failure
                    ' still uses the largest area from its successful cases.
                    If IsOKBottom = False And IsOK1 = False Then
                    Else
                        ' The B arrays built here hold the top options and the T arrays hold the
                        ' bottom ones, despite the letters.
                        If U1 = True Then
                            ReturnRequiredBarsAreaListWithMinMaxSpacing(AsreqPileTop, False, MySizeStandard, MinRebBot, MaxRebBot, MinReb, MaxReb, MyAplacedB, MyREBindexB, MyNRebB, 6, OptForceMinBars, MinNoBars, MinSpacing, MaxSpacing, bw)
                        Else
                            ' With no negative-moment case the top face still gets steel: a
                            ' nominal moment of 2 times the first load's factor is checked with
                            ' that load's axial force, reusing the PointLoading left over from the
                            ' loop. A failure ends the function with its default result False.
                            I = 0
                            MyQm2.Mxx = 2 * MyFS(I)
                            MyQm2.N = MyL(I).P * MyFS(I)
                            IsOK(I) = ConcreteSectionDirect_Calculate_As_req(MyPreferredS, MyTypes(I), MyI, MOD_Concrete.ConcreteCodes(CodeIndex), MyQm2, mo, OptCheckStirrupsNo, True, RebIndexesTop(I), asreqC(I), CodeIndex, MREB, MCONC, MyI, TreatAsSlab, -1, False)
                            If IsOK(I) = False Then
                                IsOK1 = False
                            Else
                                AsreqPileTop = Math.Max(AsreqPileTop, asreqC(I))
                            End If

                            If IsOK1 = False Then Exit Function
                            ReturnRequiredBarsAreaListWithMinMaxSpacing(AsreqPileTop, False, MySizeStandard, MinRebBot, MaxRebBot, MinReb, MaxReb, MyAplacedB, MyREBindexB, MyNRebB, 6, OptForceMinBars, MinNoBars, MinSpacing, MaxSpacing, bw)
                        End If

                        If U2 = True Then
                            ReturnRequiredBarsAreaListWithMinMaxSpacing(AsreqPileBot, False, MySizeStandard, MinRebBot, MaxRebBot, MinReb, MaxReb, MyAplacedT, MyREBindexT, MyNRebT, 6, OptForceMinBars, MinNoBars, MinSpacing, MaxSpacing, bwT)
                        Else
                            ' The bottom face gets the same nominal check when no case had a zero
                            ' or positive moment, and its options are limited by bwT.
                            I = 0
                            MyQm2.Mxx = 2 * MyFS(I)
                            MyQm2.N = MyL(I).P * MyFS(I)
                            IsOK2(I) = ConcreteSectionDirect_Calculate_As_req(MyPreferredS, MyTypes(I), MyI, MOD_Concrete.ConcreteCodes(CodeIndex), MyQm2, mo, OptCheckStirrupsNo, False, RebIndexesBot(I), asreqCT(I), CodeIndex, MREB, MCONC, MyI, TreatAsSlab, -1, False)
                            If IsOK2(I) = False Then
                                IsOKBottom = False
                            Else
                                AsreqPileBot = Math.Max(AsreqPileBot, asreqCT(I))
                            End If

                            If IsOKBottom = False Then Exit Function
                            ReturnRequiredBarsAreaListWithMinMaxSpacing(AsreqPileBot, False, MySizeStandard, MinRebBot, MaxRebBot, MinReb, MaxReb, MyAplacedT, MyREBindexT, MyNRebT, 6, OptForceMinBars, MinNoBars, MinSpacing, MaxSpacing, bwT)
                        End If
                        ' A list builder leaves these fresh arrays as Nothing when no bar size
                        ' meets the spacing limits, and GetUpperBound on Nothing would throw, so
                        ' the design stops with False.
                        If MyAplacedB Is Nothing OrElse MyAplacedT Is Nothing Then Exit Function
                        ' The two lists are sorted and trimmed separately, so top and bottom may
                        ' offer different numbers of options.
                        SortReinforcementOptionsList(MyREBindexB, MyAplacedB, MyNRebB, 10)
                        SortReinforcementOptionsList(MyREBindexT, MyAplacedT, MyNRebT, 10)
                        GenerateReinforcementOptionStrings(MyAplacedB, MyNRebB, MyREBindexB, MyI, ListTop)
                        GenerateReinforcementOptionStrings(MyAplacedT, MyNRebT, MyREBindexT, MyI, ListBot)
                        ' The rounded flange width and its unit, followed by AddDescribe, form the
                        ' dialog prompt.
                        Dim Soptions As String = Math.Round(MyPreferredS.Bf, MyI.RoundDX) & MyI.UnitD
                        Dim IsSelected, IsSelected2 As Integer
                        ' One dialog offers both lists; MyVAL is the choice from the top list and
                        ' MyVAL2 the choice from the bottom list, and each is applied only when it
                        ' is not negative.
                        With New FRM_OptimizeSlabsSelect(ListTop, "Select reinforcement for concrete member over:" + Soptions + AddDescribe, "Top reinforcement (or left side)", 0, ListBot, "Bottom reinforcement (or right side)", 0)
                            IsSelected = .MyVAL
                            IsSelected2 = .MyVAL2
                        End With
                        ' IsAcceptable1 turns True when either face is accepted, so a True result
                        ' may mean only one face of MyS was changed.
                        If IsSelected >= 0 Then
                            MyS.RStop(0).R.Ast = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Ast
                            MyS.RStop(0).R.D = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).D
                            MyS.RStop(0).R.Name = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Name
                            MyS.RStop(0).R.Standard = MOD_3D_Project.Rebars(MyREBindexB(IsSelected)).Standard
                            MyS.RStop(0).N = MyNRebB(IsSelected)
                            IsAcceptable1 = True
                        End If
                        If IsSelected2 >= 0 Then
                            MyS.RSbot(0).R.Ast = MOD_3D_Project.Rebars(MyREBindexT(IsSelected2)).Ast
                            MyS.RSbot(0).R.D = MOD_3D_Project.Rebars(MyREBindexT(IsSelected2)).D
                            MyS.RSbot(0).R.Name = MOD_3D_Project.Rebars(MyREBindexT(IsSelected2)).Name
                            MyS.RSbot(0).R.Standard = MOD_3D_Project.Rebars(MyREBindexT(IsSelected2)).Standard
                            MyS.RSbot(0).N = MyNRebT(IsSelected2)
                            IsAcceptable1 = True
                        End If
                    End If

                End If


                ' Returns True only when the user accepted at least one option.
                Return IsAcceptable1
            End If

            Return False
        End Function
        'This sub tests circular or rectangular sections with various reinforcement bar sizes, the minimum bars that can be placed 
        'is selected based on the available bar sizes and concrete cover. 
        Public Sub ReturnRequiredBarsAreaList(ByRef AsRequiredMin As Double, ByRef IsCircularB As Boolean, ByRef MySizeStandard As Integer, ByRef MinRebBot As Double, ByRef MaxRebBot As Double, ByRef MinReb As Double, ByRef MaxReb As Double,
                ByRef Aplaced As Double(), ByRef REBindex As Integer(), ByRef NbarsPlaced As Integer(),
                ByRef NbarsMinCircular As Integer, ByRef OptForceMinNoBars As Boolean, ByRef MinNoBars As Integer, Optional MaxNumberOfBars As Integer = -1, Optional UseRebarsOnly As Boolean = True)
            ' Builds the candidate list for the required area AsRequiredMin. For each bar that
            ' passes the standard and diameter filters, it stores the table index, the bar count
            ' from Return_Nbars and the placed area (count × Ast). The three ByRef arrays grow
            ' together with ReDim Preserve from index 0, so if nothing qualifies they keep
            ' whatever they held on entry. A negative MaxNumberOfBars means the count is not
            ' capped.
            Dim I As Integer
            Dim IC As Integer = -1
            Dim NB As Integer
            If MaxNumberOfBars < 0 Then
                If IsCircularB = False Then
                    For I = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                        ' With UseRebarsOnly set, this loop skips mesh entries and keeps scanning.
                        If UseRebarsOnly = False OrElse MOD_3D_Project.Rebars(I).IsMesh = False Then
                            If MySizeStandard = 0 Or MOD_3D_Project.Rebars(I).Standard = MySizeStandard Or Math.Min(MOD_3D_Project.Rebars(I).Standard, MySizeStandard) = 2 Then
                                If MOD_3D_Project.Rebars(I).D >= MinRebBot And MOD_3D_Project.Rebars(I).D <= MaxRebBot Then
                                    If MOD_3D_Project.Rebars(I).D >= MinReb And MOD_3D_Project.Rebars(I).D <= MaxReb Then
                                        IC += 1
                                        ReDim Preserve Aplaced(IC)
                                        ReDim Preserve REBindex(IC)
                                        ReDim Preserve NbarsPlaced(IC)
                                        REBindex(IC) = I
                                        ' For example, if Return_Nbars gives 5 for a bar with Ast
                                        ' 201, the entry stores 5 bars and 1005; with
                                        ' OptForceMinNoBars and MinNoBars 6, it stores 6 bars and
                                        ' 1206.
                                        NbarsPlaced(IC) = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(I).Ast)
                                        If OptForceMinNoBars = True Then
                                            NbarsPlaced(IC) = Math.Max(NbarsPlaced(IC), MinNoBars)
                                        End If
                                        Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(I).Ast
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    For J = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                        ' Unlike the rectangular uncapped loop, this loop ends the whole scan at
                        ' the first mesh entry when UseRebarsOnly is set, so no bar listed after
                        ' that entry is offered.
                        If UseRebarsOnly = True AndAlso MOD_3D_Project.Rebars(J).IsMesh = True Then
                            Exit For
                        Else
                            If MOD_3D_Project.Rebars(J).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_3D_Project.Rebars(J).Standard, MySizeStandard) = 2 Then
                                If MOD_3D_Project.Rebars(J).D >= MinReb And MOD_3D_Project.Rebars(J).D <= MaxReb Then
                                    IC += 1
                                    ReDim Preserve Aplaced(IC)
                                    ReDim Preserve REBindex(IC)
                                    ReDim Preserve NbarsPlaced(IC)
                                    REBindex(IC) = J
                                    NbarsPlaced(IC) = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(J).Ast)
                                    ' Circular sections never get fewer than NbarsMinCircular
                                    ' bars, however small the required area is.
                                    NbarsPlaced(IC) = Math.Max(NbarsPlaced(IC), NbarsMinCircular)
                                    Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(J).Ast
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                If IsCircularB = False Then
                    For I = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                        ' The capped rectangular loop also stops at the first mesh entry.
                        If UseRebarsOnly = True AndAlso MOD_3D_Project.Rebars(I).IsMesh = True Then
                            Exit For
                        Else
                            If MySizeStandard = 0 Or MOD_3D_Project.Rebars(I).Standard = MySizeStandard Or Math.Min(MOD_3D_Project.Rebars(I).Standard, MySizeStandard) = 2 Then
                                If MOD_3D_Project.Rebars(I).D >= MinRebBot And MOD_3D_Project.Rebars(I).D <= MaxRebBot Then
                                    If MOD_3D_Project.Rebars(I).D >= MinReb And MOD_3D_Project.Rebars(I).D <= MaxReb Then
                                        NB = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(I).Ast)
                                        If OptForceMinNoBars = True Then
                                            NB = Math.Max(NB, MinNoBars)
                                        End If
                                        ' Under a cap, a bar size that needs more than
                                        ' MaxNumberOfBars bars is left out rather than reduced;
                                        ' for example, a cap of 8 drops a size needing 9.
                                        If NB <= MaxNumberOfBars Then
                                            IC += 1
                                            ReDim Preserve Aplaced(IC)
                                            ReDim Preserve REBindex(IC)
                                            ReDim Preserve NbarsPlaced(IC)
                                            REBindex(IC) = I
                                            NbarsPlaced(IC) = NB
                                            Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(I).Ast
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    For J = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                        ' In this loop the empty branch passes over a mesh entry and scanning
                        ' continues.
                        If UseRebarsOnly = True AndAlso MOD_3D_Project.Rebars(J).IsMesh = True Then
                        Else
                            If MOD_3D_Project.Rebars(J).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_3D_Project.Rebars(J).Standard, MySizeStandard) = 2 Then
                                If MOD_3D_Project.Rebars(J).D >= MinReb And MOD_3D_Project.Rebars(J).D <= MaxReb Then
                                    NB = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(J).Ast)
                                    NB = Math.Max(NB, NbarsMinCircular)
                                    If NB <= MaxNumberOfBars Then
                                        IC += 1
                                        ReDim Preserve Aplaced(IC)
                                        ReDim Preserve REBindex(IC)
                                        ReDim Preserve NbarsPlaced(IC)
                                        REBindex(IC) = J
                                        NbarsPlaced(IC) = NB
                                        Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(J).Ast
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End Sub
        'This sub tests circular or rectangular sections with various reinforcement bar sizes, the minimum bars that can be placed 
        'is selected based on the available bar sizes and concrete cover. 
        Public Sub ReturnRequiredBarsAreaListWithMinMaxSpacing(ByRef AsRequiredMin As Double, ByRef IsCircularB As Boolean, ByRef MySizeStandard As Integer, ByRef MinRebBot As Double, ByRef MaxRebBot As Double, ByRef MinReb As Double, ByRef MaxReb As Double,
                ByRef Aplaced As Double(), ByRef REBindex As Integer(), ByRef NbarsPlaced As Integer(),
                ByRef NbarsMinCircular As Integer, ByRef OptForceMinNoBars As Boolean, ByRef MinNoBars As Integer, Optional MinSpacing As Double = -1, Optional MaxSpacing As Double = -1, Optional ByRef SectionWidth As Double = -1)
            ' Builds the same candidates as ReturnRequiredBarsAreaList without a count cap, but in
            ' the rectangular branch a bar size is kept only if SectionWidth divided by its bar
            ' count lies within the spacing limits. A limit or width of zero or below disables
            ' that test. Mesh entries are not filtered in this sub.
            Dim I As Integer
            Dim IC As Integer = -1
            Dim NB As Integer
            Dim IsOK As Boolean
            If IsCircularB = False Then
                For I = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                    If MySizeStandard = 0 Or MOD_3D_Project.Rebars(I).Standard = MySizeStandard Or Math.Min(MOD_3D_Project.Rebars(I).Standard, MySizeStandard) = 2 Then
                        If MOD_3D_Project.Rebars(I).D >= MinRebBot And MOD_3D_Project.Rebars(I).D <= MaxRebBot Then
                            If MOD_3D_Project.Rebars(I).D >= MinReb And MOD_3D_Project.Rebars(I).D <= MaxReb Then

                                NB = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(I).Ast)
                                If OptForceMinNoBars = True Then
                                    NB = Math.Max(NB, MinNoBars)
                                End If
                                IsOK = True
                                ' For example, SectionWidth 1000 with 5 bars gives 200, which
                                ' MinSpacing 100 and MaxSpacing 250 accept, while 12 bars give
                                ' about 83 and are dropped as too close. The division is in
                                ' Double, so a count of 0 would give infinity and fail only the
                                ' maximum test.
                                If MinSpacing > 0 And SectionWidth > 0 Then
                                    If SectionWidth / NB < MinSpacing Then
                                        IsOK = False
                                    End If
                                End If
                                If MaxSpacing > 0 And SectionWidth > 0 Then
                                    If SectionWidth / NB > MaxSpacing Then
                                        IsOK = False
                                    End If
                                End If

                                ' Only accepted sizes take a slot, so list positions do not match
                                ' table positions; REBindex keeps the link back to the table.
                                If IsOK = True Then
                                    IC += 1
                                    ReDim Preserve Aplaced(IC)
                                    ReDim Preserve REBindex(IC)
                                    ReDim Preserve NbarsPlaced(IC)
                                    REBindex(IC) = I
                                    NbarsPlaced(IC) = NB
                                    Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(I).Ast
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                ' For circular sections the width and spacing limits are ignored, and only the
                ' NbarsMinCircular floor is applied.
                For J = 0 To MOD_3D_Project.Rebars.GetUpperBound(0)
                    If MOD_3D_Project.Rebars(J).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_3D_Project.Rebars(J).Standard, MySizeStandard) = 2 Then
                        If MOD_3D_Project.Rebars(J).D >= MinReb And MOD_3D_Project.Rebars(J).D <= MaxReb Then
                            IC += 1
                            ReDim Preserve Aplaced(IC)
                            ReDim Preserve REBindex(IC)
                            ReDim Preserve NbarsPlaced(IC)
                            REBindex(IC) = J
                            NbarsPlaced(IC) = Return_Nbars(AsRequiredMin, MOD_3D_Project.Rebars(J).Ast)
                            NbarsPlaced(IC) = Math.Max(NbarsPlaced(IC), NbarsMinCircular)
                            Aplaced(IC) = NbarsPlaced(IC) * MOD_3D_Project.Rebars(J).Ast
                        End If
                    End If
                Next
            End If
        End Sub
        'Sorts options by Acrossection
        Public Sub SortReinforcementOptionsList(ByRef MyRebIndex As Integer(), ByRef MyArea As Double(), ByRef Nrebars As Integer(), ByRef nMax As Integer)
            'Bubblesort
            Dim n As Integer = MyArea.GetUpperBound(0)
            ' Orders the three parallel arrays by ascending placed area, swapping all three at
            ' once so that each position still describes one option, then keeps at most nMax+1
            ' entries. Because n is the upper bound, a single-entry list (n = 0) is left as it is.
            Dim i As Integer
            Dim j As Integer
            If n <> 0 Then
                ' Each pass compares position i with every later position and swaps in any smaller
                ' area, so after pass i the smallest remaining area sits at i; equal areas are
                ' never swapped.
                For i = 0 To n - 1
                    For j = i + 1 To n
                        If MyArea(j) < MyArea(i) Then
                            SwapValues(MyArea(j), MyArea(i))
                            SwapValues(MyRebIndex(j), MyRebIndex(i))
                            SwapValues(Nrebars(j), Nrebars(i))
                        End If
                    Next
                Next
                'Reduce size to nmax
                If n > nMax Then
                    ' Trimming keeps indices 0 to nMax, so with nMax 10 the 11 smallest areas
                    ' remain.
                    ReDim Preserve MyArea(nMax)
                    ReDim Preserve MyRebIndex(nMax)
                    ReDim Preserve Nrebars(nMax)
                End If
            End If
        End Sub
        Public Sub GenerateReinforcementOptionStrings(ByRef MyArea As Double(), ByRef Nbars As Integer(), ByRef RebIndex As Integer(), ByRef MyI As ProjectInformation, ByRef MyDesList As String())
            ' Builds one display line per option in the current array order, so a position chosen
            ' in the dialog maps back to the same position in the sorted arrays. MyDesList is
            ' replaced, not appended to.
            Dim n As Integer = MyArea.GetUpperBound(0)
            ReDim MyDesList(n)
            Dim I As Integer
            For I = 0 To n
                MyDesList(I) = GenerateSimpleReinformentOptionString(MyArea(I), Nbars(I), MOD_3D_Project.Rebars(RebIndex(I)), MyI)
            Next
        End Sub
        ''' <summary>
        ''' Formats one option as the placed area rounded to RoundA decimals with its area unit,
        ''' padded on the right to Code_EC2_Finish characters so that shorter area texts line up,
        ''' followed by the bar count and bar name.
        ''' </summary>
        Public Function GenerateSimpleReinformentOptionString(ByRef MyArea As Double, ByRef Nbars As Integer, ByRef R As Rebar, ByRef MyI As ProjectInformation) As String
            Dim Mydes As String = ""
            Mydes = ("Asteel= " & Math.Round(MyArea, MyI.RoundA) & " " & MyI.UnitA)
            ' If the area text is already at least that wide, PadRight returns it unchanged and
            ' the columns no longer align.
            Mydes = Mydes.PadRight(Code_EC2_Finish)
            Mydes += ": Reinforcement= " & Nbars & " " & R.Name & " bars"
            Return Mydes
        End Function
#End Region
    End Class
End Module
