' Finds extreme values in pile analysis results and fills arrays for drawing result diagrams.
' Per-point routines loop over one StressPoint's PYpileRES entries, the array routines call them
' once for each StressPoint and fold in the results, and the single-value functions return the
' larger absolute bound. The overloads without an array read MyRes.StressPoints. Most bounds start
' at zero, so a minimum never goes above 0 and a maximum never goes below 0. The Draw_ routines
' copy a chosen quantity into top and bottom arrays, pass them to Draw_Along_Points, and jump to
' L0 on any runtime error.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DrawHelicalPileResults
Imports HelixPile.MOD_HelicalPileResults

Partial Module MOD_PileClass

    Partial Public Class Pile

        ''' <summary>
        ''' Scans one stress point's HReaction_XX values. Both bounds start at 0, so entries of 3
        ''' and 5 give a minimum of 0 and a maximum of 5.
        ''' </summary>
        Public Sub ReturnMaxMinHreact(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)
            Dim j As Integer

            MyRYmin = 0
            MyRYmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyRYmax = Math.Max(MyRYmax, S.PYpileRES(j).HReaction_XX)
                MyRYmin = Math.Min(MyRYmin, S.PYpileRES(j).HReaction_XX)
            Next
        End Sub

        ''' <summary>
        ''' Uses the stored results in MyRes.StressPoints, so those results must already be filled.
        ''' </summary>
        Public Function ReturnMaxMomentXX() As Double
            Return ReturnMaxMomentXX(MyRes.StressPoints)
        End Function

        ''' <summary>
        ''' Returns the larger of the two magnitudes, with no sign. A minimum of -8 and a maximum of
        ''' 5 give 8.
        ''' </summary>
        Public Function ReturnMaxMomentXX(ByRef S() As StressPoint) As Double
            Dim MyTmin As Double, MyTmax As Double
            ReturnMaxMinMomentXX(MyTmin, MyTmax, S)
            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function

        ''' <summary>
        ''' Folds the per-point XX moment bounds over every stress point. Cap moments are left out
        ''' because False is passed for OptConsiderCAP.
        ''' </summary>
        Public Sub ReturnMaxMinMomentXX(ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S() As StressPoint)
            Dim i As Integer

            MyMmin = 0
            MyMmax = 0

            Dim tmmin As Double, tmMax As Double
            For i = 0 To S.GetUpperBound(0)

                ReturnMaxMinMomentXXbase(i, tmmin, tmMax, S(i), False)
                MyMmin = Math.Min(tmmin, MyMmin)
                MyMmax = Math.Max(tmMax, MyMmax)

            Next

        End Sub

        ''' <summary>
        ''' Checks both member ends (MBOT_XX and MTOP_XX) of every entry, so a peak at either end
        ''' counts.
        ''' </summary>
        Public Sub ReturnMaxMinMomentXXbase(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, OptConsiderCAP As Boolean)
            Dim j As Integer

            MyMmin = 0
            MyMmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MBOT_XX)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MTOP_XX)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(j).MBOT_XX)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(j).MTOP_XX)
            Next

            ' The cap moment is used as a symmetric envelope: McapXX of 12 raises the maximum to
            ' at least 12 and lowers the minimum to at most -12.
            If OptConsiderCAP = True Then
                For j = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(j).McapXX)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(j).McapXX)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Only a maximum is kept, and it starts at 0, so negative combined moments never show in
        ''' the result.
        ''' </summary>
        Public Sub ReturnMaxMomentXXComb(ByRef MyN As Integer, ByRef MyMmax As Double, ByRef S As StressPoint)
            Dim j As Integer

            MyMmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MBOT_COMB)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MTOP_COMB)
            Next

        End Sub

        ''' <summary>
        ''' YY counterpart of ReturnMaxMomentXX, also read from MyRes.StressPoints.
        ''' </summary>
        Public Function ReturnMaxMomentYY() As Double
            Return ReturnMaxMomentYY(MyRes.StressPoints)
        End Function

        ''' <summary>
        ''' Gives the larger magnitude of the YY bounds. A minimum of -8 and a maximum of 5 give 8.
        ''' </summary>
        Public Function ReturnMaxMomentYY(ByRef S() As StressPoint) As Double
            Dim MyTmin As Double, MyTmax As Double
            ReturnMaxMinMomentYY(MyTmin, MyTmax, S)
            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function

        ''' <summary>
        ''' Folds the per-point YY moment bounds over every stress point, with cap moments left out.
        ''' </summary>
        Public Sub ReturnMaxMinMomentYY(ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S() As StressPoint)
            Dim i As Integer

            MyMmin = 0
            MyMmax = 0

            Dim tmmin As Double, tmMax As Double
            For i = 0 To S.GetUpperBound(0)

                ' The five-argument overload below is chosen here by the argument count.
                ReturnMaxMinMomentYY(i, tmmin, tmMax, S(i), False)
                MyMmin = Math.Min(tmmin, MyMmin)
                MyMmax = Math.Max(tmMax, MyMmax)

            Next

        End Sub

        ''' <summary>
        ''' Same scan as the XX version, using the MBOT_YY, MTOP_YY and McapYY fields.
        ''' </summary>
        Public Sub ReturnMaxMinMomentYY(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, OptConsiderCAP As Boolean)
            Dim j As Integer

            MyMmin = 0
            MyMmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MBOT_YY)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(j).MTOP_YY)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(j).MBOT_YY)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(j).MTOP_YY)
            Next

            ' The YY cap moment is applied symmetrically in the same way, as +McapYY to the
            ' maximum and -McapYY to the minimum.
            If OptConsiderCAP = True Then
                For j = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(j).McapYY)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(j).McapYY)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Passes the cap-shear option through to the per-point routine.
        ''' </summary>
        Public Function ReturnMaxShearXX(OptIncludeShearCap As Boolean) As Double
            Return ReturnMaxShearXX(MyRes.StressPoints, OptIncludeShearCap)
        End Function

        ''' <summary>
        ''' Gives the larger magnitude of the XX shear bounds. The cap shears are included when
        ''' OptIncludeShearCap is set.
        ''' </summary>
        Public Function ReturnMaxShearXX(ByRef S() As StressPoint, OptIncludeShearCap As Boolean) As Double
            Dim MyTmin As Double, MyTmax As Double
            ReturnMaxMinShearXX(MyTmin, MyTmax, S, OptIncludeShearCap)
            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function


        ''' <summary>
        ''' Folds ReturnMaxMinShear over every stress point. The option is passed unchanged to each
        ''' call.
        ''' </summary>
        Public Sub ReturnMaxMinShearXX(ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S() As StressPoint, OptIncludeShearCap As Boolean)
            Dim i As Integer

            MyMmin = 0
            MyMmax = 0

            Dim tmmin As Double, tmMax As Double
            For i = 0 To S.GetUpperBound(0)
                ReturnMaxMinShear(i, tmmin, tmMax, S(i), OptIncludeShearCap)

                MyMmin = Math.Min(tmmin, MyMmin)
                MyMmax = Math.Max(tmMax, MyMmax)

            Next

        End Sub


        ''' <summary>
        ''' Scans the XX end shears of every entry. When cap shear is requested, it also scans the
        ''' XX and YY cap shears.
        ''' </summary>
        Public Sub ReturnMaxMinShear(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint, OptIncludeShearCap As Boolean)
            Dim j As Integer

            MyVmin = 0
            MyVmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VBOT_XX)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VTOP_XX)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VBOT_XX)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VTOP_XX)
            Next

            If OptIncludeShearCap = True Then

                ' Cap shears on the bottom side (VcapBOT, VcapBOTYY) can only raise the maximum.
                ' Those on the top side (VcapTOP, VcapTOPYY) can only lower the minimum.
                For j = 0 To S.PYpileRES.GetUpperBound(0)
                    MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VcapBOT) ' check shear cap
                    MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VcapBOTYY) ' check shear cap
                    MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VcapTOP) ' check shear cap
                    MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VcapTOPYY) ' check shear cap
                Next

                ' The minimum is never above zero at this point, so -Abs leaves it unchanged. With
                ' a maximum of 10 and a minimum of -4, the result stays -4.
                MyVmin = Math.Min(MyVmax, -Math.Abs(MyVmin))

            End If

        End Sub

        ''' <summary>
        ''' YY shear has no cap option, so only the member end shears are used.
        ''' </summary>
        Public Function ReturnMaxShearYY() As Double
            Return ReturnMaxShearYY(MyRes.StressPoints)
        End Function

        ''' <summary>
        ''' Gives the larger magnitude of the YY shear bounds.
        ''' </summary>
        Public Function ReturnMaxShearYY(ByRef S() As StressPoint) As Double
            Dim MyTmin As Double, MyTmax As Double
            ReturnMaxMinShearYY(MyTmin, MyTmax, S)
            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function

        ''' <summary>
        ''' Folds the per-point YY shear bounds over every stress point.
        ''' </summary>
        Public Sub ReturnMaxMinShearYY(ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S() As StressPoint)
            Dim i As Integer

            MyMmin = 0
            MyMmax = 0

            Dim tmmin As Double, tmMax As Double
            For i = 0 To S.GetUpperBound(0)
                ReturnMaxMinShearYY(i, tmmin, tmMax, S(i))

                MyMmin = Math.Min(tmmin, MyMmin)
                MyMmax = Math.Max(tmMax, MyMmax)

            Next

        End Sub

        ''' <summary>
        ''' Scans VBOT_YY and VTOP_YY at both ends of every entry.
        ''' </summary>
        Public Sub ReturnMaxMinShearYY(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)
            Dim j As Integer

            MyVmin = 0
            MyVmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VBOT_YY)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(j).VTOP_YY)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VBOT_YY)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(j).VTOP_YY)
            Next

        End Sub
        ''' <summary>
        ''' Uses MyRes.StressPoints for the DZ bounds.
        ''' </summary>
        Public Sub ReturnMaxMinDZ(ByRef MyDzmin As Double, ByRef MyDZmax As Double)
            Me.ReturnMaxMinDZ(MyDzmin, MyDZmax, MyRes.StressPoints)
        End Sub

        ''' <summary>
        ''' Reads DZ only from the first entry, PYpileRES(0), of each stress point, so each stress
        ''' point needs at least one entry.
        ''' </summary>
        Public Sub ReturnMaxMinDZ(ByRef MyDzmin As Double, ByRef MyDZmax As Double, ByRef S() As StressPoint)
            Dim i As Integer

            MyDzmin = 0
            MyDZmax = 0

            For i = 0 To S.GetUpperBound(0)

                MyDZmax = Math.Max(MyDZmax, S(i).PYpileRES(0).DZ)
                MyDzmin = Math.Min(MyDzmin, S(i).PYpileRES(0).DZ)

            Next

        End Sub

        ''' <summary>
        ''' Scans DZ over every entry of one stress point. The DX parameter names hold DZ values
        ''' here.
        ''' </summary>
        Public Sub ReturnMaxMinDZ(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)
            Dim j As Integer

            MyDXmin = 0
            MyDXmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(j).DZ)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(j).DZ)
            Next

        End Sub

        ''' <summary>
        ''' Per-point DX bounds. They start at 0, so all-positive displacements leave the minimum at
        ''' 0.
        ''' </summary>
        Public Sub ReturnMaxMinDX(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)
            Dim j As Integer

            MyDXmin = 0
            MyDXmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(j).DX)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(j).DX)
            Next

        End Sub

        ''' <summary>
        ''' Uses MyRes.StressPoints for the largest lateral DX magnitude.
        ''' </summary>
        Public Function ReturnMaxDispDX() As Double

            Return ReturnMaxDispDX(MyRes.StressPoints)

        End Function

        ''' <summary>
        ''' Gives the larger absolute DX bound. A minimum of -0.2 and a maximum of 0.15 give 0.2.
        ''' </summary>
        Public Function ReturnMaxDispDX(ByRef S() As StressPoint) As Double

            Dim MyTmin As Double, MyTmax As Double


            ReturnMaxMinDX(MyTmin, MyTmax, S)

            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function


        ''' <summary>
        ''' If S is Nothing, both bounds stay 0 and the loop is skipped.
        ''' </summary>
        Public Sub ReturnMaxMinDX(ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S() As StressPoint)

            Dim i As Integer
            MyDXmax = 0
            MyDXmin = 0

            If Not S Is Nothing Then

                Dim TMAX As Double, TMIN As Double

                For i = 0 To S.GetUpperBound(0)

                    ReturnMaxMinDX(i, TMIN, TMAX, S(i))

                    MyDXmax = Math.Max(TMAX, MyDXmax)
                    MyDXmin = Math.Min(TMIN, MyDXmin)

                Next

            End If

        End Sub

        ''' <summary>
        ''' Uses MyRes.StressPoints for the largest DY magnitude.
        ''' </summary>
        Public Function ReturnMaxDispDY() As Double

            Return ReturnMaxDispDY(MyRes.StressPoints)

        End Function

        ''' <summary>
        ''' Gives the larger absolute DY bound, with the sign dropped.
        ''' </summary>
        Public Function ReturnMaxDispDY(ByRef S() As StressPoint) As Double

            Dim MyTmin As Double, MyTmax As Double


            ReturnMaxMinDy(MyTmin, MyTmax, S)

            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function


        ''' <summary>
        ''' If S is Nothing, both DY bounds stay 0. Otherwise the per-point bounds are folded over
        ''' every stress point.
        ''' </summary>
        Public Sub ReturnMaxMinDy(ByRef MyDymin As Double, ByRef MyDymax As Double, ByRef S() As StressPoint)

            Dim i As Integer
            MyDymax = 0
            MyDymin = 0

            If Not S Is Nothing Then

                Dim TMAX As Double, TMIN As Double

                For i = 0 To S.GetUpperBound(0)

                    ReturnMaxMinDy(i, TMIN, TMAX, S(i))

                    MyDymax = Math.Max(TMAX, MyDymax)
                    MyDymin = Math.Min(TMIN, MyDymin)

                Next

            End If

        End Sub

        ''' <summary>
        ''' Scans DY over every entry of one stress point, starting both bounds at 0.
        ''' </summary>
        Public Sub ReturnMaxMinDy(ByRef MyN As Integer, ByRef MyDYmin As Double, ByRef MyDYmax As Double, ByRef S As StressPoint)

            Dim j As Integer

            MyDYmin = 0
            MyDYmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)

                MyDYmax = Math.Max(MyDYmax, S.PYpileRES(j).DY)
                MyDYmin = Math.Min(MyDYmin, S.PYpileRES(j).DY)

            Next

        End Sub

        ''' <summary>
        ''' Scans the RY rotation over every entry. The DX parameter names hold RY values here.
        ''' </summary>
        Public Sub ReturnMaxMinRY(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            Dim j As Integer

            MyDXmin = 0
            MyDXmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)

                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(j).RY)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(j).RY)

            Next

        End Sub

        ''' <summary>
        ''' Uses MyRes.StressPoints for the largest RY rotation magnitude.
        ''' </summary>
        Public Function ReturnMaxDispRY() As Double

            Return ReturnMaxDispRY(MyRes.StressPoints)

        End Function

        ''' <summary>
        ''' Gives the larger absolute RY bound.
        ''' </summary>
        Public Function ReturnMaxDispRY(ByRef S() As StressPoint) As Double

            Dim MyTmin As Double, MyTmax As Double


            ReturnMaxMinRY(MyTmin, MyTmax, S)

            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function


        ''' <summary>
        ''' If S is Nothing, both bounds stay 0. Otherwise the per-point RY bounds are folded over
        ''' every stress point.
        ''' </summary>
        Public Sub ReturnMaxMinRY(ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S() As StressPoint)

            Dim i As Integer
            MyDXmax = 0
            MyDXmin = 0

            If Not S Is Nothing Then

                Dim TMAX As Double, TMIN As Double

                For i = 0 To S.GetUpperBound(0)

                    ReturnMaxMinRY(i, TMIN, TMAX, S(i))

                    MyDXmax = Math.Max(TMAX, MyDXmax)
                    MyDXmin = Math.Min(TMIN, MyDXmin)

                Next

            End If

        End Sub

        ''' <summary>
        ''' Scans the RX rotation over every entry. The DX parameter names hold RX values here.
        ''' </summary>
        Public Sub ReturnMaxMinRX(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            Dim j As Integer

            MyDXmin = 0
            MyDXmax = 0

            For j = 0 To S.PYpileRES.GetUpperBound(0)

                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(j).RX)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(j).RX)

            Next

        End Sub

        ''' <summary>
        ''' Uses MyRes.StressPoints for the largest RX rotation magnitude.
        ''' </summary>
        Public Function ReturnMaxDispRX() As Double

            Return ReturnMaxDispRX(MyRes.StressPoints)

        End Function

        ''' <summary>
        ''' Gives the larger absolute RX bound.
        ''' </summary>
        Public Function ReturnMaxDispRX(ByRef S() As StressPoint) As Double

            Dim MyTmin As Double, MyTmax As Double


            ReturnMaxMinRX(MyTmin, MyTmax, S)

            Return Math.Max(Math.Abs(MyTmin), Math.Abs(MyTmax))

        End Function


        ''' <summary>
        ''' If S is Nothing, both bounds stay 0. Otherwise the per-point RX bounds are folded over
        ''' every stress point.
        ''' </summary>
        Public Sub ReturnMaxMinRX(ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S() As StressPoint)

            Dim i As Integer
            MyDXmax = 0
            MyDXmin = 0

            If Not S Is Nothing Then

                Dim TMAX As Double, TMIN As Double

                For i = 0 To S.GetUpperBound(0)

                    ReturnMaxMinRX(i, TMIN, TMAX, S(i))

                    MyDXmax = Math.Max(TMAX, MyDXmax)
                    MyDXmin = Math.Min(TMIN, MyDXmin)

                Next

            End If

        End Sub


        ''' <summary>
        ''' Gives only the largest DxMax of one stress point, starting from 0.
        ''' </summary>
        Public Sub ReturnMaxDxMax(ByRef MyN As Integer, ByRef MyDXmax As Double, ByRef S As StressPoint)

            Dim j As Integer

            MyDXmax = 0
            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(j).DxMax)
            Next

        End Sub


        ''' <summary>
        ''' Uses the resultant of the two rotations. RX of 0.003 and RY of 0.004 give 0.005. The
        ''' result is never negative.
        ''' </summary>
        Public Sub ReturnMaxRotMax(ByRef MyN As Integer, ByRef MyDXmax As Double, ByRef S As StressPoint)

            Dim j As Integer

            MyDXmax = 0
            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, Math.Sqrt(S.PYpileRES(j).RX ^ 2 + S.PYpileRES(j).RY ^ 2))
            Next

        End Sub

        ''' <summary>
        ''' Unlike the magnitude functions, this keeps the sign of the governing axial force. Pmax
        ''' 40 with Pmin -55 returns -55, and a tie returns the positive value.
        ''' </summary>
        Public Function ReturnMaxMinAxialCritical() As Double

            Dim MyPmax As Double, MyPmin As Double, Mycritical As Double
            ReturnMaxMinAxial(MyPmin, MyPmax, MyRes.StressPoints)

            If MyPmax >= Math.Abs(MyPmin) Then
                Mycritical = MyPmax
            Else
                Mycritical = MyPmin
            End If

            Return Mycritical

        End Function

        ''' <summary>
        ''' Uses MyRes.StressPoints for the axial bounds.
        ''' </summary>
        Public Sub ReturnMaxMinAxial(ByRef Pmin As Double, ByRef Pmax As Double)
            ReturnMaxMinAxial(Pmin, Pmax, MyRes.StressPoints)
        End Sub

        ''' <summary>
        ''' Folds the per-point axial bounds with the cap force left out. If S is Nothing, both
        ''' bounds stay 0.
        ''' </summary>
        Public Sub ReturnMaxMinAxial(ByRef MyDymin As Double, ByRef MyDymax As Double, ByRef S() As StressPoint)

            Dim i As Integer
            MyDymax = 0
            MyDymin = 0

            If Not S Is Nothing Then

                Dim TMAX As Double, TMIN As Double

                For i = 0 To S.GetUpperBound(0)

                    ReturnMaxMinP(i, TMIN, TMAX, S(i), False)

                    MyDymax = Math.Max(TMAX, MyDymax)
                    MyDymin = Math.Min(TMIN, MyDymin)

                Next

            End If

        End Sub

        ''' <summary>
        ''' The maximum comes from Paxial and the minimum from PaxialBot, so the two bounds come
        ''' from different fields.
        ''' </summary>
        Public Sub ReturnMaxMinP(ByRef MyN As Integer, ByRef MyPmin As Double, ByRef MyPmax As Double, ByRef S As StressPoint, OptConsiderCap As Boolean)
            Dim j As Integer

            MyPmin = 0
            MyPmax = 0

            ' The cap force follows the sign of Paxial. With Paxial of -20 and Pcap of 30, the
            ' minimum drops to at most -30. A Paxial of 0 counts as positive.
            If OptConsiderCap = True Then

                For j = 0 To S.PYpileRES.GetUpperBound(0)
                    MyPmax = Math.Max(MyPmax, S.PYpileRES(j).Paxial)
                    MyPmin = Math.Min(MyPmin, S.PYpileRES(j).PaxialBot)

                    If S.PYpileRES(j).Paxial >= 0 Then
                        MyPmax = Math.Max(MyPmax, S.PYpileRES(j).Pcap)
                    Else
                        MyPmin = Math.Min(MyPmin, -S.PYpileRES(j).Pcap)
                    End If
                Next

            Else

                For j = 0 To S.PYpileRES.GetUpperBound(0)
                    MyPmax = Math.Max(MyPmax, S.PYpileRES(j).Paxial)
                    MyPmin = Math.Min(MyPmin, S.PYpileRES(j).PaxialBot)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Unlike the loops above, both bounds come straight from the array helpers over tf_shaft,
        ''' with no zero seed in this routine.
        ''' </summary>
        Public Sub ReturnMaxMinSideShear(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)
            MyMmin = Array_FindMin(S.tf_shaft)
            MyMmax = Array_FindMax(S.tf_shaft)

        End Sub

        ''' <summary>
        ''' Bounds of the c array of one stress point, taken by the same array helpers.
        ''' </summary>
        Public Sub ReturnMaxMinSuOrC(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)

            MyMmin = Array_FindMin(S.c)
            MyMmax = Array_FindMax(S.c)

        End Sub

        ''' <summary>
        ''' OptAxisType 0 draws XX moments, 1 draws YY and 2 draws the combined moment. Any other
        ''' value leaves both arrays at zero. A new fill brush is returned through MyFillBrush, and
        ''' the caller holds it afterwards.
        ''' </summary>
        Public Sub Draw_Pile_Moments(ByRef g As Graphics, MyN As Integer, ByRef W As StressPoint, MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            ' Any runtime error jumps to L0, so nothing is drawn and MyFillBrush may keep its
            ' previous value.
            On Error GoTo L0

            Dim MyMTOP() As Double, MyMBOT() As Double, j As Integer
            Dim n1 As Integer = W.PYpileRES.GetUpperBound(0)
            ' The arrays match the entry count, so index j lines up with PYpileRES(j) when drawn.
            ReDim MyMTOP(n1), MyMBOT(n1)

            Select Case OptAxisType

                Case 0
                    ' The global-axis fields are used only for XX and YY. The combined case has no
                    ' global variant.
                    If DrawHelicalPileResults.ShowGlobalsAxes Then
                        For j = 0 To n1
                            MyMTOP(j) = W.PYpileRES(j).MTOP_XX_global
                            MyMBOT(j) = W.PYpileRES(j).MBOT_XX_global
                        Next
                    Else
                        For j = 0 To n1
                            MyMTOP(j) = W.PYpileRES(j).MTOP_XX
                            MyMBOT(j) = W.PYpileRES(j).MBOT_XX
                        Next
                    End If

                Case 1
                    If DrawHelicalPileResults.ShowGlobalsAxes Then
                        For j = 0 To n1
                            MyMTOP(j) = W.PYpileRES(j).MTOP_YY_global
                            MyMBOT(j) = W.PYpileRES(j).MBOT_YY_global
                        Next
                    Else
                        For j = 0 To n1
                            MyMTOP(j) = W.PYpileRES(j).MTOP_YY
                            MyMBOT(j) = W.PYpileRES(j).MBOT_YY
                        Next
                    End If

                Case 2
                    For j = 0 To n1
                        MyMTOP(j) = W.PYpileRES(j).MTOP_COMB
                        MyMBOT(j) = W.PYpileRES(j).MBOT_COMB
                    Next

            End Select

            MyFillBrush = New SolidBrush(MyG.ColorRange(MyN))
            ' Moments are drawn with the moment rounding and unit (RoundM, UnitM) from the
            ' project's general info.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, MyMTOP, MyMBOT, MOD_3D_Project.GeneralInfo().RoundM, Project3D.GeneralInfo.UnitM, False, True)
L0:
        End Sub

        ''' <summary>
        ''' Draws the cap moment as a symmetric band, once with positive values and once negated, in
        ''' a red pen 2 units wide. Top and bottom get the same value, so each segment is drawn at a
        ''' constant height.
        ''' </summary>
        Public Sub Draw_PileCap_Moment(ByRef g As Graphics, MyN As Integer, ByRef W As StressPoint, MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0

            Dim MyMTOP() As Double, MyMBOT() As Double, j As Integer
            Dim MyPen As Pen = New Pen(Brushes.Red, 2)
            Dim n1 As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim MyMTOP(n1), MyMBOT(n1)

            Select Case OptAxisType
                Case 0
                    For j = 0 To n1
                        MyMTOP(j) = W.PYpileRES(j).McapXX
                        MyMBOT(j) = W.PYpileRES(j).McapXX
                    Next

                Case 1
                    For j = 0 To n1
                        MyMTOP(j) = W.PYpileRES(j).McapYY
                        MyMBOT(j) = W.PYpileRES(j).McapYY
                    Next

                Case 2
                    For j = 0 To n1
                        ' Case 2 uses the resultant of the two cap moments. McapXX of 3 and McapYY
                        ' of 4 give 5.
                        MyMTOP(j) = Math.Sqrt(W.PYpileRES(j).McapXX ^ 2 + W.PYpileRES(j).McapYY ^ 2)
                        MyMBOT(j) = MyMTOP(j)
                    Next
            End Select


            MyFillBrush = New SolidBrush(MyG.ColorRange(MyN))
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, MyMTOP, MyMBOT, MOD_3D_Project.GeneralInfo().RoundM, Project3D.GeneralInfo.UnitM, False, True, False)

            ' The second pass mirrors the first with negated values, which produces the band below
            ' the axis.
            Select Case OptAxisType

                Case 0
                    For j = 0 To n1
                        MyMTOP(j) = -W.PYpileRES(j).McapXX
                        MyMBOT(j) = -W.PYpileRES(j).McapXX
                    Next

                Case 1
                    For j = 0 To n1
                        MyMTOP(j) = -W.PYpileRES(j).McapYY
                        MyMBOT(j) = -W.PYpileRES(j).McapYY
                    Next

                Case 2
                    For j = 0 To n1
                        MyMTOP(j) = -Math.Sqrt(W.PYpileRES(j).McapXX ^ 2 + W.PYpileRES(j).McapYY ^ 2)
                        MyMBOT(j) = MyMTOP(j)
                    Next
            End Select

            ' The first brush is disposed because its reference is about to be replaced. The
            ' second brush is the one left for the caller.
            MyFillBrush.Dispose()
            MyFillBrush = New SolidBrush(MyG.ColorRange(MyN))
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, MyMTOP, MyMBOT, MOD_3D_Project.GeneralInfo().RoundM, Project3D.GeneralInfo.UnitM, False, True, False)
' L0 comes before the Dispose, so the pen is released on both the normal path and the error path.
L0:
            MyPen.Dispose()
        End Sub

        ''' <summary>
        ''' Same axis codes as the moment drawing: 0 for XX, 1 for YY, 2 for combined. The top shear
        ''' of each entry goes into the left array and the bottom shear into the right array.
        ''' </summary>
        Public Sub Draw_Pile_Shears(ByRef g As Graphics, MyN As Integer, ByRef W As StressPoint, MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo L0

            Dim MyVLEFT() As Double, MyVRIGHT() As Double, j As Integer
            Dim n1 As Integer = W.PYpileRES.GetUpperBound(0)
            ReDim MyVLEFT(n1), MyVRIGHT(n1)

            Select Case OptAxisType
                Case 1
                    If DrawHelicalPileResults.ShowGlobalsAxes Then
                        For j = 0 To n1
                            MyVLEFT(j) = W.PYpileRES(j).VTOP_YY_global
                            MyVRIGHT(j) = W.PYpileRES(j).VBOT_YY_global
                        Next
                    Else
                        For j = 0 To n1
                            MyVLEFT(j) = W.PYpileRES(j).VTOP_YY
                            MyVRIGHT(j) = W.PYpileRES(j).VBOT_YY
                        Next
                    End If

                Case 0
                    If DrawHelicalPileResults.ShowGlobalsAxes Then
                        For j = 0 To n1
                            MyVLEFT(j) = W.PYpileRES(j).VTOP_XX_global
                            MyVRIGHT(j) = W.PYpileRES(j).VBOT_XX_global
                        Next
                    Else
                        For j = 0 To n1
                            MyVLEFT(j) = W.PYpileRES(j).VTOP_XX
                            MyVRIGHT(j) = W.PYpileRES(j).VBOT_XX
                        Next
                    End If

                Case 2
                    For j = 0 To n1
                        MyVLEFT(j) = W.PYpileRES(j).VTOP_COMB
                        MyVRIGHT(j) = W.PYpileRES(j).VBOT_COMB
                    Next

            End Select

            MyFillBrush = New SolidBrush(MyG.ColorRange(MyN))
            ' Shears are drawn with the force rounding and unit (RoundF, UnitF) rather than the
            ' moment ones.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, MyVLEFT, MyVRIGHT, MOD_3D_Project.GeneralInfo().RoundF, Project3D.GeneralInfo.UnitF, False, True)
L0:
        End Sub


    End Class


End Module
