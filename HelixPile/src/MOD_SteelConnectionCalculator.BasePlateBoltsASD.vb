Imports System.Math

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator
        ''' <summary>
        ''' This checks an 8-bolt base plate in ASD, covering bolt shear and tension, plate
        ''' thickness, weld size, plate shear and bolt bearing. Verdicts go to C.BasePlate.OK and
        ''' ShearOK, and notes go to RES.TextWarnings. Units are kips, inches and ksi, with moments
        ''' in kip-ft.
        ''' </summary>
        Public Sub Check4TensionBasePlateBoltsASD(ByRef C As SteelConnection, ByVal MyBoltD As Double, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyT As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByRef RES As SteelConnectionResults)

            'MyBlimit = limit distance from Column flange

            Dim Mx, My, P1, V1, Vx, Vy As Double
            Dim RF, RM,
                MaxBoltF, MaxBoltFv As Double
            Dim Abolt As Double
            Dim Lim As Double
            Dim FbattAllow As Double 'allowable bending stress in Base Plate
            Dim TrequireToMatchWebofTee As Double 'required thickness
            Dim Ws As Double 'weld size to match strength of strut web
            Dim Lever As Double 'distance from center of weld to first row of bolts
            Dim Mf As Double 'moment at face of weld
            Dim Trequired As Double 'plate thickness
            Dim TensileBoltAllow, ShearBoltAllow As Double 'allowable bolt stresses
            Dim ShearCapacityOfPlate As Double 'shear capacity area of plate
            Dim ShearRequired As Double 'required shear capacity of plate
            Dim R1 As Double 'bearing capacity limits
            Dim R2 As Double
            Dim b As Double 'effective plate width
            Dim BearingDemand As Double 'bearing force reacted by bolts in end plate
            Dim Ls As Double 'bolt spacing
            Dim Lstrut As Double 'distance from strut edge to bolts
            Dim bearingforce As Double 'extreme bolt bearing force in end plate
            'Bearing parameters
            Dim bearLimit1, bearLimit2 As Double

            'setup
            WeldStrength(C, RES)
            ' This is the gross bolt area. For example, d = 0.75 gives pi * 0.5625 / 4 = 0.442
            ' in².
            Dim BAF As Double = PI * MyBoltD ^ 2 / 4 'area of one bolt-ASD

            'Tension bolt stress-setup 2 tension lines only for plate with 4 t line of bolts
            'chapter 4-Volume 1 page 453-
            Mx = Abs(MyMxx) * 12 / (MyD1 - MyTf1)
            ' The kip-ft moment times 12, divided by (D1 - Tf1), gives the flange force. For
            ' example, 20 kip-ft with D1 = 12.25 and Tf1 = 0.25 gives 240/12 = 20 kips.
            Lstrut = MyBBoff / 2
            Lim = Min(MyBlimit, MyBf1)
            Lim = Lim / 3
            Lstrut = Lim + Lstrut 'distance from edge of strut to 2 tensile bolt lines
            ' Half the flange force is added to the weak-axis moment spread over Lstrut. For
            ' example, with BBoff = 4, Bf1 = 6 and Blimit = 9, Lstrut = 2 + 2 = 4. Then 10 +
            ' 5*12/4/2 = 17.5 kips.
            Mx = Mx / 2 + Abs(MyMyy) * 12 / Lstrut / 2

            ' Only uplift (negative P) adds bolt tension. Compression does not reduce it.
            If MyP < 0 Then Mx = Mx + Abs(MyP) / 2

            ' From the example above, this gives 17.5/2 = 8.75 kips per bolt.
            P1 = Mx / 2 'two tension lines only for plate with 4 t lines of bolts
            ' The resultant shear is split equally over 8 bolts.
            V1 = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 8 'shear in each bolt- 2 t-line2 of  bolts, 8 bolts per base plate assume equal share of shears

            ' From here on, Mx and My hold stresses in ksi, not forces.
            Mx = P1 / BAF
            My = V1 / BAF
            ' The names stand as they are: TensileBoltAllow holds the shear allowable from
            ' FShearBoltASD. ShearBoltAllow, set below, holds the tension allowable from
            ' FTensionBoltASD.
            TensileBoltAllow = FShearBoltASD(MyBoltType)
            RES.BasePlateRes.BoltShearStress = My
            RES.BasePlateRes.BoltShearStressMax = TensileBoltAllow


            RES.BasePlateRes.BoltTensionStress = Mx
            ' This is set to zero before the shear test. When shear fails, no tension allowable is
            ' computed and the results show 0.
            RES.BasePlateRes.BoltTensionStressMax = 0

            ' Shear is checked first because the tension allowable is reduced by the actual shear
            ' stress My.
            If My <= TensileBoltAllow Then
                C.BasePlate.OK = True
                ShearBoltAllow = FTensionBoltASD(MyBoltType, My)
                RES.BasePlateRes.BoltTensionStressMax = ShearBoltAllow
                If ShearBoltAllow >= Mx Then
                    C.BasePlate.OK = True

                    RES.TextWarnings.Add("NOTE: Base Plate Bolts Adequate. Bolt Tension= " & Math.Round(Mx, 2) & " ksi < Allowable Tension=" & Math.Round(ShearBoltAllow, 2) & " ksi, Shear= " & Math.Round(My, 2) & " ksi < Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")
                Else
                    C.BasePlate.OK = False

                    RES.TextWarnings.Add("WARNING: Base Plate Bolts NOT Adequate. Bolt Tension= " & Math.Round(Mx, 2) & " ksi > Allowable Tension=" & Math.Round(ShearBoltAllow, 2) & " ksi, Shear= " & Math.Round(My, 2) & " ksi < Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")

                End If
            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: Base Plate Bolts are NOT Adequate. Bolt Shear= " & Math.Round(My, 2) & " ksi> Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")

            End If


            'ALLOWABLE Tension STRESS
            'USE RAM TENSION STRESS RAM Base Plate Report = DESIGN TENSION STRENGTH	 60.975 kips
            'ELSE FTENSION= 44 KSI
            'FTENSION 44 FOR A325 AND 54 KSI FOR A490 ARE TENSILE STRESSES TO BE COMPARED WITH aCTUAL stresses present in TENSION BOLTS 

            'calculate Column Base Plate thickness from force in tension bolts and compare with AISC Design Guidelines 3

            b = Min(MyB, MyBf1 + 1) 'limit to control weld with edge of plate
            b = Min(b, MyBlimit) 'limit b from expansion of Column flange with respect to Strut flange
            ' Plates under 50 ksi yield take the larger factor.
            If MyPlateFy < 50 Then
                FbattAllow = 1.13
            Else
                FbattAllow = 1.1
            End If
            R1 = Min(MyBlimit, MyBf1) / b
            R1 = R1 ^ 0.5
            ' The flange-to-web ratio needs MyD1 > 2*MyTf1 and MyTw1 > 0, or it divides by zero.
            R2 = Min(MyBf1, MyBlimit) * MyTf1 / ((MyD1 - 2 * MyTf1) * MyTw1)
            ' If WBoff is smaller than d/4 plus the weld throat, Ws is negative. Then (Ws/d)^0.25
            ' is NaN, and the thickness test below reports NOT Adequate.
            Ws = MyWBoff - MyBoltD / 4 - 0.707 * MyTweld
            ' The "* 4 ... / 4" cancels, so Mf = FbattAllow * R1 * R2^(1/3) * (Ws/d)^0.25 * P1 *
            ' Ws in kip-in.
            Mf = FbattAllow * R1 * R2 ^ (1 / 3) * (Ws / MyBoltD) ^ 0.25 * P1 * 4 * Ws / 4
            ' This is the plate section modulus b*t²/6 at 0.75*Fy. For example, Mf = 10, Fy = 36
            ' and b = 6 give sqrt(60/162) = 0.609 in.
            Trequired = ((6 * Mf) / (0.75 * MyPlateFy * b)) ^ (1 / 2)
            Trequired = Max(Trequired, 1 / 2)
            ' This is applied after the 1/2 in floor, so deep sections never go below 0.55 in.
            If MyD1 > 14 Then
                Trequired = 1.1 * Trequired
            End If

            If Trequired <= MyT Then
                RES.TextWarnings.Add("NOTE: End Plate Adequate, Thickness= " & Math.Round(MyT, 3) & " in >= Required Thickness= " & Math.Round(Trequired, 3) & "in.")


            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate NOT Adequate, Thickness= " & Math.Round(MyT, 3) & " in < Required Thickness= " & Math.Round(Trequired, 3) & "in.")

            End If
            RES.BasePlateRes.Trequired = Trequired
            ' This relies on faWelds, which WeldStrength sets above. The result is in sixteenths
            ' until it is divided by 16.
            TrequireToMatchWebofTee = 0.6 * C.Strut.Fy * (MyTw1) / (2 * RES.WeldStrength.faWelds) 'convert to t_welds

            'minimum size fillet weld
            TrequireToMatchWebofTee = TrequireToMatchWebofTee / 16
            If C.tWelds < TrequireToMatchWebofTee Then
                RES.TextWarnings.Add("WARNING: Existing Welds: " & Math.Round(C.tWelds, 4) & " in from Strut to End Plate must develop at least 60% of Web Strength. Min weld size= " & Math.Round(TrequireToMatchWebofTee, 3) & " in.")

            End If
            RES.TweldsMin = Max(RES.TweldsMin, TrequireToMatchWebofTee)

            '------------------end plate shear--------------------
            'AISC 360-10 Table J3.2
            'Rn=min(0.6Fyw*Ab,0.6Fuw*Aw)
            Dim L As Double = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5
            ' The 0.0625 is added to the bolt diameter as the hole allowance. MyVxx fills the Ry
            ' slot and MyVyy the Rx slot.
            Lever = RshearEndPlate4TBoltASD(MyB, MyW, MyT, MyBoltD, 0.0625, MyWBoff, MyBBoff, MyPlateFy, C.BasePlate.Fu, MyD1, MyTf1, MyVxx, MyVyy)
            ' The capacity is compared with the total resultant shear, not a per-bolt share.
            If Lever >= L Then
                RES.TextWarnings.Add("NOTE: Existing End Plate shear capacity = " & Math.Round(Lever, 2) & " k >= Required plate shear = " & Math.Round(L, 2) & " k.")
                C.BasePlate.ShearOK = True
            Else
                RES.TextWarnings.Add("WARNING: Existing End Plate NOT ADEQUATE. Shear capacity = " & Math.Round(Lever, 2) & " k < Required Plate Shear = " & Math.Round(L, 2) & " k.")
                C.BasePlate.ShearOK = False

            End If
            RES.BasePlateRes.Shear = L
            RES.BasePlateRes.ShearMax = Lever


            'Extreme Bearing Force on Bolts in Baseplate
            Ls = MyW - MyD1
            ' For example, W = 20, D1 = 12 and WBoff = 2 give 8/2 - 2 = 2. That stays 2 after the
            ' limits of 4 and |12 - 4| = 8.
            Ls = Ls / 2 - MyWBoff
            Ls = Min(Ls, 2 * MyWBoff)
            Ls = Min(Ls, Abs(MyD1 - 2 * MyWBoff))
            Lstrut = MyB - MyBBoff
            ' The shear components are per bolt over 8 bolts, to match the demand on the next
            ' line.
            bearLimit1 = RBearingBoltASD(Ls, Lstrut, MyT, MyBoltD, MyPlateFy, C.BasePlate.Fu, MyVxx / 8, MyVyy / 8)
            bearLimit2 = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 8
            RES.BasePlateRes.BoltBearing = bearLimit2
            RES.BasePlateRes.BoltBearingMax = bearLimit1

            If bearLimit1 < bearLimit2 Then
                RES.TextWarnings.Add("WARNING: End Plate Not Good. Extreme Bearing Force from Bolts= " & Math.Round(bearLimit2, 2) & " k/ Bolt > Allowable Bear = " & Math.Round(bearLimit1, 2) & " k/ Bolt.")
                C.BasePlate.ShearOK = False
            Else
                RES.TextWarnings.Add("NOTE: Extreme Bearing Force at End Plate from Bolts= " & Math.Round(bearLimit2, 2) & " k/ Bolt <= Allowable Bear = " & Math.Round(bearLimit1, 2) & " k/ Bolt.")
            End If
            '-------------------------------------------------------------

        End Sub
        ''' <summary>
        ''' This returns the tension allowable in ksi, reduced for the shear stress present. Any
        ''' type other than 1 to 4 returns 0. For example, A325N at fv = 10 gives sqrt(1936 - 439) =
        ''' 38.69 ksi.
        ''' </summary>
        Public Function FTensionBoltASD(ByVal MyType As Integer, ByVal MyShearStress As Double) As Double
            ' determine allowable tension stress of bolt depending on present shear stress
            ' From 9th Edition ASD Manual- page 4-118
            Dim FsCr As Double
            Select Case MyType' A325X
                Case 1
                    'Ft= (44^2-2.15*fv^2)^0.5 ksi
                    FsCr = 44 ^ 2 - 2.15 * MyShearStress ^ 2
                    ' The radicand turns negative only when shear exceeds 44/sqrt(2.15), which is
                    ' 30 ksi, the same figure FShearBoltASD returns for type 1. Callers test shear
                    ' first, so the clamp to zero only matters for direct calls. The same pairing
                    ' holds for the other cases: 40, 21.0 and about 27.9 ksi.
                    If FsCr >= 0 Then
                        FsCr = FsCr ^ 0.5
                    Else
                        FsCr = 0
                    End If
                Case 2' A490X NOT PERMITTED
                    'Ft= (54^2-1.82*fv^2)^0.5 ksi
                    FsCr = 54 ^ 2 - 1.82 * MyShearStress ^ 2
                    If FsCr >= 0 Then
                        FsCr = FsCr ^ 0.5
                    Else
                        FsCr = 0
                    End If
                Case 3' A325N
                    'Ft= (44^2-4.39*fv^2)^0.5 ksi
                    FsCr = 44 ^ 2 - 4.39 * MyShearStress ^ 2
                    If FsCr >= 0 Then
                        FsCr = FsCr ^ 0.5
                    Else
                        FsCr = 0
                    End If
                Case 4' A490N NOT PERMITTED
                    'Ft= (54^2-3.75*fv^2)^0.5 ksi
                    FsCr = 54 ^ 2 - 3.75 * MyShearStress ^ 2
                    If FsCr >= 0 Then
                        FsCr = FsCr ^ 0.5
                    Else
                        FsCr = 0
                    End If
            End Select
            Return FsCr
        End Function

        ''' <summary>
        ''' This returns the bolt shear allowable in ksi. Any type other than 1 to 4 returns 0, so
        ''' every nonzero shear fails.
        ''' </summary>
        Public Function FShearBoltASD(ByVal MyType As Double) As Double
            ' determine allowable shear stress of bolt depending on bolt type
            ' From 9th Edition ASD Manual- page 4-118

            Dim TensileBoltAllow As Double
            Select Case MyType
                Case 1' A325X
                    TensileBoltAllow = 30
                Case 2' A490X NOT PERMITTED
                    TensileBoltAllow = 40
                Case 3' A325N
                    TensileBoltAllow = 21
                Case 4' A490N NOT PERMITTED
                    TensileBoltAllow = 28
            End Select
            Return TensileBoltAllow
        End Function

        ''' <summary>
        ''' This is the plate shear capacity in kips for 8 bolts: the least per-bolt rupture value
        ''' times 8.
        ''' </summary>
        Public Function RshearEndPlate4TBoltASD(ByVal MyB As Double, ByVal MyW As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyBoltDH As Double, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyPlateFy As Double, ByVal MyPlateFu As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal Ry As Double, ByVal Rx As Double) As Double

            'governing local yield or rupture
            'AISC 360-10 Table J3.2
            'Rn=min(0.6Fyw*Ab,0.6Fuw*Aw)
            'This procedure applicable for checking 4 lines of bolts, that is, bending strength α based on the shear strength of plate and not on bolts, and geometric constraints
            Dim aw, am, ak As Integer
            Dim aa(,) As Double = New Double(4, 2) {} 'lever arm from bolt row #1 to row #4
            Dim bb(,) As Double = New Double(4, 2) {} 'length from bolt line 1 to bolt line 2

            Dim DL As Double ' de lever arm neighboring x bolt
            Dim db As Double  'dlever arm neighboring y bolt

            Dim Bbolt As Double     'bolt line spacing of reaction

            Dim an As Integer = 8 'number bolts
            Dim Ay, Ax As Double 'displaced width in y,x direction-inches
            Dim Pymax, Pxmax, area, bound As Double

            ' The bolt diameter becomes the hole diameter here. For example, 0.75 + 0.0625 =
            ' 0.8125.
            MyBoltD = MyBoltD + MyBoltDH

            ' Taking absolute values puts the load in one quadrant, so the first branch also
            ' covers a load of zero. With zero load, neither R1b nor R1s limits RU.
            Rx = Abs(Rx)
            Ry = Abs(Ry)
            Ax = Rx / an
            Ay = Ry / an

            'determine de lever arms
            'Reference: Design Guide: WIDE FLANGE COLUMN BASE PLATE anchorage
            'as we are concern with PLATE only neglect concrete
            If Rx >= 0 And Ry = 0 Then
                db = 0.3
                DL = 0.5
            End If
            If Rx = 0 And Ry > 0 Then
                db = 0.5
                DL = 0.3
            End If
            If Rx > 0 And Ry > 0 Then
                db = 0.3
                DL = 0.3
            End If

            'lever arm from Column flange to strut flange -displaced width
            MyD1 = MyD1 - MyTf1

            'lever arm from Column flange to bolts/ strut center line web 4 bolts stacked
            aa(1, 1) = (MyW - MyD1) / 2 - MyWBoff
            ' The second row sits 2*WBoff further from the flange than the first.
            aa(2, 1) = aa(1, 1) + 2 * MyWBoff
            aa(1, 2) = aa(1, 1)
            aa(2, 2) = aa(2, 1)
            'lever arm from Column flange to bolts/ strut flange -displaced width
            aa(3, 1) = aa(1, 1) + MyD1
            aa(4, 1) = aa(2, 2) + MyD1
            aa(3, 2) = aa(3, 1)
            aa(4, 2) = aa(4, 1)

            'distance from edge plate flange for symmetrical triangular tension yield
            Bbolt = (MyB - MyBBoff) / 2
            For aw = 1 To 4
                bb(aw, 1) = Bbolt
                bb(aw, 2) = Bbolt + MyBBoff
            Next aw

            'rupture from length of bolts and plate
            'four l rupture planes of long bolt line, two l planes for short row
            Dim R1b, R1s, RU As Double
            ' R1b and R1s are per-bolt net-section rupture values, with 2 and 4 holes taken out of
            ' B and W.
            R1b = 0.5 * MyPlateFu * MyT * (MyB - 2 * MyBoltD) / an
            R1s = 0.5 * MyPlateFu * MyT * (MyW - 4 * MyBoltD) / an

            'initialize
            RU = 1000000000
            For ak = 1 To 4
                For am = 1 To 2
                    area = MyT * MyPlateFu * (db * (aa(ak, am) - MyBoltD * ak + MyBoltD / 2 + DL) + DL * (bb(ak, am) - MyBoltD * am + MyBoltD / 2))
                    area = area / (ak * am)
                    If area < RU Then RU = area
                Next am
            Next ak

            'An =   2 x t l  major yield (2 planes of rupture) due to symmetrical bearing + 4 x t l minor yield (4 planes of rupture) due to asymmetrical bearing
            If Rx > 0 And Ry = 0 Then
                RU = Min(RU, R1b)
            End If

            If Rx = 0 And Ry > 0 Then
                RU = Min(R1s, RU)
            End If

            If Rx > 0 And Ry > 0 Then
                RU = Min(RU, R1s)
                RU = Min(RU, R1b)
            End If
            ' The per-bolt minimum is multiplied back up by the bolt count.
            RshearEndPlate4TBoltASD = RU * an

            Return RshearEndPlate4TBoltASD
        End Function

        ''' <summary>
        ''' This returns the bearing capacity of one bolt in kips. MyL1 is the edge distance along
        ''' the force, and MyL2 is the edge distance across it.
        ''' </summary>
        Public Function RBearingBoltASD(ByVal MyL1 As Double, ByVal MyL2 As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyFy As Double, ByVal MyFu As Double, ByVal Rx As Double, ByVal Ry As Double) As Double
            'Bearing stress on end plate at bolts
            'Per Table J3.2a lp=Min(clear distance, spacing)=amin=distance from bolt centerline to edge of connecting part in  direction of force
            'Rn = 1.2*lp * t * Fu <= 2.4 * T_bolt * Fu: bearing at bolts in end plate- 
            'Reference for bearing limits: Base Plate Design, AISC DESIGN GUIDE 1
            'Rx, Ry = bolt reaction components
            'MyL2= perpendicular distance to force from bolt centerline to edge of connected part 
            'MyL1 = distance to centerline of bolt to edge of connected part in direction of force
            Dim RA As Double = System.Math.Pow(Rx ^ 2 + Ry ^ 2, 0.5)
            ' If both components are zero, RA is 0 and Acos gets NaN. "ang > 0" is then false, so
            ' MyLC falls back to MyL1 and the result stays finite.
            Dim ang As Double = Math.Acos(Rx / RA)
            Dim MyLC As Double
            If ang > 0 Then
                ' This gives the edge distance measured along the force line. Abs keeps it
                ' positive for negative components.
                MyLC = MyL2 / Abs(Math.Sin(ang))
            Else
                MyLC = MyL1
            End If
            ' The edge distance along the force line is never taken larger than MyL1.
            If MyLC > MyL1 Then MyLC = MyL1
            RA = MyLC * MyFu
            ' Capping the force at 1.2*Fu is the same as capping the clear distance at 1.2 in. For
            ' example, Lc = 2, Fu = 58, t = 0.75 and d = 0.75 give min(116, 69.6) * 0.5625 = 39.15
            ' kips.
            RA = Min(RA, 1.2 * MyFu)
            RA = RA * MyT * MyBoltD
            Return RA

        End Function

        ''' <summary>
        ''' This sizes the bolt diameter first, then the plate thickness. It then thickens the plate
        ''' for shear and bearing, sets the weld size, and stores the result in C.
        ''' </summary>
        Public Sub AutoDesign8TensionBasePlateBoltsASD(ByRef C As SteelConnection, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByRef RES As SteelConnectionResults)

            'MyBlimit = limit distance from Column flange
            Dim i As Integer
            Dim Tbolt, T As Double
            Dim TextWarnings, TextTbolt, TextTplate, TextTw As String
            Dim TrequireToMatchWebofTee, Ws As Double
            Dim MyBoltNote As String
            TextWarnings = "" 'initialize warning text
            TextTbolt = "" 'initialize warning text
            TextTplate = "" 'initialize warning text
            TextTw = "" 'initialize warning text
            'BoltType: 1 = A325X; 2 = A490X;  3 = A325N;  4= A490N
            MyBoltNote = "" 'initialize warning text
            Select Case MyBoltType
                Case 1
                    MyBoltNote = "A325X"
                Case 2
                    MyBoltNote = "A490X ARE NOT PERMITTED"
                Case 3
                    MyBoltNote = "A325N"
                Case 4
                    MyBoltNote = "A490N ARE NOT PERMITTED"
            End Select

            'assumed initial thickness
            T = 0.5

            ' The search tries diameters from 0.625 to 1.5 in, in 1/8 in steps, with the plate
            ' held at 0.5 in. If nothing passes, Tbolt ends at 1.5 with the warning text.
            For i = 0 To 7
                Tbolt = 0.625 + i * (0.125)
                Check8TensionBasePlateBoltsASD(C, Tbolt, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, T, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    TextTbolt = "NOTE: Autodesign for Base Plate Bolts converged. Bolts " & MyBoltNote & ",Diameter= " & Tbolt & " in. "
                    TextTbolt = TextTbolt & vbNewLine
                    ' Setting i past the upper bound ends the loop after this pass.
                    i = 8 'stop
                Else
                    TextTbolt = "WARNING: Autodesign for Baseplate Bolts did not find solution because allowable bolt stresses are exceeded. Bolts " & MyBoltNote & ",Diameter= " & Tbolt & " in. "
                    TextTbolt = TextTbolt & vbNewLine
                End If
            Next i

            ' The search tries thicknesses from 0.5 to 3.0 in, in 1/4 in steps, using the diameter
            ' found above. If nothing passes, T ends at 3.0.
            For i = 0 To 10
                T = 0.5 + 0.25 * i
                Check8TensionBasePlateBoltsASD(C, Tbolt, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, T, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
                If C.BasePlate.OK = True Then
                    TextTplate = "NOTE: Autodesign for Baseplate Thickness Converged. Plate Thickness=" & T & " in."
                    TextTplate = TextTplate & vbNewLine
                    i = 11 'stop
                Else
                    TextTplate = "WARNING: Autodesign for Baseplate Thickness did not find solution because allowable plate stresses are exceeded. Plate Thickness=" & T & " in."
                    TextTplate = TextTplate & vbNewLine
                End If
            Next i

            'minimum size fillet weld
            '60% of web strength
            TrequireToMatchWebofTee = 0.6 * C.Strut.Fy * (MyTw1) / (2 * RES.WeldStrength.faWelds) 'convert to t_welds
            TrequireToMatchWebofTee = TrequireToMatchWebofTee / 16
            If C.tWelds < TrequireToMatchWebofTee Then
                ' This rounds up to a sixteenth. For example, 0.2 in gives 3.2 + 0.5 = 3.7, which
                ' rounds to 4/16. Math.Round rounds half to even, so an exact 2/16 stays at 2/16
                ' and an exact 3/16 goes to 4/16.
                C.tWelds = System.Math.Round(TrequireToMatchWebofTee * 16 + 0.5, 0) / 16
                TextTw = TextTw & "NOTE: Strut to End-Plate Weld Size Determined by 60% of Strut Web Strength : " & Math.Round(TrequireToMatchWebofTee, 4) & " in, Selected Welds= " & C.tWelds & " in."
                TextTw = TextTw & vbNewLine
            End If
            RES.TweldsMin = Max(RES.TweldsMin, TrequireToMatchWebofTee)

            ' This adds up to nine more 1/4 in steps from the current T, up to 5.25 in, until
            ' shear and bearing pass.
            If C.BasePlate.ShearOK = False Then
                For i = 0 To 8
                    T = T + 0.25
                    Check8TensionBasePlateBoltsASD(C, Tbolt, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, T, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)

                    If C.BasePlate.ShearOK = True Then
                        i = 9
                    End If
                Next i
            End If

            ' The bolt, plate and weld notes are added as a single entry.
            TextWarnings = TextWarnings & TextTbolt & TextTplate & TextTw
            RES.TextWarnings.Add(TextWarnings)

            'set the autodesign bolt and plate thickness
            C.BasePlate.T = T
            C.BasePlate.BoltD = Tbolt

            'use the autodesign bolt and plate thickness and run the warning messages
            Check8TensionBasePlateBoltsASD(C, Tbolt, MyBoltType, MyWBoff, MyBBoff, MyW, MyB, T, MyPlateFy, MyBlimit, MyD1, MyTf1, MyBf1, MyTw1, MyTweld, MyMxx, MyMyy, MyVxx, MyVyy, MyP, RES)
            ' This is the flange thickness plus the chosen plate thickness.
            RES.Nbear = MyTf1 + T

        End Sub
        ''' <summary>
        ''' This is the 16-bolt check: two bolts per gauge line, offset by Bolt8TSpace. Unlike the
        ''' 4-line check, it does not call WeldStrength, so faWelds is whatever RES already holds.
        ''' </summary>
        Public Sub Check8TensionBasePlateBoltsASD(ByRef C As SteelConnection, ByVal MyBoltD As Double, ByVal MyBoltType As Integer, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyW As Double, ByVal MyB As Double, ByVal MyT As Double, ByVal MyPlateFy As Double, ByVal MyBlimit As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal MyBf1 As Double, ByVal MyTw1 As Double, ByVal MyTweld As Double, ByVal MyMxx As Double, ByVal MyMyy As Double, ByVal MyVxx As Double, ByVal MyVyy As Double, ByVal MyP As Double, ByRef RES As SteelConnectionResults)

            'MyBlimit = limit distance from Column flange

            Dim Mx, My, P1, P2, V1, Vx, Vy As Double
            Dim RF, RM, MaxBoltF, MaxBoltFv As Double
            Dim Abolt As Double
            Dim Lim As Double
            Dim FbattAllow As Double 'allowable bending stress in Base Plate
            Dim TrequireToMatchWebofTee As Double 'required thickness
            Dim Ws As Double 'weld size to match strength of strut web
            Dim Lever As Double 'distance from center of weld to first row of bolts
            Dim Mf As Double 'moment at face of weld
            Dim Trequired As Double 'plate thickness
            Dim TensileBoltAllow, ShearBoltAllow As Double 'allowable bolt stresses
            Dim ShearCapacityOfPlate As Double 'shear capacity area of plate
            Dim ShearRequired As Double 'required shear capacity of plate
            Dim R1 As Double 'bearing capacity limits
            Dim R2 As Double
            Dim b As Double 'effective plate width
            Dim BearingDemand As Double 'bearing force reacted by bolts in end plate
            Dim Ls As Double 'bolt spacing
            Dim Lstrut As Double 'distance from strut edge to bolts
            Dim bearingforce As Double 'extreme bolt bearing force in end plate
            'Bearing parameters
            Dim bearLimit1, bearLimit2 As Double

            'setup
            Dim BAF As Double = PI * MyBoltD ^ 2 / 4 'area of one bolt-ASD

            'Tension bolt stress-setup
            'Page 4-121-chapter 4-design example 4-22- equation 4-23

            Mx = Abs(MyMxx) * 12 / (MyD1 - MyTf1)
            Lstrut = MyBBoff / 2
            Lim = Min(MyBlimit, MyBf1)
            Lim = Lim / 3
            Lstrut = Lim + Lstrut 'distance from edge of strut to 2 tensile bolt lines
            Mx = Mx / 2 + Abs(MyMyy) * 12 / Lstrut / 2

            If MyP < 0 Then Mx = Mx + Abs(MyP) / 2
            P1 = Mx / 2
            ' Bolt tension uses a third of the line force. For example, 17.5 kips gives 5.83 kips
            ' per bolt.
            P2 = Mx / 3
            V1 = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 8 'shear in each bolt 8 bolts per base plate assume equal share of shears

            Mx = P2 / BAF
            My = V1 / BAF
            TensileBoltAllow = FShearBoltASD(MyBoltType)
            RES.BasePlateRes.BoltShearStress = My
            RES.BasePlateRes.BoltShearStressMax = TensileBoltAllow
            RES.BasePlateRes.BoltTensionStress = Mx
            RES.BasePlateRes.BoltTensionStressMax = 0


            If My <= TensileBoltAllow Then
                C.BasePlate.OK = True
                ShearBoltAllow = FTensionBoltASD(MyBoltType, My)
                RES.BasePlateRes.BoltTensionStressMax = ShearBoltAllow
                If ShearBoltAllow >= Mx Then
                    C.BasePlate.OK = True
                    RES.TextWarnings.Add("NOTE: Base Plate Bolts Adequate. Bolt Tension= " & Math.Round(Mx, 2) & " ksi < Allowable Tension=" & Math.Round(ShearBoltAllow, 2) & " ksi, Shear= " & Math.Round(My, 2) & " ksi < Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")
                Else
                    C.BasePlate.OK = False
                    RES.TextWarnings.Add("WARNING: Base Plate Bolts NOT Adequate. Bolt Tension= " & Math.Round(Mx, 2) & " ksi > Allowable Tension=" & Math.Round(ShearBoltAllow, 2) & " ksi, Shear= " & Math.Round(My, 2) & " ksi < Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")
                End If
            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: Base Plate Bolts are NOT Adequate. Bolt Shear= " & Math.Round(My, 2) & " ksi> Allowable Shear= " & Math.Round(TensileBoltAllow, 2) & " ksi.")

            End If


            'ALLOWABLE Tension STRESS
            'USE RAM TENSION STRESS RAM Base Plate Report = DESIGN TENSION STRENGTH	 60.975 kips
            'ELSE FTENSION= 44 KSI
            'FTENSION 44 FOR A325 AND 54 KSI FOR A490 ARE TENSILE STRESSES TO BE COMPARED WITH aCTUAL stresses present in TENSION BOLTS 

            'calculate Column Base Plate thickness from force in tension bolts and compare with AISC Design Guidelines 3

            b = Min(MyB, MyBf1 + 1) 'limit to control weld with edge of plate
            b = Min(b, MyBlimit) 'limit b from expansion of Column flange with respect to Strut flange
            If MyPlateFy < 50 Then
                FbattAllow = 1.13
            Else
                FbattAllow = 1.1
            End If
            R1 = Min(MyBlimit, MyBf1) / b
            R1 = R1 ^ 0.5
            R2 = Min(MyBf1, MyBlimit) * MyTf1 / ((MyD1 - 2 * MyTf1) * MyTw1)
            ' Here the lever starts from WBoff itself. Values over 2.5 in only add a warning and
            ' do not fail the check.
            Ws = MyWBoff
            If Ws > 2.5 Then
                RES.TextWarnings.Add("WARNING: Distance from strut tension flange to first row of bolts is greater than 2.5 in as Required at ASD Pg 4-122.")

            End If
            ' Lever is reused here as the reduced lever to the weld face. Further down it holds
            ' the plate shear capacity.
            Lever = Ws - MyBoltD / 4 - 0.707 * MyTweld
            Mf = FbattAllow * R1 * R2 ^ (1 / 3) * (Lever / MyBoltD) ^ 0.25 * P2 * 4 * Lever / 4
            Trequired = ((6 * Mf) / (0.75 * MyPlateFy * b)) ^ (1 / 2)

            ' This scales the thickness by sqrt(diagonal / 5). The factor is exactly 1 when the
            ' diagonal is 5 in. For example, Blimit = 9, BBoff = 2 and Ws = 3 give sqrt(5.83/5) =
            ' 1.08. The sign of (Blimit - 2*BBoff) drops out when it is squared.
            Trequired = (((MyBlimit - 2 * MyBBoff) ^ 2 + Ws ^ 2) ^ 0.5 / 5) ^ 0.5 * Trequired

            'minimum plate
            Trequired = Max(Trequired, 1 / 2)
            If MyD1 > 14 Then
                Trequired = 1.1 * Trequired
            End If

            If Trequired <= MyT Then
                RES.TextWarnings.Add("NOTE: End Plate Adequate, Thickness= " & Math.Round(MyT, 3) & " in >= Required Thickness= " & Math.Round(Trequired, 3) & "in.")

            Else
                C.BasePlate.OK = False
                RES.TextWarnings.Add("WARNING: End Plate NOT Adequate, Thickness= " & Math.Round(MyT, 3) & " in < Required Thickness= " & Math.Round(Trequired, 3) & "in.")

            End If
            RES.BasePlateRes.Trequired = Trequired
            TrequireToMatchWebofTee = 0.6 * C.Strut.Fy * (MyTw1) / (2 * RES.WeldStrength.faWelds) 'convert to t_welds

            'minimum size fillet weld
            TrequireToMatchWebofTee = TrequireToMatchWebofTee / 16
            If C.tWelds < TrequireToMatchWebofTee Then
                ' This warning prints the minimum weld unrounded.
                RES.TextWarnings.Add("WARNING: Existing Welds: " & Math.Round(C.tWelds, 4) & " in from Strut to End Plate must develop at least 60% of Web Strength. Min weld size= " & TrequireToMatchWebofTee & " in.")

            End If
            RES.TweldsMin = Max(RES.TweldsMin, TrequireToMatchWebofTee)

            '------------------end plate shear--------------------
            'AISC 360-10 Table J3.2
            'Rn=min(0.6Fyw*Ab,0.6Fuw*Aw)

            Dim L As Double = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5
            ' Bolt8TSpace is passed as the gauge MyGv between paired rows.
            Lever = RshearEndPlate8TBoltASD(MyB, MyW, MyT, MyBoltD, 0.0625, MyWBoff, MyBBoff, MyPlateFy, C.BasePlate.Fu, MyD1, MyTf1, MyVxx, MyVyy, C.BasePlate.Bolt8TSpace)
            If Lever >= L Then
                RES.TextWarnings.Add("NOTE: Existing End Plate shear capacity = " & Math.Round(Lever, 2) & " k >= Required plate shear = " & Math.Round(L, 2) & " k.")
                C.BasePlate.ShearOK = True
            Else
                RES.TextWarnings.Add("WARNING: Existing End Plate NOT ADEQUATE. Shear capacity = " & Math.Round(Lever, 2) & " k < Required Plate Shear = " & Math.Round(L, 2) & " k.")
                C.BasePlate.ShearOK = False
            End If
            RES.BasePlateRes.Shear = L
            RES.BasePlateRes.ShearMax = Lever

            '-------------- Extreme Bearing Force on Bolts in Baseplate----8 Tbolts-------------------------------------
            'conservative assume middle bolt gets high share of shear in second tension line of bolts
            Ls = (MyW - MyD1) / 2 - MyWBoff - C.BasePlate.Bolt8TSpace
            Ls = Min(Ls, 2 * MyWBoff)
            Ls = Min(Ls, C.BasePlate.Bolt8TSpace)
            Ls = Min(Ls, Abs(MyD1 - 2 * (MyWBoff + C.BasePlate.Bolt8TSpace))) 'top bolts-stacking
            Lstrut = MyB - MyBBoff
            ' Shear is split over 16 bolts here. The bolt shear stress above uses 8.
            bearLimit1 = RBearingBoltASD(Ls, Lstrut, MyT, MyBoltD, MyPlateFy, C.BasePlate.Fu, MyVxx / 16, MyVyy / 16)
            bearLimit2 = (MyVxx ^ 2 + MyVyy ^ 2) ^ 0.5 / 16
            RES.BasePlateRes.BoltBearing = bearLimit2
            RES.BasePlateRes.BoltBearingMax = bearLimit1

            If bearLimit1 < bearLimit2 Then
                RES.TextWarnings.Add("WARNING: End Plate Not Good. Extreme Bearing Force from Bolts= " & Math.Round(bearLimit2, 2) & " k/ Bolt > Allowable Bear = " & Math.Round(bearLimit1, 2) & " k/ Bolt.")
                C.BasePlate.ShearOK = False
            Else
                RES.TextWarnings.Add("NOTE: Extreme Bearing Force at End Plate from Bolts= " & Math.Round(bearLimit2, 2) & " k/ Bolt <= Allowable Bear = " & Math.Round(bearLimit1, 2) & " k/ Bolt.")
            End If
            '-------------------------------------------------------------

        End Sub
        ''' <summary>
        ''' This works the same way as the 4-line version, with 8 rows of two bolts and an = 16.
        ''' MyGv is the spacing between paired rows.
        ''' </summary>
        Public Function RshearEndPlate8TBoltASD(ByVal MyB As Double, ByVal MyW As Double, ByVal MyT As Double, ByVal MyBoltD As Double, ByVal MyBoltDH As Double, ByVal MyWBoff As Double, ByVal MyBBoff As Double, ByVal MyPlateFy As Double, ByVal MyPlateFu As Double, ByVal MyD1 As Double, ByVal MyTf1 As Double, ByVal Ry As Double, ByVal Rx As Double, ByVal MyGv As Double) As Double

            'AISC J3.10
            'governing local yield or rupture
            'AISC 360-10 Table J3.2
            'Rn=min(0.6Fyw*Ab,0.6Fuw*Aw)
            Dim aw, am, ak As Integer
            Dim aa(,) As Double = New Double(8, 2) {} 'lever arm from bolt row #1 to row #8
            Dim bb(,) As Double = New Double(8, 2) {} 'length from bolt line 1 to bolt line 2

            Dim DL As Double ' de lever arm neighboring x bolt
            Dim db As Double  'dlever arm neighboring y bolt

            Dim Bbolt As Double     'bolt line spacing of reaction

            Dim an As Integer = 16 'number bolts
            Dim Ay, Ax As Double 'displaced width in y,x direction-inches
            Dim Pymax, Pxmax, area, bound As Double

            MyBoltD = MyBoltD + MyBoltDH

            'convert to one quadrant
            Rx = Abs(Rx)
            Ry = Abs(Ry)
            Ax = Rx / an
            Ay = Ry / an

            'determine de lever arms
            'Reference: Design Guide: WIDE FLANGE COLUMN BASE PLATE anchorage
            'as we are concern with PLATE only neglect concrete
            If Rx >= 0 And Ry = 0 Then
                db = 0.3
                DL = 0.5
            End If
            If Rx = 0 And Ry > 0 Then
                db = 0.5
                DL = 0.3
            End If
            If Rx > 0 And Ry > 0 Then
                db = 0.3
                DL = 0.3
            End If

            'lever arm from Column flange to strut flange -displaced width
            MyD1 = MyD1 - MyTf1

            'lever arm from Column flange to bolts/ strut center line web 16 bolts stacked
            'row #1=most outer closest to column flange
            aa(1, 1) = (MyW - MyD1) / 2 - MyWBoff - MyGv
            ' Rows run outward from the column flange: a row, then +MyGv, then +2*WBoff, then
            ' +MyGv, on each side of the section.
            aa(2, 1) = aa(1, 1) + MyGv
            aa(3, 1) = aa(2, 1) + 2 * MyWBoff
            aa(4, 1) = aa(3, 1) + MyGv
            ' The far-side rows start from the far flange, at (W - D1)/2 + D1.
            aa(5, 1) = (MyW - MyD1) / 2 + MyD1 - MyWBoff - MyGv
            aa(6, 1) = aa(5, 1) + MyGv
            aa(7, 1) = aa(6, 1) + 2 * MyWBoff
            aa(8, 1) = aa(7, 1) + MyGv
            For aw = 1 To 8
                aa(aw, 2) = aa(aw, 1)
            Next aw

            'distance from edge plate flange for  triangular tension yield
            Bbolt = (MyB - MyBBoff) / 2
            For aw = 1 To 8
                bb(aw, 1) = Bbolt
                bb(aw, 2) = Bbolt + MyBBoff
            Next aw

            'rupture from length of bolts and plate
            'four l rupture planes of long bolt line, two l planes for short row
            Dim R1b, R1s, RU As Double
            R1b = 0.5 * MyPlateFu * MyT * (MyB - 2 * MyBoltD) / an
            R1s = 0.5 * MyPlateFu * MyT * (MyW - 4 * MyBoltD) / an

            'initialize
            RU = 1000000000
            For ak = 1 To 8
                For am = 1 To 2
                    area = MyT * MyPlateFu * (db * (aa(ak, am) - MyBoltD * ak + MyBoltD / 2 + DL) + DL * (bb(ak, am) - MyBoltD * am + MyBoltD / 2))
                    area = area / (ak * am)
                    If area < RU Then RU = area
                Next am
            Next ak

            'An =   2 x t l  major yield (2 planes of rupture) due to symmetrical bearing + 4 x t l minor yield (4 planes of rupture) due to asymmetrical bearing
            If Rx > 0 And Ry = 0 Then
                RU = Min(RU, R1b)
            End If

            If Rx = 0 And Ry > 0 Then
                RU = Min(R1s, RU)
            End If

            If Rx > 0 And Ry > 0 Then
                RU = Min(RU, R1s)
                RU = Min(RU, R1b)
            End If
            RshearEndPlate8TBoltASD = RU * an

            Return RshearEndPlate8TBoltASD
        End Function
    End Class
End Module
