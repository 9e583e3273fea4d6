' Checks the capacity of hydraulic and timber wale segments at every result point of one analysis
' stage, then reduces the per-point ratios into stage and overall maxima. Both capacity routines
' first fill the unbraced length arrays through GenerateUnbracedLengthsAndIndexes, then loop over
' the points of MyWaler, run a beam or post check, and write capacities, safety factor and stress
' ratios into MyWaler.RES(MyN). The hydraulic routine also chooses the section by segment type and
' adds jack, outer-moment, joint moment and joint shear limits, keeping whichever ratio is
' largest. SetMaximumStressChecks must run after these routines, since it only reads the ratio
' arrays they fill.
Imports HelixPile.MOD_CircularSegment
Imports HelixPile.MOD_HydraulicWales
Imports HelixPile.MOD_SHPprofiles
Imports Microsoft.VisualBasic.ApplicationServices
Imports MathNet.Numerics
Imports MathNet.Numerics.RootFinding
Imports System.Math

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

#Region "Wale capacity checks"
        ''' <summary>
        ''' Runs the steel check at each point for stage MyN, dividing the forces among WLS.nBeams
        ''' beams when several are used, and multiplying the group capacity back up at the end.
        ''' Results and the report text go into MyWaler.RES(MyN) at the same index i.
        ''' </summary>
        Public Sub PerformCapacityHYDwaleChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As HydraulicWale,
                                               ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerEXT As Boolean)
            ' A new calculator is made for each call, so no state from another wale or stage is
            ' carried into Mall_SteelBeam.
            Dim MySteelBeamCalculator As New SteelBeamCalculator()
            Dim SHPcnt As Integer = -1
            ' These arrays are left Nothing here; the loop below indexes Lb1, m1, m2 and Lb2 by
            ' point, so the call on the next lines must fill each of them with at least one entry
            ' per MyWaler.x point.
            Dim iA2 As Integer()
            Dim iA1 As Integer()
            Dim iLb2 As Double()
            Dim iB2 As Integer()
            Dim iB1 As Integer()
            Dim Lb1 As Double()
            Dim Lb2 As Double()
            Dim m1 As Double()
            Dim m2 As Double()
            ' Lb1 becomes the lateral-torsional length, m2 and m1 the x and y buckling lengths,
            ' and Lb2 the unbraced length passed to Mall_SteelBeam.
            GenerateUnbracedLengthsAndIndexes(iLb2, iA2, iB2, iA1, iB1, SHPcnt, MyN, MyIndex, Lb1, m2, P3, OptConsiderWalerEXT, m1, Lb2)
            Dim JtTol As Double = 0.33 'Assume that stresses are readout at hyd waler dimensions increments - currently 0.2m - then I can check capacity at joints at every 0.2m provided that jts are at 0.2m as well
            ' When UnitSystem is above 1, lengths are in feet, so a tighter tolerance is used for
            ' matching a point to a joint position.
            If DS.ProjectInfo.UnitSystem > 1 Then JtTol = 0.1 'Ft
            Dim Jts As New List(Of Double)
            Dim JointList1 As List(Of Integer) = Nothing
            Dim JointList2 As List(Of Integer) = Nothing
            ' Jts holds joint positions along the wale, compared later against MyWaler.l(i) with
            ' IsAtJoint.
            Jts = getJoints(WLS.LpinOffset, False, JointList1, JointList2)

            Dim jc As Double
            Dim MallExtra As Double = 0.0
            Dim Bcheck As MOD_SteelBeams.Beam_Check
            ' One Beam_Check is reused for every point, so any field that a branch changes must be
            ' set again at the top of the loop.
            Bcheck = New MOD_SteelBeams.Beam_Check
            Bcheck.Kx = 1.0
            Bcheck.Ky = 1.0
            Bcheck.CmX = 1.0
            Bcheck.CmY = 1.0
            Bcheck.Cb = 1.0


            Dim MULT As Double = 1.0 '1.0 only when capacity for one waler
            Dim rMULT As Double = 1.0 '1.0 only when capacity for one waler
            ' With nBeams = 2, MULT = 2 and rMULT = 0.5, so each beam is checked for half of the
            ' wale force and the capacity is doubled at the end.
            If WLS.UseMultipleBeams Then
                MULT = WLS.nBeams
                rMULT = 1 / WLS.nBeams
            End If
            Bcheck.AnB = 90

            ' A service code forces FS to 1.0, so allowable capacities are used as they stand and
            ' not divided.
            Dim FSstructural As Double = GetFS_Structural(MyN, DS)
            If SteelCodes(DS.MySteelCode).IsService Then
                FSstructural = 1.0
            End If
            ' rMULT now scales the loads by both the beam share and FS: nBeams = 2 and FS = 1.5
            ' give 0.75, so PJ = 100 goes in as 75.
            rMULT *= FSstructural
            ' Each pass is one result point; Bcheck lengths and IncludeWeight are set again here
            ' because Case 2 replaces them with 0.5 and False.
            For i = 0 To MyWaler.x.GetUpperBound(0)
                Bcheck.Lb = Lb1(i)
                Bcheck.Lx = m2(i)
                Bcheck.Ly = m1(i)
                Bcheck.IncludeWeight = True

                ' The lengths and the FS used are stored per point so the reported capacities can
                ' be traced back.
                MyWaler.RES(MyN).Lux(i) = m2(i)
                MyWaler.RES(MyN).Luy(i) = Bcheck.Ly
                MyWaler.RES(MyN).Lub(i) = Lb1(i)
                MyWaler.RES(MyN).FS(i) = FSstructural

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Me.Name)

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & DS.ProjectInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & DS.ProjectInfo.UnitL)

                ' The shear used is the largest absolute end shear over both directions, e.g. VI =
                ' -40, VJ = 35, VYI = 10, VYJ = -12 gives 40.
                Dim myVmax As Double = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)),
                                                 Math.Abs(MyWaler.RES(MyN).VJ(i)))
                myVmax = Math.Max(myVmax, Math.Max(Math.Abs(MyWaler.RES(MyN).VYI(i)),
                                                 Math.Abs(MyWaler.RES(MyN).VYJ(i))))
                Dim myl = MyWaler.l(i)
                ' The segment type picks the section checked: -1 or 0 use MainSection, 1 HYDout, 2
                ' HYDinn and 3 TRANS; a NaN PJ was set to 0 above so it cannot spread into the
                ' axial check.
                Dim mySEGtype As Integer = getSegmentTypeAt(myl, HYDsegs)
                'Go through structural checks ------------------------------------
                'MYSEGtypE = 0     000'No wale at current position
                'MYSEGtypE = 1     111'Standard Wale 
                'MYSEGtypE = 2     222'Inner Wale
                'MYSEGtypE = 3     333'Transition inner to outer
                If Double.IsNaN(MyWaler.RES(MyN).PJ(i)) Then MyWaler.RES(MyN).PJ(i) = 0
                Select Case mySEGtype
                    Case -1, 0
                        ' The returned value is a moment capacity; it is later multiplied by MULT
                        ' and divided by FS to give McapL and McapR.
                        jc = MySteelBeamCalculator.Mall_SteelBeam(WLS.MainSection,
                                                                    SteelCodes(DS.MySteelCode), 'Steel_Code,
                                                             Bcheck,
                                                             rMULT * MyWaler.RES(MyN).PJ(i), 'axial load
                                                             DS.ProjectInfo.UnitSystem, 'UNIT SYSTEM
                                                             rMULT * MyWaler.RES(MyN).MI(i), 'JOINT Moment
                                                             Lb2(i), 'Meters unbraced length xx
                                                             False, 'means beam is vertical
                                                             -1, 'SPECIFIED AXIAL FORCE at Jt (used for Optimization with strength reduced in Waler)
                                                             MyWaler.RES(MyN).MyXML(i),
                                                             myVmax, DS.ProjectInfo,
                                                             MallExtra, Nothing)
                    Case 1
                        jc = MySteelBeamCalculator.Mall_SteelBeam(WLS.HYDout,
                                                             SteelCodes(DS.MySteelCode), 'Steel_Code,
                                                             Bcheck,
                                                             rMULT * MyWaler.RES(MyN).PJ(i), 'axial load
                                                             DS.ProjectInfo.UnitSystem, 'UNIT SYSTEM
                                                             rMULT * MyWaler.RES(MyN).MI(i), 'JOINT Moment
                                                             Lb2(i), 'Meters unbraced length xx
                                                             False, 'means beam is vertical
                                                             -1, 'SPECIFIED AXIAL FORCE at Jt (used for Optimization with strength reduced in Waler)
                                                             MyWaler.RES(MyN).MyXML(i),
                                                             myVmax, DS.ProjectInfo,
                                                             MallExtra, Nothing)
                        'CHECK STRESS RATION - Possibly higher values due to more moment of inertia in case of overlapping HYD_OUTER_BC with Hyd_inner_bc 
                        Dim MaxMout As Double = -1
                        ' For an outer segment a second, simpler check compares the factored beam
                        ' moment with a stated moment capacity of the outer section, picked by
                        ' service or ultimate code.
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService Then
                            MaxMout = WLS.HYDout_MmaxALL
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("M", "cap.hyd.out.all", Math.Round(MaxMout, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM)
                        Else
                            MaxMout = WLS.HYDout_MmaxULT
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("M", "cap.hyd.out.ULT", Math.Round(MaxMout, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM)
                        End If
                        ' A zero or negative stated capacity skips this check, which also prevents
                        ' a division by zero.
                        If MaxMout > 0 Then
                            ' The moment includes rMULT, so FS is on the load side here: MI = 200,
                            ' nBeams = 2, FS = 1.5 gives 150, and with MaxMout = 300 the ratio is
                            ' 0.5.
                            Dim FractionMout As Double = Math.Abs(rMULT * MyWaler.RES(MyN).MI(i)) / MaxMout
                            MyWaler.RES(MyN).MyXML(i).Add_FractionTwoByOne("RAT", "STR.HYD.OUT", "LF", "1", "", "M", "", "", "M", "cap.hyd.out", "", Math.Round(FractionMout, 3), " outer hyd extra check")
                            ' The ratio only replaces the beam check result when it is larger, and
                            ' MaX is set to the stated capacity so the report shows which one
                            ' governed.
                            If FractionMout > Bcheck.StressCheck Then
                                Bcheck.StressCheck = FractionMout
                                Bcheck.MaX = MaxMout
                                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Outer stress check with simple ratio controls")
                            End If
                        End If

                    Case 2
                        Bcheck.IncludeWeight = False
                        Bcheck.Ly = 0.5
                        Bcheck.Lx = 0.5
                        Bcheck.Lb = 0.5
                        jc = MySteelBeamCalculator.Mall_SteelBeam(WLS.HYDinn,
                                                             SteelCodes(DS.MySteelCode), 'Steel_Code,
                                                             Bcheck,
                                                             rMULT * MyWaler.RES(MyN).PJ(i), 'axial load
                                                             DS.ProjectInfo.UnitSystem, 'UNIT SYSTEM
                                                             rMULT * MyWaler.RES(MyN).MI(i), 'JOINT Moment
                                                             Lb2(i), 'Meters unbraced length xx
                                                             False, 'means beam is vertical
                                                             -1, 'SPECIFIED AXIAL FORCE at Jt (used for Optimization with strength reduced in Waler)
                                                             MyWaler.RES(MyN).MyXML(i),
                                                             myVmax, DS.ProjectInfo,
                                                             MallExtra, Nothing)
                    Case 3
                        jc = MySteelBeamCalculator.Mall_SteelBeam(WLS.TRANS,
                                                             SteelCodes(DS.MySteelCode), 'Steel_Code,
                                                             Bcheck,
                                                             rMULT * MyWaler.RES(MyN).PJ(i), 'axial load
                                                             DS.ProjectInfo.UnitSystem, 'UNIT SYSTEM
                                                             rMULT * MyWaler.RES(MyN).MI(i), 'JOINT Moment
                                                             Lb2(i), 'Meters unbraced length xx
                                                             False, 'means beam is vertical
                                                             -1, 'SPECIFIED AXIAL FORCE at Jt (used for Optimization with strength reduced in Waler)
                                                             MyWaler.RES(MyN).MyXML(i),
                                                             myVmax, DS.ProjectInfo,
                                                             MallExtra, Nothing)
                End Select

                'Check Capacity of jack in case of hydraulic waler
                If mySEGtype = 1 Or mySEGtype = 2 Then
                    ' The jack limit applies only to standard and inner segments (types 1 and 2).
                    ' For an ultimate code FS reduces the capacity, not the load, so PJ is divided
                    ' only by MULT.
                    Dim Hydpmax As Double
                    If SteelCodes(DS.MySteelCode).IsService Then
                        Hydpmax = WLS.HYD_PmaxALL
                        MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("P", "c.HYD", Math.Round(Hydpmax, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " allowable jack capacity")
                    Else
                        Hydpmax = WLS.HYD_PmaxULT / FSstructural
                        MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("P", "c.HYD", "P", "c.all", "", "FS", "STR", "", Math.Round(Hydpmax, DS.ProjectInfo.RoundF),
                                                                                    DS.ProjectInfo.UnitF & " design jack capacity",
                                                                                    Math.Round(WLS.HYD_PmaxULT, DS.ProjectInfo.RoundF), 0, 0,
                                                                                    Math.Round(FSstructural, 3))
                    End If

                    ' PJ = 300, nBeams = 2, PmaxULT = 600 and FS = 1.5 give Hydpmax = 400 and a
                    ' ratio of 150 / 400 = 0.375.
                    Dim FractionAXIAL As Double = Math.Abs(MyWaler.RES(MyN).PJ(i) / MULT) / Hydpmax
                    MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("Stress check STR", "p.HYD", "F", "axial", "", "P", "c.HYD", "",
                                                                                Math.Round(FractionAXIAL, 3), " (limited by jack axial capacity)",
                                                                                Math.Round(Math.Abs(MyWaler.RES(MyN).PJ(i) / MULT), 3), 0, 0,
                                                                                Math.Round(Hydpmax, DS.ProjectInfo.RoundF))
                    If FractionAXIAL > Bcheck.StressCheck Then
                        MyWaler.RES(MyN).StressCheck(i) = FractionAXIAL
                        MyWaler.RES(MyN).StressCheckM(i) = FractionAXIAL
                        Bcheck.StressCheck = FractionAXIAL
                        MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Axial jack capacity controls stress check.")
                    End If
                End If

                'Check Capacity of joints:
                If mySEGtype >= 0 Then
                    ' Joints are checked for every segment type of 0 or more, so a point is only
                    ' treated as a joint if it lies within JtTol of a position in Jts.
                    If IsAtJoint(Jts, MyWaler.l(i), JtTol) Then
                        Dim out As String = ".in"
                        MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("Joint considered at current position, L", "x", Math.Round(MyWaler.l(i), 3),
                                                                  DS.ProjectInfo.UnitL & " within assumed tolerance of " & Math.Round(JtTol, 3))
                        ' A negative joint moment MJ selects the capacity for the other bending
                        ' direction and changes the report label to ".out".
                        Dim RAT As Double
                        If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService Then
                            RAT = WLS.JointCapMALL
                            If MyWaler.RES(MyN).MJ(i) < 0 Then
                                RAT = WLS.JointCapMout_ALL
                                out = ".out"
                            End If
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("M", "c.JOINT" & out, Math.Round(RAT, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitM & " allowable joint capacity")
                        Else
                            ' For an ultimate code the joint capacity is divided by FS:
                            ' JointCapMULT = 300 and FS = 1.5 give RAT = 200.
                            RAT = WLS.JointCapMULT / FSstructural
                            If MyWaler.RES(MyN).MJ(i) < 0 Then
                                RAT = WLS.JointCapMout_ULT / FSstructural
                                out = ".out"
                            End If
                            MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("M", "c.JOINT" & out, "M", "c.Joint.ULT", "", "FS", "STR", "", Math.Round(RAT, DS.ProjectInfo.RoundM),
                                                                                    "design moment capacity",
                                                                                    Math.Round(If(out = ".out", WLS.JointCapMout_ULT, WLS.JointCapMULT), DS.ProjectInfo.RoundF), 0, 0,
                                                                                    Math.Round(FSstructural, 3))
                        End If


                        ' The joint moment is shared among the beams: MJ = -500, nBeams = 2 and
                        ' RAT = 200 give 250 / 200 = 1.25.
                        Dim JointCheck As Double = Math.Abs(MyWaler.RES(MyN).MJ(i) / MULT) / RAT
                        MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("Stress check STR", "m.Joint" & out, "M", "waler", "", "M", "c.JOINT", "",
                                                                                    Math.Round(JointCheck, 3), " (limited by joint moment capacity)",
                                                                                    Math.Round(Math.Abs(MyWaler.RES(MyN).MJ(i) / MULT), 3), 0, 0,
                                                                                    Math.Round(RAT, DS.ProjectInfo.RoundM))
                        If JointCheck > Bcheck.StressCheck Then
                            MyWaler.RES(MyN).StressCheck(i) = JointCheck
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Joint capacity controls stress check.")
                            Bcheck.StressCheck = JointCheck
                            ' When the joint governs, jc is set to RAT times FS, so after
                            ' multiplying by MULT and dividing by FS, McapL becomes RAT times
                            ' MULT: 200 × 1.5 = 300, times 2 = 600, divided by 1.5 = 400.
                            jc = RAT * FSstructural
                        End If

                        'Shear capacity at joints
                        If WLS.SpecifyJointShearCap Then
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Hydraulic waler has a specified shear strength at joints:")
                            ' Joint shear is only considered when a joint shear capacity is
                            ' specified; otherwise the beam shear capacity stands.
                            Dim JointVcap As Double = 0.0
                            If MOD_SteelCodes.SteelCodes(DS.MySteelCode).IsService Then
                                MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("V", "cap.joint", Math.Round(WLS.VCAP_JOINT_ALL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " allowable capacity")
                                JointVcap = WLS.VCAP_JOINT_ALL
                            Else
                                MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("V", "cap.joint.u", Math.Round(WLS.VCAP_JOINT_ULT, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " ultimate capacity")
                                ' The ultimate joint shear is divided by FS for the report, then
                                ' multiplied back by FS in the Min below, so it is compared with
                                ' VcapXX on the same basis.
                                JointVcap = WLS.VCAP_JOINT_ULT / FSstructural
                                MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("V", "cap.joint", "V", "cap.joint.u", "", "FS", "str", "", Math.Round(JointVcap, DS.ProjectInfo.RoundF),
                                                                                            DS.ProjectInfo.UnitF & " allowable capacity",
                                                                                            Math.Round(Math.Abs(JointVcap), DS.ProjectInfo.RoundF), 0, 0,
                                                                                            Math.Round(FSstructural, 3))

                            End If
                            'print result
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("V", "cap.beam", Math.Round(Bcheck.VcapXX, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " design capacity")
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("FS", "", Math.Round(FSstructural, 3), " safety factor if ultimate code")
                            'take the lesser capacity
                            Bcheck.VcapXX = Math.Min(Bcheck.VcapXX, JointVcap * FSstructural)
                            MyWaler.RES(MyN).MyXML(i).Add_TwoParameterMinComma("V", "cap.min", "V", "cap.beam", "FS x V", "cap.joint", Math.Round(Bcheck.VcapXX, DS.ProjectInfo.RoundF), " critical capacity from beam and joint")

                        End If

                    End If
                End If

                ' This turns the single-beam capacity into the capacity of all beams in the wale.
                jc *= MULT

                ' The stored capacities are design values, divided by FS; the moment and shear
                ' ratios come from Bcheck.StressCheck, which holds the largest ratio found at this
                ' point.
                MyWaler.RES(MyN).McapL(i) = jc / FSstructural
                MyWaler.RES(MyN).McapR(i) = jc / FSstructural
                MyWaler.RES(MyN).StressCheck(i) = Bcheck.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = Bcheck.StressCheck
                MyWaler.RES(MyN).VcapL(i) = (Bcheck.VcapXX * MULT) / FSstructural
                MyWaler.RES(MyN).VcapR(i) = (Bcheck.VcapXX * MULT) / FSstructural
                ' The shear ratio uses the full, unshared wale shear against the group capacity
                ' VcapL: V = 90, VcapXX = 60, nBeams = 2 and FS = 1.5 give VcapL = 80 and a ratio
                ' of 1.125.
                If Bcheck.VcapXX > 0 Then
                    Bcheck.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    ' With no shear capacity the ratio is set to 100 so the point shows as
                    ' failing.
                    Bcheck.StressCheckV = 100.0
                End If
                MyWaler.RES(MyN).StressCheckV(i) = Bcheck.StressCheckV

            Next


        End Sub
        ''' <summary>
        ''' Timber version of the point-by-point check. Each point is sent to
        ''' TimberPileSTRdesign.AnalyzePost as a post load, and the resulting moment capacity,
        ''' stress ratio and shear capacity are stored in MyWaler.RES(MyN).
        ''' </summary>
        Public Sub PerformCapacityChecksTimber(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As TimberSection,
                                               ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerEXT As Boolean)

            Dim SHPcnt As Integer = -1
            Dim iA2 As Integer()
            Dim iA1 As Integer()
            Dim iLb2 As Double()
            Dim iB2 As Integer()
            Dim iB1 As Integer()
            Dim Lb1 As Double()
            Dim Lb2 As Double()
            Dim m1 As Double()
            Dim m2 As Double()
            ' As in the hydraulic check, this fills Lb1, m1, m2 and Lb2, which are indexed per
            ' point below.
            GenerateUnbracedLengthsAndIndexes(iLb2, iA2, iB2, iA1, iB1, SHPcnt, MyN, MyIndex, Lb1, m2, P3, OptConsiderWalerEXT, m1, Lb2)

            Dim jc As Double
            Dim Bcheck As New MOD_SteelBeams.Beam_Check() With {
                .Kx = 1.0,
                .Ky = 1.0,
                .CmX = 1.0,
                .CmY = 1.0,
                .Cb = 1.0
            }


            ' Both multipliers stay at 1.0, so the capacities stored below are for one timber
            ' member.
            Dim SMULT As Double = 1.0 '1.0 only when capacity for one waler
            Dim MULT As Double = 1.0 '1.0 only when capacity for one waler

            Bcheck.AnB = 90
            ' Self-weight stays on for every point because this routine never changes it.
            Bcheck.IncludeWeight = True

            Dim FSstructural As Double = GetFS_Structural(MyN, DS)
            ' The FS comes from the timber code list selected by TimberCodeIndex, not from the
            ' steel codes.
            If TimberCodes(DS.TimberCodeIndex).IsService Then FSstructural = 1.0
            ' TimberDes and PileLoad are made once and reused; each pass sets all four PileLoad
            ' fields again before the call.
            Dim TimberDes As New TimberPileSTRdesign
            Dim PileLoad As New BeamLoad
            For i = 0 To MyWaler.x.GetUpperBound(0)
                Bcheck.Lb = Lb1(i)
                Bcheck.Lx = m2(i)
                Bcheck.Ly = m1(i)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Me.Name)

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & P3.GeneralInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & P3.GeneralInfo.UnitL)

                PileLoad.Mx = Math.Max(Math.Abs(MyWaler.RES(MyN).MI(i)), Math.Abs(MyWaler.RES(MyN).MJ(i)))
                PileLoad.P = MyWaler.RES(MyN).PI(i)
                PileLoad.Vx = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i)))
                ' Myy is loaded with the unbraced length Lb2(i), not with a moment.
                PileLoad.Myy = Lb2(i)
                TimberDes.AnalyzePost(WLS, PileLoad, Bcheck, DS.ProjectInfo, P3.Timber(WLS.TimbMatIndex), TimberCodes(DS.TimberCodeIndex), False, True, MyWaler.RES(MyN).MyXML(i))
                ' The moment capacity is read from Bcheck.MaX as left by AnalyzePost.
                jc = Bcheck.MaX
                jc *= SMULT

                MyWaler.RES(MyN).McapL(i) = jc / FSstructural
                MyWaler.RES(MyN).McapR(i) = jc / FSstructural
                MyWaler.RES(MyN).StressCheck(i) = Bcheck.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = Bcheck.StressCheck
                MyWaler.RES(MyN).VcapL(i) = (Bcheck.VcapXX * SMULT) / FSstructural
                MyWaler.RES(MyN).VcapR(i) = (Bcheck.VcapXX * SMULT) / FSstructural
                ' As in the hydraulic check, a shear capacity of zero or less gives a ratio of 100
                ' so the point fails.
                If Bcheck.VcapXX > 0 Then
                    Bcheck.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    Bcheck.StressCheckV = 100.0
                End If
                MyWaler.RES(MyN).StressCheckV(i) = Bcheck.StressCheckV
            Next
        End Sub

