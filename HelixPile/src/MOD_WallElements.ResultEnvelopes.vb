' Builds result envelopes for one wall across all construction stages from its per-element,
' per-stage result arrays, then finds the governing moment and shear demand-to-capacity ratios and
' where they occur. Calculate_ResultEnvelope makes three passes over stages and elements. The
' first builds envelopes of moment, shear, axial force, service stress and hoop values. The second
' computes moment demand over capacity and the third shear demand over capacity, and the method
' ends by raising the design section's STRmax. SetInitialGlobalEnvelope seeds a wall's global
' arrays from its own envelopes, and SetGlobalEnvelope widens them with another wall matched by
' list index. The stage helpers keep IsActive and WallProperty in step, and the list overloads
' apply each change to every wall.
Imports GeometryLibNet
Imports DeepEx

Partial Module MOD_WallElements

    Partial Class WallElement


        ''' <summary>
        ''' The 2D result arrays (MI, MJ, VI, VJ, P, etc.) are indexed (element, stage), and stages
        ''' run 0 to NumberOfStages inclusive, so every per-stage array below gets NumberOfStages+1
        ''' entries.
        ''' </summary>
        Public Sub Calculate_ResultEnvelope(ByRef MyW As WallElement, ByRef DS As DesignSection, ByRef OptRecordXML As Boolean, ByRef OptCrossCheckMomentWithCombined As Boolean)
            Dim LastElemenIndex As Integer
            Dim NumberOfStages As Integer
            ' DoError is never cleared here, so every exception caught in the first pass shows a
            ' message box and the loop carries on with the next block.
            Dim DoError As Boolean = True

            LastElemenIndex = MyW.EL.GetUpperBound(0)
            NumberOfStages = DS.GetNumberOfStages
            ' All summary values are reset first so nothing carries over from an earlier call on
            ' the same wall.
            MyW.iMaxN = 0
            MyW.iMaxP = 0
            MyW.MmaxP = 0
            MyW.MmaxN = 0
            MyW.iST_MMaxN = 0
            MyW.iST_MMaxP = 0
            MyW.McapCritL = 0
            MyW.McapCritR = 0

            MyW.VcapCritL = 0
            MyW.VcapCritR = 0
            MyW.VmaxN = 0
            MyW.VmaxP = 0

            MyW.STRmax = 0
            MyW.STRmaxM = 0
            MyW.STRmaxV = 0
            MyW.iST_STRmax = 0
            MyW.iST_STRmaxM = 0
            MyW.iST_STRmaxV = 0
            MyW.i_STRmax = 0
            MyW.i_STRmaxM = 0
            MyW.i_STRmaxV = 0
            MyW.Pmin = 0
            MyW.Pmax = 0
            MyW.FICmaxENV = 0
            MyW.FISmaxENV = 0
            MyW.HoopMaxALL = 0
            MyW.HoopMinALL = 0


            'Array sizing
            Dim ie As Integer
            ie = MyW.EL.GetUpperBound(0)

            ' ReDim without Preserve zero-fills, so every envelope starts at 0. MenvP can only
            ' rise to 0 or more and MenvN only fall to 0 or less; an element whose moments are all
            ' negative keeps MenvP = 0.
            ReDim MyW.MenvP(ie)
            ReDim MyW.MenvN(ie)
            ReDim MyW.VIenvP(ie)
            ReDim MyW.VJenvP(ie)
            ReDim MyW.VIenvN(ie)
            ReDim MyW.VJenvN(ie)

            ' Per-stage extremes also start at 0, so MmaxST, VmaxST and PmaxST end at least 0 and
            ' their Min counterparts at most 0.
            ReDim MyW.MmaxST(NumberOfStages)
            ReDim MyW.MminST(NumberOfStages)
            ReDim MyW.VmaxST(NumberOfStages)
            ReDim MyW.VminST(NumberOfStages)
            ReDim MyW.PmaxST(NumberOfStages)
            ReDim MyW.PminST(NumberOfStages)
            ReDim MyW.FICmaxST(NumberOfStages)
            ReDim MyW.FISmaxST(NumberOfStages)
            ReDim MyW.STRmaxST(NumberOfStages)
            ReDim MyW.STRmaxMST(NumberOfStages)
            ReDim MyW.STRmaxVST(NumberOfStages)

            ReDim MyW.HoopMax(NumberOfStages)
            ReDim MyW.HoopMin(NumberOfStages)
            ReDim MyW.HasFS_Buckling_Hoop(NumberOfStages)
            ReDim MyW.FS_HoopBuck(NumberOfStages)

            Dim iST As Integer
            Dim i As Integer
            For iST = 0 To NumberOfStages
                If (DS.STAT_Use = True) Then
                    ' For a stage flagged HasFailed in Staging(0), when both STAT_Use and
                    ' UseSprings are set, the element pass is skipped. The jump lands before the
                    ' stage fold, so that stage adds only its zeroed per-stage values.
                    If (DS.UseSprings = True And DS.Staging(0).S(iST).HasFailed = True) Then
                        GoTo NEXTStageJump
                    End If
                End If
                ' The bound is the smaller of the two arrays so indexing never passes either one.
                For i = 0 To Math.Min(MyW.MI.GetUpperBound(0), MyW.MenvP.GetUpperBound(0))
                    Try
                        MyW.MenvP(i) = Math.Max(MyW.MenvP(i), MyW.MI(i, iST))
                        If (MyW.MenvP(i) > Math.Abs(MyW.MmaxN)) Then
                            MyW.iMaxN = i
                            MyW.MmaxN = -MyW.MenvP(i)
                            MyW.iST_MMaxN = iST
                        End If
                        MyW.MenvN(i) = Math.Min(MyW.MenvN(i), MyW.MI(i, iST))
                        If (MyW.MenvN(i) < -MyW.MmaxP) Then
                            MyW.MmaxP = -MyW.MenvN(i)
                            MyW.iMaxP = i
                            MyW.iST_MMaxP = iST
                        End If
                        ' Per-stage moment extremes use the same negated sign as MmaxN and MmaxP.
                        If (MyW.MmaxST(iST) < -MyW.MI(i, iST)) Then MyW.MmaxST(iST) = -MyW.MI(i, iST)
                        If (MyW.MminST(iST) > -MyW.MI(i, iST)) Then MyW.MminST(iST) = -MyW.MI(i, iST)

                        MyW.MenvP(i) = Math.Max(MyW.MenvP(i), MyW.MJ(i, iST))
                        If (MyW.MenvP(i) > Math.Abs(MyW.MmaxN)) Then
                            MyW.iMaxN = i
                            MyW.MmaxN = -MyW.MenvP(i)
                            MyW.iST_MMaxN = iST
                        End If
                        MyW.MenvN(i) = Math.Min(MyW.MenvN(i), MyW.MJ(i, iST))
                        If (MyW.MenvN(i) < -MyW.MmaxP) Then
                            MyW.MmaxP = -MyW.MenvN(i)
                            MyW.iMaxP = i
                            MyW.iST_MMaxP = iST
                        End If
                        If (MyW.MmaxST(iST) < -MyW.MJ(i, iST)) Then MyW.MmaxST(iST) = -MyW.MJ(i, iST)
                        If (MyW.MminST(iST) > -MyW.MJ(i, iST)) Then MyW.MminST(iST) = -MyW.MJ(i, iST)

                        MyW.VIenvP(i) = Math.Max(MyW.VIenvP(i), MyW.VI(i, iST))
                        MyW.VJenvP(i) = Math.Max(MyW.VJenvP(i), MyW.VJ(i, iST))
                        ' VmaxP ends as the largest positive shear at either end of any element,
                        ' and VmaxN as the most negative.
                        If (MyW.VmaxP < MyW.VIenvP(i) Or MyW.VmaxP < MyW.VJenvP(i)) Then
                            MyW.VmaxP = Math.Max(MyW.VmaxP, MyW.VJenvP(i))
                            MyW.VmaxP = Math.Max(MyW.VmaxP, MyW.VIenvP(i))
                        End If
                        MyW.VIenvN(i) = Math.Min(MyW.VIenvN(i), MyW.VI(i, iST))
                        MyW.VJenvN(i) = Math.Min(MyW.VJenvN(i), MyW.VJ(i, iST))
                        If (MyW.VmaxN > MyW.VIenvN(i) Or MyW.VmaxN > MyW.VJenvN(i)) Then
                            MyW.VmaxN = Math.Min(MyW.VmaxN, MyW.VJenvN(i))
                            MyW.VmaxN = Math.Min(MyW.VmaxN, MyW.VIenvN(i))
                        End If


                        ' Per-stage shear extremes are not negated, unlike the moments.
                        MyW.VmaxST(iST) = Math.Max(MyW.VI(i, iST), MyW.VmaxST(iST))
                        MyW.VmaxST(iST) = Math.Max(MyW.VJ(i, iST), MyW.VmaxST(iST))
                        MyW.VminST(iST) = Math.Min(MyW.VI(i, iST), MyW.VminST(iST))
                        MyW.VminST(iST) = Math.Min(MyW.VJ(i, iST), MyW.VminST(iST))
                    Catch ex As Exception
                        ' The three Try blocks are independent, so a failure in the moment block
                        ' still lets the axial and hoop blocks run for the same element.
                        If DoError Then MsgBox(ex.ToString, , "ERROR: Error in Menvelope calculations for wall element")
                    End Try

                    Try
                        MyW.PmaxST(iST) = Math.Max(MyW.P(i, iST), MyW.PmaxST(iST))
                        MyW.PminST(iST) = Math.Min(MyW.P(i, iST), MyW.PminST(iST))
                        ' Service stresses FIC and FIS only count for stages where
                        ' ServiceStressesExistB is set; other stages stay at 0.
                        If (MyW.ServiceStressesExistB(iST) = True) Then
                            MyW.FICmaxST(iST) = Math.Max(MyW.FICmaxST(iST), MyW.FIC(i, iST))
                            MyW.FISmaxST(iST) = Math.Max(MyW.FISmaxST(iST), MyW.FIS(i, iST))

                        End If
                    Catch ex As Exception
                        If DoError Then MsgBox(ex.ToString, , "ERROR: Error in Menvelope calculations for wall element")
                    End Try

                    Try
                        MyW.HoopMax(iST) = Math.Max(MyW.HoopMax(iST), Math.Max(MyW.HoopI(i, iST), MyW.HoopJ(i, iST)))
                        MyW.HoopMin(iST) = Math.Min(MyW.HoopMin(iST), Math.Min(MyW.HoopI(i, iST), MyW.HoopJ(i, iST)))
                    Catch ex As Exception
                        If (DoError) Then MsgBox(ex.ToString, , "ERROR: Error in Hoop_envelope calculations for wall element")
                    End Try
                Next i

' Reached both after the element loop and from the failed-stage jump, so every stage is folded
' into the whole-wall axial and service envelopes.
NEXTStageJump:
                MyW.Pmax = Math.Max(MyW.Pmax, MyW.PmaxST(iST))
                MyW.Pmin = Math.Min(MyW.Pmin, MyW.PminST(iST))
                If (MyW.ServiceStressesExistB(iST) = True) Then
                    MyW.FICmaxENV = Math.Max(MyW.FICmaxST(iST), MyW.FICmaxENV)
                    MyW.FISmaxENV = Math.Max(MyW.FISmaxST(iST), MyW.FISmaxENV)
                End If
            Next iST

            ' The locals MI and MJ share names with the fields. Below, MyW.MI and MyW.MJ are the
            ' end moments, while MI and MJ are the positive and negative demands. Rat_I, Rat_Jt
            ' and the other locals start at 0.
            Dim MI As Double
            Dim MJ As Double
            Dim Mult_I As Double
            Dim Mult_J As Double
            Dim RatioL As Double
            Dim RatioR As Double
            Dim Rat_I As Double
            Dim Rat_Jt As Double
            Dim McapL As Double
            Dim McapR As Double
            Dim miL As Integer
            Dim miR As Integer
            Dim iSTL As Integer
            Dim iSTR As Integer
            For iST = 0 To NumberOfStages
                Try
                    ' Stage hoop extremes are folded into whole-wall values, and any error here is
                    ' ignored.
                    MyW.HoopMaxALL = Math.Max(MyW.HoopMaxALL, MyW.HoopMax(iST))
                    MyW.HoopMinALL = Math.Min(MyW.HoopMinALL, MyW.HoopMin(iST))
                Catch ex As Exception
                End Try


                ' This pass covers every stage, including the failed stages the first pass
                ' skipped.
                For i = 0 To MyW.MI.GetUpperBound(0)
                    ' MI becomes the largest positive moment at either end and MJ the largest
                    ' negative one as a magnitude, both at least 0. Example: MyW.MI = -30 and
                    ' MyW.MJ = 80 give MI = 80 and MJ = 30.
                    MI = Math.Max(MyW.MI(i, iST), 0)
                    MJ = Math.Max(-MyW.MI(i, iST), 0)
                    MI = Math.Max(MyW.MJ(i, iST), MI)
                    MJ = Math.Max(-MyW.MJ(i, iST), MJ)
                    Mult_I = MyW.MultL(i, iST)
                    Mult_J = MyW.MultR(i, iST)
                    ' Zero demand gives a ratio of 0. Nonzero demand with capacity of 0 or less
                    ' gives a fixed 100. Otherwise demand is divided by capacity: 80 / 200 = 0.4.
                    If MI <> 0 Then
                        If (Mult_I > 0) Then
                            RatioL = MI / Mult_I
                        Else
                            RatioL = 100.0
                        End If
                    Else
                        RatioL = 0
                    End If
                    ' Strict > keeps the first element and stage that reaches the peak, and McapL
                    ' records the capacity there.
                    If (RatioL > Rat_I) Then
                        McapL = Mult_I
                        Rat_I = RatioL
                        miL = i
                        iSTL = iST
                    End If

                    If MJ <> 0 Then
                        If (Mult_J > 0) Then
                            RatioR = MJ / Mult_J
                        Else
                            RatioR = 100.0
                        End If
                    Else
                        RatioR = 0
                    End If
                    If (RatioR > Rat_Jt) Then
                        McapR = Mult_J
                        Rat_Jt = RatioR
                        miR = i
                        iSTR = iST
                    End If
                    Try
                        ' StressCheckM is the worse of the two directions. With
                        ' OptCrossCheckMomentWithCombined set, the combined StressCheck is raised
                        ' so it is never below the moment-only check.
                        MyW.StressCheckM(i, iST) = Math.Max(Math.Abs(RatioL), Math.Abs(RatioR))
                        If (OptCrossCheckMomentWithCombined = True) AndAlso (MyW.StressCheckM(i, iST) > MyW.StressCheck(i, iST)) Then
                            MyW.StressCheck(i, iST) = MyW.StressCheckM(i, iST)
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        MyW.STRmaxMST(iST) = Math.Max(MyW.STRmaxMST(iST), MyW.StressCheckM(i, iST))
                    Catch ex As Exception
                    End Try
                    Try
                        ' The per-stage and whole-wall STRmax come from the combined StressCheck,
                        ' after any raise above.
                        MyW.STRmaxST(iST) = Math.Max(MyW.STRmaxST(iST), MyW.StressCheck(i, iST))
                    Catch ex As Exception
                    End Try

                    Try
                        MyW.STRmax = Math.Max(MyW.StressCheck(i, iST), MyW.STRmax)
                    Catch ex As Exception
                    End Try
                Next i
            Next iST


            ' Ties go to the right-side location: Rat_I = Rat_Jt = 0.6 picks iSTR and miR.
            MyW.STRmaxM = Math.Max(Math.Abs(Rat_Jt), Math.Abs(Rat_I))
            If (Math.Abs(Rat_Jt) < Math.Abs(Rat_I)) Then
                MyW.iST_STRmaxM = iSTL
                MyW.i_STRmaxM = miL
            Else
                MyW.iST_STRmaxM = iSTR
                MyW.i_STRmaxM = miR
            End If
            ' When a direction saw no demand at all, its capacity falls back to the value from the
            ' last element of the last stage visited.
            If (Rat_Jt = 0) Then McapR = Mult_J
            If (Rat_I = 0) Then McapL = Mult_I
            MyW.McapCritL = McapL
            MyW.McapCritR = McapR

            Dim SL As Double
            Dim SR As Double
            Dim VultRatioL As Double
            Dim VultRatioR As Double
            Dim VultL As Double
            Dim VultR As Double
            Dim VultRatLL As Double
            Dim VultRatLR As Double
            Dim VcapL As Double
            Dim VcapR As Double
            Dim miVL As Integer
            Dim miVR As Integer
            Dim iSTLV As Integer
            Dim iSTRV As Integer
            For iST = 0 To NumberOfStages
                For i = 0 To MyW.MI.GetUpperBound(0)
                    ' SL is the most negative end shear clamped to 0 or less, and SR the most
                    ' positive clamped to 0 or more.
                    SL = Math.Min(MyW.VI(i, iST), MyW.VJ(i, iST))
                    SR = Math.Max(MyW.VI(i, iST), MyW.VJ(i, iST))
                    SL = Math.Min(0, SL)
                    SR = Math.Max(0, SR)
                    ' Math.Min and Math.Max return NaN when either input is NaN, so a NaN at
                    ' either end makes both SL and SR NaN. Both branches then zero them and write
                    ' 0 back over the NaN in VI or VJ, which changes the stored results.
                    If Double.IsNaN(SL) Then
                        SL = 0
                        If Double.IsNaN(MyW.VI(i, iST)) Then MyW.VI(i, iST) = 0
                    End If
                    If Double.IsNaN(SR) Then
                        SR = 0
                        If Double.IsNaN(MyW.VJ(i, iST)) Then MyW.VJ(i, iST) = 0
                    End If
                    VultL = MyW.VultL(i, iST)
                    VultR = MyW.VultR(i, iST)
                    VultRatioL = 0
                    VultRatioR = 0
                    ' Zero capacity with nonzero shear gives 100. Otherwise the ratio is taken as
                    ' an absolute value, so SL = -45 and VultL = 150 give 0.3, and a negative
                    ' capacity also yields a positive ratio.
                    If (SL <> 0) Then
                        If VultL <> 0.0 Then
                            VultRatioL = Math.Abs(SL / VultL)
                        Else
                            VultRatioL = 100.0
                        End If
                    End If
                    If (VultRatioL > VultRatLL) Then
                        VcapL = VultL
                        VultRatLL = VultRatioL
                        miVL = i
                        iSTLV = iST
                    End If
                    If (SR <> 0) Then
                        If VultR <> 0.0 Then
                            VultRatioR = Math.Abs(SR / VultR)
                        Else
                            VultRatioR = 100.0
                        End If
                    End If
                    If (VultRatioR > VultRatLR) Then
                        VcapR = VultR
                        VultRatLR = VultRatioR
                        miVR = i
                        iSTRV = iST
                    End If


                    'get optimized envelope check
                    Try
                        ' If the store fails, the handler tries to record 100 instead.
                        MyW.StressCheckV(i, iST) = Math.Max(VultRatioL, VultRatioR)
                    Catch ex As Exception
                        MyW.StressCheckV(i, iST) = 100
                    End Try

                    Try
                        MyW.STRmaxVST(iST) = Math.Max(MyW.STRmaxVST(iST), MyW.StressCheckV(i, iST))
                    Catch ex As Exception
                    End Try

                Next i
            Next iST

            ' The governing location is chosen as for moments, with ties going to the right side.
            ' A zero ratio falls back to the last element's capacity.
            MyW.STRmaxV = Math.Max(Math.Abs(VultRatLL), Math.Abs(VultRatLR))
            If (Math.Abs(VultRatLR) < Math.Abs(VultRatLL)) Then
                MyW.iST_STRmaxV = iSTLV
                MyW.i_STRmaxV = miVL
            Else
                MyW.iST_STRmaxV = iSTRV
                MyW.i_STRmaxV = miVR
            End If
            If (VultRatLR = 0) Then VcapR = VultR
            If (VultRatLL = 0) Then VcapL = VultL
            MyW.VcapCritL = VcapL
            MyW.VcapCritR = VcapR
            ' Only the moment ratio raises DS.STRmax. It is never reset here, so it holds the
            ' maximum over every wall processed since it was last set.
            DS.STRmax = Math.Max(DS.STRmax, MyW.STRmaxM)

        End Sub

        ''' <summary>
        ''' Runs the full envelope calculation for each wall with OptRecordXML False and the moment
        ''' cross-check on, so each wall's combined StressCheck is raised to its moment ratio.
        ''' </summary>
        Public Sub SetEnvelopes(ByRef MyW As Collections.Generic.List(Of WallElement), ByRef DS As DesignSection)
            If MyW.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To MyW.Count - 1
                Calculate_ResultEnvelope(MyW(i), DS, False, True)
            Next
        End Sub
        ''' <summary>
        ''' Walls are paired by index. If WEL2 is shorter, the out-of-range access is caught and the
        ''' remaining walls are silently left unmerged.
        ''' </summary>
        Public Sub SetGlobalEnvelope(ByRef WEL1 As Collections.Generic.List(Of WallElement), ByRef WEL2 As Collections.Generic.List(Of WallElement))
            If (WEL1.Count = 0) Then Exit Sub
            Try
                Dim i As Integer
                For i = 0 To WEL1.Count - 1
                    WEL1(i).SetGlobalEnvelope(WEL1(i), WEL2(i))
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Merges WEL2's envelopes into WEL1's global arrays over the elements both walls have. The
        ''' global arrays are written by index, not resized, so they must already hold enough
        ''' entries. MmaxNglobal uses Min because MmaxN is stored negated.
        ''' </summary>
        Public Sub SetGlobalEnvelope(ByRef WEL1 As WallElement, ByRef WEL2 As WallElement)
            Try
                Dim s1 As Integer
                Dim s2 As Integer
                s1 = WEL1.EL.GetUpperBound(0)
                s2 = WEL2.EL.GetUpperBound(0)
                Dim i As Integer

                For i = 0 To Math.Min(s1, s2)
                    WEL1.MenvPglobal(i) = Math.Max(WEL1.MenvPglobal(i), WEL2.MenvP(i))
                    WEL1.MenvNglobal(i) = Math.Min(WEL1.MenvNglobal(i), WEL2.MenvN(i))

                    WEL1.VIenvGlobalP(i) = Math.Max(WEL1.VIenvGlobalP(i), WEL2.VIenvP(i))
                    WEL1.VIenvGlobalN(i) = Math.Min(WEL1.VIenvGlobalN(i), WEL2.VIenvN(i))
                    WEL1.VJenvGlobalP(i) = Math.Max(WEL1.VJenvGlobalP(i), WEL2.VJenvP(i))
                    WEL1.VJenvGlobalN(i) = Math.Min(WEL1.VJenvGlobalN(i), WEL2.VJenvN(i))
                Next
                WEL1.MmaxNglobal = Math.Min(WEL1.MmaxNglobal, WEL2.MmaxN)
                WEL1.MmaxPglobal = Math.Max(WEL1.MmaxPglobal, WEL2.MmaxP)
                WEL1.VmaxGlobal = Math.Max(WEL1.VmaxGlobal, WEL2.VmaxP)
                ' VmaxN is the most negative shear, so VminGlobal tracks the most negative shear
                ' across all merged walls.
                WEL1.VminGlobal = Math.Min(WEL1.VminGlobal, WEL2.VmaxN)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' An exception on one wall is swallowed and stops the walls after it.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelope(ByRef WEL As Collections.Generic.List(Of WallElement))
            If (WEL.Count = 0) Then Exit Sub
            Try
                Dim i As Integer
                For i = 0 To WEL.Count - 1
                    WEL(i).SetInitialGlobalEnvelope(WEL(i))
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Copies the wall's own envelopes into the global arrays so that later SetGlobalEnvelope
        ''' calls widen from these values. No Try is used here, so errors reach the list overload.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelope(ByRef WEL As WallElement)
            Dim ip As Integer = WEL.EL.GetUpperBound(0)
            Dim i As Integer
            For i = 0 To ip
                WEL.MenvPglobal(i) = WEL.MenvP(i)
                WEL.MenvNglobal(i) = WEL.MenvN(i)

                WEL.VIenvGlobalP(i) = WEL.VIenvP(i)
                WEL.VIenvGlobalN(i) = WEL.VIenvN(i)
                WEL.VJenvGlobalP(i) = WEL.VJenvP(i)
                WEL.VJenvGlobalN(i) = WEL.VJenvN(i)
            Next
            WEL.MmaxNglobal = WEL.MmaxN
            WEL.MmaxPglobal = WEL.MmaxP
            WEL.VmaxGlobal = WEL.VmaxP
            WEL.VminGlobal = WEL.VmaxN
        End Sub
        ''' <summary>
        ''' Scales the five length fields by U.L and, if asked, rounds them to U.rL decimals. Each
        ''' call multiplies again, so calling twice converts twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Me.X *= U.L ' Length
            Me.Top *= U.L ' Length
            Me.Bottom *= U.L ' Length
            Me.L *= U.L   ' Length
            Me.Xoff *= U.L   ' Length

            If DoRound Then
                X = Math.Round(X, U.rL)
                Top = Math.Round(Top, U.rL)
                Bottom = Math.Round(Bottom, U.rL)
                L = Math.Round(L, U.rL)
                Xoff = Math.Round(Xoff, U.rL)
            End If

        End Sub
        ''' <summary>
        ''' Appends a stage that takes the last stage's IsActive and WallProperty values. This
        ''' relies on at least one stage already existing.
        ''' </summary>
        Public Sub AddStage()
            Dim iST As Integer = IsActive.GetUpperBound(0)
            iST = iST + 1
            ReDim Preserve IsActive(iST)
            ReDim Preserve WallProperty(iST)
            IsActive(iST) = IsActive(iST - 1)
            WallProperty(iST) = WallProperty(iST - 1)

        End Sub
        ''' <summary>
        ''' Refuses to delete when only one stage remains, so each wall keeps at least one stage.
        ''' Errors from the helper calls are ignored.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            If IsActive.GetUpperBound(0) <= 0 Then Exit Sub
            Try
                Mod_Math.Array_RemoveItem(IsActive, iST)
                Mod_Math.Array_RemoveItem(WallProperty, iST)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Passes the current values at iST to Mod_Math.Array_InsertPoint for both arrays, with the
        ''' same index. Errors are ignored.
        ''' </summary>
        Public Sub InsertStage(ByRef iST As Object)
            Try
                Mod_Math.Array_InsertPoint(IsActive, IsActive(iST), iST)
                Mod_Math.Array_InsertPoint(WallProperty, WallProperty(iST), iST)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Applies the stage change to every wall so all walls keep the same stage count.
        ''' </summary>
        Public Sub AddStage(ByRef WE As Collections.Generic.List(Of WallElement))
            If WE.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To WE.Count - 1
                WE(i).AddStage()
            Next
        End Sub
        ''' <summary>
        ''' Each wall's DeleteStage does nothing when that wall has only one stage left.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer, ByRef WE As Collections.Generic.List(Of WallElement))
            If WE.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To WE.Count - 1
                WE(i).DeleteStage(iST)
            Next
        End Sub
        Public Sub InsertStage(ByRef iST As Integer, ByRef WE As Collections.Generic.List(Of WallElement))
            If WE.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To WE.Count - 1
                WE(i).InsertStage(iST)
            Next
        End Sub

    End Class

End Module
