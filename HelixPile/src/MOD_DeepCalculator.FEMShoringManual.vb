' Solves one construction stage of a braced shoring wall with a manual span-by-span method. Active
' supports on the wall are reduced to unique, sorted node indices, and i_MBot picks a lower fixity
' node that closes the bottom span; when it finds none, the IsSum2 path lets the deepest support
' carry the wall below it. Loads from Place_LineLoadQ and Place_TotalPres are split into
' simple-span reactions. These are corrected by a half carry-over moment distribution and by the
' moment of the wall above the top support, then placed on the supports. Shear, moment and
' deflection arrays are built from those reactions and may be reshaped by the CALTRANS settings.
' They are stored in MyW.RES and MyW.dx for stage MyN, and the toe safety factors are stored on
' MyST.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports GMap.NET
Imports HelixPile.DeepEX_Wall_CostSection_Steel
Imports HelixPile.FEM_Calculator
Imports HelixPile.HpileSections
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ABC_CIDH
Imports HelixPile.MOD_Beams
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.Mod_Math
Imports HelixPile.MODplaxis
Imports HelixPile.MODsoils
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MyList
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_XGraphBox
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN is the stage column written in MyW.RES and MyW.dx, and Windex selects the supports and
    ''' wall section of this wall. MyST receives the toe factors and the failure flag, and MyXML
    ''' receives the report lines. DR_Side multiplies moments and displacements before their maxima
    ''' are taken.
    ''' </summary>
    Public Sub FEM_Solution_Fixed_SimpleSpanCT_ShoringManual(
    ByVal MyN As Integer,
    ByRef MyW As WallResults,
    ByRef MyST As Stage,
    ByRef MySP As List(Of Support),
    ByRef MyGWT As GroundWaterStageData,
    ByRef MyB As Boring,
    ByVal DR_Side As Integer,
    ByVal RS_Side As Integer,
    ByRef MyU As Integer,
    ByVal Windex As Integer,
    ByRef DS As DesignSection,
    ByRef TempUserCode As General_SoilCode,
    ByRef SoilCase1 As Integer,
    ByRef UseStandardFactorB As Boolean,
    ByRef StandardFactor As Double,
    ByRef EchoString As String,
    ByRef MySpaceS As String,
    ByRef OptRecordXML As Boolean,
    ByRef MyXML As MyXML_Result,
    ByRef NegativeMomentPercent As Double,
    ByVal FSeffectActions As Double,
    ByRef MySoils As List(Of Soil),
    ByRef MyWinst As WallInstance,
    ByRef P3 As Project3D_Deep)
        Try

            Dim TopSupRow As Integer = -1
            Dim OutputString As String = ""
            Dim SuppH(), SuppSP(), TopSupRowU(), SuppIndex() As Integer
            Dim SuppSP_2(,) As Double
            Dim TopSupRows As Integer
            Dim i, j, Z As Integer
            Dim MYEL, DP, MM, ToeBaseResistance As Double
            Dim M_D_TEMP(), M_M_TEMP() As Double
            Dim UseNetWaterMethod As Boolean = MOD_Stages.UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
            ' The toe factors start at 1000, so a check that is switched off or never reached
            ' leaves a value far above the 1.0 failure limit tested further down.
            MyST.ToeFSpas = 1000.0
            MyST.ToeFSrot = 1000.0
            MyST.ToeFSembed = 1000.0
            MyST.ToeFS = 1000.0
            ' Supports with an angle from 80 to 100 degrees inclusive are skipped. A support is
            ' kept only when it is active in stage MyN and attached to this wall at either end.
            ' SuppH holds the node Find_iAtEL returns for its elevation, and SuppSP holds its
            ' position in MySP, in list order, so two supports may share a node.
            For i = 0 To MySP.Count - 1
                If MySP(i).Angle >= 80 And MySP(i).Angle <= 100 Then
                Else
                    If MySP(i).IsActive(MyN) Then
                        If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                            TopSupRow += 1
                            ReDim Preserve SuppH(TopSupRow)
                            ReDim Preserve SuppSP(TopSupRow)
                            SuppH(TopSupRow) = Find_iAtEL(MyW, MySP(i).Z)
                            MYEL = MyW.RES.EL(SuppH(TopSupRow))
                            SuppSP(TopSupRow) = i
                            OutputString = OutputString & CStr(i) & " ," & CStr(SuppH(TopSupRow)) & vbCrLf
                        End If
                    End If
                End If
            Next i

            ' ToeFS_CALC_TYPE counts every support that passed the filter, including those that
            ' share a node.
            MyST.ToeFS_CALC_TYPE = TopSupRow + 1

            ' With no supports, TopSupRowU is an empty array with upper bound -1, and the later
            ' TopSupRow >= 0 test skips the whole solution.
            ReDim TopSupRowU(TopSupRow)
            For i = 0 To TopSupRow
                TopSupRowU(i) = SuppH(i)
            Next i

