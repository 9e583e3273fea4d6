' Applies one strip surcharge, for stage MyN, to the wall results of wall Windex. It first checks
' that the surcharge applies and lies below the ground, gets its load factor, and decides which
' side of the wall it sits on. It then follows one of several paths: it ignores a field surcharge,
' adds a field surcharge to the vertical soil stresses, hands the load to a Ka-based or NORVODEX
' distribution routine chosen by OptUseDistributionApproach, or integrates line-load solutions
' node by node into the horizontal pressure arrays. Every path adds to arrays held in MyW, so
' repeated calls for several surcharges accumulate. Progress is echoed to EchoString, MyScratch
' and, when OptRecordXML is set, MyXML.
Imports HelixPile.MOD_Plugins
Imports HelixPile.MOD_NORVODEX
Imports HelixPile.MOD_PresentationForm
Imports HelixPile.MOD_DeepExInternal

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Results go into MyW (SvL/SvTL, SvR/SvTR, or QpresI/QpresJ at column MyN) or into
        ''' whatever the called distribution routines change. MyScratch may be Nothing, and every
        ''' write to it is guarded.
        ''' </summary>
        Public Shared Sub Calculate_StripSurcharge(MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
           ByRef EchoString As String, ByRef DR_Side As Integer,
        ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, AddFieldSurchargesAsVerticalToWallB As Boolean, IgnoreFieldSurcargesB As Boolean, ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                                  ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring,
                                                  ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef MyS As Surcharge, ByRef iSur As Integer, ByRef mElasticLoads As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            ' c is the wall face x used as the load point, d is the ground elevation on the loaded
            ' side, and e scales the line-load result. All three stay 0 when neither side branch
            ' below matches.
            Dim c, d, e As Double
            Dim pt_s As Dpoint
            Dim LayerA, LayerB As Integer
            ' RL records the side: -1 for left, 1 for right, and 0 when undecided. It is reset to
            ' 0 before the side test, so the initial -1 is never used.
            Dim RL As Integer = -1
            Dim G1 = 0.0#, G2 = 0.0#
            Dim NPoisson = 0.35 'poisson's ratio does not have a meaning in HelixPile, it is used for discretization of the line loas with h x m portions that correspond to the square shape used by Boussinesq to get the influence factors corresponding to the nodes of the finite elements
            Dim LF As Double = 1.0  'load factor
            ' Negative user factors are clamped to 0, so the line-load path can switch the elastic
            ' contribution off but never reverse its sign.
            Dim mElastic As Double = Math.Max(mElasticLoads, 0)
            Dim mElasticApplied As Double
            Dim QpV As Double
            ' This local copy is used for the rigidity decision and is passed to SH_StripLoad, so
            ' the caller's ByRef flag is not changed here.
            Dim UseRigidityEquationsB0 = UseRigidityEquationsB 're-define
            Dim StopLoadElevation As Double
            ' F_Bs divides the load factor on the vertical field-surcharge path and stays 1 unless
            ' the driving-earth factor replaces it.
            Dim F_Bs As Double = 1.0
            Dim PsgF As String
            Dim StringPrefix As String = vbTab & vbTab
            Const SurNum1 As Integer = 0
            ' Inactive surcharges for this stage produce no output at all, not even the final
            ' scratch message.
            If MyS.IsActive(MyN) = False Then Exit Sub
            ' Loading stops at the higher of the two end elevations of the strip. Only nodes at or
            ' below this elevation receive line-load pressure.
            StopLoadElevation = Math.Max(MyS.Z(SurNum1, MyN), MyS.Z(SurNum1 + 1, MyN))
            RL = 0 'temporary assume left side
            PsgF = ""
            If MyS.IsOnWall = False Then 'Only wall surcharges can be assigned to walls, wind surcharges are handled separately in the main process for SP type
                ' This message is written whether or not OptRecordXML is set, because the exit
                ' skips the final scratch message.
                If MyS.WallIndexList.Contains(Windex) = False Then
                    MyXML.Add_SimpleText("Strip surcharge " & iSur & ": " & MyS.Name & " is not included in wall: " & Windex)
                    Exit Sub
                End If
                If OptRecordXML Then
                    MyXML.Add_SimpleText(" ")
                    MyXML.Add_SimpleText("Examine strip surcharge " & iSur & ": " & MyS.Name)
                    MyXML.Add_SimpleEqual("X", "1", Math.Round(MyS.x(SurNum1), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("X", "2", Math.Round(MyS.x(SurNum1 + 1), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("El.", "1", Math.Round(MyS.z(SurNum1, MyN), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("El.", "2", Math.Round(MyS.z(SurNum1 + 1, MyN), 3), P3.GeneralInfo.UnitL)
                    MyXML.Add_SimpleEqual("q", "z.1", Math.Round(MyS.Qz(SurNum1, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on left point)")
                    MyXML.Add_SimpleEqual("q", "z.2", Math.Round(MyS.Qz(SurNum1 + 1, MyN), 3), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on right point)")
                End If
                ' The load factor routine also returns a text description in PsgF, which is
                ' appended to EchoString and written to the scratch file below.
                LF = LoadFactor_StripSurcharge(MyN, MyS, iSur, DS, MyST, TempUserCode, SoilCase1, PsgF, DR_Side, UseStandardFactorB, StandardFactor, StringPrefix, OptRecordXML, MyXML)
                mElasticApplied = mElastic
                EchoString &= PsgF
                If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG(StringPrefix & PsgF)
                If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG(StringPrefix & "Load Factor: LF= " & LF)
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("LF", "load." & iSur, Math.Round(LF, 3), " load factor")
                End If
                If MyS.WallIndexList.Contains(Windex) Then
                    If MyS.IsSurface = False Then
                        ' Each end of a buried (non-surface) strip is compared with the ground
                        ' surface at its own x. If either end is more than 0.01 length units above
                        ' the ground, the surcharge is dropped.
                        Dim YSurfTemp As Double = Y_Surface(MyN, MyS.x(SurNum1), MyST, MyWinst, P3, False)
                        If MyS.Z(SurNum1, MyN) > YSurfTemp + 0.01 Then
                            If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(YSurfTemp, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                            Return
                        End If
                    End If
                    If MyS.IsSurface = False Then
                        Dim YSurfTemp As Double = Y_Surface(MyN, MyS.x(SurNum1 + 1), MyST, MyWinst, P3, False)
                        If MyS.Z(SurNum1 + 1, MyN) > YSurfTemp + 0.01 Then
                            If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(YSurfTemp, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                            Return
                        End If
                    End If

                    ' The side is decided only from the first x of the strip. On the left, the
                    ' load point is the wall's reference x, and d is the top of the last left
                    ' surface layer.
                    If MyS.x(SurNum1) <= MyW.RES.x Then
                        c = MyW.RES.x
                        LayerA = MyST.SurfaceL.GetUpperBound(0)
                        d = MyST.SurfaceL(LayerA).Y 'layerb is not needed since it is the same for left and right side
                        e = 1.0#
                        RL = -1
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge located on the left side of the wall.")
                    ElseIf MyS.x(SurNum1) >= MyW.RES.x + MyWinst.W * 0.75 Then
                        c = MyW.RES.x + MyWinst.W
                        LayerB = 0
                        d = MyST.SurfaceR(LayerB).Y
                        e = 1.0#
                        RL = 1
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge located on the right side of the wall.")
                    End If
                    ' Only X is set here. Y is filled per node in the line-load loop, so the final
                    ' scratch message shows the last node's elevation on that path.
                    pt_s.X = c
                    ' Ignoring applies only to field surcharges that are also surface surcharges.
                    ' Other surcharges continue even when this option is on.
                    If MyS.IsFieldSurcharge = True And MyS.IsSurface = True AndAlso IgnoreFieldSurcargesB = True Then 'user choice is to ignore field surcharges in the analysis.
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge defined as field surcharge (ignored in these calculations).")
                        Return
                    End If
                    ' This path ends with Return, so a field surface surcharge is never also
                    ' applied as a horizontal line load.
                    If AddFieldSurchargesAsVerticalToWallB = True AndAlso (MyS.IsFieldSurcharge = True And MyS.IsSurface = True) Then 'include in the  vertical loading
                        'surcharge is added to the vertical stress
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge defined as field surcharge and applied to vertical soil stresses:")
                        F_Bs = 1.0# 'default factor of safety if there is no load factor applied to the surcharge
                        ' When the design code's driving-earth factor is already applied to soil
                        ' stresses, the surcharge factor is divided by it to avoid counting it
                        ' twice. For example, with LF = 1.5 and F_DriveEarth = 1.5, the surcharge
                        ' enters unfactored.
                        If LF <> 0.0# AndAlso (TempUserCode.S(0).F_DriveEarth <> 1.0) Then
                            F_Bs = TempUserCode.S(0).F_DriveEarth
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Standardize load factor as safety factor is to be included on driving earth pressures:")
                                MyXML.Add_TwoParameterFractionExtended("LF", "stand", "LF", "load." & iSur, "", "LF", "drive.Earth", "", Math.Round(LF / F_Bs, 3), " (standardized load factor)", Math.Round(LF, 3), 1.0, 1.0, Math.Round(F_Bs, 3))
                            End If
                        End If
                        ' A left-side surcharge uses the right end value Qz(1), and a right-side
                        ' surcharge uses the left end value Qz(0). In both cases this is the end
                        ' next to the wall. With RL = 0, no stress is added.
                        If RL = -1 Then 'surcharge is applied on the left side of the system
                            QpV = MyS.Qz(SurNum1 + 1, MyN) * LF / F_Bs
                            If OptRecordXML Then
                                If F_Bs <> 1.0 Then
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Math.Round(MyS.Qz(SurNum1 + 1, MyN), 3), "", Math.Round(QpV, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Math.Round(MyS.Qz(SurNum1 + 1, MyN), 3), "", Math.Round(QpV, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If
                            End If
                            ' A positive surcharge is added to every node at or below the ground
                            ' elevation d, in both the effective and total vertical stress arrays.
                            If QpV > 0.0# Then
                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Apply surcharge on left side below elevation Z", "sur", Math.Round(d, 3), " ")
                                End If
                                For i = 0 To MyW.Nd
                                    If MyW.RES.EL(i) <= d Then
                                        MyW.SvL(i, MyN) += QpV
                                        MyW.SvTL(i, MyN) += QpV
                                    End If
                                Next
                            ElseIf QpV < 0 Then 'such can happen in NYS otda regional guide spreadsheet
                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Apply surcharge on left side above elevation Z", "sur", Math.Round(d, 3), " ")
                                End If
                                For i = 0 To MyW.Nd
                                    If MyW.RES.EL(i) > d Then
                                        MyW.SvL(i, MyN) += QpV
                                        MyW.SvTL(i, MyN) += QpV
                                    End If
                                Next
                            End If
                        ElseIf RL = 1 Then 'surcharge is applied on the right side of the system
                            ' This side mirrors the left side but adds to the right-side arrays
                            ' SvR and SvTR.
                            QpV = MyS.Qz(SurNum1, MyN) * LF / F_Bs
                            If OptRecordXML Then
                                If F_Bs <> 1.0 Then
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", Math.Round(MyS.Qz(SurNum1, MyN), 3), "", Math.Round(QpV, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                Else
                                    MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, Math.Round(MyS.Qz(SurNum1, MyN), 3), "", Math.Round(QpV, 3), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                                End If
                            End If
                            If QpV > 0.0# Then
                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Apply surcharge on right side below elevation Z", "sur", Math.Round(d, 3), " ")
                                End If
                                For i = 0 To MyW.Nd
                                    If MyW.RES.EL(i) <= d Then
                                        MyW.SvR(i, MyN) += QpV
                                        MyW.SvTR(i, MyN) += QpV
                                    End If
                                Next
                            ElseIf QpV < 0.0# Then
                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Apply surcharge on right side above elevation Z", "sur", Math.Round(d, 3), " ")
                                End If
                                For i = 0 To MyW.Nd
                                    If MyW.RES.EL(i) > d Then
                                        MyW.SvR(i, MyN) += QpV
                                        MyW.SvTR(i, MyN) += QpV
                                    End If
                                Next
                            End If
                        End If
                        Return
                    End If
                    ' Approaches 1 to 5 share one routine and differ only in the flags set here. 1
                    ' is two-way, 2 and 5 are one-way, 3 is one-way with ApplyTypeB, and 4 is
                    ' two-way with a second load.
                    If OptUseDistributionApproach > 0 And OptUseDistributionApproach <= 5 Then ' 1-5 apply Ka distribution of a line load on the wall based on the vertical unfactored surcharge load
                        Dim UseTwoWayDistributionB As Boolean = True
                        Dim SecondLoadB As Boolean = False
                        ' Approach 5 is switched to one-way only after the XML text is written, so
                        ' the recorded text still says two-way for approach 5.
                        If OptUseDistributionApproach = 2 Or OptUseDistributionApproach = 3 Then UseTwoWayDistributionB = False
                        If OptUseDistributionApproach = 4 Then
                            SecondLoadB = True
                            UseTwoWayDistributionB = True
                        End If
                        If OptRecordXML Then
                            If UseTwoWayDistributionB = True Then MyXML.Add_SimpleText("Surcharge is applied with two way distribution angle approach as Ka x qV at each wall node.") Else MyXML.Add_SimpleText("Surcharge is applied with one direction distribution angle approach as Ka x qV at each wall node.")
                        End If
                        Dim ApplyTypeB As Boolean = False
                        If OptUseDistributionApproach = 3 Then ApplyTypeB = True
                        If OptUseDistributionApproach = 5 Then UseTwoWayDistributionB = False
                        ' The distribution angle comes from the first stage and first section of
                        ' DS.Staging, and the soil code from SoilCodes(0), whatever the values of
                        ' MyST and TempUserCode.
                        StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, LF, UseTwoWayDistributionB, ApplyTypeB, SoilCodes(0), SecondLoadB, MySoils, MyB, OptUseDistributionApproach, P3)
                    ElseIf OptUseDistributionApproach = 6 Then 'use NORVODEX methods
                        If OptRecordXML Then MyXML.Add_SimpleText("Surcharge is applied with NORVODEX methods.")
                        ' On this path the NORVODEX routine does all the work. It receives DR_Side
                        ' and the standard-factor settings directly.
                        NORVODEX_METHODS.CalculateStripSurcharge(MyS, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, LF, P3)
                    ElseIf OptUseDistributionApproach = 7 Then 'use DEP NYC method
                        If OptRecordXML Then
                            MyXML.Add_SimpleText("Surcharge with one way distribution angle approach as Ka x qV at each wall node according to NYC DEP chart")
                        End If
                        ' This is the same routine as approaches 1 to 5, called with one-way
                        ' distribution and no second load. Approach 7 is passed through so the
                        ' routine can pick the NYC DEP chart.
                        StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, LF, False, -1, SoilCodes(0), False, MySoils, MyB, OptUseDistributionApproach, P3)
                    Else  'standard line load (handled in detail with discretization)
                        Dim SurfB As Boolean = MyS.IsSurface
                        ' Rigidity equations for a surface strip already account for wall
                        ' stiffness, so the user's elastic factor is replaced by 1.
                        If MyS.IsSurface = True And UseRigidityEquationsB0 = True Then
                            mElasticApplied = 1.0
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Surcharge is located on ground surface and equations with wall rigidity are assumed.")
                                MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", mElastic, " set to 1")
                            End If
                        End If
                        If OptRecordXML Then
                            ' The user factor is reported only when it was not overridden. The
                            ' combined factor recorded next is LF times the factor actually
                            ' applied.
                            If mElasticApplied <> 1.0 Then
                                MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", mElastic, " (by user to account for wall rigidity)")
                            End If
                            MyXML.Add_TwoParameterMultiply("m", "loads", "LF", "", "m", "LF.elastic", Math.Round(LF * mElasticApplied, 3), " (combined load factor for surcharge)")
                        End If
                        ' The running maximum of the absolute node pressure and its elevation are
                        ' kept only for the XML summary. They do not affect the loads.
                        Dim HFacMax As Double = 0.0#
                        Dim HfacMax_EL As Double = MyW.RES.EL(0)
                        For i = 0 To MyW.Nd
                            pt_s.Y = MyW.RES.EL(i)
                            ' A node is loaded only when it is at or below both the ground on the
                            ' loaded side and the top of the strip.
                            If MyW.RES.EL(i) <= d And MyW.RES.EL(i) <= StopLoadElevation Then
                                NPoisson = MyW.nPoissonI(i)
                                ' Fine tune the method based on whether user wants to include wall rigidity
                                G1 = e * SH_StripLoad(MyS, MyN, pt_s, NPoisson, SurfB, MyST, MyWinst, DS, UseRigidityEquationsB0, MyS.CutOffAboveElevation, P3, 0) * LF * mElasticApplied
                                NPoisson = MyW.nPoissonJ(i)
                                G2 = e * SH_StripLoad(MyS, MyN, pt_s, NPoisson, SurfB, MyST, MyWinst, DS, UseRigidityEquationsB0, MyS.CutOffAboveElevation, P3, 0) * LF * mElasticApplied
                                ' The larger absolute value of the pair is compared with the
                                ' maximum. The sign is dropped for the summary only.
                                If Math.Max(Math.Abs(G2), Math.Abs(G1)) > HFacMax Then
                                    HFacMax = Math.Max(Math.Abs(G2), Math.Abs(G1))
                                    HfacMax_EL = MyW.RES.EL(i)
                                End If
                                ' Pressures are accumulated, not assigned, so several surcharges
                                ' on the same stage add together.
                                MyW.QpresI(i, MyN) += G1
                                MyW.QpresJ(i, MyN) += G2
                            End If
                        Next
                        ' The summary is skipped when no node received a nonzero pressure, for
                        ' example when every node lies above d or StopLoadElevation.
                        If OptRecordXML AndAlso HFacMax > 0.0# Then
                            MyXML.Add_SimpleText("Surcharge " & iSur & ":" & MyS.Name & " is divided into smaller segments where line load solutions is applied:")
                            MyXML.Add_SimpleEqual("q", "h" & iSur & ".max.EL(" & Math.Round(HfacMax_EL, 3) & ")", Math.Round(HFacMax, 3), P3.GeneralInfo.UnitS & " (maximum factored horizontal surcharge on wall)")
                        End If
                    End If
                End If
            End If
            ' This runs for every path that does not return early, including on-wall surcharges
            ' and the distribution and NORVODEX paths, where QpV stays 0.
            If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG(StringPrefix & "Load Position: X" & iSur & "= " & pt_s.X & " , Z" & iSur & "= " & pt_s.Y & _
                                       " Load Magnitude: Qv" & iSur & " = " & QpV & vbNewLine)
        End Sub

    End Class

End Module
