' Turns the per-entry pile results held in a StressPoint into graph data. The ReturnMaxMin subs
' scan one result array and return the lower and upper bounds for a graph axis. The Draw_Pile subs
' copy one result quantity per entry of W.PYpileRES into two parallel arrays. They pass those
' arrays to Draw_Along_Points or Draw_Along_Points_Perp, together with a pen, a brush, and the
' rounding and unit label for that quantity. OptAxisType picks the component: 0 reads the XX
' fields, 1 the YY fields, and 2 a combined value, either a stored field or the square root of the
' summed squares of XX and YY. The subs share no state besides the StressPoint and the
' module-level flags ShowGlobalsAxes and Show_CapacityV, so their call order does not matter.
Imports HelixPile.Draws
Imports HelixPile.MOD_3D_Project

Partial Module MOD_DrawHelicalPileResults
    Partial Public Class DrawHelicalPileResults
        ''' <summary>
        ''' Returns the axis bounds for the axial load graph. The maximum comes from the top value
        ''' Paxial and the minimum from the bottom value PaxialBot. Both start at zero, so MyPmax is
        ''' never below 0 and MyPmin never above 0. With OptConsiderCap, Pcap joins the side that
        ''' matches the sign of Paxial. Example: entries (Paxial 50, PaxialBot 30, Pcap 80) and
        ''' (-20, -25, 60) give max 80 and min -60.
        ''' </summary>
        Public Shared Sub ReturnMaxMinP(ByRef MyN As Integer, ByRef MyPmin As Double, ByRef MyPmax As Double, ByRef S As StressPoint, OptConsiderCap As Boolean)

            '31/03/2023

            MyPmin = 0
            MyPmax = 0

            If OptConsiderCap = True Then

                ' For a zero-length array GetUpperBound(0) is -1, so the loop does not run and
                ' both bounds stay 0.
                For J = 0 To S.PYpileRES.GetUpperBound(0)

                    MyPmax = Math.Max(MyPmax, S.PYpileRES(J).Paxial)
                    MyPmin = Math.Min(MyPmin, S.PYpileRES(J).PaxialBot)

                    ' A Paxial of exactly zero counts as the positive side, so an unloaded entry
                    ' still lifts the maximum to its Pcap.
                    If S.PYpileRES(J).Paxial >= 0 Then

                        MyPmax = Math.Max(MyPmax, S.PYpileRES(J).Pcap)

                    Else

                        MyPmin = Math.Min(MyPmin, -S.PYpileRES(J).Pcap)

                    End If

                Next

            Else

                ' Without capacity, only the load values set the bounds, still floored and capped
                ' at zero by the initial values.
                For J = 0 To S.PYpileRES.GetUpperBound(0)
                    MyPmax = Math.Max(MyPmax, S.PYpileRES(J).Paxial)
                    MyPmin = Math.Min(MyPmin, S.PYpileRES(J).PaxialBot)
                Next

            End If

        End Sub
        ''' <summary>
        ''' Side shear bounds come straight from the MOD_Math min and max of S.tf_shaft. There is no
        ''' zero initialisation here, so the range does not have to include zero.
        ''' </summary>
        Public Shared Sub ReturnMaxMinSideShear(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)

            '31/03/2023

            MyMmin = MOD_Math.Array_FindMin(S.tf_shaft)
            MyMmax = MOD_Math.Array_FindMax(S.tf_shaft)

        End Sub
        ''' <summary>
        ''' Same pattern as the side shear bounds, applied to the array S.c.
        ''' </summary>
        Public Shared Sub ReturnMaxMinSuOrC(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)

            '31/03/2023

            MyMmin = MOD_Math.Array_FindMin(S.c)
            MyMmax = MOD_Math.Array_FindMax(S.c)

        End Sub
        ''' <summary>
        ''' Dispatches on OptAxisType. For a value other than 0, 1 or 2 no case runs, and the ByRef
        ''' outputs keep whatever the caller passed in.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUwave(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint, ByRef OptAxisType As Integer)
            '31/03/2023

            Select Case OptAxisType
                Case 0
                    ReturnMaxMinUwaveXX(MyN, MyRYmin, MyRYmax, S)
                Case 1
                    ReturnMaxMinUwaveYY(MyN, MyRYmin, MyRYmax, S)
                Case 2
                    ReturnMaxMinUwaveComb(MyN, MyRYmin, MyRYmax, S)
            End Select

        End Sub
        ''' <summary>
        ''' Both bounds start at zero, so the range always includes zero: uWaveX values 2, 5, 3 give
        ''' min 0 and max 5.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUwaveXX(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0

            For J = 0 To S.uWaveX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, S.uWaveX(J))
                MyRYmin = Math.Min(MyRYmin, S.uWaveX(J))

            Next

        End Sub
        Public Shared Sub ReturnMaxMinUwaveYY(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0

            ' The loop count is taken from uWaveX while the values are read from uWaveY. uWaveY
            ' must therefore have at least as many entries as uWaveX.
            For J = 0 To S.uWaveX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, S.uWaveY(J))
                MyRYmin = Math.Min(MyRYmin, S.uWaveY(J))

            Next


        End Sub
        ''' <summary>
        ''' Uses the horizontal magnitude sqrt(x² + y²); for example x = 3 and y = 4 give 5. A
        ''' magnitude is never negative, so only the maximum is accumulated and the minimum stays at
        ''' the zero set above.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUwaveComb(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0

            For J = 0 To S.uWaveX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, Math.Sqrt(Math.Pow(S.uWaveX(J), 2) + Math.Pow(S.uWaveY(J), 2)))

            Next


        End Sub

        ''' <summary>
        ''' Same dispatch as the wave version, routed to the flow arrays uFlowX and uFlowY.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUflow(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint, ByRef OptAxisType As Integer)
            '31/03/2023

            Select Case OptAxisType
                Case 0
                    ReturnMaxMinUflowXX(MyN, MyRYmin, MyRYmax, S)
                Case 1
                    ReturnMaxMinUflowYY(MyN, MyRYmin, MyRYmax, S)
                Case 2
                    ReturnMaxMinUflowComb(MyN, MyRYmin, MyRYmax, S)
            End Select

        End Sub
        ''' <summary>
        ''' Scans uFlowX with zero as the starting bound, so all-negative values give max 0 and
        ''' all-positive values give min 0.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUflowXX(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)
            MyRYmin = 0
            MyRYmax = 0


            For J = 0 To S.uFlowX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, S.uFlowX(J))
                MyRYmin = Math.Min(MyRYmin, S.uFlowX(J))

            Next

        End Sub
        Public Shared Sub ReturnMaxMinUflowYY(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)
            MyRYmin = 0
            MyRYmax = 0

            ' As in the wave YY sub, the count comes from uFlowX, so uFlowY needs at least that
            ' many entries.
            For J = 0 To S.uFlowX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, S.uFlowY(J))
                MyRYmin = Math.Min(MyRYmin, S.uFlowY(J))

            Next

        End Sub
        ''' <summary>
        ''' Flow magnitude per entry, for example 6 and 8 give 10. The minimum stays at zero because
        ''' magnitudes cannot be negative.
        ''' </summary>
        Public Shared Sub ReturnMaxMinUflowComb(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)
            MyRYmin = 0
            MyRYmax = 0

            For J = 0 To S.uFlowX.GetUpperBound(0)

                MyRYmax = Math.Max(MyRYmax, Math.Sqrt(Math.Pow(S.uFlowX(J), 2) + Math.Pow(S.uFlowY(J), 2)))

            Next


        End Sub
        ''' <summary>
        ''' Plots bending moments. Myx takes the TOP moment and Myy the BOT moment of each result
        ''' entry, read from the _global fields when ShowGlobalsAxes is set. The combined case has
        ''' only the COMB fields and ignores that flag. The graph is drawn with a black pen and uses
        ''' moment rounding and units.
        ''' </summary>
        Public Shared Sub Draw_Pile_Moments(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                        ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                        ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            ' Any run-time error, such as PYpileRES being Nothing, jumps to L0. The graph is then
            ' left drawn only as far as it got.
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            ' ARRsize is an upper bound, not a count, so ReDim gives arrays exactly as long as
            ' PYpileRES.
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            ' An OptAxisType other than 0, 1 or 2 matches no case. The freshly ReDim'd arrays then
            ' stay all zero and a flat graph is drawn.
            Select Case OptAxisType
                Case 0
                    If ShowGlobalsAxes Then
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).MTOP_XX_global
                            Myy(I) = W.PYpileRES(I).MBOT_XX_global

                        Next
                    Else
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).MTOP_XX
                            Myy(I) = W.PYpileRES(I).MBOT_XX

                        Next
                    End If

                Case 1
                    If ShowGlobalsAxes Then
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).MTOP_YY_global
                            Myy(I) = W.PYpileRES(I).MBOT_YY_global

                        Next
                    Else
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).MTOP_YY
                            Myy(I) = W.PYpileRES(I).MBOT_YY

                        Next
                    End If

                Case 2
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).MTOP_COMB
                        Myy(I) = W.PYpileRES(I).MBOT_COMB

                    Next
            End Select

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy,
                              MOD_3D_Project.GeneralInfo.RoundM, MOD_3D_Project.Project3D.GeneralInfo.UnitM, False, True)

L0:
        End Sub
        ''' <summary>
        ''' Plots the moment capacity as a symmetric band. Each entry puts the same value in both
        ''' arrays, so every segment is constant. The band is drawn twice with a red pen of width 2:
        ''' first the positive capacity, then the mirrored negative capacity.
        ''' </summary>
        Public Shared Sub Draw_PileCap_Moment(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                        ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                        ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxType As Integer)
            On Error GoTo L0
            ' 29/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            ' The pen is created here and disposed at L0, so it is released on both the normal
            ' path and the error path.
            Dim MyPen As Pen = New Pen(Brushes.Red, 2)
            Dim ARRsize As Integer

            ARRsize = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            Select Case OptAxType
                Case 0

                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).McapXX
                        Myy(I) = W.PYpileRES(I).McapXX

                    Next
                Case 1

                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).McapYY
                        Myy(I) = W.PYpileRES(I).McapYY

                    Next
                Case 2

                    For I = 0 To ARRsize
                        ' The combined capacity is the vector length of the two axes: McapXX 30
                        ' and McapYY 40 give 50.
                        Myx(I) = Math.Sqrt(Math.Pow(W.PYpileRES(I).McapYY, 2) + Math.Pow(W.PYpileRES(I).McapXX, 2))
                        Myy(I) = Myx(I)

                    Next
            End Select

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundM, MOD_3D_Project.Project3D.GeneralInfo.UnitM, False, True, False)

            ' The same arrays are reused for the negative pass. Every slot is overwritten, so
            ' nothing carries over from the positive pass.
            Select Case OptAxType
                Case 0

                    For I = 0 To ARRsize
                        Myx(I) = -W.PYpileRES(I).McapXX
                        Myy(I) = -W.PYpileRES(I).McapXX

                    Next
                Case 1

                    For I = 0 To ARRsize
                        Myx(I) = -W.PYpileRES(I).McapYY
                        Myy(I) = -W.PYpileRES(I).McapYY

                    Next
                Case 2

                    For I = 0 To ARRsize
                        Myx(I) = -Math.Sqrt(Math.Pow(W.PYpileRES(I).McapYY, 2) + Math.Pow(W.PYpileRES(I).McapXX, 2))
                        Myy(I) = Myx(I)

                    Next
            End Select

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundM, MOD_3D_Project.Project3D.GeneralInfo.UnitM, False, True, False)


