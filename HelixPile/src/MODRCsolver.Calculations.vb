' Chooses longitudinal reinforcement for a concrete section by checking factored load cases on a
' working copy of the section, then letting the user pick from ranked bar layouts. The single
' function first filters the project rebar catalog by size standard and diameter range. It then
' gets the required steel area for each load case through ConcreteSectionDirect_Calculate_As_req
' and turns the governing area into bar options with ReturnRequiredBarsAreaList,
' SortReinforcementOptionsList and GenerateReinforcementOptionStrings. Type 4 sections get one
' circular layer, while other sections get separate top and bottom lists split by the sign of the
' moment. The caller's section is written only after the user confirms a choice in
' FRM_OptimizeSlabsSelect, and the Boolean result reports whether any layer was assigned.
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_ConcreteElements
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_Materials

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver


        ''' <summary>
        ''' Returns True only when at least one layer of MyS received a user-chosen bar. It returns
        ''' False when no catalog bar passes the filters, a load case fails, the dialog is dismissed
        ''' or no option is picked. MyL and MyFS are parallel arrays: MyFS(i) scales both the moment
        ''' and the axial force of MyL(i), so MyFS must be at least as long as MyL.
        ''' </summary>
        Public Function OptimizeConcreteSection(ByRef MyS As ConcreteSection, ByRef IsCircularB As Boolean,
                                                ByRef MyC As ConcreteCode, ByRef CodeIndex As Integer, ByRef ExamineSeismicB As Boolean, ByRef MyI As ProjectInformation,
                                                ByRef L As Double, ByRef IncludeWeight As Boolean, ByRef MyFS() As Double, ByRef MyL() As BeamLoad,
                                                ByRef MinReb As Double, ByRef MaxReb As Double,
                                                ByRef MREB() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef UserFormTitle As String,
                                                ByRef MySizeStandard As Integer, ByRef OptCheckStirrupsNo As Boolean, ByRef OptForceMinBars As Boolean, ByRef MinNoBars As Integer,
                                                Optional ByVal MaxNumberOfBars As Integer = -1, Optional ByVal AdditionalAmin As Double = -1, Optional ByVal IgnoreMinReinforcent As Boolean = False) As Boolean

            Dim i, j, k As Integer
            Dim TempXmlResults As MyXML_Result
            Dim SL As PointLoading
            Dim Wst As Double

            Dim SelectedRebarIndexesB() As Integer
            Dim SelectedRebarIndexesT() As Integer
            Dim NoBarsSelectedT() As Integer
            Dim NoBarsSelectedB() As Integer
            Dim NoBarsStrings() As String
            Dim NoBarsStringsT() As String
            Dim NoBarsStringsB() As String
            Dim CmbT As Integer
            Dim CmbB As Integer

            Dim MaxAsreq As Double = 0
            ' MaxAsthr keeps the Double default of 0, like MaxAsreq, so each face maximum starts
            ' from zero.
            Dim MaxAsthr As Double

            Dim LC_As_GEOM_req_T() As Double
            Dim LC_As_GEOM_req_B() As Double

            ' There is one slot per load case; an empty MyL gives NoLoads = -1 and zero-length
            ' arrays, so the load loops below do nothing.
            Dim NoLoads As Integer = MyL.Length - 1

            Dim AsreqT As Double() = New Double(NoLoads) {}
            Dim AsreqB As Double() = New Double(NoLoads) {}
            Dim IsTens As Boolean() = New Boolean(NoLoads) {}
            Dim IsTensB As Boolean() = New Boolean(NoLoads) {}
            Dim GeometrySelectionStringList As String() = New String(NoLoads) {}
            Dim GeometrySelectionStringListB As String() = New String(NoLoads) {}
            Dim OUT_msg As String() = New String(NoLoads) {}

            ' UseStart counts accepted catalog bars starting from -1, so it ends at count minus
            ' one and stays -1 when no bar qualifies; that value gates all the work below.
            Dim UseStart As Integer = -1
            Dim iMax As Integer = MyS.RStop(0).N
            Dim MinIndRebarStart As Integer = -1
            ' The sentinel is larger than any expected diameter, so the first accepted bar
            ' replaces it. MinIndRebarStart ends at the smallest accepted diameter, and on ties at
            ' the first one found, because the comparison is strict.
            Dim MinD As Double = 100000.0#
            Dim AllowMesh = False


            Dim MinST As Double = MinReb
            Dim MaxST As Double = MaxReb

            If IsCircularB = False Then
                For j = 0 To Rebars.GetUpperBound(0)
                    Dim TestB As Boolean = True
                    If AllowMesh = False AndAlso Rebars(j).IsMesh Then TestB = False
                    ' A bar qualifies when it is not a mesh, its diameter lies within
                    ' MinReb..MaxReb and its standard matches. MySizeStandard = 0 accepts any
                    ' standard, equal standards match, and the Math.Min test also accepts a pair
                    ' whose smaller value is 2, e.g. bar standard 2 with requested standard 3.
                    If TestB AndAlso (MySizeStandard = 0 Or MOD_3D_Project.Rebars(j).Standard = MySizeStandard Or Math.Min(MOD_3D_Project.Rebars(j).Standard, MySizeStandard) = 2) AndAlso MOD_3D_Project.Rebars(j).D >= MinST And MOD_3D_Project.Rebars(j).D <= MaxST Then
                        If MOD_3D_Project.Rebars(j).D >= MinReb And MOD_3D_Project.Rebars(j).D <= MaxReb Then
                            UseStart += 1
                            If MOD_3D_Project.Rebars(j).D < MinD Then
                                MinD = MOD_3D_Project.Rebars(j).D
                                MinIndRebarStart = j
                            End If
                        End If
                    End If
                Next
            Else
                For k = 0 To Rebars.GetUpperBound(0)
                    Dim TestB As Boolean = True
                    If AllowMesh = False AndAlso Rebars(k).IsMesh Then TestB = False
                    ' This applies the same filter as the other branch, checked directly against
                    ' MinReb and MaxReb.
                    If TestB AndAlso (MOD_3D_Project.Rebars(k).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_3D_Project.Rebars(k).Standard, MySizeStandard) = 2) AndAlso MOD_3D_Project.Rebars(k).D >= MinReb And MOD_3D_Project.Rebars(k).D <= MaxReb Then
                        UseStart += 1
                        If MOD_3D_Project.Rebars(k).D < MinD Then
                            MinD = MOD_3D_Project.Rebars(k).D
                            MinIndRebarStart = k
                        End If
                    End If
                Next
            End If


            'select ptposible bar:
            If UseStart >= 0 Then
                NoLoads = MyL.GetUpperBound(0)

                Dim GeneralRCsection As ConcreteSection
                Dim Verificare As Boolean

                Dim Torig As Double
                Dim CalcTFlagB As Boolean

                ' Load cases are evaluated on a copy, so MyS stays unchanged unless the user later
                ' accepts an option.
                GeneralRCsection = New ConcreteSection(0)
                MyS.Copy(GeneralRCsection)
                ' Both layers of the copy take the smallest qualifying bar, so every As
                ' requirement below is computed with that bar's area, diameter and name.
                GeneralRCsection.RSbot(0).R.Ast = Rebars(MinIndRebarStart).Ast
                GeneralRCsection.RSbot(0).R.D = Rebars(MinIndRebarStart).D
                GeneralRCsection.RSbot(0).R.Name = Rebars(MinIndRebarStart).Name
                GeneralRCsection.RStop(0).R.Ast = Rebars(MinIndRebarStart).Ast
                GeneralRCsection.RStop(0).R.D = Rebars(MinIndRebarStart).D
                GeneralRCsection.RStop(0).R.Name = Rebars(MinIndRebarStart).Name

                Torig = MyS.W
                ' Wst stays 0 when IncludeWeight is False, so the moments below are then just the
                ' factored applied moments.
                If IncludeWeight Then
                    Wst = W_Slab(MyS, MyI.UnitSystem, MyI, MCONC(MyS.ConcMatIndex).g)
                    ' This turns the self-weight load into a midspan moment as w·L²/8; for
                    ' example, w = 2 and L = 4 give 2 × 16 / 8 = 4.
                    Wst = Wst * L ^ 2 / 8
                End If


                If IsCircularB Then
                    j = 0
                    iMax = Math.Max(iMax, 6)
                End If

                ' Type 4 is handled as a circular solid pile with one bar layer stored in
                ' RStop(0); the Else path handles sections with separate top and bottom layers.
                If MyS.Type = 4 Then
                    Verificare = True

                    For i = 0 To NoLoads
                        TempXmlResults = New MyXML_Result
                        SL = New PointLoading
                        ' The moment sign is dropped and the self-weight moment added before
                        ' factoring: Mx = -10, Wst = 4 and MyFS = 1.35 give (10 + 4) × 1.35 =
                        ' 18.9.
                        SL.Mxx = (System.Math.Abs(MyL(i).Mx) + Wst) * MyFS(i)
                        SL.N = MyL(i).P * MyFS(i)

                        'run axial loadings for circular solid section:
                        CalcTFlagB = True
                        ' The call fills OUT_msg(i), GeometrySelectionStringList(i) and AsreqT(i);
                        ' a False return marks the load case as not satisfiable. Only this
                        ' circular path passes IgnoreMinReinforcent through, while the other path
                        ' always passes False.
                        IsTens(i) = ConcreteSectionDirect_Calculate_As_req(GeneralRCsection, OUT_msg(i), MyI, ConcreteCodes(CodeIndex), SL, TempXmlResults,
                                                                           OptCheckStirrupsNo, CalcTFlagB, GeometrySelectionStringList(i), AsreqT(i), CodeIndex, MREB, MCONC, MyI, False, AdditionalAmin, IgnoreMinReinforcent)
                        If IsTens(i) = False Then
                            Verificare = False
                        Else
                            MaxAsreq = Math.Max(MaxAsreq, AsreqT(i))
                        End If
                    Next

                    ' Bar options are offered only when every load case succeeded, and MaxAsreq,
                    ' the largest requirement among them, governs the options.
                    If Verificare Then
                        Dim Step1 As Double = 3
                        ' Step1 is the bar pitch used to cap the bar count: 3 for UnitSystem 0 or
                        ' 1, otherwise 0.09 scaled by ConvLD.
                        If MyI.UnitSystem > 1 Then Step1 = MyI.ConvLD * 0.09
                        ' Bars are spaced around a circle of diameter H minus twice the cover. H =
                        ' 60, C = 5 and Step1 = 3 give 50 × π / 3 ≈ 52.4, stored as the Integer
                        ' 52. In the circular case this cap is passed where the other path passes
                        ' MaxNumberOfBars.
                        Dim MaxNoBarsInsec As Integer = ((MyS.H - MyS.RStop(0).C * 2) * Math.PI) / Step1
                        CalcTFlagB = True

                        'get top reinforced bars
                        ReturnRequiredBarsAreaList(MaxAsreq, CalcTFlagB, MySizeStandard, MinST, MaxST, MinReb, MaxReb, LC_As_GEOM_req_T, SelectedRebarIndexesT, NoBarsSelectedT, 6, OptForceMinBars, MinNoBars, MaxNoBarsInsec, True)

                        SortReinforcementOptionsList(SelectedRebarIndexesT, LC_As_GEOM_req_T, NoBarsSelectedT, 10) 'sort values ascending order before output

                        GenerateReinforcementOptionStrings(LC_As_GEOM_req_T, NoBarsSelectedT, SelectedRebarIndexesT, MyI, NoBarsStrings)

                        Dim Popup As New FRM_OptimizeSlabsSelect(NoBarsStrings, "Select circular steel reinforcement for concrete pile:", " ")
                        ' A negative MyVAL means nothing was picked, which leaves MyS unchanged
                        ' and the result False.
                        CmbT = Popup.MyVAL
                        If CmbT >= 0 Then
                            MyS.RStop(0).R.Ast = Rebars(SelectedRebarIndexesT(CmbT)).Ast
                            MyS.RStop(0).R.D = Rebars(SelectedRebarIndexesT(CmbT)).D
                            MyS.RStop(0).R.Name = Rebars(SelectedRebarIndexesT(CmbT)).Name
                            MyS.RStop(0).R.Standard = Rebars(SelectedRebarIndexesT(CmbT)).Standard
                            ' Only RStop(0) is written for the circular layout; RSbot keeps its
                            ' previous bar.
                            MyS.RStop(0).N = NoBarsSelectedT(CmbT)
                            OptimizeConcreteSection = True
                        End If
                    End If

                Else

                    ' A CheckTension flag becomes False when any load case on that face fails. A
                    ' CheckCompression flag records whether any load case was evaluated on that
                    ' face at all.
                    Dim CheckTensionT As Boolean = True
                    Dim CheckTensionB As Boolean = True
                    Dim CheckCompressionT As Boolean = False
                    Dim CheckCompressionB As Boolean = False

                    'get reqired area for all loads:

                    For i = 0 To NoLoads
                        TempXmlResults = New MyXML_Result
                        SL = New PointLoading

                        ' Negative moments are designed on the top face with CalcTFlagB True; zero
                        ' or positive moments go to the bottom face with CalcTFlagB False. Each
                        ' face has its own result arrays and maximum.
                        If MyL(i).Mx < 0 Then
                            SL.Mxx = (System.Math.Abs(MyL(i).Mx) + Wst) * MyFS(i)
                            SL.N = MyL(i).P * MyFS(i)
                            CalcTFlagB = True
                            IsTens(i) = ConcreteSectionDirect_Calculate_As_req(GeneralRCsection, OUT_msg(i), MyI, ConcreteCodes(CodeIndex), SL, TempXmlResults,
                                                                               OptCheckStirrupsNo, CalcTFlagB, GeometrySelectionStringList(i), AsreqT(i), CodeIndex, MREB, MCONC, MyI, False, AdditionalAmin, False)
                            CheckCompressionT = True
                            If IsTens(i) = False Then
                                CheckTensionT = False
                            Else
                                MaxAsreq = Math.Max(MaxAsreq, AsreqT(i))

                            End If
                        Else
                            SL.Mxx = (System.Math.Abs(MyL(i).Mx) + Wst) * MyFS(i)
                            SL.N = MyL(i).P * MyFS(i)
                            CalcTFlagB = False
                            IsTensB(i) = ConcreteSectionDirect_Calculate_As_req(GeneralRCsection, OUT_msg(i), MyI, ConcreteCodes(CodeIndex), SL, TempXmlResults,
                                                                                OptCheckStirrupsNo, CalcTFlagB, GeometrySelectionStringListB(i), AsreqB(i), CodeIndex, MREB, MCONC, MyI, False, AdditionalAmin, False)

                            CheckCompressionB = True
                            If IsTensB(i) = False Then
                                CheckTensionB = False
                            Else
                                MaxAsthr = Math.Max(MaxAsthr, AsreqB(i))

                            End If
                        End If
                    Next

                    ' Options are offered only when neither face had a failing load case.
                    If CheckTensionB = True And CheckTensionT = True Then
                        ' A face that had load cases uses its governing area directly, while a
                        ' face with none gets its area from a nominal check.
                        If CheckCompressionT = True Then
                            CalcTFlagB = False
                            ReturnRequiredBarsAreaList(MaxAsreq, CalcTFlagB, MySizeStandard, MinST, MaxST, MinReb, MaxReb, LC_As_GEOM_req_T, SelectedRebarIndexesT, NoBarsSelectedT, 6, OptForceMinBars, MinNoBars, MaxNumberOfBars, True)
                        Else
                            ' The face with no load cases is checked under a nominal factored
                            ' moment of 2 × MyFS(0) plus the axial force of the first load case.
                            ' This reuses the last PointLoading object created in the loop.
                            i = 0
                            SL.Mxx = (2) * MyFS(i)
                            SL.N = MyL(i).P * MyFS(i)
                            CalcTFlagB = True
                            IsTens(i) = ConcreteSectionDirect_Calculate_As_req(GeneralRCsection, OUT_msg(i), MyI, ConcreteCodes(CodeIndex), SL, TempXmlResults,
                                                                               OptCheckStirrupsNo, CalcTFlagB, GeometrySelectionStringList(i), AsreqT(i), CodeIndex, MREB, MCONC, MyI, False, AdditionalAmin, False)
                            If IsTens(i) = False Then
                                CheckTensionT = False
                            Else
                                MaxAsreq = Math.Max(MaxAsreq, AsreqT(i))
                            End If
                            ' A failing nominal check leaves through GetOut with the default False
                            ' result and MyS untouched.
                            If CheckTensionT = False Then GoTo GetOUT
                            CalcTFlagB = False
                            ReturnRequiredBarsAreaList(MaxAsreq, CalcTFlagB, MySizeStandard, MinST, MaxST, MinReb, MaxReb, LC_As_GEOM_req_T, SelectedRebarIndexesT, NoBarsSelectedT, 6, OptForceMinBars, MinNoBars, MaxNumberOfBars, True)
                        End If

                        ' This repeats the same rule for the bottom face, using MaxAsthr and the
                        ' bottom result arrays.
                        If CheckCompressionB = True Then
                            CalcTFlagB = False
                            ReturnRequiredBarsAreaList(MaxAsthr, CalcTFlagB, MySizeStandard, MinST, MaxST, MinReb, MaxReb, LC_As_GEOM_req_B, SelectedRebarIndexesB, NoBarsSelectedB, 6, OptForceMinBars, MinNoBars, MaxNumberOfBars, True)
                        Else
                            i = 0
                            SL.Mxx = (2) * MyFS(i)
                            SL.N = MyL(i).P * MyFS(i)
                            CalcTFlagB = False
                            IsTensB(i) = ConcreteSectionDirect_Calculate_As_req(GeneralRCsection, OUT_msg(i), MyI, ConcreteCodes(CodeIndex), SL, TempXmlResults,
                                                                                OptCheckStirrupsNo, CalcTFlagB, GeometrySelectionStringListB(i), AsreqB(i), CodeIndex, MREB, MCONC, MyI, False, AdditionalAmin, False)
                            If IsTensB(i) = False Then
                                CheckTensionB = False
                            Else
                                MaxAsthr = Math.Max(MaxAsthr, AsreqB(i))
                            End If
                            If CheckTensionB = False Then GoTo GetOUT
                            CalcTFlagB = False
                            ReturnRequiredBarsAreaList(MaxAsthr, CalcTFlagB, MySizeStandard, MinST, MaxST, MinReb, MaxReb, LC_As_GEOM_req_B, SelectedRebarIndexesB, NoBarsSelectedB, 6, OptForceMinBars, MinNoBars, MaxNumberOfBars, True)

                        End If


                        ' The two lists are sorted and rendered independently, so CmbT and CmbB
                        ' each index their own list.
                        SortReinforcementOptionsList(SelectedRebarIndexesT, LC_As_GEOM_req_T, NoBarsSelectedT, 10) 'sort values ascending order before output
                        SortReinforcementOptionsList(SelectedRebarIndexesB, LC_As_GEOM_req_B, NoBarsSelectedB, 10) 'sort values ascending order before output

                        GenerateReinforcementOptionStrings(LC_As_GEOM_req_T, NoBarsSelectedT, SelectedRebarIndexesT, MyI, NoBarsStringsT)
                        GenerateReinforcementOptionStrings(LC_As_GEOM_req_B, NoBarsSelectedB, SelectedRebarIndexesB, MyI, NoBarsStringsB)

                        Dim StrSecG As String
                        ' The dialog title shows the flange width Bf rounded to RoundDX decimals,
                        ' followed by the length unit.
                        StrSecG = System.Math.Round(GeneralRCsection.Bf, MyI.RoundDX) & MyI.UnitD

                        Dim Popup As FRM_OptimizeSlabsSelect
                        Dim Uforma As String = "Select reinforcement for concrete member over:" & StrSecG
                        If UserFormTitle <> "" Then
                            Uforma = UserFormTitle & " over: " & StrSecG
                        End If

                        ' The dialog shows the top and bottom option lists side by side and
                        ' returns one index per list, in MyVAL and MyVAL2.
                        Popup = New FRM_OptimizeSlabsSelect(NoBarsStringsT, Uforma, "Top reinforcement (or left side)", 0, NoBarsStringsB, "Bottom reinforcement (or right side)", 0)

                        ' GetValsB is False when the dialog was not confirmed; the function then
                        ' returns False without touching MyS.
                        If Popup.GetValsB Then

                            CmbT = Popup.MyVAL
                            CmbB = Popup.MyVAL2


                            ' Each face is applied independently, so the result is True if either
                            ' index is valid.
                            If CmbT >= 0 Then
                                MyS.RStop(0).R.Ast = Rebars(SelectedRebarIndexesT(CmbT)).Ast
                                MyS.RStop(0).R.D = Rebars(SelectedRebarIndexesT(CmbT)).D
                                MyS.RStop(0).R.Name = Rebars(SelectedRebarIndexesT(CmbT)).Name
                                MyS.RStop(0).R.Standard = Rebars(SelectedRebarIndexesT(CmbT)).Standard
                                MyS.RStop(0).N = NoBarsSelectedT(CmbT)
                                OptimizeConcreteSection = True
                            End If

                            If CmbB >= 0 Then
                                MyS.RSbot(0).R.Ast = Rebars(SelectedRebarIndexesB(CmbB)).Ast
                                MyS.RSbot(0).R.D = Rebars(SelectedRebarIndexesB(CmbB)).D
                                MyS.RSbot(0).R.Name = Rebars(SelectedRebarIndexesB(CmbB)).Name
                                MyS.RSbot(0).R.Standard = Rebars(SelectedRebarIndexesB(CmbB)).Standard
                                MyS.RSbot(0).N = NoBarsSelectedB(CmbB)
                                OptimizeConcreteSection = True
                            End If

                        Else
                            ' This is the only explicit Return in the function; every other path
                            ' ends at GetOut.
                            Return False
                        End If

                    End If
                End If
            End If
' This point is reached by falling through or by GoTo, and the result keeps whatever was assigned,
' False by default.
GetOut:

        End Function

    End Class
End Module
