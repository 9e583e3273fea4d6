''' <summary>
''' Turns precomputed capacity and ratio arrays for concrete slabs and supports into utilization
''' ratios and governing capacities. DetermineSlabSupportRatios reduces the per-point ratios of one
''' support stage to a single maximum and picks the left and right shear capacities. The other three
''' methods loop over load points, read capacities from DetermineAllowableMomentsFromEnvelope,
''' DetermineAllowableAxialLoadFromEnvelope and
''' DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector through ByRef outputs, and write the
''' results into the caller's arrays. Exceptions from those calls are caught: most outputs fall back
''' to zero, and a ratio of 100 is used where the ratio arithmetic itself throws.
''' </summary>
Module MOD_Caver

    'A quick way to toggle between using the EXE or DLL versions of Caver
    Public UseCaverEXE As Boolean = True
    Public CaverTempFilesDirectory As String
    ''' <summary>
    ''' Holds no fields, so every method reads and writes only through its arguments.
    ''' </summary>
    Public Class CaverConcrete
        ''' <summary>
        ''' Writes StressCheckSTR for stage iST in every case, but writes VultL, VultR and MxULTtop
        ''' only for an active stage, so an inactive stage keeps its earlier capacities. STRV and
        ''' CAPV are read in rows 0 to 8 of column 0. Rows 3 to 5 form the left group and rows 6 to
        ''' 8 the right group. PCAPU is not read.
        ''' </summary>
        Public Sub DetermineSlabSupportRatios(ByRef SP As MOD_Supports.Support, ByRef iST As Integer, ByRef STRatHOR() As Double, ByRef STRratECC(,) As Double, ByRef STRV(,) As Double, ByRef CAPV(,) As Double, ByRef MCAPU() As Double, ByRef PCAPU() As Double)
            Dim I As Integer
            'Determine the support ratio maxes
            Dim MXRAT As Double
            Dim MXTEMP As Double

            Dim VultL As Double
            Dim VultR As Double
            Dim MxUltBotL As Double
            Dim MxUltBotR As Double

            If SP.IsActive(iST) Then


                MXTEMP = 0.0#
                ' STRratECC needs at least as many rows as STRatHOR. For example, STRatHOR = {0.4,
                ' 0.9} with STRratECC column 0 = {0.7, 0.2} gives MXRAT 0.9.
                For I = 0 To STRatHOR.GetUpperBound(0)
                    MXTEMP = Math.Max(STRatHOR(I), STRratECC(I, 0))
                    MXRAT = Math.Max(MXTEMP, MXRAT)
                Next I

                ' The shear ratios in rows 3 to 8 also enter the maximum, so a shear ratio of 1.1
                ' would replace the 0.9 above.
                For I = 3 To 8
                    MXRAT = Math.Max(STRV(I, 0), MXRAT)
                Next I


                'Determine Left shear Ultimate Capacity
                I = 3
                ' Seeding with row 3 and testing with a strict > means the earliest row wins a
                ' tie. VultL is the capacity paired with the largest shear ratio, not the smallest
                ' capacity. For example, ratios 0.5, 0.8, 0.8 with CAPV 100, 60, 50 give VultL 60.
                MXTEMP = STRV(I, 0)
                VultL = CAPV(I, 0)
                MxUltBotL = Math.Abs(MCAPU(I))
                For I = 3 To 5
                    If STRV(I, 0) > MXTEMP Then
                        MXTEMP = STRV(I, 0)
                        VultL = CAPV(I, 0)
                    End If
                    ' This minimum absolute moment capacity is tracked apart from the shear
                    ' choice, so it can come from a different row than VultL.
                    MxUltBotL = Math.Min(MxUltBotL, Math.Abs(MCAPU(I)))
                Next
                SP.VultL(iST) = VultL

                I = 6
                ' The right side mirrors the left side over rows 6 to 8.
                MXTEMP = STRV(I, 0)
                VultR = CAPV(I, 0)
                MxUltBotR = Math.Abs(MCAPU(I))
                For I = 6 To 8
                    If STRV(I, 0) > MXTEMP Then
                        MXTEMP = STRV(I, 0)
                        VultR = CAPV(I, 0)
                    End If
                    MxUltBotR = Math.Min(MxUltBotR, Math.Abs(MCAPU(I)))
                Next
                SP.VultR(iST) = VultR
                ' Taking the smaller of the two side minimums gives the smallest absolute MCAPU
                ' over rows 3 to 8.
                SP.MxULTtop(iST) = Math.Min(MxUltBotR, MxUltBotL)

            Else
                MXRAT = 0.0#
            End If
            SP.StressCheckSTR(iST) = MXRAT

        End Sub

        ''' <summary>
        ''' Fills MxULT, Pult and STRrat for each index of FX, so MX and the three output arrays
        ''' must be at least as long as FX. The two calls before the loop give zero-load capacities.
        ''' These act as defaults for points where FX and MX are both zero, and such points get a
        ''' ratio of 0.
        ''' </summary>
        Public Sub UltimateMoments_STRChecksStageMultiplePoints(ByRef MySLB As MOD_ConcreteSections.ConcreteSection, ByRef UseCombinedMethodB As Boolean, ByRef FX() As Double, ByRef MX() As Double, ByRef MxULT() As Double, ByRef Pult() As Double, ByRef STRrat() As Double)
            '29DEC2021
            'This will return the principle of superposition check for Concrete. 
            'OLD"IM05112021 SPLIT OUT FROM MODULE CaverConcrete
            Dim I As Integer

            Dim PMxTPP, PMxTNN As Double
            Dim PUltP, PUltN As Double
            Dim PultPt, MxUltPt As Double
            Dim Mxpt, PMxPT As Double
            Dim Mxpb, Pmxpb As Double
            Dim PCapP, PCapN As Double

            'Add the axial ultimate capacity to the check limit
            'IM20220124 DetermineAllowableAxialLoadFromEnvelope was called twice here. Changed the first call to DetermineAllowableMomentsFromEnvelope, which appears to be the correct procedure here.

            Try
                ' If this call throws, PUltP and PUltN stay 0, because Double locals start at
                ' zero.
                DetermineAllowableAxialLoadFromEnvelope(MySLB, PUltP, PUltN, 0.0, False) '10142022
            Catch ex As Exception
            End Try


            Try 'produces ultimate moment capacities in PMxTPP and PMxTNN
                ' The outputs arrive in the same positions as Mxpb and Mxpt at the per-point call,
                ' so PMxTNN pairs with Mxpb.
                DetermineAllowableMomentsFromEnvelope(MySLB, PMxTNN, PMxTPP, 0, True) '10142022
            Catch ex As Exception
            End Try


            Try
                For I = 0 To FX.GetUpperBound(0)
                    ' The defaults are reset at every point, so capacities from the previous
                    ' point's envelope calls do not carry over.
                    Mxpt = PMxTPP
                    Mxpb = PMxTNN
                    PCapN = PUltN
                    PCapP = PUltP
                    PultPt = PCapN
                    MxUltPt = Mxpb

                    'Determine the ratio
                    PMxPT = 0
                    Pmxpb = 0.0#
                    If (FX(I) <> 0) Or (MX(I) <> 0) Then
                        ' This path computes separate axial and moment ratios and takes the larger
                        ' of the two.
                        If Not UseCombinedMethodB Then 'IM20220126, If using the old method, continue
                            Try
                                DetermineAllowableMomentsFromEnvelope(MySLB, Mxpb, Mxpt, FX(I), True) '10142022
                            Catch ex As Exception
                                Mxpt = 0.0#
                                Mxpb = 0.0#
                            End Try

                            Try
                                DetermineAllowableAxialLoadFromEnvelope(MySLB, PCapP, PCapN, MX(I), True) '10142022
                            Catch ex As Exception
                                PCapP = 0.0#
                                PCapN = 0.0#
                            End Try

                            'Determine the Pult and Mxult
                            If MX(I) >= 0 Then
                                ' A non-negative moment uses the Mxpb capacity, and a negative
                                ' moment uses Mxpt.
                                MxUltPt = Mxpb
                            Else
                                MxUltPt = Mxpt
                            End If

                            If FX(I) >= 0 Then
                                PultPt = Math.Abs(PCapN)
                            Else
                                PultPt = Math.Abs(PCapP)
                            End If

                            'Check the ratio
                            Try
                                ' Double division by zero gives Infinity (or NaN for 0/0) instead
                                ' of throwing, so a zero capacity does not reach the Catch. For
                                ' example, FX 50 over PultPt 200 and MX 30 over MxUltPt 60 give
                                ' max(0.25, 0.5) = 0.5.
                                Dim PxRatio As Double = Math.Abs(FX(I) / PultPt)
                                Pmxpb = Math.Abs(MX(I) / MxUltPt)
                                PMxPT = Math.Max(PxRatio, Pmxpb)
                            Catch ex As Exception
                                PMxPT = 100.0#
                            End Try
                        Else 'IM20220126 START work on combined method B here
                            ' This call has no Try of its own. An exception here reaches the outer
                            ' Catch, which ends the loop and leaves the later points unwritten.
                            DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySLB, PultPt, MxUltPt, PCapP, Mxpt, MX(I), FX(I), True)
                            Try
                                ' Compares the length of the load vector with the length of the
                                ' capacity vector. For example, MX 30 and FX 40 give 50, and
                                ' PultPt 60 and MxUltPt 80 give 100, so the ratio is 0.5.
                                PMxPT = Math.Sqrt(MX(I) ^ 2 + FX(I) ^ 2) / Math.Sqrt(PultPt ^ 2 + MxUltPt ^ 2)
                            Catch ex As Exception
                                PMxPT = 100.0#
                            End Try
                        End If
                    End If
                    MxULT(I) = MxUltPt
                    Pult(I) = PultPt
                    STRrat(I) = PMxPT
                Next I


            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Sets McapXtop and McapXbot for each entry of MyBM, so MyL needs at least as many
        ''' entries. Locations with zero axial load reuse the zero-load pair, while other locations
        ''' query the envelope at their own P. If that query throws, both capacities for the
        ''' location become 0.
        ''' </summary>
        Public Sub SlabAllowableMoments_STRChecks(ByRef WSEC As MOD_ConcreteSections.ConcreteSection, ByRef MyL() As MOD_Loads.BeamLoad, ByRef MyBM() As MOD_Concrete.Concrete_Check)
            Dim I As Integer
            Dim MxBPP, MxBNN As Double
            '10142022
            Try
                DetermineAllowableMomentsFromEnvelope(WSEC, MxBNN, MxBPP, 0, True)
            Catch ex As Exception

            End Try

            'Find the allowable moments in both directions
            Dim NxtMxtop, NxtMxbot As Double
            Try
                For I = 0 To MyBM.GetUpperBound(0) 'Number of possible locations to check
                    If MyL(I).P = 0 Then
                        NxtMxtop = MxBPP
                        NxtMxbot = MxBNN
                    Else
                        Try '10142022
                            DetermineAllowableMomentsFromEnvelope(WSEC, NxtMxbot, NxtMxtop, MyL(I).P, True)
                        Catch ex As Exception
                            NxtMxtop = 0
                            NxtMxbot = 0
                        End Try
                    End If
                    MyBM(I).McapXtop = NxtMxtop
                    MyBM(I).McapXbot = NxtMxbot

                Next I

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' For each load location, BC(I).StressCheck gets the largest of an axial ratio, a moment
        ''' ratio and a load-vector ratio, with capacities divided by MyFS. When ResetChecksB is
        ''' True the value is overwritten. When it is False, the larger of the old and new values is
        ''' kept across calls.
        ''' </summary>
        Public Sub Slab_CombinedSTRChecks(ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyL() As MOD_Loads.BeamLoad, ByRef BC() As MOD_Concrete.Concrete_Check, ByRef MyFS As Double, ByRef ResetChecksB As Boolean)
            Dim I As Integer
            Dim NumLocs As Integer
            Dim MxBPP, MxBNN As Double
            Dim Mxptemp, Mxbtemp As Double
            Dim MXRAT As Double
            Dim MxBppT, MxBnnT As Double
            Dim Ptemp As Double
            Dim Ctemp As Double
            Dim Propx As Double
            Dim MyMX, MyPX As Double
            Dim MyMX1, MyPX1 As Double
            Dim Pxp, Pxn As Double
            Dim MxBppT2, MxBnnT2 As Double
            Dim MxBppT1, MxBnnT1 As Double
            Dim PxpU, PxnU As Double
            Dim PCabn, PCabp As Double
            Dim MxMutip As Double
            '10142022
            Try
                ' The axial outputs in MxBppT and MxBnnT later seed Pxn, Pxp, PCabp and PCabn.
                DetermineAllowableAxialLoadFromEnvelope(SL, MxBppT, MxBnnT, 0, False)
            Catch ex As Exception

            End Try

            Try '10142022
                DetermineAllowableMomentsFromEnvelope(SL, MxBppT2, MxBnnT2, 0, True)
            Catch ex As Exception

            End Try


            NumLocs = MyL.GetUpperBound(0)
            Try
                For I = 0 To NumLocs 'Number of possible locations to check
                    'Find the allowable moments in both directions
                    Mxptemp = MxBnnT2
                    Mxbtemp = MxBppT2
                    MxBppT1 = MxBppT2
                    MxBnnT1 = MxBnnT2
                    Pxp = MxBnnT
                    Pxn = MxBppT
                    PCabp = MxBppT
                    PCabn = MxBnnT
                    MyPX = MyL(I).P
                    MyMX = MyL(I).Mx
                    MXRAT = 0.0#
                    ' AndAlso means only points with both a nonzero axial load and a nonzero
                    ' moment query the envelopes. Pure axial or pure moment points keep the
                    ' zero-load defaults.
                    If (MyPX <> 0) AndAlso (MyMX <> 0) Then
                        Try
                            DetermineAllowableMomentsFromEnvelope(SL, Mxbtemp, Mxptemp, MyPX, False)
                        Catch ex As Exception
                            Mxptemp = 0.0#
                            Mxbtemp = 0.0#
                        End Try

                        '10142022
                        Try
                            DetermineAllowableAxialLoadFromEnvelope(SL, Pxn, Pxp, MyMX, False)
                        Catch ex As Exception
                            Pxp = 0.0#
                            Pxn = 0.0#
                        End Try

                        Try
                            DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(SL, PCabp, MxBppT1, PCabn, MxBnnT1, MyMX, MyPX, False)

                        Catch ex As Exception
                            PCabp = 0.0#
                            MxBppT1 = 0.0#
                            PCabn = 0.0#
                            MxBnnT1 = 0.0#
                        End Try
                    End If

                    PxnU = Pxn
                    PxpU = Pxp
                    MxBPP = Mxbtemp
                    MxBNN = Mxptemp
                    MyPX1 = PCabp
                    MyMX1 = MxBppT1
                    ' With zero axial load, the vector capacity reduces to the moment capacity
                    ' chosen by the sign of the moment.
                    If MyPX = 0 Then
                        MyPX1 = 0.0#
                        If MyMX >= 0 Then
                            MyMX1 = Math.Abs(Mxbtemp)
                        Else
                            MyMX1 = Math.Abs(Mxptemp)
                        End If
                    End If

                    'Check for load combination safety Factor
                    If MyFS <> 1 Then
                        'load safety factor scale
                        Ctemp = 1 / MyFS
                        ' For example, MyFS 1.5 turns a capacity of 300 into 200.
                        PxnU *= Ctemp
                        PxpU *= Ctemp
                        MxBPP *= Ctemp
                        MxBNN *= Ctemp
                        MyPX1 *= Ctemp
                        MyMX1 *= Ctemp
                    End If

                    'Get the lowest proportion of the original Moment to the ultimate moment
                    'Make sure the KNOWN moment is never turned off
                    Try
                        ' Positive and zero axial loads divide PCabp by MyFS directly, while
                        ' negative loads use the already-scaled PxpU. Ptemp has no Abs, so its
                        ' sign follows MyPX and the capacity's sign.
                        If MyPX >= 0.0# Then
                            Ptemp = MyPX / (PCabp / MyFS)
                            BC(I).Pcap = PCabp / MyFS
                        Else
                            Ptemp = MyPX / PxpU
                            BC(I).Pcap = PxpU
                        End If
                    Catch ex As Exception
                        Ptemp = 100.0#
                    End Try

                    MXRAT = Math.Max(MXRAT, Ptemp)

                    'Get the lowest proportion of the original Moment to the ultimate moment
                    'Make sure the KNOWN moment is never turned off

                    Try
                        ' Here a zero capacity gives an explicit 100, not an infinite ratio.
                        If MyMX >= 0.0# Then
                            If MxBPP <> 0 Then
                                MxMutip = Math.Abs(MyMX / MxBPP)
                            Else
                                MxMutip = 100.0#
                            End If
                        Else
                            If MxBNN <> 0 Then
                                MxMutip = Math.Abs(MyMX / MxBNN)
                            Else
                                MxMutip = 100.0#
                            End If
                        End If

                    Catch ex As Exception
                        MxMutip = 100.0#
                    End Try

                    ' If the axial ratio is infinite, for example a nonzero MyPX over zero
                    ' capacity, a moment ratio of 1 or more replaces it. Otherwise MXRAT stays
                    ' infinite.
                    If Double.IsInfinity(MXRAT) Then
                        If MxMutip >= 1 Then
                            MXRAT = MxMutip
                        End If
                    Else
                        MXRAT = Math.Max(MXRAT, MxMutip)
                    End If

                    Try
                        ' For example, MyPX 40 and MyMX 30 against MyPX1 80 and MyMX1 60 give
                        ' 50/100 = 0.5.
                        Propx = Math.Sqrt(MyPX ^ 2 + MyMX ^ 2) / Math.Sqrt(MyPX1 ^ 2 + MyMX1 ^ 2)
                    Catch ex As Exception
                        Propx = 100.0#
                    End Try
                    MXRAT = Math.Max(MXRAT, Propx)
                    ' Reset overwrites the check. Otherwise the earlier stage's check is kept if
                    ' it is larger.
                    If ResetChecksB Then
                        BC(I).StressCheck = MXRAT
                    Else
                        BC(I).StressCheck = Math.Max(MXRAT, BC(I).StressCheck)
                    End If
                Next I
            Catch ex As Exception

            End Try

        End Sub

    End Class


End Module
