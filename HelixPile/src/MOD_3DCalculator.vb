' Runs the 3D frame analysis of the bracing system. Analyze first checks that the module is
' enabled and that every design section referenced by the wall perimeters has been calculated,
' then resets strut and anchor results. It then analyzes walers stage by stage, plain walers first
' and extended ones after, and derives anchor forces on bracing lines. Next it passes strut and
' anchor forces into the walers as axial loads, redistributes unbalanced axial load along
' connected walers and at re-entrant corners, and finishes with capacity checks and steel
' connection calculations. The calls share state through the project object's waler, strut, anchor
' and node lists and through two shared option flags, which are also saved and read as delimited
' text or XML.
#Region "References"

Imports HelixPile.ModMain
Imports HelixPile.MOD_Walls
Imports HelixPile.Mod_Math
Imports System.Math
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Struts
Imports Microsoft.Office.Interop
Imports HelixPile.MOD_Wales
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_Wales3D
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.MOD_WallPerimeters
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_SupportElement
Imports HelixPile.MOD_SupportElementGroup
Imports HelixPile.MOD_Warnings
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic

#End Region

Module MOD_3DCalculator

    ''' <summary>
    ''' Rounds the excavation plan sizes DX and DY up to whole multiples of a width step taken from
    ''' the wall section type. Diaphragm walls use Sheet.b·2·ConvDX and pile walls use S; for any
    ''' other type the step is not set, the outputs equal the inputs and the result is False.
    ''' Example with step 0.5: DX = 10.2 gives Int(20.4) = 20, and 20·0.5 = 10.0 &lt; 10.2, so DXrec
    ''' becomes 10.5 and the result is True. DY = 12 gives exactly 24 steps, so DYrec stays 12.
    ''' </summary>
    Function DifferentRectExcSizeProposed(ByRef DX As Double, ByRef DY As Double,
                                          ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer,
                                          ByRef DXrec As Double, ByRef DYrec As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        ' The design section's wall index is mapped to an entry of the project's wall section
        ' list, whose type picks the step.
        Dim wtIndex As Integer = DS.MyWallIndex(Windex)
        Dim WidSTEP As Double
        Dim CheckDiff As Boolean
        Select Case P3.WallSections(wtIndex).WallType
            Case MOD_Wall3D.Wall3DTYPES.DIAPH
                WidSTEP = P3.WallSections(wtIndex).Sheet.b * 2 * P3.GeneralInfo.ConvDX
                CheckDiff = True
            Case MOD_Wall3D.Wall3DTYPES.PILE
                WidSTEP = P3.WallSections(wtIndex).S
                CheckDiff = True
        End Select
        ' The outputs start as copies of the inputs, so a dimension that already fits the step is
        ' returned unchanged.
        DXrec = DX
        DYrec = DY
        DifferentRectExcSizeProposed = False
        Dim NDX, NDY As Integer
        If CheckDiff Then
            NDX = Int(DX / WidSTEP)
            NDY = Int(DY / WidSTEP)
            ' Both sides are rounded to 2 decimals so that floating noise in NDX·WidSTEP does not
            ' count as a shortfall and force a needless extra step.
            If Round(NDX * WidSTEP, 2) < Round(DX, 2) Then
                DXrec = NDX * WidSTEP + WidSTEP
                ' The proposed size is rounded to 3 decimals before it is returned.
                DXrec = Round(DXrec, 3)
                DifferentRectExcSizeProposed = True
            End If
            If Round(NDY * WidSTEP, 2) < Round(DY, 2) Then
                DYrec = NDY * WidSTEP + WidSTEP
                DYrec = Round(DYrec, 3)
                DifferentRectExcSizeProposed = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Holds the frame analysis pipeline as instance methods, with shared option flags and shared
    ''' check and persistence helpers.
    ''' </summary>
    Public Class Calculator3D
        ''' <summary>
        ''' Passed as PassSameLoadsAtEnds to Strut3DD.Pass_Fx_AndMaxMinVals each time strut and
        ''' anchor loads are pushed into the walers.
        ''' </summary>
        Public Shared UseMaximumAxialLoadsForWalers As Boolean = False
        ''' <summary>
        ''' When False, RedistributeAxialUnbalancedLoadAllStagesSetMax returns at once and the
        ''' unbalanced-load redistribution pass is skipped.
        ''' </summary>
        Public Shared RedistributeUnbalancedAxialWalerLoads As Boolean = True

        ''' <summary>
        ''' Writes the two flags as "True"/"False" text, separated by DIVS and ended by a newline,
        ''' so that FromString can read them back in the same order with CBool. For format versions
        ''' below 17.25 nothing is written, and the function returns its default value.
        ''' </summary>
        Public Shared Function SaveToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            If MyVER < 17.25 Then Exit Function
            Dim s As String
            s = UseMaximumAxialLoadsForWalers & DIVS & RedistributeUnbalancedAxialWalerLoads & vbNewLine
            SaveToString = s
        End Function
        ''' <summary>
        ''' Reads the two flags in the order SaveToString writes them: the first token ends at DIVS
        ''' and the second ends at a newline, and n is handed by reference to GetTextToCharNew for
        ''' both reads. For versions below 17.25 the flags are set to their defaults (False, True)
        ''' and nothing is read from s.
        ''' </summary>
        Public Shared Sub FromString(ByRef s As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            Dim SAR As String
            If MyVER < 17.25 Then
                UseMaximumAxialLoadsForWalers = False
                RedistributeUnbalancedAxialWalerLoads = True
                Exit Sub
            End If
            SAR = GetTextToCharNew(s, n, DIVS)
            UseMaximumAxialLoadsForWalers = CBool(SAR)
            RedistributeUnbalancedAxialWalerLoads = CBool(GetTextToCharNew(s, n, vbNewLine))
        End Sub

        ''' <summary>
        ''' Writes a GENNAME element carrying an ID attribute, with one child element per flag,
        ''' named to match the Select Case labels in ReadXML.
        ''' </summary>
        Public Shared Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("UseMaximumAxialLoadsForWalers", CStr(UseMaximumAxialLoadsForWalers))
            wn.WriteElementString("RedistributeUnbalancedAxialWalerLoads", CStr(RedistributeUnbalancedAxialWalerLoads))
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child nodes by local name; unknown nodes are ignored, and a missing node leaves
        ''' that flag at its current value. CBool raises an exception on text it cannot convert.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nc As System.Xml.XmlNode In wn
                Select Case nc.LocalName
                    Case "UseMaximumAxialLoadsForWalers"
                        UseMaximumAxialLoadsForWalers = CBool(nc.InnerText)
                    Case "RedistributeUnbalancedAxialWalerLoads"
                        RedistributeUnbalancedAxialWalerLoads = CBool(nc.InnerText)
                End Select
            Next
        End Sub

        'Perform culculation for Frame3D
        Sub Analyze(ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Both results are cleared first, so any early exit below leaves the frame marked as
            ' not calculated with no stale maximum support reaction.
            P3.Frame3DisCalculated = False
            P3.FmaxSupports = 0
            ' Fixed at True, so the extension-aware waler analysis and the extension-aware axial
            ' load passing are used throughout this method.
            Dim Opt5 As Boolean = True
            Call ModMain.ExamineDXchecks()
            ' Without the frame module the method stops here; silent mode only suppresses the
            ' message box.
            If EnableFrame3Dcalcs = False Then
                If RunInSilentMode = False Then MsgBox("Frame analysis module is not enabled. Please purchase module from Examplesoft Inc. to activate this feature.", MsgBoxStyle.OkOnly, MyProgName + ":  Module not activated")
                Exit Sub
            End If
            ' Every design section listed by ListDS, from the perimeters and from wall segments
            ' with a custom section, must already be calculated.
            If RequiredDScalculated(DS, P3.WallPerimeters) = False Then
                MsgBox("Frame analysis cannot be performed because 2D design sections are not analyzed. Complete the 2D sections analysis first.", MsgBoxStyle.OkOnly, MyProgName + ":  Warning")
                Exit Sub
            End If
            ' Steel connections that no longer match a current waler or strut are removed before
            ' any results are rebuilt.
            Call MOD_SteelConnectionInstance.SteelConnectionGenerator.RemoveNonMatchingConnections(P3.SteelConnections, P3.WaleSegments, P3.Struts3D)
            ' Strut and anchor results are reset to cover every stage before the waler analysis
            ' writes new support forces.
            ResetStruts(P3.Struts3D, P3)
            ResetAnchors(P3.Anchors3D, P3)
            Dim HasWalersWithExt As Boolean = False
            If Opt5 Then
                ' Reports through HasWalersWithExt whether any extended walers exist, which
                ' decides whether the second pass below runs.
                Call AnalyzeWalesWithExtensionLogic(P3.DesignSections, P3, HasWalersWithExt)
            Else
                Call AnalyzeWales(DS, P3)
            End If
            ' Anchors connected to bracing lines get their per-stage start force FxST here, before
            ' PassStrutAnchorLoads spreads strut and anchor forces.
            Call AnalyzeAnchorsOnBracingLines(P3.Anchors3D, P3.WallPerimeters, P3.WaleSegments, P3.Struts3D, P3.NODES, DS, P3)
            ' The axial chain must run in this order: pass support forces, build per-waler axial
            ' loads, redistribute unbalanced loads, then adjust re-entrant corners. Each step
            ' reads what the previous one wrote.
            PassStrutAnchorLoads(P3.Struts3D, P3.Anchors3D, Calculator3D.UseMaximumAxialLoadsForWalers)
            CalculateWalerAxialLoads(P3.WaleSegments, P3.Struts3D, P3.Anchors3D, P3, Opt5)
            RedistributeAxialUnbalancedLoadAllStagesSetMax(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Opt5)
            AnalyzeReEntrantCornersAllStages(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3, Opt5)
            ' Extended walers are analyzed again after the first full pass, then the whole axial
            ' chain is rebuilt. The reset clears the first pass's axial stage results before they
            ' are calculated again.
            If Opt5 And HasWalersWithExt Then
                AnalyzeWalersWithOnlyExtension(DS, P3)
                PassStrutAnchorLoads(P3.Struts3D, P3.Anchors3D, Calculator3D.UseMaximumAxialLoadsForWalers)
                ResetAxialWalerLoadsAllStages(P3.WaleSegments)
                CalculateWalerAxialLoads(P3.WaleSegments, P3.Struts3D, P3.Anchors3D, P3, Opt5)
                RedistributeAxialUnbalancedLoadAllStagesSetMax(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Opt5)
                AnalyzeReEntrantCornersAllStages(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3, Opt5)
            End If

            ' All waler checks use a single design section: the one of the first perimeter,
            ' clamped to the DS array bounds. For example, DS_Index 5 with an upper bound of 3
            ' gives 3, and a negative index gives 0.
            Dim n As Integer = 0
            If P3.WallPerimeters.Count > 0 Then n = P3.WallPerimeters(0).DS_Index
            n = Max(Min(n, DS.GetUpperBound(0)), 0)
            Call CalculateStressChecksOnStruts(P3.Struts3D, P3.WaleSegments, DS, P3.WallPerimeters, P3)
            Call CalculateStressChecksOnWalers(P3.WaleSegments, DS(n), P3, Opt5)
            Call CalculateStressChecksOnAnchors(P3.Anchors3D, P3)
            Call MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.PerformCalculationsForAllStages(P3)

            ' The value returned by DrawPlan_MaxSupportReaction over all struts and anchors is
            ' stored as the project's maximum support reaction.
            P3.FmaxSupports = MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPlan_MaxSupportReaction(P3.Struts3D, P3.Anchors3D)
            CheckDeepExcavationStabilityChecks502(P3)


        End Sub

        ''' <summary>
        ''' Analyzes each waler in plain list order for all stages. The frame is marked calculated
        ''' even when the list is Nothing.
        ''' </summary>
        Private Sub AnalyzeWales(ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            If P3.WaleSegments Is Nothing = False Then
                For WW = 0 To P3.WaleSegments.Count - 1
                    P3.WaleSegments(WW).AnalyzeWalerAllStages(DS, WW, P3)
                Next
            End If
            P3.Frame3DisCalculated = True

        End Sub
        ''' <summary>
        ''' Builds the analysis order first: walers for which HasExtensions is False, in index
        ''' order, followed by the extended walers in the order given by
        ''' ReturnOrderedListOfWaleSegsWithExtension. For example, with walers 0 to 3, where 1 is
        ''' extended at its start only and 3 at both ends and HasExtensions reports 1 and 3, the
        ''' order is 0, 2, 1, 3.
        ''' </summary>
        Private Sub AnalyzeWalesWithExtensionLogic(ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef HasWalersWithExt As Boolean)

            If P3.WaleSegments Is Nothing = False Then
                Dim l As New List(Of Integer)
                For WW = 0 To P3.WaleSegments.Count - 1
                    If P3.WaleSegments(WW).HasExtensions(P3.WaleSegments) = False Then l.Add(WW)
                Next
                Dim lExt As New List(Of Integer)
                lExt = ReturnOrderedListOfWaleSegsWithExtension(P3) 'Performed analysis of walers at the extension in the order of lowest walers should be analyzed drst, then higher walers
                If lExt Is Nothing = False AndAlso lExt.Count > 0 Then
                    ' The flag is only ever set to True here, never cleared, so the caller must
                    ' pass in False.
                    HasWalersWithExt = True
                    l.AddRange(lExt)
                End If
                For i As Integer = 0 To l.Count - 1
                    P3.WaleSegments(l(i)).AnalyzeWalerAllStages(DS, l(i), P3)
                Next
            End If
            P3.Frame3DisCalculated = True

        End Sub

        ''' <summary>
        ''' Re-runs the waler analysis for the extended walers only, in the same ordered sequence as
        ''' the first pass. The helper always returns a list, so a project without extensions just
        ''' does nothing here.
        ''' </summary>
        Public Sub AnalyzeWalersWithOnlyExtension(ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P3.WaleSegments Is Nothing = False Then
                Dim lExt As New List(Of Integer)
                lExt = ReturnOrderedListOfWaleSegsWithExtension(P3)
                For i As Integer = 0 To lExt.Count - 1
                    P3.WaleSegments(lExt(i)).AnalyzeWalerAllStages(DS, lExt(i), P3)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Collects waler indices in three passes: start extension only, then end extension only,
        ''' then both ends. The three conditions exclude each other, so an index appears at most
        ''' once, and walers with no extension are left out. WaleSegments must not be Nothing.
        ''' </summary>
        Public Function ReturnOrderedListOfWaleSegsWithExtension(ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of Integer)
            Dim lExt As New List(Of Integer)
            For WW As Integer = 0 To P3.WaleSegments.Count - 1
                If P3.WaleSegments(WW).HasExtensionStart(P3.WaleSegments) And Not (P3.WaleSegments(WW).HasExtensionEnd(P3.WaleSegments)) Then lExt.Add(WW)
            Next
            For WW As Integer = 0 To P3.WaleSegments.Count - 1
                If Not (P3.WaleSegments(WW).HasExtensionStart(P3.WaleSegments)) And P3.WaleSegments(WW).HasExtensionEnd(P3.WaleSegments) Then lExt.Add(WW)
            Next
            For WW As Integer = 0 To P3.WaleSegments.Count - 1
                If P3.WaleSegments(WW).HasExtensionStart(P3.WaleSegments) And P3.WaleSegments(WW).HasExtensionEnd(P3.WaleSegments) Then lExt.Add(WW)
            Next

            Return lExt
        End Function


        ''' <summary>
        ''' Returns True when the list of referenced sections is empty, and False at the first
        ''' section that is not calculated. Each listed index must be within the DS array.
        ''' </summary>
        Public Function RequiredDScalculated(ByRef DS() As DesignSection, ByRef WPL As List(Of WallPerimeter)) As Boolean
            RequiredDScalculated = True
            Dim li As List(Of Integer) = New List(Of Integer)
            li = ListDS(WPL)
            For Each i As Integer In li
                If Not DS(i).IsCalculated Then Return False
            Next
        End Function
        ''' <summary>
        ''' Gathers each perimeter's design section index plus the index of every wall segment that
        ''' uses a custom section, then removes duplicates. For example, perimeters with sections 0
        ''' and 0 and one custom segment with section 2 give [0, 2].
        ''' </summary>
        Public Function ListDS(ByRef WPL As List(Of WallPerimeter)) As List(Of Integer)
            Dim l As New List(Of Integer)
            For Each wp As WallPerimeter In WPL
                l.Add(wp.DS_Index)
                For Each seg As WallSegment In wp.SEGS
                    If seg.UseCustomDS Then l.Add(seg.DSindex)
                Next
            Next
            'remove all repeating indices
            ListRemoveDuplicates(l)
            ListDS = l
        End Function
        ''' <summary>
        ''' Sizes each strut's results to the largest stage upper bound among the strut and the
        ''' walers at its ends. For example, if the strut's IsActive runs 0..3 and waler 1's runs
        ''' 0..5, results are reset for 5.
        ''' </summary>
        Public Sub ResetStruts(ByRef S3 As List(Of Strut3DD), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim act As Integer

            If S3 Is Nothing = False Then
                For SP = 0 To S3.Count - 1
                    act = S3(SP).IsActive.GetUpperBound(0)
                    ' A failed waler lookup, such as a bad index, is caught and ignored, so act
                    ' keeps the bound found so far.
                    Try
                        If S3(SP).UseWaleN1 Then act = Max(act, P3.WaleSegments(S3(SP).WL1_Index).IsActive.GetUpperBound(0))
                    Catch ex As Exception
                    End Try
                    Try
                        If S3(SP).UseWaleN2 Then act = Max(act, P3.WaleSegments(S3(SP).WL2_Index).IsActive.GetUpperBound(0))
                    Catch ex As Exception
                    End Try
                    Call S3(SP).Reset_Support_Results(act)

                    ' The free length is recalculated from the current nodes and walers on every
                    ' reset.
                    S3(SP).MySupport.Lfree = S3(SP).Return_NetLength(P3.NODES, P3.GeneralInfo, 0, 0, False, P3.WaleSegments, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Anchor results are sized only by the anchor's own stage bound.
        ''' </summary>
        Public Sub ResetAnchors(ByRef S3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim act As Integer
            If S3 Is Nothing = False Then
                For SP = 0 To S3.Count - 1
                    act = S3(SP).IsActive.GetUpperBound(0)
                    Call S3(SP).ResetResults(act, P3)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The PassSameLoadsAtEnds option affects struts only; anchors always use their own
        ''' Pass_Fx_AndMaxMinVals.
        ''' </summary>
        Public Sub PassStrutAnchorLoads(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), Optional PassSameLoadsAtEnds As Boolean = False)
            If S3 Is Nothing = False Then
                For SP = 0 To S3.Count - 1
                    S3(SP).Pass_Fx_AndMaxMinVals(PassSameLoadsAtEnds)
                Next
            End If
            If A3 Is Nothing = False Then
                For ANC = 0 To A3.Count - 1
                    A3(ANC).Pass_Fx_AndMaxMinVals()
                Next
            End If
        End Sub

        Private Sub ResetAxialWalerLoadsAllStages(ByRef W3 As List(Of WaleSegment))
            For Each w As WaleSegment In W3
                w.ResetWalerBeamAxialStageResults()
            Next
        End Sub
        ''' <summary>
        ''' Builds the axial loads of every waler, then sets each waler's maximum axial stage only
        ''' after all walers are done. A waler's axial load can draw on its connected walers.
        ''' </summary>
        Private Sub CalculateWalerAxialLoads(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                    OptConsiderWalerExtensions As Boolean)
            If W3 Is Nothing = False Then
                For WW = 0 To W3.Count - 1
                    Call CalculateWalerAxialLoads(W3(WW), S3, WW, W3, A3, P3, OptConsiderWalerExtensions)
                Next

                For WW = 0 To W3.Count - 1
                    W3(WW).SetMaxAxialStage()
                Next

            End If
        End Sub
        ''' <summary>
        ''' After redistribution the maximum axial stage of every waler is set again, because
        ''' redistribution changes the stage values. W3 must not be Nothing here.
        ''' </summary>
        Private Sub RedistributeAxialUnbalancedLoadAllStagesSetMax(ByRef W3 As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                            ByRef WP As List(Of WallPerimeter), optConsiderWalerEXT As Boolean)
            If RedistributeUnbalancedAxialWalerLoads = False Then Exit Sub
            RedistributeAxialUnbalancedLoadAllStages(W3, NN, NV, WP, optConsiderWalerEXT)
            For WW = 0 To W3.Count - 1
                W3(WW).SetMaxAxialStage()
            Next
        End Sub

        ''' <summary>
        ''' For each active stage, the waler collects axial load from struts, then anchors, then
        ''' connected walers, and finally balances it. The extension-aware path uses the extension
        ''' variant for connected walers and also adds load from intermediate walers.
        ''' </summary>
        Private Sub CalculateWalerAxialLoads(ByRef W3 As WaleSegment, ByRef S3 As List(Of Strut3DD), ByRef MyIndex As Integer, ByRef W33 As List(Of WaleSegment),
                                             ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep, OptConsiderWalerExtensions As Boolean)

            If W3 Is Nothing = False Then
                If OptConsiderWalerExtensions = False Then
                    For LK = 0 To W3.IsActive.GetUpperBound(0)
                        If W3.IsActive(LK) Then
                            W3.PassAxialLoadFromStruts(LK, S3, MyIndex, P3, OptConsiderWalerExtensions)
                            W3.PassAxialLoadFromAnchors(LK, A3, MyIndex, P3, OptConsiderWalerExtensions)
                            W3.PassAxialLoadFromConnectedWalers(LK, W33, MyIndex, P3)
                            W3.BalanceOutAxial(LK)
                        End If
                    Next
                Else
                    For LK = 0 To W3.IsActive.GetUpperBound(0)
                        If W3.IsActive(LK) Then
                            W3.PassAxialLoadFromStruts(LK, S3, MyIndex, P3, OptConsiderWalerExtensions)
                            W3.PassAxialLoadFromAnchors(LK, A3, MyIndex, P3, OptConsiderWalerExtensions)
                            W3.PassAxialLoadFromConnectedWalersWithExtension(LK, W33, MyIndex, P3)
                            W3.PassAxialLoadFromIntermediateWalersNotAssociatedWithRealAndExtendedEnds(LK, W33, MyIndex, P3)
                            W3.BalanceOutAxial(LK)
                        End If
                    Next
                End If

                ' With friction reduction mode 2, shear-based axial reduction is applied
                ' afterwards, on every active stage, to the balanced values.
                If W3.FrictionReductionMode = 2 Then
                    For LK = 0 To W3.IsActive.GetUpperBound(0)
                        If W3.IsActive(LK) Then W3.ReduceAxialForShearAlongWaler(LK)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only struts whose first end sits on a waler are checked. They use the design section of
        ''' that waler's wall perimeter, and other struts keep their previous check results.
        ''' </summary>
        Public Shared Sub CalculateStressChecksOnStruts(ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment),
                                    ByVal DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                    Optional IsCalculated As List(Of Boolean) = Nothing)
            If S3 Is Nothing = False Then
                Dim n As Integer = 0
                For SP = 0 To S3.Count - 1
                    n = 0
                    If S3(SP).UseWaleN1 Then
                        n = WP(W3(S3(SP).WL1_Index).WP_Index).DS_Index
                        S3(SP).PerformStructuralChecks(DS(n), SP, P3, Nothing)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Every waler is checked against the same design section, passed in by the caller.
        ''' </summary>
        Public Shared Sub CalculateStressChecksOnWalers(ByRef W3 As List(Of WaleSegment), ByRef DS As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, OptConsiderWalerEXT As Boolean, Optional IsCalculated As List(Of Boolean) = Nothing)
            If W3 Is Nothing = False Then
                For WW = 0 To W3.Count - 1
                    W3(WW).PerformCapacityChecks(WW, DS, P3, OptConsiderWalerEXT, IsCalculated)
                Next
            End If
        End Sub
        Public Shared Sub CalculateStressChecksOnAnchors(ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If A3 Is Nothing = False Then
                For SP = 0 To A3.Count - 1
                    A3(SP).PerformStructuralChecks(SP, P3)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Makes the total, start and end reactions of every stage non-negative. FxST and FxEND
        ''' must be at least as long as Fx.
        ''' </summary>
        Public Shared Sub SetAnchorReactionsToPositive(ByRef A3 As List(Of Anchor3D))
            If A3 Is Nothing = False Then
                For Each ANC As Anchor3D In A3
                    If ANC.MySupport Is Nothing = False Then
                        If ANC.MySupport.Fx Is Nothing = False Then
                            For i As Integer = 0 To ANC.MySupport.Fx.GetUpperBound(0)
                                ANC.MySupport.Fx(i) = Abs(ANC.MySupport.Fx(i))
                                ANC.MySupport.FxST(i) = Abs(ANC.MySupport.FxST(i))
                                ANC.MySupport.FxEND(i) = Abs(ANC.MySupport.FxEND(i))
                            Next
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the highest stage index found across walers, anchors, struts and perimeters, not
        ''' a count. If the longest IsActive array runs 0..4, the result is 4. Empty or Nothing
        ''' lists give 0.
        ''' </summary>
        Public Function NumberOfStages(ByRef W As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WP As List(Of WallPerimeter)) As Integer
            Dim n As Integer
            If W Is Nothing = False Then
                For LK = 0 To W.Count - 1
                    n = Max(n, W(LK).IsActive.GetUpperBound(0))
                Next
            End If
            If A3 Is Nothing = False Then
                For LK = 0 To A3.Count - 1
                    n = Max(n, A3(LK).IsActive.GetUpperBound(0))
                Next
            End If
            If S3 Is Nothing = False Then
                For LK = 0 To S3.Count - 1
                    n = Max(n, S3(LK).IsActive.GetUpperBound(0))
                Next
            End If
            If WP Is Nothing = False Then
                For LK = 0 To WP.Count - 1
                    n = Max(n, WP(LK).IsActive.GetUpperBound(0))
                Next
            End If

            NumberOfStages = n
        End Function


        ''' <summary>
        ''' Decides whether stage MyN has anything active. The stage index is clamped to each item's
        ''' last stage, so MyN = 7 checks stage 4 of an item whose IsActive runs 0..4. With
        ''' OptShowAll, any active waler, anchor or strut is enough. Otherwise the item's waler must
        ''' also be active and its Z must pass VAL_IsWithinTolerance against ZL with tolerance 0.5.
        ''' </summary>
        Function ItemIsActive(ByRef MyN As Integer, ByRef W As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD),
                              ByRef OptShowAll As Boolean, ByRef ZL As Double) As Boolean
            ' The default True is what every early Exit Function returns. The result falls to
            ' False only after all loops find no match.
            ItemIsActive = True
            Dim myn1 As Integer
            If OptShowAll = True Then
                If W Is Nothing = False Then
                    For LK = 0 To W.Count - 1
                        myn1 = Min(MyN, W(LK).IsActive.GetUpperBound(0))
                        If W(LK).IsActive(myn1) Then Exit Function
                    Next
                End If
                If A3 Is Nothing = False Then
                    For LK = 0 To A3.Count - 1
                        myn1 = Min(MyN, A3(LK).IsActive.GetUpperBound(0))
                        If A3(LK).IsActive(myn1) Then Exit Function
                    Next
                End If

                If S3 Is Nothing = False Then
                    For LK = 0 To S3.Count - 1
                        myn1 = Min(MyN, S3(LK).IsActive.GetUpperBound(0))
                        If S3(LK).IsActive(myn1) Then Exit Function
                    Next
                End If
            Else
                If W Is Nothing = False Then
                    For LK = 0 To W.Count - 1
                        myn1 = Min(MyN, W(LK).IsActive.GetUpperBound(0))
                        If W(LK).IsActive(myn1) Then
                            If VAL_IsWithinTolerance(W(LK).Z, ZL, 0.5) Then Exit Function
                        End If
                    Next
                End If

                If A3 Is Nothing = False Then
                    For LK = 0 To A3.Count - 1
                        myn1 = Min(MyN, A3(LK).IsActive.GetUpperBound(0))
                        ' The anchor's waler is tested at the stage index clamped to the anchor's
                        ' own bound, not the waler's.
                        If A3(LK).IsActive(myn1) = True And A3(LK).UseWale1 AndAlso W(A3(LK).WS_Index1).IsActive(myn1) Then
                            If VAL_IsWithinTolerance(W(A3(LK).WS_Index1).Z, ZL, 0.5) Then Exit Function
                        End If
                    Next
                End If

                If S3 Is Nothing = False Then
                    For LK = 0 To S3.Count - 1
                        myn1 = Min(MyN, S3(LK).IsActive.GetUpperBound(0))
                        If S3(LK).IsActive(myn1) = True Then
                            ' Either end of a strut can qualify, through waler 1 or waler 2.
                            If S3(LK).UseWaleN1 AndAlso W(S3(LK).WL1_Index).IsActive(myn1) Then
                                If VAL_IsWithinTolerance(W(S3(LK).WL1_Index).Z, ZL, 0.5) Then Exit Function
                            End If
                            If S3(LK).UseWaleN2 AndAlso W(S3(LK).WL2_Index).IsActive(myn1) Then
                                If VAL_IsWithinTolerance(W(S3(LK).WL2_Index).Z, ZL, 0.5) Then Exit Function
                            End If
                        End If
                    Next
                End If

            End If
            ItemIsActive = False
        End Function

        ''' <summary>
        ''' A throwaway WaleSegment instance exists only to call Explode_All over the waler list.
        ''' </summary>
        Public Sub ExplodeItems(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W Is Nothing = False Then
                Dim zz As New WaleSegment(False, Nothing)
                zz.Explode_All(W, P3.WaleSections)
            End If
            If S3 Is Nothing = False Then
                Strut3DD.Explode_All(S3, P3.Struts, P3)
            End If
        End Sub

        ''' <summary>
        ''' Only the walers are split at the given elevations.
        ''' </summary>
        Public Sub ExplodeItemsByLevel(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef ELS() As Double, ByRef WaleSections As List(Of WaleSection))
            If W Is Nothing = False Then
                Dim zz As New WaleSegment(False, Nothing)
                zz.Exlode_ByElevations(W, ELS, WaleSections)
            End If
        End Sub

        ''' <summary>
        ''' Uses the design section of the first perimeter, or index 0 when there are no perimeters.
        ''' Steel connections are regenerated afterwards because optimization may change sections.
        ''' </summary>
        Public Sub OptimizeFrame(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSection), ByRef ST3() As Strut, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim IndDS As Integer = 0
            If P3.WallPerimeters Is Nothing = False AndAlso P3.WallPerimeters.Count > 0 Then IndDS = P3.WallPerimeters(0).DS_Index
            Call OptimizeFrame(W, S3, WLS, ST3, P3.DesignSections(IndDS), P3)

            Call MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)
        End Sub

        ''' <summary>
        ''' Records each waler's and strut's section name before and after optimization and reports
        ''' the pairs in a message box. Optimization is refused until Analyze has completed the
        ''' waler analysis.
        ''' </summary>
        Public Sub OptimizeFrame(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSection), ByRef ST3() As Strut, ByRef DS As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P3.Frame3DisCalculated = False Then
                MsgBox("Frame analysis has not been performed. Optimization is not possible", MsgBoxStyle.OkOnly, MyProgName + ":  Warning")
                Exit Sub
            End If

            If W Is Nothing = False AndAlso W.Count > 0 Then
                Dim zz As New WaleSegment(False, 0, P3)
                Dim ne As Integer
                ne = W.Count - 1
                Dim [aS](ne), aE(ne) As String
                Dim IsHydraulic(ne) As Boolean
                For i As Integer = 0 To ne
                    ' Only walers of section type 0 get section names. Multi-beam sections are
                    ' shown as the beam count, "x" and the section name, for example "2x" followed
                    ' by the section.
                    If W(i).WalerSectionType = 0 Then
                        [aS](i) = WLS(W(i).WL_Index).BM.Section
                        If WLS(W(i).WL_Index).UseMultipleBeams Then
                            [aS](i) = WLS(W(i).WL_Index).nBeams & "x" & WLS(W(i).WL_Index).BM.Section
                        End If
                    End If

                Next
                ' The DEEP_RED value always comes from design section 0, whatever DS is passed in.
                Call zz.OptimizeWalers(W, WLS, P3.DesignSections(0).DEEP_RED, DS, P3)
                For i As Integer = 0 To ne
                    If W(i).WalerSectionType = 0 Then
                        aE(i) = WLS(W(i).WL_Index).BM.Section
                        If WLS(W(i).WL_Index).UseMultipleBeams Then
                            aE(i) = WLS(W(i).WL_Index).nBeams & "x" & WLS(W(i).WL_Index).BM.Section
                        End If
                    End If
                Next
                Dim s2(ne) As String
                Dim smsgALL As String = ""
                For i = 0 To ne
                    If W(i).WalerSectionType = 0 Then
                        s2(i) = "Waler: " & W(i).Name & " original section: " & [aS](i) & ", optimized section: " & aE(i)
                        smsgALL = smsgALL & s2(i) & vbNewLine
                    Else
                        s2(i) = "Waler: " & W(i).Name & " is hydraulic waler, cannot be optimized"
                    End If
                Next
                MsgBox(smsgALL, MsgBoxStyle.OkOnly, MyProgName + ":  Waler Optimization")
            End If
            If S3 Is Nothing = False AndAlso S3.Count > 0 Then
                Dim ne As Integer
                ne = S3.Count - 1
                Dim [aS](ne), aE(ne) As String
                For i As Integer = 0 To ne
                    ' Struts that share one strut section entry will all report the same before
                    ' and after names.
                    [aS](i) = ST3(S3(i).SP_Index).BM.Section
                Next
                Call Strut3DD.OptimizeAllStruts(S3, ST3, P3.DesignSections(0).DEEP_RED, DS, P3)
                For i As Integer = 0 To ne
                    aE(i) = ST3(S3(i).SP_Index).BM.Section
                Next
                Dim s2(ne) As String
                Dim smsgALL As String = ""
                For i = 0 To ne
                    s2(i) = "Strut: " & S3(i).Name & " original section: " & [aS](i) & ", optimized section: " & aE(i)
                    smsgALL = smsgALL & s2(i) & vbNewLine
                Next
                MsgBox(smsgALL, MsgBoxStyle.OkOnly, MyProgName + ":  Strut Optimization")
            End If
        End Sub

        ''' <summary>
        ''' A3 must not be Nothing because Count is read directly. Each anchor connected to a
        ''' bracing line at its start is analyzed for every stage index it has.
        ''' </summary>
        Public Sub AnalyzeAnchorsOnBracingLines(ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter),
                                            ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef NN As List(Of NODE),
                                            ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If A3.Count = 0 Then Exit Sub
            For ANC As Integer = 0 To A3.Count - 1
                If A3(ANC).ConnectToBracingLineStart Then
                    For SPstage As Integer = 0 To A3(ANC).IsActive.GetUpperBound(0)
                        Call AnalyzeAnch3DOnBracingLine(SPstage, A3(ANC), A3, WP, WS, S3, NN, DS, P3)
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sets the anchor's start force for one stage from the bracing line found by its start
        ''' tag. If the anchor is inactive or no bracing line has that tag, FxST keeps its reset
        ''' value.
        ''' </summary>
        Public Sub AnalyzeAnch3DOnBracingLine(ByRef MyN1 As Integer, ByRef Anch3D As Anchor3D, ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter),
                                            ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef NN As List(Of NODE),
                                            ByRef DS() As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim n1 As Integer = Min(MyN1, Anch3D.IsActive.GetUpperBound(0))
            If Anch3D.IsActive(n1) Then
                Dim BL3D As MOD_BracingLine3D.BracingLine3D = Anch3D.GetBracingLineByTag(Anch3D.ConnectBracingLineTagStart, WP)
                If BL3D Is Nothing = False Then
                    Anch3D.MySupport.FxST(n1) = Anch3D.AnchorsLoadOnBracingLine(n1, A3, BL3D, NN, WP, WS, S3, DS, P3)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Skipped for fewer than three walers. The first phase re-analyzes corners at every active
        ''' stage of every waler. If any corner was re-analyzed, support loads are passed again and
        ''' a second phase passes axial loads back to the walers.
        ''' </summary>
        Public Sub AnalyzeReEntrantCornersAllStages(ByRef W As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                      ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef OptConsiderWalerEXT As Boolean)
            If W.Count <= 2 Then Exit Sub
            Dim CantPass As Boolean

            For WL As Integer = 0 To W.Count - 1
                For STAGE As Integer = 0 To W(WL).IsActive.GetUpperBound(0)
                    If W(WL).IsActive(STAGE) Then
                        If AnalyzeReEntrantCorners(W(WL), WL, W, STAGE, NN, NV, WP, P3, OptConsiderWalerEXT) Then CantPass = True
                    End If
                Next
            Next
            If CantPass Then
                PassStrutAnchorLoads(P3.Struts3D, P3.Anchors3D, Calculator3D.UseMaximumAxialLoadsForWalers)
                For WL As Integer = 0 To W.Count - 1
                    For STAGE As Integer = 0 To W(WL).IsActive.GetUpperBound(0)
                        If W(WL).IsActive(STAGE) Then
                            AnalyzeReEntrantCornersPassbackAxialLoadsToWalers(W(WL), WL, W, STAGE, NN, NV, WP, P3)
                        End If
                    Next
                Next

            End If

        End Sub
        ''' <summary>
        ''' Returns False at once when both ends connect to walers (index 0 or above) and neither
        ''' end is loaded from a previous waler. Otherwise each end with index -3 or loaded from a
        ''' previous waler looks for its adjacent waler. The end side is checked first, then the
        ''' start side, and the parallel lists record each accepted end. The return value says
        ''' whether ReAnalyzeEntrantWale ran.
        ''' </summary>
        Public Function AnalyzeReEntrantCorners(ByRef WSEG As WaleSegment, ByRef WSEG_Index As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                      ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef OptConsiderWalerExt As Boolean) As Boolean
            If WSEG.EndConnectionIsLoadedFromPreviousWaler = False And WSEG.StartConnectionIsLoadedFromPreviousWaler = False AndAlso WSEG.EndWalerIndex >= 0 And WSEG.StartWalerIndex >= 0 Then Return False
            Dim iWAdjList As New List(Of Integer), ReEntrantProfile As New List(Of Boolean), StartProfileB As New List(Of Boolean)
            Dim ReEntrantFound As Boolean, IWadjFound As Integer
            Dim SubDivList As New List(Of Integer)
            If WSEG.EndWalerIndex = -3 Or WSEG.EndConnectionIsLoadedFromPreviousWaler Then
                IWadjFound = WSEG.FindMatchingWaleIndex(False, W, False, NN, NV, WP, ReEntrantFound, MyN1)
                ' An extended end whose target tag matches no waler is dropped by forcing the
                ' index to -1.
                If WSEG.ExtendWalerEndType > 0 AndAlso WaleSegment.ReturnFromTag(W, WSEG.ExtendEndToWalerTag) Is Nothing Then IWadjFound = -1
                If IWadjFound >= 0 Then
                    Dim SubDiv As Integer
                    ' The end is accepted when it forms a re-entrant corner with the adjacent
                    ' waler, or simply because it is loaded from a previous waler. SubDiv is
                    ' filled by the corner test.
                    If WSEG.WallSegmentFormsReentrantCorner(W, False, W(IWadjFound), NN, NV, WP, P3, SubDiv) Or WSEG.EndConnectionIsLoadedFromPreviousWaler Then
                        iWAdjList.Add(IWadjFound)
                        ReEntrantProfile.Add(ReEntrantFound)
                        StartProfileB.Add(False)
                        SubDivList.Add(SubDiv)
                    End If
                End If
            End If
            If WSEG.StartWalerIndex = -3 Or WSEG.StartConnectionIsLoadedFromPreviousWaler Then
                IWadjFound = WSEG.FindMatchingWaleIndex(False, W, True, NN, NV, WP, ReEntrantFound, MyN1)
                If WSEG.ExtendWalerStartType > 0 AndAlso WaleSegment.ReturnFromTag(W, WSEG.ExtendStartToWalerTag) Is Nothing Then IWadjFound = -1
                If IWadjFound >= 0 Then
                    Dim SubDiv As Integer
                    If WSEG.WallSegmentFormsReentrantCorner(W, False, W(IWadjFound), NN, NV, WP, P3, SubDiv) Or WSEG.StartConnectionIsLoadedFromPreviousWaler Then
                        iWAdjList.Add(IWadjFound)
                        ReEntrantProfile.Add(ReEntrantFound)
                        StartProfileB.Add(True)
                        SubDivList.Add(SubDiv)
                    End If
                End If
            End If

            ' SubDivList holds one entry per accepted end, so 0, 1 or 2 entries. Its count decides
            ' whether a re-analysis happens.
            If SubDivList.Count > 0 Then
                WSEG.ReAnalyzeEntrantWale(MyN1, WSEG_Index, W, iWAdjList, SubDivList, StartProfileB, P3, OptConsiderWalerExt)
                Return True

            Else


                Return False
            End If


        End Function

        ''' <summary>
        ''' Same end search as AnalyzeReEntrantCorners, but only ends with index -3 are considered,
        ''' and only real re-entrant corners are accepted, with no extension or previous-waler
        ''' rules. Accepted ends get axial load from the matching strut redistributed.
        ''' </summary>
        Public Function AnalyzeReEntrantCornersPassbackAxialLoadsToWalers(ByRef WSEG As WaleSegment, ByRef WSEG_Index As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                      ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
            If WSEG.EndWalerIndex >= 0 And WSEG.StartWalerIndex >= 0 Then Return False
            Dim iWAdjList As New List(Of Integer), ReEntrantProfile As New List(Of Boolean), StartProfileB As New List(Of Boolean)
            Dim ReEntrantFound As Boolean, IWadjFound As Integer
            Dim SubDivList As New List(Of Integer)
            If WSEG.EndWalerIndex = -3 Then
                IWadjFound = WSEG.FindMatchingWaleIndex(False, W, False, NN, NV, WP, ReEntrantFound, MyN1)
                If IWadjFound >= 0 Then
                    Dim Subdiv As Integer
                    If WSEG.WallSegmentFormsReentrantCorner(W, False, W(IWadjFound), NN, NV, WP, P3, Subdiv) Then
                        iWAdjList.Add(IWadjFound)
                        ReEntrantProfile.Add(ReEntrantFound)
                        StartProfileB.Add(False)
                        SubDivList.Add(Subdiv)
                    End If
                End If
            End If
            If WSEG.StartWalerIndex = -3 Then
                IWadjFound = WSEG.FindMatchingWaleIndex(False, W, True, NN, NV, WP, ReEntrantFound, MyN1)
                If IWadjFound >= 0 Then
                    Dim SubDiv As Integer
                    If WSEG.WallSegmentFormsReentrantCorner(W, False, W(IWadjFound), NN, NV, WP, P3, SubDiv) Then
                        iWAdjList.Add(IWadjFound)
                        ReEntrantProfile.Add(ReEntrantFound)
                        StartProfileB.Add(True)
                        SubDivList.Add(SubDiv)
                    End If
                End If
            End If

            If SubDivList.Count > 0 Then
                WSEG.RedistributeAxialLoadFromMatchingStrutAtEdge(MyN1, WSEG_Index, W, iWAdjList, SubDivList, StartProfileB, P3, False)
                Return True


            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Needs at least two walers. Runs the redistribution for each stage from 0 to the highest
        ''' stage upper bound among the walers.
        ''' </summary>
        Public Sub RedistributeAxialUnbalancedLoadAllStages(ByRef W As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), optConsiderWalerEXT As Boolean)
            Dim ne As Integer
            If W Is Nothing OrElse W.Count <= 1 Then Exit Sub
            For i As Integer = 0 To W.Count - 1
                ne = Max(ne, W(i).IsActive.GetUpperBound(0))
            Next
            For i As Integer = 0 To ne
                Call RedistributeAxialUnbalancedLoad(i, W, NN, NV, WP, optConsiderWalerEXT)
            Next

        End Sub

        ''' <summary>
        ''' Splits a stage's active walers into connected groups and redistributes within each group
        ''' of two or more. For example, with active walers [0, 1, 2, 3, 5], where 0 connects to 0,
        ''' 1 and 2: that group is processed and removed, leaving [3, 5]. If 3 connects only to
        ''' itself it is dropped, and so on until the list is empty.
        ''' </summary>
        Public Sub RedistributeAxialUnbalancedLoad(ByRef MyN1 As Integer, ByRef W As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                      ByRef WP As List(Of WallPerimeter), OptConsiderWalerEXT As Boolean)
            Dim iWL1 As New List(Of Integer)
            iWL1 = WaleSegment.ListOfActiveWales(W, MyN1)
            If iWL1 Is Nothing OrElse iWL1.Count <= 1 Then Exit Sub
            ' iWso is never changed, so the seed is always the first remaining active waler.
            Dim iWso As Integer = 0
            While iWL1.Count > 0
                Dim iWL2 As New List(Of Integer)
                Dim iWnext As Integer = iWL1(iWso)
                iWL2 = W(iWL1(iWso)).ListOfConnectedWales(iWL1(iWso), W, MyN1, True)
                If iWL2 IsNot Nothing AndAlso iWL2.Count > 1 Then
                    RedistributeUnbalancedAxialLoadsOnConnectedWalers(iWL2, MyN1, W, NN, NV, WP, OptConsiderWalerEXT)
                    For i As Integer = 0 To iWL2.Count - 1
                        iWL1.Remove(iWL2(i))
                    Next
                End If
                ' The seed is removed even when its group was too small, so the loop always
                ' shrinks and ends.
                iWL1.Remove(iWnext)

            End While

        End Sub

        ''' <summary>
        ''' Each waler in the group is tagged with its largest edge axial force and the end where it
        ''' acts, then sorted by that force from highest to lowest. Starting from the strongest,
        ''' load is walked along the chain of walers connected from that end. All walers on the
        ''' chain are then removed and the search restarts at the highest one left.
        ''' </summary>
        Public Sub RedistributeUnbalancedAxialLoadsOnConnectedWalers(ByRef iW1 As List(Of Integer), ByRef MyN1 As Integer, ByRef W As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                   ByRef WP As List(Of WallPerimeter), OptConsiderWalerEXT As Boolean)

            Dim iWBufferList As New List(Of Integer)
            iWBufferList.AddRange(iW1)
            Dim ni As Integer = iW1.Count - 1
            Dim WlistP As New List(Of WaleLoadAxialPathPT)
            For i As Integer = 0 To ni
                Dim WP1 As WaleLoadAxialPathPT = New WaleLoadAxialPathPT
                WP1.iW = iW1(i)
                WP1.Pmax = W(iW1(i)).ReturnMaxAxialEdgeForce(MyN1)
                WP1.LookFromStartB = W(iW1(i)).MaxAxialEdgeForceIsOnStart(MyN1)
                WlistP.Add(WP1)
            Next

            ' Exchange sort by descending Pmax. For [50, 120, 80]: i=0 swaps to [120, 50, 80]; i=1
            ' swaps 50 and 80, giving [120, 80, 50].
            For i As Integer = 0 To ni - 1
                For k As Integer = i + 1 To ni
                    If WlistP(i).Pmax < WlistP(k).Pmax Then
                        WlistP(i).SwitchValuesWith(WlistP(k))
                    End If
                Next
            Next
            Dim zzz As New WaleSegment(False, Nothing)
            Dim iJCounter As Integer = 0
            While WlistP.Count > 0
                Dim ConnectedWales As New List(Of Integer)
                ' The limit argument is 0.45·Pi, which is 81 degrees expressed in radians.
                ConnectedWales = zzz.ListOfConnectedWalesFrom(WlistP(iJCounter).iW, WlistP(iJCounter).LookFromStartB,
                                                           W, MyN1, 0.45 * Pi, NN, NV, WP, OptConsiderWalerEXT)
                If ConnectedWales.Count >= 1 Then
                    Dim iw8 As Integer = WlistP(iJCounter).iW
                    ' Load is passed step by step: from the seed to the first connected waler,
                    ' then from that waler to the next, so it follows the chain order.
                    For i As Integer = 0 To ConnectedWales.Count - 1
                        W(iw8).PassWalerAxialLoadToAdjacentWaler(W, W(ConnectedWales(i)), MyN1, NN, NV, WP, OptConsiderWalerEXT, True)
                        iw8 = ConnectedWales(i)
                    Next
                    Call RemoveWaleLoadAxialPathPTfromList(WlistP(iJCounter).iW, WlistP)
                    For i As Integer = 0 To ConnectedWales.Count - 1
                        Call RemoveWaleLoadAxialPathPTfromList(ConnectedWales(i), WlistP)
                    Next
                    If WlistP.Count = 0 Then Exit While
                    ' After removals the list is still sorted, so index 0 is the highest remaining
                    ' force.
                    iJCounter = 0
                Else
                    ' A seed with no connected walers is dropped on its own so the loop can move
                    ' on.
                    Call RemoveWaleLoadAxialPathPTfromList(WlistP(iJCounter).iW, WlistP)
                End If
            End While

        End Sub
        ''' <summary>
        ''' Removes every entry for the given waler index. The loop runs backwards so that RemoveAt
        ''' does not skip the entry after a removed one.
        ''' </summary>
        Private Sub RemoveWaleLoadAxialPathPTfromList(ByRef iWL As Integer, ByRef PT As List(Of WaleLoadAxialPathPT))
            If PT.Count = 0 Then Exit Sub
            For i As Integer = PT.Count - 1 To 0 Step -1
                If PT(i).iW = iWL Then
                    PT.RemoveAt(i)
                    If PT.Count = 0 Then Exit Sub
                End If

            Next
        End Sub

        ''' <summary>
        ''' Chooses sections for each strut that sits on a waler, using that waler's perimeter
        ''' design section with automatic selection. An exception for one strut is ignored so the
        ''' rest are still processed.
        ''' </summary>
        Public Sub OptimizeStrutsFromExistingSections(ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment),
                                    DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If S3 Is Nothing = False Then
                Dim n As Integer = 0
                For SP = 0 To S3.Count - 1
                    n = 0
                    If S3(SP).UseWaleN1 Then
                        n = WP(W3(S3(SP).WL1_Index).WP_Index).DS_Index
                        Try
                            S3(SP).OptimizeFromAvailableSectionList(P3.Struts, SP, DS(n), True, MOD_SteelConnectionInstance.EnableSteelConnections, P3, 1)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Single-strut version. It does nothing unless the strut's first end is on a waler, and
        ''' exceptions from the optimizer reach the caller.
        ''' </summary>
        Public Sub OptimizeStrutFromExistingSections(ByRef S3 As Strut3DD, ByRef W3 As List(Of WaleSegment),
                                    DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef MyIndx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional AutoSelectB As Boolean = True)
            Dim n As Integer = 0
            If S3.UseWaleN1 Then
                n = WP(W3(S3.WL1_Index).WP_Index).DS_Index
                S3.OptimizeFromAvailableSectionList(P3.Struts, MyIndx, DS(n), AutoSelectB, MOD_SteelConnectionInstance.EnableSteelConnections, P3, 1)
            End If

        End Sub

        ''' <summary>
        ''' Hands the waler the full list of design sections, not a single section.
        ''' </summary>
        Public Sub OptimizeWalerFromExistingSections(ByRef W3 As WaleSegment, ByRef MyIndx As Integer, AutoSelectB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            W3.OptimizeFromAvailableSectionList(P3.WaleSections, MyIndx, P3.DesignSections, AutoSelectB, P3, 1)

        End Sub


        ''' <summary>
        ''' Builds sorted lists of bracing points along the strut, as distances from its start: Lx
        ''' in plan and Ly for the other axis. Both lists are then framed by 0 and the total length.
        ''' For example, Lx bracing at 3.0 and 7.5 on a 12-long strut gives [0, 3, 7.5, 12], so the
        ''' unbraced lengths are 3, 4.5 and 4.5. Duplicates are kept.
        ''' </summary>
        Public Shared Sub SetUnbracedLengthsForStrut3D(ByRef s As Strut3DD, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Indx As Integer, ByRef MyN As Integer, ByRef Lx As List(Of Double), ByRef Ly As List(Of Double))
            Lx = New List(Of Double)
            Ly = New List(Of Double)
            Dim TotLength As Double,
                    L1, L2 As Double
            ' TotLength is the strut's full length. The plan distances further down are scaled to
            ' it.
            TotLength = s.Return_Length(P3)

            'Set all points that require strut bracing in the X (plan) direction
            Dim Pstart As NODE
            Dim Pend As NODE

            Pstart = s.getStartNodeFEM(P3)
            Pend = s.getEndNodeFEM(P3)

            For i As Integer = 0 To P3.Struts3D.Count - 1
                ' The strut itself is skipped, and only struts active at stage MyN can brace it.
                If i <> Indx Then
                    If P3.Struts3D(i).ReturnIsActive(MyN) Then
                        With P3.Struts3D(i)
                            Select Case .GENERALTYPE
                                Case 3 'Struts intersections

                                    ' An intersecting strut braces this one where its start or end
                                    ' connects to it. The offset is turned into a distance from
                                    ' this strut's start.
                                    If .StartConnectionItemTag = s.Tag Then
                                        L1 = s.ReturnDistanceFromStartLength(.OFFset1, .OffsetStartFromEnd, P3)
                                        Lx.Add(L1)
                                    End If
                                    If .EndConnectionItemTag = s.Tag Then
                                        L1 = s.ReturnDistanceFromStartLength(.OFFset2, .OffsetFromEnd, P3)
                                        Lx.Add(L1)
                                    End If

                                Case 2 'Wales
                                    ' For type 2 only the connected end counts as a plan bracing
                                    ' point.
                                    If .EndConnectionItemTag = s.Tag Then
                                        L1 = s.ReturnDistanceFromStartLength(.OFFset2, .OffsetFromEnd, P3)
                                        Lx.Add(L1)
                                    End If
                                Case 4 'Anchors
                                    ' A type 4 item braces the strut on the Ly axis, at the point
                                    ' where its start connects.
                                    If .StartConnectionItemTag = s.Tag Then
                                        L2 = s.ReturnDistanceFromStartLength(.OFFset1, .OffsetStartFromEnd, P3)
                                        Ly.Add(L2)
                                    End If

                            End Select
                        End With
                    End If
                End If
            Next
            Dim Pst As NODE
            'For All Connected Anchors
            For Each connector As ElementConnector In s.MyConnect
                ' Only connectors of anchor type whose tag resolves to an active bracing-line
                ' support element add a point.
                If connector.ConnectedItemType = enmConnectedItem.ANCHOR3D Then
                    Dim sup As SupportElement
                    sup = SupportElementGroup.ReturnSupportElementFromTag(P3.SupportElementGroups, connector.ConnectionItemTag)
                    If sup Is Nothing = False AndAlso sup.Type = SuppElementType.BracingLine3D AndAlso sup.IsActive(MyN) Then
                        'Set New unbraced length from existing bracing line
                        Pst = New NODE(False)
                        ' The bracing line's start node is projected onto the strut's plan line.
                        ' The plan distance to that projection is scaled by TotLength over the
                        ' plan length: a projection 4 along a plan length of 10, with TotLength
                        ' 10.5, gives 4.2.
                        If FindProjectionPointToLine(Pstart, Pend, sup.StartNode, Pst) Then

                            Dim LokLength As Double = Node_DistancePlan(Pstart, Pend)
                            Dim LokL As Double = Node_DistancePlan(Pstart, Pst) * TotLength / LokLength
                            Ly.Add(LokL)
                        End If


                    End If
                End If
            Next
            'Get bracing lnes with nodes connected to the strut
            For Each GRP As SupportElementGroup In P3.SupportElementGroups
                For Each sup As SupportElement In GRP.Items
                    If sup.IsActive(MyN) AndAlso sup.Type = SuppElementType.BracingLine3D Then
                        ' A result of 0 or above means the bracing line lists this strut among its
                        ' connections.
                        If ElementConnector.IsConnectedToIndex(sup.MyConnections, s.Tag, enmConnectedItem.STRUT3D) >= 0 Then
                            'Set New unbraced length from existing bracing line
                            Pst = New NODE(False)
                            If FindProjectionPointToLine(Pstart, Pend, sup.StartNode, Pst) Then

                                Dim LokLength As Double = Node_DistancePlan(Pstart, Pend)
                                Dim LokL As Double = Node_DistancePlan(Pstart, Pst) * TotLength / LokLength
                                Ly.Add(LokL)
                            End If
                        End If
                    End If
                Next
            Next

            ' Sorting comes before the end points are added, so 0 ends up first and TotLength
            ' last.
            Lx.Sort()
            Ly.Sort()

            If Lx.Contains(0) = False Then Lx.Insert(0, 0)
            If Ly.Contains(0) = False Then Ly.Insert(0, 0)

            ' Contains uses exact equality, so a point a rounding step short of TotLength stays in
            ' the list next to the added end point.
            If Lx.Contains(TotLength) = False Then Lx.Add(TotLength)
            If Ly.Contains(TotLength) = False Then Ly.Add(TotLength)

        End Sub


        ''' <summary>
        ''' A sortable record for one waler in RedistributeUnbalancedAxialLoadsOnConnectedWalers. It
        ''' holds the waler index, its largest edge axial force, and whether that force acts at the
        ''' start end.
        ''' </summary>
        Public Class WaleLoadAxialPathPT
            Public Pmax As Double
            Public LookFromStartB As Boolean
            Public iW As Integer
            Public Sub New()

            End Sub

            Public Sub CopyTo(ByRef W2 As WaleLoadAxialPathPT)
                W2.Pmax = Me.Pmax
                W2.LookFromStartB = Me.LookFromStartB
                W2.iW = Me.iW
            End Sub
            ''' <summary>
            ''' Swaps field values through a temporary copy rather than swapping list references, so
            ''' the sort exchanges contents between two fixed slots.
            ''' </summary>
            Public Sub SwitchValuesWith(ByRef W2 As WaleLoadAxialPathPT)
                Dim ws1 As New WaleLoadAxialPathPT
                Me.CopyTo(ws1)
                W2.CopyTo(Me)
                ws1.CopyTo(W2)
            End Sub
        End Class

    End Class

End Module
