Imports System.Math
Imports DeepEx
Imports HelixPile.MOD_Stages
Imports MathNet
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation

Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' Steps the embedded length of the pile and sets Lfix at the first depth where the required axial loads are carried
        ''' </summary>
        Public Sub CalculateSupportCapacityDepthAnalysisNH(ByRef tempSoils As List(Of MODsoils.Soil), ByRef SP As MOD_Helical.Helical_Pile, ByRef DepthMax As Double, ByRef DSTEP As Double, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings), ByRef DS1 As MOD_DesignSection.DesignSection, ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef OptionLimitSVEtopOfPile As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup)
            Dim PileWeightAtStep() As Double
            Dim original_LIS As New List(Of Lsection)
            Dim oRIGINAL_Li As New List(Of Integer) 'this is the index of the top segment of any STARTING embedded part (so the first segment it goes into helix piles)
            Dim oRIGINAL_Lf As New List(Of Integer) 'this is the index of the top segment of any ENDING embedded part (so the first segment it goes into helix piles)
            Dim oRIGINAL_EntirelyNonHelical As New List(Of Boolean) 'this is to know if the pile is entirely non-helical - important input for setting proper index for start of embedded part and end of emmbedded part, this is only applicable for iterating the depth!!!
            Dim MaxActiveIndex As Integer = RES.IsActive.GetUpperBound(0)
            '_______________here we copy the Original Lsection Info into a Specific LIS
            Dim CNT2 As Integer
            For CNT2 = 1 To (SP.Li.Count)
                ' Clones are kept so every step trims from the full-length segments. Trimming
                ' SP.Li in place would lose the segments below the first trimmed depth.
                original_LIS.Add(SP.Li(CNT2 - 1).clone)
            Next
            'find the maximum lfix--> this will ensure it will be limited by the final settlement as well
            Dim pileLFREE As Double = SP.Lfree
            Dim PileLfix As Double = SP.Lfix
            ' This is the deepest embedded length to test. For example, DepthMax 12 and Lfree 2
            ' give 10. It is never negative, so with a positive DSTEP the loop runs at least once
            ' at L2 = 0.
            Dim LfixMAX As Double = Math.Max(DepthMax - pileLFREE, 0)
            ' These are cleared so the ReDim Preserve calls below grow the arrays from empty for
            ' this run.
            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.Zdepth = Nothing


            Dim tempResults(SP.IsActive.GetUpperBound(0)) As MOD_XmlResults.MyXML_Result
            Dim cc As Integer
            Dim dd As Integer
            cc = -1
            If HA(0).Settlement_UseForOptimization = True Then

                For L2 = 0 To LfixMAX Step DSTEP

                    ''''''''''GROUND PORTION
                    If SP.PileInstallMethod = 2 Then
                        Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, L2)
                        SP.Lfix = L2
                    Else
                        Me.TrimPileToL2(original_LIS, SP, pileLFREE, L2)
                        SP.Lfix = L2
                    End If


                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, tempResults, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                    cc = cc + 1

                    ' There is one entry per tested depth. All arrays share index cc, so
                    ' Zdepth(cc) and the capacities at cc describe the same length.
                    ReDim Preserve RES.FdepthCOMP(cc), RES.FdepthCOMP_ULT(cc), RES.FdepthTEN(cc), RES.FdepthTEN_ULT(cc), RES.Zdepth(cc), PileWeightAtStep(cc)
                    RES.Zdepth(cc) = pileLFREE + L2
                    ' The smallest value across each array governs, so every stored capacity is
                    ' the worst case at that length.
                    RES.FdepthCOMP(cc) = Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(cc) = Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(cc) = Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(cc) = Array_FindMin(RES.PultGEOtension)
                    'first here perform a quick settlement analysis for that specific thickness... in case the pile has this quick settlement analysis to be performed
                    PerformSettlementAnalysis(tempSoils, SP, DS1, HA, RES, False, P3)
                    SettlementAnalysis_PassCriticalValuesToDS(RES, HA)
                    SetStressRatios_PYresponseList(DS1, RES, MyAxLoads)

                    'now perform a structural/analysis check for any pu limits due to structural capacity. 
                    'remember that pyresponselist is the array that allows you to modify caltculated COMPRESSIVE capacities
                    Dim NEWPALLGEOCOMP As Double = 0
                    ' Structural limits can only lower the stored compression capacity, never
                    ' raise it.
                    If PYresponseList_CriticalPallGEO(DS1, NEWPALLGEOCOMP, RES, MyAxLoads) = True Then RES.FdepthCOMP(cc) = Min(RES.FdepthCOMP(cc), NEWPALLGEOCOMP)
                    PileWeightAtStep(cc) = SP.PileWeight

                Next

                'ensure the final maximum thickness gets carried in
                dd = RES.Zdepth.GetUpperBound(0)
                ' The Step loop stops short of LfixMAX when it is not a whole multiple of DSTEP.
                ' For example, LfixMAX 10 and DSTEP 3 test 0, 3, 6 and 9, and this block adds 10.
                If RES.Zdepth(dd) < pileLFREE + LfixMAX Then

                    If SP.PileInstallMethod = 2 Then
                        Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, LfixMAX)
                        SP.Lfix = LfixMAX
                    Else
                        Me.TrimPileToL2(original_LIS, SP, pileLFREE, LfixMAX)
                        SP.Lfix = LfixMAX
                    End If


                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, tempResults, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                    PerformSettlementAnalysis(tempSoils, SP, DS1, HA, RES, False, P3)
                    SettlementAnalysis_PassCriticalValuesToDS(RES, HA)
                    SetStressRatios_PYresponseList(DS1, RES, MyAxLoads)


                    'now perform a structural/analysis check for any pu limits due to structural capacity. 
                    'remember that pyresponselist is the array that allows you to modify caltculated COMPRESSIVE capacities
                    cc = cc + 1
                    ReDim Preserve RES.FdepthCOMP(cc), RES.FdepthCOMP_ULT(cc), RES.FdepthTEN(cc), RES.FdepthTEN_ULT(cc), RES.Zdepth(cc), PileWeightAtStep(cc)
                    RES.Zdepth(cc) = LfixMAX + pileLFREE
                    RES.FdepthCOMP(cc) = Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(cc) = Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(cc) = Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(cc) = Array_FindMin(RES.PultGEOtension)
                    Dim NEWPALLGEOCOMP As Double = 0
                    If PYresponseList_CriticalPallGEO(DS1, NEWPALLGEOCOMP, RES, MyAxLoads) = True Then RES.FdepthCOMP(cc) = Min(RES.FdepthCOMP(cc), NEWPALLGEOCOMP)
                    PileWeightAtStep(cc) = SP.PileWeight

                End If

            Else
                'we do not use settlement performance for geotechnical optimization
                For L2 = 0 To LfixMAX Step DSTEP

                    ''''''''''GROUND PORTION
                    If SP.PileInstallMethod = 2 Then
                        Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, L2)
                        SP.Lfix = L2
                    Else
                        Me.TrimPileToL2(original_LIS, SP, pileLFREE, L2)
                        SP.Lfix = L2
                    End If


                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, tempResults, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                    cc = cc + 1
                    ReDim Preserve RES.FdepthCOMP(cc), RES.FdepthCOMP_ULT(cc), RES.FdepthTEN(cc), RES.FdepthTEN_ULT(cc), RES.Zdepth(cc), PileWeightAtStep(cc)

                    RES.Zdepth(cc) = pileLFREE + L2
                    RES.FdepthCOMP(cc) = Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(cc) = Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(cc) = Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(cc) = Array_FindMin(RES.PultGEOtension)
                    PileWeightAtStep(cc) = SP.PileWeight
                Next
                dd = RES.Zdepth.GetUpperBound(0)
                'additional check for last step
                If RES.Zdepth(dd) < pileLFREE + LfixMAX Then
                    If SP.PileInstallMethod = 2 Then
                        Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, LfixMAX)
                        SP.Lfix = LfixMAX
                    Else
                        Me.TrimPileToL2(original_LIS, SP, pileLFREE, LfixMAX)
                        SP.Lfix = LfixMAX
                    End If


                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, tempResults, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                    cc = cc + 1
                    ReDim Preserve RES.FdepthCOMP(cc), RES.FdepthCOMP_ULT(cc), RES.FdepthTEN(cc), RES.FdepthTEN_ULT(cc), RES.Zdepth(cc), PileWeightAtStep(cc)
                    RES.Zdepth(cc) = LfixMAX + pileLFREE
                    RES.FdepthCOMP(cc) = Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(cc) = Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(cc) = Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(cc) = Array_FindMin(RES.PultGEOtension)
                    PileWeightAtStep(cc) = SP.PileWeight

                End If
            End If


            '______________________________________________________________________________
            '___________________________DEPTH ANALYSIS AND SETTING Lfix____________________
            'this entire section simply finds the depth of the POINT OF FIXITY. That is the point at which the full USER REQUIRED pile capacity (including pile weight)
            'is less than the ACTUAL CAPACITY of the pile (again, including pile weight). 
            'first calculate any trapezoidal loads
            Dim reqLOAD As Double = Array_FindMax(MyAxLoads.TotalLoadZcomp)
            ' Tension totals are negative, so the minimum is the largest uplift.
            Dim reqLOADtension As Double = Array_FindMin(MyAxLoads.TotalLoadZtension) 'remember, tension loads are in negative form

            ' An index of -1 takes the governing trapezoidal load across all stages.
            AddTrapezoidalAxialLoadsToRequiredAxial(-1, DS1, MyTrapLoads, reqLOAD, reqLOADtension)

            If reqLOAD < 0 Then reqLOAD = 0
            'remember that reqLOADtension gets loaded as NEGATIVE values... so keep them as is for now, simply ensure they are POSITIVE for calculations
            If reqLOADtension > 0 Then
                reqLOADtension = 0
            Else
                reqLOADtension = Abs(reqLOADtension)
            End If
            'we still need to add in the pile weight to the required load. The pile weight is a function of how EMBEDDED into the soil our pile is. The required load must take this into account.
            dd = RES.Zdepth.GetUpperBound(0)
            Dim CC2 As Integer = dd

            If HA(0).IncludePileWeight <> 0 Then

                For cc = 0 To CC2
                    'first, see if compression OR tension check fails.. if it does fail, add it into array as failure
                    If RES.FdepthCOMP(cc) >= reqLOAD + PileWeightAtStep(cc) And RES.FdepthTEN(cc) >= reqLOADtension - PileWeightAtStep(cc) Then
                        'update the Lfix and contiining pile information as well
                        SP.Lfix = RES.Zdepth(cc) - pileLFREE

                        'first reduce and modify the pile input that was submitted. The tempNewP should also be updated accordingly
                        If SP.PileInstallMethod = 2 Then
                            Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, RES.Zdepth(cc) - pileLFREE)
                        Else
                            Me.TrimPileToL2(original_LIS, SP, pileLFREE, RES.Zdepth(cc) - pileLFREE)
                        End If


                        ' This run writes into RES.MyXML rather than tempResults, so the results
                        ' left in RES belong to the accepted length.
                        CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, RES.MyXML, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                        'finally, once the available tension capacity at the toe is positive, this depth is accepted and we exit the loop
                        If Array_FindMin(RES.PallGEOtension) > 0 Then Exit For
                    End If

                Next
            Else
                For cc = 0 To dd
                    'we have pile weight ignored
                    If RES.FdepthCOMP(cc) >= reqLOAD And RES.FdepthTEN(cc) >= reqLOADtension Then
                        'update the Lfix and contiining pile information as well

                        SP.Lfix = RES.Zdepth(cc) - pileLFREE
                        If SP.PileInstallMethod = 2 Then
                            Me.TrimPileTolInverse(original_LIS, SP, pileLFREE, RES.Zdepth(cc) - pileLFREE)
                        Else
                            Me.TrimPileToL2(original_LIS, SP, pileLFREE, RES.Zdepth(cc) - pileLFREE)
                        End If


                        CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors(), P3.Borings(DS1.BoringIndex), tempSoils, RES.MyXML, SP, RES, MaxActiveIndex, HA, OptionLimitSVEtopOfPile, False, Nothing, Nothing, True) 'calculated geotechnical capacities
                        'finally, once the available tension capacity at the toe is positive, this depth is accepted and we exit the loop
                        If Array_FindMin(RES.PallGEOtension) > 0 Then Exit For
                    End If

                Next
            End If

        End Sub

        ''' <summary>
        ''' THis routine will only cut off the end of the pile at length L1+L2
        ''' </summary>
        Public Sub TrimPileToL2(ByRef originalLi As List(Of Lsection), ByRef pile As MOD_Helical.Helical_Pile, ByVal L1 As Single, ByVal L2 As Single)
            'here we want the new pile length to be L1+L2
            pile.Li.Clear()
            ' With no original segments the pile is left with none.
            For jj = 1 To originalLi.Count
                ' When even the last segment ends at or above the cut, it is stretched to L1 + L2,
                ' so the pile always ends exactly there. For example, a final segment from 6 to 9
                ' becomes 6 to 11 when L1 + L2 = 11.
                If jj = originalLi.Count AndAlso originalLi(jj - 1).Lf <= L1 + L2 Then
                    Dim lii As New Lsection(3, 0)
                    lii.Li = originalLi(jj - 1).Li
                    lii.dL = L1 + L2 - originalLi(jj - 1).Li
                    lii.Lf = L1 + L2
                    lii.NonHelicalIndex = originalLi(jj - 1).NonHelicalIndex
                    lii.IsTampered = originalLi(jj - 1).IsTampered
                    lii.PreviousSection = originalLi(jj - 1).PreviousSection
                    pile.Li.Add(lii)
                    Exit Sub
                End If
                ' Segments ending at or above the cut are kept whole. The first one that crosses
                ' it is cut to end at L1 + L2, and deeper segments are dropped. For example,
                ' segments ending at 3, 6 and 9 with a cut at 7.5 leave 0–3, 3–6 and 6–7.5.
                If originalLi(jj - 1).Lf <= L1 + L2 Then
                    pile.Li.Add(originalLi(jj - 1))
                Else
                    Dim lii As New Lsection(3, 0)
                    lii.Li = originalLi(jj - 1).Li
                    lii.dL = L1 + L2 - originalLi(jj - 1).Li
                    lii.Lf = L1 + L2
                    lii.NonHelicalIndex = originalLi(jj - 1).NonHelicalIndex
                    lii.IsTampered = originalLi(jj - 1).IsTampered
                    lii.PreviousSection = originalLi(jj - 1).PreviousSection
                    pile.Li.Add(lii)
                    Exit Sub
                End If
            Next
            'that's it, we have ensured as well that all other pile info is still fine supposedly
            Exit Sub
        End Sub

        ''' <summary>
        ''' THis routine will only cut off the END the pile AND ensure the lower end always remains as Lf (or equal to)... So pile length remains constant as Lf
        ''' </summary>
        Public Sub TrimPileTolInverse(ByRef originalLi As List(Of Lsection), ByRef pile As MOD_Helical.Helical_Pile, ByVal L1 As Single, ByVal L2 As Single)
            pile.Li.Clear()
            Dim oRIGINALLiSECTIONS As Integer = originalLi.Count
            Dim newLIS As New List(Of Lsection)
            Dim pileLENGTH As Double
            For Each xxx In originalLi
                'make a deep copy
                newLIS.Add(xxx.clone)
                pileLENGTH += xxx.dL
            Next

            ' Every segment moves by the same amount so the toe lands at L1 + L2. For example, 12
            ' of segments with L1 2 and L2 6 shift by -4.
            Dim lengthCHANGE As Double = L1 + L2 - pileLENGTH
            For Each xxxx In newLIS
                xxxx.Lf = xxxx.Lf + lengthCHANGE
                xxxx.Li = xxxx.Li + lengthCHANGE
            Next

            'here we know that it is highly unlikely that the first xxxx segments are EVER less than ZERO, so...
            'here we are also assuming that L1=0 and the pile start OR portion that muct be cut will ALWAYS be a helix. In other words, I WILL ASSUME THAT THE PILE START CANNOT APPEAR AT SOME RANDOM POINT FROM 0-Lfix
            For jj = 0 To newLIS.Count - 1
                ' A segment lying wholly at or above 0 after the shift is resized to span 0 to L1,
                ' and the segments below it are re-chained from its bottom.
                If newLIS(jj).Li < 0 And newLIS(jj).Lf <= 0 Then
                    'instead resize the segment such that it ends at L1
                    newLIS(jj).dL = L1
                    newLIS(jj).Li = 0
                    newLIS(jj).Lf = L1
                    'now set THE REST as starting where the previous ended
                    If jj < oRIGINALLiSECTIONS Then
                        For k = jj + 1 To newLIS.Count - 1
                            newLIS(k).Li = newLIS(k - 1).Lf
                            newLIS(k).Lf = newLIS(k).Li + newLIS(k).dL
                        Next
                    End If
                End If
            Next

            'just to be safe, always ensure top Li >=0
            For jj = newLIS.Count - 1 To 0 Step -1
                ' A segment straddling 0 is cut there, and its dL is taken from what remains
                ' below.
                If newLIS(jj).Li < 0 Then
                    newLIS(jj).Li = 0
                    newLIS(jj).dL = newLIS(jj).Lf - newLIS(jj).Li
                End If
            Next
            ' originalLi must hold at least one segment, or newLIS(0) throws. The top segment
            ' always starts at 0.
            If newLIS(0).Li > 0 Then
                newLIS(0).Li = 0
                newLIS(0).dL = newLIS(0).Lf
            End If

            ' Lfix is read back from the toe, so it reflects any re-chaining above rather than L2
            ' alone.
            pile.Lfix = newLIS(newLIS.Count - 1).Lf - L1
            pile.Li.AddRange(newLIS)
            Exit Sub
        End Sub

        ''' <summary>
        ''' This routine will add the average trapezoidal loads to the required axial loads appropriately for each neutral axis depth
        ''' </summary>
        Public Sub AddTrapezoidalAxialLoadsToRequiredAxial(ByRef MyN1 As Integer, ByRef DS1 As MOD_DesignSection.DesignSection, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup, ByRef reqLOAD As Double, ByRef reqLoadTen As Double)
            ' Both accumulators start at 0, so compression can only raise reqLOAD and tension can
            ' only make reqLoadTen more negative. For example, stage compressions of 20 and 35 add
            ' 35.
            Dim TrapLoadCompAverage_AXIAL As Double = 0
            Dim TrapLoadTenAverage_AXIAL As Double = 0 'remember, all tension loads are negative... so the most negative value will represent highest tension load, there is surface possibility that a trapezoidal load may be negative,

            'for each stage, ensure we take the HIGHEST factored vertical stage load
            If MyTrapLoads IsNot Nothing Then
                ' A negative MyN1 scans every stage from 0 to GetNumberOfStages inclusive.
                ' Otherwise only stage MyN1 is used.
                If MyN1 < 0 Then
                    For CC = 0 To DS1.GetNumberOfStages
                        Dim tempSSC As New General_SoilCode
                        'here get all required STAGE Factor information
                        DS1.Return_TempUserCode(CC, tempSSC)
                        TrapLoadCompAverage_AXIAL = Math.Max(MyTrapLoads.ReturnTrapezoidalLoadAxial(CC, False, tempSSC.S(0)), TrapLoadCompAverage_AXIAL)
                        TrapLoadTenAverage_AXIAL = Math.Min(MyTrapLoads.ReturnTrapezoidalLoadAxial(CC, True, tempSSC.S(0)), TrapLoadTenAverage_AXIAL)
                    Next
                Else
                    Dim tempSSC As New General_SoilCode
                    'stages start from index zero
                    DS1.Return_TempUserCode(MyN1, tempSSC)
                    TrapLoadCompAverage_AXIAL = Math.Max(MyTrapLoads.ReturnTrapezoidalLoadAxial(MyN1, False, tempSSC.S(0)), TrapLoadCompAverage_AXIAL)
                    TrapLoadTenAverage_AXIAL = Math.Min(MyTrapLoads.ReturnTrapezoidalLoadAxial(MyN1, True, tempSSC.S(0)), TrapLoadTenAverage_AXIAL)
                End If
                reqLOAD = reqLOAD + TrapLoadCompAverage_AXIAL
                reqLoadTen = reqLoadTen + TrapLoadTenAverage_AXIAL
            End If
        End Sub

        ''' <summary>
        ''' Used to calculate unbraced lengths. Must be done after modified pile has been set!!!
        ''' </summary>
        Public Sub CalculateUnbracedLengths(ByRef DS As MOD_DesignSection.DesignSection, ByRef nST As Integer, ByRef SP As MOD_Helical.Helical_Pile, ByRef RES As MOD_HelicalPileResults.HelicalPileResults)

            ' nST is inclusive, so RES.Lunbraced must have an entry at index nST.
            For MyN = 0 To nST
                DetermineIntersectionpointOfPileWithSurface(DS, MyN, SP, RES)
            Next
        End Sub

        ''' <summary>
        ''' SP and RES MUST BE LOCAL VERSIONS!!! AS WELL, SP MUST BE THE MODIFIED PILE
        ''' </summary>
        Public Sub DetermineIntersectionpointOfPileWithSurface(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef SP As MOD_Helical.Helical_Pile, ByRef RES As MOD_HelicalPileResults.HelicalPileResults)
            ' Any error jumps to exitpoint with the length found so far (0 if none). The custom
            ' length and kUnbraced are still applied, and RES.Lunbraced(MyN) is always written.
            On Error GoTo exitpoint
            Dim GROUNDsections(), GROUNDELE() As Double
            DS.SetGroundSurfaceArray(MyN, GROUNDsections, GROUNDELE, True)
            ' Adding 180 degrees leaves the tangent unchanged, so the slope equals tan(Angle).
            Dim Slope As Double = Tan((SP.Angle + 180) * Math.PI / 180)
            Dim tXint, tZint, LunbracedTEMP As Double
            Dim FOUNDINTERSECTION As Boolean = Find_Line_SurfaceIntersection(SP.X, SP.Z, Slope, tXint, tZint, GROUNDsections, GROUNDELE, True)
            ' This retries with the last flag False when the first search finds no intersection.
            If FOUNDINTERSECTION = False Then FOUNDINTERSECTION = Find_Line_SurfaceIntersection(SP.X, SP.Z, Slope, tXint, tZint, GROUNDsections, GROUNDELE, False)
            tXint = Math.Round(tXint, 8)
            tZint = Math.Round(tZint, 8)
            If FOUNDINTERSECTION Then
                ' This is the distance from the pile head to the ground intersection. For example,
                ' a head at (0, 5) and an intersection at (3, 1) give 5.
                LunbracedTEMP = Sqrt((SP.X - tXint) ^ 2 + (SP.Z - tZint) ^ 2)
                If SP.Z < tZint Then LunbracedTEMP = 0
            End If
exitpoint:
            ' The custom length is added before scaling. For example, 5 plus LuV 1 with kUnbraced
            ' 0.8 gives 4.8. With no intersection, only LuV times kUnbraced remains.
            If SP.UseCustomUnbraced = True Then LunbracedTEMP += SP.LuV
            LunbracedTEMP = LunbracedTEMP * SP.kUnbraced
            RES.Lunbraced(MyN) = LunbracedTEMP
        End Sub

    End Class
End Module
