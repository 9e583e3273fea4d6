' Solves a wale beam for one stage with a finite-element model, and also holds statics helpers for
' moments, shears and fixed-end moments along the waler. FEM_SolutionNewTest starts from the
' fixity set and builds pinned nodes with midpoints between them. It then loads the elements from
' the stage's distributed and point loads in MyWaler.RES(MyN), writes shear, moment and deflection
' back into that result, and passes the support reactions on to struts and anchors. The FX_
' functions give fixed-end moments over an index range of MyWaler.l. The about_i, Place_ and
' Recorrect routines build or shift moment and shear arrays by statics. The PositionIndex
' functions turn a waler extension into start and end indices along the waler.
Option Explicit On
Imports clipper2lib
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Partial Module MOD_Wales3D

    Partial Class WaleSegment

        ''' <summary>
        ''' Runs the stage-MyN wale analysis as a pinned continuous beam. It builds node positions
        ''' L3 from the fixity set, shifts the end pins when a corner pin applies, applies the waler
        ''' loads element by element and solves. On success it overwrites VI/VJ, MI/MJ and DYI/DYJ
        ''' in MyWaler.RES(MyN) and hands the reactions to PassLoadToSupportsNew. On failure it only
        ''' shows a message.
        ''' </summary>
        Private Sub FEM_SolutionNewTest(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer, ByRef p3 As Project3D_Deep, ByRef OptConsiderWalerExt As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer, ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer)
            Dim MyFixtyList = New List(Of MOD_Wales3D.WalerFixityHelper)
            Dim LS3 As Double
            Dim N As Integer
            Dim i As Integer
            Dim N_Reduced As Integer
            Dim wi(), wj(), Last_wj() As Double
            Dim L2, L3 As List(Of Double)
            Dim RestrainTX, RestrainRZ As List(Of Boolean)
            Dim RestrainTX1, RestrainRZ1 As List(Of Boolean)
            Dim ReMap_i As Integer = -1
            Dim fem As FEManalysis
            Dim s As String

            If OptRecordXML = True Then
                s = " " : MyXML.Add_SimpleText(s)
                s = "Perform wale beam analysis for stage: " & MyN : MyXML.Add_SimpleText(s)
                s = "Pin reactions assumed at each horizontal support along waler beam." : MyXML.Add_SimpleText(s)
            End If

            ' The fixity list must hold at least two entries, because the first and last entries
            ' below are read as the beam ends.
            MyFixtyList = Me.SetWalerBeamFixitySets(MyN, MyIndex, p3, OptConsiderWalerExt, WalerExtStartIndex, WalerExtEndIndex, LoffsetNode0, Istart1, Iend2)
            N = Me.MyWaler.x.GetUpperBound(0)
            ReDim wi(N), wj(N), Last_wj(N)
            For i = 0 To N
                wi(i) = Me.MyWaler.RES(MyN).wi(i)
                wj(i) = Me.MyWaler.RES(MyN).wj(i)
            Next i

            ' ReMap_i is still -1 at this point, so N_Reduced starts at -1 and only gets a real
            ' value after a successful solve.
            N_Reduced = ReMap_i
            L2 = New List(Of Double)
            L3 = New List(Of Double)
            RestrainTX = New List(Of Boolean)
            RestrainRZ = New List(Of Boolean)
            ' The first support always sits at distance 0 rather than at the first entry's LS3.
            ' Every support is pinned in translation only.
            L2.Add(0.0)
            RestrainTX.Add(True) : RestrainRZ.Add(False)
            For i = 1 To MyFixtyList.Count - 2
                L2.Add(MyFixtyList(i).LS3)
                RestrainTX.Add(True) : RestrainRZ.Add(False)
            Next i
            ReMap_i = MyFixtyList.Count - 1
            L2.Add(MyFixtyList(ReMap_i).LS3)
            RestrainTX.Add(True) : RestrainRZ.Add(False)

            ' L3 places an unrestrained node halfway between each pair of supports. For example,
            ' L2 = {0, 4, 10} gives L3 = {0, 2, 4, 7, 10}, with translation fixed at positions {T,
            ' F, T, F, T}.
            RestrainTX1 = New List(Of Boolean)
            RestrainRZ1 = New List(Of Boolean)

            For i = 1 To L2.Count - 1
                L3.Add(L2(i - 1))
                RestrainTX1.Add(RestrainTX(i - 1)) : RestrainRZ1.Add(RestrainRZ(i - 1))
                L3.Add((L2(i - 1) + L2(i)) / 2)
                RestrainTX1.Add(False) : RestrainRZ1.Add(False)
            Next i

            L3.Add(L2(L2.Count - 1))
            RestrainTX1.Add(RestrainTX(L2.Count - 1)) : RestrainRZ1.Add(RestrainRZ(L2.Count - 1))

            '***********************************************************************
            'Here we adjust for the case where the start coincides with a corner pin
            '***********************************************************************
            If StartFixPointType > 0 And StartWalerIndex >= 0 Then
                ' For a start corner pin, a node at StartDist is inserted as the second node and
                ' pinned, and node 0 is freed. With a plan width of 0.6 and type 1, L3 {0, 2, 4,
                ' …} becomes {0, 0.3, 2, 4, …}.
                Dim StartDist = p3.WaleSegments(StartWalerIndex).ReturnCornerPointPinDistanceFromStart(StartFixPointType, p3)
                L3.Insert(1, StartDist)
                RestrainTX1(0) = False : RestrainRZ1(0) = False
                RestrainTX1.Insert(1, True) : RestrainRZ1.Insert(1, False)
            End If

            '***********************************************************************
            'Here we adjust for the case where the END coincides with a corner Pin
            '***********************************************************************
            If EndFixPointType > 0 And EndWalerIndex >= 0 Then
                ' For an end corner pin, a pinned node at EndDist goes just before the last node,
                ' and the last node is freed. The index is taken again after the insert so that
                ' the freed node is the new final one.
                Dim EndDist = p3.WaleSegments(EndWalerIndex).ReturnCornerPointPinDistanceEndFromStart(EndFixPointType, Me, p3, OptConsiderWalerExt)
                Dim iii As Integer
                iii = L3.Count - 1
                L3.Insert(iii, EndDist)
                RestrainTX1.Insert(iii, True) : RestrainRZ1.Insert(iii, False)
                iii = L3.Count - 1
                RestrainTX1(iii) = False : RestrainRZ1(iii) = False
            End If

            '***********************************************************************
            fem = New FEManalysis
            For i = 1 To L3.Count
                ' FEM node numbers are 1-based (i), while list positions are i-1. A restrained
                ' node is fixed in both translations and left free to rotate, which makes it a
                ' pin.
                fem.AddNewNode(L3(i - 1), 0, i) : If RestrainTX1(i - 1) = True Then fem.FixNode(i, True, True, False)
            Next i

            For i = 1 To L3.Count - 1
                If RestrainRZ1(i - 1) = True Then
                    fem.AddNewElements(i, i, i + 1, 1, Return_E(p3), Return_I(p3), True, False, False)
                Else
                    fem.AddNewElements(i, i, i + 1, 1, Return_E(p3), Return_I(p3), False, False, False)
                End If
            Next i

            '***********************************************************************

            For i = 0 To Me.MyWaler.l.GetUpperBound(0) - 1
                ' Each waler interval [l(i), l(i+1)] goes to the first element whose range holds
                ' it. Positions are rounded to 5 decimals so that points lying on a node compare
                ' as equal. Loads are negated to match the FEM sign convention.
                For N = 1 To L3.Count - 1
                    If Math.Round(MyWaler.l(i), 5) >= Math.Round(L3(N - 1), 5) And Math.Round(MyWaler.l(i + 1), 5) <= Math.Round(L3(N), 5) Then
                        fem.elementlist(N - 1).inputDistributedLoad(MyWaler.l(i) - L3(N - 1), MyWaler.l(i + 1) - L3(N - 1), -Me.MyWaler.RES(MyN).wi(i), -Me.MyWaler.RES(MyN).wj(i + 1))
                        Exit For
                    ElseIf Math.Round(MyWaler.l(i), 5) >= Math.Round(L3(N - 1), 5) And Math.Round(MyWaler.l(i), 5) < Math.Round(L3(N), 5) And Math.Round(MyWaler.l(i + 1), 5) > Math.Round(L3(N), 5) Then
                        ' When the interval crosses node L3(N), the load is split at that node,
                        ' and wx is the linearly interpolated intensity there. For example, l = 3
                        ' to 5 with a node at 4, wi = 10 and wj = 20 gives wx = 15. Element N-1
                        ' then takes 10→15 and element N takes 15→20.
                        Dim wx = Me.MyWaler.RES(MyN).wi(i) + (Me.MyWaler.RES(MyN).wj(i + 1) - Me.MyWaler.RES(MyN).wi(i)) * (L3(N) - MyWaler.l(i)) / (MyWaler.l(i + 1) - MyWaler.l(i))
                        fem.elementlist(N - 1).inputDistributedLoad(MyWaler.l(i) - L3(N - 1), L3(N) - L3(N - 1), -Me.MyWaler.RES(MyN).wi(i), -wx)
                        Try
                            ' The remainder goes entirely onto the next element, starting at its
                            ' left end. Any exception, such as when no element exists past the
                            ' last node, is swallowed and that part of the load is not applied.
                            fem.elementlist(N).inputDistributedLoad(0, MyWaler.l(i + 1) - L3(N), -wx, -Me.MyWaler.RES(MyN).wj(i + 1))
                        Catch ex As Exception
                        End Try
                        Exit For
                    End If
                Next N
            Next i

            For i = 0 To Me.MyWaler.l.GetUpperBound(0)
                For N = 1 To L3.Count - 1

                    ' Point loads use closed ranges, so a load lying exactly on an interior node
                    ' is applied at the end of the element to its left. Zero loads are skipped.
                    If MyWaler.l(i) >= L3(N - 1) And MyWaler.l(i) <= L3(N) Then
                        If MyWaler.RES(MyN).QL(i) <> 0 Then
                            fem.elementlist(N - 1).inputPointLoad(MyWaler.l(i) - L3(N - 1), -Me.MyWaler.RES(MyN).QL(i))
                        End If
                        Exit For
                    End If
                Next N
            Next i

            '*************************************************************************
            If fem.solve Then
                Dim convDX As Single = p3.GeneralInfo.ConvDX

                For i = 0 To Last_wj.GetUpperBound(0)
                    For N = 1 To L3.Count - 1
                        If MyWaler.l(i) > L3(N - 1) And MyWaler.l(i) < L3(N) Then
                            ' Row 2 of the returned array is taken as shear and row 3 as moment.
                            ' Deflections are divided by ConvDX to convert units.
                            Dim helem As Single(,) = fem.elementlist(N - 1).GetNQMi(MyWaler.l(i) - L3(N - 1))
                            MyWaler.RES(MyN).VI(i) = helem(2, 1)
                            Dim helemJ As Single(,) = fem.elementlist(N - 1).GetNQM(MyWaler.l(i) - L3(N - 1))
                            MyWaler.RES(MyN).VJ(i) = helemJ(2, 1)
                            MyWaler.RES(MyN).MI(i) = helem(3, 1)
                            MyWaler.RES(MyN).MJ(i) = helem(3, 1)
                            MyWaler.RES(MyN).DYI(i) = fem.elementlist(N - 1).GetU(MyWaler.l(i) - L3(N - 1)) / (convDX)
                            MyWaler.RES(MyN).DYJ(i) = MyWaler.RES(MyN).DYI(i)

                        ElseIf MyWaler.l(i) = L3(N - 1) Then ' For J result of the beam element
                            ' At the element's start, J values are sampled a small distance
                            ' (0.0001) inside the element, so that the result belongs to the
                            ' element to the right of the node.
                            Dim helem As Single(,) = fem.elementlist(N - 1).GetNQM(0.0001)
                            MyWaler.RES(MyN).VJ(i) = helem(2, 1)
                            MyWaler.RES(MyN).MJ(i) = helem(3, 1)
                            MyWaler.RES(MyN).DYJ(i) = fem.elementlist(N - 1).GetU(0.0001) / (convDX)
                        End If

                        If MyWaler.l(i) = L3(N) Then
                            ' At the element's end, shear and moment are sampled at 0.9999 of the
                            ' position, just left of the node. The deflection is read at the node
                            ' itself.
                            Dim helem As Single(,) = fem.elementlist(N - 1).GetNQM(0.9999 * (MyWaler.l(i) - L3(N - 1)))
                            MyWaler.RES(MyN).VI(i) = helem(2, 1)
                            MyWaler.RES(MyN).MI(i) = helem(3, 1)
                            MyWaler.RES(MyN).DYI(i) = fem.elementlist(N - 1).GetU(MyWaler.l(i) - L3(N - 1)) / (convDX)
                        End If
                    Next N
                Next i

                ' One reaction is passed per fixity entry, so MyPassLoad has MyFixtyList.Count
                ' elements. Any extra corner-pin nodes do not add entries.
                N_Reduced = MyFixtyList.Count - 1
                Dim MyPassLoad As Double()
                ReDim MyPassLoad(N_Reduced)
                Dim Res As Single(,)
                Res = fem.ReturnReactions()
                For i = 0 To N_Reduced
                    ' Reaction rows run per fixed Ux, Uy in node order, so row 2*i+2 is the Uy of
                    ' the i-th restrained node in L3, whether or not a corner pin was inserted.
                    MyPassLoad(i) = Res(2 * i + 2, 1)
                Next i
                ' The reactions are first adjusted to the horizontal and then distributed to the
                ' struts and anchors. The order matters, because PassLoadToSupportsNew receives
                ' the adjusted array.
                Me.AdjustReactionsToHorizontal(MyPassLoad, p3.DesignSections, p3.WallPerimeters, p3.WaleSections)
                Me.PassLoadToSupportsNew(MyN, MyFixtyList, p3.Struts3D, MyPassLoad, p3.Anchors3D, p3, False)
            Else
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical)
            End If

        End Sub

        ''' <summary>
        ''' Returns how far the start corner pin lies from the segment start. Type 1 gives half the
        ''' plan width, type 2 gives the full width, and any other type gives 0. It reads
        ''' StartWalerIndex of the instance it is called on, and the plan width comes from that
        ''' segment's wale type.
        ''' </summary>
        Private Function ReturnCornerPointPinDistanceFromStart(ByRef MyStartFixPointType As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim PlanWalerWidth As Double
            Dim WalerTypeIndex As Integer
            'Find Plan Width
            WalerTypeIndex = P3.WaleSegments(StartWalerIndex).WL_Index
            PlanWalerWidth = P3.WaleSegments(StartWalerIndex).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WalerTypeIndex, P3, True)

            Dim MyDistance As Double
            Select Case MyStartFixPointType
                Case 1 'Corner Pin
                    MyDistance = PlanWalerWidth / 2
                Case 2 'Start and end points
                    MyDistance = PlanWalerWidth
            End Select
            Return MyDistance
        End Function

        ''' <summary>
        ''' Returns the end corner pin position measured from the start of BaseWaleSeg, taken as its
        ''' length minus half or all of the plan width. For example, a length of 10 and a width of
        ''' 0.6 give 9.7 for type 1 and 9.4 for type 2. Any other type gives 0.
        ''' </summary>
        Public Function ReturnCornerPointPinDistanceEndFromStart(ByRef MyEndFixPointType As Integer, ByRef BaseWaleSeg As WaleSegment, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExt As Boolean) As Double
            Dim PlanWalerWidth As Double
            Dim WalerTypeIndex As Integer
            'Find Plan Width
            WalerTypeIndex = P3.WaleSegments(EndWalerIndex).WL_Index
            PlanWalerWidth = P3.WaleSegments(EndWalerIndex).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WalerTypeIndex, P3, True)
            Dim MyLsegment As Double = BaseWaleSeg.ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            Dim MyDistance As Double
            Select Case MyEndFixPointType
                Case 1 'Corner Pin
                    MyDistance = MyLsegment - PlanWalerWidth / 2
                Case 2 'Start and end points
                    MyDistance = MyLsegment - PlanWalerWidth
            End Select
            Return MyDistance
        End Function

        ''' <summary>
        ''' Adds to Mtop the moment about point iSP of the loads from i0 up to iSP. Each trapezoid
        ''' is split into a rectangle wj(i) with its arm at mid-segment and a triangle of height
        ''' wi(i+1)-wj(i) with its arm 2/3 along the segment. Point loads QL(i) use their full
        ''' distance. For example, one segment from 0 to 2 with w = 3 adds 6.
        ''' </summary>
        Public Function Mtop_about_i(iSP As Integer, i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer) As Double
            Dim N As Integer
            N = wi.GetUpperBound(0)
            Dim i As Integer
            Dim Ldistance As Double
            Mtop_about_i = Mtop

            For i = i0 To iSP - 1
                Dim Ltrapez As Double
                Dim DF As Double
                Ldistance = Me.MyWaler.l(iSP) - Me.MyWaler.l(i)
                Ltrapez = Me.MyWaler.l(i + 1) - Me.MyWaler.l(i)
                DF = Ltrapez * wj(i) * (Ldistance - Ltrapez / 2) + 0.5 * (wi(i + 1) - wj(i)) * Ltrapez * (Ldistance - 2 * Ltrapez / 3)
                Mtop_about_i = Mtop_about_i + DF
                Mtop_about_i = Mtop_about_i + QL(i) * Ldistance
            Next i

        End Function

        ''' <summary>
        ''' This is the mirror of Mtop_about_i for the segments from iSP to i0-1, with arms measured
        ''' to the far end l(i+1). The triangle arm is therefore Ldistance - Ltrapez/3, and the
        ''' point load at l(i) gets the arm l(i)-l(iSP).
        ''' </summary>
        Public Function Mbot_about_i(iSP As Integer, i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer) As Double
            Dim N As Integer
            N = wi.GetUpperBound(0)
            Dim i As Integer
            Dim Ldistance As Double
            Mbot_about_i = Mtop
            For i = iSP To i0 - 1
                Dim Ltrapez As Double
                Dim DF As Double
                Ldistance = Me.MyWaler.l(i + 1) - Me.MyWaler.l(iSP)
                Ltrapez = Me.MyWaler.l(i + 1) - Me.MyWaler.l(i)
                DF = Ltrapez * wj(i) * (Ldistance - Ltrapez / 2) + 0.5 * (wi(i + 1) - wj(i)) * Ltrapez * (Ldistance - Ltrapez / 3)
                Mbot_about_i = Mbot_about_i + DF
                Mbot_about_i = Mbot_about_i + QL(i) * (Ldistance - Ltrapez)
            Next i
        End Function

        ''' <summary>
        ''' Computes the fixed-end moment at nStart as the integral of w(x)·x(L-x)²/L² over the
        ''' span. The constant part y1 uses the antiderivative x²/2 - 2x³/(3L) + x⁴/(4L²). The
        ''' linear rise y2·(x-x1) uses x³/3 - 2x⁴/(4L) + x⁵/(5L²) minus x1 times the first. W2(i-1)
        ''' is the intensity at the left of an interval and W1(i) at its right.
        ''' </summary>
        Private Function FX_M1N(MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, nStart As Integer, nFinish As Integer) As Double
            ' CASE WHERE INTERNAL AXIS IS WITHIN SEGMENT
            Dim i As Double, y1 As Double, y2 As Double, x1 As Double, x2 As Double, dX As Double, LTot As Double
            FX_M1N = 0 : Dim FX_M1N_w1t1 As Double = 0
            Dim Lstart As Double = MyWaler.l(nFinish) - MyWaler.l(nStart)
            If Lstart > 0 Then
                For i = nStart + 1 To nFinish
                    x1 = MyWaler.l(i - 1) - MyWaler.l(nStart)
                    x2 = MyWaler.l(i) - MyWaler.l(nStart)
                    dX = x2 - x1
                    If dX > 0 Then
                        ' Calculate y1, y2, LTot for trapez overlap
                        y1 = W2(i - 1)
                        ' Each term is the antiderivative at x2 minus the one at x1, so only the
                        ' part of the shape-function integral over [x1, x2] is added.
                        LTot = x2 * x2 / 2 - 2 * x2 * x2 * x2 / (3 * Lstart) + x2 * x2 * x2 * x2 / (4 * Lstart * Lstart)
                        FX_M1N = FX_M1N - y1 * (LTot - (x1 ^ 2 / 2 - 2 * x1 ^ 3 / (3 * Lstart) + x1 ^ 4 / (4 * Lstart * Lstart)))
                        ' Calculate y2 for triang & rect overlap
                        y2 = (W1(i) - W2(i - 1)) / dX
                        ' calculate moments arms for triang and rect overlap
                        LTot = x2 ^ 3 / 3 - 2 * x2 ^ 4 / (4 * Lstart) + x2 ^ 5 / (5 * Lstart * Lstart)
                        FX_M1N_w1t1 = FX_M1N_w1t1 - (y2 * LTot - y2 * (x1 ^ 3 / 3 - 2 * x1 ^ 4 / (4 * Lstart) + x1 ^ 5 / (5 * Lstart * Lstart)) - (y2 * (x1 * (x2 ^ 2 / 2 - 2 * x2 ^ 3 / (3 * Lstart) + x2 ^ 4 / (4 * Lstart * Lstart))) - y2 * (x1 * (x1 ^ 2 / 2 - 2 * x1 ^ 3 / (3 * Lstart) + x1 ^ 4 / (4 * Lstart * Lstart)))))
                    End If
                    '
                    ' CALCULATE QL EFFECT ON M1 at j
                    '
                    ' length from i - LOAD ARM
                    Dim aval = x2 / Lstart
                    ' A point load P at x2 adds P·x2·(L-x2)²/L², the standard fixed-end moment
                    ' P·a·b²/L² written with ratios. The load at nStart is not in the loop, and
                    ' the one at nFinish adds 0 because b = 0.
                    Dim bval = (Lstart - x2) / Lstart
                    LTot = (QL(i) * aval * bval * bval * Lstart)
                    FX_M1N = FX_M1N - LTot
                Next
            End If

            FX_M1N = FX_M1N + FX_M1N_w1t1
        End Function

        ''' <summary>
        ''' Computes the companion fixed-end moment at nFinish as the integral of w(x)·x²(L-x)/L².
        ''' The constant part uses (L·x³/3 - x⁴/4)/L². The linear part expands (x-x1)(Lx² - x³) into
        ''' (L+x1)x⁴/4 - x⁵/5 - x1·L·x³/3.
        ''' </summary>
        Private Function FX_M2N(MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, nStart As Integer, nFinish As Integer) As Double
            ' CASE WHERE INTERNAL AXIS IS WITHIN SEGMENT
            Dim i As Double, y1 As Double, y2 As Double, x1 As Double, x2 As Double, dX As Double, LTot As Double
            FX_M2N = 0 : Dim FX_M2N_w1t1 As Double = 0
            Dim Lstart As Double = MyWaler.l(nFinish) - MyWaler.l(nStart)
            If Lstart > 0 Then
                For i = nStart + 1 To nFinish
                    x1 = MyWaler.l(i - 1) - MyWaler.l(nStart)
                    x2 = MyWaler.l(i) - MyWaler.l(nStart)
                    dX = x2 - x1
                    If dX > 0 Then
                        ' Calculate y1, y2, LTot for trapez overlap
                        y1 = W2(i - 1)
                        LTot = y1 * (Lstart * x2 ^ 3 / 3 - x2 ^ 4 / 4) / (Lstart * Lstart)
                        FX_M2N = FX_M2N - (LTot - y1 * (Lstart * x1 ^ 3 / 3 - x1 ^ 4 / 4) / (Lstart * Lstart))
                        ' Calculate y2 for triang & rect overlap
                        y2 = (W1(i) - W2(i - 1)) / dX
                        ' calculate moments arms for triang and rect overlap
                        LTot = y2 / (Lstart * Lstart) * (-x2 ^ 5 / 5 + (Lstart + x1) * x2 ^ 4 / 4 - x1 * Lstart * x2 ^ 3 / 3)
                        FX_M2N_w1t1 = FX_M2N_w1t1 + (LTot - y2 / (Lstart * Lstart) * (-x1 ^ 5 / 5 + (Lstart + x1) * x1 ^ 4 / 4 - x1 * Lstart * x1 ^ 3 / 3))
                    End If
                    '
                    ' CALCULATE QL EFFECT ON M1 at j
                    '
                    ' length from i - LOAD ARM
                    Dim aval = x2 / Lstart
                    Dim bval = (Lstart - x2) / Lstart
                    ' A point load contributes P·x2²(L-x2)/L², i.e. P·a²·b/L².
                    LTot = QL(i) * aval * aval * bval * Lstart
                    FX_M2N = FX_M2N - LTot
                Next
            End If

            ' The sum of the constant and point terms was built with a minus sign, so it is
            ' negated here. The final value therefore has the opposite sign convention to FX_M1N.
            FX_M2N = -FX_M2N + FX_M2N_w1t1
        End Function

        ''' <summary>
        ''' Gives the far-end fixed-end moment using wj(i) and wi(i+1) as the intensities at the two
        ''' ends of each interval. M first holds the slope and is then reused for the integral of
        ''' (b0 + M(x-x0))·x²(L-x)/L² over [x0, x]. Zero-length intervals add nothing.
        ''' </summary>
        Private Function FX_M2(MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, nFinish As Integer) As Double
            Dim i As Integer, L As Double, M As Double, x As Double, b0 As Double, b1 As Double, LTot As Double, x0 As Double
            FX_M2 = 0 : Dim FX_M2t1 As Double = 0
            L = MyWaler.l(nFinish) - MyWaler.l(nStart)
            For i = nStart To nFinish - 1
                x0 = MyWaler.l(i) - MyWaler.l(nStart)
                x = MyWaler.l(i + 1) - MyWaler.l(nStart)
                b0 = wj(i)
                b1 = wi(i + 1)

                Try
                    If x = x0 Then
                        M = 0
                    Else
                        M = (b1 - b0) / (x - x0)
                        ' Expanding (b0 - M·x0 + M·x)(L·x² - x³) and integrating gives these x³,
                        ' x⁴ and x⁵ coefficients.
                        LTot = (-M / 5 * (x ^ 5 - x0 ^ 5) + (L * M + M * x0 - b0) / 4 * (x ^ 4 - x0 ^ 4) + (b0 * L - L * M * x0) / 3 * (x ^ 3 - x0 ^ 3))
                        LTot = LTot / L ^ 2
                        M = LTot
                    End If

                Catch ex As Exception
                    M = 0
                End Try

                FX_M2 = FX_M2 + M
            Next i

            '
            ' CALCULATE QL EFFECT ON M1 at j
            '
            FX_M2t1 = 0
            For i = nStart To nFinish - 1
                x0 = MyWaler.l(i + 1) - MyWaler.l(nStart)
                M = L - x0
                ' QL(i+1) at distance x0 adds P·x0²(L-x0)/L², so QL(nStart) is never included.
                FX_M2t1 = FX_M2t1 + QL(i + 1) * M * x0 * x0 / L ^ 2
            Next i
            FX_M2 = FX_M2 + FX_M2t1
        End Function

        ''' <summary>
        ''' Gives the near-end fixed-end moment. Interval positions are mirrored (measured back from
        ''' nFinish) before each trapezoid is passed to FX_M_TRAPEZOID_RIGHT, and the total is
        ''' negated at the end.
        ''' </summary>
        Private Function FX_M1(MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer) As Double
            Dim i As Integer, L As Double, M As Double, x As Double, b0 As Double, b1 As Double, LTot As Double
            FX_M1 = 0
            Dim x1 As Double, x2 As Double
            Dim FX_M1_t2 As Double = 0

            'Compute end moments of the trapezoid
            Dim i1 As Integer
            Dim W1 As Double
            Dim W2 As Double
            Dim dX As Double

            L = MyWaler.l(nFinish) - MyWaler.l(nStart)
            For i = nStart To nFinish - 1
                x1 = L - (MyWaler.l(i) - MyWaler.l(nStart))
                x2 = L - (MyWaler.l(i + 1) - MyWaler.l(nStart))
                W1 = wj(i)
                W2 = wi(i + 1)
                Try
                    If x2 = x1 Then
                        M = 0
                    Else
                        M = MOD_DeepCalculator.FX_M_TRAPEZOID_RIGHT(W1, W2, x1, x2, 0, L)
                    End If

                Catch ex As Exception
                    M = 0
                End Try

                FX_M1 = FX_M1 + M
            Next i

            '
            ' CALCULATE QL EFFECT ON M1 at j
            '
            FX_M1_t2 = 0
            For i = nStart To nFinish - 1
                x = MyWaler.l(i + 1) - MyWaler.l(nStart)
                M = L - x
                ' A point load at x adds P·(L-x)²·x/L², i.e. P·a·b²/L², before the final sign
                ' change.
                FX_M1_t2 = FX_M1_t2 + QL(i + 1) * M * M * x / L ^ 2
            Next i

            FX_M1 = FX_M1 + FX_M1_t2
            FX_M1 = -FX_M1
        End Function

        ''' <summary>
        ''' Works like Mtop_about_i but takes positions from L1 rather than MyWaler.l. Segment
        ''' lengths use an absolute value, while arms L1(iSP)-L1(i) keep their sign.
        ''' </summary>
        Private Function Mleft_about_i(iSP As Integer, i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByRef L1() As Double) As Double
            Dim N As Integer
            N = wi.GetUpperBound(0)
            Dim i As Integer
            Dim Ldistance As Double
            Mleft_about_i = Mtop
            For i = i0 To iSP - 1
                Dim Ltrapez As Double
                Dim DF As Double

                Ldistance = L1(iSP) - L1(i)
                Ltrapez = Math.Abs(L1(i) - L1(i + 1))
                DF = Ltrapez * wj(i) * (Ldistance - Ltrapez / 2) + 0.5 * (wi(i + 1) - wj(i)) * Ltrapez * (Ldistance - 2 * Ltrapez / 3)
                Mleft_about_i = Mleft_about_i + DF
                Mleft_about_i = Mleft_about_i + QL(i) * Ldistance
            Next i
        End Function

        ''' <summary>
        ''' Sums the moments of segments iSP to i0-1 about iSP using the signed arms L1(iSP)-L1(i).
        ''' The sign of each contribution therefore follows the direction of L1.
        ''' </summary>
        Private Function Mright_about_i(iSP As Integer, i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByRef L1() As Double) As Double
            Dim N As Integer
            N = wi.GetUpperBound(0)
            Dim i As Integer
            Dim Ldistance As Double
            Mright_about_i = Mtop
            For i = iSP To i0 - 1
                Dim Ltrapez As Double
                Dim DF As Double
                Ldistance = L1(iSP) - L1(i)
                Ltrapez = Math.Abs(L1(i) - L1(i + 1))
                DF = wj(i) * Ltrapez * (Ldistance - Ltrapez / 2) + (wi(i + 1) - wj(i)) * Ltrapez / 2 * (Ldistance - 2 * Ltrapez / 3)
                Mright_about_i = Mright_about_i + DF
                Mright_about_i = Mright_about_i + QL(i) * Ldistance
            Next i

        End Function

        ''' <summary>
        ''' Builds the shear along the waler. Vi(i) is taken just before point i and Vj(i) just
        ''' after it. Each step adds the trapezoid load area between points, then the point load
        ''' QL(i) and FX(i). For example, L = {0, 2}, wj(0) = 1 and wi(1) = 3 give Vi(1) = 4. The
        ''' function returns the final Vj.
        ''' </summary>
        Private Function Place_Shear(MyN As Integer, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef FX() As Double, ByRef L() As Double) As Double
            Dim Nmax As Integer
            Dim i As Integer
            Nmax = L.GetUpperBound(0)

            Vi(0) = 0
            Vj(0) = QL(0) + FX(0)
            For i = 1 To Nmax

                Vi(i) = Vj(i - 1) + (wi(i) + wj(i - 1)) * (L(i) - L(i - 1)) / 2
                Vj(i) = Vi(i) + QL(i) + FX(i)
            Next i
            Place_Shear = Vj(Nmax)
        End Function

        ''' <summary>
        ''' Integrates the shear to get moments, starting from 0. Each step subtracts the rectangle
        ''' and triangle load moments and Vj(i-1)·dx, and then the whole array is negated. With the
        ''' numbers from Place_Shear, dx = 2 gives M1(1) = 2 + 4/3 ≈ 3.33. The function returns the
        ''' last moment.
        ''' </summary>
        Private Function Place_Moment(MyN As Integer, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef L() As Double)
            Dim Nmax As Integer
            Dim i As Integer
            Nmax = L.GetUpperBound(0)

            Dim dX As Double
            M1(0) = 0
            For i = 1 To Nmax
                dX = L(i) - L(i - 1)
                M1(i) = M1(i - 1) - 0.5 * wj(i - 1) * dX ^ 2 - ((wi(i) - wj(i - 1)) * dX ^ 2) / 6 - Vj(i - 1) * dX
            Next

            For i = 0 To Nmax
                M1(i) = -M1(i)
            Next

            Place_Moment = M1(Nmax)
        End Function

        ''' <summary>
        ''' Shifts M1 over iST to iFN so that the ends match the given fixed-end moments. First a
        ''' constant offset makes M1(iST) = -FEMtop. Then a linear correction, weighted 0 at iST and
        ''' 1 at iFN, makes M1(iFN) = FEMbot while leaving iST unchanged.
        ''' </summary>
        Private Sub Recorrect_Fixed_FEM_M(ByRef M1() As Double, ByRef iST As Integer, ByRef iFN As Integer, ByRef FEMtop As Double, ByRef FEMbot As Double)
            Dim MoffA As Double
            MoffA = -FEMtop - M1(iST)
            Dim i As Integer
            For i = iST To iFN
                M1(i) = M1(i) + MoffA
            Next i
            Dim MoffB As Double
            MoffB = FEMbot - M1(iFN)
            For i = iFN To iST Step -1
                M1(i) = M1(i) + MoffB * (MyWaler.l(iST) - MyWaler.l(i)) / (MyWaler.l(iST) - MyWaler.l(iFN))
            Next i
        End Sub

        ''' <summary>
        ''' Without an extension, Loffset is 0 and the index is 0. With one, Loffset is the plan
        ''' distance between the extended and non-extended start nodes, and the returned index is
        ''' the waler point at that distance, clamped to at least 0. Loffset is an output.
        ''' </summary>
        Public Function PositionIndexStartPoint(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByVal OptConsiderWalerExt As Boolean, ByRef Loffset As Double) As Integer
            Dim MyStartN, MyEndN As List(Of NODE)
            If OptConsiderWalerExt = False Then
                Loffset = 0.0
                Return 0
            Else
                MyEndN = GetStartEndNodes(NN, NV, WP, WLS, False)
                MyStartN = GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerExt)
                Loffset = Mod_Math.Node_DistancePlan(MyStartN(0), MyEndN(0))
                Return Math.Max(Find_iAtX(Loffset), 0)
            End If
        End Function

        ''' <summary>
        ''' Without an extension, returns the last waler index. With one, uses the plan distance
        ''' from the extended start node to the non-extended end node to find the index, clamped to
        ''' at least 0.
        ''' </summary>
        Public Function PositionIndexENDPoint(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByVal OptConsiderWalerExt As Boolean) As Integer
            Dim MyEndN As List(Of NODE)
            Dim MyPlanDistance As Double
            Dim MyStartN As List(Of NODE)
            If OptConsiderWalerExt = False Then
                Return Me.MyWaler.x.GetUpperBound(0)
            Else
                MyEndN = GetStartEndNodes(NN, NV, WP, WLS, False)
                MyStartN = GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerExt)
                MyPlanDistance = Mod_Math.Node_DistancePlan(MyStartN(0), MyEndN(1))
                Return Math.Max(Find_iAtX(MyPlanDistance), 0)
            End If
        End Function

    End Class

End Module
