' Builds and refines the station grid of a waler segment before it is analysed, and holds its
' result containers. AnalyzeWalerAllStages and ResetForFEM run the same order: ResetNodes picks a
' node count from the plan length, ResetResults sizes the coordinate arrays,
' PassCoordinatesToPoints spaces stations evenly, and the refine methods add or move stations at
' supports, joints and single wall items. nNodes is then read back from the final station array so
' that the per-stage results match the refined grid. The x, y and l arrays of MyWaler are shared
' state that every step reads and resizes.
Option Strict Off
Option Explicit On

Imports ZedGraph
Imports HelixPile.Mod_Math


Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        ''' <summary>
        ''' Returns 90 minus an angle in the same unit as the source angle, starting from 90. A
        ''' custom angle wins, e.g. CustomAngle 30 gives 60. Otherwise only a steel section (both
        ''' type codes 0) changes it: with Auto_Angle it takes the angle of support SP_Index in the
        ''' design section of the wall perimeter, when that support's type is 0, else it uses the
        ''' section's Beta. Any exception during the support lookup is swallowed, so the result
        ''' stays 90.
        ''' </summary>
        Public Function Return_WalerSectionAngle(ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter),
                                                 ByRef WSEC As List(Of WaleSection)) As Double
            Dim alfa As Double
            alfa = 90
            Dim iWS As Integer
            Dim iSP As Integer
            Dim iWP As Integer

            If UseCustomAngle Then
                alfa = 90 - Me.CustomAngle
                Return alfa
            Else
                iWS = Me.WL_Index
                iSP = Me.SP_Index
                If Me.UseWallSegment = False Then
                    ' When WP_Index is negative, iWP keeps its default of 0 and the first wall
                    ' perimeter is used.
                    If Me.WP_Index >= 0 Then iWP = Me.WP_Index
                    If Me.WalerSectionType = 0 Then
                        If WSEC(iWS).Type = 0 Then 'Steel Section
                            If WSEC(iWS).Auto_Angle Then
                                Try
                                    If DS(WP(iWP).DS_Index).Supports(iSP).Type = 0 Then
                                        alfa = 90 - DS(WP(iWP).DS_Index).Supports(iSP).Angle
                                    End If
                                Catch ex As Exception

                                End Try
                            Else
                                alfa = 90 - WSEC(iWS).Beta
                            End If
                        End If
                    End If
                Else
                    iWP = Me.WP_Index
                    If Me.WalerSectionType = 0 Then
                        If WSEC(iWS).Type = 0 Then 'Steel Section
                            If WSEC(iWS).Auto_Angle Then
                                Try
                                    If DS(WP(iWP).DS_Index).Supports(iSP).Type = 0 Then
                                        alfa = 90 - DS(WP(iWP).DS_Index).Supports(iSP).Angle
                                    End If
                                Catch ex As Exception

                                End Try
                            Else
                                alfa = 90 - WSEC(iWS).Beta
                            End If
                        End If
                    End If
                End If
            End If

            Return alfa

        End Function

        ''' <summary>
        ''' Section type 0 reads the beam from the wale section list and 1 the main section of the
        ''' hydraulic wale, both at IndxSec; any other type returns Nothing.
        ''' </summary>
        Public Function Return_SteelBeam(ByRef WLS As List(Of WaleSection), ByRef HWLS As List(Of HydraulicWale), ByRef IndxSec As Integer) As MOD_SteelBeams.SteelBeam

            Select Case Me.WalerSectionType
                Case 0
                    Return WLS(IndxSec).BM
                Case 1
                    Return HWLS(IndxSec).MainSection
                Case Else
                    Return Nothing
            End Select

        End Function

        Public Sub ResetResults()

            resetBasicWalerResults(MyWaler, nNodes)

        End Sub

        ''' <summary>
        ''' ReDim to nNodes1 gives nNodes1 + 1 entries, indices 0 to nNodes1, all zero, so l(0)
        ''' starts at 0.
        ''' </summary>
        Private Sub resetBasicWalerResults(ByRef W1 As WalerBeamResults, ByRef nNodes1 As Integer)
            ReDim W1.x(nNodes1)
            ReDim W1.y(nNodes1)
            ReDim W1.l(nNodes1)
            W1.MMax = 0
            W1.Vmax = 0
            W1.Pmax = 0
            W1.Wmax = 0
            W1.QLmax = 0
        End Sub

        ''' <summary>
        ''' Makes one stage result per entry of IsActive, each sized by nNodes, so nNodes must
        ''' already match the refined grid.
        ''' </summary>
        Private Sub ResetWalerBeamStageResults()
            Dim ie As Integer
            Dim i As Integer
            ie = Me.IsActive.GetUpperBound(0)
            ReDim MyWaler.RES(ie)
            For i = 0 To ie
                ResetWalerBeamStageResults(MyWaler.RES(i), nNodes)
            Next
        End Sub

        ''' <summary>
        ''' Every per-node array gets indices 0 to n, and each node gets a new MyXML_Result so no
        ''' stage shares result objects.
        ''' </summary>
        Public Sub ResetWalerBeamStageResults(ByRef W As WalerBeamStageResults, ByRef n As Integer)
            W.Mmax = 0
            W.Pmax = 0
            W.Vmax = 0
            W.Wmax = 0
            ReDim W.DYI(n)
            ReDim W.DYJ(n)
            ReDim W.MI(n)
            ReDim W.MJ(n)
            ReDim W.PI(n)
            ReDim W.PJ(n)
            ReDim W.QL(n)
            ReDim W.VI(n)
            ReDim W.VJ(n)
            ReDim W.VYI(n)
            ReDim W.VYJ(n)
            ReDim W.wi(n)
            ReDim W.wj(n)
            ReDim W.McapL(n)
            ReDim W.McapR(n)
            ReDim W.VcapL(n)
            ReDim W.VcapR(n)
            ReDim W.StressCheck(n)
            ReDim W.StressCheckM(n)
            ReDim W.StressCheckV(n)
            ReDim W.MyXML(n)
            ReDim W.Lux(n)
            ReDim W.Luy(n)
            ReDim W.Lub(n)
            ReDim W.FS(n)
            Dim i As Integer
            For i = 0 To n
                W.MyXML(i) = New MyXML_Result
            Next
        End Sub

        ''' <summary>
        ''' Clears only the stress checks and refills MyXML without resizing it, so MyXML must
        ''' already hold at least n + 1 entries.
        ''' </summary>
        Public Sub ResetWalerBeamStressChecks(ByRef W As WalerBeamStageResults, ByRef n As Integer)
            ReDim W.StressCheck(n)
            ReDim W.StressCheckM(n)
            ReDim W.StressCheckV(n)
            Dim i As Integer
            For i = 0 To n
                W.MyXML(i) = New MyXML_Result
            Next
        End Sub

        ''' <summary>
        ''' The node bound is read from MyWaler.x, and RES must already have one entry per IsActive
        ''' entry.
        ''' </summary>
        Public Sub ResetWalerBeamAxialStageResults()
            Dim ie As Integer
            Dim i As Integer
            Dim nn As Integer
            ie = Me.IsActive.GetUpperBound(0)
            nn = Me.MyWaler.x.GetUpperBound(0)
            For i = 0 To ie
                ResetWalerBeamAxialStageResults(MyWaler.RES(i), nn)
            Next
        End Sub

        Public Sub ResetWalerBeamAxialStageResults(ByRef W As WalerBeamStageResults, ByRef n As Integer)
            ReDim W.PI(n)
            ReDim W.PJ(n)
            W.Pmax = 0
        End Sub

        ''' <summary>
        ''' A Nothing array is left as it is; otherwise each stage is cleared with the same node
        ''' bound n.
        ''' </summary>
        Public Sub ResetWalerBeamStressChecks(ByRef W() As WalerBeamStageResults, ByRef n As Integer)
            Dim ie As Integer
            Dim i As Integer
            If W Is Nothing Then Exit Sub
            ie = W.GetUpperBound(0)
            For i = 0 To ie
                ResetWalerBeamStressChecks(W(i), n)
            Next
        End Sub

        ''' <summary>
        ''' The first and last points come from GetStartEndNodes. Nodes in between are placed
        ''' linearly, and l holds each node's straight distance from node 0. With start (0,0), end
        ''' (10,0) and n = 200, node 1 is at x = 0.05 with l = 0.05. The last node is then set to
        ''' the exact end coordinates so the division leaves no rounding drift there.
        ''' </summary>
        Private Sub PassCoordinatesToPoints(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerExt As Boolean)
            Dim n As Integer
            Dim X1 As Double
            Dim y1 As Double
            Dim x2 As Double
            Dim Y2 As Double
            n = Me.MyWaler.x.GetUpperBound(0)
            Dim NS As List(Of NODE) = GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerExt)
            X1 = NS(0).X
            y1 = NS(0).Y
            x2 = NS(1).X
            Y2 = NS(1).Y
            MyWaler.x(0) = X1
            MyWaler.y(0) = y1
            Dim i As Integer
            For i = 1 To n
                MyWaler.x(i) = X1 + i * (x2 - X1) / n
                MyWaler.y(i) = y1 + i * (Y2 - y1) / n
                MyWaler.l(i) = System.Math.Sqrt((MyWaler.x(i) - MyWaler.x(0)) ^ 2 + (MyWaler.y(i) - MyWaler.y(0)) ^ 2)
            Next

            MyWaler.x(n) = x2
            MyWaler.y(n) = Y2

        End Sub

        ''' <summary>
        ''' Straight plan distance between the start and end nodes; the extension flag decides which
        ''' end points are used.
        ''' </summary>
        Public Function ReturnLength(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), OptConsiderExtensions As Boolean) As Double
            Dim NS As List(Of NODE) = GetStartEndNodes(NN, NV, WP, WLS, OptConsiderExtensions)
            Dim X1 As Double
            Dim y1 As Double
            Dim x2 As Double
            Dim Y2 As Double

            X1 = NS(0).X
            y1 = NS(0).Y
            x2 = NS(1).X
            Y2 = NS(1).Y

            Return System.Math.Sqrt((X1 - x2) ^ 2 + (y1 - Y2) ^ 2)
        End Function
        ''' <summary>
        ''' Passes the project's node, perimeter and segment lists to the overload above.
        ''' </summary>
        Public Function ReturnLength(ByRef P3 As Project3D_Deep, OptConsiderExtensions As Boolean) As Double
            Return ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderExtensions)
        End Function

        ''' <summary>
        ''' Copies W1 into W2: the listed arrays through Array_Copy, plus the maxima and their
        ''' indices. VYI, VYJ, Lux, Luy, Lub, FS and MyXML in W2 are not touched.
        ''' </summary>
        Public Sub CopyWalerBeamStageResults(ByRef W1 As WalerBeamStageResults, ByRef W2 As WalerBeamStageResults)

            Array_Copy(W1.DYI, W2.DYI, -1)
            Array_Copy(W1.DYJ, W2.DYJ, -1)
            Array_Copy(W1.wi, W2.wi, -1)
            Array_Copy(W1.wj, W2.wj, -1)
            Array_Copy(W1.QL, W2.QL, -1)
            Array_Copy(W1.MI, W2.MI, -1)
            Array_Copy(W1.MJ, W2.MJ, -1)
            Array_Copy(W1.VI, W2.VI, -1)
            Array_Copy(W1.VJ, W2.VJ, -1)
            Array_Copy(W1.PI, W2.PI, -1)
            Array_Copy(W1.PJ, W2.PJ, -1)
            Array_Copy(W1.McapL, W2.McapL, -1)
            Array_Copy(W1.McapR, W2.McapR, -1)
            Array_Copy(W1.VcapL, W2.VcapL, -1)
            Array_Copy(W1.VcapR, W2.VcapR, -1)
            Array_Copy(W1.StressCheck, W2.StressCheck, -1)
            Array_Copy(W1.StressCheckM, W2.StressCheckM, -1)
            Array_Copy(W1.StressCheckV, W2.StressCheckV, -1)
            W2.Mmax = W1.Mmax
            W2.ImaxM = W1.ImaxM
            W2.Vmax = W1.Vmax
            W2.ImaxV = W1.ImaxV
            W2.Pmax = W1.Pmax
            W2.Wmax = W1.Wmax
            W2.StressCheckMax = W1.StressCheckMax
            W2.StressCheckMaxM = W1.StressCheckMaxM
            W2.StressCheckMaxV = W1.StressCheckMaxV

        End Sub

        ''' <summary>
        ''' Extensions count when either end has an extension type above 0, unless the waler
        ''' connects to a bracing line. The refine steps must run before nNodes is read back and the
        ''' stage results are sized, because insertions grow the arrays. Only stages flagged in
        ''' IsActive are analysed, and any exception is shown with the segment name instead of being
        ''' raised.
        ''' </summary>
        Public Sub AnalyzeWalerAllStages(ByRef DS() As DesignSection, ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)

            Try
                Dim OptConsiderWalerExt As Boolean = False
                If Me.ExtendWalerEndType > 0 Or Me.ExtendWalerStartType > 0 Then OptConsiderWalerExt = True
                If Me.ConnectToBracingLine Then OptConsiderWalerExt = False

                ResetNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.GeneralInfo, P3.WaleSegments, OptConsiderWalerExt)
                ResetResults()
                PassCoordinatesToPoints(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
                RefineCoordinatesForSupports(P3.Struts3D, P3.Anchors3D, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.HydraulicWalers, P3.WaleSegments, OptConsiderWalerExt, P3)
                RefineCoordinatesSingleWallItems(P3.WallPerimeters, P3, OptConsiderWalerExt)
                nNodes = MyWaler.l.GetUpperBound(0)
                Dim iStage As Integer
                Dim usSt As Integer
                ResetWalerBeamStageResults()
                usSt = Me.IsActive.GetUpperBound(0)

                For iStage = 0 To usSt
                    If Not Me.IsActive(iStage) Then GoTo NextStage
                    AnalyzeStage(iStage, DS, MyIndex, P3.WallPerimeters, P3, OptConsiderWalerExt)
NextStage:
                Next
            Catch ex As Exception
                MsgBox(Name & vbNewLine & ex.ToString)
            End Try

        End Sub
        Public Sub AnalyzeWalerAllStages3DFEM(ByRef P3 As Project3D_Deep, ByRef StageIsCalculated As List(Of Boolean))

        End Sub
        ''' <summary>
        ''' Runs the same grid preparation as AnalyzeWalerAllStages and sizes the stage results, but
        ''' analyses no stage.
        ''' </summary>
        Public Sub ResetForFEM(ByRef P3 As Project3D_Deep, ByRef MyIndex As Integer)
            Dim OptConsiderWalerExt As Boolean = False
            If Me.ExtendWalerEndType > 0 Or Me.ExtendWalerStartType > 0 Then OptConsiderWalerExt = True
            If Me.ConnectToBracingLine Then OptConsiderWalerExt = False

            ResetNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.GeneralInfo, P3.WaleSegments, OptConsiderWalerExt)
            ResetResults()
            PassCoordinatesToPoints(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            RefineCoordinatesForSupports(P3.Struts3D, P3.Anchors3D, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.HydraulicWalers, P3.WaleSegments, OptConsiderWalerExt, P3)
            RefineCoordinatesSingleWallItems(P3.WallPerimeters, P3, OptConsiderWalerExt)
            nNodes = MyWaler.l.GetUpperBound(0)

            ResetWalerBeamStageResults()

        End Sub

        ''' <summary>
        ''' The target spacing is 0.5, or 0.25 with StrutPositionAnalysis above 0. UnitSystem above
        ''' 1 uses 0.25 and 0.1 instead. The count is never below 200: a 150 length at 0.5 gives
        ''' 300, and a 60 length gives 120, raised to 200. With Option Strict Off the Double is
        ''' rounded into the Integer nNodes.
        ''' </summary>
        Private Sub ResetNodes(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef WLS As List(Of WaleSegment), OptConsiderWalerExtensions As Boolean)
            'Ενημερώνονται οι Κόμβοι
            Dim Wlength As Double
            Dim calcDiv As Double
            Wlength = ReturnLength(NN, NV, WP, WLS, OptConsiderWalerExtensions)

            calcDiv = 0.5
            If Me.StrutPositionAnalysis > 0 Then calcDiv = 0.25
            If MyI.UnitSystem > 1 Then
                calcDiv = 0.25
                If Me.StrutPositionAnalysis > 0 Then calcDiv = 0.1
            End If
            nNodes = System.Math.Max(200, Wlength / calcDiv)

        End Sub

        ''' <summary>
        ''' L1 is a working copy of the station lengths, kept aligned with MyWaler through every
        ''' insertion. Hydraulic wale joints are snapped first by moving existing nodes. Strut
        ''' fixity stations and extended-waler fixity stations are then collected into L3, sorted
        ''' and inserted as new nodes. Both StrutPositionAnalysis values 0 and 1 collect strut
        ''' stations the same way; other values collect none.
        ''' </summary>
        Private Sub RefineCoordinatesForSupports(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of MOD_Anchors3D.Anchor3D), ByRef MyIndex As Integer,
                                                 ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
            ByRef WP As List(Of WallPerimeter),
            ByRef HydraulicWalers As List(Of HydraulicWale),
            ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerExtensions As Boolean,
            ByRef P3 As Project3D_Deep)
            Dim iL As Integer
            Dim L1(), L3() As Double
            Dim i As Integer
            Dim TotalIs() As Integer

            iL = MyWaler.x.GetUpperBound(0)
            ReDim L1(iL)
            ' L1(0) stays 0 from the ReDim, matching l(0).
            For i = 1 To iL
                L1(i) = MyWaler.l(i)
            Next

            If Me.WalerSectionType = 1 Then
                RefineCoordinatesPThydWale(MyWaler, L1, HydraulicWalers)
            End If

            If Me.StrutPositionAnalysis = 0 Then
                If S3 IsNot Nothing Then
                    Dim WALFIX1 As New List(Of WalerFixityHelper)
                    PositionStrutArraysWalerFixitiesDontLookForActiveStage(S3, WALFIX1, MyIndex, NN, NV, WP, WLS, OptConsiderWalerExtensions, P3, -1)
                    If WALFIX1.Count > 0 Then
                        ReDim Preserve L3(WALFIX1.Count - 1)
                        ReDim Preserve TotalIs(WALFIX1.Count - 1)
                        For i = 0 To WALFIX1.Count - 1
                            L3(i) = WALFIX1(i).LS3
                        Next
                    End If
                End If
            ElseIf Me.StrutPositionAnalysis = 1 Then
                If S3 IsNot Nothing Then
                    Dim WALFIX1 As New List(Of WalerFixityHelper)
                    PositionStrutArraysWalerFixitiesDontLookForActiveStage(S3, WALFIX1, MyIndex, NN, NV, WP, WLS, OptConsiderWalerExtensions, P3, -1)
                    If WALFIX1.Count > 0 Then
                        ReDim Preserve L3(WALFIX1.Count - 1)
                        ReDim Preserve TotalIs(WALFIX1.Count - 1)
                        For i = 0 To WALFIX1.Count - 1
                            L3(i) = WALFIX1(i).LS3
                        Next
                    End If
                End If
            End If

            'Συμπληρώνουμε τα σημεία που τέμνονται από "συντηρητικά βραχύστυλα"
            Dim W3Fix As New List(Of WalerFixityHelper)
            If WLS IsNot Nothing Then
                PositionExtendedWalerArraysWalerFixities(WLS, -1, W3Fix, MyIndex, NN, NV, WP, OptConsiderWalerExtensions, P3)
                If W3Fix.Count > 0 Then
                    Dim nFix As Integer = W3Fix.Count
                    Dim iu As Integer = -1
                    ' With no strut stations, iu is -1, so L3 ends up with exactly nFix entries;
                    ' otherwise the new stations are added after the existing ones.
                    If L3 IsNot Nothing Then iu = L3.GetUpperBound(0)
                    ReDim Preserve L3(nFix + iu)
                    ReDim Preserve TotalIs(nFix + iu)
                    Dim k As Integer = iu
                    For i = 0 To nFix - 1
                        k += 1
                        L3(k) = W3Fix(i).LS3
                    Next
                End If
            End If

            If L3 IsNot Nothing Then
                Call Array_Sort(L3, False)
                For i = 0 To L3.GetUpperBound(0)
                    RefineCoordinatesPTinsertNew(MyWaler, L1, L3(i))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Moves an existing node to station L3 instead of adding one, so the node count stays the
        ''' same. Nothing happens when L3 equals a station or lies outside every interval. The new
        ''' point lies on the straight line from the first to the last node at the fraction L3 / LW.
        ''' The end nodes are never moved: the first interval moves node 1 and the last interval
        ''' moves node iu - 1.
        ''' </summary>
        Private Sub RefineCoordinatesPT(ByRef W As WalerBeamResults, ByRef L1() As Double, ByRef L3 As Double)
            Dim i As Integer
            Dim iu As Integer
            Dim CX As Double
            Dim CY As Double
            Dim LW As Double
            Dim dl1 As Double
            Dim dl2 As Double
            iu = W.x.GetUpperBound(0)
            For i = 0 To iu
                If L1(i) = L3 Then Exit Sub
            Next
            LW = L1(iu)
            CX = W.x(0) + L3 * (W.x(iu) - W.x(0)) / LW
            CY = W.y(0) + L3 * (W.y(iu) - W.y(0)) / LW
            For i = 1 To iu
                If L3 > L1(i - 1) And L3 < L1(i) Then
                    dl1 = L3 - L1(i - 1)
                    dl2 = L1(i) - L3
                    ' Inside the grid the nearer node is moved. With stations 0, 0.5, 1.0 and L3 =
                    ' 0.6, i = 2, dl1 = 0.1 and dl2 = 0.4, so node 1 moves to 0.6.
                    If i > 1 And i < iu Then
                        If dl1 <= dl2 Then
                            W.x(i - 1) = CX
                            W.y(i - 1) = CY
                            W.l(i - 1) = L3
                            L1(i - 1) = L3
                        Else
                            W.x(i) = CX
                            W.y(i) = CY
                            W.l(i) = L3
                            L1(i) = L3
                        End If
                        Exit Sub
                    ElseIf i = 1 Then
                        W.x(1) = CX
                        W.y(1) = CY
                        W.l(i) = L3
                        L1(1) = L3
                        Exit Sub
                    ElseIf i = iu Then
                        W.x(iu - 1) = CX
                        W.y(iu - 1) = CY
                        W.l(iu - 1) = L3
                        L1(iu - 1) = L3
                        Exit Sub
                    End If
                    Exit Sub
                End If
            Next

        End Sub

        ''' <summary>
        ''' Adds a node at L3 between stations i and i + 1 and interpolates its x and y inside that
        ''' interval. No node is added when L3 already equals either bound, when i is the last
        ''' index, or when L3 is 0 at the start. With stations 1.0 and 1.5 at x 1.0 and 1.5, L3 =
        ''' 1.2 gives a fraction of 0.4 and x = 1.2. L1 grows with W, so later stations see this
        ''' node.
        ''' </summary>
        Private Sub RefineCoordinatesPTinsertNew(ByRef W As WalerBeamResults, ByRef L1() As Double, ByRef L3 As Double)
            Dim i As Integer
            Dim iu As Integer
            Dim CX As Double
            Dim CY As Double
            Dim LW As Double

            i = Find_iAtL(L3, L1)
            If i < 0 Then Exit Sub

            iu = L1.GetUpperBound(0)
            If i = iu Then Exit Sub
            If i = 0 Then
                If L3 = 0 Then Exit Sub
            End If
            If L3 = L1(i) Then Exit Sub
            If L3 = L1(i + 1) Then Exit Sub
            LW = L1(i + 1) - L1(i)
            CX = W.x(i) + (W.x(i + 1) - W.x(i)) * (L3 - L1(i)) / LW
            CY = W.y(i) + (W.y(i + 1) - W.y(i)) * (L3 - L1(i)) / LW

            Call Array_InsertPoint(W.x, CX, i + 1)
            Call Array_InsertPoint(W.y, CY, i + 1)
            Call Array_InsertPoint(W.l, L3, i + 1)
            Call Array_InsertPoint(L1, L3, i + 1)

        End Sub

        ''' <summary>
        ''' Works only for hydraulic walers; each joint from getJoints on this waler's pin offset is
        ''' snapped onto the grid by RefineCoordinatesPT.
        ''' </summary>
        Private Sub RefineCoordinatesPThydWale(ByRef W As WalerBeamResults, ByRef L1() As Double, ByRef HydraulicWalers As List(Of HydraulicWale))
            Dim i As Integer
            If WalerSectionType <> 1 Then Exit Sub
            Dim Ls As New List(Of Double)
            Ls = getJoints(HydraulicWalers(WL_Index).LpinOffset, False, Nothing, Nothing)
            If Ls.Count > 0 Then
                For i = 0 To Ls.Count - 1
                    RefineCoordinatesPT(W, L1, Ls(i))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Makes sure a node sits at each single wall item of this segment at elevation Z. Mode 0
        ''' passes the type list {0, 3} and mode 1 an empty list. Mode 2 adds no nodes, and an empty
        ''' result ends the method. Other mode values collect no items, so only an extension station
        ''' can be added.
        ''' </summary>
        Private Sub RefineCoordinatesSingleWallItems(ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, OptConsiderWalerExtensions As Boolean)
            Dim L2 As New List(Of Double)
            Dim i As Integer
            Dim iPos As Integer
            Dim Li As Double

            Select Case LoadAnalysisMode
                Case 0
                    L2 = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer) From {0, 3}, P3)
                    If L2.Count = 0 Then Exit Sub
                Case 1
                    L2 = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer), P3)
                    If L2.Count = 0 Then Exit Sub
                Case 2
                    Exit Sub
            End Select

            ' If the extended start differs in plan from the wall start, the distance between them
            ' is added so the original start of the segment also becomes a node.
            If OptConsiderWalerExtensions Then
                Dim NS As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, False)
                Dim NS2 As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, True)
                If Not NodesMatchPlan(NS(0), NS2(0), True) Then
                    Li = Node_DistancePlan(NS2(0), NS(0))
                    ListAddVal(L2, Li)
                End If

            End If

            For i = 0 To L2.Count - 1
                iPos = Find_iAtX(L2(i))
                If iPos >= 0 Then
                    ' Stations are compared rounded to two decimals: when the found node lies
                    ' below the target, the insert goes one place later. A match at two decimals
                    ' counts as already present, so no node is added.
                    If Math.Round(MyWaler.l(iPos), 2) < Math.Round(L2(i), 2) Then iPos += 1
                    If Math.Round(MyWaler.l(iPos), 2) = Math.Round(L2(i), 2) Then
                        'Do nothing
                    Else
                        InsertPointOnWalerNodes(iPos, L2(i))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Interpolates x and y linearly in l between nodes iPre and iPo. At index 0 it uses the
        ''' first interval instead. dl and L0 are captured before l is resized, and x and y are read
        ''' before their own insertion, so the indices still point at the old neighbours. With l 2.0
        ''' and 2.5 at x 2.0 and 2.5, Ltemp 2.2 gives x = 2.2.
        ''' </summary>
        Private Sub InsertPointOnWalerNodes(ByRef iIns As Integer, ByRef Ltemp As Double)
            Dim iPre As Integer
            Dim iPo As Integer
            Dim dl As Double
            Dim L0 As Double

            iPre = iIns - 1
            iPo = iIns
            If iPre < 0 Then iPre = 0 : iPo = 1
            dl = MyWaler.l(iPo) - MyWaler.l(iPre)
            L0 = MyWaler.l(iPre)
            Call Array_InsertPoint(MyWaler.l, Ltemp, iIns)
            Call Array_InsertPoint(MyWaler.x, (Ltemp - L0) * (MyWaler.x(iPo) - MyWaler.x(iPre)) / dl + MyWaler.x(iPre), iIns)
            Call Array_InsertPoint(MyWaler.y, (Ltemp - L0) * (MyWaler.y(iPo) - MyWaler.y(iPre)) / dl + MyWaler.y(iPre), iIns)

        End Sub

    End Class

End Module
