' Builds depth-versus-capacity and depth-versus-installation-torque tables for a helical pile by
' stepping its embedded length from a minimum plate-stack length down to a maximum depth and
' rerunning the capacity routines at each step. The support routine fills the RES depth arrays and
' then takes the first depth whose compression and tension capacities cover the factored
' top-of-pile loads, leaving SP.Lfix at that length. The torque routines run the same depth
' stepping on a separate single-stage pile and result object, pairing RES.Ztorque with
' RES.TtorqueCalc. The outer torque overload then reads off the torque at the pile's current
' length.
Imports GMap.NET
Imports Microsoft.Office.Interop

Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator



        ''' <summary>
        ''' Each depth row is added only after CalculateCapacitiesBase has refreshed RES.PallGEO,
        ''' PultGEO, PallGEOtension and PultGEOtension for the current SP.Lfix, because every row is
        ''' read from those arrays. On exit SP.Lfix holds the chosen embedded length, or the last
        ''' length tried if no row met the loads.
        ''' </summary>
        Public Sub CalculateSupportCapacityDepthAnalysis(ByRef tempSoils As List(Of MODsoils.Soil), ByRef SP As MOD_Helical.Helical_Pile, ByRef DepthMax As Double, ByRef DSTEP As Double, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings), ByRef DS1 As MOD_DesignSection.DesignSection, ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef OptionLimitSVEtoTopOfPile As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup, OptIncludeExternalRC As Boolean)
            'RES is result of one depth step only
            'Results are added to RES from depth analysis starting from ZEROTH LEVEL (LFREE)

            Dim Zs As Double
            Dim JP As Integer
            Dim I As Integer
            Dim zeroth As Double
            Dim MAXDEPTH As Double

            Dim LEVEL As Integer
            Dim i0 As Integer

            Dim LFREE As Double

            LFREE = SP.Lfree
            zeroth = 0.0#

            Dim BoringSectionIndex As Integer


            ' Depths here are measured below the free length. For example, DepthMax 12 and Lfree 2
            ' give 10, and a result below zero is clamped to 0.
            MAXDEPTH = Math.Max(DepthMax - LFREE, 0.0#)
            ' The arrays are cleared so that ReDim Preserve rebuilds them from index 0 on every
            ' call.
            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.Zdepth = Nothing

            ' This is a scratch XML buffer with one slot per stage, used while stepping. Only the
            ' final selection pass writes into RES.MyXML.
            Dim tempXML(SP.IsActive.GetUpperBound(0)) As MOD_XmlResults.MyXML_Result


            'Set Plates for zeroth loop
            If MOD_3D_Project.HelicalAnchors(SP.Index).UseDifferentPlates Then
                ' The shortest embedded length that can hold all plates is the sum of the spacings
                ' of every plate after the first. For example, plate spacings (s0, 0.9, 1.2) give
                ' 2.1, and the first plate's S is skipped.
                For i0 = 0 To MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates.Count - 1
                    If i0 > 0 Then
                        zeroth = zeroth + MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates(i0).S
                    End If
                Next

            Else
                ' With identical plates the stack is S times (Nhelix - 1). For example, S 0.9 with
                ' 3 helices gives 1.8.
                zeroth = MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates(0).S * (MOD_3D_Project.HelicalAnchors(SP.Index).Nhelix - 1)
            End If


            zeroth = zeroth + MOD_3D_Project.HelicalAnchors(SP.Index).InitialOffset

            ' An external pipe or RC length makes the minimum embedded length longer. The torque
            ' overload below does not add this length.
            If MOD_3D_Project.HelicalAnchors(SP.Index).HasExternalPipe Or MOD_3D_Project.HelicalAnchors(SP.Index).HasExternalRC Then
                zeroth = zeroth + SP.Lexternal
            End If

            'PART 1
            'ZEROTH
            'LOOP FROM LFREE + INITIAL ANCHOR LENGTH + BASE LEVEL
            MAXDEPTH = Math.Max(MAXDEPTH, zeroth)

            ' The capacity calls are run for the last stage index.
            LEVEL = SP.IsActive.GetUpperBound(0)
            I = -1

            ' Both branches step depth in the same way. The settlement branch also runs settlement
            ' and P-Y checks, which can lower each row's allowable compression.
            If HA(0).Settlement_UseForOptimization Then

                Dim Z0 As Double = zeroth
                Dim Z1 As Double = MAXDEPTH
                Dim Dz As Double = DSTEP

                ' Stepping with Doubles can stop short of Z1. For example, Z0 1, Z1 5.5 and Dz 1
                ' give Zs = 1, 2, 3, 4, 5, and the final-row block then adds 5.5.
                For Zs = Z0 To Z1 Step Dz
                    SP.Lfix = Zs

                    BoringSectionIndex = DS1.BoringIndex
                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors, P3.Borings(BoringSectionIndex), tempSoils, tempXML, SP, RES, LEVEL, HA, OptionLimitSVEtoTopOfPile, OptIncludeExternalRC, Nothing, Nothing, True)

                    I = I + 1
                    ReDim Preserve RES.FdepthCOMP(I)
                    ReDim Preserve RES.FdepthCOMP_ULT(I)
                    ReDim Preserve RES.FdepthTEN(I)
                    ReDim Preserve RES.FdepthTEN_ULT(I)


                    ReDim Preserve RES.Zdepth(I)

                    ' Zdepth is stored as total depth from the pile top, while Lfix is stored
                    ' below the free length.
                    RES.Zdepth(I) = LFREE + Zs
                    ' The governing capacity is the smallest value across the stage or
                    ' stress-point array.
                    RES.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(I) = Mod_Math.Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEOtension)

                    ' Settlement uses the capacities just calculated for this SP.Lfix, so it must
                    ' come after CalculateCapacitiesBase.
                    PerformSettlementAnalysis(tempSoils, SP, DS1, HA, RES, OptIncludeExternalRC, P3)
                    SettlementAnalysis_PassCriticalValuesToDS(RES, HA)
                    SetStressRatios_PYresponseList(DS1, RES, MyAxLoads)

                    Dim VALUE1 As Double = 0.0#

                    ' When the P-Y check gives a governing allowable load, compression capacity
                    ' takes the lower of the two values. For example, a capacity of 300 and VALUE1
                    ' of 250 store 250.
                    If PYresponseList_CriticalPallGEO(DS1, VALUE1, RES, MyAxLoads) Then
                        RES.FdepthCOMP(I) = Math.Min(RES.FdepthCOMP(I), VALUE1)
                    End If

                Next

                ' MAXDEPTH is never below zeroth, so the loop adds at least one row before this
                ' upper bound is read.
                JP = RES.Zdepth.GetUpperBound(0)

                ' A final row is added when stepping stopped short of MAXDEPTH. It uses MAXDEPTH as
                ' the fixed length, and its Zdepth is stored with LFREE added.
                If RES.Zdepth(JP) < LFREE + MAXDEPTH Then
                    SP.Lfix = MAXDEPTH
                    BoringSectionIndex = DS1.BoringIndex
                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors, P3.Borings(BoringSectionIndex), tempSoils, tempXML, SP, RES, LEVEL, HA, OptionLimitSVEtoTopOfPile, OptIncludeExternalRC, Nothing, Nothing, True)

                    I = I + 1
                    ReDim Preserve RES.FdepthCOMP(I)
                    ReDim Preserve RES.FdepthCOMP_ULT(I)
                    ReDim Preserve RES.FdepthTEN(I)
                    ReDim Preserve RES.FdepthTEN_ULT(I)
                    ReDim Preserve RES.Zdepth(I)
                    RES.Zdepth(I) = LFREE + MAXDEPTH
                    RES.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(I) = Mod_Math.Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEOtension)

                    PerformSettlementAnalysis(tempSoils, SP, DS1, HA, RES, OptIncludeExternalRC, P3)
                    SettlementAnalysis_PassCriticalValuesToDS(RES, HA)
                    SetStressRatios_PYresponseList(DS1, RES, MyAxLoads)

                    Dim VALUE1 As Double = 0.0#

                    If PYresponseList_CriticalPallGEO(DS1, VALUE1, RES, MyAxLoads) Then
                        RES.FdepthCOMP(I) = Math.Min(RES.FdepthCOMP(I), VALUE1)
                    End If

                End If

            Else


                ' This branch builds the same rows without the settlement or P-Y reduction.
                Dim Z0 As Double = zeroth
                Dim Z1 As Double = MAXDEPTH
                Dim Dz As Double = DSTEP

                For Zs = Z0 To Z1 Step Dz
                    SP.Lfix = Zs

                    BoringSectionIndex = DS1.BoringIndex

                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors, P3.Borings(BoringSectionIndex), tempSoils, tempXML, SP, RES, LEVEL, HA, OptionLimitSVEtoTopOfPile, OptIncludeExternalRC, Nothing, Nothing, True)

                    I = I + 1
                    ReDim Preserve RES.FdepthCOMP(I)
                    ReDim Preserve RES.FdepthCOMP_ULT(I)
                    ReDim Preserve RES.FdepthTEN(I)
                    ReDim Preserve RES.FdepthTEN_ULT(I)


                    ReDim Preserve RES.Zdepth(I)

                    RES.Zdepth(I) = LFREE + Zs
                    RES.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(I) = Mod_Math.Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEOtension)
                Next

                JP = RES.Zdepth.GetUpperBound(0)

                ' This adds the same closing row at MAXDEPTH as the settlement branch, without the
                ' P-Y reduction.
                If RES.Zdepth(JP) < LFREE + MAXDEPTH Then
                    SP.Lfix = MAXDEPTH
                    BoringSectionIndex = DS1.BoringIndex
                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors, P3.Borings(BoringSectionIndex), tempSoils, tempXML, SP, RES, LEVEL, HA, OptionLimitSVEtoTopOfPile, OptIncludeExternalRC, Nothing, Nothing, True)

                    I = I + 1
                    ReDim Preserve RES.FdepthCOMP(I)
                    ReDim Preserve RES.FdepthCOMP_ULT(I)
                    ReDim Preserve RES.FdepthTEN(I)
                    ReDim Preserve RES.FdepthTEN_ULT(I)
                    ReDim Preserve RES.Zdepth(I)
                    RES.Zdepth(I) = LFREE + MAXDEPTH
                    RES.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES.PallGEO)
                    RES.FdepthCOMP_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEO)
                    RES.FdepthTEN(I) = Mod_Math.Array_FindMin(RES.PallGEOtension)
                    RES.FdepthTEN_ULT(I) = Mod_Math.Array_FindMin(RES.PultGEOtension)
                End If
            End If

            'SET ZERO TENSION AT TOP OF PILE
            Dim AXload As Double = Mod_Math.Array_FindMax(MyAxLoads.TotalLoadZcomp)
            ' Tension loads are held as negative numbers, so the minimum is the largest tension
            ' demand.
            Dim Taxial As Double = Mod_Math.Array_FindMin(MyAxLoads.TotalLoadZtension)
            System.Diagnostics.Debug.WriteLine("AXial Load at Top of Pile during Depth Analysis =  " & Math.Round(AXload, 1).ToString & " kN")


            Dim Vtrap As Integer = -1

            ' Trapezoidal loads are added before the clamping below, so the clamped values include
            ' them.
            AddTrapezoidalAxialLoadsToRequiredAxial(Vtrap, DS1, MyTrapLoads, AXload, Taxial)

            ' A net negative compression demand is treated as zero, so any row meets it.
            If AXload < 0 Then
                AXload = 0
            End If


            ' For example, loads {-50, -120, 10} give a minimum of -120 and a demand of 120. If no
            ' load is negative, the tension demand is 0.
            If Taxial > 0 Then
                Taxial = 0.0#
            Else
                Taxial = Math.Abs(Taxial)
            End If

            ' Rows are scanned from shallowest to deepest, so the first row that meets both
            ' demands gives the shortest length that works.
            JP = RES.Zdepth.GetUpperBound(0)
            For I = 0 To JP


                'Find the Lowest tip in Tension
                'Calculate Capacity at the Lowest tip in Tension
                'We want ALL soil layers to be in TENSION

                If RES.FdepthCOMP(I) >= AXload And RES.FdepthTEN(I) >= Taxial Then
                    'THIS IS THE ONE WE WANTQ
                    SP.Lfix = RES.Zdepth(I) - LFREE

                    BoringSectionIndex = DS1.BoringIndex

                    ' The chosen length is recalculated with RES.MyXML so the stored XML results
                    ' and capacity arrays match this depth.
                    CalculateCapacitiesBase(P3, DS1, MOD_3D_Project.HelicalAnchors, P3.Borings(BoringSectionIndex), tempSoils, RES.MyXML, SP, RES, LEVEL, HA, OptionLimitSVEtoTopOfPile, OptIncludeExternalRC, Nothing, Nothing, True)

                    ' The scan ends only when every tension capacity is positive. Otherwise it
                    ' moves on to deeper rows, and SP.Lfix is reset at the next row that passes.
                    If Mod_Math.Array_FindMin(RES.PallGEOtension) > 0 Then
                        'WE HAVE ACHIEVED CAP IN TENSION IN ALL LAYERS
                        Exit For
                    End If
                End If
            Next


        End Sub
        ''' <summary>
        ''' This overload wraps the stepping overload below and reduces its torque-versus-depth
        ''' table to one required torque.
        ''' </summary>
        Public Sub CalculateInstallationTorqueDepthAnalysis(ByRef DS As MOD_DesignSection.DesignSection, tempsoils As List(Of MODsoils.Soil), ByRef SP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef OptionLimitSVEtoTopOfPile As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup)
            'RES is result for one torque STEP ---within DEPTH ANALYSIS
            Dim DMAX As Double, DSTEP As Double
            Dim Dw As Double

            ' Any runtime error jumps to the end. TorqueIsCalculated is set to False first so it
            ' stays False after a failure.
            On Error GoTo endanalysis
            RES.TorqueIsCalculated = False

            DSTEP = HA.DeltaDepth

            ' With depth analysis the table runs to the analysis maximum depth. Without it, the
            ' table ends at the pile's current total length, Lfix + Lfree.
            If HA.PerformDepthAnalysis Then 'Perform Depth Dependent Analysis
                DMAX = HA.MaxDepth
            Else
                DMAX = SP.Lfix + SP.Lfree
            End If


            'PERFORM OPERATIONS
            CalculateInstallationTorqueDepthAnalysis(DS, tempsoils, SP, DMAX, DSTEP, HA, RES, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads)


            RES.TorqueRequired = 0.0#
            If HA.PerformDepthAnalysis Then 'Perform Depth Dependent Analysis
                ' The stepping overload changes Lfix on its own pile object, so this is still the
                ' caller's pile length.
                Dim D1 As Double = SP.Lfree + SP.Lfix
                'FIND FOR AN EXACT VALUE --- TO EXTRACT THE REQUIRED TORQUE
                If Mod_Math.Find_VALatX(RES.Ztorque, RES.TtorqueCalc, D1, Dw, 0) Then
                    RES.TorqueRequired = Dw
                End If

            Else
                'UPDATE REQUIRED COMPRESSION FOR THE TORQUE ANALYSIS
                Dim K = RES.TtorqueCalc.GetUpperBound(0)
                ' Without depth analysis the last row is at the full pile length, so its torque is
                ' the one required.
                RES.TorqueRequired = RES.TtorqueCalc(K)
            End If

            RES.TorqueIsCalculated = True
            ' A torque of zero or less, including one where no value was found, is reported as not
            ' calculated.
            If RES.TorqueRequired <= 0 Then
                RES.TorqueIsCalculated = False
            End If