' Duplicates are removed one at a time: each removal shrinks the array and restarts the scan, so
' nodes 5, 5, 12 end as 5, 12. The survivors stay in list order, not sorted.
TOPWLout:
            TopSupRows = TopSupRowU.GetUpperBound(0)
            For i = 0 To TopSupRows - 1
                For j = i + 1 To TopSupRows
                    If TopSupRowU(i) = TopSupRowU(j) Then
                        For Z = j To TopSupRows - 1
                            TopSupRowU(Z) = TopSupRowU(Z + 1)
                        Next Z
                        ReDim Preserve TopSupRowU(TopSupRows - 1)
                        GoTo TOPWLout
                    End If
                Next j
            Next i


            ' SuppIndex counts the extra supports on each unique node. It starts at -1 and gains
            ' one per match, so a node holding two supports ends at 1.
            TopSupRows = TopSupRowU.GetUpperBound(0)
            ReDim SuppIndex(TopSupRows)
            For i = 0 To TopSupRows
                SuppIndex(i) = -1
            Next i

            ' This block runs only when duplicates exist. SuppSP_2 lists every support index on
            ' each unique node, and SuppH and SuppSP collapse to one entry per node, taken from
            ' its first support. Without duplicates SuppIndex stays at -1, so the equal split at
            ' the end places nothing.
            If TopSupRows < TopSupRow Then
                For i = 0 To TopSupRows
                    For j = 0 To TopSupRow
                        If TopSupRowU(i) = SuppH(j) Then
                            SuppIndex(i) += 1
                        End If
                    Next j
                Next i

                Dim MaxSI As Integer = 0
                For i = 0 To TopSupRows
                    If SuppIndex(i) > MaxSI Then MaxSI = SuppIndex(i)
                Next i

                ReDim SuppSP_2(TopSupRows, MaxSI)
                For i = 0 To TopSupRows
                    Dim J_Count = 0
                    For j = 0 To TopSupRow
                        If TopSupRowU(i) = SuppH(j) Then
                            SuppSP_2(i, J_Count) = SuppSP(j)
                            J_Count = J_Count + 1
                        End If
                    Next j
                Next i

                ReDim SuppH(TopSupRows)
                ReDim SuppSP(TopSupRows)
                For i = 0 To TopSupRows
                    SuppH(i) = TopSupRowU(i)
                    SuppSP(i) = SuppSP_2(i, 0)
                Next i
                TopSupRow = TopSupRows
            End If

            ' The (SuppH, SuppSP) pairs are sorted by ascending node index, so the spans HH(i-1) -
            ' HH(i) run between consecutive supports.
            For i = 0 To TopSupRow
                For j = i To TopSupRow
                    If SuppH(i) > SuppH(j) Then
                        Dim jk As Integer = SuppH(i)
                        Dim k As Integer = SuppSP(i)
                        SuppH(i) = SuppH(j)
                        SuppSP(i) = SuppSP(j)
                        SuppH(j) = jk
                        SuppSP(j) = k
                    End If
                Next j
            Next i

            ' Y is the lower of the last left-surface point and the first right-surface point,
            ' further capped by ELpass when the wall instance asks for it. It is handed to the
            ' load and pressure placement.
            Dim J1 As Integer = MyST.SurfaceL.GetUpperBound(0)
            Dim Y As Double = System.Math.Min(MyST.SurfaceL(J1).Y, MyST.SurfaceR(0).Y)
            If MyWinst.UseElPass Then Y = System.Math.Min(Y, MyWinst.ELpass)

            Dim BmPoint As Integer = 0
            ' Every node array has Nd + 1 entries, for nodes 0 to Nd.
            Dim NumNodes As Integer = MyW.Nd()
            Dim V_VI(NumNodes), V_VJ(NumNodes), V_M(NumNodes), V_PL(NumNodes), V_MI(NumNodes), V_PY1(NumNodes), V_PY2(NumNodes), V_PY3(NumNodes), M_DX(NumNodes), M_DEF(NumNodes) As Double
            Place_LineLoadQ(MyN, V_PL, MyW, MyST, MyGWT, MyB, Y, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
            Array_TransferSingleRowToDoubleArray(V_PL, MyW.QL, MyN)
            Dim UndrainedAnalysis As Boolean = False
            ' Only an UndrainedAnalysis code of 3 sets the undrained flag passed to the pressure
            ' and toe routines.
            If MyST.UndrainedAnalysis = 3 Then UndrainedAnalysis = True
            ' WL_R is the smaller of the wave factor and 1.0, so it never exceeds 1: a wave factor
            ' of 1.3 leaves 1.0, while 0.9 gives 0.9.
            Dim WL_R = 1.0R, WL_U_F = 1.0R, WL_U_B = 1.0R, WL_R_F = 1.0R
            WL_U_B = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
            WL_U_F = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
            WL_R = Math.Min(WL_U_B, WL_R)
            WL_R_F = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
            Dim IFHWA As Integer = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)

            ' The segment sums below pair V_PY3 at a segment's upper node with V_PY2 at its lower
            ' node.
            Place_TotalPres(MyN, MyW, V_PY2, V_PY3, Y, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, UndrainedAnalysis, WL_U_B, WL_R, WL_U_F, WL_R_F, IFHWA)
            Pass_WL_ToWall(MyW, MyN, V_PY2, V_PY3)

            For i = 0 To MyW.Nd
                V_PY2(i) = System.Math.Round(V_PY2(i), 6)
                V_PY3(i) = System.Math.Round(V_PY3(i), 6)
            Next i

            Dim EXCAVATION_LEVEL = MyW.RES.iExc(MyN)

            ' CPoint is the fixity node returned for the deepest support and the excavation node,
            ' and it closes the lowest span. A negative value means no node was found, which
            ' selects the IsSum2 path.
            Dim CPoint = i_MBot(SuppH(TopSupRow), EXCAVATION_LEVEL, MyW, V_PL, V_PY2, V_PY3, 0#, DR_Side)


            Dim IsSum2 As Boolean = False

            If CPoint < 0 Then
                IsSum2 = True
            Else

                Dim OTOT As Double = System.Math.Round(MyW.RES.EL(CPoint), 3)

                ' Supports below CPoint are dropped. For example, nodes 4, 10 and 18 with CPoint
                ' 15 leave 4 and 10. If the first support is already below CPoint, TopSupRow
                ' becomes -1 and nothing is solved.
                For j = 0 To TopSupRow
                    If SuppH(j) > CPoint Then
                        TopSupRow = j - 1
                        ReDim Preserve SuppH(TopSupRow)
                        ReDim Preserve SuppSP(TopSupRow)
                        Exit For
                    End If
                Next j
            End If

            Dim CB As Integer
            ' CB is the index of the last node in the beam model. When the deepest support sits on
            ' CPoint, it is the bottom end and BmPoint = 1. Otherwise CPoint is appended with
            ' SuppSP = -1 and CB = TopSupRow + 1, while TopSupRow still counts only real supports.
            ' In both cases TopSupRow - BmPoint equals CB - 1, the last span used by the later
            ' loops.
            If TopSupRow >= 0 Then
                If SuppH(TopSupRow) = CPoint Then
                    If IsSum2 = False Then
                        If CPoint < MyW.Nd Then
                            CB = TopSupRow
                            BmPoint = 1
                        End If
                    Else
                        CB = TopSupRow
                    End If
                ElseIf SuppH(TopSupRow) < CPoint And IsSum2 = False Then
                    CB = TopSupRow + 1
                    ReDim Preserve SuppH(TopSupRow + 1)
                    ReDim Preserve SuppSP(TopSupRow + 1)

                    SuppH(TopSupRow + 1) = CPoint
                    SuppSP(TopSupRow + 1) = -1
                End If
                If IsSum2 Then CB = TopSupRow


                ' For each model node, ep1 holds its share of the span above (for node 0, all the
                ' load above the top support) and ep2 its share of the span below. ep3 and ep4
                ' hold the couples from end moments, and the four together make the reaction.
                Dim SPAN_MANUAL(TopSupRow), SuppP1(CB), SuppP2(CB), Moment_ToPart_2(CB), V_SuppR(CB) As Double
                Dim HH(CB), Dist_M(CB), Dist_R(CB), Carry_M(CB), Carry_R(CB), ep1(CB), ep2(CB), ep4(CB), ep3(CB), SuppReaction(CB) As Double

                For i = 0 To CB
                    HH(i) = MyW.RES.EL(SuppH(i))
                Next i

                ' Each span is the elevation difference between consecutive model nodes: EL 10.0
                ' and 7.5 give 2.5.
                For i = 1 To CB
                    SPAN_MANUAL(i - 1) = HH(i - 1) - HH(i)
                Next i

                ' On an inclined wall every span is lengthened by K_DP: a
                ' ReturnWallInclinedCosSine of 0.8 turns 4.0 into 5.0. The same factor scales each
                ' segment in the load sums.
                Dim K_DP As Double = 1.0
                If MyWinst.WallIsInclined Then
                    K_DP = 1 / ReturnWallInclinedCosSine(MyWinst)
                    For i = 1 To CB
                        SPAN_MANUAL(i - 1) *= K_DP
                    Next i
                End If


                ' SuppP1 and SuppP2 act as distribution factors toward the span above and the span
                ' below a node. Only the top node, sending everything to its lower span, is
                ' non-zero, and on the IsSum2 path also the deepest support, sending everything to
                ' its upper span. Interior nodes distribute nothing.
                SuppP1(0) = 0.0
                SuppP2(0) = 1.0
                For i = 1 To TopSupRow
                    SuppP1(i) = 0.0
                    SuppP2(i) = 0.0
                Next i

                If IsSum2 Then
                    SuppP1(TopSupRow) = 1.0
                    SuppP2(TopSupRow) = 0.0
                Else
                    SuppP1(CB) = 0.0
                    SuppP2(CB) = 0.0
                End If

                ' Moment_ToPart_2(0) is the moment Mtop_about_i gives for nodes 0 down to the top
                ' support. It becomes zero if that call throws.
                Try
                    Moment_ToPart_2(0) = Mtop_about_i(SuppH(0), 0, MyW, V_PL, V_PY2, V_PY3, 0#, DR_Side, MyWinst)
                Catch
                    Moment_ToPart_2(0) = 0.0
                End Try

                ' V_SuppR(i) holds the FX_M1 value for span i, from node i to node i+1, attached
                ' to the span's upper node. If the loop throws, it is repeated for spans 0 to
                ' TopSupRow - 1.
                If IsSum2 = False Then
                    Try
                        For i = 0 To TopSupRow - BmPoint
                            V_SuppR(i) = FX_M1N(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW)

                            Dim zV_SuppR As Double = FX_M1(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW, MyWinst)
                            V_SuppR(i) = zV_SuppR
                        Next i
                    Catch ex As Exception
                        For i = 0 To TopSupRow - 1
                            V_SuppR(i) = FX_M1N(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW)

                            Dim zV_SuppR As Double = FX_M1(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW, MyWinst)
                            V_SuppR(i) = zV_SuppR
                        Next i
                    End Try
                Else
                    For i = 0 To TopSupRow - 1
                        V_SuppR(i) = FX_M1N(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW)

                        Dim zV_SuppR As Double = FX_M1(MyN, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyW, MyWinst)
                        V_SuppR(i) = zV_SuppR
                    Next i
                End If

                ' On the normal path the bottom node has no span below. On the IsSum2 path it
                ' takes the overhang moment from the deepest support down to node Nd, left at zero
                ' if the call throws.
                If IsSum2 = False Then
                    V_SuppR(CB) = 0.0
                Else
                    Try
                        V_SuppR(CB) = Mbot_about_i(SuppH(CB), MyW.Nd, MyW, V_PL, V_PY2, V_PY3, 0#, DR_Side, MyWinst)
                        Dim zm2 = Mbot_about_i(SuppH(CB), MyW.Nd, MyW, V_PL, V_PY2, V_PY3, 0#, DR_Side, MyWinst)
                    Catch
                    End Try
                End If

                ' Moment_ToPart_2(i) holds the FX_M2 value for span i-1, attached to its lower
                ' node i, so each interior node gets a value from each side.
                For i = 1 To CB
                    Moment_ToPart_2(i) = FX_M2N(MyN, V_PY2, V_PY3, V_PL, SuppH(i - 1), SuppH(i), MyW)
                    Dim dm2 = FX_M2(MyN, V_PY2, V_PY3, V_PL, SuppH(i - 1), SuppH(i), MyW)
                    Moment_ToPart_2(i) = dm2
                Next i
                Moment_ToPart_2(1) = 0.0
                ' MM is the unbalanced sum at a node, and the factors send -MM to one side. For
                ' example, a top cantilever moment of 12 with a span value of -20 gives MM = -8,
                ' and V_SuppR(0) becomes -12, balancing the node.
                For i = 0 To CB
                    MM = Moment_ToPart_2(i) + V_SuppR(i)
                    Dist_M(i) = -SuppP1(i) * MM
                    Dist_R(i) = -SuppP2(i) * MM
                    Moment_ToPart_2(i) += Dist_M(i)
                    V_SuppR(i) += Dist_R(i)
                Next i


                If IsSum2 = False Then


                    ' Each pass carries half of every balancing moment to the far end of its span,
                    ' then balances the carried amounts again. The pass count is fixed, with no
                    ' convergence test, and Carry_M and Carry_R keep their last values between
                    ' passes.
                    For LoopCount = 1 To 150
                        For i = 0 To TopSupRow - BmPoint
                            Carry_M(i + 1) = Dist_R(i) / 2
                            Carry_R(i) = Dist_M(i + 1) / 2
                            Moment_ToPart_2(i + 1) += Carry_M(i + 1)
                            V_SuppR(i) += Carry_R(i)
                        Next i
                        For i = 0 To CB
                            MM = Carry_M(i) + Carry_R(i)
                            Dist_M(i) = -SuppP1(i) * MM
                            Dist_R(i) = -SuppP2(i) * MM
                            Moment_ToPart_2(i) += Dist_M(i)
                            V_SuppR(i) += Dist_R(i)
                        Next i
                    Next LoopCount
                End If

                If IsSum2 Then
                    ' The IsSum2 model ends at the deepest support, so carry-over runs only over
                    ' spans 0 to TopSupRow - 1.
                    For LoopCount = 1 To 50
                        For i = 0 To TopSupRow - 1
                            Carry_M(i + 1) = Dist_R(i) / 2
                            Carry_R(i) = Dist_M(i + 1) / 2
                            Moment_ToPart_2(i + 1) += Carry_M(i + 1)
                            V_SuppR(i) += Carry_R(i)
                        Next i
                        For i = 0 To TopSupRow
                            MM = Carry_M(i) + Carry_R(i)
                            Dist_M(i) = -SuppP1(i) * MM
                            Dist_R(i) = -SuppP2(i) * MM
                            Moment_ToPart_2(i) += Dist_M(i)
                            V_SuppR(i) += Dist_R(i)
                        Next i
                    Next LoopCount
                End If

                ' Each segment adds (upper V_PY3 + lower V_PY2) / 2 times its length and K_DP,
                ' plus the line load at its upper node. For example, pressures of 10 and 20 over
                ' 0.5 give 7.5. The line load at the support node is added last, and any failure
                ' sets the total to zero.
                Try
                    For i = 0 To SuppH(0) - 1
                        ep1(0) += (V_PY3(i) + V_PY2(i + 1)) * K_DP * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) / 2 + V_PL(i)
                    Next i
                    ep1(0) += V_PL(SuppH(0))
                Catch
                    ep1(0) = 0
                End Try

                ' On the IsSum2 path the deepest support's ep2 takes the whole load from that
                ' support down to node Nd.
                If IsSum2 Then
                    Try
                        For i = SuppH(TopSupRow) To MyW.Nd - 1
                            ep2(TopSupRow) += (V_PY3(i) + V_PY2(i + 1)) * K_DP * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) / 2 + V_PL(i)
                        Next i
                        ep2(0) += V_PL(SuppH(TopSupRow))
                    Catch
                    End Try
                End If

                ' MYEL is the span's total load, and SF is the moment Mtop_about_i gives about the
                ' lower node. SF / span becomes the upper node's share and the rest goes to the
                ' lower node. A uniform 10 over a span of 4 gives MYEL = 40, SF = 80, ep2 = 20 and
                ' ep1 = 20. After the loop MYEL holds the lowest span's load.
                For i = 1 To CB
                    Dim SF As Double = 0.0
                    MYEL = 0.0
                    For j = SuppH(i - 1) To SuppH(i) - 1
                        MYEL += (V_PY3(j) + V_PY2(j + 1)) * K_DP * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) / 2 + V_PL(j)
                    Next j

                    SF = Mtop_about_i(SuppH(i), SuppH(i - 1), MyW, V_PL, V_PY2, V_PY3, 0#, DR_Side, MyWinst)
                    ep2(i - 1) = SF / SPAN_MANUAL(i - 1)
                    ep1(i) = MYEL - ep2(i - 1)

                Next i

                ' After this reset only V_SuppR(0) stays non-zero, so only the first span gets a
                ' couple. DP gives -DP / span on the upper node and +DP / span on the lower: DP =
                ' 30 over a span of 5 gives -6 and +6.
                If IsSum2 = False Then
                    For i = 1 To CB
                        Moment_ToPart_2(i) = 0.0
                        V_SuppR(i) = 0.0
                    Next i

                    ' Span TopSupRow exists only when CPoint was appended. Otherwise ep4(TopSupRow
                    ' + 1) falls outside the array, and the Catch repeats the loop for spans 0 to
                    ' TopSupRow - 1.
                    Try
                        For i = 0 To TopSupRow
                            DP = V_SuppR(i) + Moment_ToPart_2(i + 1)
                            ep3(i) = -DP / SPAN_MANUAL(i)
                            ep4(i + 1) = DP / SPAN_MANUAL(i)
                        Next i
                    Catch ex As Exception
                        For i = 0 To TopSupRow - 1
                            DP = V_SuppR(i) + Moment_ToPart_2(i + 1)
                            ep3(i) = -DP / SPAN_MANUAL(i)
                            ep4(i + 1) = DP / SPAN_MANUAL(i)
                        Next i
                    End Try

                Else
                    ' The deepest support's Moment_ToPart_2 is kept here, so on the IsSum2 path
                    ' the bottom span also gets a couple.
                    For i = 1 To TopSupRow - 1
                        Moment_ToPart_2(i) = 0.0
                        V_SuppR(i) = 0.0
                    Next i
                    For i = 0 To TopSupRow - 1
                        DP = V_SuppR(i) + Moment_ToPart_2(i + 1)
                        ep3(i) = -DP / SPAN_MANUAL(i)
                        ep4(i + 1) = DP / SPAN_MANUAL(i)
                    Next i
                End If

                For i = 0 To CB
                    SuppReaction(i) = ep1(i) + ep2(i) + ep3(i) + ep4(i)
                Next i
                SuppReaction(0) = ep1(0) + ep2(0) + ep3(0)

                ' Reactions are entered with opposite sign as point loads in V_MI at their nodes,
                ' which Place_Shear uses together with the pressures.
                For i = 0 To CB
                    V_MI(SuppH(i)) = -SuppReaction(i)
                Next i

                ' Scaling the top reaction happens before placement and before Place_Shear, so the
                ' supports, shears and moments all use the scaled value.
                If TopSupRow > 0 Then
                    If MyST.CALTRANS_Settings.MultiplyTopStrutForce Then
                        MyXML.Add_SimpleText("Top brace-support reaction multiplied by " & CStr(Math.Round(MyST.CALTRANS_Settings.mTopStrut, 3)) & " per DM7.2-pg 103 suggestions.")
                        MyXML.Add_SimpleEqual("Original support force F", "x", CStr(Math.Round(Math.Abs(SuppReaction(0)), 3)), P3.GeneralInfo.UnitF)
                        SuppReaction(0) *= MyST.CALTRANS_Settings.mTopStrut
                        MyXML.Add_SimpleEqual("Adjusted support force F", "x.adjusted", CStr(Math.Round(Math.Abs(SuppReaction(0)), 3)), P3.GeneralInfo.UnitF)

                    End If
                End If

                RedistributeSharedReactions(SuppSP, MySP, SuppReaction)


                ' Only indices 0 to TopSupRow are real supports; an appended CPoint node has a
                ' reaction but is not placed.
                For i = 0 To TopSupRow
                    Place_SupportReaction(MyN, MySP(SuppSP(i)), MyW.S, SuppReaction(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
                Next i

                Place_Shear(MyN, MyW, V_VI, V_VJ, V_PY2, V_PY3, V_PL, V_MI, MyWinst)

                For i = 0 To CB
                    Dim M2 As Double = Moment_ToPart_2(i)
                    Dim M_tp2 As Double = V_SuppR(i)
                Next i


                Dim DDY As Double
                ' Moments are built from the top: first node 0 to the top support, then each span
                ' on its own. DDY saves the top-support moment and restores it around the first
                ' span's call. Each span's lower node is reset to zero, so the spans meet the next
                ' support without a continuity moment.
                Place_MomentFromNodeToNode(MyN, MyW, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, 0, SuppH(0), MyWinst)

                DDY = V_M(SuppH(0))
                Place_MomentFromNodeToNode(MyN, MyW, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, SuppH(0), SuppH(1), MyWinst)
                V_M(SuppH(1)) = 0.0
                V_M(SuppH(0)) = DDY
                If SuppH.GetUpperBound(0) > 1 Then
                    For i = 1 To SuppH.GetUpperBound(0) - 1
                        Place_MomentFromNodeToNode(MyN, MyW, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, SuppH(i), SuppH(i + 1), MyWinst)
                        V_M(SuppH(i + 1)) = 0.0
                    Next i

                End If

                For i = 0 To MyW.RES.EL.GetUpperBound(0)
                    V_M(i) *= -1
                Next i

                ' SetUpWallEI and the slope and deflection integration all receive the negated
                ' moment diagram.
                SetUpWallEI(MyW, MyN, V_M, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

                If IsSum2 = False Then
                    DP = V_M(CPoint)
                    If CPoint < MyW.Nd Then DP = V_M(CPoint + 1)
                End If

                ' Below CPoint the model carries nothing. Pressures, loads, shears and moments are
                ' cleared from the next node to Nd, and V_PY3 and V_VJ at CPoint itself, so the
                ' integration sees no load there. This clearing is skipped when CPoint is Nd or Nd
                ' - 1.
                If IsSum2 = False Then
                    If CPoint + 1 < MyW.Nd Then
                        V_PY3(CPoint) = 0.0
                        V_VJ(CPoint) = 0.0
                        For i = CPoint + 1 To MyW.Nd
                            V_PY3(i) = 0.0
                            V_VJ(i) = 0.0
                            V_VI(i) = 0.0
                            V_PY2(i) = 0.0
                            V_PL(i) = 0.0
                            V_M(i) = 0.0
                        Next i
                    End If

                    ' Slopes and deflections are integrated from the moment diagram. M_DX is then
                    ' re-aligned with zero end values: first CPoint with the top support, then
                    ' CPoint with the deepest support, then each span upward.
                    Place_CantSlope(MyN, MyW, V_PY1, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, DS.ProjectInfo, MyWinst)
                    Place_CantDeflections(MyN, MyW, M_DX, M_DEF, V_PY1, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, DS.ProjectInfo, MyWinst)
                    Array_Copy(M_DX, M_D_TEMP, -1.0)
                    Reallign_DX(MyN, MyW, CPoint, SuppH(0), M_DX, 0.0, 0.0, False, True, False)

                    Reallign_DX(MyN, MyW, CPoint, SuppH(TopSupRow), M_DX, 0.0, 0.0, False, True, False)

                    For i = TopSupRow To 1 Step -1
                        Reallign_DX(MyN, MyW, SuppH(i), SuppH(i - 1), M_DX, 0.0, 0.0, False, True, False)
                    Next i

                    ' DelT is the largest M_DX between the deepest support and CPoint, signed by
                    ' -DR_Side. DT applies NegPercentDX of it, as end values DT and -DT on that
                    ' span. For example, a maximum of 20 with DR_Side 1 and 10 percent gives DelT
                    ' = -20 and DT = 2.
                    If MyST.CALTRANS_Settings.AssumeNegativeDisplacementAtBase Then
                        If MyST.CALTRANS_Settings.NegPercentDX <> 0 Then 'realignment
                            Dim DelT As Double = 0.0
                            For i = SuppH(TopSupRow) To CPoint
                                DelT = System.Math.Max(DelT, M_DX(i))
                            Next i
                            DelT *= -DR_Side
                            MyXML.Add_SimpleText("Displacements at bottom span to fixity point realligned to match Caltrans practice")
                            MyXML.Add_SimpleEqual("Original simple max simple span displacement d", _
                                "span.simple", CStr(Math.Round(Math.Abs(DelT), 3)), P3.GeneralInfo.UnitD)
                            i = CPoint
                            Dim DT As Double = -DelT * MyST.CALTRANS_Settings.NegPercentDX / 100.0
                            MyXML.Add_TwoParameterMultiply("Negative displacement at fixity point d", _
                                "neg", "d", "span.simple", CStr(Math.Round(MyST.CALTRANS_Settings.NegPercentDX, 2)) & "%", "", CStr(Math.Round(Math.Abs(DT), 3)), P3.GeneralInfo.UnitD)


                            Reallign_DX(MyN, MyW, CPoint, SuppH(TopSupRow), M_DX, DT, -DT, False, False, False)
                        End If
                    End If

                    V_VI(CPoint) = 0.0

                    ' Each span, working upward, takes its largest moment in the DR_Side direction
                    ' (never below zero). Its upper end is set to minus
                    ' WallBeam_NegativeMomentPercent of that value: a peak of 50 at 20 percent
                    ' gives -10. The top support keeps its moment, the lowest model node stays at
                    ' zero, and Reallign_M fits each span to its two end values.
                    If MyST.CALTRANS_Settings.OptModifyWL2 = False Then
                        Dim TPV_M_MOMENT_FOR_BOTH(TopSupRow) As Double
                        Dim TPV_M_Service(TopSupRow + 1) As Double
                        For i = TopSupRow - BmPoint To 0 Step -1
                            For j = SuppH(i + 1) To SuppH(i) Step -1
                                TPV_M_MOMENT_FOR_BOTH(i) = System.Math.Max(V_M(j) * DR_Side, TPV_M_MOMENT_FOR_BOTH(i))
                            Next j
                            TPV_M_MOMENT_FOR_BOTH(i) *= DR_Side
                            TPV_M_Service(i) = -MyST.WallBeam_NegativeMomentPercent * TPV_M_MOMENT_FOR_BOTH(i) / 100.0
                        Next i
                        TPV_M_Service(0) = V_M(SuppH(0))
                        Array_Copy(V_M, M_M_TEMP, -1.0)
                        For i = TopSupRow - BmPoint To 0 Step -1
                            Reallign_M(MyN, MyW, SuppH(i + 1), SuppH(i), M_M_TEMP, TPV_M_Service(i + 1), TPV_M_Service(i))
                            For j = SuppH(i + 1) To SuppH(i) Step -1
                                V_M(j) = M_M_TEMP(j)
                            Next j
                            If i > 0 Then M_M_TEMP(SuppH(i)) = 0
                        Next i
                    Else
                        ' VAL = (1 / WLbyVAL) / 0.125, so WLbyVAL = 10 scales the span moments by
                        ' 0.8. When WLbyVAL is not positive, VAL stays 0.125. Spans from the
                        ' bottom up to span 1 are scaled; span 0 is not.
                        Dim VAL As Double = 0.125

                        If MyST.CALTRANS_Settings.WLbyVAL > 0 Then
                            VAL = (1 / MyST.CALTRANS_Settings.WLbyVAL) / VAL
                        End If
                        MyXML.Add_SimpleEqual("Simple span moments adjusted by val", "m", CStr(Math.Round(VAL, 4)), " ")
                        MyXML.Add_FractionTwoByOne("CALTRANS advanced options M", "span", "w", "", "", "L", "", "2", CStr(Math.Round(MyST.CALTRANS_Settings.WLbyVAL, 3)), "", "", " adjusted simple span bending", "")
                        For i = TopSupRow - BmPoint To 1 Step -1
                            For j = SuppH(i + 1) To SuppH(i) Step -1
                                V_M(j) *= VAL
                            Next j
                        Next i
                    End If
                Else
                    ' On the IsSum2 path the overhang moment is built from node Nd up to the
                    ' deepest support. Deflections are then re-aligned span by span upward, and a
                    ' failing span shows its error while the loop continues.
                    Place_MomentFromNodeToNode(MyN, MyW, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, MyW.Nd, SuppH(TopSupRow), MyWinst)

                    Place_CantSlope(MyN, MyW, V_PY1, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, DS.ProjectInfo, MyWinst)
                    Place_CantDeflections(MyN, MyW, M_DX, M_DEF, V_PY1, V_M, V_VI, V_VJ, V_PY2, V_PY3, V_PL, DS.ProjectInfo, MyWinst)

                    Reallign_DX(MyN, MyW, SuppH(CB), SuppH(TopSupRow - 1), M_DX, 0.0, 0.0, False, True, True)
                    For i = TopSupRow - 1 To 1 Step -1
                        Try
                            Reallign_DX(MyN, MyW, SuppH(i), SuppH(i - 1), M_DX, 0.0, 0.0, False, True, False)
                        Catch Ex As Exception
                            MsgBox(Ex.ToString)
                        End Try
                    Next i
                End If



                ' ToeBaseResistance stays 0 unless this option is on.
                If MyST.UseBaseResistanceInToeFS Then
                    Dim TBR As New ToeBaseResistanceCalculator
                    ToeBaseResistance = TBR.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWinst, P3)
                End If


                ' ToeFS is the smaller of the factors that ran. ReqToe comes from DDY for the
                ' passive check and from MYEL for the rotation check. With neither check, ToeFS
                ' keeps 1000.
                Try
                    If MyST.Use_FS_ROT Then
                        MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, SuppH(TopSupRow), V_PL, MyW.RES.EL(MyW.RES.iExc(MyN)), MYEL, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0.0, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedAnalysis, MyWinst, DS.ProjectInfo, 0.0)
                    End If

                    If IsSum2 = False Then
                        ' On the normal path the passive check runs only when the reaction at the
                        ' bottom model node is non-zero.
                        If MyST.Use_FS_PAS And SuppReaction(CB) <> 0 Then
                            MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, SuppH(TopSupRow), V_PL, MyW.RES.EL(MyW.RES.iExc(MyN)), SuppReaction(CB), SuppH(CB), DDY, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedAnalysis, ToeBaseResistance, MyWinst, DS.ProjectInfo, 0.0)
                        End If
                    Else ' toe restraint same as ftoerot
                        If MyST.Use_FS_PAS Then
                            ' The check uses the node midway between the deepest support and the
                            ' excavation node. Nodes 10 and 15 give CInt(12.5) = 12, because CInt
                            ' rounds halves to even.
                            i = CInt(Int(SuppH(TopSupRow) + MyW.RES.iExc(MyN)) / 2)
                            MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, SuppH(TopSupRow), V_PL, MyW.RES.EL(MyW.RES.iExc(MyN)), i, DDY, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedAnalysis, ToeBaseResistance, MyWinst, DS.ProjectInfo)
                        End If
                    End If

                    If MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                        MyST.ToeFS = System.Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                        MyST.ReqToe = System.Math.Max(DDY, MYEL)
                    End If

                    If MyST.Use_FS_PAS And Not MyST.Use_FS_ROT Then
                        MyST.ToeFS = MyST.ToeFSpas
                        MyST.ReqToe = DDY
                    End If

                    If Not MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                        MyST.ToeFS = MyST.ToeFSrot
                        MyST.ReqToe = MYEL
                    End If
                    If MyST.ToeFS < 1.0 Then
                        MyST.HasFailed = True
                    Else
                        MyST.HasFailed = False
                    End If
                Catch Ex As Exception
                    ' Any exception in the toe checks records ToeFS as 1.0 and marks the stage
                    ' failed.
                    MyST.ToeFS = 1.0
                    MyST.HasFailed = True
                End Try


                ' Moments and end shears are zeroed from the fixity node to Nd, and start shears
                ' from the next node on, so no results appear below CPoint.
                If IsSum2 = False Then
                    Set_Value(0.0, SuppH(CB), MyW.Nd(), V_M)
                    Set_Value(0.0, SuppH(CB), MyW.Nd(), V_VJ)
                    Try
                        Set_Value(0.0, SuppH(CB) + 1, MyW.Nd(), V_VI)
                    Catch ex As Exception
                    End Try
                End If

                For i = 0 To MyW.Nd
                    MyW.RES.VI(i, MyN) = V_VI(i)
                    MyW.RES.VJ(i, MyN) = V_VJ(i)
                    MyW.RES.M(i, MyN) = V_M(i)
                    MyW.dx(i, MyN) = M_DX(i)
                Next i


                ' Shared-node supports were placed above with only their first support. When more
                ' supports are active than unique nodes, each node's reaction is split equally
                ' over its SuppIndex + 1 supports: 90 over three gives 30 each. The recount
                ' includes every active support, whatever its angle or wall. Array.IndexOf finds
                ' the node in the sorted SuppH, and nodes dropped below CPoint return -1 and are
                ' skipped.
                Dim LastActiveSupport As Integer = TopSupRowU.GetUpperBound(0)


                TopSupRow = -1
                For i = 0 To MySP.Count - 1
                    If MySP(i).IsActive(MyN) Then
                        TopSupRow += 1
                    End If
                Next i

                If TopSupRow > LastActiveSupport Then
                    For i = 0 To LastActiveSupport
                        Dim iSorted As Integer = Array.IndexOf(SuppH, TopSupRowU(i))
                        If iSorted < 0 Then Continue For
                        For j = 0 To SuppIndex(i)
                            Dim zTotPX = SuppReaction(iSorted) / (SuppIndex(i) + 1)
                            Place_SupportReaction(MyN, MySP(SuppSP_2(i, j)), MyW.S, zTotPX, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
                        Next j
                    Next i

                End If
            End If


        Catch Ex As Exception
            ' An uncaught failure shows the exception text with a caption from lstr, and the
            ' results already written stay in place.
            Dim MyErrorString As String = Ex.ToString
            MsgBox(MyErrorString, 0, lstr(5280))
        End Try

    End Sub


End Module
