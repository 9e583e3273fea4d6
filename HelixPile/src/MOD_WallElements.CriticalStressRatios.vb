' Folds per-stage wall element results into critical values for display, builds stage-tree text
' for changes in element activity, splits a base wall's moments, shears and axial forces among the
' wall elements that share its elevations, scales stored element results, and picks critical
' design points. Every Return_Critical method follows one pattern: take one stage or every stage,
' walk the elements attached to wall index Windex, and fold each active stage's value into the
' caller's MyVAL by Max or Min, so the caller's seed value takes part in the result.
' DistributeBaseWallMomentsToElements reads the base wall's unscaled results for stage MyN, writes
' shares into each element, and only then scales the base wall's own results.
' Redesign_WallElement_DetCritical reads element moments, axial forces and multipliers that must
' already be filled for each active stage.
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_NL
Imports HelixPile.MOD_DesignSection

Partial Module MOD_WallElements
    Partial Class WallElement
        ''' <summary>
        ''' Shears are divided by the section's S for the stage unless OptionActualValues is set, in
        ''' which case the divisor is 1. ValueType -1 folds the most negative shear with Min, 0
        ''' folds the largest magnitude of either sign with Max, and 1 folds the largest positive
        ''' shear with Max. Any other ValueType leaves MyVAL unchanged. Example: S = 2 and VminST(K)
        ''' = -10 give -5 for ValueType -1, so a seed of 0 becomes -5.
        ''' </summary>
        Public Sub Return_CriticalShearLine(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef ValueType As Integer, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean, ByRef Option_ShowCapacity As Boolean, ByRef OptionActualValues As Boolean, ByRef WallSections() As Wall)
            Dim K As Integer
            Dim KSForm As Double
            Dim StartStep As Integer
            Dim stopStep As Integer
            ' By default only stage MyN is scanned. With OptionAllStagesB the range becomes every
            ' stage index of the first element's IsActive array, so W must be non-empty then, and
            ' every element is read over that same stage count.
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            Select Case ValueType
                Case -1 'minimum
                    For i = 0 To W.Count - 1
                        If W(i).WallIndex = Windex Then
                            For K = StartStep To stopStep
                                If W(i).IsActive(K) Then
                                    ' The divisor comes from the section assigned to this element
                                    ' at stage K, so it can change from stage to stage.
                                    KSForm = WallSections(W(i).WallProperty(K)).S
                                    If OptionActualValues Then KSForm = 1.0
                                    MyVAL = Math.Min(W(i).VminST(K) / KSForm, MyVAL)
                                    ' In the minimum case the envelope term is gated by the
                                    ' OptionShow_Envelopes argument, while the other two cases
                                    ' read the Show_Envelopes flag.
                                    If OptionShow_Envelopes Then MyVAL = Math.Min(MyVAL, W(i).VmaxN / KSForm)
                                    If Option_ShowGlobalEnvelopes Then MyVAL = Math.Min(MyVAL, W(i).VminGlobal / KSForm)
                                    ' The left capacity is negated so that it compares on the same
                                    ' negative side as the minimum shears. For example, VultL = 40
                                    ' with S = 1 contributes -40.
                                    If Show_CapacityV Then MyVAL = Math.Min(MyVAL, -W(i).VultL(0, K) / KSForm)
                                End If
                            Next K
                        End If
                    Next i
                Case 0
                    For i = 0 To W.Count - 1
                        If W(i).WallIndex = Windex Then
                            For K = StartStep To stopStep
                                If W(i).IsActive(K) Then
                                    KSForm = WallSections(W(i).WallProperty(K)).S
                                    If OptionActualValues Then KSForm = 1.0
                                    ' Both the minimum and the maximum shear enter as magnitudes,
                                    ' so this case yields the largest shear regardless of sign.
                                    MyVAL = Math.Max(Math.Abs(W(i).VminST(K)) / KSForm, MyVAL)
                                    MyVAL = Math.Max(Math.Abs(W(i).VmaxST(K)) / KSForm, MyVAL)
                                    If Show_Envelopes Then
                                        MyVAL = Math.Max(MyVAL, W(i).VmaxP / KSForm)
                                        MyVAL = Math.Max(MyVAL, Math.Abs(W(i).VmaxN) / KSForm)
                                    End If
                                    If Show_GlobalEnvelopes Then
                                        MyVAL = Math.Max(MyVAL, W(i).VmaxGlobal / KSForm)
                                        MyVAL = Math.Max(MyVAL, Math.Abs(W(i).VminGlobal) / KSForm)
                                    End If
                                    If Show_CapacityV Then
                                        ' Both capacities enter unsigned here, so they can raise
                                        ' the result above every computed shear.
                                        MyVAL = Math.Max(MyVAL, W(i).VultL(0, K) / KSForm)
                                        MyVAL = Math.Max(MyVAL, W(i).VultR(0, K) / KSForm)
                                    End If
                                End If
                            Next K
                        End If
                    Next i
                Case 1
                    For i = 0 To W.Count - 1
                        If W(i).WallIndex = Windex Then
                            For K = StartStep To stopStep
                                If W(i).IsActive(K) Then
                                    KSForm = WallSections(W(i).WallProperty(K)).S
                                    If OptionActualValues Then KSForm = 1.0
                                    ' Only positive-side values are folded here: VmaxST, the
                                    ' positive envelope VmaxP, the global maximum and the right
                                    ' capacity VultR.
                                    MyVAL = Math.Max(W(i).VmaxST(K) / KSForm, MyVAL)
                                    If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).VmaxP / KSForm)
                                    If Show_GlobalEnvelopes Then MyVAL = Math.Max(MyVAL, W(i).VmaxGlobal / KSForm)
                                    If Show_CapacityV Then MyVAL = Math.Max(MyVAL, W(i).VultR(0, K) / KSForm)
                                End If
                            Next K
                        End If
                    Next i
            End Select
        End Sub

        ''' <summary>
        ''' Folds the largest stress-ratio magnitude STRmaxST over the chosen stages of elements on
        ''' wall Windex into MyVAL. When Show_Envelopes is set it also folds the element envelope
        ''' STRmax, which is taken signed rather than as a magnitude.
        ''' </summary>
        Public Sub Return_CriticalStressRatio(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean)
            Dim K As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For K = StartStep To stopStep
                        If W(i).IsActive(K) Then
                            MyVAL = Math.Max(Math.Abs(W(i).STRmaxST(K)), MyVAL)
                            ' The envelope term does not depend on K, so reading it on every
                            ' active stage gives the same result as reading it once, because Max
                            ' is idempotent.
                            If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).STRmax)
                        End If
                    Next K
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Same fold as Return_CriticalStressRatio, using the moment ratio array STRmaxMST and its
        ''' envelope STRmaxM.
        ''' </summary>
        Public Sub Return_CriticalStressRatioM(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean)
            Dim K As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For K = StartStep To stopStep
                        If W(i).IsActive(K) Then
                            MyVAL = Math.Max(Math.Abs(W(i).STRmaxMST(K)), MyVAL)
                            If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).STRmaxM)
                        End If
                    Next K
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Same fold as Return_CriticalStressRatio, using the shear ratio array STRmaxVST and its
        ''' envelope STRmaxV.
        ''' </summary>
        Public Sub Return_CriticalStressRatioV(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean, ByRef Option_ShowGlobalEnvelopes As Boolean)
            Dim K As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For K = StartStep To stopStep
                        If W(i).IsActive(K) Then
                            MyVAL = Math.Max(Math.Abs(W(i).STRmaxVST(K)), MyVAL)
                            If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).STRmaxV)
                        End If
                    Next K
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Works like the stress ratio folds, but a stage also needs ServiceStressesExistB set.
        ''' Stages without service stresses therefore leave MyVAL untouched even when the element is
        ''' active, and if no stage has them, MyVAL keeps its seed.
        ''' </summary>
        Public Sub Return_CriticalStressRatioFIC(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean)
            Dim c As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For c = StartStep To stopStep
                        If W(i).IsActive(c) Then
                            If W(i).ServiceStressesExistB(c) Then
                                MyVAL = Math.Max(Math.Abs(W(i).FICmaxST(c)), MyVAL)
                                If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).FICmaxENV)
                            End If
                        End If
                    Next c
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Same service-stress gated fold as Return_CriticalStressRatioFIC, using FISmaxST and the
        ''' envelope FISmaxENV.
        ''' </summary>
        Public Sub Return_CriticalStressRatioFIS(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean)
            Dim c As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For c = StartStep To stopStep
                        If W(i).IsActive(c) Then
                            If W(i).ServiceStressesExistB(c) Then
                                MyVAL = Math.Max(Math.Abs(W(i).FISmaxST(c)), MyVAL)
                                If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).FISmaxENV)
                            End If
                        End If
                    Next c
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Folds the largest hoop magnitude HoopMax over the chosen active stages, plus the signed
        ''' envelope HoopMaxALL when Show_Envelopes is set.
        ''' </summary>
        Public Sub Return_CriticalHoopMax(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean)
            Dim K As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For K = StartStep To stopStep
                        If W(i).IsActive(K) Then
                            MyVAL = Math.Max(Math.Abs(W(i).HoopMax(K)), MyVAL)
                            If Show_Envelopes Then MyVAL = Math.Max(MyVAL, W(i).HoopMaxALL)
                        End If
                    Next K
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Folds the smallest hoop magnitude with Min, so the caller's seed acts as an upper bound.
        ''' A seed of 0 leaves MyVAL at 0 unless HoopMinALL is negative, while a large seed lets the
        ''' smallest magnitude come through. The envelope HoopMinALL enters signed.
        ''' </summary>
        Public Sub Return_CriticalHoopMin(ByRef MyVAL As Double, ByRef W As List(Of WallElement), ByRef MyN As Integer, ByRef OptionAllStagesB As Boolean, ByRef Windex As Integer, ByRef OptionShow_Envelopes As Boolean)
            Dim K As Integer
            Dim StartStep As Integer
            Dim stopStep As Integer
            StartStep = MyN
            stopStep = MyN
            If OptionAllStagesB Then
                StartStep = 0
                stopStep = W(0).IsActive.GetUpperBound(0)
            End If
            For i = 0 To W.Count - 1
                If W(i).WallIndex = Windex Then
                    For K = StartStep To stopStep
                        If W(i).IsActive(K) Then
                            MyVAL = Math.Min(Math.Abs(W(i).HoopMin(K)), MyVAL)
                            If Show_Envelopes Then MyVAL = Math.Min(MyVAL, W(i).HoopMinALL)
                        End If
                    Next K
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Returns the stage-tree line for this element at stage i1; i selects the design section
        ''' in DS, and i6 is the element number shown in the text. At stage 0 an active element is
        ''' reported as added. At later stages the text reports an add or a remove when IsActive
        ''' flips between i1-1 and i1, or a section change when the element stays active and
        ''' WallProperty differs. When no event applies, the function result is never assigned, so
        ''' the caller gets Nothing.
        ''' </summary>
        Public Function Get_StageTreeText(ByRef i As Integer, ByRef i1 As Integer, ByRef i6 As Integer, ByRef DS() As DesignSection, ByRef WallSections() As Wall) As String
            Dim stageSTRING As String
            If i1 = 0 Then
                ' At stage 0, activity is read through DS(i).WallElements(i6) rather than Me,
                ' while the name and section come from Me, so i and i6 are expected to point at
                ' this same element.
                If DS(i).WallElements(i6).IsActive(i1) Then
                    stageSTRING = "ADD Wall element: " & i6 & ": " & Name & " , wall section: " & WallSections(WallProperty(i1)).Name
                    ' WallIndex 0 appends the left wall name from Staging(0) and 1 appends the
                    ' right wall name from Staging(1). A value of -1, or any other index, leaves
                    ' the text without a wall suffix.
                    Select Case WallIndex
                        Case Is = -1
                        Case Is = 0
                            stageSTRING = stageSTRING & " to left wall : " & DS(i).Staging(0).MyWall.Name & " "
                        Case Is = 1
                            stageSTRING = stageSTRING & " to right wall: " & DS(i).Staging(1).MyWall.Name & " "
                        Case Else
                    End Select
                Else
                End If
            Else
                stageSTRING = ""
                ' Stage i1 is compared with i1-1, which is valid only because this branch runs
                ' when i1 is not 0.
                If IsActive(i1) <> IsActive(i1 - 1) Then
                    If IsActive(i1) Then
                        stageSTRING = "ADD Wall element: " & i6 & ": " & Name & " , wall section: " & WallSections(WallProperty(i1)).Name
                        Select Case WallIndex
                            Case Is = -1
                            Case Is = 0
                                stageSTRING = stageSTRING & " to left wall : " & DS(i).Staging(0).MyWall.Name & " "
                            Case Is = 1
                                stageSTRING = stageSTRING & " to right wall: " & DS(i).Staging(1).MyWall.Name & " "
                            Case Else
                        End Select
                    Else
                        stageSTRING = "REMOVE wall element: " & i6 & ": " & Name
                        Select Case WallIndex
                            Case Is = -1
                            Case Is = 0
                                stageSTRING = stageSTRING & " from left wall"
                            Case Is = 1
                                stageSTRING = stageSTRING & " from right wall"
                            Case Else
                        End Select
                    End If
                Else
                    If IsActive(i1) Then
                        ' A section swap is reported only when the element is active on both
                        ' stages. A change made while the element was inactive shows up only as
                        ' the section named in the next ADD line.
                        If WallProperty(i1) <> WallProperty(i1 - 1) Then
                            stageSTRING = "Wall element: " & i6 & ": " & Name & " , wall section changed to: " & WallSections(WallProperty(i1)).Name
                            Select Case WallIndex
                                Case Is = -1
                                Case Is = 0
                                    stageSTRING = stageSTRING & " on left wall"
                                Case Is = 1
                                    stageSTRING = stageSTRING & " on right wall"
                            End Select
                        End If
                    End If
                End If
            End If
            ' In VB an unset string compares equal to an empty one, so both the empty text and the
            ' never-assigned stage-0 case skip this assignment.
            If stageSTRING <> "" Then Get_StageTreeText = stageSTRING
        End Function
        ''' <summary>
        ''' Splits the base wall results of stage MyN between the base wall and the wall elements on
        ''' wall Windex, in proportion to stiffness at each result node. For each node j it sums the
        ''' bending stiffness (material factor times thickness cubed over 12) and the axial
        ''' stiffness (factor times thickness) of every member covering that elevation, and each
        ''' member's share is its own stiffness over that sum. Element results are written from the
        ''' unscaled base results times the share times the ratio of S values, and only afterwards
        ''' are the base results scaled to their own share.
        ''' </summary>
        Public Sub DistributeBaseWallMomentsToElements(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef WEL As List(Of WallElement), ByRef WSEC() As Wall, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef OptionAdjustMoments As Boolean, ByRef OptionAdjustAxial As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim MomentAdjustmentFactor(,) As Double
            Dim AxialAdjustmentFactor(,) As Double
            Dim WEL_Is_Loaded(,) As Integer
            Dim MomentAdjustmentFactorSect() As Double
            Dim AxialAdjustmentFactorSect() As Double
            Dim Is_Loaded() As Integer
            Dim LeverArm_m() As Double
            Dim LeverArm_p() As Double
            Dim WT_c As Double
            Dim WT As Double
            Dim Ico As Double
            Dim LeverARM As Double
            Dim WI As Double
            Dim WS As Double
            Dim RebarSize As String
            Dim WEL_Eff_Pressure_m() As Double
            Dim WEL_Eff_WDTH() As Double
            Dim WEL_Eff_Ico() As Double
            Dim WEL_METHOD_sect_comp_codeX() As String
            Dim i, j As Integer
            Dim nWELs As Integer
            Dim nELs As Integer
            Dim Neff_cc As Integer
            Dim DEXREBTMP As String
            Dim STAGSTR As String = " "
            Dim Min1_MI_cc As Integer
            Dim d_temp01 As Double
            Dim TMPWALL As Wall
            Dim Ex As Exception
            'Set up and Initialize
            nWELs = WEL.Count - 1
            ' nELs is the last base wall result node. The factor tables are indexed by node and
            ' element so that every element can be checked at every base node.
            nELs = MyW.RES.EL.GetUpperBound(0)

            ReDim MomentAdjustmentFactor(0 To nELs, 0 To nWELs)
            ReDim AxialAdjustmentFactor(0 To nELs, 0 To nWELs)
            ReDim WEL_Is_Loaded(0 To nELs, 0 To nWELs)
            ReDim LeverArm_m(0 To nELs)
            ReDim LeverArm_p(0 To nELs)
            ReDim WEL_Eff_Pressure_m(0 To nWELs)
            ReDim WEL_Eff_WDTH(0 To nWELs)
            ReDim WEL_Eff_Ico(0 To nWELs)
            ReDim WEL_METHOD_sect_comp_codeX(0 To nWELs)
            ReDim MomentAdjustmentFactorSect(0 To nELs)
            ReDim AxialAdjustmentFactorSect(0 To nELs)
            ReDim Is_Loaded(0 To nELs)

            ' The base section is fetched, passed to the material call, and fetched again before
            ' the thickness call, so PAR_GEN_WALL_TH sees whatever GetWallSection returns after
            ' the material call.
            TMPWALL = DS.GetWallSection(Windex, P3)

            ' WT_c has no other assignment in this method, so the base wall's stiffness terms
            ' below depend on the value this call leaves in it.
            Call WINPARA_SetDefaultWallMaterial(TMPWALL, Windex, RebarSize, WT_c, P3.Concrete, P3.Steel, DS.ShapeType, P3.Timber, P3.RebarSteel)

            TMPWALL = DS.GetWallSection(Windex, P3)

            WT = PAR_GEN_WALL_TH(TMPWALL, WT_c, MyI.UnitSystem, MyI, DEXREBTMP, STAGSTR, False, DS.ShapeType, DS.Staging(Windex).MyWall, P3, DS.IgnoreWallHoopAction)
            ' Ico is the second moment of area of a rectangle of unit width and thickness WT. For
            ' example, WT = 0.6 gives 0.216 / 12 = 0.018.
            Ico = WT ^ 3 / 12

            ' Section properties are prepared for every element active at stage MyN on either
            ' wall, but only those with WallIndex = Windex are used afterwards. WEL_Eff_Pressure_m
            ' takes the argument position that WT_c had in the base wall call and is used the same
            ' way, as the element's material factor.
            For i = 0 To nWELs
                If WEL(i).IsActive(MyN) Then
                    Call WINPARA_SetDefaultWallMaterial(WSEC(WEL(i).WallProperty(MyN)), Windex, WEL_METHOD_sect_comp_codeX(i), WEL_Eff_Pressure_m(i), P3.Concrete, P3.Steel, DS.ShapeType, P3.Timber, P3.RebarSteel)

                    WEL_Eff_WDTH(i) = PAR_GEN_WALL_TH(WSEC(WEL(i).WallProperty(MyN)), WEL_Eff_Pressure_m(i), MyI.UnitSystem, MyI, DEXREBTMP, STAGSTR, False, DS.ShapeType, DS.Staging(Windex).MyWall, P3, DS.IgnoreWallHoopAction)

                    WEL_Eff_Ico(i) = WEL_Eff_WDTH(i) ^ 3 / 12
                End If
            Next i

            For i = 0 To nWELs
                If WEL(i).IsActive(MyN) And WEL(i).WallIndex = Windex Then
                    ' Here LeverARM holds the element's bending stiffness and WS its axial
                    ' stiffness; neither is a length.
                    LeverARM = WEL_Eff_Pressure_m(i) * WEL_Eff_Ico(i)
                    WS = WEL_Eff_Pressure_m(i) * WEL_Eff_WDTH(i)
                    ' With EL listed from the top down, nodes at or below the element's Top
                    ' receive its stiffness, and the first node below its Bottom has that addition
                    ' undone, is marked unloaded and ends the scan. Example: EL = 10, 8, 6, 4 with
                    ' Top 8 and Bottom 6 loads nodes 1 and 2 only, while node 3 is added and then
                    ' removed.
                    For j = 0 To nELs
                        If MyW.RES.EL(j) <= WEL(i).Top Then
                            LeverArm_m(j) += LeverARM
                            LeverArm_p(j) += WS
                            'SET WALL ELEMENTS ARRAY MULTIPLIER: 0 IF EL DOES NOT EXIST IN WALL ELEMENT, 1 IF EL EXISTS
                            WEL_Is_Loaded(j, i) = 1
                        End If
                        If MyW.RES.EL(j) < WEL(i).Bottom Then
                            LeverArm_m(j) += -LeverARM
                            LeverArm_p(j) += -WS
                            WEL_Is_Loaded(j, i) = 0
                            Exit For
                        End If
                    Next j
                End If
            Next i

            'DEFINE SECTION LEVER ARMS:p,m OF THE BASE WALL
            If DS.BaseWallIsActive(Windex, MyN) Then

                ' LeverARM is reused as the base wall's bottom elevation, Top minus L, which plays
                ' the role that Bottom played for the elements.
                LeverARM = MyW.RES.Top - MyW.RES.L

                WI = WT_c * Ico
                WS = WT_c * WT

                ' Same scan as for the elements, adding the base wall's stiffnesses WI and WS to
                ' the node sums and marking Is_Loaded.
                For j = 0 To nELs
                    If MyW.RES.EL(j) <= MyW.RES.Top Then
                        LeverArm_m(j) += WI
                        LeverArm_p(j) += WS
                        'SET BASE WALL ARRAY MULTIPLIER: 0 IF EL DOES NOT EXIST IN WALL, 1 IF EL EXISTS
                        Is_Loaded(j) = 1
                    End If
                    If MyW.RES.EL(j) < LeverARM Then
                        LeverArm_m(j) += -WI
                        LeverArm_p(j) += -WS
                        Is_Loaded(j) = 0
                        Exit For
                    End If
                Next j
            End If

            ' The factors default to 0, so a node without a positive sum, or outside the member,
            ' keeps a share of 0. When the base wall is inactive, Is_Loaded stays all 0, so the
            ' scaling at the end zeroes its results for this stage.
            If DS.BaseWallIsActive(Windex, MyN) Then
                'Adjusting Base Wall
                If OptionAdjustMoments Then
                    LeverARM = WT_c * Ico
                    For j = 0 To nELs
                        ' Share example: a base wall bending stiffness of 2 and one element of 6
                        ' at a node give a sum of 8, so the base wall keeps 2/8 = 0.25 and the
                        ' element gets 6/8 = 0.75.
                        If LeverArm_m(j) > 0 And Is_Loaded(j) = 1 Then MomentAdjustmentFactorSect(j) = LeverARM / LeverArm_m(j)
                    Next j
                End If
                If OptionAdjustAxial Then
                    LeverARM = WT_c * WT
                    For j = 0 To nELs
                        If LeverArm_p(j) > 0 And Is_Loaded(j) = 1 Then AxialAdjustmentFactorSect(j) = LeverARM / LeverArm_p(j)
                    Next j
                End If
            End If
            ' Element shares use the same node sums, so at each node the base wall's share and the
            ' shares of all loaded elements add up to 1.
            For i = 0 To nWELs
                If WEL(i).IsActive(MyN) And WEL(i).WallIndex = Windex Then
                    'Adjusting Design Wall Elements
                    If OptionAdjustMoments Then
                        LeverARM = WEL_Eff_Pressure_m(i) * WEL_Eff_Ico(i)
                        For j = 0 To nELs
                            If LeverArm_m(j) > 0 And WEL_Is_Loaded(j, i) = 1 Then MomentAdjustmentFactor(j, i) = LeverARM / LeverArm_m(j)
                        Next j
                    End If
                    If OptionAdjustAxial Then
                        LeverARM = WEL_Eff_Pressure_m(i) * WEL_Eff_WDTH(i)
                        For j = 0 To nELs
                            If LeverArm_p(j) > 0 And WEL_Is_Loaded(j, i) = 1 Then AxialAdjustmentFactor(j, i) = LeverARM / LeverArm_p(j)
                        Next j
                    End If
                End If
            Next i

            d_temp01 = 1.0
            'Distribute moments to WallElements
            For i = 0 To nWELs
                If WEL(i).IsActive(MyN) And WEL(i).WallIndex = Windex Then
                    ' Element local node 0 is aligned with the base node that Find_iAtEL returns
                    ' for the element's Top, and Neff_cc+1 consecutive base nodes are copied. The
                    ' element's nodes are therefore taken to match the base wall grid from that
                    ' point down.
                    Min1_MI_cc = Find_iAtEL(MyW, WEL(i).Top)
                    Neff_cc = WEL(i).EL.GetUpperBound(0)
                    ' d_temp01 rescales by the ratio of the element's S to the base wall's S. For
                    ' example, 1.5 over 3 halves every transferred value.
                    d_temp01 = WSEC(WEL(i).WallProperty(MyN)).S / MyW.S
                    ' Any exception in the copy, such as an index past either array, is caught and
                    ' ignored. Values already written for this element stay, and the loop moves on
                    ' to the next element.
                    Try
                        If OptionAdjustMoments Then
                            For j = Min1_MI_cc To Min1_MI_cc + Neff_cc
                                WEL(i).MI(j - Min1_MI_cc, MyN) = MyW.RES.M(j, MyN) * MomentAdjustmentFactor(j, i) * d_temp01
                                ' MJ is set equal to MI, so each element node carries one moment
                                ' value at both ends.
                                WEL(i).MJ(j - Min1_MI_cc, MyN) = WEL(i).MI(j - Min1_MI_cc, MyN)
                                WEL(i).VI(j - Min1_MI_cc, MyN) = MyW.RES.VI(j, MyN) * MomentAdjustmentFactor(j, i) * d_temp01
                                WEL(i).VJ(j - Min1_MI_cc, MyN) = MyW.RES.VJ(j, MyN) * MomentAdjustmentFactor(j, i) * d_temp01
                            Next j
                        End If
                        If OptionAdjustAxial Then
                            For j = Min1_MI_cc To Min1_MI_cc + Neff_cc
                                WEL(i).P(j - Min1_MI_cc, MyN) = MyW.RES.P(j, MyN) * AxialAdjustmentFactor(j, i) * d_temp01
                            Next j
                        End If
                    Catch Ex
                    End Try
                End If
            Next i
            ' The base wall is scaled last because the element copy above reads its unscaled M,
            ' VI, VJ and P. Scaling first would apply the shares twice to the elements.
            If OptionAdjustMoments Then
                For j = 0 To nELs
                    MyW.RES.M(j, MyN) = Is_Loaded(j) * MyW.RES.M(j, MyN) * MomentAdjustmentFactorSect(j)
                    MyW.RES.VI(j, MyN) = Is_Loaded(j) * MyW.RES.VI(j, MyN) * MomentAdjustmentFactorSect(j)
                    MyW.RES.VJ(j, MyN) = Is_Loaded(j) * MyW.RES.VJ(j, MyN) * MomentAdjustmentFactorSect(j)
                Next j
            End If
            If OptionAdjustAxial Then
                For j = 0 To nELs
                    MyW.RES.P(j, MyN) = Is_Loaded(j) * MyW.RES.P(j, MyN) * AxialAdjustmentFactorSect(j)
                Next j
            End If
        End Sub


        ''' <summary>
        ''' Scales the moments MI and MJ of the element passed as MyW, not Me, at stage MyN by FS
        ''' across every node row. Any exception is caught and ignored.
        ''' </summary>
        Public Sub Multiply_WallM(ByRef MyW As WallElement, ByRef MyN As Integer, ByRef FS As Double)
            Try
                Dim j As Integer
                For j = 0 To MyW.MI.GetUpperBound(0)
                    MyW.MI(j, MyN) *= FS
                    MyW.MJ(j, MyN) *= FS
                Next j
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Scales HoopI and HoopJ of MyW at stage MyN by FS. The row count is taken from MI's first
        ''' dimension, and an index error ends the loop silently through the empty Catch.
        ''' </summary>
        Public Sub Multiply_WallHoop(ByRef MyW As WallElement, ByRef MyN As Integer, ByRef FS As Double)
            Try
                Dim j As Integer
                For j = 0 To MyW.MI.GetUpperBound(0)
                    MyW.HoopI(j, MyN) *= FS
                    MyW.HoopJ(j, MyN) *= FS
                Next j
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Scales the shears VI and VJ of MyW at stage MyN by FS across every row of VI, ignoring
        ''' any exception.
        ''' </summary>
        Public Sub Multiply_WallV(ByRef MyW As WallElement, ByRef MyN As Integer, ByRef FS As Double)
            Try
                Dim j As Integer
                For j = 0 To MyW.VI.GetUpperBound(0)
                    MyW.VI(j, MyN) *= FS
                    MyW.VJ(j, MyN) *= FS
                Next j
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Finds, for this element, the node and stage that govern the left side (non-negative
        ''' moments) and the right side (negative moments), and returns the moment magnitude, axial
        ''' force, section property and concrete flag for each. Only active stages, and nodes
        ''' between that stage's WallBottomActive and WallTopActive, are considered. A first pass
        ''' ranks moments by their ratio to MultL or MultR. A second pass, over nodes whose
        ''' multiplier is 0, replaces the pick when the raw moment goes beyond the chosen one.
        ''' </summary>
        Public Sub Redesign_WallElement_DetCritical(ByRef ST As List(Of Stage), ByRef MmaxR As Double, ByRef MmaxL As Double, ByRef PmaxR As Double, ByRef PmaxL As Double, ByRef LuxL As Double, ByRef LuxR As Double, ByRef iCritL As Integer, ByRef iCritR As Integer, ByRef nCritL As Integer, ByRef nCritR As Integer, ByRef UsesConcreteL As Boolean, ByRef UsesConcreteR As Boolean, ByRef WPROPL As Integer, ByRef WPROPR As Integer, ByRef WallSections() As Wall, ByRef MyI As ProjectInformation)
            Dim Mmin As Double
            Dim Mmax As Double
            Dim i As Integer
            Dim j As Integer
            Dim z1 As Double
            Dim z2 As Double
            Dim z3 As Double
            Dim z4 As Double
            Dim Mred As Double

            Dim iCriti As Integer
            Dim iCUR_EL As Integer
            Dim i_critR_WE As Integer
            Dim iCUR_ELR As Integer

            ' Mmax and Mmin start at 0 by default, so a ratio must be above 0 to be recorded. Both
            ' hold the largest ratio found, Mmin for the negative side.
            Mred = 0
            For i = 0 To ST.Count - 1
                If Me.IsActive(i) Then
                    For j = 0 To EL.GetUpperBound(0)
                        If EL(j) <= ST(i).WallTopActive Then
                            If EL(j) >= ST(i).WallBottomActive Then

                                ' Example: MI = 50 with MultL = 0.5 gives a ratio of 100, which
                                ' beats an earlier ratio of 80 from MI = 80 with MultL = 1. z1
                                ' therefore becomes 50 even though it is the smaller moment.
                                If MultL(j, i) <> 0 And MI(j, i) >= 0 Then
                                    Mred = Math.Abs(MI(j, i) / MultL(j, i))
                                    If Mred > Mmax Then
                                        Mmax = Mred
                                        iCriti = j
                                        iCUR_EL = i
                                        z2 = P(j, i)
                                        z1 = MI(j, i)
                                    End If
                                End If

                                If MultL(j, i) <> 0 And MJ(j, i) >= 0 Then
                                    Mred = Math.Abs(MJ(j, i) / MultL(j, i))
                                    If Mred > Mmax Then
                                        Mmax = Mred
                                        iCriti = j
                                        iCUR_EL = i
                                        z2 = P(j, i)
                                        z1 = MJ(j, i)
                                    End If
                                End If

                                If MultR(j, i) <> 0 And MI(j, i) < 0 Then
                                    Mred = Math.Abs(MI(j, i) / MultR(j, i))
                                    If Mred > Mmin Then
                                        Mmin = Mred
                                        i_critR_WE = j
                                        iCUR_ELR = i
                                        z3 = P(j, i)
                                        z4 = MI(j, i)
                                    End If
                                End If

                                If MultR(j, i) <> 0 And MJ(j, i) < 0 Then
                                    Mred = Math.Abs(MJ(j, i) / MultR(j, i))
                                    If Mred > Mmin Then
                                        Mmin = Mred
                                        i_critR_WE = j
                                        iCUR_ELR = i
                                        z3 = P(j, i)
                                        z4 = MJ(j, i)
                                    End If
                                End If
                            End If
                        End If
                    Next j
                End If
            Next i

            For i = 0 To ST.Count - 1
                If Me.IsActive(i) Then
                    For j = 0 To Me.EL.GetUpperBound(0)
                        If EL(j) <= ST(i).WallTopActive Then
                            If EL(j) >= ST(i).WallBottomActive Then

                                ' Nodes with a zero multiplier were skipped above; here they
                                ' compete on raw moment against z1, so MI = 60 replaces a
                                ' first-pass pick of 50. If the first pass picked nothing, z1 is 0
                                ' and any positive moment qualifies.
                                If MultL(j, i) = 0 AndAlso MI(j, i) > z1 Then
                                    iCriti = j
                                    iCUR_EL = i
                                    z2 = P(j, i)
                                    z1 = MI(j, i)
                                End If

                                ' On the right side the comparison is against z4, which is
                                ' negative or 0, so a more negative moment takes over.
                                If MultR(j, i) = 0 AndAlso MI(j, i) < z4 Then
                                    i_critR_WE = j
                                    iCUR_ELR = i
                                    z3 = P(j, i)
                                    z4 = MI(j, i)
                                End If

                                If MultL(j, i) = 0 AndAlso MJ(j, i) > z1 Then
                                    iCriti = j
                                    iCUR_EL = i
                                    z2 = P(j, i)
                                    z1 = MJ(j, i)
                                End If

                                If MultR(j, i) = 0 AndAlso MJ(j, i) < z4 Then
                                    i_critR_WE = j
                                    iCUR_ELR = i
                                    z3 = P(j, i)
                                    z4 = MJ(j, i)
                                End If
                            End If

                        End If
                    Next j
                End If
            Next i

            ' When no node qualified, the indices stay 0, so stage 0's section property is
            ' reported with zero moment and zero axial force.
            iCritL = iCriti
            nCritL = iCUR_EL
            PmaxL = z2
            MmaxL = Math.Abs(z1)

            WPROPL = Me.WallProperty(iCUR_EL)
            UsesConcreteL = WallUsesRConcrete(WallSections(Me.WallProperty(iCUR_EL)), True, Mred, MyI)

            iCritR = i_critR_WE
            nCritR = iCUR_ELR
            PmaxR = z3
            MmaxR = Math.Abs(z4)

            WPROPR = Me.WallProperty(iCUR_ELR)
            UsesConcreteR = WallUsesRConcrete(WallSections(Me.WallProperty(iCUR_ELR)), True, Mred, MyI)
        End Sub
    End Class

End Module