endanalysis:
        End Sub
        ''' <summary>
        ''' The stepping runs on a separate pile SP and result RES1 set to a single stage, so the
        ''' caller's SP1 and RES keep their stage data. Only RES.Ztorque and RES.TtorqueCalc receive
        ''' output.
        ''' </summary>
        Public Sub CalculateInstallationTorqueDepthAnalysis(ByRef DS As MOD_DesignSection.DesignSection, ByRef tempSoils As List(Of MODsoils.Soil), ByRef SP1 As MOD_Helical.Helical_Pile, ByRef DepthMax As Double, ByRef DSTEP As Double, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef OptionLimitSVEtoTopOfPile As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup)

            'RES is result for one torque SETP ---
            Dim SP As New MOD_Helical.Helical_Pile
            SP1.CopySupport(SP1, SP, False, True)

            '///REINTERPRET INPUT DATA
            SP.Redim_InputDataNstages(0, True)

            '///REINTERPRET RESULT
            Dim nNODES As Integer = MOD_3D_Project.HelicalAnchors(SP.Index).GetNumberOfPlates - 1
            ' RES1 is sized for one stage with node indices 0 to plate count - 1, matching
            ' RES1.StressPoints(0), which is used for the torque below.
            Dim RES1 As New MOD_HelicalPileResults.HelicalPileResults
            RES1.Redim_ResultsNstages(0, True, nNODES)  'oNLY network/bearin/remoulded
            RES1.IsActive(0) = True

            SP.GeneralType = 1 'None
            Dim LFREE As Double = SP.Lfree
            Dim zeroth As Double = 0
            ' This is the same depth limit as in the support routine. zeroth below includes the
            ' plate stack and initial offset but not any external pipe length.
            Dim MAXDEPTH As Double = Math.Max(DepthMax - LFREE, 0.0#)
            RES1.FdepthCOMP = Nothing
            RES1.FdepthTEN = Nothing
            RES1.Zdepth = Nothing

            ' Ztorque is cleared here and rebuilt in full at the end. TtorqueCalc is grown in
            ' place by ReDim Preserve.
            RES.Ztorque = Nothing
            Dim i0 As Integer
            Dim torqueLoads() As Double


            If MOD_3D_Project.HelicalAnchors(SP.Index).UseDifferentPlates Then
                For i0 = 0 To MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates.Count - 1
                    If i0 > 0 Then
                        zeroth = zeroth + MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates(i0).S
                    End If
                Next
            Else
                zeroth = MOD_3D_Project.HelicalAnchors(SP.Index).MyPlates(0).S * (MOD_3D_Project.HelicalAnchors(SP.Index).Nhelix - 1)
            End If
            zeroth = zeroth + MOD_3D_Project.HelicalAnchors(SP.Index).InitialOffset
            MAXDEPTH = Math.Max(MAXDEPTH, zeroth)

            Dim I As Integer = -1


            Dim Z0 As Double = zeroth
            Dim Z1 As Double = MAXDEPTH
            Dim Dz As Double = DSTEP

            ' Each step adds one row, even when a call throws.
            For Zs = Z0 To Z1 Step Dz
                '///REINTERPRET INPUT DATA

                SP.Lfix = Zs

                ' If the capacity call throws, the exception is swallowed and the row is built
                ' from whatever RES1 still holds.
                Try
                    Dim BoringSectionIndex As Integer = 0
                    CalculateCapacitiesForTorque(P3, BoringSectionIndex, DS, MOD_3D_Project.HelicalAnchors, P3.Borings(DS.BoringIndex), tempSoils, SP, HA, RES1, OptionLimitSVEtoTopOfPile)
                Catch ex As Exception
                    I = I
                End Try


                I = I + 1

                ReDim Preserve RES1.FdepthCOMP(I)
                ReDim Preserve RES1.FdepthTEN(I)
                ReDim Preserve torqueLoads(I)

                ReDim Preserve RES.TtorqueCalc(I)


                ' torqueLoads holds the total depth of each row, not a load. It becomes
                ' RES.Ztorque.
                torqueLoads(I) = LFREE + Zs
                RES1.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES1.PallGEO)
                RES1.FdepthTEN(I) = Mod_Math.Array_FindMin(RES1.PallGEOtension)


                'POPULATE RES.TorqueCalc()
                Try
                    ' Torque is computed from RES1's capacities at this step. A failure leaves
                    ' this entry at its previous value.
                    RES.TtorqueCalc(I) = CalculateTorqueInstallation(0, MOD_3D_Project.HelicalAnchors(SP.Index), DS, RES1.StressPoints(0), SP, HA, RES1)
                Catch ex As Exception
                    I = I
                End Try

            Next Zs

            Dim JP As Integer = torqueLoads.GetUpperBound(0)

            ' The closing row at MAXDEPTH has no Try blocks. When this routine is called from the
            ' overload above, an exception here ends that overload through its On Error handler.
            If torqueLoads(JP) < LFREE + MAXDEPTH Then
                SP.Lfix = MAXDEPTH


                Dim BoringSectionIndex As Integer = 0
                CalculateCapacitiesForTorque(P3, BoringSectionIndex, DS, MOD_3D_Project.HelicalAnchors, P3.Borings(DS.BoringIndex), tempSoils, SP, HA, RES1, OptionLimitSVEtoTopOfPile)
                I = I + 1

                ReDim Preserve RES1.FdepthCOMP(I)
                ReDim Preserve RES1.FdepthTEN(I)
                ReDim Preserve torqueLoads(I)

                ReDim Preserve RES.TtorqueCalc(I)


                torqueLoads(I) = LFREE + MAXDEPTH
                RES1.FdepthCOMP(I) = Mod_Math.Array_FindMin(RES1.PallGEO)
                RES1.FdepthTEN(I) = Mod_Math.Array_FindMin(RES1.PallGEOtension)


                'POPULATE RES.TorqueCalc()
                RES.TtorqueCalc(I) = CalculateTorqueInstallation(0, MOD_3D_Project.HelicalAnchors(SP.Index), DS, RES1.StressPoints(0), SP, HA, RES1)

            End If


            '///COPY FROM RES1 TO RES -- to save results for the complete pile torque analysis
            JP = torqueLoads.GetUpperBound(0)
            ReDim RES.Ztorque(JP)

            ' TtorqueCalc already holds each row's torque in place, so after this loop Ztorque and
            ' TtorqueCalc line up index by index.
            For I = 0 To JP
                RES.Ztorque(I) = torqueLoads(I)
                RES.TtorqueCalc(I) = RES.TtorqueCalc(I)
            Next

        End Sub
    End Class

End Module
