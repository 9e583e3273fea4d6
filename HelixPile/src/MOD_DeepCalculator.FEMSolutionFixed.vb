' Solves one wall in one stage as a continuous beam over its active supports. It fills the
' stage-MyN columns of shear, moment and deflection in MyW.RES and MyW.dx, places support
' reactions on MySP, and sets the toe factors of safety on MyST. Supports are mapped to wall
' nodes, merged where they share a node, and sorted. Net pressures and line loads are then placed,
' and a fixity node is chosen either at the lowest surface level or at a virtual point found below
' excavation; supports beneath it are dropped. Span end moments come from fixed-end moments
' balanced by repeated moment distribution with half carry-over. Reactions combine simple-span
' shares with end-moment corrections, and the shear, moment, slope and deflection placement and
' the toe checks all read these results.
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' MyST is the With target throughout, so leading-dot members are the stage's toe-check fields.
    ''' If no support is left above the fixity node, the solve body is skipped: MyW results stay as
    ''' they were and the toe factors keep the 1000 set below.
    ''' </summary>
    Public Sub FEM_Solution_Fixed(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults,
                                  ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of MOD_Supports.Support),
                                  ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring,
                                  ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                  ByRef TempUserCode As MOD_SoilCodes.General_SoilCode,
                                  ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String,
                                  ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal FSeffectActions As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef Winst As MOD_WallResults.WallInstance,
                                  Optional ByVal FixAtBaseWMATAapproach As Boolean = False)
        ' SP_index0 is an upper bound, so -1 means no supports. It is redefined after merging,
        ' after trimming at the fixity node, and at the end as the bound of all supports active in
        ' the stage.
        Dim SP_index0 As Integer = -1
        Dim i As Integer
        Dim k As Integer
        Dim MyString As String
        MyString = ""
        '-------------------------------------------
        With MyST
            ' SupportIndex holds wall node indices of the beam's chain nodes, and IGNORE_POINT
            ' holds the matching MySP index. IGNORE_POINT is -1 for a fixity node that carries no
            ' real support.
            Dim SupportIndex(), NUM_OF_LEVELS, IGNORE_POINT(), Zero_Point As Integer
            Dim m, j, L, iteration As Integer
            Dim AID2() As Double
            Dim X(), U(), w(), p(), QL(), L0(), V(), Ldebug() As Double
            Dim SUM_FIX, DUMMY18, DUMMY2 As Double
            Dim dI, dI2, dIEX As Double
            Dim MomentAtToeByPAS, MomentAtToeByROT As Double
            Dim MomentBeforeSupport, MomentAfterSupport As Double
            Dim K_UB() As Integer
            Dim K_FIX() As Integer
            Dim INT_VI(,) As Double
            Dim Virtual_FIXPOINT As Boolean
            Dim IgnorePoint As Integer
            Dim WaterEffectUsed As Boolean
            Dim CDUMMY17(), CDUMMY18(), CDUMMY19(), CDUMMY20(), DX(), S2() As Double
            Dim S1(), S3(), B1(), B(), BO1(), BO2(), Bdummy(), Bdummy2(), MYVi(), dsp() As Double
            Dim TLS As Double
            Dim SC_Y, SC_DY As Double
            Dim tb As Double
            WaterEffectUsed = MOD_Stages.UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
            ' 1000 acts as a not-governing value. It survives when no support remains or when
            ' neither toe check is enabled, so HasFailed is never set in those cases.
            .ToeFSpas = 1000
            .ToeFSrot = 1000
            .ToeFSembed = 1000
            .ToeFS = 1000
            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform beam analysis with multiple supports for stage: " & MyST.Name)
                If FixAtBaseWMATAapproach = True Then
                    MyXML.Add_SimpleText("Analysis performed according to NORVODEX, where fixity at excavation is established.")
                Else
                    MyXML.Add_SimpleText("Analysis performed according to method by Blum, where virtual fixity point below excavation is established.")
                End If
            End If
            For k = 0 To MySP.Count - 1
                ' Supports whose Angle lies from 80 to 100 inclusive are left out of the beam. So
                ' are supports not active in stage MyN and supports attached to neither end of
                ' wall Windex.
                If (MySP(k).Angle >= 80 And MySP(k).Angle <= 100) = False Then
                    If MySP(k).IsActive(MyN) = True Then
                        If MySP(k).WallIndex = Windex Or MySP(k).WallIndexEnd = Windex Then
                            SP_index0 = SP_index0 + 1
                            ReDim Preserve SupportIndex(SP_index0)
                            ReDim Preserve IGNORE_POINT(SP_index0)
                            ' Each kept support is placed at the wall node found for its elevation
                            ' Z. Two supports can land on the same node, and the merge below
                            ' handles that.
                            SupportIndex(SP_index0) = MOD_Walls.Find_iAtEL(MyW, MySP(k).Z)
                            SC_Y = MyW.RES.EL(SupportIndex(SP_index0))
                            IGNORE_POINT(SP_index0) = k
                            MyString = MyString & k & " ," & SupportIndex(SP_index0) & vbNewLine
                        End If
                    End If
                End If
            Next k
            ' Records how many supports were collected, counted before merging and before trimming
            ' at the fixity node.
            .ToeFS_CALC_TYPE = SP_index0 + 1
            ReDim K_FIX(SP_index0)
            For k = 0 To SP_index0
                K_FIX(k) = SupportIndex(k)
            Next k
ANOTHERTRY:
            ' Removes repeated node indices from K_FIX one at a time and restarts the scan after
            ' each removal. For example, {5, 9, 5} becomes {5, 9}. An empty K_FIX has upper bound
            ' -1, so the loops do nothing.
            NUM_OF_LEVELS = K_FIX.GetUpperBound(0)
            For k = 0 To NUM_OF_LEVELS - 1
                For i = k + 1 To NUM_OF_LEVELS
                    If K_FIX(k) = K_FIX(i) Then
                        For m = i To NUM_OF_LEVELS - 1
                            K_FIX(m) = K_FIX(m + 1)
                        Next m
                        ReDim Preserve K_FIX(NUM_OF_LEVELS - 1)
                        GoTo ANOTHERTRY
                    End If
                Next i
            Next k
            NUM_OF_LEVELS = K_FIX.GetUpperBound(0)
            ReDim K_UB(NUM_OF_LEVELS)
            For k = 0 To NUM_OF_LEVELS
                K_UB(k) = -1
            Next k
            Dim N As Integer
            N = 0
            ' This runs only if the merge removed something. K_UB(k) becomes the count of extra
            ' supports at unique node k, and row k of INT_VI lists their MySP indices. For
            ' example, nodes {5, 9, 5} with MySP indices {0, 2, 4} give K_UB {1, 0}, INT_VI row 0
            ' {0, 4}, SupportIndex {5, 9} and IGNORE_POINT {0, 2}.
            If NUM_OF_LEVELS < SP_index0 Then
                For k = 0 To NUM_OF_LEVELS
                    For i = 0 To SP_index0
                        If K_FIX(k) = SupportIndex(i) Then K_UB(k) += 1
                    Next i
                Next k
                For k = 0 To NUM_OF_LEVELS
                    If K_UB(k) > N Then N = K_UB(k)
                Next k
                ReDim INT_VI(NUM_OF_LEVELS, N)
                For k = 0 To NUM_OF_LEVELS
                    j = 0
                    For i = 0 To SP_index0
                        If K_FIX(k) = SupportIndex(i) Then
                            INT_VI(k, j) = IGNORE_POINT(i)
                            j += 1
                        End If
                    Next i
                Next k
                ReDim SupportIndex(NUM_OF_LEVELS)
                ReDim IGNORE_POINT(NUM_OF_LEVELS)
                For k = 0 To NUM_OF_LEVELS
                    SupportIndex(k) = K_FIX(k)
                    IGNORE_POINT(k) = CInt(INT_VI(k, 0))
                Next k

                SP_index0 = NUM_OF_LEVELS
            End If

            ' Sorts the chain by ascending node index and moves each MySP index with its node.
            ' Consecutive entries then bound the spans whose lengths are taken as EL(i-1) minus
            ' EL(i) below.
            For k = 0 To SP_index0
                For m = k To SP_index0
                    If SupportIndex(k) > SupportIndex(m) Then
                        j = SupportIndex(k)
                        L = IGNORE_POINT(k)
                        SupportIndex(k) = SupportIndex(m)
                        IGNORE_POINT(k) = IGNORE_POINT(m)
                        SupportIndex(m) = j
                        IGNORE_POINT(m) = L
                    End If
                Next m
            Next k
            If OptRecordXML = True Then
                For m = 0 To SP_index0
                    MyXML.Add_SimpleEqual("Support elevation EL", "sp." & CStr(m + 1), CStr(Math.Round(MyW.RES.EL(SupportIndex(m)), 3)), P3.GeneralInfo.UnitL)
                Next m
            End If
            m = .SurfaceL.GetUpperBound(0)
            ' TLS is the lower of the last left-surface point and the first right-surface point,
            ' further capped by ELpass when that is in use. It drives load placement and the
            ' fixity search.
            TLS = Math.Min(.SurfaceL(m).Y, .SurfaceR(0).Y)
            If Winst.UseElPass = True Then TLS = Math.Min(TLS, Winst.ELpass)

            iteration = 0
            N = MyW.Nd
            ReDim w(N), X(N), U(N), p(N), QL(N), AID2(N), V(N), DX(N), Ldebug(N), L0(N)
            Virtual_FIXPOINT = False
            ' Line loads are built per node for stage MyN and copied into the wall's QL row, so
            ' the later shear, moment and reaction sums all read the same QL.
            Place_LineLoadQ(MyN, QL, MyW, MyST, MyGWT, MyB, TLS, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
            Mod_Math.Array_TransferSingleRowToDoubleArray(QL, MyW.QL, MyN)
            Dim undr_res As Boolean = False
            '--------------------------------\\
            If MyST.UndrainedAnalysis = 3 Then undr_res = True
            Dim WaterWaveFactorDR, WaterWaveFactorRes As Double
            Dim WaterFlowFactorDR, WaterFlowFactorRes As Double
            WaterWaveFactorRes = 1
            WaterFlowFactorRes = 1
            WaterWaveFactorDR = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
            WaterFlowFactorDR = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
            ' The resisting wave factor is the driving one capped at 1.
            WaterWaveFactorRes = Math.Min(WaterWaveFactorDR, WaterWaveFactorRes)
            WaterFlowFactorRes = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
            IgnorePoint = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)
            ' Net pressures go into w and V; the span-load sums below average V at the upper node
            ' with w at the lower node. Rounding to 4 decimals happens after the values are passed
            ' to the wall, so the stored copy is unrounded.
            Place_TotalPres(MyN, MyW, w, V, TLS, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, WaterEffectUsed, undr_res, WaterWaveFactorDR, WaterWaveFactorRes, WaterFlowFactorDR, WaterFlowFactorRes, IgnorePoint)
            Pass_WL_ToWall(MyW, MyN, w, V)
            For i = 0 To MyW.Nd
                w(i) = Math.Round(w(i), 4)
                V(i) = Math.Round(V(i), 4)
            Next i
            Dim TopFixedStartsAt As Integer = -1
            ' With the fixed-at-excavation approach, the fixity node is the node at TLS. If that
            ' gives no node, or the approach is off, Find_VirtualBaseBelowExcavation supplies the
            ' node and sets Virtual_FIXPOINT.
            If FixAtBaseWMATAapproach = True Then TopFixedStartsAt = MOD_Walls.Find_iAtEL(MyW.RES.EL, TLS)
            If TopFixedStartsAt >= 0 Then
                Virtual_FIXPOINT = False
            Else
                TopFixedStartsAt = Find_VirtualBaseBelowExcavation(MyW, MyN,
                           DR_Side, N, w, V, MyXML, OptRecordXML, Virtual_FIXPOINT, DS.ProjectInfo)
            End If
            For m = 0 To SP_index0
                ' Because SupportIndex is sorted, the first support below the fixity node cuts off
                ' it and every deeper support.
                If SupportIndex(m) > TopFixedStartsAt Then
                    SP_index0 = m - 1
                    ReDim Preserve SupportIndex(SP_index0)
                    ReDim Preserve IGNORE_POINT(SP_index0)
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Supports below excavation level are not included in analysis.")
                    End If
                    Exit For
                End If
            Next m
            If SP_index0 >= 0 Then
                ' Zero_Point is the last chain node. If the last support sits on a real fixity
                ' node above the wall bottom, iteration = 1 shortens the span loops by one.
                If SupportIndex(SP_index0) = TopFixedStartsAt Then
                    If Virtual_FIXPOINT = False Then
                        If TopFixedStartsAt < MyW.Nd Then
                            Zero_Point = SP_index0
                            iteration = 1
                        End If
                    Else
                        Zero_Point = SP_index0
                    End If
                ElseIf SupportIndex(SP_index0) < TopFixedStartsAt And Virtual_FIXPOINT = False Then
                    ' If the last support is above a real fixity node, that node is appended as an
                    ' extra chain node with IGNORE_POINT -1. SP_index0 is not increased, so loops
                    ' bounded by SP_index0 skip it.
                    Zero_Point = SP_index0 + 1
                    ReDim Preserve SupportIndex(SP_index0 + 1)
                    ReDim Preserve IGNORE_POINT(SP_index0 + 1)
                    SupportIndex(SP_index0 + 1) = TopFixedStartsAt
                    IGNORE_POINT(SP_index0 + 1) = -1
                End If
                If Virtual_FIXPOINT = True Then Zero_Point = SP_index0
                ReDim CDUMMY17(Zero_Point)
                ReDim CDUMMY18(Zero_Point)
                ReDim CDUMMY19(Zero_Point)
                ReDim CDUMMY20(Zero_Point)
                ReDim S1(Zero_Point)
                ReDim S3(Zero_Point)
                ReDim S2(SP_index0)
                ReDim B1(Zero_Point)
                ReDim B(Zero_Point)
                ReDim BO1(Zero_Point)
                ReDim BO2(Zero_Point)
                ReDim dsp(Zero_Point)
                ReDim Bdummy(Zero_Point)
                ReDim Bdummy2(Zero_Point)
                ReDim MYVi(Zero_Point)
                Dim DUMMY1s() As Double
                ReDim DUMMY1s(Zero_Point)
                For k = 0 To Zero_Point
                    DUMMY2 = MyW.RES.EL(SupportIndex(k))
                    DUMMY1s(k) = DUMMY2
                Next k
                ' S2 holds span lengths between consecutive chain nodes. For example, elevations
                ' 10, 7, 2 give S2 = {3, 5}.
                For i = 1 To Zero_Point
                    S2(i - 1) = DUMMY1s(i - 1) - DUMMY1s(i)
                Next i
                SC_DY = 1.0
                If Winst.WallIsInclined = True Then
                    ' On an inclined wall, spans are lengthened by 1 / ReturnWallInclinedCosSine.
                    ' The same SC_DY scales every segment length in the load sums below.
                    SC_DY = 1.0 / ReturnWallInclinedCosSine(Winst)
                    For i = 1 To Zero_Point
                        S2(i - 1) *= SC_DY
                    Next i
                End If
                S1(0) = 0
                S3(0) = 1
                For k = 0 To SP_index0
                    If k > 0 Then
                        ' Distribution factors use stiffness 1/L: S1 is the share to the span
                        ' above a node and S3 the share to the span below. With S2 = {3, 5}, node
                        ' 1 gets S1 = (1/3)/(1/3 + 1/5) = 0.625 and S3 = 0.375.
                        S1(k) = 1 / S2(k - 1) / (1 / S2(k - 1) + (1 / S2(k)))
                        S3(k) = 1 / S2(k) / (1 / S2(k - 1) + 1 / S2(k))
                    End If
                Next k
                For k = 0 To SP_index0
                    S1(k) = Math.Round(S1(k), 5)
                    S3(k) = Math.Round(S3(k), 5)
                    ' After rounding to 5 decimals, S3 is forced to 1 - S1 so the shares sum to 1.
                    ' For example, 0.33333 + 0.66666 makes S3 0.66667.
                    If (S3(k) + S1(k)) <> 1 Then S3(k) = 1 - S1(k)
                Next k
                ' The end nodes send all of their unbalanced moment one way. The top node (S1 = 0,
                ' S3 = 1) sends it into the span below, and the last node (S1 = 1, S3 = 0) into
                ' the span above.
                If Virtual_FIXPOINT = True Then
                    S1(SP_index0) = 1
                    S3(SP_index0) = 0
                Else
                    S1(Zero_Point) = 1
                    S3(Zero_Point) = 0
                End If
                Try
                    ' B1(0) is the moment of the loads above the top support, taken about that
                    ' support. Any exception leaves it at zero.
                    B1(0) = Mtop_about_i(SupportIndex(0), 0, MyW, QL, w, V, 0, DR_Side, Winst)
                Catch ex As Exception
                    B1(0) = 0
                End Try
                If Virtual_FIXPOINT = False Then
                    Try
                        ' B(i) is the fixed-end moment at the top end of span i. The catch repeats
                        ' the loop with one span fewer when SupportIndex(i + 1) does not exist.
                        For i = 0 To SP_index0 - iteration
                            B(i) = FX_M1N(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW)
                            dI = FX_M1(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW, Winst)
                            B(i) = dI
                        Next i
                    Catch ex As Exception
                        For i = 0 To SP_index0 - 1
                            B(i) = FX_M1N(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW)
                            dI = FX_M1(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW, Winst)
                            B(i) = dI
                        Next i
                    End Try
                Else
                    For i = 0 To SP_index0 - 1
                        B(i) = FX_M1N(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW)
                        dI = FX_M1(MyN, w, V, QL, SupportIndex(i), SupportIndex(i + 1), MyW, Winst)
                        B(i) = dI
                    Next i
                End If
                ' A real fixity node has no span below it. A virtual one takes the moment of the
                ' segment from the last support to the wall bottom, and an exception leaves
                ' B(Zero_Point) at zero.
                If Virtual_FIXPOINT = False Then
                    B(Zero_Point) = 0
                Else
                    Try
                        B(Zero_Point) = Mbot_about_i(SupportIndex(Zero_Point), MyW.Nd, MyW, QL, w, V, 0, DR_Side, Winst)
                        dI2 = Mbot_about_i(SupportIndex(Zero_Point), MyW.Nd, MyW, QL, w, V, 0, DR_Side, Winst)
                    Catch ex As Exception
                    End Try
                End If
                For i = 1 To Zero_Point
                    ' B1(i) is the fixed-end moment at the lower end of span i - 1, acting at node
                    ' i.
                    B1(i) = FX_M2N(MyN, w, V, QL, SupportIndex(i - 1), SupportIndex(i), MyW)
                    dIEX = FX_M2(MyN, w, V, QL, SupportIndex(i - 1), SupportIndex(i), MyW)
                    B1(i) = dIEX
                Next i
                i = i
                For k = 0 To Zero_Point
                    ' First balance: each node's net end moment is removed in proportion to S1 and
                    ' S3. For example, B1 = -12, B = 20, S1 = 0.625, S3 = 0.375 give SUM 8, BO1 -5
                    ' and BO2 -3, so B1 = -17 and B = 17.
                    SUM_FIX = B1(k) + B(k)
                    BO1(k) = -S1(k) * SUM_FIX
                    BO2(k) = -S3(k) * SUM_FIX
                    B1(k) = B1(k) + BO1(k)
                    B(k) = B(k) + BO2(k)
                Next k

                If Virtual_FIXPOINT = False Then
                    ' Each cycle carries half of every balancing moment to the far end of its span
                    ' and then rebalances only those carried amounts. The cycle count is fixed at
                    ' 150 with no convergence check.
                    For m = 1 To 150
                        For i = 0 To SP_index0 - iteration
                            Bdummy(i + 1) = BO2(i) / 2
                            dsp(i) = BO1(i + 1) / 2
                            B1(i + 1) = B1(i + 1) + Bdummy(i + 1)   '(3)/(6)
                            B(i) = B(i) + dsp(i)   '(4)/(7)
                        Next i
                        For k = 0 To Zero_Point
                            SUM_FIX = Bdummy(k) + dsp(k)
                            BO1(k) = -S1(k) * SUM_FIX
                            BO2(k) = -S3(k) * SUM_FIX
                            B1(k) = B1(k) + BO1(k)
                            B(k) = B(k) + BO2(k)
                        Next k
                    Next m
                End If
                If Virtual_FIXPOINT = True Then

                    ' The virtual-fixity case runs 50 such cycles over spans ending at SP_index0.
                    ' The loop reuses iteration as its counter, and iteration is not read after
                    ' this.
                    For iteration = 1 To 50
                        For i = 0 To SP_index0 - 1
                            Bdummy(i + 1) = BO2(i) / 2
                            dsp(i) = BO1(i + 1) / 2
                            B1(i + 1) = B1(i + 1) + Bdummy(i + 1)   '(3)/(6)
                            B(i) = B(i) + dsp(i)   '(4)/(7)
                        Next i
                        For k = 0 To SP_index0
                            SUM_FIX = Bdummy(k) + dsp(k)
                            BO1(k) = -S1(k) * SUM_FIX
                            BO2(k) = -S3(k) * SUM_FIX
                            B1(k) = B1(k) + BO1(k)
                            B(k) = B(k) + BO2(k)
                        Next k
                    Next iteration
                End If
                'UNKNOWN ARE MOMENTS
                'SUM MOMENTS ABOUT SUPPORT B


                Try
                    'ALSO CONSIDER THE LOAD FROM THE LEFT SUPPORT!!!
                    For i = 0 To SupportIndex(0) - 1
                        ' Total load above the top support, which that support alone carries:
                        ' trapezoid segment loads plus line loads. For example, V = 0 and w = 10
                        ' over a 1-unit segment add 5.
                        CDUMMY19(0) = CDUMMY19(0) + (((V(i) + w(i + 1)) * SC_DY * ((MyW.RES.EL(i) - MyW.RES.EL(i + 1))))) / 2 + QL(i)
                    Next i
                    ' A line load sitting exactly at the top support node is counted here only when
                    ' no span below that support takes it.
                    If Zero_Point = 0 And Virtual_FIXPOINT = False Then CDUMMY19(0) = CDUMMY19(0) + QL(SupportIndex(0))   ' addition of the fixed moment at end
                Catch ex As Exception
                    CDUMMY19(0) = 0
                    Exit Try
                End Try
                ' With virtual fixity, the load from the last support down to the wall bottom is
                ' added to that support's reaction part.
                If Virtual_FIXPOINT = True Then
                    Try
                        For i = SupportIndex(SP_index0) To MyW.Nd - 1
                            CDUMMY18(SP_index0) = CDUMMY18(SP_index0) + (((V(i) + w(i + 1)) * SC_DY * ((MyW.RES.EL(i) - MyW.RES.EL(i + 1))))) / 2 + QL(i)
                        Next i
                        CDUMMY18(0) = CDUMMY18(0) + QL(SupportIndex(SP_index0))   ' addition of the fixed moment at end
                    Catch ex As Exception
                    End Try
                End If
                For m = 1 To Zero_Point
                    'FOR ANY OTHER SUPPORT
                    MomentAtToeByPAS = 0
                    MomentAtToeByROT = 0
                    ' For each span, the total load is split as a simple span. The moment about
                    ' the lower node divided by the span length goes to the upper node, and the
                    ' remainder goes to the lower node. For example, a load of 20 and a moment of
                    ' 50 over a span of 4 give 12.5 up and 7.5 down.
                    For i = SupportIndex(m - 1) To SupportIndex(m) - 1  'UP to the point of moments...
                        MomentAtToeByROT = MomentAtToeByROT + (((V(i) + w(i + 1)) * SC_DY * ((MyW.RES.EL(i) - MyW.RES.EL(i + 1))))) / 2 + QL(i)
                    Next i
                    dI = Mtop_about_i(SupportIndex(m), SupportIndex(m - 1), MyW, QL, w, V, 0, DR_Side, Winst)
                    CDUMMY18(m - 1) = dI / S2(m - 1)
                    CDUMMY19(m) = MomentAtToeByROT - CDUMMY18(m - 1)
                Next m
                If Virtual_FIXPOINT = False Then
                    Try
                        For k = 0 To SP_index0
                            ' The balanced end moments of span k add equal and opposite shears,
                            ' (B(k) + B1(k + 1)) / L, to the span's two nodes.
                            dI = B(k) + B1(k + 1)
                            CDUMMY17(k) = -dI / S2(k)
                            CDUMMY20(k + 1) = dI / S2(k)
                        Next k
                    Catch ex As Exception
                        ' This covers the case where no span starts at the last support: indexing
                        ' one node past the array end throws, and the loop is rerun one span
                        ' shorter.
                        For k = 0 To SP_index0 - 1
                            dI = B(k) + B1(k + 1)
                            CDUMMY17(k) = -dI / S2(k)
                            CDUMMY20(k + 1) = dI / S2(k)
                        Next k
                    End Try
                Else
                    For k = 0 To SP_index0 - 1
                        dI = B(k) + B1(k + 1)
                        CDUMMY17(k) = -dI / S2(k)
                        CDUMMY20(k + 1) = dI / S2(k)
                    Next k
                End If
                'DUMMY17 and DUMMY20 include FEM effect moment...
                For k = 0 To Zero_Point
                    ' A node's reaction is its simple-span shares plus the two end-moment
                    ' corrections.
                    MYVi(k) = (CDUMMY19(k) + CDUMMY18(k) + CDUMMY17(k) + CDUMMY20(k))
                Next k
                For k = 0 To Zero_Point
                    ' Reactions enter the shear integration as point forces at their nodes, with
                    ' the opposite sign.
                    AID2(SupportIndex(k)) = -MYVi(k)
                Next k
                RedistributeSharedReactions(IGNORE_POINT, MySP, MYVi)
                For k = 0 To SP_index0
                    ' Only entries 0 to SP_index0 are placed, so an appended fixity node, which
                    ' has no support, gets none.
                    Place_SupportReaction(MyN, MySP(IGNORE_POINT(k)), MyW.S, MYVi(k), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
                Next k
                '
                'Place solutions for shear/moments
                '
                Place_Shear(MyN, MyW, X, U, w, V, QL, AID2, Winst)
                For k = 0 To Zero_Point
                    MomentBeforeSupport = B1(k)
                    MomentAfterSupport = B(k)
                Next k
                ' Moments are integrated from the same loads and point reactions as the shear, and
                ' Recorrect_Fixed_FEM_M then receives the end moments B(0) and B1(Zero_Point).
                Place_Moment(MyN, MyW, p, X, U, w, V, QL, Winst)
                'Virtual fixpoint correction
                Recorrect_Fixed_FEM_M(p, MyW, SupportIndex(0), SupportIndex(Zero_Point), B(0), B1(Zero_Point))
                ' Wall stiffness for this stage is set from the moment diagram just computed,
                ' before slopes and deflections use it.
                MOD_Walls.SetUpWallEI(MyW, MyN, p, MyU, DS, CType(DS.GetWallSection(Windex, P3), MOD_Walls.Wall), DS.UseRT_Wall(Windex), Windex, P3)
                Dim EndFixedMoment As Double = p(TopFixedStartsAt)
                If TopFixedStartsAt < MyW.Nd Then EndFixedMoment = p(TopFixedStartsAt + 1)
                'CALCULATE EMBEDMENT FACTOR OF SAFETY
                If Virtual_FIXPOINT = False Then
                    ' Below a real fixity node, all loads, shears and moments are cleared so that
                    ' the deflection integration below treats that part as unloaded.
                    If TopFixedStartsAt + 1 < MyW.Nd Then
                        V(TopFixedStartsAt) = 0
                        U(TopFixedStartsAt) = 0
                        For i = TopFixedStartsAt + 1 To MyW.Nd
                            w(i) = 0
                            V(i) = 0
                            X(i) = 0
                            U(i) = 0
                            QL(i) = 0
                            p(i) = 0
                        Next i
                    End If
                    Place_CantSlope(MyN, MyW, L0, p, X, U, w, V, QL, DS.ProjectInfo, Winst)
                    Place_CantDeflections(MyN, MyW, DX, Ldebug, L0, p, X, U, w, V, QL, DS.ProjectInfo, Winst)
                    '
                    Reallign_DX(MyN, MyW, TopFixedStartsAt, SupportIndex(0), DX, 0, 0, False, True, False)
                    Reallign_DX(MyN, MyW, TopFixedStartsAt, SupportIndex(SP_index0), DX, 0, 0, False, True, False)
                    For i = SP_index0 To 1 Step -1
                        Reallign_DX(MyN, MyW, SupportIndex(i), SupportIndex(i - 1), DX, 0, 0, False, True, False)
                    Next i
                Else

                    Place_CantSlope(MyN, MyW, L0, p, X, U, w, V, QL, DS.ProjectInfo, Winst)
                    Place_CantDeflections(MyN, MyW, DX, Ldebug, L0, p, X, U, w, V, QL, DS.ProjectInfo, Winst)
                    ' With virtual fixity, only the last span uses the final flag set to True, and
                    ' each other span failure is shown in a message box rather than stopping the
                    ' solve.
                    If SP_index0 > 0 Then Reallign_DX(MyN, MyW, SupportIndex(Zero_Point), SupportIndex(SP_index0 - 1), DX, 0, 0, False, True, True)
                    ' Span-by-span realignment here runs only when SP_index0 is 2 or more.
                    If SP_index0 - 1 > 0 Then
                        For i = SP_index0 - 1 To 1 Step -1
                            Try
                                Reallign_DX(MyN, MyW, SupportIndex(i), SupportIndex(i - 1), DX, 0, 0, False, True, False)
                            Catch ex As Exception
                                MsgBox(ex.ToString)
                            End Try
                        Next i
                    End If

                End If

                If MyST.UseBaseResistanceInToeFS = True Then
                    Dim MyBaseResistance As New MOD_ToeBaseResistance.ToeBaseResistanceCalculator
                    ' tb is computed only when base resistance is enabled and is used only by the
                    ' passive toe checks.
                    tb = MyBaseResistance.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, Winst, P3)
                End If
                Try
                    If MyST.Use_FS_ROT = True Then
                        ' MomentAtToeByROT is passed in the routine's by-reference position and
                        ' later feeds ReqToe.
                        .ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, SupportIndex(SP_index0), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), MomentAtToeByROT, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, WaterEffectUsed, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, undr_res, Winst, DS.ProjectInfo, 0)
                    End If
                    If Not Virtual_FIXPOINT Then
                        ' With real fixity, the passive check runs only when the reaction at the
                        ' last chain node is nonzero.
                        If .Use_FS_PAS = True And Not MYVi(Zero_Point) = 0 Then
                            .ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, SupportIndex(SP_index0), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), MYVi(Zero_Point), SupportIndex(Zero_Point), MomentAtToeByPAS, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, WaterEffectUsed, .ToeFSpas_Fdr, .ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, undr_res, tb, Winst, DS.ProjectInfo, 0)
                            If .ToeFSpas < 0 Then MomentAtToeByPAS = MomentAtToeByPAS
                        End If
                    Else
                        If .Use_FS_PAS = True Then
                            ' k is a node midway between the last support and the excavation node.
                            ' The integer halving of the sum is rounded on assignment, so 40 + 45
                            ' gives 42.5, which becomes 42.
                            k = Int(SupportIndex(SP_index0) + MyW.RES.iExc(MyN)) / 2
                            .ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, SupportIndex(SP_index0), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), k, MomentAtToeByPAS, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, WaterEffectUsed, .ToeFSpas_Fdr, .ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, undr_res, tb, Winst, DS.ProjectInfo)
                            If .ToeFSpas < 0 Then MomentAtToeByPAS = MomentAtToeByPAS
                        End If
                    End If

                    ' The combined FS is the smaller of the enabled checks, and ReqToe is taken
                    ' from the same checks.
                    If .Use_FS_PAS = True And .Use_FS_ROT = True Then
                        .ToeFS = Math.Min(.ToeFSpas, .ToeFSrot)
                        .ReqToe = Math.Max(MomentAtToeByPAS, MomentAtToeByROT)
                    End If
                    If .Use_FS_PAS = True And .Use_FS_ROT = False Then
                        .ToeFS = .ToeFSpas
                        .ReqToe = MomentAtToeByPAS
                    End If
                    If .Use_FS_PAS = False And .Use_FS_ROT = True Then
                        .ToeFS = .ToeFSrot
                        .ReqToe = MomentAtToeByROT
                    End If
                    ' A combined factor below 1.0 marks the stage as failed.
                    If .ToeFS < 1.0 Then
                        .HasFailed = True
                    Else
                        .HasFailed = False
                    End If
                Catch ex As Exception
                    ' Any exception during the toe checks records FS = 1 and a failure.
                    .ToeFS = 1
                    .HasFailed = True
                End Try

                If Virtual_FIXPOINT = False Then
                    ' Set_Value is given 0 for the range from the fixity node to the last node for
                    ' moment and shear U, and from one node lower for X.
                    Set_Value(0, (SupportIndex(Zero_Point)), MyW.Nd, p)
                    Set_Value(0, (SupportIndex(Zero_Point)), MyW.Nd, U)
                    Try
                        Set_Value(0, (SupportIndex(Zero_Point) + 1), MyW.Nd, X)
                    Catch ex As Exception
                        'Don't need to do anything...
                    End Try
                End If
                For i = 0 To MyW.Nd
                    ' Results are written to stage column MyN of each wall array.
                    MyW.RES.VI(i, MyN) = X(i)
                    MyW.RES.VJ(i, MyN) = U(i)
                    MyW.RES.M(i, MyN) = p(i)
                    MyW.dx(i, MyN) = DX(i)
                Next i
                NUM_OF_LEVELS = K_FIX.GetUpperBound(0)
                SP_index0 = -1
                For k = 0 To MySP.Count - 1
                    If MySP(k).IsActive(MyN) = True Then
                        SP_index0 = SP_index0 + 1
                    End If
                Next k
                ' If more supports are active in the stage than there are unique levels, each
                ' merged level's reaction is placed again, split evenly among the supports sharing
                ' that node. Levels cut off below the fixity node are skipped.
                If SP_index0 > NUM_OF_LEVELS Then
                    'Only similar number of supports are coupled...
                    For m = 0 To NUM_OF_LEVELS
                        k = Array.IndexOf(SupportIndex, K_FIX(m))
                        If k < 0 Then Continue For
                        For j = 0 To K_UB(m)
                            ' For example, a reaction of 30 at a node shared by three supports
                            ' (K_UB = 2) places 10 on each.
                            DUMMY18 = MYVi(k) / (K_UB(m) + 1)
                            Place_SupportReaction(MyN, MySP(CInt(INT_VI(m, j))), MyW.S, DUMMY18, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
                        Next j
                    Next m
                End If
            End If
        End With
    End Sub


End Module
