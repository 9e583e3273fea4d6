' Part of TunnelInstance: it reloads the tunnel's settings from XML child nodes, hit-tests its
' model regions against integer coordinates, answers stage-dependent lookups, and builds result
' tables as string grids. The stage-dependent settings live in three lists of
' TunnelInstanceStageProperties (StageParam, ConsolidationParam, StiffnessParam), each entry
' tagged with a stage number MyN. Most ReturnApplicable... lookups pick the entry with the highest
' MyN not later than the requested stage and return a Clone of it. The permeability,
' consolidation-time, drained-flag and stiffness getters all read from lists that ReadXML fills,
' so a tunnel must be read or populated before they give anything but defaults. The extent methods
' and the table builders combine this instance's own data with its Models, TunnelResults and
' FlowRate values.
Imports System.Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SegmentalLining
Imports HelixPile.MOD_TrainLoads
Imports HelixPile.MOD_XmlResults
Imports MathNet.Numerics.Integration
Partial Module MOD_Tunnels
    Partial Class TunnelInstance

        ''' <summary>
        ''' Seven collections are cleared first, so reading into an existing instance replaces their
        ''' contents instead of appending to them. GasketOffsets and FireOptions are filled by
        ''' helper calls and are not cleared here. Element names that match no Case are skipped.
        ''' Numeric and boolean values use CDbl, CInt and CBool, which read the text with the
        ''' current culture and throw on text they cannot convert. Each repeated list element adds
        ''' one entry, so XML order becomes list order.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            Me.Models.Clear()
            Me.StageParam.Clear()
            Me.ConsolidationParam.Clear()
            Me.StiffnessParam.Clear()
            Me.Rings.Clear()
            Me.Trains.Clear()
            Me.InternalLineLoads.Clear()
            Dim xNodeList As System.Xml.XmlNodeList
            For Each xSingleNode As System.Xml.XmlNode In wl
                Select Case xSingleNode.LocalName
                    Case "Name"
                        Me.Name = xSingleNode.InnerText
                    Case "Tag"
                        Me.Tag = xSingleNode.InnerText
                    Case "x"
                        Me.x = CDbl(xSingleNode.InnerText)
                    Case "z"
                        Me.z = CDbl(xSingleNode.InnerText)
                    Case "WaterBoundaries"
                        Me.WaterBoundaries = CInt(xSingleNode.InnerText)
                    Case "Rinter"
                        Me.Rinter = CDbl(xSingleNode.InnerText)
                    Case "SectionTag"
                        Me.SectionTag = xSingleNode.InnerText
                    Case "TBM_PROFILE_TAG"
                        Me.TBM_PROFILE_TAG = xSingleNode.InnerText
                    Case "CalculateCrackWidths"
                        Me.CalculateCrackWidths = CBool(xSingleNode.InnerText)
                    Case "TunnelModelRegion"
                        Dim tmR As New TunnelModelRegion
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        tmR.ReadFromXML(xNodeList1)
                        Me.Models.Add(tmR)
                    Case "TunnelInstanceStageProperties"
                        Dim tsp As New TunnelInstanceStageProperties
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        tsp.ReadXML(xNodeList1)
                        Me.StageParam.Add(tsp)
                    ' Consolidation and stiffness entries use the same stage-properties type as
                    ' StageParam but go into their own lists, which the ReturnApplicable...
                    ' lookups search separately.
                    Case "ConsolidationParameters"
                        Dim tsp As New TunnelInstanceStageProperties
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        tsp.ReadXML(xNodeList1)
                        Me.ConsolidationParam.Add(tsp)
                    Case "StiffnessParameters"
                        Dim tsp As New TunnelInstanceStageProperties
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        tsp.ReadXML(xNodeList1)
                        Me.StiffnessParam.Add(tsp)
                    Case "TunnelRing2D"
                        Dim asp As New TunnelRing2D
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        asp.ReadXML(xNodeList1)
                        Me.Rings.Add(asp)

                    Case "GasketOffsets"
                        ReadDoubleListFromXML(xSingleNode, Me.GasketOffsets)
                    Case "GasketRelaxationPercent"
                        Me.GasketRelaxationPercent = CDbl(xSingleNode.InnerText)
                    Case "GasketMaxDXSLS"
                        Me.GasketMaxDXSLS = CDbl(xSingleNode.InnerText)
                    Case "SpecifyTrackBaseRotation"
                        Me.SpecifyTrackBaseRotation = CBool(xSingleNode.InnerText)
                    Case "UserDefinedTrackBaseRotation"
                        Me.UserDefinedTrackBaseRotation = CDbl(xSingleNode.InnerText)
                    Case "Trains"
                        xNodeList = xSingleNode.ChildNodes
                        TrainStageHolder.ReadXMLlist(xNodeList, Me.Trains)
                    Case "FireOptions"
                        xNodeList = xSingleNode.ChildNodes
                        TunnelFireOptions.ReadXMLlist(xNodeList, Me.FireOptions)
                    Case "MinSegmentOffsetDX"
                        Me.MinSegmentOffsetDX = CDbl(xSingleNode.InnerText)
                    Case "InternalLineLoads"
                        Dim loadMine As New TunnelInternalLoad
                        Dim xNodeList1 As System.Xml.XmlNodeList = xSingleNode.ChildNodes
                        loadMine.ReadXML(xNodeList1)
                        Me.InternalLineLoads.Add(loadMine)
                End Select


            Next

        End Sub

        ''' <summary>
        ''' Returns True at the first model whose DP.REG region reports the point as visible. Models
        ''' without a region are skipped.
        ''' </summary>
        Public Function IsDetected(ByRef x1 As Integer, ByRef y1 As Integer) As Boolean
            For Each tunMod In Me.Models
                If tunMod.DP.REG Is Nothing = False Then
                    If tunMod.DP.REG.IsVisible(x1, y1) Then
                        Return True
                    End If
                End If
            Next
            Return False 'autoclosed region not detected
        End Function
        ''' <summary>
        ''' Gives positions in T, not tunnel objects. It returns Nothing rather than an empty list
        ''' when T is empty or nothing is hit, so callers must test for Nothing. For example, three
        ''' tunnels with hits on the first and third give {0, 2}.
        ''' </summary>
        Public Shared Function ReturnDetectedTunnelList(ByRef x1 As Integer, ByRef y1 As Integer, ByRef T As List(Of TunnelInstance)) As List(Of Integer)
            If T.Count = 0 Then Return Nothing
            Dim answerList As New List(Of Integer)
            Dim count As Integer = -1
            For Each t1 In T
                count = count + 1
                If t1.IsDetected(x1, y1) Then answerList.Add(count)
            Next

            If answerList.Count > 0 Then Return answerList
            Return Nothing
        End Function
        ''' <summary>
        ''' Collects positions in Models whose region contains the point, then reorders them with
        ''' PrioritizeLinings. It returns Nothing when there is no hit.
        ''' </summary>
        Public Function ListOfDetectedRegions(ByRef MyX As Integer, ByRef MyY As Integer) As List(Of Integer)
            Dim caseList As New List(Of Integer)
            Dim caseCount As Integer = -1
            For Each tunMod In Me.Models
                caseCount = caseCount + 1
                If tunMod.DP.REG Is Nothing = False Then
                    If tunMod.DP.REG.IsVisible(MyX, MyY) Then caseList.Add(caseCount)
                End If
            Next
            PrioritizeLinings(caseList)
            If caseList.Count > 0 Then Return caseList
            Return Nothing
        End Function
        ''' <summary>
        ''' Stable partition of the position list: models of Type 0 or 1 come first, then all
        ''' others, each group keeping its original order. For example, positions {0,1,2} with types
        ''' {2,0,3} become {1,0,2}. The entries in v must be valid positions in Models.
        ''' </summary>
        Public Sub PrioritizeLinings(ByRef v As List(Of Integer))
            Dim aList As New List(Of Integer)
            Dim bList As New List(Of Integer)
            For i = 0 To v.Count - 1
                If Me.Models(v(i)).Type = 0 Or Me.Models(v(i)).Type = 1 Then
                    aList.Add(v(i))
                Else
                    bList.Add(v(i))
                End If
            Next
            v.Clear()
            For i = 0 To aList.Count - 1
                v.Add(aList(i))
            Next
            For i = 0 To bList.Count - 1
                v.Add(bList(i))
            Next
        End Sub
        ''' <summary>
        ''' Keeps the first entry for each (MyN, ModelArea) pair and removes later duplicates. VB
        ''' evaluates For bounds only once, so after RemoveAt the loops would index past the
        ''' shortened list. The GoTo therefore restarts both loops from the top after every removal.
        ''' For example, (2,A),(3,A),(2,A) loses its third entry.
        ''' </summary>
        Public Sub RemoveDuplicateStageParameters()
101:        If Me.StageParam.Count > 1 Then
                For i = 0 To Me.StageParam.Count - 2
                    For j = i + 1 To Me.StageParam.Count - 1
                        If Me.StageParam(i).MyN = Me.StageParam(j).MyN And Me.StageParam(i).ModelArea = Me.StageParam(j).ModelArea Then
                            Me.StageParam.RemoveAt(j)
                            GoTo 101
                        End If
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' Exact stage match only, with the first match in list order winning. It returns the list
        ''' entry itself, not a Clone as the ReturnApplicable... functions do.
        ''' </summary>
        Public Function ReturnStagePropertiesAtStage(ByRef MyN As Integer) As TunnelInstanceStageProperties
            For Each asp In Me.StageParam
                If asp.MyN = MyN Then Return asp
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Two-tier search. First it looks at consolidation entries that have contraction activated
        ''' and a nonzero SoilLossPercent, picking the highest MyN not after the requested stage.
        ''' Because the comparison is a strict &gt;, the earliest listed entry wins a tie. Only if
        ''' none qualifies does it search StageParam with the same stage and soil-loss test. For
        ''' example, flagged consolidation entries at stages 2 and 5 with MyN = 4 give a clone of
        ''' the stage 2 entry.
        ''' </summary>
        Public Function ReturnApplicableVolumeLossStageProp(ByRef MyN As Integer) As TunnelInstanceStageProperties
            Dim answerN As Integer = -1
            Dim ansN As Integer = -1
            If ConsolidationParam Is Nothing = False Then
                If ConsolidationParam.Count > 0 Then
                    For i = 0 To ConsolidationParam.Count - 1
                        If ConsolidationParam(i).hasActivateContraction AndAlso
                            ConsolidationParam(i).MyN <= MyN And ConsolidationParam(i).SoilLossPercent <> 0 AndAlso ConsolidationParam(i).MyN > answerN Then
                            answerN = ConsolidationParam(i).MyN
                            ansN = i
                        End If
                    Next
                    If ansN >= 0 Then Return ConsolidationParam(ansN).Clone
                End If
            End If
            ' answerN and ansN are still -1 here, because the first tier returns whenever it finds
            ' a match.
            If Me.StageParam Is Nothing Then Return Nothing
            If Me.StageParam.Count = 0 Then Return Nothing
            For i = 0 To Me.StageParam.Count - 1

                If StageParam(i).MyN <= MyN And StageParam(i).SoilLossPercent <> 0 AndAlso StageParam(i).MyN > answerN Then
                    answerN = StageParam(i).MyN
                    ansN = i
                End If
            Next
            If ansN >= 0 Then Return StageParam(ansN).Clone
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns nST + 1 factors, one for each stage from 0 to nST. The first pass sets each base
        ''' factor from the applicable stiffness entry, or 1 when none applies. The second pass
        ''' multiplies in a fire reduction for stages whose fire options are active with a positive
        ''' rating. For example, a base of 0.8 and a fire multiplier of 0.005 is clamped to 0.01,
        ''' giving 0.008.
        ''' </summary>
        Public Function ReturnApplicableStiffnessAdjustmentFactorsForAllStages(ByRef nST As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim ans As New List(Of Double)
            For i = 0 To nST
                Dim myProp As TunnelInstanceStageProperties = ReturnApplicableStiffnessStageProp(i)
                If myProp Is Nothing Then
                    ans.Add(1)
                Else
                    ans.Add(ReturnStiffnessAdjustment(myProp))
                End If
            Next
            For i = 0 To nST 'here we adjust for fire
                Dim FO As TunnelFireOptions = TunnelFireOptions.ReturnLastPropertiesAtStage(i, Me.FireOptions)
                Dim FirerateVal As Double = 0
                If FO Is Nothing = False Then
                    If FO.IsActive = True And FO.FireRatingMin > 0 Then
                        FirerateVal = FO.FireRatingMin
                        ' The fire calculation uses TunnelResults(0) unless a model after the
                        ' first has DescriptionType 1. In that case it uses the last TunnelResults
                        ' entry.
                        Dim jSTAR As Integer = 0
                        If Me.Models.Count > 1 Then
                            'choose last index of lining
                            For jj = 1 To Me.Models.Count - 1
                                If Me.Models(jj).DescriptionType = 1 Then
                                    jSTAR = Me.TunnelResults.Count - 1
                                    Exit For
                                End If
                            Next
                        End If

                        ' Created only to satisfy the call's parameter list. Nothing reads it
                        ' afterwards.
                        Dim myResTRASH As New MyXML_Result

                        Dim fireAdjust As Double = ReturnFireAdjustedStiffnessMultiplier(i, DS, Me.TunnelResults(jSTAR), myResTRASH, P3, FirerateVal)
                        ' The floor keeps a stage's stiffness from becoming zero or negative after
                        ' the fire reduction.
                        fireAdjust = Max(fireAdjust, 0.01)
                        ans(i) *= fireAdjust
                    End If
                End If
            Next


            Return ans

        End Function
        ''' <summary>
        ''' Mode 1 returns the user value unchanged, without clamping. Mode 2 adds the joint
        ''' stiffness percentage to (4/Njoints)^2 and caps the sum at 1. For example, 10 % and 8
        ''' joints give 0.1 + 0.25 = 0.35, while 10 % and 4 joints give 1.1, which is capped to 1.
        ''' Unknown modes behave like mode 0.
        ''' </summary>
        Public Function ReturnStiffnessAdjustment(ByRef o As TunnelInstanceStageProperties) As Double

            Select Case o.StiffnessAdjustmentMode
                Case 0 'no adjustment
                    Return 1
                Case 1
                    Return o.UserStiffnessAdjust
                Case 2
                    Return Min((o.StiffnessJointsPercent / 100 + (4 / o.Njoints) ^ (2)), 1)
                Case Else
                    Return 1
            End Select
        End Function
        ''' <summary>
        ''' Gathers the list positions of entries whose MyN is not after the requested stage. It
        ''' then uses the result of List_FindMAX over those positions directly as the index into
        ''' StiffnessParam. Unlike the consolidation lookups, it does not compare the MyN values
        ''' themselves. The result is a Clone, or Nothing when no entry qualifies.
        ''' </summary>
        Public Function ReturnApplicableStiffnessStageProp(ByRef MyN As Integer) As TunnelInstanceStageProperties
            Dim MyRetunStage As Integer = -1
            If Me.StiffnessParam Is Nothing = False Then
                If Me.StiffnessParam.Count > 0 Then

                    Dim listOfStiffnessStages As New List(Of Integer)
                    For i = 0 To Me.StiffnessParam.Count - 1
                        If Me.StiffnessParam(i).MyN <= MyN Then listOfStiffnessStages.Add(i)
                    Next
                    If listOfStiffnessStages.Count > 0 Then MyRetunStage = List_FindMAX(listOfStiffnessStages)
                    If MyRetunStage >= 0 Then Return Me.StiffnessParam(MyRetunStage).Clone
                End If
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' A tunnel counts as active at a stage if any one of its models is active then.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            For Each mod1 In Me.Models
                If mod1.IsActive(MyN) Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Latest entry, with the highest MyN not after the requested stage, that carries a
        ''' user-defined consolidation time. On equal MyN the earliest listed entry wins.
        ''' </summary>
        Public Function ReturnApplicableConsolidationStageProp(ByRef MyN As Integer) As TunnelInstanceStageProperties

            If Me.ConsolidationParam Is Nothing = True Then Return Nothing
            If Me.ConsolidationParam.Count = 0 Then Return Nothing
            Dim MyAnswer As Integer = -1
            Dim ansN As Integer = -1
            For i = 0 To Me.ConsolidationParam.Count - 1
                If ConsolidationParam(i).MyN <= MyN And ConsolidationParam(i).HasUserDefinedConsolidationTime AndAlso ConsolidationParam(i).MyN > MyAnswer Then
                    MyAnswer = ConsolidationParam(i).MyN
                    ansN = i
                End If
            Next
            If ansN >= 0 Then Return ConsolidationParam(ansN).Clone
            Return Nothing
        End Function
        ''' <summary>
        ''' Same selection rule as the consolidation-time lookup, but it requires a user-specified
        ''' permeability.
        ''' </summary>
        Public Function ReturnApplicablePermeabilityStageProp(ByRef MyN As Integer) As TunnelInstanceStageProperties

            If Me.ConsolidationParam Is Nothing = True Then Return Nothing
            If Me.ConsolidationParam.Count = 0 Then Return Nothing
            Dim MyAnswer As Integer = -1
            Dim ansN As Integer = -1
            For i = 0 To Me.ConsolidationParam.Count - 1
                If ConsolidationParam(i).MyN <= MyN And ConsolidationParam(i).HasUserSpecifiedPermeability AndAlso ConsolidationParam(i).MyN > MyAnswer Then
                    MyAnswer = ConsolidationParam(i).MyN
                    ansN = i
                End If
            Next
            If ansN >= 0 Then Return ConsolidationParam(ansN).Clone
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the first stage in 0..nST at which any model is active, or -1 if there is none.
        ''' </summary>
        Public Function GetFistStageActivated(ByRef nST As Integer) As Integer
            For i = 0 To nST
                If Me.IsActive(i) Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' The default comes from the section whose tag matches SectionTag. An applicable
        ''' permeability stage entry replaces that default outright.
        ''' </summary>
        Public Function GetPermeabilityAtStage(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef TL As List(Of TunnelSection)) As Double
            Dim ans As Double = TunnelSection.ReturnBasedOnTag(Me.SectionTag, TL).Permeability

            Dim stageProp As TunnelInstanceStageProperties = ReturnApplicablePermeabilityStageProp(MyN)
            If stageProp Is Nothing = False Then ans = stageProp.Permeability
            Return ans
        End Function
        ''' <summary>
        ''' Gives 0 when the start stage is after the end stage. Otherwise the default is the summed
        ''' duration of stages MyN1 through MyN. A user-defined consolidation time applicable at MyN
        ''' replaces that sum rather than adding to it.
        ''' </summary>
        Public Function GetStageConsolidationTimeAtStage(ByRef MyN1 As Integer, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef TL As List(Of TunnelSection)) As Double
            If MyN1 > MyN Then Return 0
            Dim ans As Double = DS.TotalStageDuration(MyN1, MyN)


            Dim stageProp As TunnelInstanceStageProperties = ReturnApplicableConsolidationStageProp(MyN)
            If stageProp Is Nothing = False Then ans = stageProp.ConsolidationTime

            Return ans
        End Function
        ''' <summary>
        ''' Both this and the draw-down getter read the same latest drained entry. They fall back to
        ''' False and 0 when no entry applies.
        ''' </summary>
        Public Function TreatAsPermeable(ByRef MyN As Integer) As Boolean
            Dim stageProp As TunnelInstanceStageProperties = ReturnApplicableTreatAsDrainedStageProp(MyN)
            If stageProp Is Nothing = False Then Return stageProp.TreatAsPermeable
            Return False
        End Function
        Public Function TreatAsPermeableDrawDownPercent(ByRef MyN As Integer) As Double
            Dim stageProp As TunnelInstanceStageProperties = ReturnApplicableTreatAsDrainedStageProp(MyN)
            If stageProp Is Nothing = False Then Return stageProp.DrawDownPercent
            Return 0
        End Function
        ''' <summary>
        ''' Only entries with TreatAsPermeable set are considered. Among them, the highest MyN not
        ''' after the requested stage wins, with the earliest listed entry winning a tie.
        ''' </summary>
        Public Function ReturnApplicableTreatAsDrainedStageProp(ByRef MyN As Integer) As TunnelInstanceStageProperties

            If Me.ConsolidationParam Is Nothing = True Then Return Nothing
            If Me.ConsolidationParam.Count = 0 Then Return Nothing
            Dim MyAnswer As Integer = -1
            Dim ansN As Integer = -1
            For i = 0 To Me.ConsolidationParam.Count - 1
                If ConsolidationParam(i).MyN <= MyN And ConsolidationParam(i).TreatAsPermeable AndAlso ConsolidationParam(i).MyN > MyAnswer Then
                    MyAnswer = ConsolidationParam(i).MyN
                    ansN = i
                End If
            Next
            If ansN >= 0 Then Return ConsolidationParam(ansN).Clone
            Return Nothing
        End Function
        ''' <summary>
        ''' The four extent methods start from the tunnel's own x or z, so the result always
        ''' includes that reference point, even with no models. The Y methods take their starting
        ''' value from z.
        ''' </summary>
        Public Function GetMaxX() As Double
            Dim ans As Double = Me.x
            For Each acase In Me.Models

                ans = Max(ans, acase.GetMaxX())

            Next
            Return ans
        End Function
        Public Function GetMinX() As Double
            Dim ans As Double = Me.x
            For Each acase In Me.Models

                ans = Min(ans, acase.GetMinX())
            Next
            Return ans
        End Function
        Public Function GetMaxY() As Double
            Dim ans As Double = Me.z
            For Each acase In Me.Models

                ans = Max(ans, acase.GetMaxY())
            Next
            Return ans
        End Function
        Public Function GetMinY() As Double
            Dim ans As Double = Me.z
            For Each acase In Me.Models

                ans = Min(ans, acase.GetMinY())
            Next
            Return ans
        End Function
        Public Function GetXsize() As Double
            Dim xmin As Double = Me.GetMinX
            Dim xMax As Double = Me.GetMaxX
            Return xMax - xmin
        End Function
        ''' <summary>
        ''' Distance from the leftmost model extent to the tunnel's x. The right-side method
        ''' measures in the opposite direction, and the two add up to GetXsize.
        ''' </summary>
        Public Function GetLeftSideXoffset() As Double
            Dim xmin As Double = Me.GetMinX
            Return Me.x - xmin
        End Function
        Public Function GetRightSideXoffset() As Double
            Dim xMax As Double = Me.GetMaxX
            Return xMax - Me.x
        End Function
        ''' <summary>
        ''' Builds a 3-row grid: row 0 holds stage names, row 1 interior crack widths and row 2
        ''' exterior crack widths. Column 0 holds the headers. Columns are sized from the upper
        ''' bound of crackEXT, so a loop running past it throws, and the Catch turns that into
        ''' Nothing. Numbers are stored through implicit string conversion.
        ''' </summary>
        Public Function GenerateCrackWidthTable(ByVal OptConvertTomm As Boolean, ByRef DS As DesignSection, ByRef res As TunnelSegmentResults) As String(,)
            Try


                Dim NUMSTEPCT As Integer = res.crackEXT.GetUpperBound(0)
                Dim MaxPerc(0 To 2, 0 To NUMSTEPCT + 1) As String
                MaxPerc(0, 0) = "Stage"
                Dim InsertionIndex As Integer = 0
                If OptConvertTomm = True Then
                    ' Uses the 25.4 factor when UnitSystem is 1 or less, and otherwise ConvDX ×
                    ' 1000. For example, 0.012 × 25.4 = 0.3048, which rounds to 0.3.
                    Dim myConvFact As Double = 25.4 '[mm/inch]
                    If DS.ProjectInfo.UnitSystem > 1 Then myConvFact = DS.ProjectInfo.ConvDX * 1000
                    MaxPerc(1, 0) = "Crack width INT (" & "mm" & ")"
                    MaxPerc(2, 0) = "Crack width EXT (" & "mm" & ")"
                    For i = 0 To NUMSTEPCT
                        InsertionIndex = InsertionIndex + 1
                        MaxPerc(0, InsertionIndex) = DS.Staging(0).S(i).Name
                        MaxPerc(1, InsertionIndex) = Math.Round(res.crackINT(i) * myConvFact, 2)
                        MaxPerc(2, InsertionIndex) = Math.Round(res.crackEXT(i) * myConvFact, 2)
                    Next
                Else
                    ' Without conversion, the values keep the project's length unit and are
                    ' rounded to RoundDX + 2 decimals.
                    MaxPerc(1, 0) = "Crack width INT (" & DS.ProjectInfo.UnitD & ")"
                    MaxPerc(2, 0) = "Crack width EXT (" & DS.ProjectInfo.UnitD & ")"
                    For i = 0 To DS.GetNumberOfStages
                        InsertionIndex = InsertionIndex + 1
                        MaxPerc(0, InsertionIndex) = DS.Staging(0).S(i).Name
                        MaxPerc(1, InsertionIndex) = Math.Round(res.crackINT(i), DS.ProjectInfo.RoundDX + 2)
                        MaxPerc(2, InsertionIndex) = Math.Round(res.crackEXT(i), DS.ProjectInfo.RoundDX + 2)
                    Next
                End If

                Return MaxPerc
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Builds a 2-row grid: row 0 holds stage names and row 1 holds flow rates, with headers in
        ''' column 0. The unit label and conversion constant switch when UnitSystem is above 1. The
        ''' first loop finds the largest converted flow over all stages, which decides the per-day
        ''' switch below. Any exception returns Nothing.
        ''' </summary>
        Public Function GenerateWaterInflowTables(ByVal OptConvertTomm As Boolean, ByRef DS As DesignSection, ByRef res As TunnelSegmentResults) As String(,)
            Try
                Dim NUMSTEPCT As Integer = res.crackEXT.GetUpperBound(0)
                Dim MaxPerc(0 To 1, 0 To NUMSTEPCT + 1) As String
                MaxPerc(0, 0) = "Stage"
                Dim InsertionIndex As Integer = 0

                Dim roundDigits As Integer = 3
                Dim MyConversion As Double = 0.005194787923821967 '[gallons/min]
                MaxPerc(1, 0) = "Water inflow (" & "gallons/min" & ")"
                If DS.ProjectInfo.UnitSystem > 1 Then
                    MyConversion = 0.6944444444444444 '[lt/min]
                    MaxPerc(1, 0) = "Water inflow (" & "lt/min" & ")"
                End If
                Dim myMaxFlow As Double = 0
                For i = 0 To DS.GetNumberOfStages
                    myMaxFlow = Max(myMaxFlow, Me.FlowRate(i) * MyConversion)

                Next
                ' With roundDigits = 3 the threshold is 0.001. If every converted flow is below
                ' it, the values are written per day (1440 minutes) and the header's "min" becomes
                ' "day", so the table does not round to all zeros.
                If myMaxFlow < (1 / 10 ^ roundDigits) Then
                    ' For example, a largest converted flow of 0.0005 per minute becomes 0.72 per
                    ' day.
                    MyConversion = MyConversion * 1440
                    MaxPerc(1, 0) = MaxPerc(1, 0).Replace("min", "day")
                End If
                For i = 0 To DS.GetNumberOfStages
                    InsertionIndex = InsertionIndex + 1
                    Dim MyValue As Double = Me.FlowRate(i) * MyConversion
                    MaxPerc(0, InsertionIndex) = DS.Staging(0).S(i).Name
                    ' Every stage uses the same final conversion, so all rows share the header's
                    ' unit.
                    MaxPerc(1, InsertionIndex) = Math.Round(MyValue, roundDigits)
                Next
                Return MaxPerc
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class


End Module
