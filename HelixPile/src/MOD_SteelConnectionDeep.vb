' Checks and sizes the welded connections where struts or secondary walers bear on a waler, stage
' by stage, using the 3D frame results held in Project3D_Deep. PerformCalculationsForAllStages
' sends each SteelConnectionInstance down a strut or waler-to-waler path. That path builds one
' SteelConnectionDeepResults per stage in which both members are active, and folds the worst
' ratios into the instance's summary fields. The Optimize functions read those stored stage
' results to pick weld sizes and stiffener plates, write them back onto the instance, then rerun
' the stage checks so the summary fields match the new geometry. The three shared minimum weld
' sizes are kept in the project XML through SaveToXML and ReadXML.
Imports System.Xml
Module MOD_SteelConnectionDeep
    Public Class SteelConnectionDeepCalculator

        ''' <summary>
        ''' Minimum weld sizes in inches, shared by every connection in the process rather than held
        ''' per instance. The optimizers convert them to the project length unit before comparing
        ''' them with computed weld sizes.
        ''' </summary>
        Public Shared MinStrutWeldSizeInches As Double = 3.0 / 16.0
        Public Shared MinConnectorWeldSizeInches As Double = 0.25
        Public Shared MinBasePlateWeldSizeInches As Double = 3.0 / 16.0

        ''' <summary>
        ''' Writes the three shared minimum weld sizes as child elements of one element carrying the
        ''' given ID. CStr and CDbl both use the current culture, so a file round-trips only when it
        ''' is written and read under the same decimal-separator settings.
        ''' </summary>
        Public Shared Sub SaveToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("SteelConnectionDeepOptimization")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("MinStrutWeldSizeInches", CStr(MinStrutWeldSizeInches))
            w.WriteElementString("MinConnectorWeldSizeInches", CStr(MinConnectorWeldSizeInches))
            w.WriteElementString("MinBasePlateWeldSizeInches", CStr(MinBasePlateWeldSizeInches))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the child nodes of the element written by SaveToXML. Unknown element names are
        ''' ignored, and any size missing from the list keeps its current shared value.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wl As XmlNodeList)
            For Each wn As XmlNode In wl
                Select Case wn.LocalName
                    Case "MinStrutWeldSizeInches"
                        MinStrutWeldSizeInches = CDbl(wn.InnerText)
                    Case "MinConnectorWeldSizeInches"
                        MinConnectorWeldSizeInches = CDbl(wn.InnerText)
                    Case "MinBasePlateWeldSizeInches"
                        MinBasePlateWeldSizeInches = CDbl(wn.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Entry point for the whole project; it does nothing while the global
        ''' EnableSteelConnections switch is off.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStages(ByRef P3 As Project3D_Deep)
            If EnableSteelConnections Then
                For Each CI In P3.SteelConnections
                    PerformCalculationsForAllStages(CI, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Dispatches on the kind of member tagged as the strut. Any tag type other than STRUT or
        ''' WALER leaves the instance's stored results untouched.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStages(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            Select Case CI.STRUT_TAG_TYPE
                Case StrutTypes.STRUT
                    PerformCalculationsForAllStagesStrut(CI, P3)
                Case StrutTypes.WALER
                    PerformCalculationsForAllStagesWaler(CI, P3)
            End Select
        End Sub
        ''' <summary>
        ''' Rebuilds CI.RES from scratch and recomputes the summary maxima over every stage where
        ''' both the waler and the strut are active. The optimizer reads the stored results later,
        ''' so this must run after the 3D frame analysis.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStagesStrut(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            CI.RES.Clear()
            CI.StiffenersRequired = False
            CI.WeldStressMax = 0
            CI.StiffenersOK = True
            CI.StiffenerCheckMax = 0
            CI.WeldStressRatioMax = 0
            CI.BaseWeldRatioMax = 0
            CI.ConnectorWeldStressCheckMax = 0
            CI.ConnectorAxialShearStressCheckMax = 0
            CI.ConnectorAxialMemberStressCheckMax = 0
            ' Mode 3 is used for ordinary checking; the stiffener optimizer reruns a single stage
            ' with mode 2 instead.
            Dim MyStiffenerDesignMode As Integer = 3

            ' Both members are found by tag. If either is missing, the sub leaves with an empty
            ' result list and the summary fields at their reset values.
            Dim MyWaler As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim MyStrut As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
            If MyWaler Is Nothing Then Exit Sub
            If MyStrut Is Nothing Then Exit Sub
            ' Both values are upper bounds, not counts. Taking the smaller one keeps the stage
            ' loop inside both the waler's result array and the strut's activity array; for
            ' example, bounds 7 and 5 give stages 0 to 5.
            Dim nAnalysis As Integer = MyWaler.MyWaler.RES.GetUpperBound(0)
            Dim nStrut As Integer = MyStrut.IsActive.GetUpperBound(0)
            Dim nCommon As Integer = Math.Min(nAnalysis, nStrut)
            ' The connection is treated as being at the strut's start unless the strut is plan
            ' bracing that uses a second wale and this connection's waler is that second wale. The
            ' flag picks start or end support forces and the base plate tag later on.
            Dim bIsAtStart As Boolean = True
            If MyStrut.GENERALTYPE = Strut3DD.GeneralTypes.PLAN_BRACING Then
                If MyStrut.UseWaleN2 Then
                    If CI.WALER_TAG = P3.WaleSegments(MyStrut.WL2_Index).Tag Then
                        bIsAtStart = False
                    End If
                End If
            End If
            ' The design section always comes from the first wall perimeter, with its index
            ' clamped into range. For example, an index of 5 with three sections becomes 2, and -1
            ' becomes 0.
            Dim DS_Index = P3.WallPerimeters(0).DS_Index
            DS_Index = Math.Max(Math.Min(DS_Index, P3.DesignSections.GetUpperBound(0)), 0)
            Dim DS As DesignSection = P3.DesignSections(DS_Index)
            ' Code index 4 is the default. It is switched to 3 inside the loop and stays 3 for all
            ' later stages once a service steel code is met.
            Dim StructuralCodeIndex As Integer = 4

            ' A connector beam with zero yield stress takes its Fy from the strut's material:
            ' generic steel, hydraulic strut steel, or the first steel entry. Any exception is
            ' swallowed, which leaves Fy at zero.
            If CI.ConnectorBeam.Fy = 0 Then
                Try
                    Select Case MyStrut.StrutSectionType
                        Case 0
                            CI.ConnectorBeam.Fy = P3.Steel(P3.Struts(MyStrut.SP_Index).SteelMatIndex).Ft(0)
                        Case 1
                            CI.ConnectorBeam.Fy = P3.HydraulicStruts(MyStrut.SP_Index).FySteel
                        Case Else
                            CI.ConnectorBeam.Fy = P3.Steel(0).Ft(0)
                    End Select
                Catch ex As Exception
                End Try

            End If

            ' Stages where either member is inactive produce no result entry, so CI.RES can have
            ' gaps and must be searched by Stage rather than by position.
            For i = 0 To nCommon
                If MyWaler.IsActive(i) And MyStrut.IsActive(i) Then
                    Dim RI As New SteelConnectionDeepResults With {.Stage = i}
                    'stage loads 
                    Dim FS As Double = MyWaler.GetFS_Structural(i, DS)
                    ' A service-level steel code forces the load factor to 1.0, so loads pass
                    ' through unscaled.
                    If SteelCodes(DS.MySteelCode).IsService Then
                        FS = 1.0
                        StructuralCodeIndex = 3  'ASD
                    End If
                    ' The stage calculation writes into RI.RES, which the following lines read to
                    ' update the instance summary.
                    PerformCalculationsForStage(i, CI, MyWaler, MyStrut, bIsAtStart, RI, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, MyStiffenerDesignMode, StructuralCodeIndex, P3)
                    ' With exactly one fillet weld, its length is overwritten by each active
                    ' stage's computed weld length, so the last active stage's value is the one
                    ' left.
                    If CI.StrutWelds.Count = 1 Then
                        If CI.StrutWelds(0).Type = MOD_SteelConnectionData.Weld.WeldType.FILLET Then
                            CI.StrutWelds(0).L = RI.RES.WeldsLength
                        End If
                    End If

                    CI.RES.Add(RI)

                    ' Each summary field keeps the largest value seen over the stages. A stage
                    ' with larger loads can raise a maximum, but no stage lowers one.
                    If RI.RES.StiffSummary.StiffenersRequired = 1 Then CI.StiffenersRequired = True
                    CI.WeldStressMax = Math.Max(CI.WeldStressMax, RI.RES.WeldsStressMax)
                    CI.WeldStressRatioMax = Math.Max(CI.WeldStressRatioMax, RI.RES.WeldsStressRatio)
                    CI.BaseWeldRatioMax = Math.Max(CI.BaseWeldRatioMax, RI.RES.BasePlateRes.WeldStressRatio)
                    CI.StiffenerCheckMax = Math.Max(CI.StiffenerCheckMax, RI.RES.StiffStageSummary.StressCheck)
                    CI.ConnectorWeldStressCheckMax = Math.Max(CI.ConnectorWeldStressCheckMax, RI.RES.Stub_WeldResistanceStressCheck)
                    CI.ConnectorAxialShearStressCheckMax = Math.Max(CI.ConnectorAxialShearStressCheckMax, RI.RES.Stub_AxialShearStrengthCheck)
                    CI.ConnectorAxialMemberStressCheckMax = Math.Max(CI.ConnectorAxialMemberStressCheckMax, RI.RES.Stub_AxialMemberStressCheck)
                    ' StiffenersOK turns false only when stiffeners are already required, counting
                    ' this stage, and this stage's stiffener summary fails. Failures in stages
                    ' before the first requirement do not count.
                    If CI.StiffenersRequired Then
                        If Not RI.RES.StiffSummary.OK Then
                            CI.StiffenersOK = False
                        End If
                    End If


                End If
            Next
        End Sub

        ''' <summary>
        ''' Same flow as the strut path, with a second waler in the strut role. It tracks weld, weld
        ''' ratio and stiffener maxima, but not the base plate or stub connector checks.
        ''' </summary>
        Public Shared Sub PerformCalculationsForAllStagesWaler(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            CI.RES.Clear()
            CI.StiffenersRequired = False
            CI.WeldStressMax = 0
            CI.StiffenersOK = True
            CI.StiffenerCheckMax = 0
            CI.WeldStressRatioMax = 0
            CI.BaseWeldRatioMax = 0
            CI.ConnectorWeldStressCheckMax = 0
            CI.ConnectorAxialShearStressCheckMax = 0
            Dim MyStiffenerDesignMode As Integer = 3

            ' The instance's STRUT_TAG names a wale segment here, not a strut.
            Dim MyWaler As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim MyWaler2 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
            If MyWaler Is Nothing Then Exit Sub
            If MyWaler2 Is Nothing Then Exit Sub
            Dim nAnalysis As Integer = MyWaler.MyWaler.RES.GetUpperBound(0)
            Dim nStrut As Integer = MyWaler2.IsActive.GetUpperBound(0)
            Dim nCommon As Integer = Math.Min(nAnalysis, nStrut)
            Dim bIsAtStart As Boolean = True
            ' The side is chosen by matching the two walers' plan nodes. When they match at the
            ' end, the secondary waler's end forces are used.
            If MyWaler.WalesMatchW2PlanNodesOnEnd(MyWaler2) Then
                bIsAtStart = False
            End If
            Dim DS_Index = P3.WallPerimeters(0).DS_Index
            DS_Index = Math.Max(Math.Min(DS_Index, P3.DesignSections.GetUpperBound(0)), 0)
            Dim DS As DesignSection = P3.DesignSections(DS_Index)
            Dim StructuralCodeIndex As Integer = 4

            For i = 0 To nCommon
                If MyWaler.IsActive(i) And MyWaler2.IsActive(i) Then
                    Dim RI As New SteelConnectionDeepResults With {.Stage = i}
                    'stage loads 
                    Dim FS As Double = MyWaler.GetFS_Structural(i, DS)
                    If SteelCodes(DS.MySteelCode).IsService Then
                        FS = 1.0
                        StructuralCodeIndex = 3  'ASD
                    End If
                    PerformCalculationsForStageWaler(i, CI, MyWaler, MyWaler2, bIsAtStart, RI, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, MyStiffenerDesignMode, StructuralCodeIndex, P3)
                    CI.RES.Add(RI)
                    If RI.RES.StiffSummary.StiffenersRequired = 1 Then CI.StiffenersRequired = True
                    CI.WeldStressMax = Math.Max(CI.WeldStressMax, RI.RES.WeldsStressMax)
                    CI.WeldStressRatioMax = Math.Max(CI.WeldStressRatioMax, RI.RES.WeldsStressRatio)
                    CI.StiffenerCheckMax = Math.Max(CI.StiffenerCheckMax, RI.RES.StiffStageSummary.StressCheck)
                    If CI.StiffenersRequired Then
                        If RI.RES.StiffSummary.OK = False Then
                            CI.StiffenersOK = False
                        End If
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Collects the messages from optimizing each connection in order. Connections that return
        ''' Nothing (for example, when steel connections are disabled) add nothing.
        ''' </summary>
        Public Shared Function OptimizeAllConnections(ByRef CL As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance), ByRef P3 As Project3D_Deep) As List(Of String)
            Dim OutputText As New List(Of String)
            For Each CI In CL
                Dim R As List(Of String) = OptimizeConnection(CI, P3)
                If R IsNot Nothing Then OutputText.AddRange(R)
            Next
            Return OutputText
        End Function
        ''' <summary>
        ''' Returns Nothing when connections are disabled or the tag type is neither STRUT nor
        ''' WALER. Otherwise it returns the message list from the matching optimizer.
        ''' </summary>
        Public Shared Function OptimizeConnection(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)
            If Not EnableSteelConnections Then Return Nothing
            Select Case CI.STRUT_TAG_TYPE
                Case StrutTypes.STRUT
                    Return OptimizeConnectionStrutToWaler(CI, P3)
                Case StrutTypes.WALER
                    Return OptimizeConnectionWalerToWaler(CI, P3)
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Sizes the strut welds, stiffeners and stub connector weld from the stored stage results,
        ''' then reruns all stages so the instance summary reflects the new sizes. The returned
        ''' lines describe what changed.
        ''' </summary>
        Public Shared Function OptimizeConnectionStrutToWaler(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)
            ' Optimization needs stage results. If none are stored, they are computed only when
            ' the 3D frame has been solved; otherwise a single explanatory message is returned.
            If CI.RES.Count = 0 Then
                If P3.Frame3DisCalculated Then
                    PerformCalculationsForAllStagesStrut(CI, P3)
                Else
                    Return New List(Of String) From {"Connection cannot be optimized because 3D frame analysis is not performed"}
                End If

            End If
            Dim MyWaler As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim MyStrut As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
            If MyWaler Is Nothing Then Return Nothing
            If MyStrut Is Nothing Then Return Nothing
            Dim nAnalysis As Integer = MyWaler.MyWaler.RES.GetUpperBound(0)
            Dim nStrut As Integer = MyStrut.IsActive.GetUpperBound(0)
            ' The start and end nodes of stage 0 give the strut's node at the connection. The
            ' start node is cloned and replaced by the end node in the same case that sets
            ' bIsAtStart to False.
            Dim N2List = MyStrut.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            Dim StrutNode As NODE = N2List(0).Clone(False)
            Dim nCommon As Integer = Math.Min(nAnalysis, nStrut)
            Dim bIsAtStart As Boolean = True
            Dim OutputText As New List(Of String)
            If MyStrut.GENERALTYPE = Strut3DD.GeneralTypes.PLAN_BRACING Then
                If MyStrut.UseWaleN2 Then
                    If CI.WALER_TAG = P3.WaleSegments(MyStrut.WL2_Index).Tag Then
                        bIsAtStart = False
                        StrutNode = N2List(1)
                    End If
                End If
            End If


            ' MaxStage stays -1 when no active stage has a stored result with a positive weld
            ' ratio, and in that case the weld sizes are left unchanged.
            Dim MaxStage As Integer = -1
            Dim MaxWeldStressRatio As Double = 0
            Dim MaxWeldThickness As Double

            For i = 0 To nCommon
                If MyWaler.IsActive(i) And MyStrut.IsActive(i) Then
                    Dim B As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, i)
                    If B IsNot Nothing Then
                        ' The thickness is taken only from stages that raise the running maximum
                        ' ratio, but it keeps the largest such thickness. For example, stage
                        ' ratios 0.6, 0.9 and 0.7 with thicknesses 0.2, 0.18 and 0.3 give 0.2:
                        ' stage 2 is skipped because its ratio does not exceed 0.9.
                        If B.RES.WeldsStressRatio > MaxWeldStressRatio Then
                            MaxStage = i
                            MaxWeldStressRatio = B.RES.WeldsStressRatio
                            MaxWeldThickness = Math.Max(MaxWeldThickness, B.RES.TweldsMin)
                        End If
                    End If
                End If
            Next
            If MaxStage >= 0 Then
                ' The inch minimum is converted with ConvLD / 12 and rounded one decimal place
                ' finer than display. For example, with ConvLD 12 and RoundDX 2, 0.1875 becomes
                ' 0.188.
                Dim MinStrutWeldSizeDimension As Double = Math.Round(MinStrutWeldSizeInches * P3.GeneralInfo.ConvLD / 12.0, P3.GeneralInfo.RoundDX + 1)
                ' The required thickness is rounded up to the next weld increment before the
                ' minimum is applied, so the result is the larger of the two.
                MaxWeldThickness = ReturnRoundedWeldSize(MaxWeldThickness, P3.GeneralInfo)
                CI.BaseWeld = Math.Max(MaxWeldThickness, MinStrutWeldSizeDimension)
                ' Every strut weld gets the same size, and the weld drawing paths are rebuilt to
                ' match.
                For Each W As Weld In CI.StrutWelds
                    W.t = CI.BaseWeld
                Next

                MOD_SteelConnectionInstance.SteelConnectionGenerator.SetWeldDrawingPathsPlanFull(CI, MyStrut, MyWaler, bIsAtStart, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, StrutNode, P3)
                OutputText.Add("Weld size:" & CI.BaseWeld & " " & P3.GeneralInfo.UnitD)
            End If

            ' CI.StiffenersRequired comes from the last stage run, so this block reflects the
            ' results stored before optimization.
            If CI.StiffenersRequired Then
                Dim MaxStageStiff As Integer = -1
                Dim MaxStiffStressRatio As Double = 0

                ' The governing stage is the one with the highest plate stress check. The lookup
                ' has no null guard, so a stored result must exist for every active stage.
                For i = 0 To nCommon
                    If MyWaler.IsActive(i) And MyStrut.IsActive(i) Then
                        Dim B As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, i)
                        If B.RES.StiffStageSummary.StressCheckPlates > MaxStiffStressRatio Then
                            MaxStageStiff = i
                            MaxStiffStressRatio = B.RES.StiffStageSummary.StressCheckPlates
                        End If
                    End If
                Next
                ' With no stage showing a positive plate stress, the stiffeners are judged
                ' unnecessary and are removed in the Else branch.
                If MaxStageStiff >= 0 And MaxStiffStressRatio > 0 Then
                    ' The governing stage is rerun into a throwaway result object in design mode
                    ' 2, which yields stiffener height, thickness and weld size. This result is
                    ' never added to CI.RES.
                    Dim GHOST As New SteelConnectionDeepResults With {.Stage = MaxStageStiff}
                    Dim DS_Index = P3.WallPerimeters(0).DS_Index
                    DS_Index = Math.Max(Math.Min(DS_Index, P3.DesignSections.GetUpperBound(0)), 0)
                    Dim DS As DesignSection = P3.DesignSections(DS_Index)
                    Dim FS As Double = MyWaler.GetFS_Structural(MaxStageStiff, DS)
                    Dim StructuralCodeIndex As Integer = 4
                    If SteelCodes(DS.MySteelCode).IsService Then
                        FS = 1.0
                        StructuralCodeIndex = 3  'ASD
                    End If
                    PerformCalculationsForStage(MaxStageStiff, CI, MyWaler, MyStrut, bIsAtStart, GHOST, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, 2, StructuralCodeIndex, P3)

                    ' Stiffeners are placed only if the design-mode run succeeds. Otherwise the
                    ' existing stiffeners stay as they are, and the final rerun reports the
                    ' failure.
                    If GHOST.RES.StiffSummary.OK Then
                        Dim T As Double = GHOST.RES.StiffStageSummary.Tstiff
                        Dim H As Double = GHOST.RES.StiffStageSummary.Hstiff
                        Dim WT As Double = GHOST.RES.StiffStageSummary.Twelds
                        OutputText.Add("Stiffeners added: H= " & Math.Round(H, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD &
                                       ", t= " & Math.Round(T, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD &
                                       ", welds (2x)= " & Math.Round(WT, P3.GeneralInfo.RoundDX + 2) & P3.GeneralInfo.UnitD)
                        MOD_SteelConnectionInstance.SteelConnectionGenerator.SetStiffeners(CI, MyWaler, MyStrut, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, bIsAtStart, P3.WaleSegments, P3.GeneralInfo, T, WT, H, P3)
                    End If

                Else
                    OutputText.Add("Stiffeners removed because they are not required")
                    CI.Stiffeners.Clear()
                End If
            End If

            ' The stub weld is sized from the ConnectorWeldStressCheckMax of the earlier run. A
            ' return of zero or less means no size up to the practical limit was found, and the
            ' current connector weld stays in place.
            If CI.HasStubConnection(P3) Then
                Dim TWmin As Double = OptimizeStubConnectorWeld(CI, P3.GeneralInfo)
                If TWmin > 0 Then
                    CI.ConnectorWeld = TWmin
                    For Each W As Weld In CI.ConnectorWelds
                        W.t = TWmin
                    Next
                Else
                    OutputText.Add("Connector stub to strut welds not be optimized, maximum practical weld size 0.75 inches")
                End If
            End If
            ' Recomputing every stage after resizing refreshes CI.RES and the summary maxima,
            ' which the following status checks read.
            PerformCalculationsForAllStages(CI, P3)
            ' Each status line is inserted at index 0. When both apply, the weld message is
            ' inserted last and so appears first, above the stiffener message.
            If CI.StiffenersRequired Then
                If Not CI.StiffenersOK Then
                    OutputText.Insert(0, "Stiffeners are required but optimization routine failed to find appropriate size.")
                Else
                    OutputText.Insert(0, "Stiffeners are required, optimization routine obtained size.")
                End If
            End If
            If CI.WeldStressRatioMax > 1 Then
                OutputText.Insert(0, "Optimization could not determine reasonable weld size. Consider adding other resisting elements.")
            End If
            ' The plan weld drawing paths are regenerated once more after the final recalculation.
            MOD_SteelConnectionInstance.SteelConnectionGenerator.SetWeldDrawingPathsPlan(CI, P3)
            Return OutputText
        End Function
        ''' <summary>
        ''' Rounds a weld size up to the next multiple of 1/16, or of that step converted to the
        ''' project unit system when UnitSystem is above 1. Exact multiples are kept: 0.3 gives
        ''' Int(4.8) = 4 steps, 0.25 is below 0.3, so the result is 0.3125, while 0.25 stays 0.25.
        ''' </summary>
        Public Shared Function ReturnRoundedWeldSize(ByRef t As Double, ByRef MyI As ProjectInformation) As Double
            Dim StepV As Double = 0.0625
            If MyI.UnitSystem > 1 Then
                Dim UX As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                StepV *= UX.Dx
            End If
            Dim M As Double = Int(t / StepV)
            Dim RES As Double = M * StepV
            If RES < t Then RES += StepV
            Return RES
        End Function
        ''' <summary>
        ''' Mirrors the strut optimizer but uses whatever CI.RES already holds, with no
        ''' recalculation beforehand. With no stored results, MaxStage stays -1 and the welds keep
        ''' their sizes.
        ''' </summary>
        Public Shared Function OptimizeConnectionWalerToWaler(ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep) As List(Of String)
            Dim MyWaler As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            Dim MyStrut As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
            If MyWaler Is Nothing Then Return Nothing
            If MyStrut Is Nothing Then Return Nothing
            Dim nAnalysis As Integer = MyWaler.MyWaler.RES.GetUpperBound(0)
            Dim nStrut As Integer = MyStrut.IsActive.GetUpperBound(0)
            Dim nCommon As Integer = Math.Min(nAnalysis, nStrut)
            Dim bIsAtStart As Boolean = True
            Dim OutputText As New List(Of String)
            ' The side is decided the same way as in PerformCalculationsForAllStagesWaler, so the
            ' rerun of the governing stage below uses the same end forces.
            If MyWaler.WalesMatchW2PlanNodesOnEnd(MyStrut) Then
                bIsAtStart = False
            End If
            Dim MaxStage As Integer = -1
            Dim MaxWeldStressRatio As Double = 0
            Dim MaxWeldThickness As Double


            For i = 0 To nCommon
                If MyWaler.IsActive(i) And MyStrut.IsActive(i) Then
                    Dim B As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, i)
                    If B IsNot Nothing Then
                        If B.RES.WeldsStressRatio > MaxWeldStressRatio Then
                            MaxStage = i
                            MaxWeldStressRatio = B.RES.WeldsStressRatio
                            MaxWeldThickness = Math.Max(MaxWeldThickness, B.RES.TweldsMin)
                        End If
                    End If
                End If
            Next
            ' Same weld sizing rule as the strut path: round up to the weld increment, then take
            ' at least the converted strut minimum.
            If MaxStage >= 0 Then
                Dim MinStrutWeldSizeDimension As Double = Math.Round(MinStrutWeldSizeInches * P3.GeneralInfo.ConvLD / 12.0, P3.GeneralInfo.RoundDX + 1)
                MaxWeldThickness = ReturnRoundedWeldSize(MaxWeldThickness, P3.GeneralInfo)
                CI.BaseWeld = Math.Max(MaxWeldThickness, MinStrutWeldSizeDimension)
                For Each W As Weld In CI.StrutWelds
                    W.t = CI.BaseWeld
                Next
                MOD_SteelConnectionInstance.SteelConnectionGenerator.SetWeldDrawingPathsPlanFullWaler(CI, MyStrut, MyWaler, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3)
                OutputText.Add("Weld size:" & CI.BaseWeld & " " & P3.GeneralInfo.UnitD)
            End If

            ' Stiffener sizing follows the strut path. The governing stage is rerun in design mode
            ' 2, and stiffeners are placed with the waler-to-waler generator, which takes no
            ' height argument.
            If CI.StiffenersRequired Then
                Dim MaxStageStiff As Integer = -1
                Dim MaxStiffStressRatio As Double = 0

                For i = 0 To nCommon
                    If MyWaler.IsActive(i) And MyStrut.IsActive(i) Then
                        Dim B As SteelConnectionDeepResults = SteelConnectionDeepResults.ReturnBasedOnStageNumber(CI.RES, i)
                        If B.RES.StiffStageSummary.StressCheckPlates > MaxStiffStressRatio Then
                            MaxStageStiff = i
                            MaxStiffStressRatio = B.RES.StiffStageSummary.StressCheckPlates
                        End If
                    End If
                Next
                If MaxStageStiff >= 0 And MaxStiffStressRatio > 0 Then
                    Dim GHOST As New SteelConnectionDeepResults With {.Stage = MaxStageStiff}
                    Dim DS_Index = P3.WallPerimeters(0).DS_Index
                    DS_Index = Math.Max(Math.Min(DS_Index, P3.DesignSections.GetUpperBound(0)), 0)
                    Dim DS As DesignSection = P3.DesignSections(DS_Index)
                    Dim FS As Double = MyWaler.GetFS_Structural(MaxStageStiff, DS)
                    Dim StructuralCodeIndex As Integer = 4
                    If SteelCodes(DS.MySteelCode).IsService Then
                        FS = 1.0
                        StructuralCodeIndex = 3  'ASD
                    End If
                    PerformCalculationsForStageWaler(MaxStageStiff, CI, MyWaler, MyStrut, bIsAtStart, GHOST, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, FS, 2, StructuralCodeIndex, P3)

                    If GHOST.RES.StiffSummary.OK Then
                        Dim T As Double = GHOST.RES.StiffStageSummary.Tstiff
                        Dim H As Double = GHOST.RES.StiffStageSummary.Hstiff
                        Dim WT As Double = GHOST.RES.StiffStageSummary.Twelds

                        OutputText.Add("Stiffeners added: H= " & Math.Round(H, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD &
                                       ", t= " & Math.Round(T, P3.GeneralInfo.RoundDX) & P3.GeneralInfo.UnitD &
                                       ", welds (2x)= " & Math.Round(WT, P3.GeneralInfo.RoundDX + 2) & P3.GeneralInfo.UnitD)

                        MOD_SteelConnectionInstance.SteelConnectionGenerator.SetStiffenersWalerToWaler(MyWaler, MyStrut, CI, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.GeneralInfo, T, WT, P3)
                    End If

                Else
                    OutputText.Add("Stiffeners removed because they are not required")
                    CI.Stiffeners.Clear()
                End If

            End If
            ' The final rerun updates the summary used by the status messages; there is no stub
            ' connector step on this path.
            PerformCalculationsForAllStages(CI, P3)
            If CI.StiffenersRequired Then
                If Not CI.StiffenersOK Then
                    OutputText.Insert(0, "Stiffeners are required but optimization routine failed to find appropriate size.")
                Else
                    OutputText.Insert(0, "Stiffeners are required, optimization routine obtained size.")
                End If
            End If
            If CI.WeldStressRatioMax > 1 Then
                OutputText.Insert(0, "Optimization could not determine reasonable weld size. Consider adding other resisting elements.")
            End If
            Return OutputText
        End Function
        ''' <summary>
        ''' Computes one stage for a strut bearing on a waler. The waler forces at the strut's
        ''' position, the strut end force resolved by the plan angle, and the instance's welds,
        ''' stiffeners and base plate are fed into SteelConnectionCalculator. Results go into
        ''' RES.RES. When x falls outside every waler element, nothing is computed and RES stays
        ''' empty.
        ''' </summary>
        Public Shared Sub PerformCalculationsForStage(ByRef MyN As Integer, ByRef CI As SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As Strut3DD, ByRef IsAtStart As Boolean, ByRef RES As SteelConnectionDeepResults, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef FS As Double, ByRef MyStiffenerDesignMode As Integer, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)
            ' x is measured along the waler from its start node to the strut. Find_iAtX turns it
            ' into the index of the waler element whose results are used.
            Dim x As Double = S3.DistanceFromStartWaleNode(W, IsAtStart, NN, NV, WP, P3.WaleSegments, True)
            Dim L_W = W.ReturnLength(NN, NV, WP, P3.WaleSegments, True)
            Dim iAtX As Integer = W.Find_iAtX(x)

            If iAtX >= 0 Then
                Dim RK As New MOD_SteelConnectionData.SteelConnection
                ' The waler's axial force is taken at the element's start. The shear is the larger
                ' magnitude of the two element end shears.
                RK.PaBeam = W.MyWaler.RES(MyN).PI(iAtX)    'axial force in the walers 
                RK.Vy = Math.Max(Math.Abs(W.MyWaler.RES(MyN).VI(iAtX)), Math.Abs(W.MyWaler.RES(MyN).VJ(iAtX)))
                Dim MyLoad As New BeamLoad
                Dim AxialStrut As Double
                ' The strut's support force is taken at the end that meets this waler.
                If IsAtStart Then
                    AxialStrut = S3.MySupport.FxST(MyN)
                Else
                    AxialStrut = S3.MySupport.FxEND(MyN)
                End If
                ' With connected splays, the vertical load is the reaction computed at the
                ' relevant end. Otherwise the axial force takes the larger-magnitude value of the
                ' end force and Fx in the same sign direction, and the vertical load is half the
                ' strut's own weight.
                If S3.SplaysAreConnected(MyN, P3.Struts3D) Then
                    Dim VstrutS As New List(Of Double)
                    VstrutS = S3.VerticalReactionAtEnds(MyN, P3.Struts3D, NN, P3.GeneralInfo, WP, P3.WaleSegments, P3)
                    If IsAtStart Then
                        MyLoad.Vy = VstrutS(0)
                    Else
                        MyLoad.Vy = VstrutS(1)
                    End If
                Else
                    If AxialStrut > 0 Then
                        AxialStrut = Math.Max(AxialStrut, S3.MySupport.Fx(MyN))
                    Else
                        AxialStrut = Math.Min(AxialStrut, S3.MySupport.Fx(MyN))
                    End If
                    MyLoad.Vy = S3.Return_Weight(P3) / 2
                End If

                ' The strut force is split by the plan angle into a normal component and an
                ' in-plane shear, both factored. For example, a force of 100 at 30 degrees with FS
                ' 1.0 gives P = 86.6 and Vx = 50.
                MyLoad.P = Math.Abs(Math.Cos(RAD(CI.AngHOR))) * AxialStrut * FS
                MyLoad.Vx = Math.Abs(Math.Sin(RAD(CI.AngHOR))) * AxialStrut * FS
                ' The welds and stiffeners are cloned into the calculator's connection object, so
                ' changes made by the calculation do not reach the instance's own lists.
                RK.Welds.AddRange(MOD_SteelConnectionData.Weld.CloneList(CI.StrutWelds))
                RK.StiffenerPlates.AddRange(MOD_SteelConnectionData.SteelStiffener.CloneList(CI.Stiffeners))
                RK.tWelds = CI.BaseWeld
                RK.UseStrutAngleAA = True
                RK.StrutAngleAA = CI.AngHOR
                ' The strut section comes from the generic steel list or from the hydraulic
                ' strut's main section. Any other section type leaves a new, empty Strut.
                Dim MyStrut As New Strut
                Select Case S3.StrutSectionType
                    Case Strut3DD.SectionType.GenericSteel
                        MyStrut = P3.Struts(S3.SP_Index)
                    Case Strut3DD.SectionType.HydraulicStrut
                        MyStrut = P3.HydraulicStruts(S3.SP_Index).MainStrutSection
                End Select

                ' The alignment is 1 unless the strut is a round HSS that is not flat, in which
                ' case it is 2.
                RK.StrutAlignment = 1
                ' The distance from the strut to the nearer waler end: with a waler length of 10,
                ' x = 3 gives 3 and x = 8 gives 2.
                RK.XstrutLocation = Math.Min(x, L_W - x)
                RK.StiffenerDesignMode = MyStiffenerDesignMode
                Dim BrLngth = W.ReturnBracingLengthsAlongWaler(MyN, P3, True)
                Dim nBr As Integer = BrLngth.GetUpperBound(0)
                For iij = 0 To nBr
                    If Math.Round(x, 4) = Math.Round(BrLngth(iij), 4) Then
                        Dim dA As Double
                        If iij = 0 Then
                            dA = BrLngth(1)
                        ElseIf iij = nBr Then
                            dA = BrLngth(nBr) - BrLngth(nBr - 1)
                        Else
                            dA = Math.Max(BrLngth(iij) - BrLngth(iij - 1), BrLngth(iij + 1) - BrLngth(iij))
                        End If

                    End If
                Next

                Select Case MyStrut.BM.Type
                    Case sbSECTION_TYPE.TS_ROUND_HSS
                        If Not MyStrut.BM.IsFlat Then
                            RK.StrutAlignment = 2
                        End If
                    Case Else

                End Select
                ' Stiffeners count in pairs. CInt rounds half to even, so 4 plates give 2, 3 give
                ' 2 and 5 give 2.
                RK.Nplates = CInt(CI.Stiffeners.Count / 2)
                RK.StrutLocationOption = 3
                RK.Beam = P3.WaleSections(W.WL_Index).BM
                ' Built-up walers made of several beams pass their beam count and clear spacing to
                ' the calculator.
                If P3.WaleSections(W.WL_Index).UseMultipleBeams Then
                    RK.UseMultipleBeams = True
                    RK.nBeams = P3.WaleSections(W.WL_Index).nBeams
                    RK.ClearBetweenBeams = P3.WaleSections(W.WL_Index).Cclear
                End If
                RK.Strut = MyStrut.BM
                ' Round HSS struts never get a stub connector. For other sections,
                ' ConnectionBeamType 1 adds a stub but keeps the strut section. Types 2 and 3
                ' replace the strut section with the connector beam, and only type 2 also runs the
                ' stub weld resistance check.
                Dim AddStubConnector As Boolean = False
                Dim ConnectorSteel As Boolean = False
                Select Case MyStrut.BM.Type
                    Case sbSECTION_TYPE.TS_ROUND_HSS

                    Case Else
                        Select Case CI.ConnectionBeamType
                            Case 0

                            Case 1

                                AddStubConnector = True
                            Case 2
                                RK.Strut = CI.ConnectorBeam
                                AddStubConnector = True
                                ConnectorSteel = True
                            Case 3
                                RK.Strut = CI.ConnectorBeam
                                AddStubConnector = True
                        End Select
                End Select

                ' The base plate is the bearing plate attached to the strut end at this
                ' connection. If no plate matches the tag, the base plate results are flagged
                ' absent and the description reads N/A.
                Dim BAsePlateBase As BearingPlate
                If IsAtStart Then
                    BAsePlateBase = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                Else
                    BAsePlateBase = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                End If
                RES.RES.HasBasePlateResults = False
                CI.BasePlateDescribe = "N/A"
                If BAsePlateBase IsNot Nothing Then
                    RK.BasePlateExists = True
                    RK.BasePlate.T = BAsePlateBase.t1
                    RK.BasePlate.B = BAsePlateBase.B
                    RK.BasePlate.W = BAsePlateBase.Btop
                    RK.BasePlate.Fy = P3.Steel(BAsePlateBase.SteelMatIndex).Ft(0)
                    RK.BasePlate.Weld = CI.BasePlateWeld
                    RK.BasePlate.WeldSize = CI.BasePlateWeld
                    ' Fu is estimated by scaling Fy by 58/36, then capped by the steel modulus
                    ' times a fixed factor.
                    RK.BasePlate.Fu = RK.BasePlate.Fy * 58 / 36
                    RK.BasePlate.Fu = Math.Min(RK.BasePlate.Fu, P3.Steel(BAsePlateBase.SteelMatIndex).E * 0.00224138)
                    RES.RES.HasBasePlateResults = True
                    CI.BasePlateDescribe = "PL" & Math.Round(BAsePlateBase.B, P3.GeneralInfo.RoundDX) & "x" & Math.Round(BAsePlateBase.Btop, P3.GeneralInfo.RoundDX) & "x" & Math.Round(BAsePlateBase.t1, P3.GeneralInfo.RoundDX)
                End If
                Dim CN As New MOD_SteelConnectionCalculator.SteelConnectionCalculator With {.WeldDesignMode = MOD_SteelConnectionData.DesignModeWelds.USER_WELDS, .DesignCode = CodeIndex}
                ' These values are stored on the result before the calculation: the shears are
                ' multiplied by FS again, and Vy here sets the stub moment below. After the
                ' calculation, the same fields are overwritten with the MyLoad values.
                RES.RES.F_Normal = MyLoad.P
                RES.RES.Vx = MyLoad.Vx * FS
                RES.RES.Vy = MyLoad.Vy * FS
                RES.RES.P_axial = AxialStrut * FS
                RES.RES.FS_LOADS = FS
                RES.RES.Myy = 0.0

                Dim MyStubMoment As Double = 0
                ' The stub moment is the factored vertical load times the stub distance from
                ' ReturnDistanceForStub. For example, Vy = 10 with a distance of 0.5 gives 5.
                If AddStubConnector Then  'add moment load due to eccentricity
                    Dim C As Double = CI.ReturnDistanceForStub(P3.GeneralInfo, S3, P3)
                    MyStubMoment = RES.RES.Vy * C
                    MyLoad.Myy = MyStubMoment
                    RES.RES.Myy = MyStubMoment
                End If

                ' The calculator fills RES.RES with the weld, stiffener, base plate and summary
                ' results that the all-stage routines aggregate.
                CN.CalculateConnection(RK, RES.RES, MyLoad, P3.GeneralInfo)
                ' The stub checks run after the main calculation and use the factored axial force
                ' stored in P_axial.
                If AddStubConnector Then  'get weld capacity for connection of stub 
                    If ConnectorSteel Then
                        CalculateStubWeldAxialResistance(CI, RES.RES, P3.GeneralInfo, CodeIndex, RES.RES.P_axial)
                    End If
                    StubAxialMemberStrength(CI, S3, P3.GeneralInfo, RES.RES, RES.RES.P_axial, CodeIndex, P3)

                End If
                RES.RES.F_Normal = MyLoad.P
                RES.RES.Vx = MyLoad.Vx
                RES.RES.Vy = MyLoad.Vy
                MyLoad.Myy = MyStubMoment / FS
                RES.RES.P_axial = AxialStrut * FS
            End If


        End Sub
        ''' <summary>
        ''' Computes one stage for a secondary waler framing into a waler's end. The secondary
        ''' waler's end axial force, and the shear and moment at one plan width in from the joint,
        ''' become the loads on the connection.
        ''' </summary>
        Public Shared Sub PerformCalculationsForStageWaler(ByRef MyN As Integer, ByRef CI As SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As WaleSegment, ByRef IsAtStart As Boolean, ByRef RES As SteelConnectionDeepResults, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef FS As Double, ByRef MyStiffenerDesignMode As Integer, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)
            ' The joint is at the primary waler's start unless its end matches the secondary
            ' waler's start, in which case x moves to the waler length.
            Dim x As Double = 0
            Dim L_W = W.ReturnLength(NN, NV, WP, P3.WaleSegments, True)
            Dim iAtX As Integer = W.Find_iAtX(x)

            If W.WaleEndMatchesW2PlanNodesOnStart(S3) Then
                x = L_W
                iAtX = W.Find_iAtX(x)
            End If
            If iAtX >= 0 Then
                Dim RK As New MOD_SteelConnectionData.SteelConnection
                RK.PaBeam = W.MyWaler.RES(MyN).PI(iAtX)    'axial force in the walers 
                RK.Vy = Math.Max(Math.Abs(W.MyWaler.RES(MyN).VI(iAtX)), Math.Abs(W.MyWaler.RES(MyN).VJ(iAtX)))
                ' At the first element, the next element's end shears are also included, so Vy is
                ' the largest of four values.
                If iAtX = 0 Then
                    RK.Vy = Math.Max(RK.Vy, Math.Max(Math.Abs(W.MyWaler.RES(MyN).VI(iAtX + 1)), Math.Abs(W.MyWaler.RES(MyN).VJ(iAtX + 1))))
                End If

                Dim MyLoad As New BeamLoad
                Dim AxialStrut As Double
                ' The primary waler's plan width is divided by |cos| of the plan angle to get the
                ' distance across it along the skewed secondary waler. For example, a width of 1.0
                ' at 60 degrees becomes 2.0.
                Dim W0_width As Double = W.Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, W.WL_Index, P3, True)
                W0_width *= 1 / Math.Abs(Math.Cos(RAD(CI.AngHOR)))
                Dim W2_width As Double = S3.Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, S3.WL_Index, P3, True)
                Dim iMain As Integer = 0
                Dim iAux As Integer = 0
                Dim L_W2 = S3.ReturnLength(NN, NV, WP, P3.WaleSegments, True)
                ' At the start, the axial force is the larger of the two ends of the first
                ' element, and the check point is one skewed width in from the start. At the end,
                ' the last element is used, and the point is measured back from the secondary
                ' waler's length.
                If IsAtStart Then
                    AxialStrut = S3.MyWaler.RES(MyN).PI(0)
                    AxialStrut = Math.Max(AxialStrut, S3.MyWaler.RES(MyN).PJ(0))
                    iMain = S3.Find_iAtX(W0_width)
                    iAux = Math.Max(0, iMain - 1)
                Else
                    Dim PM = S3.MyWaler.RES(MyN).PI.GetUpperBound(0)
                    AxialStrut = S3.MyWaler.RES(MyN).PI(PM)
                    AxialStrut = Math.Max(AxialStrut, S3.MyWaler.RES(MyN).PJ(PM))
                    iMain = S3.Find_iAtX(L_W2 - W0_width)
                    ' If the point at the end falls outside every element, the last element is
                    ' used instead.
                    If iMain < 0 Then
                        iMain = PM
                    End If
                    ' The auxiliary element is the neighbour toward the joint, clamped to the
                    ' array bounds. Its shear is raised to at least the main element's shear.
                    iAux = Math.Min(iMain + 1, PM)
                End If
                iMain = Math.Max(iMain, 0)
                Dim VMain As Double = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).VI(iMain)), Math.Abs(S3.MyWaler.RES(MyN).VJ(iMain)))
                Dim VAux As Double = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).VI(iAux)), Math.Abs(S3.MyWaler.RES(MyN).VJ(iAux)))
                VAux = Math.Max(VAux, VMain)
                ' There is no vertical load on this path. The shear from the secondary waler is
                ' added to the in-plane load, scaled by 1/|cos| of the plan angle and by FS.
                MyLoad.Vy = 0
                MyLoad.P = Math.Abs(Math.Cos(RAD(CI.AngHOR))) * AxialStrut * FS
                MyLoad.Vx = Math.Abs(Math.Sin(RAD(CI.AngHOR))) * AxialStrut * FS
                MyLoad.Vx += VAux / Math.Abs(Math.Cos(RAD(CI.AngHOR))) * FS

                ' The moment is included only when the instance asks for it, as the largest end
                ' moment of the two elements, factored.
                If CI.ConsiderMoment Then
                    Dim MyMomentMin As Double = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).MI(iMain)), Math.Abs(S3.MyWaler.RES(MyN).MJ(iMain)))
                    Dim MyMomentMax As Double = Math.Max(Math.Abs(S3.MyWaler.RES(MyN).MI(iAux)), Math.Abs(S3.MyWaler.RES(MyN).MJ(iAux)))
                    MyLoad.Myy = Math.Max(MyMomentMax, MyMomentMin) * FS
                End If
                RK.Welds.AddRange(MOD_SteelConnectionData.Weld.CloneList(CI.StrutWelds))
                RK.StiffenerPlates.AddRange(MOD_SteelConnectionData.SteelStiffener.CloneList(CI.Stiffeners))
                RK.tWelds = CI.BaseWeld
                RK.UseStrutAngleAA = True
                RK.StrutAngleAA = CI.AngHOR
                ' The secondary waler's section plays the strut's role in the connection model.
                Dim MyStrut As WaleSection = P3.WaleSections(S3.WL_Index)

                RK.StrutAlignment = 1
                RK.StrutLocationOption = 1
                RK.StiffenerDesignMode = MyStiffenerDesignMode
                Dim BrLngth = W.ReturnBracingLengthsAlongWaler(MyN, P3, True)
                Dim nBr As Integer = BrLngth.GetUpperBound(0)
                For iij = 0 To nBr
                    If Math.Round(x, 4) = Math.Round(BrLngth(iij), 4) Then
                        Dim dA As Double
                        If iij = 0 Then
                            dA = BrLngth(1)
                        ElseIf iij = nBr Then
                            dA = BrLngth(nBr) - BrLngth(nBr - 1)
                        Else
                            dA = Math.Max(BrLngth(iij) - BrLngth(iij - 1), BrLngth(iij + 1) - BrLngth(iij))
                        End If

                    End If
                Next

                Select Case MyStrut.BM.Type
                    Case sbSECTION_TYPE.TS_ROUND_HSS
                        If Not MyStrut.BM.IsFlat Then
                            RK.StrutAlignment = 2
                        End If
                    Case Else

                End Select
                RK.Nplates = CInt(CI.Stiffeners.Count / 2)
                ' The location option is set to 1 above, but this later line sets it to 3, and 3
                ' is the value passed to the calculator.
                RK.StrutLocationOption = 3
                RK.Beam = P3.WaleSections(W.WL_Index).BM
                If P3.WaleSections(W.WL_Index).UseMultipleBeams Then
                    RK.UseMultipleBeams = True
                    RK.nBeams = P3.WaleSections(W.WL_Index).nBeams
                    RK.ClearBetweenBeams = P3.WaleSections(W.WL_Index).Cclear
                End If
                RK.Strut = P3.WaleSections(S3.WL_Index).BM

                Dim CN As New MOD_SteelConnectionCalculator.SteelConnectionCalculator With {.WeldDesignMode = MOD_SteelConnectionData.DesignModeWelds.USER_WELDS, .DesignCode = CodeIndex}
                RES.RES.F_Normal = MyLoad.P
                RES.RES.Vx = MyLoad.Vx * FS
                RES.RES.Vy = MyLoad.Vy * FS
                RES.RES.P_axial = AxialStrut * FS
                RES.RES.FS_LOADS = FS
                RES.RES.Myy = 0.0
                ' There are no stub or base plate checks on this path. Only the main connection
                ' calculation fills RES.RES.
                CN.CalculateConnection(RK, RES.RES, MyLoad, P3.GeneralInfo)

                RES.RES.F_Normal = MyLoad.P
                RES.RES.Vx = MyLoad.Vx
                RES.RES.Vy = MyLoad.Vy
                RES.RES.P_axial = AxialStrut * FS
            End If


        End Sub
        ''' <summary>
        ''' The stub weld is taken as four runs of the stub length. Its axial capacity is compared
        ''' with the axial force, and the web's shear strength over half that length gives a second
        ''' ratio. For example, a stub length of 6 gives 24 of weld and 12 of sheared web.
        ''' </summary>
        Public Shared Sub CalculateStubWeldAxialResistance(ByRef CI As SteelConnectionInstance, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef MyI As ProjectInformation, ByRef CodeIndex As Integer, ByRef Paxial As Double)
            Dim L As Double = CI.Stub_L * 4
            Dim FE = MOD_SteelConnectionCalculator.SteelConnectionCalculator.WeldStrengthDesignAxialOrShear(L, CI.ConnectorWeld, CI.WeldDesignation, MyI, CodeIndex)
            RES.Stub_WeldResistanceProvided = FE
            ' Both ratios use absolute values, so tension and compression are checked alike.
            RES.Stub_WeldResistanceStressCheck = Math.Abs(Paxial / FE)
            Dim TB As Double = CI.ConnectorBeam.tw

            RES.Stub_AxialShearStrength = MOD_SteelConnectionCalculator.SteelConnectionCalculator.PlateShearStrength(L * 0.5, TB, CI.ConnectorBeam.Fy, MyI, CodeIndex)
            RES.Stub_AxialShearStrengthCheck = Math.Abs(Paxial / RES.Stub_AxialShearStrength)
        End Sub
        ''' <summary>
        ''' Returns a new connector weld size in the project unit, or -1 when the stored stress
        ''' check is not positive or no candidate up to the limit exceeds the requirement.
        ''' </summary>
        Public Shared Function OptimizeStubConnectorWeld(ByRef CI As SteelConnectionInstance, ByRef MyI As ProjectInformation) As Double
            Dim MINV As Double = MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.MinConnectorWeldSizeInches
            Dim MAXV As Double = 0.75
            Dim STEPV As Double = 0.0625
            Dim t0 As Double = CI.ConnectorWeld
            Dim StressCheck = CI.ConnectorWeldStressCheckMax
            If StressCheck > 0 Then
                Dim require_t As Double
                ' For other unit systems, the current size is converted into system 1 so it can be
                ' compared with the inch candidates, and the chosen size is converted back before
                ' it is returned.
                If MyI.UnitSystem > 1 Then
                    Dim UX As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                    t0 *= UX.Dx
                End If
                ' The required size scales the current one by the worst stored stress ratio,
                ' assuming capacity grows in proportion to weld size.
                require_t = t0 * StressCheck
                ' Candidates run from MinConnectorWeldSizeInches up to 0.75 in steps of 1/16, and the
                ' first one strictly greater than the requirement wins, so an exact match moves up
                ' one step. Example: a current weld of 0.25 with a check of 1.3 needs 0.325 and
                ' gets 0.375. A requirement of 0.75 or more leaves the loop and returns -1.
                For i = MINV To MAXV Step STEPV
                    If i > require_t Then
                        require_t = i
                        If MyI.UnitSystem > 1 Then
                            Dim UX As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                            require_t *= UX.Dx
                        End If
                        Return require_t
                    End If
                Next
                Return -1
            Else
                Return -1
            End If
        End Function
        ''' <summary>
        ''' Fills the stub member's compressive strength and ratio. Type 0 has no stub member, so
        ''' its strength is -1 and its ratio 0, and the stress-check maximum is unaffected. Type 1
        ''' is checked as a gusset plate, and types 2 and 3 as a rolled beam.
        ''' </summary>
        Public Shared Sub StubAxialMemberStrength(ByRef CI As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef Paxial As Double, ByRef CodeIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim IsASD As Boolean = MOD_SteelConnectionCalculator.SteelConnectionCalculator.IsASD(CodeIndex)
            Select Case CI.ConnectionBeamType
                Case 0

                    RES.Stub_AxialMemberStrength = -1
                    RES.Stub_AxialMemberStressCheck = 0
                Case 1
                    RES.Stub_AxialMemberStrength = GussetPlateCompressiveStrength(CI, S3, MyI, IsASD, P3)
                    RES.Stub_AxialMemberStressCheck = Paxial / RES.Stub_AxialMemberStrength
                Case 2, 3
                    RES.Stub_AxialMemberStrength = StubWbeamCompressiveStrength(CI, S3, MyI, IsASD, P3)
                    RES.Stub_AxialMemberStressCheck = Paxial / RES.Stub_AxialMemberStrength
            End Select
        End Sub
        ''' <summary>
        ''' Treats the stub as a gusset plate and returns its compressive strength from the steel
        ''' beam calculator. The plate depth is limited by a 30-degree spread over twice the stub
        ''' length plus the strut depth. For example, a stub length of 6 and a depth of 10 give 12 ×
        ''' tan 30 + 10 ≈ 16.93.
        ''' </summary>
        Public Shared Function GussetPlateCompressiveStrength(ByRef CI As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim CodeP As Steel_Code
            ' The ASD or non-ASD steel code entry is chosen from the design code index.
            If IsASD Then
                CodeP = SteelCodes(30)
            Else
                CodeP = SteelCodes(29)
            End If
            Dim Dpl As Double = CI.ConnectorBeam.D
            Dim Ky As Double = 1.2
            Dim MyStrut As Strut = If(S3.StrutSectionType = Strut3DD.SectionType.HydraulicStrut, P3.HydraulicStruts(S3.SP_Index).MainStrutSection, P3.Struts(S3.SP_Index))
            Dim Dstrut As Double = MyStrut.BM.D
            ' The strut depth is its D, except for a wide flange that is not flat, which uses the
            ' flange width bf.
            Select Case MyStrut.BM.Type
                Case sbSECTION_TYPE.BOX_HSS
                Case sbSECTION_TYPE.WIDE_FLANGE
                    If Not MyStrut.BM.IsFlat Then
                        Dstrut = MyStrut.BM.bf
                    End If
            End Select

            Dim A As Double = CI.Stub_L * 2.0
            Dim THETA As Double = 30
            Dim Ltotal As Double = A * Math.Tan(RAD(THETA)) + Dstrut
            Dpl = Math.Min(Dpl, Ltotal)
            Dim Beta As Double = RAD(CI.AngHOR)
            ' The unbraced length on both axes is the stub distance, with an effective length
            ' factor of 1.2.
            Dim L As Double = CI.ReturnDistanceForStub(MyI, S3, P3)
            Dim BC As New Beam_Check
            BC.Lb = L
            BC.Ly = L
            BC.Lx = L
            BC.Kx = Ky
            BC.Ky = Ky
            Dim SBC As New MOD_SteelBeamCalculator.SteelBeamCalculator
            Dim ER As New MyXML_Result
            ' The strut's section is used as a template. It is given the connector's web
            ' thickness, the connector's yield stress and the first steel's modulus, then reshaped
            ' into a plate of depth Dpl.
            Dim BR As SteelBeam = MyStrut.BM
            BR.tw = CI.ConnectorBeam.tw
            BR.Fy = CI.ConnectorBeam.Fy
            BR.E = P3.Steel(0).E
            CI.SetPlateBeamProperties(BR, Dpl, BR.tw)
            Return SBC.GussetPlatePu_AISC_360_16(BR, BC, CodeP, MyI, IsASD, ER)
        End Function
        ''' <summary>
        ''' Checks the stub as the connector beam itself in compression, using the same code choice,
        ''' effective length factor and unbraced length as the gusset check. The strut depth worked
        ''' out here does not affect the result.
        ''' </summary>
        Public Shared Function StubWbeamCompressiveStrength(ByRef CI As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim CodeP As Steel_Code
            If IsASD Then
                CodeP = SteelCodes(30)
            Else
                CodeP = SteelCodes(29)
            End If
            Dim Btub As SteelBeam = CI.ConnectorBeam

            Dim Ky As Double = 1.2
            Dim MyStrut As Strut = If(S3.StrutSectionType = Strut3DD.SectionType.HydraulicStrut, P3.HydraulicStruts(S3.SP_Index).MainStrutSection, P3.Struts(S3.SP_Index))
            Dim Dstrut As Double = MyStrut.BM.D
            Select Case MyStrut.BM.Type
                Case sbSECTION_TYPE.BOX_HSS
                Case sbSECTION_TYPE.WIDE_FLANGE
                    If Not MyStrut.BM.IsFlat Then
                        Dstrut = MyStrut.BM.bf
                    End If
            End Select

            Dim Beta As Double = RAD(CI.AngHOR)
            Dim L As Double = CI.ReturnDistanceForStub(MyI, S3, P3)
            Dim BC As New Beam_Check
            BC.Lb = L
            BC.Ly = L
            BC.Lx = L
            BC.Kx = Ky
            BC.Ky = Ky
            Dim SBC As New MOD_SteelBeamCalculator.SteelBeamCalculator
            Dim ER As New MyXML_Result
            Dim BR As SteelBeam = CI.ConnectorBeam
            BR.E = P3.Steel(0).E
            Return SBC.Pu_AISC_360_16(BR, BC, CodeP, MyI, IsASD, ER)
        End Function
    End Class
    ''' <summary>
    ''' One stage's connection results, tagged with the stage number because CI.RES skips inactive
    ''' stages.
    ''' </summary>
    Public Class SteelConnectionDeepResults
        Public Stage As Integer
        Public RES As New MOD_SteelConnectionData.SteelConnectionResults
        ''' <summary>
        ''' Returns the first entry whose Stage matches, or Nothing when the list is Nothing or has
        ''' no such stage.
        ''' </summary>
        Public Shared Function ReturnBasedOnStageNumber(ByRef L As List(Of SteelConnectionDeepResults), ByRef MyN As Integer) As SteelConnectionDeepResults
            If L Is Nothing Then Return Nothing
            For Each B In L
                If B.Stage = MyN Then Return B
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Writes the stage and the nested results under the element name "RES", which is the name
        ''' ReadXML looks for.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelConnectionDeepResults")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Stage", CStr(Stage))
            RES.WriteToXML(wn, "results", "RES")
            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Reads the children of one results element. Stage and RES are restored, and other names
        ''' are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each wm As XmlNode In wn
                Select Case wm.LocalName

                    Case "Stage"
                        Stage = CInt(wm.InnerText)
                    Case "RES"
                        RES.readxml(wm.ChildNodes)
                    Case Else

                End Select
            Next


        End Sub
    End Class

End Module
