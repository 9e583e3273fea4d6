' Sizes and checks an eight-bolt base plate (end plate) that joins a strut, using LRFD factors.
' Each AutoDesign routine steps the bolt diameter up from 0.75 in by 1/8 in, then steps the plate
' thickness up from 0.5 in by 1/4 in. It calls a check routine on each pass and stops at the first
' pass that leaves C.BasePlate.OK true, then thickens the plate further while C.BasePlate.ShearOK
' is false. Check4TensionBasePlateBoltsLRFD turns moments, axial load and shears into bolt
' stresses and compares them with FShearBoltLRFD and FTensionBoltLRFD, then checks plate flexure,
' weld size, plate shear (RshearEndPlate4TBoltLRFD) and bolt bearing (RBearingBoltLRFD). All state
' passes through the ByRef C and RES: flags and sizes go to C, while demand/capacity pairs and
' NOTE/WARNING strings go to RES.
Imports System.Math

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator
        Public Sub AutoDesign4TensionBasePlateBoltslRFD(ByRef C As SteelConnection, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByVal MyStrutFy As Double, ByRef RES As SteelConnectionResults)


            Dim I As Integer
            Dim BoltD As Double, PlateT As Double
            Dim DesignCheckOK As String = ""
            Dim BoltOK As String = ""
            Dim TOK As String = ""
            Dim TweldOK As String = ""
            ' TweldOK first holds the bolt label (1 A325X, 2 A490X, 3 A325N, 4 A490N) for the
            ' messages; any other code leaves it empty. Weld notes are appended to it later.
            Select Case MyBoltType
                Case 1
                    TweldOK = "A325X"
                Case 2
                    TweldOK = "A490X"
                Case 3
                    TweldOK = "A325N"
                Case 4
                    TweldOK = "A490N"
            End Select
            ' The bolt search runs with the plate fixed at 0.5 in; thickness is searched only
            ' after a diameter is chosen.
            PlateT = 0.5
            For I = 0 To 6 'Try Start with 3/4 in Diameter Bolts

                ' I = 0..6 gives 0.75, 0.875, ... 1.5 in. If no diameter passes, BoltD stays at
                ' 1.5 in and BoltOK keeps the last warning.
                BoltD = 0.75 + I * 0.125
                Check4TensionBasePlateBoltsASD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    BoltOK = "NOTE: Autodesign for Base Plate Bolts converged. Bolts " & TweldOK & "," & "Diameter= " & BoltD & " in. "
                    BoltOK = BoltOK + vbCrLf
                    I = 7
                Else
                    BoltOK = "WARNING: Autodesign for Baseplate Bolts did not find solution because allowable bolt stresses are exceeded. Bolts " & TweldOK & "," & "Diameter= " & BoltD & " in. "
                    BoltOK = BoltOK + vbCrLf
                End If
            Next I
            ' The thickness runs from 0.5 to 2.5 in while the chosen BoltD stays fixed. If no
            ' thickness passes, PlateT ends at 2.5 in.
            For I = 0 To 8 'Try Start with 1/2 in End Plate Thickness
                PlateT = 0.5 + 0.25 * I
                Check4TensionBasePlateBoltsASD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    TOK = "NOTE: Autodesign for Baseplate Thickness Converged. Plate Thickness=" & PlateT & " in."
                    TOK = TOK + vbCrLf
                    I = 9
                Else
                    TOK = "WARNING: Autodesign for Baseplate Thickness did not find solution because allowable plate stresses are exceeded. Plate Thickness=" & PlateT & " in."
                    TOK = TOK + vbCrLf
                End If
            Next I
            Dim TweldsMin As Double
            ' RES.WeldStrengthStrut comes from the check calls above. Example: Fy = 50, tw = 0.3,
            ' faWeldsL = 5 gives 13.5 / 10 = 1.35, then 1.35 / 16 = 0.084375 on the next line.
            TweldsMin = 0.9 * C.Strut.Fy * MyTw1 / (2 * (RES.WeldStrengthStrut.faWeldsL))

            'FIND a fraction of 1/16
            TweldsMin = TweldsMin / 16.0
            If C.tWelds < TweldsMin Then
                ' Rounds up to the next sixteenth. 0.084375 * 16 + 0.5 = 1.85 rounds to 2, giving
                ' 0.125 in. Math.Round uses banker's rounding, so an exact whole-number product
                ' such as 2.0 + 0.5 stays at 2.
                C.tWelds = Round((TweldsMin * 16.0) + 0.5, 0) / 16.0
                TweldOK = TweldOK + "NOTE: Strut to End-Plate Weld Size Determined by 60% of Strut Web Strength : " & Round(TweldsMin, 4) & " in, Selected Welds= " & C.tWelds & " in."
                TweldOK = TweldOK + vbCrLf
            End If
            ' Keeps the larger of the stored minimum and this result.
            RES.TweldsMin = Max(RES.TweldsMin, TweldsMin)
            Dim PlateShearStr As String = ""
            ' ShearOK reflects the last check call, which is the final thickness pass. Up to nine
            ' more 1/4 in steps are tried, adding as much as 2.25 in.
            If Not C.BasePlate.ShearOK Then
                For I = 0 To 8
                    PlateT += 0.25
                    Check4TensionBasePlateBoltsASD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                    If C.BasePlate.ShearOK Then
                        PlateShearStr = ""
                        I = 9
                    Else : PlateShearStr = "WARNING: End Plate Autodesign did not find a reasonable plate thickness for shear capacity."
                    End If
                Next I
            End If
            ' The chosen sizes are written back only after all the searches finish.
            C.BasePlate.T = PlateT
            C.BasePlate.BoltD = BoltD

            ' The summary strings go in as one entry after the per-check notes already added by
            ' the trial calls.
            DesignCheckOK += BoltOK + TOK + TweldOK + PlateShearStr
            RES.TextWarnings.Add(DesignCheckOK)

            ' Re-runs the check at the final sizes so that RES.BasePlateRes holds values for the
            ' design actually chosen.
            Check4TensionBasePlateBoltsASD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
            ' Nbear is the strut flange thickness plus the plate thickness.
            RES.Nbear = MyTf1 + PlateT
        End Sub

        ''' <summary>
        ''' Checks one bolt diameter and plate thickness. The bolt stage alone sets C.BasePlate.OK
        ''' true or false; the later plate-flexure stage can only clear it. ShearOK is set by plate
        ''' shear and can then be cleared by bolt bearing.
        ''' </summary>
        Public Sub Check4TensionBasePlateBoltsLRFD(ByRef C As SteelConnection, ByVal MyBoltD As Double, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyT As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByVal MyStrutFy As Double, ByRef RES As SteelConnectionResults)
            ' The weld check further down reads RES.WeldStrengthStrut, so WeldStrength runs first.
            Call WeldStrength(C, RES)

            Dim Fa As Double, fa2 As Double, ABolt As Double, fv As Double, LGageAvg As Double, Va As Double
            'Baseplate Bolts
            'LRFD Thread.  AISC DSG2 pg 7-19


            'Check for inputs out of range.
            If LGageAvg > Min(MyBf1, MyBlimit) Then
                RES.TextWarnings.Add("WARNING: Center Of Base Plate Bolts (gage)= " & Round(LGageAvg, 2) & " in is greater than Strut flange landing width = " & Min(MyBf1, MyBlimit) & " in.")
            End If
            ' Only adds a warning; the check still runs for a diameter outside the 0.75 to 1.5 in
            ' range.
            If MyBoltD < 0.75 Or MyBoltD > 1.5 Then
                RES.TextWarnings.Add("WARNING: Bolt Diameter= " & MyBoltD & " in must be from 0.75 in to 1.50 in.")
            End If
            'Base bolts on one side subjected to tension AISC DS2 pg 7-19

            ABolt = (PI * (MyBoltD ^ 2)) / 4
            ' Strong-axis moment times 12 is divided by the flange centroid spacing D1 - Tf1.
            ' Example: Mxx = 10, D1 = 12, Tf1 = 0.5 gives 120 / 11.5 = 10.43.
            Fa = Abs(MyMxx) * 12 / (MyD1 - MyTf1)
            LGageAvg = MyBBoff / 2
            ' The weak-axis lever arm is BBoff / 2 plus one third of the narrower of the flange
            ' width and Blimit. Example: BBoff = 4, Bf1 = 6, Blimit = 8 gives 2 + 2 = 4.
            Dim BearingD As Double = Min(MyBlimit, MyBf1) / 3
            LGageAvg = BearingD + LGageAvg

            ' Continuing the example with Myy = 2: 10.43 / 2 + 24 / 4 / 2 = 5.22 + 3 = 8.22.
            Fa = Fa / 2 + Abs(MyMyy) * 12 / LGageAvg / 2
            ' Only negative P (uplift) adds tension. P = -10 makes Fa = 13.22; a positive P is
            ' ignored.
            If MyP < 0 Then Fa = Fa + Abs(MyP) / 2

            ' fa2 is the force per bolt (6.61 in the example). Fa itself is kept for the plate
            ' moment below.
            fa2 = Fa / 2

            Va = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5
            ' The resultant shear is shared equally by eight bolts.
            Va = Va / 8 'For 8 bolts
            ' Converts force to stress. For a 0.75 in bolt, ABolt = 0.4418, so 6.61 becomes 14.96
            ' ksi.
            fa2 = fa2 / ABolt
            fv = Va / ABolt
            Dim Fv35 As Double, Ft25 As Double
            ' Despite its name, Ft25 is the shear allowable, with a 0.75 factor. For A325N it is
            ' 48 * 0.75 = 36 ksi.
            Ft25 = FShearBoltLRFD(MyBoltType, 0.75)
            RES.BasePlateRes.BoltShearStress = fv
            RES.BasePlateRes.BoltShearStressMax = Ft25
            RES.BasePlateRes.BoltTensionStress = fa2
            RES.BasePlateRes.BoltTensionStressMax = 0
            ' If shear fails, no tension allowable is computed and BoltTensionStressMax stays 0.
            If fv <= Ft25 Then
                C.BasePlate.OK = True
                ' The tension allowable is reduced by the shear present. For A325N with fv = 10:
                ' sqrt(8100 - 325) * 0.75 = 66.1 ksi.
                Fv35 = FTensionBoltLRFD(MyBoltType, fv, 0.75)
                RES.BasePlateRes.BoltTensionStressMax = Fv35
                If Fv35 >= fa2 Then
                    C.BasePlate.OK = True
                    RES.TextWarnings.Add("NOTE: Base Plate Bolts Adequate. Bolt Tension= " & Round(fa2, 2) & " ksi < Allowable Tension=" & _
                      Round(Fv35, 2) & " ksi, Shear= " & Round(fv, 2) & " ksi < Allowable Shear= " & Round(Ft25, 2) & " ksi.")
                Else
                    C.BasePlate.OK = False
                    RES.TextWarnings.Add("WARNING: Base Plate Bolts NOT Adequate. Bolt Tension= " & Round(fa2, 2) & " ksi > Allowable Tension=" & _
                      Round(Fv35, 2) & " ksi, Shear= " & Round(fv, 2) & " ksi < Allowable Shear= " & Round(Ft25, 2) & " ksi.")
                End If
            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: Base Plate Bolts are NOT Adequate. Bolt Shear= " & Round(fv, 2) & " ksi> Allowable Shear= " & Round(Ft25, 2) & " ksi.")
            End If
            ' AISC DSG 9 Pg 9-6 Flexure in End Plate
            'DESIGN Flexcural Capacity BASE PLATE PER AISC DSG-9 Page 9-4

            Dim C1 As Double
            C1 = 0.9  'Assume flexural buckling controls (i.e. 0.9)
            Dim h As Double
            ' The effective plate width h is the smallest of B, Bf1 + 1 and Blimit.
            h = Min(MyB, (MyBf1 + 1))
            h = Min(h, MyBlimit)
            Dim Ca As Double
            Ca = CaBasePlateBoltsLRFD(MyBoltType, MyStrutFy, MyPlateFy)
            Dim X0 As Double, RatioA As Double

            ' X0 is the ratio of flange area to web area, with the web height taken between the
            ' flanges.
            X0 = Min(MyBf1, MyBlimit) * MyTf1 / ((MyD1 - 2 * MyTf1) * MyTw1)
            ' LGageAvg is reused here as the distance from the bolt to the weld, less a quarter of
            ' the bolt diameter.
            LGageAvg = MyWBoff - MyBoltD / 4 - 0.707 * MyTweld
            Dim MnNS As Double
            ' The trailing * 4 * LGageAvg / 4 reduces to * LGageAvg, and the moment uses half of
            ' Fa.
            MnNS = Ca * RatioA * X0 ^ (1 / 3) * (LGageAvg / MyBoltD) ^ 0.25 * (Fa / 2) * 4 * LGageAvg / 4
            'Solve for the End Plate Thickness Required.
            Dim TplateBoltOnFace As Double
            TplateBoltOnFace = C1 * MyPlateFy * h
            ' Required thickness is sqrt(4 Mn / (C1 Fy h)). Example: Mn = 20, Fy = 36, h = 6 gives
            ' sqrt(80 / 194.4) = 0.641 in.
            TplateBoltOnFace = (4 * MnNS / TplateBoltOnFace) ^ 0.5

            'Summary AISC DSG9 Page 9-4 t.min=((4*Mu/(C1*Fy*lp))^.5)

            TplateBoltOnFace = Max(TplateBoltOnFace, 0.5)
            ' After the 0.5 in floor, sections deeper than 14 get a 10% larger required thickness.
            If MyD1 > 14 Then TplateBoltOnFace = 1.1 * TplateBoltOnFace
            If TplateBoltOnFace <= MyT Then
                RES.TextWarnings.Add("NOTE: End Plate Adequate, Thickness= " & Round(MyT, 3) & " in >= Required Thickness= " & Round(TplateBoltOnFace, 3) & "in.")
            Else
                ' This stage only clears OK, so a passing plate leaves the bolt result unchanged.
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate NOT Adequate, Thickness= " & Round(MyT, 3) & " in < Required Thickness= " & Round(TplateBoltOnFace, 3) & "in.")
            End If
            RES.BasePlateRes.Trequired = TplateBoltOnFace

            Dim TweldsMin As Double
            TweldsMin = 0.9 * C.Strut.Fy * MyTw1 / (2 * (RES.WeldStrengthStrut.fyWeldsL))

            'FIND a fraction of 1/16
            TweldsMin = TweldsMin / 16.0
            ' Only warns; C.tWelds is not changed here.
            If C.tWelds < TweldsMin Then RES.TextWarnings.Add("WARNING: Existing Welds: " & Round(C.tWelds, 4) & " in from Strut to End Plate must develop at least 60% of Web Strength. Min weld size= " & TweldsMin & " in.")
            ' Overwrites the stored value; the AutoDesign routines then keep the larger value with
            ' Max.
            RES.TweldsMin = TweldsMin

            'Plate Shear check 'AISC DSG1 TABLE 9-4 PG 9-15
            Va = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5


            Dim ShearResult As Double
            ' 0.0625 in is added to the bolt diameter inside the function as a hole size. MyVxx is
            ' passed as Ry and MyVyy as Rx.
            ShearResult = RshearEndPlate4TBoltLRFD(MyB, MyW, MyT, MyBoltD, 0.0625, MyWBoff, MyBBoff, MyPlateFy, C.BasePlate.Fu, MyD1, MyTf1, MyVxx, MyVyy)
            ' ShearOK is set here; the bearing check below can only clear it.
            If ShearResult >= Va Then
                RES.TextWarnings.Add("NOTE: Existing End Plate shear capacity = " & Round(ShearResult, 2) & " k >= Required plate shear = " & Round(Va, 2) & " k.")
                C.BasePlate.ShearOK = True
            Else
                RES.TextWarnings.Add("WARNING: Existing End Plate NOT ADEQUATE. Shear capacity = " & Round(ShearResult, 2) & " k < Required Plate Shear = " & Round(Va, 2) & " k.")
                C.BasePlate.ShearOK = False
            End If
            RES.BasePlateRes.Shear = Va
            RES.BasePlateRes.ShearMax = ShearResult

            'Bolt Bearing Check'AISC DSG1 TABLE 9-4 PG 9-14
            Dim BearingOnP As Double
            Dim L1 As Double, L2 As Double
            ' L1 starts as the edge distance of the outer bolt. It is then capped by 2 * WBoff and
            ' by the gap between the inner bolt lines.
            L1 = ((MyW - MyD1) / 2) - MyWBoff
            L1 = Min(L1, 2 * MyWBoff) 'Bolt nearest the edge.
            L1 = Min(L1, Abs(MyD1 - 2 * MyWBoff)) 'Distance between bolts measured edge to edge
            L2 = MyB - MyBBoff
            ' Shear components are passed per bolt (divided by 8).
            BearingOnP = RBearingBoltLRFD(L1, L2, MyT, MyBoltD, MyPlateFy, C.BasePlate.Fu, MyVxx / 8, MyVyy / 8)
            Va = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 8
            RES.BasePlateRes.BoltBearing = Va
            RES.BasePlateRes.BoltBearingMax = BearingOnP

            ' Failing bearing clears ShearOK, so the AutoDesign shear loop keeps thickening the
            ' plate.
            If BearingOnP < Va Then
                RES.TextWarnings.Add("WARNING: End Plate Not Good. Extreme Bearing Force from Bolts= " & Round(Va, 2) & " k/ Bolt < Allowable Bear = " & Round(BearingOnP, 2) & " k/ Bolt.")
                C.BasePlate.ShearOK = False
            Else
                RES.TextWarnings.Add("NOTE: Extreme Bearing Force at End Plate from Bolts= " & Round(Va, 2) & " k/ Bolt >= Allowable Bear = " & Round(BearingOnP, 2) & " k/ Bolt.")
            End If


        End Sub
        ''' <summary>
        ''' Other type codes leave fmax and Fv at zero. Example: A325 with both Fy = 50 gives 1.548
        ''' * (50 / 93)^0.4 * (44 / 37.5)^0.5 = 1.548 * 0.780 * 1.083 = 1.308.
        ''' </summary>
        Public Function CaBasePlateBoltsLRFD(ByVal MyType As Integer, ByVal MyStrutFy As Double, ByVal MyPlateFy As Double) As Double
            'AISC ASD 9th Edition Table 8-2A
            'Formula EQ1 AISC DG 16 pg 32-6.  Applies to 0.75-1.5 in Bolt Diamter
            '"Design of Steel Structures"Gaylord and McGuire Second Edition
            'LRFD Fmax= 93 ksi, Fv=62.4 ksi.  See Table 9.3 pg 9-13
            'Reduction Factor= 1.548
            'Design= 115 ksi, Fv= 54 ksi, Reducton Factor= 1.7
            'Fv= 62.5ksi,Design Fmax/2.43


            Dim fmax As Double, Fv As Double
            Select Case MyType
                Case 1 'A325X
                    fmax = 93 : Fv = 44
                Case 2 'A490X
                    fmax = 115 : Fv = 54
                Case 3 'A325N
                    fmax = 93 : Fv = 44
                Case 4 'A490N
                    fmax = 115 : Fv = 54
            End Select

            CaBasePlateBoltsLRFD = 1.548 * ((MyStrutFy + MyPlateFy) * 0.5 / fmax) ^ 0.4 * (Fv / (0.75 * MyPlateFy)) ^ 0.5
        End Function

        ''' <summary>
        ''' Returns sqrt(Ft^2 - k fv^2) times MyFreduction. Ft is 90 for A325 and 113 for A490; k
        ''' depends on the type. Type codes outside 1 to 4 return 0.
        ''' </summary>
        Public Function FTensionBoltLRFD(ByVal MyType As Integer, ByVal MyShearStress As Double, ByVal MyFreduction As Double) As Double
            'Calculates Tension Allowable Bolt Tension Stress Ftm psi, With applied Shear Force
            'ref. manual of Steel Construction Load and resistance facror design 13th Ed pg 7-24
            'See also Get BOLT Fti=Fti*MyFreduction
            Dim fta As Double
            'Ft' should be 90 ksi for 3/4 to an inch diameter bolts with Fnt=90 ksi                 
            Select Case MyType
                Case 1
                    'A325X
                    fta = 90 ^ 2 - 2.25 * MyShearStress ^ 2
                    ' A negative value under the root gives zero allowable tension. For A325X this
                    ' happens once fv exceeds 90 / 1.5 = 60 ksi.
                    If fta >= 0 Then
                        fta = fta ^ 0.5
                    Else : fta = 0
                    End If
                Case 2
                    'A490X
                    fta = 113 ^ 2 - 2.27 * MyShearStress ^ 2
                    If fta >= 0 Then
                        fta = fta ^ 0.5
                    Else : fta = 0
                    End If
                Case 3
                    'A325N
                    fta = 90 ^ 2 - 3.25 * MyShearStress ^ 2
                    If fta >= 0 Then
                        fta = fta ^ 0.5
                    Else : fta = 0
                    End If
                Case 4
                    'A490N
                    fta = 113 ^ 2 - 3.54 * MyShearStress ^ 2
                    If fta >= 0 Then
                        fta = fta ^ 0.5
                    Else : fta = 0
                    End If
            End Select
            Return fta * MyFreduction
        End Function

        ''' <summary>
        ''' MyType is a Double, so only exact values 1 to 4 match a case; anything else returns 0.
        ''' </summary>
        Public Function FShearBoltLRFD(ByVal MyType As Double, ByVal MyFreduction As Double) As Double
            Dim fv As Double
            Select Case MyType
                Case 1
                    'A325X
                    fv = 60
                Case 2
                    'A490X
                    fv = 75
                Case 3
                    'A325N
                    fv = 48
                Case 4
                    'A490N
                    fv = 60
            End Select
            Return fv * MyFreduction
        End Function

        ''' <summary>
        ''' Finds the smallest per-bolt capacity over block-shear paths that enclose J bolt columns
        ''' and K bolt rows, limits it by gross shear yielding, and then multiplies by eight bolts.
        ''' </summary>
        Public Function RshearEndPlate4TBoltLRFD(ByVal MyB As Double, ByVal MyW As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyBoltDH As Double, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyPlateFy As Double, ByVal MyPlateFu As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal Ry As Double, ByVal Rx As Double) As Double
            Dim I As Integer, J As Integer, K As Integer
            Dim Xd(4, 2) As Double
            Dim Yd(4, 2) As Double
            Dim Yedge As Double
            Dim NBolts As Integer = 8
            Dim Rblock As Double, RgrossW As Double, RgrossB As Double
            Dim Rmin As Double = 0
            ' From here on, MyBoltD is the hole diameter.
            MyBoltD = MyBoltD + MyBoltDH
            Rx = Abs(Rx)
            Ry = Abs(Ry)
            ' MyD1 becomes the spacing between the two bolt groups.
            MyD1 = MyD1 - MyTf1
            'Bolt distances across the plate width
            Xd(1, 1) = (MyW - MyD1) / 2 - MyWBoff
            Xd(2, 1) = Xd(1, 1) + 2 * MyWBoff
            Xd(1, 2) = Xd(1, 1)
            Xd(2, 2) = Xd(2, 1)
            Xd(3, 1) = Xd(1, 1) + MyD1
            Xd(4, 1) = Xd(2, 2) + MyD1
            Xd(3, 2) = Xd(3, 1)
            Xd(4, 2) = Xd(4, 1)
            'Bolt distances along the plate length
            Yedge = (MyB - MyBBoff) / 2
            For I = 1 To 4
                Yd(I, 1) = Yedge
                Yd(I, 2) = Yedge + MyBBoff
            Next I
            'Gross section shear yielding per bolt
            RgrossB = 0.9 * MyPlateFy * MyT * Min(0.85 * MyB, MyB - 2 * MyBoltD) / NBolts
            RgrossW = 0.9 * MyPlateFy * MyT * Min(0.85 * MyW, MyW - 4 * MyBoltD) / NBolts
            ' Rx and Ry are already absolute values, so exactly one block-shear branch below runs
            ' for any input.
            Rmin = 1000000000.0
            Dim Rnet As Double, Ant As Double, Anv As Double, Agt As Double, Agv As Double
            'Block shear
            If Rx >= 0 And Ry = 0 Then
                For J = 1 To 4
                    For K = 1 To 2
                        Agt = MyT * Yd(J, K)
                        Agv = MyT * Xd(J, K)
                        ' K rows cut K - 0.5 holes; K = 2 removes 1.5 hole diameters.
                        Ant = Agt - (MyBoltD * K - MyBoltD / 2)
                        Anv = Agv - (MyBoltD * J - MyBoltD / 2)
                        ' The larger net tension area decides which of the yield and fracture
                        ' combinations is used.
                        If Ant >= 0.6 * Anv Then
                            Rblock = 0.75 * (0.6 * MyPlateFy * Agv + MyPlateFu * Ant) / (J * K)
                        Else
                            Rblock = 0.75 * (0.6 * MyPlateFu * Anv + MyPlateFy * Agt) / (J * K)
                        End If
                        If Rblock < Rmin Then Rmin = Rblock
                    Next K
                Next J
            End If
            ' The same search as above with the tension and shear axes swapped, for force along
            ' the other direction.
            If Rx = 0 And Ry > 0 Then
                For J = 1 To 4
                    For K = 1 To 2
                        Agt = MyT * Xd(J, K)
                        Agv = MyT * Yd(J, K)
                        Ant = Agt - (MyBoltD * J - MyBoltD / 2)
                        Anv = Agv - (MyBoltD * K - MyBoltD / 2)
                        If Ant >= 0.6 * Anv Then
                            Rblock = 0.75 * (0.6 * MyPlateFy * Agv + MyPlateFu * Ant) / (J * K)
                        Else
                            Rblock = 0.75 * (0.6 * MyPlateFu * Anv + MyPlateFy * Agt) / (J * K)
                        End If
                        If Rblock < Rmin Then Rmin = Rblock
                    Next K
                Next J
            End If
            ' With both components present, takes the smaller of gross yielding at 0.45 Fy and net
            ' fracture at 0.6375 Fu (0.75 * 0.85) over both planes.
            If Rx > 0 And Ry > 0 Then
                For J = 1 To 4
                    For K = 1 To 2
                        Agt = MyT * Yd(J, K)
                        Agv = MyT * Xd(J, K)
                        Ant = Agt - (MyBoltD * K - MyBoltD / 2)
                        Anv = Agv - (MyBoltD * J - MyBoltD / 2)
                        Rblock = 0.75 * 0.6 * MyPlateFy * (Agt + Agv) / (J * K)
                        Rnet = 0.6375 * MyPlateFu * (Anv + Ant) / (J * K)
                        Rblock = Min(Rblock, Rnet)
                        If Rblock < Rmin Then Rmin = Rblock
                    Next K
                Next J
            End If
            ' Gross yielding is added only for components that are nonzero. With no shear at all,
            ' the block-shear minimum stands alone.
            If Rx > 0 And Ry = 0 Then
                Rmin = Min(Rmin, RgrossB)
            End If
            If Rx = 0 And Ry > 0 Then
                Rmin = Min(RgrossW, Rmin)
            End If
            If Rx > 0 And Ry > 0 Then
                Rmin = Min(Rmin, RgrossW)
                Rmin = Min(Rmin, RgrossB)
            End If
            ' Converts the governing per-bolt value back to a total for eight bolts.
            Return Rmin * NBolts
        End Function

        ''' <summary>
        ''' Bearing capacity is min(Lc, 2) * Fu * t * d. Lc is the clear edge distance along the
        ''' force direction, found from L1 and L2.
        ''' </summary>
        Public Function RBearingBoltLRFD(ByVal MyL1 As Double, ByVal MyL2 As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyFy As Double, ByVal MyFu As Double, ByVal Rx As Double, ByVal Ry As Double) As Double
            Dim Theta As Double, Le As Double
            Dim R As Double = (Rx ^ 2 + Ry ^ 2) ^ 0.5
            'Angle of the resultant bolt force
            Theta = Acos(Rx / R)
            If Theta > 0 Then
                ' Acos returns 0 to pi, so Sin is never negative; the distance along the force is
                ' then capped by L1.
                Le = MyL2 / Abs(Sin(Theta))
            Else
                Le = MyL1
            End If
            If Le > MyL1 Then Le = MyL1
            'Clear edge distance
            Le = Le - MyBoltD / 2
            ' Example: L1 = 2, force along x, d = 0.75, Fu = 58, t = 0.75. Then Lc = 1.625 and
            ' min(94.25, 116) * 0.5625 = 53.0 per bolt.
            R = Le * MyFu
            R = Min(R, 2 * MyFu)
            R = R * MyT * MyBoltD
            Return R
        End Function

        ''' <summary>
        ''' Follows the same sequence as the four-bolt routine, but calls
        ''' Check8TensionBasePlateBoltsLRFD, passes MyStrutFy, and searches thicknesses up to 3.0
        ''' in.
        ''' </summary>
        Public Sub AutoDesign8TensionBasePlateBoltsLRFD(ByRef C As SteelConnection, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByVal MyStrutFy As Double, ByRef RES As SteelConnectionResults)


            Dim I As Integer
            Dim BoltD As Double, PlateT As Double
            Dim DesignCheckOK As String = ""
            Dim BoltOK As String = ""
            Dim TOK As String = ""
            Dim TweldOK As String = ""
            Select Case MyBoltType
                Case 1
                    TweldOK = "A325X"
                Case 2
                    ' The NOT PERMITTED wording is only message text; the type code still goes to
                    ' the check and the search still runs.
                    TweldOK = "A490X ARE NOT PERMITTED"
                Case 3
                    TweldOK = "A325N"
                Case 4
                    TweldOK = "A490N ARE NOT PERMITTED"
            End Select
            PlateT = 0.5
            For I = 0 To 6 'Try Start with 3/4 in Diameter Bolts

                BoltD = 0.75 + I * 0.125
                Check8TensionBasePlateBoltsLRFD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, MyStrutFy, RES)
                If C.BasePlate.OK = True Then
                    BoltOK = "NOTE: Autodesign for Base Plate Bolts converged. Bolts " & TweldOK & "," & "Diameter= " & BoltD & " in. "
                    BoltOK = BoltOK + vbCrLf
                    I = 7
                Else
                    BoltOK = "WARNING: Autodesign for Baseplate Bolts did not find solution because allowable bolt stresses are exceeded. Bolts " & TweldOK & "," & "Diameter= " & BoltD & " in. "
                    BoltOK = BoltOK + vbCrLf
                End If
            Next I
            ' Thickness runs from 0.5 to 3.0 in; 11 steps past the bound of 10 to stop early.
            For I = 0 To 10 'Try Start with 1/2 in End Plate Thickness
                PlateT = 0.5 + 0.25 * I
                Check8TensionBasePlateBoltsLRFD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, MyStrutFy, RES)
                If C.BasePlate.OK = True Then
                    TOK = "NOTE: Autodesign for Baseplate Thickness Converged. Plate Thickness=" & PlateT & " in."
                    TOK = TOK + vbCrLf
                    I = 11
                Else
                    TOK = "WARNING: Autodesign for Baseplate Thickness did not find solution because allowable plate stresses are exceeded. Plate Thickness=" & PlateT & " in."
                    TOK = TOK + vbCrLf
                End If
            Next I
            Dim TweldsMin As Double
            TweldsMin = 0.9 * C.Strut.Fy * MyTw1 / (2 * (RES.WeldStrengthStrut.faWeldsL))

            'FIND a fraction of 1/16
            TweldsMin = TweldsMin / 16.0
            If C.tWelds < TweldsMin Then
                C.tWelds = Round((TweldsMin * 16.0) + 0.5, 0) / 16.0
                TweldOK = TweldOK + "NOTE: Strut to End-Plate Weld Size Determined by 60% of Strut Web Strength : " & Round(TweldsMin, 4) & " in, Selected Welds= " & C.tWelds & " in."
                TweldOK = TweldOK + vbCrLf
            End If
            ' As above, RES keeps the larger weld minimum.
            RES.TweldsMin = Max(RES.TweldsMin, TweldsMin)
            Dim PlateShearStr As String = ""
            ' Up to nine more 1/4 in steps are tried while plate shear or bearing still fails.
            If Not C.BasePlate.ShearOK Then
                For I = 0 To 8
                    PlateT += 0.25
                    Check8TensionBasePlateBoltsLRFD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, MyStrutFy, RES)
                    If C.BasePlate.ShearOK Then
                        PlateShearStr = ""
                        I = 9
                    Else : PlateShearStr = "WARNING: End Plate Autodesign did not find a reasonable plate thickness for shear capacity."
                    End If
                Next I
            End If

            DesignCheckOK += BoltOK + TOK + TweldOK + PlateShearStr
            RES.TextWarnings.Add(DesignCheckOK)
            ' Here the sizes are stored after the messages are posted; the final check below uses
            ' these values.
            C.BasePlate.T = PlateT
            C.BasePlate.BoltD = BoltD

            ' A final run at the chosen sizes leaves RES describing the final design.
            Check8TensionBasePlateBoltsLRFD(C, BoltD, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, PlateT, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, MyStrutFy, RES)
            RES.Nbear = MyTf1 + PlateT
        End Sub


    End Class

End Module