#End Region

#Region "Results interaction"
        ''' <summary>
        ''' Builds the envelope over all active stages: each stage is reduced first, then the
        ''' largest per-stage values are kept on MyWaler.
        ''' </summary>
        Public Sub SetMaximumStressChecks()
            Dim StressCheckMaxM As Double = 0.0
            Dim StressCheckMaxN As Double = 0.0
            Dim StressCheckMaxV As Double = 0.0
            ' The totals are cleared first, so a wale with no active stage ends with zeros and
            ' iSTRmax = 0.
            MyWaler.StressCheckMax = 0.0
            MyWaler.StressCheckMaxM = 0.0
            MyWaler.StressCheckMaxV = 0.0
            MyWaler.iSTRmax = 0
            For MyN = 0 To Me.IsActive.GetUpperBound(0)
                ' Inactive stages are skipped, so their RES maxima are neither refreshed nor
                ' counted.
                If Not Me.IsActive(MyN) Then Continue For
                SetMaximumStressChecks(MyN)
                ' A strict comparison keeps the first stage that reaches the highest ratio; stages
                ' with equal ratios do not replace it.
                If MyWaler.RES(MyN).StressCheckMax > StressCheckMaxN Then
                    MyWaler.iSTRmax = MyN
                End If
                StressCheckMaxN = Math.Max(StressCheckMaxN, MyWaler.RES(MyN).StressCheckMax)
                StressCheckMaxM = Math.Max(StressCheckMaxM, MyWaler.RES(MyN).StressCheckMaxM)
                StressCheckMaxV = Math.Max(StressCheckMaxV, MyWaler.RES(MyN).StressCheckMaxV)
            Next
            MyWaler.StressCheckMax = StressCheckMaxN
            MyWaler.StressCheckMaxM = StressCheckMaxM
            MyWaler.StressCheckMaxV = StressCheckMaxV
        End Sub
        ''' <summary>
        ''' Reduces the per-point ratios of stage MyN to its largest overall, moment and shear
        ''' ratios, and records the point index for the moment and shear maxima.
        ''' </summary>
        Public Sub SetMaximumStressChecks(ByRef MyN As Integer)
            ' Starting from zero means index 0 is reported when no ratio is positive.
            MyWaler.RES(MyN).StressCheckMax = 0.0
            MyWaler.RES(MyN).StressCheckMaxM = 0.0
            MyWaler.RES(MyN).StressCheckMaxV = 0.0
            MyWaler.RES(MyN).iSTRmaxM = 0
            MyWaler.RES(MyN).iSTRmaxV = 0
            For i = 0 To MyWaler.RES(MyN).StressCheck.GetUpperBound(0)
                ' The overall maximum keeps no point index; only the moment and shear maxima
                ' record where they occur.
                MyWaler.RES(MyN).StressCheckMax = Math.Max(MyWaler.RES(MyN).StressCheckMax, MyWaler.RES(MyN).StressCheck(i))
                ' A strict comparison keeps the first point with the highest ratio, e.g. ratios
                ' 0.4, 0.9, 0.9 give iSTRmaxM = 1.
                If MyWaler.RES(MyN).StressCheckM(i) > MyWaler.RES(MyN).StressCheckMaxM Then
                    MyWaler.RES(MyN).iSTRmaxM = i
                    MyWaler.RES(MyN).StressCheckMaxM = MyWaler.RES(MyN).StressCheckM(i)
                End If
                If MyWaler.RES(MyN).StressCheckV(i) > MyWaler.RES(MyN).StressCheckMaxV Then
                    MyWaler.RES(MyN).iSTRmaxV = i
                    MyWaler.RES(MyN).StressCheckMaxV = MyWaler.RES(MyN).StressCheckV(i)
                End If
            Next
        End Sub
#End Region

    End Class

End Module