' Execution reaches here either after both draws or straight from On Error. Either way the red pen
' is disposed.
L0:
            MyPen.Dispose()
        End Sub

        ''' <summary>
        ''' Plots shear forces, with Myx from the TOP field and Myy from the BOT field, switching to
        ''' the _global fields when ShowGlobalsAxes is set. When Show_CapacityV is on, a capacity
        ''' band is then drawn in crimson, negative side first and positive side second.
        ''' </summary>
        Public Shared Sub Draw_Pile_Shears(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                            ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                            ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0
            ' 13/5/2021

            Dim ARRsize As Integer
            Dim I As Integer
            Dim Myx(), Myy() As Double
            Dim MyPen As Pen = New Pen(Brushes.Crimson, 2)

            ARRsize = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            Select Case OptAxisType
                Case 0
                    If ShowGlobalsAxes Then
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VTOP_XX_global
                            Myy(I) = W.PYpileRES(I).VBOT_XX_global

                        Next
                    Else
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VTOP_XX
                            Myy(I) = W.PYpileRES(I).VBOT_XX

                        Next
                    End If

                Case 1

                    If ShowGlobalsAxes Then
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VTOP_YY_global
                            Myy(I) = W.PYpileRES(I).VBOT_YY_global

                        Next
                    Else
                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VTOP_YY
                            Myy(I) = W.PYpileRES(I).VBOT_YY

                        Next
                    End If
                Case 2

                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).VTOP_COMB
                        Myy(I) = W.PYpileRES(I).VBOT_COMB
                    Next
            End Select

            ' Shears use force rounding and units (RoundF, UnitF), unlike the moment graphs.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True)

            ' The capacity band always reads VcapTOP and VcapTOPYY, whatever ShowGlobalsAxes says.
            ' It also reuses the arrays just drawn, overwriting every slot.
            If Show_CapacityV Then
                Select Case OptAxisType
                    Case 0

                        For I = 0 To ARRsize
                            Myx(I) = -W.PYpileRES(I).VcapTOP
                            Myy(I) = -W.PYpileRES(I).VcapTOP
                        Next
                    Case 1

                        For I = 0 To ARRsize
                            Myx(I) = -W.PYpileRES(I).VcapTOPYY
                            Myy(I) = -W.PYpileRES(I).VcapTOPYY
                        Next
                    Case 2

                        For I = 0 To ARRsize
                            ' Combined capacity, negated for the lower side: VcapTOP 6 and
                            ' VcapTOPYY 8 give -10 here and +10 in the second pass.
                            Myx(I) = -Math.Sqrt(Math.Pow(W.PYpileRES(I).VcapTOP, 2) + Math.Pow(W.PYpileRES(I).VcapTOPYY, 2))
                            Myy(I) = Myx(I)
                        Next

                End Select

                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True, False)

                Select Case OptAxisType
                    Case 0

                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VcapTOP
                            Myy(I) = W.PYpileRES(I).VcapTOP
                        Next
                    Case 1

                        For I = 0 To ARRsize
                            Myx(I) = W.PYpileRES(I).VcapTOPYY
                            Myy(I) = W.PYpileRES(I).VcapTOPYY
                        Next
                    Case 2

                        For I = 0 To ARRsize
                            Myx(I) = Math.Sqrt(Math.Pow(W.PYpileRES(I).VcapTOP, 2) + Math.Pow(W.PYpileRES(I).VcapTOPYY, 2))
                            Myy(I) = Myx(I)
                        Next

                End Select

                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True, False)

            End If

' Disposes the crimson pen on both the normal path and the error path.
L0:
            MyPen.Dispose()
        End Sub
        ''' <summary>
        ''' Plots lateral soil reaction per entry, with the same value in both arrays. The combined
        ''' case is the XX/YY vector length.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralSoilReactions(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                         ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                         ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            Select Case OptAxisType
                Case 0
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).HReaction_XX
                        Myy(I) = W.PYpileRES(I).HReaction_XX
                    Next
                Case 1
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).HReaction_YY
                        Myy(I) = W.PYpileRES(I).HReaction_YY
                    Next
                Case 2
                    For I = 0 To ARRsize
                        Myx(I) = Math.Sqrt(Math.Pow(W.PYpileRES(I).HReaction_XX, 2) + Math.Pow(W.PYpileRES(I).HReaction_YY, 2))
                        Myy(I) = Myx(I)
                    Next
            End Select


            ' The unit label is built as UnitF & "/" & UnitL, so the reaction is labelled per unit
            ' length.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF & "/" & MOD_3D_Project.Project3D.GeneralInfo.UnitL, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Plots the axial load, with Paxial as the top value and PaxialBot as the bottom value.
        ''' When OptShowCap is set, the capacity Pcap is drawn first with an orange fill and a red
        ''' pen. Because the load is painted afterwards, it appears on top of the capacity.
        ''' </summary>
        Public Shared Sub Draw_Pile_AxialLoadDistribution(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                         ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                         ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptShowCap As Boolean)
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            If OptShowCap = True Then

                For I = 0 To ARRsize
                    Myx(I) = W.PYpileRES(I).Pcap
                    Myy(I) = W.PYpileRES(I).Pcap
                Next

                ' This pen exists only inside the If block and is disposed right after its single
                ' use.
                Dim MyPen As Pen = New Pen(Color.Red, 2)
                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, Brushes.Orange, MyPen, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True)
                MyPen.Dispose()

            End If

            ' The arrays still hold Pcap from the capacity pass, but every slot is overwritten
            ' here.
            For I = 0 To ARRsize
                Myx(I) = W.PYpileRES(I).Paxial
                Myy(I) = W.PYpileRES(I).PaxialBot
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundF, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Lateral displacements go through Draw_Along_Points_Perp with displacement rounding and
        ''' units. The combined case reads the stored DxMax field rather than computing a magnitude
        ''' from DX and DY.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralDisplacements(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                        ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                        ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            Select Case OptAxisType
                Case 0
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).DX
                        Myy(I) = W.PYpileRES(I).DX
                    Next
                Case 1
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).DY
                        Myy(I) = W.PYpileRES(I).DY
                    Next
                Case 2
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).DxMax
                        Myy(I) = W.PYpileRES(I).DxMax
                    Next
            End Select

            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundDX, MOD_3D_Project.Project3D.GeneralInfo.UnitD, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Plots vertical displacement DZ with the same value in both arrays. OptAxisType is not
        ''' read, so every axis choice produces the same graph.
        ''' </summary>
        Public Shared Sub Draw_Pile_VerticalDisplacement(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                        ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                        ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ' Declaring the arrays with bounds sizes them directly, which has the same effect as
            ' the Dim plus ReDim used in the other subs.
            Dim Myx(ARRsize), Myy(ARRsize) As Double

            For I = 0 To ARRsize
                Myx(I) = W.PYpileRES(I).DZ
                Myy(I) = W.PYpileRES(I).DZ
            Next


            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundDX, MOD_3D_Project.Project3D.GeneralInfo.UnitD, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Plots rotations RX, RY or their vector length per entry; for example RX 0.003 and RY
        ''' 0.004 give 0.005. The graph uses displacement rounding but the literal unit label "Rad".
        ''' </summary>
        Public Shared Sub Draw_Pile_RotationDisplacements(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint,
                                      ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double,
                                      ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0
            '31/03/2023

            Dim I As Integer
            Dim Myx(), Myy() As Double
            Dim ARRsize As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim Myx(ARRsize), Myy(ARRsize)

            Select Case OptAxisType
                Case 0
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).RX
                        Myy(I) = W.PYpileRES(I).RX
                    Next
                Case 1
                    For I = 0 To ARRsize
                        Myx(I) = W.PYpileRES(I).RY
                        Myy(I) = W.PYpileRES(I).RY
                    Next
                Case 2
                    For I = 0 To ARRsize
                        Myx(I) = Math.Sqrt(Math.Pow(W.PYpileRES(I).RX, 2) + Math.Pow(W.PYpileRES(I).RY, 2))
                        Myy(I) = Math.Sqrt(Math.Pow(W.PYpileRES(I).RX, 2) + Math.Pow(W.PYpileRES(I).RY, 2))
                    Next
            End Select

            ' Rotations use the same Perp drawing routine as the displacement graphs, not
            ' Draw_Along_Points.
            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, Myx, Myy, MOD_3D_Project.GeneralInfo.RoundDX, "Rad", False, True)

L0:
        End Sub
    End Class
End Module
