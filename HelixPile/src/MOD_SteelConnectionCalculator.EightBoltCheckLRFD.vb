Imports HelixPile.MOD_SteelConnectionData

Partial Module MOD_SteelConnectionCalculator
    Partial Class SteelConnectionCalculator

        ''' <summary>
        ''' Forces are in kips, dimensions in inches and stresses in ksi, as in the messages. Each
        ''' check adds a note or warning to RES and goes on to the next; none stops the Sub.
        ''' </summary>
        Public Sub Check8TensionBasePlateBoltsLRFD(ByRef C As SteelConnection, ByVal MyBoltD As Double, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyT As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByVal MyStrutFy As Double, ByRef RES As SteelConnectionResults)
            'O.	Method provides a preliminary check of 8 tension bolt connection for base plate design.
            'O.	Method develops tension and shear in bolts using table design XVI-(4).
            'O.	Base Plate and strength are not reviewed.
            'O.	Tension Bolt is checked for shear and tension.
            'O.	Thickness required for 8 T bolt configuration is evaluated and compared with input thickness.
            'O.	Reference AISC LRFD Vol 2.
            Const PHI As Double = 0.75
            ' Must run before the weld check below, which reads RES.WeldStrengthStrut.fyWeldsL.
            WeldStrength(C, RES)
            'O.	Check bolt strength and spacing
            Dim ABolt As Double = Math.PI * MyBoltD ^ 2 / 4.0#
            'O. Both flanges take the tension, only work point is important
            'O.  AISC table XVI-4 Case 2 Tension Bolts, Square pattern with 4 T Bolts in Groups of Two three row b=2
            'O.    Note: W=2*w+A' for two groups of bolts
            Dim DesignTension, DesignShear As Double
            Dim MyBfD As Double
            Dim DesignAxialComp As Double
            ' The factor 12 converts a moment in foot units to inch units. Dividing by the lever
            ' arm D1-Tf1 gives the flange force; Mxx=50, D1=12, Tf1=0.5 gives 600/11.5 = 52.2.
            DesignTension = Math.Abs(MyMxx) * 12.0# / (MyD1 - MyTf1)
            MyBfD = MyBBoff
            Dim MyBfR As Double = Math.Min(MyBlimit, MyBf1) / 3.0#
            ' Weak-axis lever arm: a third of the smaller of Blimit and Bf1, plus the bearing
            ' offset.
            MyBfD = MyBfR + MyBfD
            'O.   Assume two bolt columns share bending forces
            DesignTension = DesignTension / 2.0# + Math.Abs(MyMyy) * 12.0# / MyBfD / 2.0#
            If MyP < 0 Then
                'O.    Compression is present
                DesignTension += Math.Abs(MyP) / 2.0#
            End If
            ' Per-bolt tension, used for both the bolt stress check and the plate thickness.
            DesignAxialComp = DesignTension / 3.0#
            ' Resultant shear is shared equally by 8 bolts here; the bearing check below uses 16.
            DesignShear = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 8.0#
            Dim UnitAxialComp As Double = DesignAxialComp / ABolt
            Dim UnitShear As Double = DesignShear / ABolt
            Dim UnitTension As Double
            Dim UnitShearMax As Double
            UnitShearMax = FShearBoltLRFD(MyBoltType, PHI)
            RES.BasePlateRes.BoltShearStress = UnitShear
            RES.BasePlateRes.BoltShearStressMax = UnitShearMax
            RES.BasePlateRes.BoltTensionStress = UnitAxialComp
            RES.BasePlateRes.BoltTensionStressMax = 0.0#
            ' Tension capacity depends on the acting shear stress, so it is computed only when
            ' shear passes. Otherwise BoltTensionStressMax stays 0.
            If UnitShear <= UnitShearMax Then
                C.BasePlate.OK = True
                'O.    change PHI shear to PHI tension
                UnitTension = FTensionBoltLRFD(MyBoltType, UnitShear, PHI)
                RES.BasePlateRes.BoltTensionStressMax = UnitTension
                If UnitTension >= UnitAxialComp Then
                    C.BasePlate.OK = True
                    RES.TextWarnings.Add("NOTE: Base Plate Bolts Adequate. Bolt Tension= " & Math.Round(UnitAxialComp, 2).ToString & " ksi < Allowable Tension=" & Math.Round(UnitTension, 2).ToString & " ksi, Shear= " & Math.Round(UnitShear, 2).ToString & " ksi < Allowable Shear= " & Math.Round(UnitShearMax, 2).ToString & " ksi.")
                Else
                    C.BasePlate.OK = False
                    RES.TextWarnings.Add("WARNING: Base Plate Bolts NOT Adequate. Bolt Tension= " & Math.Round(UnitAxialComp, 2).ToString & " ksi > Allowable Tension=" & Math.Round(UnitTension, 2).ToString & " ksi, Shear= " & Math.Round(UnitShear, 2).ToString & " ksi < Allowable Shear= " & Math.Round(UnitShearMax, 2).ToString & " ksi.")
                End If
            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: Base Plate Bolts are NOT Adequate. Bolt Shear= " & Math.Round(UnitShear, 2).ToString & " ksi> Allowable Shear= " & Math.Round(UnitShearMax, 2).ToString & " ksi.")
            End If

            'O.  Check thickness of the plate
            'O.      Design Parameters
            'O.       Bolts diameter=MyBoltD
            'O.       Bolt Group Hole Spacing=MyWBoff
            'O.       Bolt Bearing Hole Spacing=MyBBoff
            'O.       Column Member Depth =MyD1
            'O.       Tension Flange on Beam=MyBf1
            'O.       Assume 1 in above flange
            Dim BasePlateEffectiveWidth As Double = Math.Min(MyB, MyBf1 + 1.0#)
            BasePlateEffectiveWidth = Math.Min(BasePlateEffectiveWidth, MyBlimit)
            Dim Pfeta As Double = Me.CaBasePlateBoltsLRFD(MyBoltType, MyStrutFy, MyPlateFy)
            'O      Estimate Qf
            'O        Assume Max Bolt Force = DesignAxialComp/3
            Dim Qf As Double = Math.Pow(Math.Min(MyBlimit, MyBf1) / BasePlateEffectiveWidth, 0.5)
            'O        Estimate Wf
            'ratio of strut width
            Dim Wf As Double = Math.Min(MyBf1, MyBlimit) * MyTf1 / ((MyD1 - 2.0# * MyTf1) * MyTw1)
            Dim Db As Double = MyWBoff
            ' Warning only; the pass flags do not change.
            If Db > 2.5 Then
                RES.TextWarnings.Add("WARNING: Distance from strut tension flange to first row of bolts is greater than 2.5 in as Required at LRFD Vol II Pg 10-31.")
            End If
            'O      Estimate a21
            Dim aTension As Double = Db - MyBoltD / 4.0# - 0.707 * MyTweld
            ' aTension must stay positive. If Db is below MyBoltD/4 + 0.707*MyTweld, the
            ' fractional power of a negative Double gives NaN. Math.Max keeps the NaN, so the
            ' thickness check then fails.
            Dim Tp As Double = Pfeta * Qf * (Wf ^ (1.0# / 3.0#)) * ((aTension / MyBoltD) ^ 0.25) * DesignAxialComp * 4.0# * aTension / 4.0#
            'O      Estimate a4
            Dim ConcreteWallDistance As Double = MyBlimit - 2.0# * MyBBoff
            'O.Line of action of tension Force
            Dim a44 As Double = ((ConcreteWallDistance ^ 2.0# + Db ^ 2) ^ 0.5) / 4.17
            'O      Estimate Tplate
            Dim Tplate As Double = ((4.0# * Tp * a44 / (0.9 * MyPlateFy * BasePlateEffectiveWidth)) ^ 0.5)
            ' Required thickness is never below 0.5 in, and it is raised 10% for members deeper
            ' than 14 in.
            Tplate = Math.Max(Tplate, 0.5)
            If MyD1 > 14 Then Tplate = 1.1 * Tplate
            'O      Make a decision
            If Tplate <= MyT Then
                RES.TextWarnings.Add("NOTE: End Plate Adequate, Thickness= " & Math.Round(MyT, 3).ToString & " in >= Required Thickness= " & Math.Round(Tplate, 3).ToString & "in.")
            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate NOT Adequate, Thickness= " & Math.Round(MyT, 3).ToString & " in < Required Thickness= " & Math.Round(Tplate, 3).ToString & "in.")
            End If
            RES.BasePlateRes.Trequired = Tplate
            'O.  Check welds
            Dim TweldsMin As Double = 0.9 * C.Strut.Fy * MyTw1 / (2.0# * RES.WeldStrengthStrut.fyWeldsL)
            TweldsMin = TweldsMin / 16.0#
            ' Warning only; no C.BasePlate flag depends on weld size.
            If C.tWelds < TweldsMin Then
                RES.TextWarnings.Add("WARNING: Existing Welds: " & Math.Round(C.tWelds, 4).ToString & " in from Strut to End Plate must develop at least 60% of Web Strength. Min weld size= " & TweldsMin.ToString & " in.")
            End If
            RES.TweldsMin = TweldsMin
            'O.  Use 8 T Bolts in connection of strendded end plate and (BG P168-169)
            Dim EndPlateShear As Double
            Dim DesignResultantShear As Double = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5
            'O.CheckShear
            EndPlateShear = RshearEndPlate8TBoltLRFD(MyB, MyW, MyT, MyBoltD, 1 / 16.0#, MyWBoff, MyBBoff, MyPlateFy, C.BasePlate.Fu, MyD1, MyTf1, MyVxx, MyVyy, C.BasePlate.Bolt8TSpace)
            If EndPlateShear >= DesignResultantShear Then
                RES.TextWarnings.Add("NOTE: Existing End Plate shear capacity = " & Math.Round(EndPlateShear, 2).ToString & " k >= Required plate shear = " & Math.Round(DesignResultantShear, 2).ToString & " k.")
                C.BasePlate.ShearOK = True
            Else
                RES.TextWarnings.Add("WARNING: Existing End Plate NOT ADEQUATE. Shear capacity = " & Math.Round(EndPlateShear, 2).ToString & " k < Required Plate Shear = " & Math.Round(DesignResultantShear, 2).ToString & " k.")
                C.BasePlate.ShearOK = False
            End If
            RES.BasePlateRes.Shear = DesignResultantShear
            RES.BasePlateRes.ShearMax = EndPlateShear
            'O.CheckBolts shear and tension
            'O.Check for ultimate shear not applicable as end plate is analyzed to simulate formation of plastic hinges as yield load
            Dim Eb As Double = (MyW - MyD1) / 2.0# - MyWBoff - C.BasePlate.Bolt8TSpace
            ' Bearing edge distance is the smallest of the outer end distance, 2*MyWBoff, the bolt
            ' spacing and the gap between the inner rows.
            Eb = Math.Min(Eb, 2.0# * MyWBoff)
            Eb = Math.Min(Eb, C.BasePlate.Bolt8TSpace)
            Eb = Math.Min(Eb, System.Math.Abs(MyD1 - 2.0# * (MyWBoff + C.BasePlate.Bolt8TSpace)))
            Dim Sb As Double = MyB - MyBBoff
            ' Force components are per bolt for 16 bolt positions.
            Dim EndPlateBearing As Double = RBearingBoltLRFD(Eb, Sb, MyT, MyBoltD, MyPlateFy, C.BasePlate.Fu, MyVxx / 16.0#, MyVyy / 16.0#)
            DesignShear = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 16.0#
            RES.BasePlateRes.BoltBearing = DesignShear
            RES.BasePlateRes.BoltBearingMax = EndPlateBearing
            If EndPlateBearing < DesignShear Then
                RES.TextWarnings.Add("WARNING: End Plate Not Good. Extreme Bearing Force from Bolts= " & Math.Round(DesignShear, 2).ToString & " k/ Bolt < Allowable Bear = " & Math.Round(EndPlateBearing, 2).ToString & " k/ Bolt.")
                C.BasePlate.ShearOK = False
            Else
                RES.TextWarnings.Add("NOTE: Extreme Bearing Force at End Plate from Bolts= " & Math.Round(DesignShear, 2).ToString & " k/ Bolt >= Allowable Bear = " & Math.Round(EndPlateBearing, 2).ToString & " k/ Bolt.")
            End If
        End Sub

        ''' <summary>
        ''' Returns total end plate shear capacity over 16 bolt positions: the weakest block shear
        ''' path, capped by gross bearing and shear strength. Bolt shear and bolt bearing are
        ''' checked elsewhere.
        ''' </summary>
        Function RshearEndPlate8TBoltLRFD(ByVal MyB As Double, ByVal MyW As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyBoltDH As Double, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyPlateFy As Double, ByVal MyPlateFu As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal Ry As Double, ByVal Rx As Double, ByVal MyGv As Double) As Double
            '5-16-06 Modifications for bolts in column, should work for most general cases
            'O.  Shear of bolts and bearing of bolts not included here
            'O.    MyB      Width of End Plate
            'O.    MyW      Length of End Plate
            'O.    MyT      Thickness of End Plate
            'O.    MyBoltD  Diameter of Bolts
            'O.    MyBoltDH Diameter of Bolt Holes
            'O.    MyWBoff  Offset to bolt group
            'O.    MyBBoff  Offset to bolt bearing group
            'O.    MyPlateFy  Yield Strength
            'O.    MyPlateFu  Ultimate Strength
            'O.    MyD1      Tension Flange to Tension Flange Distance
            'O.    MyTf1     Tension flange thickness
            'O.    Rx,Ry		Required strength
            'O.    MyGv      Bolt spacing
            Dim RBoltPatern(8, 2) As Double
            Dim RBearrPattern(8, 2) As Double
            Dim BearrCenter As Double
            Const PHI_EP_SHear As Double = 0.75
            Const PHI_EP_LUshear As Double = 0.75
            Dim MaxStrengthBoltLine As Double
            Dim j As Integer
            Dim k As Integer
            'O.  Define Required Shear Strength
            Dim NBoltRows As Integer = 16
            'O.  Define Bearaing Capacity
            'O.  Define Ultimate Yield Moment
            Dim ShearCap2, ShearCap1, MinShearCap As Double
            Dim HA, HB As Double
            Dim MaxPlateThk As Double = 0.0#
            'O.   Calculate influence factors
            MyBoltD += MyBoltDH
            Rx = Math.Abs(Rx)
            Ry = Math.Abs(Ry)
            Dim Qx As Double = Rx / NBoltRows
            'O.    Average Shear by Distance from centroid
            Dim Qy As Double = Ry / NBoltRows
            'O.    Define bolt positions RBoltPatern
            MyD1 = MyD1 - MyTf1
            ' Two groups of four along the plate length, each straddling one flange: outer row,
            ' MyGv, 2*MyWBoff across the flange, then MyGv. With W=24, D1=12, Tf1=0.5, WBoff=1.5
            ' and Gv=3 this gives 1.75, 4.75, 7.75, 10.75 and 13.25, 16.25, 19.25, 22.25.
            RBoltPatern(1, 1) = (MyW - MyD1) / 2.0# - MyWBoff - MyGv
            RBoltPatern(2, 1) = RBoltPatern(1, 1) + MyGv
            RBoltPatern(3, 1) = RBoltPatern(2, 1) + 2.0# * MyWBoff
            RBoltPatern(4, 1) = RBoltPatern(3, 1) + MyGv
            RBoltPatern(5, 1) = (MyW - MyD1) / 2.0# + MyD1 - MyWBoff - MyGv
            RBoltPatern(6, 1) = RBoltPatern(5, 1) + MyGv
            RBoltPatern(7, 1) = RBoltPatern(6, 1) + 2.0# * MyWBoff
            RBoltPatern(8, 1) = RBoltPatern(7, 1) + MyGv
            For j = 1 To 8
                ' Both bolt lines sit at the same longitudinal positions.
                RBoltPatern(j, 2) = RBoltPatern(j, 1)
            Next j
            'O.    Define Bolt Centers RBolt center
            'O.    Define Bearing path RBearrPattern
            BearrCenter = (MyB - MyBBoff) / 2.0#
            For j = 1 To 8
                RBearrPattern(j, 1) = BearrCenter
                RBearrPattern(j, 2) = BearrCenter + MyBBoff
            Next j
            'O.    Define Bearing Forces RBearing
            'O.    Follow failure path line a-b-c-e-f with half plate to find weakest link
            Dim BearingStrength As Double = 0.9 * MyPlateFy * MyT * Math.Min(0.85 * MyB, MyB - 2.0# * MyBoltD) / NBoltRows
            Dim ShearPlateStrength As Double = 0.9 * MyPlateFy * MyT * Math.Min(0.85 * MyW, MyW - 4.0# * MyBoltD) / NBoltRows
            ' Start value, replaced by the first loop result.
            RshearEndPlate8TBoltLRFD = 1000000000.0#
            Dim d1, d2, s1, s2, ShearCappacity As Double
            ' Rx and Ry are non-negative after Math.Abs, so exactly one of the three branches
            ' runs. Zero shear in both directions falls into this one.
            If Rx >= 0.0# And Ry = 0.0# Then
                For j = 1 To 8
                    For k = 1 To 2
                        HA = MyT * RBearrPattern(j, k)
                        HB = MyT * RBoltPatern(j, k)
                        s1 = HA - (MyBoltD * k - MyBoltD / 2.0#)
                        s2 = HB - (MyBoltD * j - MyBoltD / 2.0#)
                        ' Each capacity is divided by j*k, so positions further along the path
                        ' give smaller values.
                        If s1 >= 0.6 * s2 Then
                            'O.    Fracture fails first allow yield on first plane
                            ShearCap1 = 0.75 * (0.6 * MyPlateFy * HB + MyPlateFu * s1) / (j * k)
                        Else
                            ShearCap1 = 0.75 * (0.6 * MyPlateFu * s2 + MyPlateFy * HA) / (j * k)
                        End If
                        If ShearCap1 < RshearEndPlate8TBoltLRFD Then RshearEndPlate8TBoltLRFD = ShearCap1
                    Next k
                Next j
            End If
            If Rx = 0.0# And Ry > 0.0# Then
                For j = 1 To 8
                    For k = 1 To 2
                        HA = MyT * RBoltPatern(j, k)
                        HB = MyT * RBearrPattern(j, k)
                        s1 = HA - (MyBoltD * j - MyBoltD / 2.0#)
                        s2 = HB - (MyBoltD * k - MyBoltD / 2.0#)
                        If s1 >= 0.6 * s2 Then
                            'O.    Fracture fails first allow yield on first plane
                            ShearCap1 = 0.75 * (0.6 * MyPlateFy * HB + MyPlateFu * s1) / (j * k)
                        Else
                            ShearCap1 = 0.75 * (0.6 * MyPlateFu * s2 + MyPlateFy * HA) / (j * k)
                        End If
                        If ShearCap1 < RshearEndPlate8TBoltLRFD Then RshearEndPlate8TBoltLRFD = ShearCap1
                    Next k
                Next j
            End If
            If Rx > 0.0# And Ry > 0.0# Then
                For j = 1 To 8
                    For k = 1 To 2
                        HA = MyT * RBearrPattern(j, k)
                        HB = MyT * RBoltPatern(j, k)
                        s1 = HA - (MyBoltD * k - MyBoltD / 2.0#)
                        s2 = HB - (MyBoltD * j - MyBoltD / 2.0#)
                        '5-15-06 Added additional AISC Requirements
                        'O.    Yield governs
                        'O.      Following path line a-b-c' with half plate to find weakest link
                        ShearCap1 = 0.6 * PHI_EP_SHear * MyPlateFy * (HA + HB) / (j * k)
                        ' O.    Fracture shear governs
                        'O.      Following path line a-b-c-d with half plate to find weakest link
                        ShearCap2 = 0.85 * 0.75 * MyPlateFu * (s2 + s1) / (j * k)
                        'O.   Find which strength governs
                        ShearCap1 = Math.Min(ShearCap1, ShearCap2)
                        If ShearCap1 < RshearEndPlate8TBoltLRFD Then RshearEndPlate8TBoltLRFD = ShearCap1
                    Next k
                Next j
            End If
            ' Caps the path result by gross bearing or plate shear strength per row. With both Rx
            ' and Ry zero, no cap applies.
            If Rx > 0.0# And Ry = 0.0# Then RshearEndPlate8TBoltLRFD = Math.Min(RshearEndPlate8TBoltLRFD, BearingStrength)
            If Rx = 0.0# And Ry > 0.0# Then RshearEndPlate8TBoltLRFD = Math.Min(ShearPlateStrength, RshearEndPlate8TBoltLRFD)
            If Rx > 0.0# And Ry > 0.0# Then
                RshearEndPlate8TBoltLRFD = Math.Min(RshearEndPlate8TBoltLRFD, ShearPlateStrength)
                RshearEndPlate8TBoltLRFD = Math.Min(RshearEndPlate8TBoltLRFD, BearingStrength)
            End If
            ' Strengths above are per bolt row, divided by NBoltRows. This multiplies back to the
            ' total for all 16, so NBoltRows must match in both places.
            RshearEndPlate8TBoltLRFD = RshearEndPlate8TBoltLRFD * NBoltRows
        End Function


        ''' <summary>
        ''' Unknown types give "N/A ". Every result ends with a space so it can be joined to
        ''' following text.
        ''' </summary>
        Public Function BoltDesignation(ByVal MyType As Integer) As String
            Dim r As String = "N/A "
            Select Case MyType
                Case 1
                    r = "A325X "
                Case 2
                    r = "A490X "
                Case 3
                    r = "A325N "
                Case 4
                    r = "A490N "
            End Select
            Return r
        End Function

        Public Sub DesignDoubleWebAngles(ByRef C As SteelConnection)
        End Sub

        ''' <summary>
        ''' Codes 0 and 3 use 0.3 and 0.5, while 1, 2 and 4 use 0.75. Any other code, 5 included,
        ''' leaves PHI at 0 and returns zero strength.
        ''' </summary>
        Public Shared Function WeldStrengthDesignAxialOrShear(ByRef L As Double, ByRef tWeld As Double, ByRef WeldDesignation As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyDesignCode As Integer) As Double
            Dim PHI As Double
            Select Case MyDesignCode
                Case 0
                    PHI = 0.3
                Case 1, 2
                    PHI = 0.75
                Case 3
                    PHI = 0.5
                Case 4
                    PHI = 0.75
            End Select
            Return WeldStrengthUltimateAxialOrShear(L, tWeld, WeldDesignation, MyI, PHI)
        End Function

        ''' <summary>
        ''' Codes outside 0 to 4 fall through and return Nothing, which reads as False when used as
        ''' a Boolean.
        ''' </summary>
        Public Shared Function IsASD(ByRef MyDesignCode As Integer)
            Select Case MyDesignCode
                Case 0
                    Return True
                Case 1, 2
                    Return False
                Case 3
                    Return True
                Case 4
                    Return True
            End Select
        End Function
        Public Shared Function WeldStrengthUltimateAxialOrShear(ByRef L As Double, ByRef tWeld As Double, ByRef WeldDesignation As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef PHI As Double) As Double

            'O.  Returns the ultimate strength of a weld
            'O.    WeldDesignation   0 =70 ksi weld
            'O.                      1 =80 ksi weld
            'O.    L    Length of weld
            '5.9.08 added PHI to shear.dim
            Dim AKSI_CAR As Double
            ' Design stress is PHI*0.6*electrode strength, so 0.75 with 70 ksi gives 31.5 ksi. An
            ' unknown designation gives zero strength.
            Select Case WeldDesignation
                Case 0 : AKSI_CAR = PHI * 0.6 * 70.0#
                Case 1 : AKSI_CAR = PHI * 0.6 * 80.0#
            End Select
            ' The stress is in ksi, so for other unit systems lengths are scaled by CU.Dx and the
            ' result by 1/CU.F.
            If MyI.UnitSystem > 1 Then
                Dim CU As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                Dim newweld As Double = tWeld * CU.Dx
                Dim newL As Double = L * CU.Dx
                Return newweld * AKSI_CAR * newL * (1 / CU.F)
            Else
                Return tWeld * AKSI_CAR * L
            End If
        End Function

        ''' <summary>
        ''' With L=10, T=0.5, Fy=36 and PHI 0.9 this gives 97.2 before ConvFY. Unknown codes give 0.
        ''' </summary>
        Public Shared Function PlateShearStrength(ByRef L As Double, ByRef T As Double, ByRef Fy As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyDesignCode As Integer)
            Dim PHI As Double
            Select Case MyDesignCode
                Case 0
                    PHI = 0.6
                Case 1, 2
                    PHI = 0.9
                Case 3
                    PHI = 0.6
                Case 4
                    PHI = 0.9
            End Select
            Return PHI * 0.6 * L * T * Fy * MyI.ConvFY

        End Function

#Region "Bolt Checks"
        ''' <summary>
        ''' Returns tension demand over capacity: 1 or more means overstressed, and 100 marks zero
        ''' capacity. ForceTallow receives the capacity. A DesignCode not listed returns 0 and
        ''' leaves ForceTallow unchanged.
        ''' </summary>
        Public Function ReturnCombinedBoltCheck(ByRef MyBolt As MOD_Bolts.Bolt, ByRef ForceT As Double, ByRef ForceV As Double, ByRef SC As MOD_SteelCodes.Steel_Code, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ForceTallow As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            Dim ShearStressASD As Double
            Select Case DesignCode
                Case 0, 3
                    MyXML.Add_SimpleText("Examine bolt with AISC 360-16 Allowable settings")

                    Dim ForceV_per_As As Double '8/8/13 passed on as ShearStressASD below
                    ForceV_per_As = ForceV / MyBolt.Ast
                    Dim Fv As Double
                    Fv = MyBolt.Ast
                    'O.  Check to see if bolt is not overstressed in tension
                    Const PHI As Double = 0.75 'O.  Reduction factor for bolt tension stress
                    Dim FY As Double
                    ' The unit change runs on a clone, so the caller's bolt keeps its units.
                    Dim myCpoy As MOD_Bolts.Bolt = MyBolt.Clone
                    ShearStressASD = ForceV_per_As
                    If MyI.UnitSystem > 1 Then
                        myCpoy.ModifyUnits(DetermineUnitConvertor(MyI.UnitSystem, 1), False)
                        ShearStressASD = ForceV * ModMain.UnitConvert(MyI.UnitSystem - 1).F / ModMain.UnitConvert(0).F / myCpoy.Ast
                    End If
                    FY = MyBolt.FTensionBoltASD(myCpoy.ASTM_Type, ShearStressASD) * MyBolt.Ast
                    If MyI.UnitSystem > 1 Then
                        FY *= ModMain.UnitConvert(0).F / ModMain.UnitConvert(MyI.UnitSystem - 1).F
                    End If
                    If FY <= 0.0# Then
                        ReturnCombinedBoltCheck = 100.0#
                    Else
                        ReturnCombinedBoltCheck = ForceT / FY
                    End If
                    ForceTallow = FY
                Case 1, 2, 4
                    MyXML.Add_SimpleText("Examine bolt with AISC 360-16 ultimate settings")
                    ' Shear stress per stress area enters the tension capacity, giving the
                    ' combined interaction.
                    Dim ForceV_per_As As Double = ForceV / MyBolt.Ast
                    MyXML.Add_SimpleText("Bolt is " & MyBolt.Name)
                    MyXML.Add_SimpleEqual("Bolt A", "st", Math.Round(MyBolt.Ast, MyI.RoundA + 1), MyI.UnitA)
                    Dim FY As Double = MyBolt.FTensionBoltLRFD(MyBolt.ASTM_Type, ForceV_per_As, 0.75, MyXML, MyI)

                    MyXML.Add_SimpleEqual("F", "bolt.tension.cap", Math.Round(FY, MyI.RoundF + 1), MyI.UnitF & " max. permitted bolt tension cap")
                    If FY <= 0.0# Then
                        ReturnCombinedBoltCheck = 100.0#
                        MyXML.Add_SimpleEqual("rat", "bolt", "100", " bolt is overstressed allowable tension is zero, value set to 100")
                    Else
                        ReturnCombinedBoltCheck = ForceT / FY
                        MyXML.Add_FractionSimple("rat", "bolt", "", "Bolt", "tension.uls", "", "", "F", "bolt.tension.cap", "", "", Math.Round(ReturnCombinedBoltCheck, 3), " stress check (should be below 1)")
                    End If
                    ForceTallow = FY '13 aug 2015 when   bolt is  overstressed allowable tension is zero
                Case 5


                    MyXML.Add_SimpleText("Examine bolt with BS EN code settings:")
                    ' Writes Fu and Fy back to the caller's bolt, so later calls skip this step.
                    ' Fy is taken as 80% of Fu.
                    If MyBolt.Fu = 0 Then
                        MyBolt.Fu = MyBolt.FTensionBoltLRFD(MyBolt.ASTM_Type, 0, 0, MyXML, MyI)
                        MyBolt.Fy = 0.8 * MyBolt.Fu
                    End If
                    MyXML.Add_SimpleText("Bolt is " & MyBolt.Name)
                    MyXML.Add_SimpleEqual("Bolt A", "st", Math.Round(MyBolt.Ast, MyI.RoundA + 1), MyI.UnitA)
                    Return MyBolt.BS_EN1993_Check(MyI, SC, ForceT, ForceV, ForceTallow, MyXML)
            End Select

        End Function

#End Region
    End Class
End Module
