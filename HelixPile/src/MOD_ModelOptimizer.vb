' Searches for better support elevations in a wall design section by analysing candidate layouts
' and keeping the one with the smallest wall bending moment. OptimizetModel fills the shared
' section lists first. With one support it sweeps that support's depth between two limits; with
' several it builds every combination of per-support elevation lists and analyses them on one
' thread or in blocks on worker threads. Each candidate moves supports and excavation surfaces on
' a section, recalculates it and yields a summary record, which an optional displacement limit can
' reject. The chosen record is then written back to the section and project, and the section is
' recalculated; ModelOptimizer also holds the search settings, their defaults, unit conversion and
' text and XML storage.
Imports System.Threading
Imports System.Xml

Module MOD_ModelOptimizer

    ''' <summary>
    ''' Hands the block index of the thread being started to CalculateForThread, which copies it
    ''' into a local as its first step. PerformMultiThreadIterations overwrites it on every pass of
    ''' its start loop, so each thread has to read it before the next thread is set up.
    ''' </summary>
    Public iDSThreader As Integer
    ''' <summary>
    ''' Count of analysed combinations shared by all worker threads. CalculateForThread raises it
    ''' under the lock on resultMulti, and CheckForThreadCalcsToFinish shows it on the progress bar;
    ''' PerformMultiThreadIterations resets it to zero before any thread starts.
    ''' </summary>
    Public GlobalPBARvalue As Integer
    ''' <summary>
    ''' Module-wide optimizer settings built with the parameterless constructor, so fields start at
    ''' their declared values (MaxThreads 32, other numbers zero, lists empty) until SetDefault or a
    ''' read fills them.
    ''' </summary>
    Public ModelOptimizeOptions As New ModelOptimizer
    ''' <summary>
    ''' Per-thread work descriptions; entry i is the block that the thread started with iDSThreader
    ''' = i works on.
    ''' </summary>
    Public OptDSThreader As New List(Of DSmultiThreader)
    ''' <summary>
    ''' Result list shared by every worker thread; entries are added only inside SyncLock on this
    ''' list. PerformMultiThreadIterations points it at a fresh list before starting threads and
    ''' returns it afterwards.
    ''' </summary>
    Public resultMulti As New List(Of DesignSectionSummaryMultSupport)

    ''' <summary>
    ''' Extends the Cartesian product in L1 by the values of L2: every existing combination is
    ''' repeated once per L2 value with that value appended. Example: L1 empty and L2 {10, 8} give
    ''' [10], [8]; then L2 {6, 4} gives [10, 6], [10, 4], [8, 6], [8, 4]. An empty L2 leaves L1
    ''' unchanged, so combinations grow only with non-empty lists. L1 is ByRef and is replaced by
    ''' the new list, so the caller's variable ends up pointing at the new product.
    ''' </summary>
    Public Sub AddCombinationsFromL2toL1(ByRef L1 As List(Of ListOfListOfDouble), ByRef L2 As List(Of Double))
        If L1.Count > 0 Then
            If L2.Count > 0 Then
                Dim NewL1 As New List(Of ListOfListOfDouble)
                For i = 0 To L1.Count - 1
                    For j = 0 To L2.Count - 1
                        Dim tempL As New ListOfListOfDouble
                        ' AddRange copies the Double values, so every new combination owns its
                        ' list and later appends do not reach the combination it was built from.
                        tempL.VAL.AddRange(L1(i).VAL)
                        tempL.VAL.Add(L2(j))
                        NewL1.Add(tempL)
                    Next
                Next
                L1 = NewL1
            End If
        Else
            ' First non-empty list: each value seeds a one-element combination, and L1 is filled
            ' in place rather than replaced.
            For i = 0 To L2.Count - 1
                Dim tempL As New ListOfListOfDouble
                tempL.VAL.Add(L2(i))
                L1.Add(tempL)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Holds the search settings (depth range and step for a single support, per-support
    ''' variations, displacement limit, threading and wall-size choices) and runs the searches with
    ''' them. The Shared section lists are filled at the start of OptimizetModel and cleared at its
    ''' end.
    ''' </summary>
    Public Class ModelOptimizer
        Public timepast2 As Double
        Public timepast As Double
        'parameters-> Set  the values
        Public OptionControlDisplacements As Boolean
        Public LimitDxMax As Double

        ''' <summary>
        ''' Depth range and step below the wall top for the single-support sweep; defaults are 2 to
        ''' 14 step 2 for unit system 1 and 0.5 to 4.5 step 0.5 otherwise. DepthStep is also the
        ''' elevation step used to build the multi-support elevation lists.
        ''' </summary>
        Public DepthMinOneSP As Double
        Public DepthMaxOneSP As Double
        Public DepthStep As Double

        ''' <summary>
        ''' One entry per support to vary in the multi-support search; only entries whose
        ''' SupportIndex lies within the section's supports take part.
        ''' </summary>
        Public SupportVariations As New List(Of SupportOptimizeVariation) 'included in options

        ''' <summary>
        ''' MultiThread selects PerformMultiThreadIterations over PerformSingleThreadIterations in
        ''' the multi-support search; MaxThreads caps the worker count, though the cap is never
        ''' taken below 4.
        ''' </summary>
        Public MultiThread As Boolean
        Public BatchSize As Integer
        Public MaxThreads As Integer = 32


        ''' <summary>
        ''' PileSpacingType takes PileSpacing_Default or PileSpacing_WithinLimits; the min, max and
        ''' step give the range, with defaults filled by SetSuggestedDefaultSpacings.
        ''' </summary>
        Public PileSpacingType As Integer
        Public Const PileSpacing_Default = 0
        Public Const PileSpacing_WithinLimits = 1
        Public PileSpacingMin As Double
        Public PileSpacingMax As Double
        Public PileSpacingStep As Double


        ''' <summary>
        ''' With WallDiameter_WithinLimits, ReturnPrefferedWallSizeArray hands out a copy of one of
        ''' the size lists below, chosen by wall type; with WallDiameter_Default it returns Nothing.
        ''' </summary>
        Public WallDiameterSizeType As Integer
        Public Const WallDiameter_Default = 0
        Public Const WallDiameter_WithinLimits = 1
        Public WallSize_SP_HOLE As New List(Of Double)
        Public WallSize_SP_RC_DRILLED As New List(Of Double)
        Public WallSize_SECANT As New List(Of Double)
        Public WallSize_SecantOverlap As Double
        Public WallSize_DIAPHRAGM As New List(Of Double)

        ''' <summary>
        ''' Any value above OptWallMode_None makes each candidate also redesign the wall and
        ''' supports and recompute cost, so the result record carries a redesigned wall, tiebacks
        ''' and struts.
        ''' </summary>
        Public OptimizeWallMode As Integer
        Public Const OptWallMode_None = 0
        Public Const OptWallMode_Optimize = 1


        ''' <summary>
        ''' Leaves every setting at its declared value; callers use SetDefault or a read to fill it.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Fills the unit-dependent defaults from the project information.
        ''' </summary>
        Public Sub New(ByRef MyI As ProjectInformation)
            Me.SetDefault(MyI)
        End Sub

        ''' <summary>
        ''' M2 is ByRef and is first replaced by a new instance, so the caller's variable receives a
        ''' fresh optimizer and the object it pointed to before is left untouched. Scalars are
        ''' assigned, the size lists are refilled with AddRange so the copy's lists are independent
        ''' of these, and support variations are cloned one by one.
        ''' </summary>
        Public Sub Copy(ByRef M2 As ModelOptimizer)

            M2 = New ModelOptimizer

            M2.OptionControlDisplacements = Me.OptionControlDisplacements
            M2.LimitDxMax = Me.LimitDxMax
            M2.DepthMaxOneSP = Me.DepthMaxOneSP
            M2.DepthMinOneSP = Me.DepthMinOneSP
            M2.DepthStep = Me.DepthStep
            M2.MaxThreads = Me.MaxThreads

            M2.PileSpacingType = Me.PileSpacingType
            M2.PileSpacingMin = Me.PileSpacingMin
            M2.PileSpacingMax = Me.PileSpacingMax

            M2.WallDiameterSizeType = Me.WallDiameterSizeType
            M2.WallSize_SP_HOLE.AddRange(Me.WallSize_SP_HOLE)
            M2.WallSize_SP_RC_DRILLED.AddRange(Me.WallSize_SP_RC_DRILLED)
            M2.WallSize_DIAPHRAGM.AddRange(Me.WallSize_DIAPHRAGM)
            M2.WallSize_SECANT.AddRange(Me.WallSize_SECANT)
            M2.WallSize_SecantOverlap = Me.WallSize_SecantOverlap

            M2.OptimizeWallMode = Me.OptimizeWallMode

            CopySupportVariations(M2)

        End Sub

        ''' <summary>
        ''' Clears M2's list first, so calling it on an existing optimizer replaces rather than
        ''' appends; Clone gives each copied variation its own fields.
        ''' </summary>
        Public Sub CopySupportVariations(ByRef M2 As ModelOptimizer)
            M2.SupportVariations.Clear()
            For Each sv In Me.SupportVariations
                M2.SupportVariations.Add(sv.Clone)
            Next
        End Sub

        ''' <summary>
        ''' Unit system 1 gets fixed values; any other unit system takes a displacement limit of
        ''' ConvLD/20 rounded to RoundDX places and depths 0.5 to 4.5 step 0.5. Support variations
        ''' are then emptied and the spacing and wall-size defaults are applied with ResetAll set.
        ''' </summary>
        Public Sub SetDefault(ByRef MyI As ProjectInformation)
            Me.OptionControlDisplacements = False

            If MyI.UnitSystem = 1 Then
                Me.LimitDxMax = 1.5
                Me.DepthMaxOneSP = 14
                Me.DepthMinOneSP = 2.0
                Me.DepthStep = 2.0
            Else
                ' Example: a ConvLD of 1000 with RoundDX 1 gives a limit of 50.
                Me.LimitDxMax = Math.Round(MyI.ConvLD / 20, MyI.RoundDX)
                Me.DepthMaxOneSP = 4.5
                Me.DepthMinOneSP = 0.5
                Me.DepthStep = 0.5

            End If

            Me.SupportVariations.Clear()
            SetSuggestedDefaultSpacings(MyI, True)

        End Sub
        ''' <summary>
        ''' Writes a text block: the displacement flag, limit, max depth, min depth and step joined
        ''' by DIVS on the first line, then the variation count on its own line, then one line per
        ''' variation with UseElevation, TOPZ and BOTZ. FromString reads the same order back; other
        ''' settings, including each variation's SupportIndex and spacings, are not part of this
        ''' block.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            Dim mstr As String

            mstr = Me.OptionControlDisplacements & DIVS _
                & Me.LimitDxMax & DIVS _
                & Me.DepthMaxOneSP & DIVS _
                & Me.DepthMinOneSP & DIVS _
                & Me.DepthStep & vbCrLf


            mstr = mstr & Me.SupportVariations.Count & vbCrLf
            If Me.SupportVariations.Count > 0 Then
                For i = 0 To Me.SupportVariations.Count - 1
                    mstr = mstr _
                        & Me.SupportVariations(i).UseElevation & DIVS _
                        & Me.SupportVariations(i).TOPZ & DIVS _
                        & Me.SupportVariations(i).BOTZ & "" & vbCrLf
                Next i
            End If


            Return mstr
        End Function

        ''' <summary>
        ''' Reads the block written by ToString in the same field order. Each GetTextToCharNew call
        ''' takes the next field up to the given delimiter, moving the shared position n on; the
        ''' last field of a line uses vbCr. CBool, CDbl and CInt throw on a malformed field.
        ''' Variations read here get default horizontal spacings from ResetSpacingsIfZero, since the
        ''' text carries none.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByVal MyVER As Double, ByRef MyI As ProjectInformation)
            Dim mstr As String


            mstr = GetTextToCharNew(e, n, DIVS)
            Me.OptionControlDisplacements = CBool(mstr)

            Me.LimitDxMax = CDbl(GetTextToCharNew(e, n, DIVS))
            Me.DepthMaxOneSP = CDbl(GetTextToCharNew(e, n, DIVS))
            Me.DepthMinOneSP = CDbl(GetTextToCharNew(e, n, DIVS))
            Me.DepthStep = CDbl(GetTextToCharNew(e, n, vbCr))

            Dim TEMPSUPVARIATIONCount As Integer = CInt(GetTextToCharNew(e, n, vbCr))
            ' The list is cleared even when the count is zero, so a block with count 0 leaves no
            ' variations.
            SupportVariations.Clear()
            If TEMPSUPVARIATIONCount > 0 Then
                For id = 0 To TEMPSUPVARIATIONCount - 1
                    Dim TSV As New SupportOptimizeVariation()
                    TSV.UseElevation = CBool(GetTextToCharNew(e, n, DIVS))
                    TSV.TOPZ = CDbl(GetTextToCharNew(e, n, DIVS))
                    TSV.BOTZ = CDbl(GetTextToCharNew(e, n, vbCr))
                    TSV.ResetSpacingsIfZero(MyI)
                    Me.SupportVariations.Add(TSV)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Scales lengths by U.L and the displacement limit by U.Dx, including every entry of the
        ''' four wall-size lists. DoRound rounds the limit and the depth values only, to U.rDx and
        ''' U.rL decimals; list entries keep their unrounded products. Example: DepthStep 2 with U.L
        ''' 0.5 becomes 1.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Me.LimitDxMax *= U.Dx
            Me.DepthMaxOneSP *= U.L
            Me.DepthMinOneSP *= U.L
            Me.DepthStep *= U.L

            Call ListMultiplyByVal(Me.WallSize_SP_HOLE, U.L)
            Call ListMultiplyByVal(Me.WallSize_DIAPHRAGM, U.L)
            Call ListMultiplyByVal(Me.WallSize_SECANT, U.L)
            Call ListMultiplyByVal(Me.WallSize_SP_RC_DRILLED, U.L)

            If DoRound = True Then
                Me.LimitDxMax = Math.Round(Me.LimitDxMax, U.rDx)
                Me.DepthMaxOneSP = Math.Round(Me.DepthMaxOneSP, U.rL)
                Me.DepthMinOneSP = Math.Round(Me.DepthMinOneSP, U.rL)
                Me.DepthStep = Math.Round(Me.DepthStep, U.rL)
            End If

        End Sub

        ''' <summary>
        ''' List filled by UpdatePublicSheetPileSectionList during OptimizetModel and cleared when
        ''' that method ends.
        ''' </summary>
        Public Shared SheetPileList As New List(Of SheetPile)

        ''' <summary>
        ''' Looks for a wall of type 1 first among the section's walls, taking that wall's
        ''' MyWallIndex, then among the wall properties each wall element uses in each stage. When
        ''' one is found, SheetPileList is rebuilt from that wall section's Sheet with the section's
        ''' keep-same setting; otherwise the list stays empty after the Clear.
        ''' </summary>
        Public Shared Sub UpdatePublicSheetPileSectionList(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            SheetPileList.Clear()
            Dim ToBeDone As Boolean = False
            Dim WallIx As Integer = -1

            For iw = 0 To DS.GetNumberOfWalls()
                If DS.GetWallSection(iw, P3).WallType = 1 Then
                    ToBeDone = True
                    WallIx = DS.MyWall(iw).MyWallIndex
                    Exit For
                End If
            Next
            If Not ToBeDone Then
                For Each WE As WallElement In DS.WallElements
                    For i = 0 To DS.GetNumberOfStages()
                        Dim WindexT = WE.WallProperty(i)
                        ' Clamps the stage's wall property into the bounds of P3.WallSections
                        ' before indexing: a value of 7 with upper bound 4 becomes 4, and -1
                        ' becomes 0.
                        WindexT = Math.Min(WindexT, P3.WallSections.GetUpperBound(0))
                        WindexT = Math.Max(WindexT, 0)
                        If P3.WallSections(WindexT).WallType = 1 Then
                            ToBeDone = True
                            WallIx = WindexT
                            ' This Exit For leaves only the stage loop; the For Each goes on over
                            ' the remaining wall elements, so WallIx ends at the match of the last
                            ' element that has one.
                            Exit For
                        End If
                    Next
                Next
            End If

            If ToBeDone Then
                SheetPileList = ReturnListOfSheetpiles(P3.WallSections(WallIx).Sheet,
                                                       DS.DEEP_RED.WL_SH_KeepSameMan,
                                                       DS.ProjectInfo, -1)
            End If

        End Sub

        ''' <summary>
        ''' Beam list chosen by UpdatePublicSecantPileSectionList; it holds entries only while
        ''' OptimizetModel runs.
        ''' </summary>
        Public Shared SteelBeamsForSecantPileWalls As New List(Of SteelBeam)

        ''' <summary>
        ''' Same two-pass search as for the type 1 list, but a wall matches when it is type 5, or
        ''' type 2 or 3 without reinforcement; the matched section's Beam and the section's WL_SP
        ''' settings select the beams.
        ''' </summary>
        Public Shared Sub UpdatePublicSecantPileSectionList(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            SteelBeamsForSecantPileWalls.Clear()
            Dim ToBeDone As Boolean = False
            Dim WallIx As Integer = -1

            For iw = 0 To DS.GetNumberOfWalls()
                Dim tempW As Wall = DS.GetWallSection(iw, P3)
                Select Case tempW.WallType
                    Case 2, 3
                        ' Exit Select leaves only the Case, so a reinforced type 2 or 3 wall is
                        ' skipped and the loop moves to the next wall.
                        If tempW.UseReinforcement = True Then Exit Select
                        ToBeDone = True
                        WallIx = DS.MyWall(iw).MyWallIndex
                        ' Inside Select Case, Exit For leaves the wall loop directly, so in this
                        ' first pass the first matching wall wins.
                        Exit For
                    Case 5
                        ToBeDone = True
                        WallIx = DS.MyWall(iw).MyWallIndex
                        Exit For
                End Select
            Next
            If Not ToBeDone Then
                For Each WE As WallElement In DS.WallElements
                    For i = 0 To DS.GetNumberOfStages()
                        Dim WindexT = WE.WallProperty(i)
                        WindexT = Math.Min(WindexT, P3.WallSections.GetUpperBound(0))
                        WindexT = Math.Max(WindexT, 0)
                        Select Case P3.WallSections(WindexT).WallType
                            Case 2, 3
                                If P3.WallSections(WindexT).UseReinforcement = True Then Exit Select
                                ToBeDone = True
                                WallIx = WindexT
                                Exit For
                            Case 5
                                ToBeDone = True
                                WallIx = WindexT
                                Exit For
                        End Select
                    Next
                Next
            End If
            If ToBeDone Then
                SteelBeamsForSecantPileWalls = ReturnListOfSteelBeams(P3.WallSections(WallIx).Beam, DS.DEEP_RED.WL_SP_KeepWithinLimits, DS.DEEP_RED.WL_SP_KeepWithinLimits, DS.DEEP_RED.WL_SP_Dplus, DS.DEEP_RED.WL_SP_Dminus, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS.SizeStandard, Nothing, -1)
            End If
        End Sub

        ''' <summary>
        ''' Beam list chosen by UpdatePublicSoldierPileSectionlist, filled and cleared in the same
        ''' way as the lists above.
        ''' </summary>
        Public Shared SteelBeamsForSoldierPileWalls As New List(Of SteelBeam)
        Public Shared SteelBeamsForStrutsAndRakers As New List(Of SteelBeam)

        ''' <summary>
        ''' Same search again, matching only type 0 walls that use no reinforcement.
        ''' </summary>
        Public Shared Sub UpdatePublicSoldierPileSectionlist(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            SteelBeamsForSoldierPileWalls.Clear()
            Dim ToBeDone As Boolean = False
            Dim WallIx As Integer = -1

            For iw = 0 To DS.GetNumberOfWalls()
                Dim tempW As Wall = DS.GetWallSection(iw, P3)
                Select Case tempW.WallType
                    Case 0
                        If tempW.UseReinforcement = True Then Exit Select
                        ToBeDone = True
                        WallIx = DS.MyWall(iw).MyWallIndex
                        Exit For
                End Select
            Next
            If Not ToBeDone Then
                For Each WE As WallElement In DS.WallElements
                    For i = 0 To DS.GetNumberOfStages()
                        Dim WindexT = WE.WallProperty(i)
                        WindexT = Math.Min(WindexT, P3.WallSections.GetUpperBound(0))
                        WindexT = Math.Max(WindexT, 0)
                        Select Case P3.WallSections(WindexT).WallType
                            Case 0
                                If P3.WallSections(WindexT).UseReinforcement = True Then Exit Select
                                ToBeDone = True
                                WallIx = WindexT
                                Exit For
                        End Select
                    Next
                Next
            End If
            If ToBeDone Then
                SteelBeamsForSoldierPileWalls = ReturnListOfSteelBeams(P3.WallSections(WallIx).Beam, DS.DEEP_RED.WL_SP_KeepWithinLimits, DS.DEEP_RED.WL_SP_KeepWithinLimits, DS.DEEP_RED.WL_SP_Dplus, DS.DEEP_RED.WL_SP_Dminus, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS.SizeStandard, Nothing, -1)
            End If
        End Sub

        ''' <summary>
        ''' Returns at once when the section has no supports. The three Shared lists are filled
        ''' before the search and cleared afterwards. Exactly one support runs the depth sweep over
        ''' DepthMinSP to DepthMaxSP; two or more run the combination search driven by
        ''' SupportVariations, which does not take the three depth arguments.
        ''' </summary>
        Public Sub OptimizetModel(ByRef DS As DesignSection,
                                  ByRef DepthMinSP As Double,
                                  ByRef DepthMaxSP As Double,
                                  ByRef DELTA_SP As Double,
                                  ByRef DSindex As Integer,
                                  ByRef TXT_Up As TextBox,
                                  ByRef TXT_Msg As TextBox,
                                  ByRef PBAR As ProgressBar,
                                  ByRef PBARbase As Integer,
                                  ByRef MyFRM As FormMainNew,
                                  ByRef OptShowMSG As Boolean,
                                  ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                  ByRef P3 As Project3D_Deep)

            If DS.Supports.Count = 0 Then Exit Sub


            UpdatePublicSheetPileSectionList(DS, P3)
            UpdatePublicSecantPileSectionList(DS, P3)
            UpdatePublicSoldierPileSectionlist(DS, P3)

            If DS.Supports.Count - 1 = 0 Then   'one support
                OptimizeOneSupportModel(DS, DepthMinSP, DepthMaxSP, DELTA_SP, DSindex, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, OptShowMSG, MyScratch, P3)
            Else
                OptimizeMultSupportsModelGivenNumberOfSupports(DS, DSindex, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, OptShowMSG, MyScratch, P3)
            End If
            SheetPileList.Clear()
            SteelBeamsForSecantPileWalls.Clear()
            SteelBeamsForSoldierPileWalls.Clear()
        End Sub


        Public Sub OptimizeOneSupportModel(ByRef DS As DesignSection,
                ByRef DepthMinSP As Double,
                ByRef DepthMaxSP As Double,
                ByRef DELTA_SP As Double,
                ByRef DSindex As Integer,
                ByRef TXT_Up As TextBox,
                ByRef TXT_Msg As TextBox,
                ByRef PBAR As ProgressBar,
                ByRef PBARbase As Integer,
                ByRef MyFRM As FormMainNew,
                ByRef OptShowMSG As Boolean,
                ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                ByRef P3 As Project3D_Deep)

            Call OptimizeModelBendingMomentOneSupport(DS, DepthMinSP, DepthMaxSP, DELTA_SP, DSindex, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, OptShowMSG, MyScratch, P3)
        End Sub


        Public Sub OptimizeModelBendingMomentOneSupport(ByRef DS As DesignSection,
                                                        ByRef DepthMinSP As Double,
                                                        ByRef DepthMaxSP As Double,
                                                        ByRef DELTA_SP As Double,
                                                        ByRef DSindex As Integer,
                                                        ByRef TXT_Up As TextBox,
                                                        ByRef TXT_Msg As TextBox,
                                                        ByRef PBAR As ProgressBar,
                                                        ByRef PBARbase As Integer,
                                                        ByRef MyFRM As FormMainNew,
                                                        ByRef OptShowMSG As Boolean,
                                                        ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                        ByRef P3 As Project3D_Deep)


            Dim EL_MINSP As Double = DS.Supports(0).Z
            ' Starts at the section's current Mmax, the value a candidate must beat to be
            ' preselected.
            Dim M_Sec_max As Double = DS.Mmax
            Dim BESTSP As Integer = -1
            Dim CuttingLoc As Boolean
            ' Depths are measured from the active wall top when ReturnActiveWallTop reports a
            ' cutting location, otherwise from the wall's nominal top.
            Dim TOPWall As Double = DS.ReturnActiveWallTop(DS.MyWall(0), 0, 0, CuttingLoc)
            If CuttingLoc = False Then
                TOPWall = DS.MyWall(0).Top
            End If

            Dim DS2 As New DesignSection
            ' deltaEL is how far the excavation is taken below the support: 2.0 for unit system 1
            ' or lower, 0.5 above.
            Dim deltaEL As Double = 2.0
            If DS.ProjectInfo.UnitSystem > 1 Then deltaEL = 0.5
            ' Candidates are kept only while the excavation they need stays above this level.
            Dim EXCav_Min As Double = DS.GetExcavationMax(0)
            Dim Results_Option_1_Support As New List(Of DesignSectionSummaryOneSupport)
            Dim discreteSteps As Integer = 0
            Dim tempEL As Double
            Dim TempElSufaceLeft As Double
            Dim TempElSufaceRight As Double
            Dim temptype As Integer
            Dim RedesignMsg As String = Nothing


            Dim temptask As Integer = -1
            'Count the number of discrete steps.
            For elsp = DepthMinSP To DepthMaxSP Step DELTA_SP
                ' Example: wall top 100, depths 2 to 14 step 2, deltaEL 2 and EXCav_Min 85 give
                ' support elevations 98 down to 86; only 98 to 88 pass El − 2 > 85, so six steps
                ' count. The calculation loop applies the same test, so the bar maximum matches
                ' the work done.
                If TOPWall - elsp - deltaEL > EXCav_Min Then
                    discreteSteps += 1
                End If
            Next
            If Not PBAR Is Nothing Then
                PBAR.Maximum = (discreteSteps + PBARbase)
                PBAR.Visible = True
                PBAR.Value = PBARbase
            End If
            ' The section is calculated first when needed, so its results are current before
            ' candidates are copied from it.
            If DS.IsCalculated = False Then
                DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, True, True, False)
            End If
            'Now Do the calculations.
            For elsp = DepthMinSP To DepthMaxSP Step DELTA_SP
                tempEL = TOPWall - elsp
                If tempEL - deltaEL > EXCav_Min Then
                    ' DS is recopied into DS2 at the top of each candidate and only DS2 is moved
                    ' and recalculated, so DS keeps its support and excavation during the sweep.
                    Call DS.Copy_DesignSection(DS2, True, True, True, True, True, True, True, True, True, True, False, False, True, P3)
                    Call DS.Copy_DrivingSideStatus(DS2) 'selects the driving side
                    If TXT_Up IsNot Nothing Then TXT_Up.Text = "Analyze design section " & DS.Name & " with support at depth of " & Math.Round(elsp, 3).ToString & DS.ProjectInfo.UnitL & vbCrLf : TXT_Up.Refresh()
                    ' Places the support at tempEL and lowers the excavation surfaces to tempEL −
                    ' deltaEL in the stages around the support's first active stage.
                    Call AdjustModelOneSupportExcavationLevels(DS2, tempEL, deltaEL, P3)
                    DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS2, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, False, True, False)


                    'ORGANIZE THE DATA:
                    DS2.SetMaxMinMomentsReactions(P3.WallSections)
                    Dim tempRES As New DesignSectionSummaryOneSupport()
                    tempRES.Mmax = DS2.Mmax
                    tempRES.Rmax = DS2.Rmax
                    tempRES.ELsp = tempEL
                    tempRES.Lwall = DS2.MyWall(0).L
                    ' Cost comes from the last stage, and only when stage 0 reports cost as
                    ' calculated; otherwise MaxCost stays 0 and the summary line leaves it out.
                    If DS2.Stages(0).CostIsCalculated Then
                        tempRES.MaxCost = DS2.Stages(DS2.GetNumberOfStages).Cost_S.C_Total
                    End If
                    tempRES.DXmax = DS2.GetMaxDX
                    ' Wall mode: redesign the wall, copy the project's tiebacks and struts into
                    ' the record, and redesign the supports against those record copies. Cost is
                    ' recomputed with the redesigned members when the wall redesign returned a
                    ' wall.
                    If Me.OptimizeWallMode > 0 Then
                        tempRES.MyOptWall = RedesignWallNewSingleDS(0, DSindex, False, 0, DS2, False, RedesignMsg, P3, False, -1)
                        Call TiebackCopyArray(P3.Tiebacks, tempRES.MyTiebacks)
                        tempRES.MyStruts = Strut.CloneList(P3.Struts)
                        Call MOD_Redesign.Redesign_All_SupportsChangeSections(DS2, DS2.DEEP_RED, DSindex, RedesignMsg, P3, tempRES.MyTiebacks, tempRES.MyStruts, True)

                        ' tempRES is a structure; it goes ByRef so the lists made in
                        ' SetSupportFactorsLengths land in this local before it is added to the
                        ' result list.
                        Call SetSupportFactorsLengths(tempRES, DS2)
                        If DS2.Stages(0).CostIsCalculated = True Then
                            If Not (tempRES.MyOptWall Is Nothing) Then
                                Call COST_PerformAllCalculationsForDesignSectionBase(DS2, P3.Soils, P3, tempRES.MyStruts, tempRES.MyTiebacks, tempRES.MyOptWall)
                                tempRES.MaxCost = DS2.Stages(DS2.GetNumberOfStages).Cost_S.C_Total
                            End If
                        End If
                    End If
                    ' Displacement filter: with code-based design, a candidate is kept only when
                    ' the first setting of stage 0's code is a service check and DXmax is within
                    ' LimitDxMax, and a non-service code drops it. Without codes only the DXmax
                    ' test applies; with the option off every candidate is kept.
                    If OptionControlDisplacements Then
                        If DS2.Stages(0).SoilCode_Use Or DS2.Stages(0).UseMultipleCodes Then

                            Dim MyCode As New General_SoilCode
                            Call Reset_SoilCode(MyCode)
                            Call DS2.Return_TempUserCode(0, 0, MyCode)
                            If MyCode.S(0).IsService Then 'SERVICE
                                If tempRES.DXmax <= LimitDxMax Then
                                    Results_Option_1_Support.Add(tempRES)
                                End If
                            Else
                                'do nothing.
                            End If
                        Else
                            If tempRES.DXmax <= LimitDxMax Then
                                Results_Option_1_Support.Add(tempRES)
                            End If
                        End If
                    Else
                        Results_Option_1_Support.Add(tempRES)
                    End If

                    If Not PBAR Is Nothing Then
                        ' ProgressBar throws when Value goes past Maximum, so the bar wraps to its
                        ' minimum before stepping past the end.
                        If PBAR.Value = PBAR.Maximum Then PBAR.Value = PBAR.Minimum
                        PBAR.Value += 1
                        PBAR.Refresh()
                    End If

                End If
            Next


            'Now select the best option:
            Dim listOfStrings() As String
            If Results_Option_1_Support.Count > 0 Then ReDim listOfStrings(Results_Option_1_Support.Count - 1)
            ' The preselected index is the candidate with the lowest Mmax strictly below the
            ' original value. Example: original 120 and candidates 130, 110, 95 give index 2; if
            ' none is below 120 the index stays -1 and ties keep the earlier candidate.
            For i = 0 To Results_Option_1_Support.Count - 1
                If Results_Option_1_Support(i).Mmax < M_Sec_max Then
                    temptask = i
                    M_Sec_max = Results_Option_1_Support(i).Mmax
                End If
                ' Every candidate gets a summary line for the selection dialog, not only the
                ' improving ones.
                listOfStrings(i) = ReturnSummaryStringOneSupport(Results_Option_1_Support(i), DS.ProjectInfo, P3.DEEP_COST(0))
            Next
            ' With messages on, the dialog opens on the best index and the user's pick, when 0 or
            ' more, replaces it; with messages off the best index is applied directly, and nothing
            ' is applied when none improved.
            If OptShowMSG Then
                If temptask >= 0 Then
                    Dim SlabsSelector As New FRM_OptimizeSlabsSelect(listOfStrings, "Select which configuration you would like", "Design section optimization results", temptask)
                    If SlabsSelector.MyVAL >= 0 Then
                        temptask = SlabsSelector.MyVAL
                    End If
                Else
                    MsgBox("Initial configuration has smallest wall bending moments", 0 + vbOKOnly, "DeepEX Warning: Optimization results")
                End If
            End If
            If temptask >= 0 Then
                If TXT_Up IsNot Nothing Then TXT_Up.Text = "Analyze design section " & DS.Name & " with one support at  El. " & Math.Round(Results_Option_1_Support(temptask).ELsp, 3).ToString & DS.ProjectInfo.UnitL & vbCrLf : TXT_Up.Refresh()
                ' Applies the chosen layout to the real section: move its support and excavation,
                ' then, when the candidate carried a redesigned wall, copy that wall into the
                ' project's section for wall 0 with the record's tiebacks, struts and support
                ' lengths, and recheck the stages before the final calculation.
                Call AdjustModelOneSupportExcavationLevels(DS, Results_Option_1_Support(temptask).ELsp, deltaEL, P3)
                If Not Results_Option_1_Support(temptask).MyOptWall Is Nothing Then
                    Call CopyWallSection(Results_Option_1_Support(temptask).MyOptWall, P3.WallSections(DS.MyWall(0).MyWallIndex), False, False, False)
                    Call TiebackCopyArray(Results_Option_1_Support(temptask).MyTiebacks, P3.Tiebacks)
                    Call Strut.StrutArrayCopy(Results_Option_1_Support(temptask).MyStruts, P3.Struts)
                    Call SetDSSupportFactorsFromTempRes(Results_Option_1_Support(temptask), DS)
                    Call Recheck_Stages(DS.ProjectInfo, DS, P3)
                    Call Recheck_StagesAndItems(DS, 0, P3)
                End If
                DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, False, True, False)
                DS2.SetMaxMinMomentsReactions(P3.WallSections)
            End If

            If Not PBAR Is Nothing Then PBAR.Visible = False
        End Sub


        ''' <summary>
        ''' Records Lfix, Lfree and Index for each support in DS.Supports order, replacing any lists
        ''' the record held; SetDSSupportFactorsFromTempRes relies on that order.
        ''' </summary>
        Public Sub SetSupportFactorsLengths(ByRef tempRES As DesignSectionSummaryOneSupport, ByRef DS As DesignSection)
            tempRES.Lfix = New List(Of Double)
            tempRES.Lfree = New List(Of Double)
            tempRES.SPindx = New List(Of Integer)
            For Each Sop In DS.Supports
                tempRES.Lfix.Add(Sop.Lfix)
                tempRES.Lfree.Add(Sop.Lfree)
                tempRES.SPindx.Add(Sop.Index)
            Next
        End Sub
        ''' <summary>
        ''' Same recording for the multi-support record.
        ''' </summary>
        Public Sub SetSupportFactorsLengths(ByRef tempRES As DesignSectionSummaryMultSupport, ByRef DS As DesignSection)
            tempRES.Lfix = New List(Of Double)
            tempRES.Lfree = New List(Of Double)
            tempRES.SPindx = New List(Of Integer)
            For Each Sop In DS.Supports
                tempRES.Lfix.Add(Sop.Lfix)
                tempRES.Lfree.Add(Sop.Lfree)
                tempRES.SPindx.Add(Sop.Index)
            Next
        End Sub

        ''' <summary>
        ''' Writes the recorded lengths and indexes back by position, so DS must have the same
        ''' supports in the same order as when recorded; a record with fewer entries than DS has
        ''' supports makes the list indexer throw.
        ''' </summary>
        Public Sub SetDSSupportFactorsFromTempRes(ByRef tempRES As DesignSectionSummaryOneSupport, ByRef DS As DesignSection)
            Dim i As Integer = -1
            For Each Sop In DS.Supports
                i += 1
                Sop.Lfix = tempRES.Lfix(i)
                Sop.Lfree = tempRES.Lfree(i)
                Sop.Index = tempRES.SPindx(i)
            Next
        End Sub


        ''' <summary>
        ''' Multi-support counterpart of the write-back above, with the same order requirement.
        ''' </summary>
        Public Sub SetDSSupportFactorsFromTempRes(ByRef tempRES As DesignSectionSummaryMultSupport, ByRef DS As DesignSection)
            Dim i As Integer = -1
            For Each Sop In DS.Supports
                i += 1
                Sop.Lfix = tempRES.Lfix(i)
                Sop.Lfree = tempRES.Lfree(i)
                Sop.Index = tempRES.SPindx(i)
            Next
        End Sub

        ''' <summary>
        ''' One line per single-support candidate for the selection dialog: elevation to 3 decimals,
        ''' moment, wall length and reaction, then cost only when above 0, displacement only when
        ''' LimitDxMax is non-zero, and the redesigned wall when one exists.
        ''' </summary>
        Private Function ReturnSummaryStringOneSupport(ByRef R As DesignSectionSummaryOneSupport, ByRef MyPI As ProjectInformation, ByRef DEEP_COST As COST) As String
            Dim retstr As String = "Support at El. " & Math.Round(R.ELsp, 3) & ", " _
            & "Mmax=" & Math.Round(R.Mmax, MyPI.RoundM) & MyPI.UnitM & "/" & MyPI.UnitL & ", " _
            & "Wall Length= " & Math.Round(R.Lwall, 3) & MyPI.UnitL & ", " _
            & "Support reaction = " & Math.Round(R.Rmax, MyPI.RoundF) & MyPI.UnitF & "/" & MyPI.UnitL
            If R.MaxCost > 0 Then
                retstr = retstr & ", Cost= " & Math.Round(R.MaxCost, 2) & DEEP_COST.CUR.DES
            End If
            If Me.LimitDxMax <> 0 Then
                retstr = retstr & ", dx= " & Math.Round(R.DXmax, MyPI.RoundDX) & MyPI.UnitD
            End If
            If Not (R.MyOptWall Is Nothing) Then
                retstr = retstr & "," & RETURN_WallStringSTR(R.MyOptWall, ",", MyPI.UnitSystem, MyPI, Nothing, 0, True, Project3D)
            End If
            Return retstr
        End Function




        ''' <summary>
        ''' The new excavation level is ELsup − ExcBelow. Only the support's first active stage and
        ''' the stage before it are changed, the latter only when its index is above 0, and each
        ''' only when the new level is below the stage-0 ground level. Example: support at 90 and
        ''' ExcBelow 2 give 88; with ground at 100 those surfaces move to 88. The support's Z is
        ''' then set and wall 0 is rechecked.
        ''' </summary>
        Public Sub AdjustModelOneSupportExcavationLevels(ByRef DS As DesignSection, ByRef ELsup As Double, ByRef ExcBelow As Double, ByRef P3 As Project3D_Deep)
            Dim excavel As Double = ELsup - ExcBelow
            Dim FirstDrivingStage As Integer = SupportGetFirstActiveStage(DS.Supports(0))
            Dim NStages As Integer = DS.GetNumberOfStages
            Dim DrSIDE As Integer = 0
            Dim tmpEL As Double = DS.GetGroundLevel(0, 0)
            For i = 0 To NStages
                Dim tempGL As Double = DS.GetGroundLevel(0, i)
                Dim tempEXL As Double = DS.GetExcavationLevel(0, i)

                Select Case i
                    Case FirstDrivingStage - 1
                        If (FirstDrivingStage - 1) > 0 Then
                            If excavel < tmpEL Then
                                ' The side passed is minus DR_Side: DR_Side 1 gives -1 (left
                                ' surface), -1 gives 1 (right), and 0 gives 0, which
                                ' AdjustStageSurface also treats as left.
                                Call AdjustStageSurface(DS.Stages(i), excavel, -1 * (DS.Stages(i).DR_Side))
                            End If
                        End If
                    Case FirstDrivingStage
                        If excavel < tmpEL Then
                            Call AdjustStageSurface(DS.Stages(i), excavel, -1 * (DS.Stages(i).DR_Side))
                        End If
                    Case Else

                End Select
            Next
            DS.Supports(0).Z = ELsup
            Recheck_StagesAndItems(DS, 0, P3)
        End Sub

        ''' <summary>
        ''' Moves one stage surface to excEL. A level surface, or one SingleStageSurfaceAlpha
        ''' accepts, is shifted whole by excEL minus its first point's Y. Otherwise only points at a
        ''' reference elevation (the last point for the left surface, the first for the right),
        ''' compared to 3 decimals, are set to excEL. Side values other than -1, 0 and 1 change
        ''' nothing.
        ''' </summary>
        Public Sub AdjustStageSurface(ByRef ST As Stage, ByRef excEL As Double, ByRef MySide As Integer)
            Dim DRadialsupport As Double
            Select Case MySide
                Case -1, 0  'left side
                    If CheckSurfaceIsLevel(ST.SurfaceL) = True Then
                        Dim oldEL As Double = ST.SurfaceL(0).Y
                        Call MoveSurfaceEL(ST.SurfaceL, excEL - oldEL)
                    Else
                        If SingleStageSurfaceAlpha(DRadialsupport, ST, True) Then
                            Dim oldEL As Double = ST.SurfaceL(0).Y
                            Call MoveSurfaceEL(ST.SurfaceL, excEL - oldEL)
                        Else
                            ' Example: left points at Y 100, 95, 95 with excEL 88 become 100, 88,
                            ' 88.
                            Dim oldEL As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
                            For i = 0 To ST.SurfaceL.GetUpperBound(0)
                                If Math.Round(oldEL, 3) = Math.Round(ST.SurfaceL(i).Y, 3) Then
                                    ST.SurfaceL(i).Y = excEL
                                End If
                            Next
                        End If
                    End If
                Case 1
                    If CheckSurfaceIsLevel(ST.SurfaceR) = True Then
                        Dim oldEL As Double = ST.SurfaceR(0).Y
                        Call MoveSurfaceEL(ST.SurfaceR, excEL - oldEL)

                    Else
                        If SingleStageSurfaceAlpha(DRadialsupport, ST, False) Then
                            Dim oldEL As Double = ST.SurfaceR(0).Y
                            Call MoveSurfaceEL(ST.SurfaceR, excEL - oldEL)
                        Else
                            Dim oldEL As Double = ST.SurfaceR(0).Y
                            For i = 0 To ST.SurfaceR.GetUpperBound(0)
                                If Math.Round(oldEL, 3) = Math.Round(ST.SurfaceR(i).Y, 3) Then
                                    ST.SurfaceR(i).Y = excEL
                                End If
                            Next
                        End If
                    End If

            End Select
        End Sub

        Public Sub OptimizeMultipleSupportModel(ByRef DS As DesignSection)
        End Sub

        ''' <summary>
        ''' Builds every combination of candidate elevations for the varied supports, asks the user
        ''' to confirm the count, analyses them on one or several threads, sorts the results by
        ''' moment and applies the chosen one to DS. Position k of each combination belongs to the
        ''' support iSUP(k).
        ''' </summary>
        Public Sub OptimizeMultSupportsModelGivenNumberOfSupports(ByRef DS As DesignSection,
                                                                  ByRef DSindex As Integer,
                                                                  ByRef TXT_Up As TextBox,
                                                                  ByRef TXT_Msg As TextBox,
                                                                  ByRef PBAR As ProgressBar,
                                                                  ByRef PBARbase As Integer,
                                                                  ByRef MyFRM As FormMainNew,
                                                                  ByRef OptShowMSG As Boolean,
                                                                  ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                                  ByRef P3 As Project3D_Deep)
            If DS.Supports.Count = 0 Then Exit Sub

            ' Per stage, the support indexes of variations whose support first becomes active in
            ' that stage; AdjustModelForMultSupComb moves excavation only in those stages.
            Dim ValSupStages() As ListOfListOfInt = GenerateListOfSupportsToBeOptAllStages(DS)         'stage related suports.
            Dim ltemp As New List(Of ListOfListOfDouble)
            ' One elevation list per variation; a variation with an out-of-range SupportIndex gets
            ' an empty list.
            Dim ValSups As List(Of ListOfListOfDouble) = SetSupportElevationSearchLists(DS)                      'For each support the elevation step value of search
            Dim iNSup = SupportVariations.Count - 1

            Dim Valcombs As New List(Of ListOfListOfDouble) 'new list of combinations

            ' Cartesian product of the lists: lists of 3 and 4 elevations give 12 combinations.
            ' Empty lists are skipped by AddCombinationsFromL2toL1 and iSUP below skips the same
            ' out-of-range variations, so positions in a combination stay aligned with iSUP.
            For i = 0 To ValSups.Count - 1
                AddCombinationsFromL2toL1(Valcombs, ValSups(i).VAL)
            Next

            Dim iSUP As New List(Of Integer)
            Dim tempDSSupCount = DS.Supports.Count - 1
            For i = 0 To SupportVariations.Count - 1
                If SupportVariations(i).SupportIndex >= 0 And SupportVariations(i).SupportIndex <= tempDSSupCount Then
                    iSUP.Add(SupportVariations(i).SupportIndex)
                End If
            Next

            Dim deltaEL As Double = 2.0
            If DS.ProjectInfo.UnitSystem > 1 Then deltaEL = 0.5


            Dim DS2 As New DesignSection
            Call DS.Copy_DesignSection(DS2, True, True, True, True, True, True, True, True, True, True, False, False, True, P3)
            Call DS.Copy_DrivingSideStatus(DS2) 'selects the driving side


            Dim TotalCDP As Integer = Valcombs.Count - 1

            If Not PBAR Is Nothing Then
                PBAR.Maximum = (TotalCDP + PBARbase)
                PBAR.Visible = True
                PBAR.Value = PBARbase
            End If
            Dim ltemp_Tobeadded As String = Nothing
            If DS.IsCalculated = False Then
                ' When the section needs calculating, that run is timed and the whole search is
                ' estimated as (combinations + 2) × its time: 0.8 s with 10 combinations shows 9.6
                ' sec. No estimate is shown when the section was already calculated.
                Dim t1 As DateTime = Now
                DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, True, True, False)
                Dim t2 As DateTime = Now
                ltemp_Tobeadded = " (" & Math.Round((Valcombs.Count + 2) * (t2.Subtract(t1).TotalSeconds), 1) & " sec.)"
            End If

            ' Style 4 is Yes/No; everything below runs only when the user answers Yes.
            If MsgBox("We will be analyzing " & Valcombs.Count.ToString & " combinations. This could take a while" & ltemp_Tobeadded & "." & "Would you like to continue?", 4, ModMain.MyProgName & ":  Long calculation times") = MsgBoxResult.Yes Then

                ' The section's own peak moment, refreshed here, is the value a combination must
                ' beat to be preselected.
                DS.SetMaxMinMomentsReactions(P3.WallSections)
                Dim M_Sec_max As Double = DS.Mmax

                Dim Results_Option_N_Supports As New List(Of DesignSectionSummaryMultSupport)
                ' Worker threads get Nothing for the text boxes and form, so they update no
                ' control; the progress bar is driven from this thread by
                ' CheckForThreadCalcsToFinish.
                If MultiThread = True Then
                    'MULTITHREADING CODE:
                    Results_Option_N_Supports.AddRange(PerformMultiThreadIterations(DS, DSindex,
                                                                                    Nothing, Nothing, PBAR, PBARbase,
                                                                                    Nothing, OptShowMSG, MyScratch, Valcombs, iSUP, ValSupStages, deltaEL, P3))
                Else
                    ' Single threaded code:
                    Results_Option_N_Supports.AddRange(PerformSingleThreadIterations(DS, DSindex,
                                                                                     TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, OptShowMSG, MyScratch, Valcombs, iSUP, ValSupStages, deltaEL, P3))

                End If




                Dim temptask As Integer = -1
                'Organize response
                Dim RESPONSE() As String

                ' Exchange sort into ascending Mmax. Swap exchanges two records' contents by
                ' building new copies, and since VB copies list items passed ByRef back after the
                ' call, the new objects land in the list positions.
                If Results_Option_N_Supports.Count > 1 Then
                    For nq = 0 To Results_Option_N_Supports.Count - 2
                        For nr = nq + 1 To Results_Option_N_Supports.Count - 1
                            If Results_Option_N_Supports(nq).Mmax > Results_Option_N_Supports(nr).Mmax Then
                                DesignSectionSummaryMultSupport.Swap(Results_Option_N_Supports(nq), Results_Option_N_Supports(nr))
                            End If
                        Next
                    Next
                End If
                If Results_Option_N_Supports.Count > 0 Then ReDim RESPONSE(Results_Option_N_Supports.Count - 1)
                ' After sorting only index 0 can be below the original moment, so the preselection
                ' is 0 when the lowest result improves on the section and -1 otherwise.
                For i = 0 To Results_Option_N_Supports.Count - 1
                    If Results_Option_N_Supports(i).Mmax < M_Sec_max Then
                        temptask = i
                        M_Sec_max = Results_Option_N_Supports(i).Mmax
                    End If
                    RESPONSE(i) = ReturnSummaryStringMultSupport(Results_Option_N_Supports(i), DS.ProjectInfo, P3.DEEP_COST(0))
                Next
                If OptShowMSG Then
                    ' In multi-threaded runs the dialog opens even without an improving result,
                    ' with -1 given as the preselection.
                    If temptask >= 0 Or MultiThread = True Then
                        Dim SlabsSelector As New FRM_OptimizeSlabsSelect(RESPONSE, "Select which configuration you would like", "Design section optimization results", temptask)
                        If SlabsSelector.MyVAL >= 0 Then
                            temptask = SlabsSelector.MyVAL
                        End If
                    Else
                        MsgBox("Initial configuration has smallest wall bending moments", 0 + vbOKOnly, "DeepEX Warning: Optimization results")
                    End If
                End If

                If temptask >= 0 Then
                    If TXT_Up IsNot Nothing Then TXT_Up.Text = "Analyze design section " & DS.Name & " with " & ReturnSummaryStringMultSupport(Results_Option_N_Supports(temptask), DS.ProjectInfo, P3.DEEP_COST(0)) & DS.ProjectInfo.UnitL & vbCrLf : TXT_Up.Refresh()

                    ' The chosen elevations are copied into a fresh container so the adjustment
                    ' works from its own list rather than the record's.
                    Dim TTemp As New ListOfListOfDouble : TTemp.VAL.AddRange(Results_Option_N_Supports(temptask).ELsp)

                    ' The combination is applied to DS itself, followed by the redesigned members
                    ' when the record has a wall, and a final calculation.
                    Call AdjustModelForMultSupComb(DS, TTemp, iSUP, deltaEL, ValSupStages, P3)
                    If Not Results_Option_N_Supports(temptask).MyOptWall Is Nothing Then
                        Call CopyWallSection(Results_Option_N_Supports(temptask).MyOptWall, P3.WallSections(DS.MyWall(0).MyWallIndex), False, False, False)
                        Call TiebackCopyArray(Results_Option_N_Supports(temptask).MyTiebacks, P3.Tiebacks)
                        Call Strut.StrutArrayCopy(Results_Option_N_Supports(temptask).MyStruts, P3.Struts)
                        Call SetDSSupportFactorsFromTempRes(Results_Option_N_Supports(temptask), DS)
                        Call Recheck_Stages(DS.ProjectInfo, DS, P3)

                        Call Recheck_StagesAndItems(DS, 0, P3)
                    End If

                    DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, False, True, False)
                    DS.SetMaxMinMomentsReactions(P3.WallSections)

                End If

                If Not PBAR Is Nothing Then PBAR.Visible = False
            End If
        End Sub


        ''' <summary>
        ''' Runs PerformSingleIteration for each combination in order, keeps only non-Nothing
        ''' records (those that passed the displacement filter), and reports the elapsed time in a
        ''' message box before returning.
        ''' </summary>
        Public Function PerformSingleThreadIterations(ByRef DS As DesignSection,
                                                      ByRef DSindex As Integer,
                                                      ByRef TXT_Up As TextBox,
                                                      ByRef TXT_Msg As TextBox,
                                                      ByRef PBAR As ProgressBar,
                                                      ByRef PBARbase As Integer,
                                                      ByRef MyFRM As FormMainNew,
                                                      ByRef OptShowMSG As Boolean,
                                                      ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                      ByRef valCombs As List(Of ListOfListOfDouble),
                                                      ByRef iSUP As List(Of Integer),
                                                      ByRef valSupStages() As ListOfListOfInt,
                                                      ByRef DexcBelow As Double,
                                                      ByRef P3 As Project3D_Deep) As List(Of DesignSectionSummaryMultSupport)

            Dim t1 As DateTime = Now

            Dim resList As New List(Of DesignSectionSummaryMultSupport)
            Dim DS2 As New DesignSection
            If Not MyScratch Is Nothing Then MyScratch.IgnoreWrite = True  'Redirect all writing to scratch
            For i = 0 To valCombs.Count - 1
                Dim tempRES = PerformSingleIteration(DS, DSindex, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, OptShowMSG, MyScratch, valCombs(i), iSUP, valSupStages, DexcBelow, P3)
                If tempRES IsNot Nothing Then
                    resList.Add(tempRES)
                End If
            Next

            Dim tpast = Now.Subtract(t1).TotalSeconds
            MsgBox("Total calculation time: " & tpast & " sec")

            Return resList
        End Function


        ''' <summary>
        ''' Analyses one combination on a fresh copy of DS, so combinations do not change each other
        ''' or the original section. The record holds moment, reaction, elevations, each wall's
        ''' length, cost, displacement and copies of the project's tiebacks and struts; in wall mode
        ''' also the redesigned wall and supports with recomputed cost. Returns Nothing when the
        ''' displacement filter rejects it.
        ''' </summary>
        Function PerformSingleIteration(ByRef DS As DesignSection,
                                        ByRef DSindex As Integer,
                                        ByRef TXT_Up As TextBox,
                                        ByRef TXT_Msg As TextBox,
                                        ByRef PBAR As ProgressBar,
                                        ByRef PBARbase As Integer,
                                        ByRef MyFRM As FormMainNew,
                                        ByRef OptShowMSG As Boolean,
                                        ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                        ByRef valComb As ListOfListOfDouble,
                                        ByRef iSUP As List(Of Integer),
                                        ByRef valSupStages() As ListOfListOfInt,
                                        ByRef DexcBelow As Double,
                                        ByRef P3 As Project3D_Deep) As DesignSectionSummaryMultSupport
            Dim RedesignMsg As String = Nothing
            If Not MyScratch Is Nothing Then MyScratch.IgnoreWrite = True  'Redirect all writing to scratch
            ' Only the first elevation of the combination appears in the status text.
            If TXT_Up IsNot Nothing Then TXT_Up.Text = "Analyze design section " & DS.Name & " with supports at depth of " & Math.Round(valComb.VAL(0), 3).ToString & DS.ProjectInfo.UnitL & vbCrLf : TXT_Up.Refresh()
            Dim DS2 As New DesignSection 'load the final configuration of the section
            Call DS.Copy_DesignSection(DS2, True, True, True, True, True, True, True, True, True, True, False, False, True, P3)
            Call DS.Copy_DrivingSideStatus(DS2) 'selects the driving side

            Call AdjustModelForMultSupComb(DS2, valComb, iSUP, DexcBelow, valSupStages, P3)

            DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DS2, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, False, False, False)

            DS2.SetMaxMinMomentsReactions(P3.WallSections)

            Dim tempRES As New DesignSectionSummaryMultSupport()
            tempRES.Mmax = DS2.Mmax
            tempRES.Rmax = DS2.Rmax
            ' ELsp takes the combination's list object itself, not a copy, so the record and the
            ' combination share it.
            tempRES.ELsp = valComb.VAL
            For iw = 0 To DS2.GetNumberOfWalls()
                tempRES.Lwall.Add(DS2.Staging(iw).MyWall.L)
            Next

            If DS2.Stages(0).CostIsCalculated Then
                tempRES.MaxCost = DS2.Stages(DS2.GetNumberOfStages).Cost_S.C_Total
            End If
            tempRES.DXmax = DS2.GetMaxDX

            If Me.OptimizeWallMode > 0 Then
                Call TiebackCopyArray(P3.Tiebacks, tempRES.MyTiebacks)
                Call Strut.StrutArrayCopy(P3.Struts, tempRES.MyStruts)
                tempRES.MyOptWall = RedesignWallNewSingleDS(0, DSindex, False, 0, DS2, False, RedesignMsg, P3, False, -1)
                Call MOD_Redesign.Redesign_All_SupportsChangeSections(DS2, DS2.DEEP_RED, DSindex, RedesignMsg, P3, tempRES.MyTiebacks, tempRES.MyStruts, True)

                Call SetSupportFactorsLengths(tempRES, DS2)
                If DS2.Stages(0).CostIsCalculated = True Then
                    If Not (tempRES.MyOptWall Is Nothing) Then
                        Call COST_PerformAllCalculationsForDesignSectionBase(DS2, P3.Soils, P3,
                                                                             tempRES.MyStruts, tempRES.MyTiebacks, tempRES.MyOptWall)
                        tempRES.MaxCost = DS2.Stages(DS2.GetNumberOfStages).Cost_S.C_Total
                    End If
                End If
            Else
                Call TiebackCopyArray(P3.Tiebacks, tempRES.MyTiebacks)
                Call Strut.StrutArrayCopy(P3.Struts, tempRES.MyStruts)
            End If
            ' Same displacement filter as the single-support sweep, expressed as returns: Nothing
            ' means rejected.
            If OptionControlDisplacements Then
                If DS2.Stages(0).SoilCode_Use Or DS2.Stages(0).UseMultipleCodes Then

                    Dim MyCode As New General_SoilCode
                    Call Reset_SoilCode(MyCode)
                    Call DS2.Return_TempUserCode(0, 0, MyCode)
                    If MyCode.S(0).IsService Then 'SERVICE
                        If tempRES.DXmax <= LimitDxMax Then
                            Return tempRES
                        End If
                    Else
                        'do nothing.
                    End If
                Else
                    If tempRES.DXmax <= LimitDxMax Then
                        Return tempRES
                    End If
                End If
                Return Nothing
            Else
                Return tempRES
            End If
        End Function

        ''' <summary>
        ''' Thread version of PerformSingleIteration. It works on the thread's own DesignSection in
        ''' place, without copying, so each combination starts from the supports and surfaces the
        ''' previous combination in that thread left, and the varied supports' Z are overwritten
        ''' each time. OverrideFileNo goes to the wall redesign; tiebacks and struts are copied into
        ''' the record only in wall mode.
        ''' </summary>
        Function PerformSingleIterationMulti(ByRef DSnew As DesignSection,
                                        ByRef DSindex As Integer,
                                        ByRef TXT_Up As TextBox,
                                        ByRef TXT_Msg As TextBox,
                                        ByRef PBAR As ProgressBar,
                                        ByRef PBARbase As Integer,
                                        ByRef MyFRM As FormMainNew,
                                        ByRef OptShowMSG As Boolean,
                                        ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                        ByRef valComb As ListOfListOfDouble,
                                        ByRef iSUP As List(Of Integer),
                                        ByRef valSupStages() As ListOfListOfInt,
                                        ByRef DexcBelow As Double,
                                        ByRef P3 As Project3D_Deep,
                                        ByVal OverrideFileNo As Integer) As DesignSectionSummaryMultSupport

            If Not MyScratch Is Nothing Then MyScratch.IgnoreWrite = True  'Redirect all writing to scratch
            If TXT_Up IsNot Nothing Then TXT_Up.Text = "Analyze design section " & DSnew.Name & " with supports at depth of " & Math.Round(valComb.VAL(0), 3).ToString & DSnew.ProjectInfo.UnitL & vbCrLf : TXT_Up.Refresh()

            Call AdjustModelForMultSupComb(DSnew, valComb, iSUP, DexcBelow, valSupStages, P3)
            DeepCalculatorSimple.CalculateALLnew(P3, MyScratch, DSnew, TXT_Up, TXT_Msg, DSindex, PBAR, PBARbase, MyFRM, False, False, False)
            DSnew.SetMaxMinMomentsReactions(P3.WallSections)

            Dim tempRES As New DesignSectionSummaryMultSupport()
            tempRES.Mmax = DSnew.Mmax
            tempRES.Rmax = DSnew.Rmax
            tempRES.ELsp = valComb.VAL
            For iw = 0 To DSnew.GetNumberOfWalls()
                tempRES.Lwall.Add(DSnew.Staging(iw).MyWall.L)
            Next


            If DSnew.Stages(0).CostIsCalculated Then
                tempRES.MaxCost = DSnew.Stages(DSnew.GetNumberOfStages).Cost_S.C_Total
            End If
            tempRES.DXmax = DSnew.GetMaxDX
            Dim RedesignMsg As String = Nothing
            If Me.OptimizeWallMode > 0 Then
                tempRES.MyOptWall = RedesignWallNewSingleDS(0, DSindex, False, 0, DSnew, False, RedesignMsg, P3, False, OverrideFileNo)
                Call TiebackCopyArray(P3.Tiebacks, tempRES.MyTiebacks)
                Call Strut.StrutArrayCopy(P3.Struts, tempRES.MyStruts)
                Call MOD_Redesign.Redesign_All_SupportsChangeSections(DSnew, DSnew.DEEP_RED, DSindex, RedesignMsg, P3, tempRES.MyTiebacks, tempRES.MyStruts, True)

                Call SetSupportFactorsLengths(tempRES, DSnew)
                If DSnew.Stages(0).CostIsCalculated = True Then
                    If Not (tempRES.MyOptWall Is Nothing) Then
                        Call COST_PerformAllCalculationsForDesignSectionBase(DSnew, P3.Soils, P3, tempRES.MyStruts, tempRES.MyTiebacks, tempRES.MyOptWall)
                        tempRES.MaxCost = DSnew.Stages(DSnew.GetNumberOfStages).Cost_S.C_Total
                    End If
                End If
            End If
            If OptionControlDisplacements Then
                If DSnew.Stages(0).SoilCode_Use Or DSnew.Stages(0).UseMultipleCodes Then

                    Dim MyCode As New General_SoilCode
                    Call Reset_SoilCode(MyCode)
                    Call DSnew.Return_TempUserCode(0, 0, MyCode)
                    If MyCode.S(0).IsService Then 'SERVICE
                        If tempRES.DXmax <= LimitDxMax Then
                            Return tempRES
                        End If
                    Else
                        'do nothing.
                    End If
                Else
                    If tempRES.DXmax <= LimitDxMax Then
                        Return tempRES
                    End If
                End If
                Return Nothing
            Else
                Return tempRES
            End If
        End Function


        ''' <summary>
        ''' Splits the combinations into one contiguous block per thread, starts a thread per block
        ''' running CalculateForThread, then waits in CheckForThreadCalcsToFinish until the shared
        ''' completed count reaches the combination count, aborts the threads and returns the shared
        ''' result list. The order of results depends on which thread finishes a combination first.
        ''' </summary>
        Public Function PerformMultiThreadIterations(ByRef DS As DesignSection,
                                                     ByRef DSindex As Integer,
                                                     ByRef TXT_Up As TextBox,
                                                     ByRef TXT_Msg As TextBox,
                                                     ByRef PBAR As ProgressBar,
                                                     ByRef PBARbase As Integer,
                                                     ByRef MyFRM As FormMainNew,
                                                     ByRef OptShowMSG As Boolean,
                                                     ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                     ByRef valCombs As List(Of ListOfListOfDouble),
                                                     ByRef iSUP As List(Of Integer),
                                                     ByRef valSupStages() As ListOfListOfInt,
                                                     ByRef DexcBelow As Double,
                                                     ByRef P3 As Project3D_Deep)

            Dim results As New List(Of DesignSectionSummaryMultSupport) 'Results
            Dim Trealists As New List(Of Thread)


            Dim totalIterations As Integer = valCombs.Count 'Iterations Count

            OptDSThreader = New List(Of DSmultiThreader)

            ' resultMulti and results are the same list, so what the threads add is what is
            ' returned.
            resultMulti = results

            Dim ttotal As DateTime = Now


            Dim resList As New List(Of DesignSectionSummaryMultSupport)
            Dim DSindexThreaded As Integer = DSindex
            Dim DS2 As New DesignSection
            Dim PbarBasethreads = PBARbase
            Dim OptShowMSG2 As Boolean = False
            Dim issup2 As List(Of Integer) = iSUP
            Dim VALCOMBs2 As List(Of ListOfListOfDouble) = valCombs
            Dim valSupStages2() As ListOfListOfInt = valSupStages
            Dim dexc2 As Double = DexcBelow
            ' The thread count is the processor count, capped by MaxThreads, but the cap never
            ' drops below 4. Example: 8 processors with MaxThreads 2 give 4 threads; 16 processors
            ' with MaxThreads 32 give 16. No more threads than combinations (but at least one) are
            ' started, so every thread gets a block of at least one.
            Dim nprocMax As Integer = Math.Max(1, Math.Min(valCombs.Count, Math.Min(Environment.ProcessorCount, Math.Max(4, MaxThreads))))

            Dim TotalDSiterations As Integer = valCombs.Count

            Dim SCRS As New List(Of ScratchWriter)
            Dim pros As New List(Of Integer)
            Dim optThreader As New List(Of DSmultiThreader)
            ' Every worker starts from a copy of this one DS2; each DSmultiThreader makes its own
            ' copy in its constructor.
            Call DS.Copy_DesignSection(DS2, True, True, True, True, True, True, True, True, True, True, False, True, True, P3)

            ' Progress and completion counters are reset before any thread starts, since
            ' CheckForThreadCalcsToFinish waits for CurrentTotal to reach the total.
            GlobalPBARvalue = 0
            Dim excavationMaxes As New List(Of Boolean)
            Dim readyforNext = True
            Dim lastidOFCombination As Integer = 0

            ' Block size and remainder: the first nrem threads take one extra combination, and
            ' lastidOFCombination shifts later blocks by the extras handed out. Example: 10
            ' combinations on 4 threads give size 2 and remainder 2, so the blocks are 0–2, 3–5,
            ' 6–7 and 8–9.
            Dim ssasse As Integer = CInt(Math.Floor(TotalDSiterations / nprocMax))
            Dim nrem = TotalDSiterations - ssasse * nprocMax
            DSmultiThreader.CurrentTotal = 0

            For i = 0 To nprocMax - 1
                Dim sublist2 As New List(Of ListOfListOfDouble)
                Dim isfirst As Boolean = True
                For k = 0 To ssasse - 1
                    ' The placeholder is replaced by the combination object from valCombs itself,
                    ' so blocks reference the same combinations rather than copies.
                    sublist2.Add(New ListOfListOfDouble)
                    sublist2(k) = valCombs(k + i * ssasse + lastidOFCombination)
                    If k = (ssasse - 1) And nrem > 0 Then
                        sublist2.Add(New ListOfListOfDouble)
                        sublist2(k + 1) = valCombs(k + 1 + i * ssasse + lastidOFCombination)
                        nrem = nrem - 1
                        lastidOFCombination = lastidOFCombination + 1
                        VALCOMBs2 = sublist2
                    ElseIf k = (ssasse - 1) And nrem <= 0 Then
                        VALCOMBs2 = sublist2
                    End If
                Next
                ' isfirst is True on every pass and is given as OptDoNotWriteScratch, so no worker
                ' gets a scratch writer.
                OptDSThreader.Add(New DSmultiThreader(i, VALCOMBs2, DS2, dexc2, DSindexThreaded, OptShowMSG2, issup2, valSupStages2, PbarBasethreads, isfirst, P3))
                ' Hands this block's index to the thread about to start; CalculateForThread reads
                ' it first thing, and the pause and DoEvents after Start let that happen before
                ' the next pass changes it.
                iDSThreader = i
                Trealists.Add(New Thread(AddressOf CalculateForThread))
                Trealists(i).Priority = ThreadPriority.Highest
                ' ManagedThreadId is assigned when the Thread object is created, so it can be
                ' stored as the worker's ProcessorID before Start.
                OptDSThreader(i).setProcessor(Trealists(i).ManagedThreadId)
                Trealists(i).Start()

                wait(1)
                Application.DoEvents()
            Next

            ' Blocks this thread, pumping UI events, until every combination is counted; rejected
            ' combinations count too, as CurrentTotal rises whether or not a record is added.
            Call CheckForThreadCalcsToFinish(PBAR, totalIterations)

            For Each ti In Trealists
                ti.Abort()
            Next

            MsgBox(valCombs.Count & " combinations analyzed in : " & Math.Round(Now.Subtract(ttotal).TotalSeconds, 3) & " seconds.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Performance Report")
            Return resultMulti
        End Function


        ''' <summary>
        ''' Worker body: copies the shared iDSThreader into a local at once, then analyses each
        ''' combination of that block with PerformSingleIterationMulti on the block's own
        ''' DesignSection. Every worker passes the module-level Project3D. The counters and the
        ''' result list change only inside SyncLock on resultMulti, so concurrent updates do not
        ''' interleave.
        ''' </summary>
        Public Sub CalculateForThread()
            Dim ThreadNumber As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
            Dim iDStoBeCalculated As Integer = iDSThreader

            For iterations = 0 To OptDSThreader(iDStoBeCalculated).valCombs.Count - 1
                OptDSThreader(iDStoBeCalculated).My_scratchStartFile()
                ' Worker number plus a fixed offset, passed as OverrideFileNo so each worker hands
                ' the wall redesign a different number.
                Dim prn = 125 + OptDSThreader(iDStoBeCalculated).ProcessorNumber
                Dim DSRESULT As DesignSectionSummaryMultSupport = PerformSingleIterationMulti(OptDSThreader(iDStoBeCalculated).DS,
                                              OptDSThreader(iDStoBeCalculated).dsindex,
                                              Nothing, Nothing, Nothing, OptDSThreader(iDStoBeCalculated).pbarbase,
                                              Nothing, OptDSThreader(iDStoBeCalculated).OptShowMSG,
                                              OptDSThreader(iDStoBeCalculated).My_Scratch, OptDSThreader(iDStoBeCalculated).valCombs(iterations), OptDSThreader(iDStoBeCalculated).iSUP, OptDSThreader(iDStoBeCalculated).valSupStages, OptDSThreader(iDStoBeCalculated).DexcBelow, Project3D, prn)

                SyncLock resultMulti
                    GlobalPBARvalue += 1

                    DSmultiThreader.CurrentTotal += 1
                    If Not DSRESULT Is Nothing Then
                        resultMulti.Add(DSRESULT)
                    End If
                End SyncLock
                OptDSThreader(iDStoBeCalculated).My_scratchClosefile()

            Next
        End Sub


        ''' <summary>
        ''' Sets the bar and repaints it; any exception, such as a value outside Minimum to Maximum,
        ''' is caught so the display cannot stop the wait loop.
        ''' </summary>
        Public Sub UpdateProgressBar(ByRef PBAR As ProgressBar, ByRef VAL As Integer)

            If Not PBAR Is Nothing Then
                Try
                    PBAR.Value = VAL
                    PBAR.Invalidate()
                    PBAR.Refresh()
                    Application.DoEvents()
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Rescales the bar to 0..TotalCombs, then polls the shared completed count with short
        ''' pauses, refreshing the bar only when the count changed since the last look, and returns
        ''' once CurrentTotal reaches TotalCombs.
        ''' </summary>
        Public Sub CheckForThreadCalcsToFinish(ByRef ProgressBar1 As ProgressBar, ByRef TotalCombs As Integer)
            Dim totalasked As Integer = 0
            ProgressBar1.Value = 0
            ProgressBar1.Maximum = TotalCombs
            ProgressBar1.Minimum = 0


            Dim totalcopies = DeepCalculatorSimple.ToBeCalculatedDS.Count
            While (DSmultiThreader.CurrentTotal < TotalCombs)
                Dim pbarReportCopy = ProgressBar1.Value

                wait(1)

                If DSmultiThreader.CurrentTotal <> totalasked Then
                    Call UpdateProgressBar(ProgressBar1, GlobalPBARvalue)
                    Application.DoEvents()
                    totalasked = DSmultiThreader.CurrentTotal

                End If
            End While

        End Sub


        ''' <summary>
        ''' One entry per stage, indexes 0 to GetNumberOfStages; stages without a varied support get
        ''' an empty list rather than Nothing.
        ''' </summary>
        Public Function GenerateListOfSupportsToBeOptAllStages(ByRef DS As DesignSection) As ListOfListOfInt()
            Dim ValSupStages(DS.GetNumberOfStages) As ListOfListOfInt
            For i = 0 To DS.GetNumberOfStages
                ValSupStages(i) = New ListOfListOfInt
                Dim ltmep As New List(Of Integer)
                ltmep = ListOfSupportsToBeOptAtStage(i, DS)
                If ltmep.Count > 0 Then
                    ValSupStages(i).VAL.AddRange(ltmep)
                End If
            Next
            Return ValSupStages
        End Function

        ''' <summary>
        ''' Collects, in SupportVariations order, the index of each variation whose support first
        ''' becomes active at stage MyN; AndAlso stops before DS.Supports is indexed with an
        ''' out-of-range value. Two variations on the same support add its index twice.
        ''' </summary>
        Public Function ListOfSupportsToBeOptAtStage(ByRef MyN As Integer, ByRef DS As DesignSection) As List(Of Integer)
            Dim retval As New List(Of Integer)
            For i = 0 To Me.SupportVariations.Count - 1
                If Me.SupportVariations(i).SupportIndex >= 0 AndAlso
                    Me.SupportVariations(i).SupportIndex <= (DS.Supports.Count - 1) AndAlso
                        DS.GetSupportFirstStage(DS.Supports(Me.SupportVariations(i).SupportIndex)) = MyN Then
                    retval.Add(Me.SupportVariations(i).SupportIndex)
                End If
            Next
            Return retval
        End Function


        ''' <summary>
        ''' Returns an empty list for an out-of-range SupportIndex or a section without supports;
        ''' otherwise generates elevations measured from the top of the wall carrying the support.
        ''' EL_STEP is ByRef all the way down, so a zero step replaced by GenerateListOfElevations
        ''' is written back to the caller's variable.
        ''' </summary>
        Public Function SetSupportElevationSearchList(ByRef DS As DesignSection,
                                                      ByRef SOV As SupportOptimizeVariation,
                                                      ByRef EL_STEP As Double) As List(Of Double)

            Dim retval As New List(Of Double)
            If SOV.SupportIndex < 0 Then Return retval
            If DS.Supports.Count = 0 Then Return retval
            If SOV.SupportIndex > DS.Supports.Count - 1 Then Return retval
            Dim MyWall As Integer = DS.Supports(SOV.SupportIndex).WallIndex
            Dim iStageFIRST As Integer = DS.GetSupportFirstStage(DS.Supports(SOV.SupportIndex))
            Dim MyWallTop As Double = DS.Staging(MyWall).MyWall.Top

            Return SOV.GenerateListOfElevations(MyWallTop, EL_STEP)

        End Function

        Private Function SetSupportElevationSearchLists(ByRef DS As DesignSection) As List(Of ListOfListOfDouble)

            Dim iNSup = SupportVariations.Count - 1
            Dim ValSups As New List(Of ListOfListOfDouble)
            For isup = 0 To iNSup
                ' Me.DepthStep is passed ByRef, so a DepthStep of 0 is set to the unit default
                ' during this call.
                Dim ListOfElevations As List(Of Double) = SetSupportElevationSearchList(DS, SupportVariations(isup), Me.DepthStep)
                Dim tempLL = New ListOfListOfDouble
                tempLL.VAL.AddRange(ListOfElevations)
                ValSups.Add(tempLL)
            Next
            Return ValSups

        End Function


        ''' <summary>
        ''' Fills ELL and ELR with one entry per wall, then, for each varied support first active at
        ''' stage MyN, records its elevation against its wall: in ELR when that wall's driving side
        ''' in the stage is -1 or 0, in ELL when it is 1. Supports of type 0, 1 or 3 that end on
        ''' another wall also record on that end wall, but only when GetNumberOfWalls is above 0.
        ''' </summary>
        Private Sub GenerateExcavationELSeachwallSide(ByRef MyN As Integer,
                                        ByRef ELL As List(Of ListOfListOfDouble),
                                        ByRef ELR As List(Of ListOfListOfDouble),
                                        ByRef DS As DesignSection,
                                        ByRef ValSupStages() As ListOfListOfInt)

            Dim iNValSup As Integer = ValSupStages(MyN).VAL.Count - 1
            'Go through all walls and create lists for all walls.
            For i = 0 To DS.GetNumberOfWalls()
                ELL.Add(New ListOfListOfDouble)
                ELR.Add(New ListOfListOfDouble)
            Next
            For i = 0 To iNValSup
                Dim SupportInQuest As Support = DS.Supports(ValSupStages(MyN).VAL.Item(i))

                Dim WallIlook = SupportInQuest.WallIndex
                Select Case DS.Staging(WallIlook).S(MyN).DR_Side
                    Case -1, 0
                        ELR(WallIlook).VAL.Add(SupportInQuest.Z)
                    Case 1
                        ELL(WallIlook).VAL.Add(SupportInQuest.Z)
                End Select

                If DS.GetNumberOfWalls > 0 Then
                    If (SupportInQuest.Type = 0) Or
                        (SupportInQuest.Type = 1) Or
                        (SupportInQuest.Type = 3) Then
                        ' The end wall is used only when it differs from the start wall, so one
                        ' wall does not get the same elevation twice from one support.
                        If SupportInQuest.WallIndexEnd >= 0 And (Not SupportInQuest.WallIndexEnd = SupportInQuest.WallIndex) Then
                            WallIlook = SupportInQuest.WallIndexEnd
                            Select Case DS.Staging(WallIlook).S(MyN).DR_Side
                                Case -1, 0
                                    ELR(WallIlook).VAL.Add(SupportInQuest.Z)
                                Case 1
                                    ELL(WallIlook).VAL.Add(SupportInQuest.Z)
                            End Select
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Reduces each wall side to one level: the lowest recorded support elevation minus
        ''' LowerELs. Example: [90, 86] with 2 becomes [84], [90] becomes [88], and an empty list
        ''' stays empty so that side is left alone.
        ''' </summary>
        Private Sub DetermineLowestApplicableEls(ByRef ELL As List(Of ListOfListOfDouble),
                                                 ByRef ELR As List(Of ListOfListOfDouble),
                                                 Optional ByVal LowerELs As Double = 0)
            For i = 0 To ELL.Count - 1
                If ELL(i).VAL.Count > 1 Then
                    Dim lowest = Mod_Math.List_FindMIN(ELL(i).VAL) - LowerELs
                    ELL(i).VAL.Clear()
                    ELL(i).VAL.Add(lowest)
                ElseIf ELL(i).VAL.Count = 1 Then
                    ELL(i).VAL(0) -= LowerELs
                Else
                End If
            Next
            For i = 0 To ELR.Count - 1
                If ELR(i).VAL.Count > 1 Then
                    Dim lowest = Mod_Math.List_FindMIN(ELR(i).VAL) - LowerELs
                    ELR(i).VAL.Clear()
                    ELR(i).VAL.Add(lowest)
                ElseIf ELR(i).VAL.Count = 1 Then
                    ELR(i).VAL(0) -= LowerELs
                Else
                End If
            Next

        End Sub


        ''' <summary>
        ''' Applies the levels to stage MyN: the outer left side of wall 0, each gap between
        ''' neighbouring walls, and the outer right side of the last wall. With
        ''' OptApplyAlsoToPrevious and MyN above 0, the surfaces are also copied into stage MyN − 1.
        ''' </summary>
        Private Sub AdjustSurfaceLevelsStageMultSup(ByRef MyN As Integer,
                                                    ByRef DS As DesignSection,
                                                    ByRef ELL As List(Of ListOfListOfDouble),
                                                    ByRef ELR As List(Of ListOfListOfDouble),
                                                    ByVal OptApplyAlsoToPrevious As Boolean)
            If ELL(0).VAL.Count > 0 Then
                Call AdjustStageSurface(DS.Staging(0).S(MyN), ELL(0).VAL(0), -1)
                If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(0).S(MyN).SurfaceL,
                                                                   DS.Staging(0).S(MyN - 1).SurfaceL)
            End If
            Dim nWalls As Integer = DS.GetNumberOfWalls()
            Dim Wi_R As Double
            If nWalls > 0 Then
                For i = 0 To nWalls - 1
                    If ELR(i).VAL.Count > 0 And ELL(i + 1).VAL.Count > 0 Then 'TWO WALLS
                        ' Where two walls face each other the lower of the two requested levels is
                        ' used and the adjusted surface is shared with the neighbour. Example: 84
                        ' on the right of wall 0 and 86 on the left of wall 1 give 84 for both.
                        Wi_R = Math.Min(ELR(i).VAL(0), ELL(i + 1).VAL(0))
                        Call AdjustStageSurface(DS.Staging(i).S(MyN), Wi_R, 1)
                        Call Copy_Surface(DS.Staging(i).S(MyN).SurfaceR, DS.Staging(i + 1).S(MyN).SurfaceL)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i).S(MyN).SurfaceR,
                                                                           DS.Staging(i).S(MyN - 1).SurfaceR)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i).S(MyN - 1).SurfaceR,
                                                                           DS.Staging(i + 1).S(MyN - 1).SurfaceL)
                    ElseIf ELR(i).VAL.Count = 0 And ELL(i + 1).VAL.Count > 0 Then 'end right GW
                        Call AdjustStageSurface(DS.Staging(i).S(MyN), ELL(i).VAL(0), -1)
                        Call Copy_Surface(DS.Staging(i + 1).S(MyN).SurfaceL, DS.Staging(i).S(MyN).SurfaceR)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i).S(MyN).SurfaceL,
                                                                           DS.Staging(i).S(MyN - 1).SurfaceL)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i + 1).S(MyN - 1).SurfaceL,
                                                                                                   DS.Staging(i).S(MyN - 1).SurfaceR)

                    ElseIf ELR(i).VAL.Count > 0 And ELL(i + 1).VAL.Count = 0 Then  'end left GW
                        Call AdjustStageSurface(DS.Staging(i + 1).S(MyN), ELR(i).VAL(0), -1)
                        Call Copy_Surface(DS.Staging(i + 1).S(MyN).SurfaceL, DS.Staging(i).S(MyN).SurfaceR)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i).S(MyN).SurfaceL,
                                                                           DS.Staging(i).S(MyN - 1).SurfaceL)
                        If OptApplyAlsoToPrevious = True And MyN > 0 Then Call Copy_Surface(DS.Staging(i + 1).S(MyN - 1).SurfaceL,
                                                                           DS.Staging(i).S(MyN - 1).SurfaceR)
                    Else
                        'nothing to do
                    End If
                Next
            End If

            ' Right side of the last wall, index nWalls, handled after the loop because the loop
            ' covers only the gaps between walls.
            If ELR(nWalls).VAL.Count > 0 Then
                Call AdjustStageSurface(DS.Staging(nWalls).S(MyN), ELR(nWalls).VAL(0), 1)
                Call Copy_Surface(DS.Staging(nWalls).S(MyN).SurfaceR, DS.Staging(nWalls).S(MyN - 1).SurfaceR)
            End If
        End Sub

        ''' <summary>
        ''' Sets each varied support's Z from the combination by position, then, for each stage
        ''' where a varied support first becomes active, lowers the excavation to DexcBelow under
        ''' the lowest such support on each wall side. Every wall's stage items are rechecked at the
        ''' end.
        ''' </summary>
        Private Sub AdjustModelForMultSupComb(ByRef DS As DesignSection,
                                              ByRef valComb As ListOfListOfDouble,
                                              ByRef iSUP As List(Of Integer),
                                              ByRef DexcBelow As Double,
                                              ByRef valSupStages() As ListOfListOfInt,
                                              ByRef P3 As Project3D_Deep)

            For i = 0 To iSUP.Count - 1
                DS.Supports(iSUP(i)).Z = valComb.VAL.Item(i)
            Next

            'Check limit levels
            For MyN = 0 To DS.GetNumberOfStages()
                ' Stages without a varied support keep their surfaces.
                If valSupStages(MyN).VAL.Count - 1 >= 0 Then 'EXCAVATION AT LEAST OF ONE

                    Dim ELL As New List(Of ListOfListOfDouble)
                    Dim ELR As New List(Of ListOfListOfDouble)
                    Call GenerateExcavationELSeachwallSide(MyN, ELL, ELR, DS, valSupStages)
                    Call DetermineLowestApplicableEls(ELL, ELR, DexcBelow)

                    Dim Check_Prevexcavation As Boolean = False
                    ' From stage 2 on, if any wall's surface on the previous stage's driving side
                    ' (-1 left, 1 right) is at the same level in both stages, the previous stage
                    ' is adjusted as well, so an excavation the two stages share moves together.
                    If MyN > 1 Then
                        For im = 0 To DS.GetNumberOfWalls()
                            Dim dsign As Integer = DS.Staging(im).S(MyN - 1).DR_Side
                            Select Case dsign
                                Case -1
                                    If DS.Staging(im).S(MyN - 1).GetSurfaceELleft = DS.Staging(im).S(MyN).GetSurfaceELleft Then
                                        Check_Prevexcavation = True
                                    End If
                                Case 1
                                    If DS.Staging(im).S(MyN - 1).GetSurfaceELright = DS.Staging(im).S(MyN).GetSurfaceELright Then
                                        Check_Prevexcavation = True
                                    End If
                            End Select
                        Next
                    Else
                        Check_Prevexcavation = False
                    End If

                    Call AdjustSurfaceLevelsStageMultSup(MyN, DS, ELL, ELR, True) 'adjusts also the previous stage
                    If Check_Prevexcavation = True Then
                        Call AdjustSurfaceLevelsStageMultSup(MyN - 1, DS, ELL, ELR, True)
                    End If

                End If
            Next
            ' Every wall is rechecked because adjusted surfaces are copied across to neighbouring
            ' walls.
            For im = 0 To DS.GetNumberOfWalls()
                Call Recheck_StagesAndItems(DS, im, P3)
            Next

        End Sub

        ''' <summary>
        ''' Multi-support line for the selection dialog: every elevation and wall length, then the
        ''' same optional cost, displacement and wall parts as the single-support line.
        ''' </summary>
        Private Function ReturnSummaryStringMultSupport(ByRef R As DesignSectionSummaryMultSupport, ByRef MyPI As ProjectInformation, ByRef DEEP_COST As COST) As String
            Dim retstr As String

            Dim tstrA As String = Nothing
            Dim tstrB As String = Nothing
            For im = 0 To R.ELsp.Count - 1
                tstrA &= Math.Round(R.ELsp(im), 3) & ", "
            Next
            For im = 0 To R.Lwall.Count - 1
                tstrB &= Math.Round(R.Lwall(im), 3) & MyPI.UnitL & ", "
            Next
            retstr = "Supports at El. " & tstrA & " " _
            & "Mmax=" & Math.Round(R.Mmax, MyPI.RoundM) & MyPI.UnitM & "/" & MyPI.UnitL & ", " _
            & "Wall Length= " & tstrB & ", " _
            & "Support reaction = " & Math.Round(R.Rmax, MyPI.RoundF) & MyPI.UnitF & "/" & MyPI.UnitL
            If R.MaxCost > 0 Then
                retstr = retstr & ", Cost= " & Math.Round(R.MaxCost, 2) & DEEP_COST.CUR.DES
            End If
            If Me.LimitDxMax <> 0 Then
                retstr = retstr & ", dx= " & Math.Round(R.DXmax, MyPI.RoundDX) & MyPI.UnitD
            End If

            If Not (R.MyOptWall Is Nothing) Then
                retstr = retstr & "," & RETURN_WallStringSTR(R.MyOptWall, ",", MyPI.UnitSystem, MyPI, Nothing, 0, True, Project3D)
            End If

            Return retstr
        End Function

        ''' <summary>
        ''' Writes one element named GENNAME with attribute ID, a child per setting, the four size
        ''' lists and the variations. Values become strings by implicit conversion and ReadXML
        ''' parses them back with CBool, CDbl and CInt, both of which follow the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("OptionControlDisplacements", Me.OptionControlDisplacements)
            w.WriteElementString("LimitDxMax", Me.LimitDxMax)
            w.WriteElementString("DepthMaxOneSP", Me.DepthMaxOneSP)
            w.WriteElementString("DepthMinOneSP", Me.DepthMinOneSP)
            w.WriteElementString("DepthStep", Me.DepthStep)

            w.WriteElementString("MultiThread", Me.MultiThread)
            w.WriteElementString("MaxThreads", Me.MaxThreads)

            w.WriteElementString("PileSpacingType", Me.PileSpacingType)
            w.WriteElementString("PileSpacingMin", Me.PileSpacingMin)
            w.WriteElementString("PileSpacingMax", Me.PileSpacingMax)

            w.WriteElementString("WallDiameterSizeType", Me.WallDiameterSizeType)
            w.WriteElementString("WallSize_SecantOverlap", Me.WallSize_SecantOverlap)
            w.WriteElementString("OptimizeWallMode", Me.OptimizeWallMode)

            Call WriteDoubleListToXML(w, "WallSize_SP_HOLE", Me.WallSize_SP_HOLE, "List")
            Call WriteDoubleListToXML(w, "WallSize_SP_RC_DRILLED", Me.WallSize_SP_RC_DRILLED, "List")
            Call WriteDoubleListToXML(w, "WallSize_SECANT", Me.WallSize_SECANT, "List")
            Call WriteDoubleListToXML(w, "WallSize_DIAPHRAGM", Me.WallSize_DIAPHRAGM, "List")

            Call Me.WriteSupportVariationsToXML(w)


            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes a SupportVariations element with one SupportVariation child per entry, IDs
        ''' numbered from 0; ReadSupportVariationsXML matches these child names and ignores any it
        ''' does not know.
        ''' </summary>
        Public Sub WriteSupportVariationsToXML(ByRef w As XmlWriter)
            w.WriteStartElement("SupportVariations")
            w.WriteAttributeString("ID", "list")
            If Me.SupportVariations.Count > 0 Then
                For i = 0 To Me.SupportVariations.Count - 1
                    w.WriteStartElement("SupportVariation")
                    w.WriteAttributeString("ID", CStr(i))

                    w.WriteElementString("BOTZ", Me.SupportVariations(i).BOTZ)
                    w.WriteElementString("TOPZ", Me.SupportVariations(i).TOPZ)
                    w.WriteElementString("UseElevation", Me.SupportVariations(i).UseElevation)
                    w.WriteElementString("SupportIndex", Me.SupportVariations(i).SupportIndex)
                    w.WriteElementString("HorSpacingType", Me.SupportVariations(i).HorSpacingType)
                    w.WriteElementString("Hor_SpacingInterval", Me.SupportVariations(i).HOR_SpacingInterval)
                    w.WriteElementString("Hor_SpacingMax", Me.SupportVariations(i).HOR_SpacingMax)
                    w.WriteElementString("Hor_SpacingMin", Me.SupportVariations(i).HOR_SpacingMin)
                    w.WriteElementString("Hor_SpacingIntervalStruts", Me.SupportVariations(i).HOR_SpacingIntervalStruts)
                    w.WriteElementString("Hor_SpacingMaxStruts", Me.SupportVariations(i).HOR_SpacingMaxStruts)
                    w.WriteElementString("Hor_SpacingMinStruts", Me.SupportVariations(i).HOR_SpacingMinStruts)

                    w.WriteElementString("TiebackAngleType", Me.SupportVariations(i).TiebackAngleType)

                    w.WriteElementString("TB_AngleMax", Me.SupportVariations(i).TB_ANGLE_MAX)
                    w.WriteElementString("TB_AngleMin", Me.SupportVariations(i).TB_ANGLE_MIN)
                    w.WriteElementString("TB_AngleStep", Me.SupportVariations(i).TB_ANGLE_STEP)

                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Rebuilds the list from the SupportVariation children. Unknown child names are ignored,
        ''' so missing values keep the constructor defaults (SupportIndex -1, angles 15 to 25 step
        ''' 1), and zero spacings get unit defaults.
        ''' </summary>
        Public Sub ReadSupportVariationsXML(ByRef wn As XmlNodeList, ByRef MyI As ProjectInformation)
            Me.SupportVariations.Clear()
            For Each item As XmlNode In wn
                Select Case item.LocalName
                    Case "SupportVariation"
                        Dim tempSV As New SupportOptimizeVariation
                        For Each gc As XmlNode In item.ChildNodes
                            Select Case gc.LocalName
                                Case "BOTZ" : tempSV.BOTZ = CDbl(gc.InnerText)
                                Case "TOPZ" : tempSV.TOPZ = CDbl(gc.InnerText)
                                Case "UseElevation" : tempSV.UseElevation = CBool(gc.InnerText)
                                Case "SupportIndex" : tempSV.SupportIndex = CInt(gc.InnerText)
                                Case "HorSpacingType" : tempSV.HorSpacingType = CInt(gc.InnerText)
                                Case "Hor_SpacingInterval" : tempSV.HOR_SpacingInterval = CDbl(gc.InnerText)
                                Case "Hor_SpacingMax" : tempSV.HOR_SpacingMax = CDbl(gc.InnerText)
                                Case "Hor_SpacingMin" : tempSV.HOR_SpacingMin = CDbl(gc.InnerText)

                                Case "Hor_SpacingIntervalStruts" : tempSV.HOR_SpacingIntervalStruts = CDbl(gc.InnerText)
                                Case "Hor_SpacingMaxStruts" : tempSV.HOR_SpacingMaxStruts = CDbl(gc.InnerText)
                                Case "Hor_SpacingMinStruts" : tempSV.HOR_SpacingMinStruts = CDbl(gc.InnerText)

                                Case "TiebackAngleType" : tempSV.TiebackAngleType = CInt(gc.InnerText)
                                Case "TB_AngleMax" : tempSV.TB_ANGLE_MAX = CDbl(gc.InnerText)
                                Case "TB_AngleMin" : tempSV.TB_ANGLE_MIN = CDbl(gc.InnerText)
                                Case "TB_AngleStep" : tempSV.TB_ANGLE_STEP = CDbl(gc.InnerText)
                            End Select
                        Next
                        tempSV.ResetSpacingsIfZero(MyI)
                        Me.SupportVariations.Add(tempSV)
                End Select
            Next


        End Sub

        ''' <summary>
        ''' Settings absent from the XML keep their current values. Afterwards
        ''' SetSuggestedDefaultSpacings without ResetAll fills only a zero PileSpacingMin or empty
        ''' size lists, so a file lacking them still yields defaults.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList, ByRef MyI As ProjectInformation)

            For Each item As XmlNode In wn
                Select Case item.LocalName
                    Case "OptionControlDisplacements"
                        Me.OptionControlDisplacements = CBool(item.InnerText)
                    Case "LimitDxMax"
                        Me.LimitDxMax = CDbl(item.InnerText)
                    Case "DepthMaxOneSP"
                        Me.DepthMaxOneSP = CDbl(item.InnerText)
                    Case "DepthMinOneSP"
                        Me.DepthMinOneSP = CDbl(item.InnerText)
                    Case "DepthStep"
                        Me.DepthStep = CDbl(item.InnerText)


                    Case "MultiThread"
                        Me.MultiThread = CBool(item.InnerText)
                    Case "MaxThreads"
                        Me.MaxThreads = CInt(item.InnerText)



                    Case "PileSpacingType"
                        Me.PileSpacingType = CInt(item.InnerText)
                    Case "PileSpacingMin"
                        Me.PileSpacingMin = CDbl(item.InnerText)
                    Case "PileSpacingMax"
                        Me.PileSpacingMax = CDbl(item.InnerText)

                    Case "WallDiameterSizeType"
                        Me.WallDiameterSizeType = CInt(item.InnerText)
                    Case "WallSize_SecantOverlap"
                        Me.WallSize_SecantOverlap = CDbl(item.InnerText)
                    Case "OptimizeWallMode"
                        Me.OptimizeWallMode = CInt(item.InnerText)

                    Case "WallSize_SP_HOLE"
                        Call ReadDoubleListFromXML(item, Me.WallSize_SP_HOLE)
                    Case "WallSize_SP_RC_DRILLED"
                        Call ReadDoubleListFromXML(item, Me.WallSize_SP_RC_DRILLED)
                    Case "WallSize_SECANT"
                        Call ReadDoubleListFromXML(item, Me.WallSize_SECANT)
                    Case "WallSize_DIAPHRAGM"
                        Call ReadDoubleListFromXML(item, Me.WallSize_DIAPHRAGM)

                    Case "SupportVariations"
                        Call Me.ReadSupportVariationsXML(item.ChildNodes, MyI)

                End Select
            Next item
            Call Me.SetSuggestedDefaultSpacings(MyI, False)

        End Sub

        ''' <summary>
        ''' With ResetAll, writes the pile spacing range and secant overlap and loads the default
        ''' wall sizes for the unit system. Without it, a group is filled only when unset: the
        ''' spacing range when PileSpacingMin is 0, each size list when it is empty, and the secant
        ''' overlap together with the secant list.
        ''' </summary>
        Public Sub SetSuggestedDefaultSpacings(ByRef MyI As ProjectInformation, ByVal ResetAll As Boolean)
            If ResetAll = True Then
                If MyI.UnitSystem = 1 Then
                    Me.PileSpacingMin = 5
                    Me.PileSpacingMax = 8
                    Me.PileSpacingStep = 0.25

                    Me.WallSize_SP_HOLE.Clear()
                    Me.WallSize_SP_HOLE.Add(1.5)
                    Me.WallSize_SP_HOLE.Add(2.0)
                    Me.WallSize_SP_HOLE.Add(2.5)
                    Me.WallSize_SP_HOLE.Add(3.0)

                    Me.WallSize_SP_RC_DRILLED.Clear()
                    Me.WallSize_SP_RC_DRILLED.Add(2.0)
                    Me.WallSize_SP_RC_DRILLED.Add(2.5)
                    Me.WallSize_SP_RC_DRILLED.Add(3.0)
                    Me.WallSize_SP_RC_DRILLED.Add(4.0)

                    Me.WallSize_SecantOverlap = 0.5
                    Me.WallSize_SECANT.Clear()
                    Me.WallSize_SECANT.Add(2.0)
                    Me.WallSize_SECANT.Add(2.5)
                    Me.WallSize_SECANT.Add(3.0)
                    Me.WallSize_SECANT.Add(3.5)

                    Me.WallSize_DIAPHRAGM.Clear()
                    Me.WallSize_DIAPHRAGM.Add(2.0)
                    Me.WallSize_DIAPHRAGM.Add(2.5)
                    Me.WallSize_DIAPHRAGM.Add(3.0)
                    Me.WallSize_DIAPHRAGM.Add(3.5)
                    Me.WallSize_DIAPHRAGM.Add(4.0)
                    Me.WallSize_DIAPHRAGM.Add(5.0)
                Else
                    Me.PileSpacingMin = 1.5
                    Me.PileSpacingMax = 2.5
                    Me.PileSpacingStep = 0.1

                    Me.WallSize_SP_HOLE.Add(0.5)
                    Me.WallSize_SP_HOLE.Add(0.6)
                    Me.WallSize_SP_HOLE.Add(0.9)
                    Me.WallSize_SP_HOLE.Add(1.0)
                    Me.WallSize_SP_HOLE.Add(1.2)

                    Me.WallSize_SP_RC_DRILLED.Add(0.6)
                    Me.WallSize_SP_RC_DRILLED.Add(0.9)
                    Me.WallSize_SP_RC_DRILLED.Add(1.0)
                    Me.WallSize_SP_RC_DRILLED.Add(1.2)
                    Me.WallSize_SP_RC_DRILLED.Add(1.5)

                    Me.WallSize_SecantOverlap = 0.15
                    Me.WallSize_SECANT.Add(0.6)
                    Me.WallSize_SECANT.Add(0.9)
                    Me.WallSize_SECANT.Add(1.0)
                    Me.WallSize_SECANT.Add(1.2)

                    Me.WallSize_DIAPHRAGM.Add(0.6)
                    Me.WallSize_DIAPHRAGM.Add(0.7)
                    Me.WallSize_DIAPHRAGM.Add(0.9)
                    Me.WallSize_DIAPHRAGM.Add(1.0)
                    Me.WallSize_DIAPHRAGM.Add(1.2)
                    Me.WallSize_DIAPHRAGM.Add(1.5)

                End If
            Else
                If MyI.UnitSystem = 1 Then
                    ' A zero PileSpacingMin is taken as an unset range, so min, max and step are
                    ' written together even if max or step held values.
                    If Me.PileSpacingMin = 0 Then
                        Me.PileSpacingMin = 5
                        Me.PileSpacingMax = 8
                        Me.PileSpacingStep = 0.25
                    End If
                    If Me.WallSize_SP_HOLE.Count = 0 Then
                        Me.WallSize_SP_HOLE.Add(1.5)
                        Me.WallSize_SP_HOLE.Add(2.0)
                        Me.WallSize_SP_HOLE.Add(2.5)
                        Me.WallSize_SP_HOLE.Add(3.0)
                    End If
                    If Me.WallSize_SP_RC_DRILLED.Count = 0 Then
                        Me.WallSize_SP_RC_DRILLED.Add(2.0)
                        Me.WallSize_SP_RC_DRILLED.Add(2.5)
                        Me.WallSize_SP_RC_DRILLED.Add(3.0)
                        Me.WallSize_SP_RC_DRILLED.Add(4.0)
                    End If

                    If Me.WallSize_SECANT.Count = 0 Then
                        Me.WallSize_SecantOverlap = 0.5
                        Me.WallSize_SECANT.Add(2.0)
                        Me.WallSize_SECANT.Add(2.5)
                        Me.WallSize_SECANT.Add(3.0)
                        Me.WallSize_SECANT.Add(3.5)
                    End If
                    If Me.WallSize_DIAPHRAGM.Count = 0 Then
                        Me.WallSize_DIAPHRAGM.Add(2.0)
                        Me.WallSize_DIAPHRAGM.Add(2.5)
                        Me.WallSize_DIAPHRAGM.Add(3.0)
                        Me.WallSize_DIAPHRAGM.Add(3.5)
                        Me.WallSize_DIAPHRAGM.Add(4.0)
                        Me.WallSize_DIAPHRAGM.Add(5.0)
                    End If
                Else
                    If Me.PileSpacingMin = 0 Then
                        Me.PileSpacingMin = 1.5
                        Me.PileSpacingMax = 2.5
                        Me.PileSpacingStep = 0.1
                    End If

                    If Me.WallSize_SP_HOLE.Count = 0 Then
                        Me.WallSize_SP_HOLE.Add(0.5)
                        Me.WallSize_SP_HOLE.Add(0.6)
                        Me.WallSize_SP_HOLE.Add(0.9)
                        Me.WallSize_SP_HOLE.Add(1.0)
                        Me.WallSize_SP_HOLE.Add(1.2)
                    End If
                    If Me.WallSize_SP_RC_DRILLED.Count = 0 Then
                        Me.WallSize_SP_RC_DRILLED.Add(0.6)
                        Me.WallSize_SP_RC_DRILLED.Add(0.9)
                        Me.WallSize_SP_RC_DRILLED.Add(1.0)
                        Me.WallSize_SP_RC_DRILLED.Add(1.2)
                        Me.WallSize_SP_RC_DRILLED.Add(1.5)
                    End If
                    If Me.WallSize_SECANT.Count = 0 Then
                        Me.WallSize_SecantOverlap = 0.15
                        Me.WallSize_SECANT.Add(0.6)
                        Me.WallSize_SECANT.Add(0.9)
                        Me.WallSize_SECANT.Add(1.0)
                        Me.WallSize_SECANT.Add(1.2)
                    End If
                    If Me.WallSize_DIAPHRAGM.Count = 0 Then
                        Me.WallSize_DIAPHRAGM.Add(0.6)
                        Me.WallSize_DIAPHRAGM.Add(0.7)
                        Me.WallSize_DIAPHRAGM.Add(0.9)
                        Me.WallSize_DIAPHRAGM.Add(1.0)
                        Me.WallSize_DIAPHRAGM.Add(1.2)
                        Me.WallSize_DIAPHRAGM.Add(1.5)
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returns a new list, never the stored one, so callers may change it: the sizes for wall
        ''' type 0, types 2 and 3, or type 4 when WallDiameterSizeType is WallDiameter_WithinLimits,
        ''' and Nothing for the default type, any other wall type, or a missing or empty list. With
        ''' DxUnits each entry is multiplied by ConvLD.
        ''' </summary>
        Public Function ReturnPrefferedWallSizeArray(ByRef MyWallType As Integer, ByVal DxUnits As Boolean, ByRef MyI As ProjectInformation) As List(Of Double)
            Dim retList As List(Of Double) = Nothing
            Select Case Me.WallDiameterSizeType
                Case WallDiameter_Default
                    Return Nothing
                Case WallDiameter_WithinLimits
                    Select Case MyWallType
                        Case 0
                            If Me.WallSize_SP_HOLE Is Nothing Then Return Nothing
                            If Me.WallSize_SP_HOLE.Count = 0 Then Return Nothing
                            retList = New List(Of Double)
                            retList.AddRange(Me.WallSize_SP_HOLE)
                        Case 2, 3
                            If Me.WallSize_SECANT Is Nothing Then Return Nothing
                            If Me.WallSize_SECANT.Count = 0 Then Return Nothing
                            retList = New List(Of Double)
                            retList.AddRange(Me.WallSize_SECANT)
                        Case 4
                            If Me.WallSize_DIAPHRAGM Is Nothing Then Return Nothing
                            If Me.WallSize_DIAPHRAGM.Count = 0 Then Return Nothing
                            retList = New List(Of Double)
                            retList.AddRange(Me.WallSize_DIAPHRAGM)
                    End Select
                    If retList IsNot Nothing Then
                        ' The conversion changes the copy only; the stored sizes keep their
                        ' values.
                        If DxUnits Then Call ListMultiplyByVal(retList, MyI.ConvLD)
                        Return retList
                    End If
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first entry strictly greater than SizeL, which is the smallest such entry
        ''' only if the list is sorted ascending. Example: [0.6, 0.9, 1.0] with 0.9 returns 1.0, and
        ''' with 1.2 returns -1; Nothing or an empty list also gives -1.
        ''' </summary>
        Public Shared Function ReturnSmallestSizeThatFits(ByRef SizeL As Double, ByRef MySortedSizes As List(Of Double)) As Double
            If MySortedSizes Is Nothing Then Return -1
            If MySortedSizes.Count = 0 Then Return -1
            For i = 0 To MySortedSizes.Count - 1
                If SizeL < MySortedSizes(i) Then Return MySortedSizes(i)
            Next
            Return -1
        End Function

    End Class


    ''' <summary>
    ''' Result record for one multi-support combination; ELsp holds the elevations in iSUP order and
    ''' Lwall one length per wall.
    ''' </summary>
    Public Class DesignSectionSummaryMultSupport

        Public Mmax As Double
        Public Rmax As Double
        Public ELsp As New List(Of Double)
        Public Lwall As New List(Of Double)
        Public DXmax As Double
        Public MaxCost As Double

        Public MyOptWall As Wall
        Public MyTiebacks As Tieback()
        Public MyStruts As List(Of Strut)
        Public Lfree As New List(Of Double)
        Public SPindx As New List(Of Integer)
        Public Lfix As New List(Of Double)

        ''' <summary>
        ''' Replaces the caller's D2 with a new record and copies every field into it: lists by
        ''' AddRange, and the wall, tiebacks and struts through their copy helpers only when
        ''' present, so they stay Nothing otherwise.
        ''' </summary>
        Public Sub CopyTo(ByRef D2 As DesignSectionSummaryMultSupport)
            D2 = New DesignSectionSummaryMultSupport
            D2.Mmax = Me.Mmax
            D2.Rmax = Me.Rmax
            D2.ELsp.AddRange(Me.ELsp)
            D2.Lwall.AddRange(Me.Lwall)
            D2.DXmax = Me.DXmax
            D2.MaxCost = Me.MaxCost
            If Me.MyOptWall IsNot Nothing Then CopyWallSection(Me.MyOptWall, D2.MyOptWall, True, False, False)
            If Me.MyTiebacks IsNot Nothing Then TiebackCopyArray(Me.MyTiebacks, D2.MyTiebacks)
            If Me.MyStruts IsNot Nothing Then Strut.StrutArrayCopy(Me.MyStruts, D2.MyStruts)
            D2.Lfree.AddRange(Me.Lfree)
            D2.SPindx.AddRange(Me.SPindx)
            D2.Lfix.AddRange(Me.Lfix)

        End Sub

        ''' <summary>
        ''' Exchanges contents through a temporary copy. Because CopyTo replaces its ByRef target,
        ''' D1 and D2 end up as new objects, and callers see the exchange only through the ByRef
        ''' arguments.
        ''' </summary>
        Public Shared Sub Swap(ByRef D1 As DesignSectionSummaryMultSupport, ByRef D2 As DesignSectionSummaryMultSupport)
            Dim dtemp As New DesignSectionSummaryMultSupport
            D1.CopyTo(dtemp)
            D2.CopyTo(D1)
            dtemp.CopyTo(D2)
        End Sub

    End Class


    ''' <summary>
    ''' Search range for one support: with UseElevation, TOPZ and BOTZ are elevations; otherwise
    ''' they are depths below the wall top. SupportIndex -1 ties it to no support, and such a
    ''' variation takes no part in the search.
    ''' </summary>
    Public Class SupportOptimizeVariation
        'parameters-> Set  the values
        Public UseElevation As Boolean
        Public TOPZ As Double
        Public BOTZ As Double

        Public SupportIndex As Integer = -1

        Public HorSpacingType As Integer
        'values of HorSpacingType
        Public Const HOR_Spacing_Initial = 0
        Public Const HOR_Spacing_AttachToPileSpacing = 1
        Public Const HOR_Spacing_InvestigateWithinLimits = 2

        Public HOR_SpacingMin As Double
        Public HOR_SpacingMax As Double
        Public HOR_SpacingInterval As Double

        Public HOR_SpacingMinStruts As Double
        Public HOR_SpacingMaxStruts As Double
        Public HOR_SpacingIntervalStruts As Double


        Public TiebackAngleType As Integer 'selected 0: Use Default or 1:Within Limits
        Public Const TB_AngleType_Default = 0  'The default angle is based on soil.
        Public Const TB_AngleType_WithinLimits = 1  'This angle is selected each time by the program.
        Public TB_ANGLE_MIN As Double = 15 ' in degrees
        Public TB_ANGLE_MAX As Double = 25 ' in degrees
        Public TB_ANGLE_STEP As Double = 1 ' in degrees

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Field-by-field copy; every field is a value type, so the clone shares nothing with the
        ''' source.
        ''' </summary>
        Public Function Clone() As SupportOptimizeVariation
            Dim MSV As New SupportOptimizeVariation
            MSV.UseElevation = Me.UseElevation
            MSV.TOPZ = Me.TOPZ
            MSV.BOTZ = Me.BOTZ
            MSV.SupportIndex = Me.SupportIndex
            MSV.HorSpacingType = Me.HorSpacingType

            MSV.HOR_SpacingInterval = Me.HOR_SpacingInterval
            MSV.HOR_SpacingIntervalStruts = Me.HOR_SpacingIntervalStruts
            MSV.HOR_SpacingMax = Me.HOR_SpacingMax
            MSV.HOR_SpacingMaxStruts = Me.HOR_SpacingMaxStruts
            MSV.HOR_SpacingMin = Me.HOR_SpacingMin
            MSV.HOR_SpacingMinStruts = Me.HOR_SpacingMinStruts

            MSV.TiebackAngleType = Me.TiebackAngleType
            MSV.TB_ANGLE_MAX = Me.TB_ANGLE_MAX
            MSV.TB_ANGLE_MIN = Me.TB_ANGLE_MIN
            MSV.TB_ANGLE_STEP = Me.TB_ANGLE_STEP
            Return MSV
        End Function

        ''' <summary>
        ''' Steps down from the top of the range by the absolute step while at or above the bottom,
        ''' then appends the bottom when the steps missed it exactly. Example with UseElevation:
        ''' TOPZ 95, BOTZ 90, step 2 give 95, 93, 91, 90; in depth mode with wall top 100, TOPZ 5
        ''' and BOTZ 10 the same list results. A top below the bottom yields only the bottom.
        ''' </summary>
        Public Function GenerateListOfElevations(ByRef MyWallTop As Double,
                                                 ByRef EL_STEP As Double) As List(Of Double)

            Dim retersval As New List(Of Double)
            ' A zero step would keep the loop below from ending, so it becomes 1.0 for unit system
            ' 1 and 0.5 otherwise, read from the module-level Project3D; as EL_STEP is ByRef, the
            ' caller's variable changes too.
            If EL_STEP = 0 Then
                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    EL_STEP = 1.0
                Else
                    EL_STEP = 0.5
                End If
            End If

            If UseElevation = True Then
                Dim sum As Double = TOPZ
                While sum >= BOTZ
                    retersval.Add(sum)
                    sum += -Math.Abs(EL_STEP)
                End While
                If Not retersval.Contains(BOTZ) Then
                    retersval.Add(BOTZ)
                End If
            Else
                Dim sum As Double = MyWallTop - TOPZ
                While sum >= MyWallTop - BOTZ
                    retersval.Add(sum)
                    sum += -Math.Abs(EL_STEP)
                End While
                If Not retersval.Contains(MyWallTop - BOTZ) Then
                    retersval.Add(MyWallTop - BOTZ)
                End If
            End If
            Return retersval
        End Function

        ''' <summary>
        ''' A zero interval marks unset spacings; then all six values are written for the unit
        ''' system (unit system 1: 5 to 8 step 0.25 and 15 to 25 step 1; otherwise 1.5 to 2.5 step
        ''' 0.1 and 5 to 8 step 0.25). A non-zero interval leaves everything as it is.
        ''' </summary>
        Public Sub ResetSpacingsIfZero(ByRef MyI As ProjectInformation)
            If Me.HOR_SpacingInterval = 0 Then
                If MyI.UnitSystem = 1 Then
                    Me.HOR_SpacingInterval = 0.25
                    Me.HOR_SpacingMax = 8.0
                    Me.HOR_SpacingMin = 5.0

                    Me.HOR_SpacingIntervalStruts = 1.0
                    Me.HOR_SpacingMaxStruts = 25
                    Me.HOR_SpacingMinStruts = 15.0
                Else
                    Me.HOR_SpacingInterval = 0.1
                    Me.HOR_SpacingMax = 2.5
                    Me.HOR_SpacingMin = 1.5

                    Me.HOR_SpacingIntervalStruts = 0.25
                    Me.HOR_SpacingMaxStruts = 8.0
                    Me.HOR_SpacingMinStruts = 5.0
                End If
            End If
        End Sub
    End Class


    ''' <summary>
    ''' Class around a list of integers, so arrays and lists of such lists can be built and passed
    ''' by reference.
    ''' </summary>
    Public Class ListOfListOfInt
        Public VAL As New List(Of Integer)
    End Class

    ''' <summary>
    ''' Class around a list of doubles; one instance holds one combination of support elevations or
    ''' one wall side's levels.
    ''' </summary>
    Public Class ListOfListOfDouble
        Public VAL As New List(Of Double)
    End Class


    ''' <summary>
    ''' Work description for one worker thread: its block of combinations, its own DesignSection
    ''' copy and the search inputs. iSUP and valSupStages are the same objects for every worker,
    ''' while DS belongs to one worker.
    ''' </summary>
    Public Class DSmultiThreader
        Public ProgressBar1 As ProgressBar
        Public DS As DesignSection
        Public valCombs As New List(Of ListOfListOfDouble)
        Public ProcessorID As Integer = Nothing 'ID of the processor Number
        Public ProcessorNumber As Integer = Nothing 'number of the processor Number
        Public StartValCombNumber As Integer
        Public Shared TaskToBeCompleted As New List(Of Integer)
        ''' <summary>
        ''' Completed-combination count across all workers, raised under the lock on resultMulti and
        ''' polled by CheckForThreadCalcsToFinish.
        ''' </summary>
        Public Shared CurrentTotal As Integer = Nothing 'Current number of iterations that has been completed


        Public i As Integer = Nothing
        Public EndIterations As Boolean = Nothing
        Public PBAR As New ProgressBar
        Public My_Scratch As MOD_ScratchWriter.ScratchWriter
        Public DexcBelow As Double = Nothing
        Public dsindex As Integer = Nothing
        Public iSUP As New List(Of Integer)
        Public OptShowMSG As Boolean = Nothing
        Public valSupStages() As ListOfListOfInt
        Public pbarbase As Integer = Nothing

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies set_ds into this worker's DS, so each worker calculates on a section of its own,
        ''' and clears DoNotPerformStructuralDesign on it. A scratch writer, with writing ignored,
        ''' is created only when OptDoNotWriteScratch is False; its number is the worker number plus
        ''' 1.
        ''' </summary>
        Public Sub New(ByRef ProcessorNumber2 As Integer,
                       ByRef valcomb2 As List(Of ListOfListOfDouble),
                       ByRef set_ds As DesignSection,
                       ByRef dexcbelow2 As Double,
                       ByRef DSindex2 As Integer,
                       ByRef OptShowMSG2 As Boolean,
                       ByRef iSUP2 As List(Of Integer),
                       ByRef valSupStages2() As ListOfListOfInt,
                       ByRef pbarbase2 As Integer,
                       ByVal OptDoNotWriteScratch As Boolean,
                       ByRef P3 As Project3D_Deep)
            Dim ScratchFileName As String = "OPT_DS_" & ProcessorID & ".txt"
            ProcessorNumber = ProcessorNumber2
            valCombs = valcomb2
            set_ds.Copy_DesignSection(DS, True, True, True, True, True, True, True, True, True, True, False, True, True, P3)
            DS.DoNotPerformStructuralDesign = False
            i = -1
            EndIterations = True
            ScratchFileName = "OPT_DS_" & ProcessorNumber2 & ".txt"
            If OptDoNotWriteScratch Then
                My_Scratch = Nothing
            Else
                My_Scratch = New MOD_ScratchWriter.ScratchWriter(ProcessorNumber2 + 1, ScratchFileName)
                My_Scratch.IgnoreWrite = True
            End If
            DexcBelow = dexcbelow2
            dsindex = DSindex2
            OptShowMSG = OptShowMSG2
            iSUP = iSUP2
            valSupStages = valSupStages2
            pbarbase = pbarbase2
        End Sub


        ''' <summary>
        ''' Starts per-combination scratch output; this and My_scratchClosefile do nothing when the
        ''' worker has no writer.
        ''' </summary>
        Public Sub My_scratchStartFile()
            If Not My_Scratch Is Nothing Then
                My_Scratch.StartFile("Optimization thread " & ProcessorNumber)
            End If
        End Sub
        Public Sub My_scratchClosefile()
            If Not My_Scratch Is Nothing Then
                My_Scratch.CloseFile()
            End If
        End Sub
        Public Sub setProcessor(ByRef iΑ As Integer)
            ProcessorID = iΑ
        End Sub


        Public Function GetPbarbase()
            Return pbarbase
        End Function

        Public Function GetiSUP()
            Return iSUP
        End Function

        Public Function GetOptShowMSG()
            Return OptShowMSG
        End Function

        Public Function GetvalSupStages()
            Return valSupStages
        End Function

        Public Function GetDexcBelow()
            Return DexcBelow
        End Function

        Public Function Getmy_scratch()
            Return My_Scratch
        End Function

        ''' <summary>
        ''' Returns the combination at i, which starts at -1, so movetonext must have been called
        ''' first.
        ''' </summary>
        Public Function GetValCombs()
            Return valCombs(i)
        End Function

        Public Function GetDS()
            Return DS
        End Function


        Public Function GetDSindex()
            Return dsindex
        End Function

        Public Function getProcessor()
            Return ProcessorID
        End Function

        Public Function getValcombsCount()
            Return valCombs.Count
        End Function

        ''' <summary>
        ''' Advances i and the shared progress count and returns True until the step that reaches
        ''' the last combination, which returns False. Example: with 3 combinations the calls return
        ''' True, True, False.
        ''' </summary>
        Public Function movetonext()

            GlobalPBARvalue += 1
            i += 1
            If i = valCombs.Count - 1 Then
                EndIterations = False
            End If

            Return EndIterations
        End Function

    End Class


    ''' <summary>
    ''' Result record for one single-support candidate. As a structure it is copied on assignment
    ''' and when read from a List, so it is filled completely before being added and helpers take it
    ''' ByRef to change it in place; copies still point at the same lists and arrays.
    ''' </summary>
    Public Structure DesignSectionSummaryOneSupport
        Public Mmax As Double
        Public Rmax As Double
        Public ELsp As Double
        Public Lwall As Double
        Public DXmax As Double
        Public MaxCost As Double

        Public MyOptWall As Wall
        Public MyTiebacks As Tieback()
        Public MyStruts As List(Of Strut)
        Public Lfree As List(Of Double)
        Public SPindx As List(Of Integer)
        Public Lfix As List(Of Double)
    End Structure

End Module
