Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MOD_DeepCalculator



    ''' <summary>
    ''' For each active spring with a positive Rankine active pressure, multiplies So by
    ''' SaNoFriction divided by that pressure, then logs the factor to tempECHO. Example: Fr = 30°
    ''' in radians gives sin 0.5 and Ka = 1/3; with Sv = 60 and c = 0 the pressure is 20, so
    ''' SaNoFriction = 22 gives factor 1.1 and So 30 becomes 33.
    ''' </summary>
    Public Sub RecheckSKo_ForWedgeSolution(ByVal MyN As Integer, ByVal MySide As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef tempECHO As String, ByRef MySpaceS As String)
        'This is the wedge solution

        Dim myTemp As Double
        Dim mysum As Double
        Dim myF As Double, MyKA As Double, MyCkp As Double
        Dim iex As Integer
        Dim LastIndex As Integer = -1
        tempECHO += MySpaceS & "* Examine if at-rest earth pressures have to be readjusted for wedge solution"

        If MySide = -1 Then
            For i As Integer = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    myF = MyW.SpLI(i).Fr(MyN)
                    ' Fr is used as an angle in radians, as System.Math.Sin expects.
                    MyKA = (1 - Sin(myF)) / (1 + Sin(myF))
                    ' Rankine active pressure; cohesion can make it zero or negative near the
                    ' surface.
                    myTemp = MyW.SvL(i, MyN) * MyKA - 2 * MyW.SpLI(i).c(MyN) * Sqrt(MyKA)
                    ' A non-positive pressure would give an infinite or sign-flipping factor, so
                    ' such springs keep their So unchanged.
                    If myTemp > 0 Then
                        MyW.SpLI(i).So(MyN) = MyW.SpLI(i).So(MyN) * MyW.SpLI(i).SaNoFriction(MyN) / myTemp
                        If MyW.SpLI(i).SoilIndex(MyN) <> LastIndex Then
                            ' The logged factor uses SaNoFriction and is rounded to 3 decimals, so a value
                            ' within 0.0005 of 1 is not logged.
                            mysum = Round(MyW.SpLI(i).SaNoFriction(MyN) / myTemp, 3)
                            If mysum <> 1 Then
                                tempECHO += MySpaceS & "* El. " & Round(MyW.RES.EL(i), 3) & ", sh.ko adjusted by factor " & Round(mysum, 3) & vbNewLine
                            End If
                            LastIndex = MyW.SpLI(i).SoilIndex(MyN)
                        End If
                    End If

                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    myF = MyW.SpLJ(i).Fr(MyN)
                    MyKA = (1 - Sin(myF)) / (1 + Sin(myF))
                    myTemp = MyW.SvL(i, MyN) * MyKA - 2 * MyW.SpLJ(i).c(MyN) * Sqrt(MyKA)
                    If myTemp > 0 Then
                        MyW.SpLJ(i).So(MyN) = MyW.SpLJ(i).So(MyN) * MyW.SpLJ(i).SaNoFriction(MyN) / myTemp
                        If MyW.SpLJ(i).SoilIndex(MyN) <> LastIndex Then
                            mysum = Round(MyW.SpLJ(i).SaNoFriction(MyN) / myTemp, 3)
                            If mysum <> 1 Then
                                tempECHO += MySpaceS & "* El. " & Round(MyW.RES.EL(i), 3) & ", sh.ko adjusted by factor " & Round(mysum, 3) & vbNewLine
                            End If
                            LastIndex = MyW.SpLJ(i).SoilIndex(MyN)
                        End If
                    End If
                End If
            Next i
        End If
        ' Right side mirrors the left but reads SvR and the SpRI/SpRJ springs.
        If MySide = 1 Then
            For i As Integer = 0 To MyW.Nd
                If MyW.SpRI(i).IsActive(MyN) Then
                    myF = MyW.SpRI(i).Fr(MyN)
                    MyKA = (1 - Sin(myF)) / (1 + Sin(myF))
                    myTemp = MyW.SvR(i, MyN) * MyKA - 2 * MyW.SpRI(i).c(MyN) * Sqrt(MyKA)
                    If myTemp > 0 Then
                        MyW.SpRI(i).So(MyN) = MyW.SpRI(i).So(MyN) * MyW.SpRI(i).SaNoFriction(MyN) / myTemp
                        If MyW.SpRI(i).SoilIndex(MyN) <> LastIndex Then
                            mysum = Round(MyW.SpRI(i).SaNoFriction(MyN) / myTemp, 3)
                            If mysum <> 1 Then
                                tempECHO += MySpaceS & "* El. " & Round(MyW.RES.EL(i), 3) & ", sh.ko adjusted by factor " & Round(mysum, 3) & vbNewLine
                            End If
                            LastIndex = MyW.SpRI(i).SoilIndex(MyN)
                        End If
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    myF = MyW.SpRJ(i).Fr(MyN)
                    MyKA = (1 - Sin(myF)) / (1 + Sin(myF))
                    myTemp = MyW.SvR(i, MyN) * MyKA - 2 * MyW.SpRJ(i).c(MyN) * Sqrt(MyKA)
                    If myTemp > 0 Then
                        MyW.SpRJ(i).So(MyN) = MyW.SpRJ(i).So(MyN) * MyW.SpRJ(i).SaNoFriction(MyN) / myTemp
                        If MyW.SpRJ(i).SoilIndex(MyN) <> LastIndex Then
                            mysum = Round(MyW.SpRJ(i).SaNoFriction(MyN) / myTemp, 3)
                            If mysum <> 1 Then
                                tempECHO += MySpaceS & "* El. " & Round(MyW.RES.EL(i), 3) & ", sh.ko adjusted by factor " & Round(mysum, 3) & vbNewLine
                            End If
                            LastIndex = MyW.SpRJ(i).SoilIndex(MyN)
                        End If
                    End If
                End If

            Next i

        End If

    End Sub

    ''' <summary>
    ''' Sets R to the magnitude of Sp for every active spring on the chosen side; an inactive spring
    ''' gets 0.
    ''' </summary>
    Public Sub Resist_Kp(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
        '       Passive side
        Dim iex As Integer
        If MySide = -1 Then
            For i As Integer = 0 To MyW.Nd
                ' The negated IsActive works as a mask: Abs removes any sign, so an active spring
                ' gets |Sp| and a false flag gives 0.
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sp(MyN) * -MyW.SpLI(i).IsActive(MyN))
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sp(MyN) * -MyW.SpLJ(i).IsActive(MyN))
            Next i
            ' The J spring of the last node is always left with no resistance, overwriting the
            ' value the loop just wrote.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For i As Integer = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sp(MyN) * -MyW.SpRI(i).IsActive(MyN))
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sp(MyN) * -MyW.SpRJ(i).IsActive(MyN))
            Next i
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    Public Sub Resist_Kp(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)
        '       We uae to Consider the space between the bottom of first Propped Ibot and the Prop Itop
        Dim MyOmega As Double
        Dim Myh As Double
        Dim iex As Integer
        If MySide = -1 Then
            ' At the top node only the J spring lies inside the span.
            iex = Itop
            MyW.SpLJ(iex).R(MyN) = Math.Abs(MyW.SpLJ(iex).Sp(MyN) * -MyW.SpLJ(iex).IsActive(MyN))
            For i As Integer = Itop + 1 To Ibot - 1
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sp(MyN) * -MyW.SpLI(i).IsActive(MyN))
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sp(MyN) * -MyW.SpLJ(i).IsActive(MyN))

            Next i
            iex = Ibot
            MyW.SpLI(iex).R(MyN) = Math.Abs(MyW.SpLI(iex).Sp(MyN) * -MyW.SpLI(iex).IsActive(MyN))
            ' Zeroed even when Ibot is above Nd, so the last J spring always ends with no
            ' resistance.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If

        If MySide = 1 Then
            iex = Itop
            MyW.SpRJ(iex).R(MyN) = Math.Abs(MyW.SpRJ(iex).Sp(MyN) * -MyW.SpRJ(iex).IsActive(MyN))
            For i As Integer = Itop + 1 To Ibot - 1
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sp(MyN) * -MyW.SpRI(i).IsActive(MyN))
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sp(MyN) * -MyW.SpRJ(i).IsActive(MyN))
            Next i
            iex = Ibot
            MyW.SpRI(iex).R(MyN) = Math.Abs(MyW.SpRI(iex).Sp(MyN) * -MyW.SpRI(iex).IsActive(MyN))
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub

    ''' <summary>
    ''' Sets R to So times MyMult for active springs; MyMult = 0.8 turns So = 50 into R = 40.
    ''' Because of Abs, a negative MyMult acts like its magnitude.
    ''' </summary>
    Public Sub Resist_Ko(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyMult As Double, ByVal MySide As Integer)
        'MyMult:    is used to reduce So for verifications (Soil Resistance Factors)
        'Passive side
        If MySide = -1 Then
            For i As Integer = 0 To MyW.Nd
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).So(MyN) * -MyW.SpLI(i).IsActive(MyN) * MyMult)
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).So(MyN) * -MyW.SpLJ(i).IsActive(MyN) * MyMult)
            Next i
            ' As in Resist_Kp, the last node's J spring ends with zero resistance.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For i As Integer = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).So(MyN) * -MyW.SpRI(i).IsActive(MyN) * MyMult)
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).So(MyN) * -MyW.SpRJ(i).IsActive(MyN) * MyMult)
            Next i
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub

    ''' <summary>
    ''' Hands each active spring with wall friction on the chosen side to
    ''' Resist_ReCALC_WallFriction_SoilSpring, along with that node's vertical stress, the side
    ''' label and sign, and the seismic accelerations. Springs with Fr of 0 or less, and inactive
    ''' springs, keep their existing R.
    ''' </summary>
    Public Sub Resist_ReCALC_WallFriction(ByVal MyN As Integer, ByVal RS_Side As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySpaceS As String, ByRef tempECHO As String, ByRef tempUserCode As General_SoilCode, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, _
                                           ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation)
        'OK, perhaps simplier than thought
        Dim MyAx As Double
        Dim MyAy As Double

        ' When EQ_Use is off, MyAx and MyAy stay at their default 0.
        If MyST.EQ_Use Then
            'Seismic Coefficients
            MyAx = Max(MyST.EQ_ax * RS_Side, 0)
            MyAy = MyST.EQ_ay
            ' Both accelerations are scaled by the first code entry's F_EQ factor.
            MyAx = MyAx * tempUserCode.S(0).F_EQ
            MyAy = MyAy * tempUserCode.S(0).F_EQ
        End If


        ' LastIndex is passed to every per-spring call on a side, with the spring and node index.
        Dim LastIndex As Integer = -1

        If OptRecordXML Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Recalculate passive soil pressures from wedge analysis with wall friction (if applicable)")
        End If

        'Recalc Passive Side Pressures
        'SoilPressures are not reduced by the SER (Soil Equilibrium Ratio)
        If RS_Side = -1 Then
            For i As Integer = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).SoilType(MyN) = 1 Then
                        'DEBUG STOP
                        i = i
                    End If

                    ' Friction-free springs are skipped, so their R keeps whatever an earlier Kp
                    ' or Ko pass set.
                    If MyW.SpLI(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpLI(i), MyN, MyST, MyW, LastIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "left", MyW.SvL(i, MyN), -1, Winst, Soils, MyI)
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpLJ(i), MyN, MyST, MyW, LastIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "left", MyW.SvL(i, MyN), -1, Winst, Soils, MyI)
                    End If
                End If
            Next i
            ' The last J spring is zeroed after the per-spring calls, so any value they wrote
            ' there is discarded.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If

        ' Reset so the right side starts with no soil index carried over from the left.
        LastIndex = -1
        If RS_Side = 1 Then
            For i As Integer = 0 To MyW.Nd
                If MyW.SpRI(i).IsActive(MyN) Then

                    If MyW.SpRI(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpRI(i), MyN, MyST, MyW, LastIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "right", MyW.SvR(i, MyN), 1, Winst, Soils, MyI)
                    End If
                End If

                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpRJ(i), MyN, MyST, MyW, LastIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "right", MyW.SvR(i, MyN), 1, Winst, Soils, MyI)
                    End If
                End If

            Next i

            ' Mirrors the left side: the last right-hand J spring ends with zero resistance.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0

        End If
    End Sub


End Module
