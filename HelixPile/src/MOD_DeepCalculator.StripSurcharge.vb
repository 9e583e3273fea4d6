' Adds the effect of one strip surcharge for one stage to a wall's result arrays. It first gates
' the surcharge: it must be active, not on the wall, assigned to this wall, and not above the
' ground at either end. It then takes a load factor and picks a wall side from the surcharge's
' left x. Next it either adds a vertical stress (field surcharges) or hands off to one of several
' horizontal-pressure methods chosen by OptUseDistributionApproach. Results are added with +=, so
' each call for each surcharge and stage accumulates into MyW, and calling twice for the same
' surcharge counts it twice.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Adds one strip surcharge's effect for stage MyN to the wall results, by adding to vertical
    ''' stresses (field surcharges) or to horizontal pressures (the distribution, NORVODEX, NYC DEP or
    ''' elastic line-load methods). Several checks leave early and skip the scratch line at the end.
    ''' </summary>
    Public Sub Calculate_StripSurcharge(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByVal AddFieldSurchargesAsVerticalToWallB As Boolean, ByVal IgnoreFieldSurcargesB As Boolean, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyS As Surcharge, ByRef iSur As Integer, ByRef mElasticLoads As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' Load factor for this surcharge; stays 1 unless the surcharge passes the gates and
        ' LoadFactor_StripSurcharge replaces it.
        Dim m As Double = 1
        Dim LB As Dpoint
        Dim xNew As Double, zNew As Double, zGround As Double
        Dim zmaxL As Double, zmaxR As Double
        Dim [iN] As Integer
        ' Side marker: -1 left, 1 right. It is set to 0 once the surcharge is active and stays 0
        ' when the surcharge lies between the two side limits, so neither vertical-stress branch
        ' runs then.
        Dim Wside As Integer = -1
        Dim rW As Double
        Dim PrintMSG As String
        Dim UseRigidityEquations As Boolean
        ' Starting Poisson ratio only; the pressure loop overwrites it from nPoissonI or nPoissonJ
        ' before each use.
        Dim PR As Double = 0.35
        ' Divisor applied to the load factor on the vertical-stress path; stays 1 unless the
        ' driving-earth factor differs from 1.
        Dim SumStrip As Double
        Dim ElasticFactor As Double, m0 As Double
        Dim Spacer As String
        Dim FlipSide As Boolean
        Dim Qh_Left As Double, Qh_Right As Double, Qh As Double, BetaStrip As Double, Qv As Double
        Dim RadiiL As Double
        Dim UseTwoWayApproach As Boolean
        Dim UseTwoWayShortApproach As Boolean
        Dim UseOneWayApproach As Boolean

        ElasticFactor = mElasticLoads
        ' A negative elastic factor is clamped to 0. m0 briefly takes the raw value, but it is
        ' reset to this clamped value before any pressure uses it.
        ElasticFactor = Max(ElasticFactor, 0)

        SumStrip = 1
        m0 = mElasticLoads
        UseRigidityEquations = UseRigidityEquationsB

        ' Two tabs indent this routine's lines in the scratch output.
        Spacer = vbTab + vbTab

        If MyS.IsActive(MyN) = True Then

            ' The higher of the two end elevations is the ceiling for the line-load loop: only
            ' wall nodes at or below it receive horizontal pressure.
            zmaxL = Max(MyS.z(0, MyN), MyS.z(1, MyN))
            Wside = 0

            PrintMSG = ""

            ' Surcharges flagged as on the wall get nothing here and fall straight through to the
            ' final scratch line.
            If MyS.IsOnWall = False Then

                ' The skip message is recorded even when OptRecordXML is off, and the exit also
                ' skips the scratch line.
                If MyS.WallIndexList.Contains(Windex) = False Then
                    Call MyXML.Add_SimpleText("Strip surcharge " & iSur & ": " & MyS.Name & " is not included in wall: " & Windex)
                    Exit Sub
                End If

                If OptRecordXML = True Then
                    Call MyXML.Add_SimpleText(" ")
                    Call MyXML.Add_SimpleText("Examine strip surcharge " & iSur & ": " & MyS.Name)
                    Call MyXML.Add_SimpleEqual("X", "1", Round(MyS.x(0), 3), P3.GeneralInfo.UnitL)
                    Call MyXML.Add_SimpleEqual("X", "2", Round(MyS.x(1), 3), P3.GeneralInfo.UnitL)
                    Call MyXML.Add_SimpleEqual("El.", "1", Round(MyS.z(0, MyN), 3), P3.GeneralInfo.UnitL)
                    Call MyXML.Add_SimpleEqual("El.", "2", Round(MyS.z(1, MyN), 3), P3.GeneralInfo.UnitL)
                    Call MyXML.Add_SimpleEqual("q", "z.1", Round(MyS.Qz(0, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on left point)")
                    Call MyXML.Add_SimpleEqual("q", "z.2", Round(MyS.Qz(1, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on right point)")
                End If

                ' Returns the factor and fills PrintMSG with its explanation, which is then echoed
                ' and sent to scratch output.
                m = MOD_LoadCombinations.LoadFactor_StripSurcharge(MyN, MyS, iSur, DS, MyST, TempUserCode, SoilCase1, PrintMSG, DR_Side, UseStandardFactorB, StandardFactor, Spacer, OptRecordXML, MyXML)

                ' From here on m0 holds the clamped elastic factor. The line-load branch may still
                ' override it to 1.
                m0 = ElasticFactor
                EchoString = EchoString & PrintMSG

                If MyScratch IsNot Nothing Then Call MyScratch.WriteMSG(Spacer & PrintMSG)
                If MyScratch IsNot Nothing Then Call MyScratch.WriteMSG(Spacer & "Load Factor: LF= " & m)
                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("LF", "load." & iSur, Round(m, 3), " load factor")

                If MyS.WallIndexList.Contains(Windex) = True Then

                    If MyS.IsSurface = False Then
                        ' Only buried surcharges are checked against the ground surface, with a
                        ' 0.01 tolerance. With ground at 10.00, an end at 10.005 is kept, while an
                        ' end at 10.02 makes the whole surcharge ignored.
                        zGround = Y_Surface(MyN, MyS.x(0), MyST, MyWinst, P3, False)
                        If MyS.z(0, MyN) > zGround + 0.01 Then
                            If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge is above ground surface at " & Round(zGround, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                            Exit Sub
                        End If
                    End If

                    If MyS.IsSurface = False Then
                        zGround = Y_Surface(MyN, MyS.x(1), MyST, MyWinst, P3, False)
                        If MyS.z(1, MyN) > zGround + 0.01 Then
                            If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge is above ground surface at " & Round(zGround, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                            Exit Sub
                        End If
                    End If


                    ' Only the first (index 0) x coordinate decides the side.
                    rW = (MyS.x(0))

                    ' Example with RES.x = 0 and W = 2: x(0) ≤ 0 is the left side, x(0) ≥ 1.5 is
                    ' the right side, and any value in between matches neither branch.
                    If rW <= MyW.RES.x Then

                        ' On the left, the load point sits on the wall's left face. The reference
                        ' elevation is the last point of the left ground surface.
                        xNew = MyW.RES.x

                        [iN] = MyST.SurfaceL.GetUpperBound(0)
                        zNew = MyST.SurfaceL([iN]).Y

                        BetaStrip = 1
                        Wside = -1

                        If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge located on the left side of the wall.")

                    ElseIf rW >= MyW.RES.x + MyWinst.W * 0.75 Then

                        ' On the right, the load point sits on the right face (RES.x + W). The
                        ' reference elevation is the first point of the right ground surface.
                        xNew = MyW.RES.x + MyWinst.W
                        [iN] = 0
                        zNew = MyST.SurfaceR(0).Y
                        BetaStrip = 1
                        Wside = 1

                        If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge located on the right side of the wall.")

                    End If


                    'temp set for side
                    LB.X = xNew

                    ' Surface field surcharges are dropped entirely when the ignore option is set,
                    ' before any pressure is added.
                    If MyS.IsFieldSurcharge = True And MyS.IsSurface = True Then
                        If IgnoreFieldSurcargesB = True Then
                            If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge defined as field surcharge (ignored in these calculations).")
                            Exit Sub
                        End If

                    End If


                    ' Field surcharges on the surface can be turned into a uniform vertical stress
                    ' on the soil next to the wall instead of a lateral pressure; this branch
                    ' always ends with Exit Sub.
                    If AddFieldSurchargesAsVerticalToWallB = True AndAlso (MyS.IsFieldSurcharge = True And MyS.IsSurface = True) Then

                        If OptRecordXML = True Then Call MyXML.Add_SimpleText("Surcharge defined as field surcharge and applied to vertical soil stresses:")

                        SumStrip = 1
                        ' When the driving-earth factor is not 1, the load factor is divided by
                        ' it. Example: m = 1.5 and F_DriveEarth = 1.5 give Qv = Qz × 1.0. A zero
                        ' load factor skips the division setup.
                        If m <> 0 Then
                            If TempUserCode.S(0).F_DriveEarth <> 1 Then
                                SumStrip = TempUserCode.S(0).F_DriveEarth
                                If OptRecordXML = True Then
                                    Call MyXML.Add_SimpleText("Standardize load factor as safety factor is to be included on driving earth pressures:")
                                    Call MyXML.Add_TwoParameterFractionExtended("LF", "stand", "LF", "load." & iSur, "", "LF", "drive.Earth", "", Round(m / SumStrip, 3), " (standardized load factor)", Round(m, 3), 1.0, 1.0, Round(SumStrip, 3))
                                End If
                            End If
                        End If

                        If Wside = -1 Then
                            ' The left-side case takes the vertical load at index 1, while the
                            ' right-side case below takes index 0.
                            Qv = MyS.Qz(1, MyN) * m / SumStrip
                            If OptRecordXML = True Then

                                If SumStrip <> 1 Then
                                    Call MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Round(MyS.Qz(1, MyN), 3), "", Round(Qv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    Call MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Round(MyS.Qz(1, MyN), 3), "", Round(Qv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If

                            End If

                            ' A positive load is added to both the SvL and SvTL stresses at nodes
                            ' at or below the reference elevation. A negative load is added only
                            ' at nodes above it, and a zero load adds nothing.
                            If Qv > 0 Then
                                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Apply surcharge on left side below elevation Z", "sur", Round(zNew, 3), " ")

                                For [iN] = 0 To MyW.Nd
                                    If MyW.RES.EL([iN]) <= zNew Then
                                        MyW.SvL([iN], MyN) += Qv
                                        MyW.SvTL([iN], MyN) += Qv
                                    End If
                                Next

                            ElseIf Qv < 0 Then

                                For [iN] = 0 To MyW.Nd
                                    If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Apply surcharge on left side above elevation Z", "sur", Round(zNew, 3), " ")
                                    If MyW.RES.EL([iN]) > zNew Then
                                        MyW.SvL([iN], MyN) += Qv
                                        MyW.SvTL([iN], MyN) += Qv
                                    End If
                                Next

                            End If
                        ElseIf Wside = 1 Then
                            Qv = MyS.Qz(0, MyN) * m / SumStrip
                            If OptRecordXML = True Then

                                If SumStrip <> 1 Then
                                    Call MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Round(MyS.Qz(0, MyN), 3), "", Round(Qv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    Call MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Round(MyS.Qz(0, MyN), 3), "", Round(Qv, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If

                            End If

                            ' Same rule as the left side, applied to the right-side stress arrays
                            ' SvR and SvTR.
                            If Qv > 0 Then
                                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Apply surcharge on right side below elevation Z", "sur", Round(zNew, 3), " ")

                                For [iN] = 0 To MyW.Nd
                                    If MyW.RES.EL([iN]) <= zNew Then
                                        MyW.SvR([iN], MyN) += Qv
                                        MyW.SvTR([iN], MyN) += Qv
                                    End If
                                Next

                            ElseIf Qv < 0 Then

                                If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Apply surcharge on right side below elevation Z", "sur", Round(zNew, 3), " ")

                                For [iN] = 0 To MyW.Nd
                                    If MyW.RES.EL([iN]) > zNew Then
                                        MyW.SvR([iN], MyN) += Qv
                                        MyW.SvTR([iN], MyN) += Qv
                                    End If
                                Next

                            End If
                        End If

                        ' Leaving here skips the final scratch line for the vertical-stress path.
                        Exit Sub

                    Else

                        'check distribution approach angle
                        If OptUseDistributionApproach > 0 And OptUseDistributionApproach <= 5 Then

                            UseTwoWayApproach = True
                            UseTwoWayShortApproach = False
                            If OptUseDistributionApproach = 2 Or OptUseDistributionApproach = 3 Then UseTwoWayApproach = False
                            If OptUseDistributionApproach = 4 Then UseTwoWayShortApproach = True : UseTwoWayApproach = True


                            If OptRecordXML = True Then
                                If UseTwoWayApproach = True Then
                                    Call MyXML.Add_SimpleText("Surcharge is applied with two way distribution angle approach as Ka x qV at each wall node.")
                                Else
                                    Call MyXML.Add_SimpleText("Surcharge is applied with one direction distribution angle approach as Ka x qV at each wall node.")
                                End If
                            End If

                            UseOneWayApproach = False
                            If OptUseDistributionApproach = 3 Then UseOneWayApproach = True
                            'temp 2 test
                            If OptUseDistributionApproach = 5 Then UseTwoWayApproach = False

                            ' This call uses the beta from the first staging and soil entry of DS
                            ' and the module-level SoilCodes(0), not the local BetaStrip or
                            ' TempUserCode.
                            Call MOD_StripSurcharges.StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, m, UseTwoWayApproach, UseOneWayApproach, SoilCodes(0), UseTwoWayShortApproach, MySoils, MyB, OptUseDistributionApproach, MyWinst, P3)

                            'end check distribution approach angle
                        Else

                            If OptUseDistributionApproach = 6 Then
                                If OptRecordXML = True Then
                                    Call MyXML.Add_SimpleText("Surcharge is applied with NORVODEX methods.")
                                End If

                                ' Option 6 delegates the whole calculation, including the factor
                                ' m, to the NORVODEX routine.
                                Call NORVODEX_METHODS.CalculateStripSurcharge(MyS, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, m, MyWinst, P3)

                            ElseIf OptUseDistributionApproach = 7 Then
                                If OptRecordXML = True Then
                                    Call MyXML.Add_SimpleText("Surcharge with one way distribution angle approach as Ka x qV at each wall node according to NYC DEP chart")
                                End If
                                ' Option 7 uses the same Ka routine with two-way off. The -1.0
                                ' passed for the one-way flag converts to True under Option Strict
                                ' Off.
                                Call StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, m, False, -1.0, SoilCodes(0), False, MySoils, MyB, OptUseDistributionApproach, MyWinst, P3)
                            Else 'original design load distribution from y/h

                                ' The line-load routine's side flag simply follows whether the
                                ' surcharge is on the surface.
                                FlipSide = MyS.IsSurface
                                ' For surface surcharges with rigidity equations, the user's
                                ' elastic factor is replaced by 1. The equations then carry the
                                ' rigidity effect, and the logged value shows the factor being
                                ' overridden.
                                If MyS.IsSurface = True And UseRigidityEquations = True Then
                                    m0 = 1
                                    If OptRecordXML = True Then
                                        Call MyXML.Add_SimpleText("Surcharge is located on ground surface and equations with wall rigidity are assumed.")
                                        Call MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", ElasticFactor, " set to 1")
                                    End If
                                End If

                                If OptRecordXML = True Then
                                    If m0 <> 1 Then
                                        Call MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", ElasticFactor, " (by user to account for wall rigidity)")
                                    End If
                                    Call MyXML.Add_TwoParameterMultiply("m", "loads", "LF", "", "m", "LF.elastic", Round(m * ElasticFactor, 3), " (combined load factor for surcharge)")
                                End If

                                ' zmaxR is reused here as the running peak of horizontal pressure
                                ' magnitude, and RadiiL as the elevation where that peak occurs.
                                ' They start at 0 and at the top node.
                                zmaxR = 0

                                RadiiL = MyW.RES.EL(0)
                                For [iN] = 0 To MyW.Nd
                                    ' The load point takes each node's elevation in turn, while
                                    ' its X stays at the wall face set above.
                                    LB.Y = MyW.RES.EL([iN])
                                    'check for elevation
                                    If MyW.RES.EL([iN]) <= zNew And MyW.RES.EL([iN]) <= zmaxL Then

                                        PR = MyW.nPoissonI([iN])

                                        ' Example: a line-load result of 2.0 with m = 1.5 and m0 =
                                        ' 0.8 gives Qh = 1 × 2.0 × 1.5 × 0.8 = 2.4.
                                        Qh = BetaStrip * SH_StripLoad(MyS, MyN, LB, PR, FlipSide, MyST, MyWinst, DS, UseRigidityEquations, MyS.CutOffAboveElevation, P3, 0) * m * m0
                                        Qh_Left = Qh

                                        PR = MyW.nPoissonJ([iN])

                                        Qh = BetaStrip * SH_StripLoad(MyS, MyN, LB, PR, FlipSide, MyST, MyWinst, DS, UseRigidityEquations, MyS.CutOffAboveElevation, P3, 0) * m * m0
                                        Qh_Right = Qh

                                        'update Qh with left and right


                                        If Max(Abs(Qh_Right), Abs(Qh_Left)) > zmaxR Then
                                            ' A strict greater-than keeps the first (upper) node
                                            ' when two nodes tie for the peak.
                                            zmaxR = Max(Abs(Qh_Right), Abs(Qh_Left))
                                            RadiiL = MyW.RES.EL([iN])
                                        End If

                                        ' Pressures are added, not assigned, so several surcharges
                                        ' in the same stage sum at each node.
                                        MyW.QpresI([iN], MyN) += Qh_Left
                                        MyW.QpresJ([iN], MyN) += Qh_Right

                                    End If
                                Next

                                If OptRecordXML = True Then
                                    ' The summary is written only if some node received a nonzero
                                    ' pressure.
                                    If zmaxR > 0 Then
                                        Call MyXML.Add_SimpleText("Surcharge " & iSur & ":" & MyS.Name & " is divided into smaller segments where line load solutions is applied:")
                                        Call MyXML.Add_SimpleEqual("q", "h" & iSur & ".max.EL(" & Round(RadiiL, 3) & ")", Round(zmaxR, 3), P3.GeneralInfo.UnitS & " (maximum factored horizontal surcharge on wall)")
                                    End If
                                End If

                            End If

                        End If

                    End If

                End If


            End If

        End If

        ' Reached by inactive and on-wall surcharges, by those between the side limits and by
        ' every horizontal-pressure path. Every early exit above skips it.
        If MyScratch IsNot Nothing Then Call MyScratch.WriteMSG(Spacer & "Load Position: X" & iSur & "= " & LB.X & " , Z" & iSur & "= " & LB.Y & " Load Magnitude: Qv" & iSur & " = " & Qv & vbCrLf)

    End Sub

End Module
