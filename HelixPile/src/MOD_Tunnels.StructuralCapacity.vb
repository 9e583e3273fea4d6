' Computes, for one load step MyN, the structural capacity of every node of a tunnel lining and
' the ratios of acting forces to those capacities, storing them in the TunnelResults arrays at
' column MyN. The work branches on the lining type. Concrete and GFRP linings go through a
' detailed concrete section, which can be fire-reduced first. Steel beams and steel ribs go
' through a steel beam calculator, and sprayed concrete reads capacities from the beam check
' record. The per-node ratios are then reduced to per-step and overall maxima. The two functions
' after it supply a fire stiffness multiplier and the concrete shear capacity that the concrete
' branch calls.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MOD_XmlResults
Partial Module MOD_Tunnels

    ''' <summary>
    ''' Every TunnelResults array indexed here must have a second dimension that reaches MyN, and
    ''' P3.Linings must hold an entry at TunnelResults.sectionId.
    ''' </summary>
    Public Sub CalculateStructuralCapacityWithCodesTunnel(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef TunnelResults As TunnelSegmentResults, ByRef MyXL As MyXML_Result, ByRef P3 As Project3D_Deep, Optional FireTimeMin As Double = 0)


        Dim LC As New BeamLoad, BCheck As Beam_Check
        BCheck.IsEQK = DS.IsSeismic(MyN)

        ' These per-step maxima are only raised by Math.Max in the final loop, so they must start
        ' at zero before any node is checked.
        TunnelResults.StressCheckMaxMST(MyN) = 0
        TunnelResults.StressCheckMaxPST(MyN) = 0
        ' The seismic flag for this step is set only by the staging data: it becomes true when
        ' EQ_Use is on and EQ_ax or EQ_ay is nonzero.
        BCheck.IsEQK = False
        If DS.Staging(0).S(MyN).EQ_Use = True AndAlso (DS.Staging(0).S(MyN).EQ_ax <> 0 Or DS.Staging(0).S(MyN).EQ_ay <> 0) Then
            Try
                BCheck.IsEQK = True
            Catch ex As Exception

            End Try
        End If
        Select Case P3.Linings(TunnelResults.sectionId).type
            Case MOD_TunnelSegment.Type_of_Lining.conc, MOD_TunnelSegment.Type_of_Lining.RFgfrp
                Dim UseReducedRebars As Boolean = False


                Dim Csection As ConcreteSection = P3.Linings(TunnelResults.sectionId).getconcreteSection
                Dim DetailedSection As New ConcreteDetailedSection
                Dim ci As Integer = P3.DesignSections(0).ConcCodeIndex

                Dim Rebarmatindex0 As Integer = Csection.RebarMatIndex
                Dim steelMatIndex As Integer

                ' Fire branch. The section thickness is cut down for FireTimeMin minutes, and the
                ' routine also returns MyXfacd by reference, which is used below as the steel
                ' strength factor. For example, H of 0.40 reduced to 0.36 stores 0.04 in
                ' TlossFire.
                If FireTimeMin > 0 Then
                    Dim RCS = New RCsolver

                    Dim MyXfacd As Double = 1
                    Dim T1 As Double = Csection.H
                    Csection = RCS.EC2_Fire_SimplifiedReducedSectionRECT(FireTimeMin, Csection, DS.ProjectInfo, True, MyXfacd)
                    Try
                        TunnelResults.TlossFire(MyN) = T1 - Csection.H
                    Catch ex As Exception

                    End Try

                    UseReducedRebars = True

                    MyXL.Add_SimpleText("Fire scenario analyzed with simple approach for " & FireTimeMin & " min standardized fire.")
                    MyXL.Add_SimpleEqual("Reduced concrete thickness H", "fire", Math.Round(Csection.H, DS.ProjectInfo.RoundDX), DS.ProjectInfo.UnitD)

                    ' A scaled copy of the rebar material is appended to the array and the section
                    ' is pointed at it. For example, with upper bound 2 the copy goes to index 3,
                    ' and an Fb of 500 with a factor of 0.8 becomes 400.
                    steelMatIndex = P3.RebarSteel.GetUpperBound(0)
                    ReDim Preserve P3.RebarSteel(steelMatIndex + 1)
                    Copy_Material(P3.RebarSteel(Rebarmatindex0), P3.RebarSteel(steelMatIndex + 1))
                    MyXL.Add_SimpleEqual("Steel strength reduced in full section x factor m", "y.fire", Math.Round(MyXfacd, 3), " ")
                    P3.RebarSteel(steelMatIndex + 1).Fb *= MyXfacd
                    MyXL.Add_SimpleEqual("New steel strength F", "y.fire", Math.Round(P3.RebarSteel(steelMatIndex + 1).Fb, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitFy)
                    Csection.RebarMatIndex = steelMatIndex + 1
                End If

                ' Strengths are read by material index here and while the envelope is built, so
                ' the appended fire material must still exist until GenerateEnvelope returns.
                Csection.SetFcFy(P3.Concrete, P3.RebarSteel)


                Csection.Pass_Fcd_Fyd(MOD_Concrete.ConcreteCodes(ci))
                DetailedSection.SetFromConcreteSection(Csection, 0, True, True, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

                ' The interaction envelope is built once, before the node loop, and every
                ' GetChecks call inside the loop reuses it.
                DetailedSection.GenerateEnvelope(P3.RebarSteel, P3.Concrete, Csection, MOD_Concrete.ConcreteCodes(P3.DesignSections(0).ConcCodeIndex), 1, P3.GeneralInfo, False, False, 0)

                If UseReducedRebars = True Then
                    ' The array shrinks back to its original upper bound, which drops the
                    ' temporary fire material so P3.RebarSteel is left as it was before the call.
                    ReDim Preserve P3.RebarSteel(steelMatIndex)
                End If


                Dim ii As Integer = TunnelResults.x.GetUpperBound(0)

                ' When the last node has no axial force but node 0 does, the last node takes its
                ' axial force from node 0 and its moment from its own Mj value. Without this, that
                ' node would be checked at zero axial load.
                If TunnelResults.Ni(ii, MyN) = 0 And TunnelResults.Ni(0, MyN) <> 0 Then
                    TunnelResults.Ni(ii, MyN) = TunnelResults.Ni(0, MyN)
                    TunnelResults.Mi(ii, MyN) = TunnelResults.Mj(ii, MyN)
                End If

                Dim UsedGFRP As Boolean = False

                For i As Integer = 0 To ii

                    Dim MyElS As Double = 1

                    ' MyElS stays at 1 unless the step uses the wall safety factor. It is then
                    ' passed to GetChecks rather than applied to the loads.
                    If DS.Staging(0).S(MyN).UseWallFS = True Then
                        MyElS = DS.Staging(0).S(MyN).FS_STR_Wall
                        MyXL.Add_SimpleEqual("Safety factor LF", "user", Math.Round(MyElS, 3), " since using concrete design code)")
                    End If

                    Dim CstressCh(0) As Concrete_Check, Myl(0) As BeamLoad
                    Myl(0) = LC
                    ' Results are per unit width, so loads are multiplied by Bf times ConvDX to
                    ' get section totals. For example, Mi of 50 with Bf of 1.5 and ConvDX of 1
                    ' gives Mx of 75. Shear takes the larger magnitude of the two end values Qi
                    ' and Qj.
                    Myl(0).Mx = TunnelResults.Mi(i, MyN) * (Csection.Bf * P3.GeneralInfo.ConvDX)
                    Myl(0).P = TunnelResults.Ni(i, MyN) * (Csection.Bf * P3.GeneralInfo.ConvDX)
                    Myl(0).Vx = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN))) * (Csection.Bf * P3.GeneralInfo.ConvDX)
                    Myl(0).Vy = 0

                    CstressCh = DetailedSection.GetChecks(Myl, MyElS)
                    ' Dividing by the same width factor turns the capacities back into
                    ' per-unit-width values that can be compared directly with Mi and Ni.
                    TunnelResults.McapL(i, MyN) = Math.Abs(CstressCh(0).McapXtop) / (Csection.Bf * P3.GeneralInfo.ConvDX)
                    TunnelResults.McapR(i, MyN) = Math.Abs(CstressCh(0).McapXbot) / (Csection.Bf * P3.GeneralInfo.ConvDX)
                    TunnelResults.Pcap(i, MyN) = Math.Abs(CstressCh(0).Pcap) / (Csection.Bf * P3.GeneralInfo.ConvDX)

                    ' A throwaway result object keeps the detailed shear calculation output out of
                    ' MyXL.
                    Dim dummyresults_ As New MyXML_Result

                    Dim DSC0 As New General_SoilCode
                    DS.Return_TempUserCode(MyN, DSC0)
                    Dim IsService As Boolean = DSC0.S(0).IsService
                    ' The shear capacity uses the concrete code at DS.ConcCodeIndex and the
                    ' service flag of the step's temporary user code. It is then divided back to a
                    ' per-unit-width value.
                    TunnelResults.VcapBOT(i, MyN) = CalcShearCap(Csection, ConcreteCodes(DS.ConcCodeIndex), Myl(0), dummyresults_, True, DS.ProjectInfo, IsService, UsedGFRP) / (Csection.Bf * P3.GeneralInfo.ConvDX)

                    TunnelResults.VcapTOP(i, MyN) = TunnelResults.VcapBOT(i, MyN)

                    ' A zero capacity stores a ratio of 100, which marks the node as failing
                    ' without dividing by zero. Otherwise, for example, a shear of 30 against a
                    ' capacity of 60 gives 0.5.
                    If TunnelResults.VcapBOT(i, MyN) <> 0 Then
                        TunnelResults.StressCheckV(i, MyN) = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN))) / TunnelResults.VcapBOT(i, MyN)
                    Else
                        TunnelResults.StressCheckV(i, MyN) = 100
                    End If

                    ' The moment ratio and the axial ratio both take the single combined ratio
                    ' returned by GetChecks.
                    TunnelResults.StressCheck(i, MyN) = CstressCh(0).StressCheck
                    TunnelResults.StressCheckM(i, MyN) = TunnelResults.StressCheck(i, MyN)
                    TunnelResults.StressCheckP(i, MyN) = TunnelResults.StressCheck(i, MyN)
                Next
            ' Steel beam lining. Loads go in per unit width without any width scaling, and the
            ' capacities are stored exactly as BCheck returns them.
            Case MOD_TunnelSegment.Type_of_Lining.steel_beams

                Dim Ssection As SteelBeam = P3.Linings(TunnelResults.sectionId).getSteelSection

                Dim General_SC As New General_SoilCode
                DS.Return_TempUserCode(MyN, General_SC)
                Dim IsService As Boolean = General_SC.S(0).IsService
                ' The overstress settings come from the step's temporary user code. They must be
                ' set before any analysis call reads BCheck.
                DS.SetBeamCheckOverstress(General_SC.S(0), BCheck)

                BCheck.Kx = 1
                BCheck.Ky = 1
                BCheck.Lb = 1
                BCheck.IncludeWeight = False 'we already consider the weight in the axial force due to gravity stresses

                Dim FS As Double = 1


                BCheck.Lx = FS
                BCheck.Ly = 1

                Dim CombName As String

                ' LC lives across iterations, but its loads are reassigned at the top of each
                ' pass, so the load-factor scaling below does not build up from node to node.
                For i As Integer = 0 To TunnelResults.x.GetUpperBound(0)
                    LC.Mx = TunnelResults.Mi(i, MyN)
                    LC.P = TunnelResults.Ni(i, MyN)
                    LC.Vx = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN)))
                    LC.Vy = 0

                    Dim MyElm As Double = 1

                    ' Loads are multiplied by FS_STR_Wall only when the steel code is LRFD and the
                    ' step uses the wall factor.
                    If SteelCodes(DS.SteelCodeIndex).IsLRFD = True And DS.Staging(0).S(MyN).UseWallFS = True Then
                        MyElm = DS.Staging(0).S(MyN).FS_STR_Wall
                        LC.Mx *= MyElm
                        LC.P *= MyElm
                        LC.Vx *= MyElm
                        MyXL.Add_SimpleEqual("Multiply loads by load factor LF", "user", Math.Round(MyElm, 3), " since design code is LRFD")
                    End If
                    Dim MYXML_RES = New MyXML_Result
                    ' A rotated section splits the moment across its two axes. For example, a
                    ' rotation of 30 degrees turns an Mx of 100 into an Mx of 86.6 and an Myy of
                    ' 50.
                    If Ssection.Rotation <> 0 Then
                        Dim dum As Double = LC.Mx
                        LC.Mx = dum * Math.Cos(Ssection.Rotation * Math.PI / 180)
                        LC.Myy = dum * Math.Sin(Ssection.Rotation * Math.PI / 180)
                    End If

                    Dim SBC As New SteelBeamCalculator

                    SBC.Analyze_SteelBeamComb(Ssection, LC, BCheck, CombName, SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo.UnitSystem, 0, False, MyXL, P3.GeneralInfo, Nothing)


                    TunnelResults.McapL(i, MyN) = BCheck.MaX
                    TunnelResults.McapR(i, MyN) = BCheck.MaX
                    TunnelResults.VcapTOP(i, MyN) = BCheck.VcapXX
                    TunnelResults.VcapBOT(i, MyN) = BCheck.VcapXX
                    TunnelResults.Pcap(i, MyN) = BCheck.Pa
                    TunnelResults.StressCheck(i, MyN) = BCheck.StressCheck
                    TunnelResults.StressCheckM(i, MyN) = BCheck.StressCheck
                    TunnelResults.StressCheckV(i, MyN) = BCheck.StressCheckV
                Next
            ' Steel rib lining. Capacities for a single rib are converted to per-unit-length
            ' values using the rib spacing Srib, expressed in converted length units.
            Case MOD_TunnelSegment.Type_of_Lining.steelribs
                Dim Ssection As SteelBeam = P3.Linings(TunnelResults.sectionId).getSteelSection
                Dim General_SC As New General_SoilCode
                DS.Return_TempUserCode(MyN, General_SC)
                Dim IsService As Boolean = General_SC.S(0).IsService
                DS.SetBeamCheckOverstress(General_SC.S(0), BCheck)
                Dim myRib As steelRibClassLining = CType(P3.Linings(TunnelResults.sectionId), steelRibClassLining)
                Dim Srib As Double = myRib.Srib * P3.GeneralInfo.ConvDX
                Dim MyPerimeter As Double
                ' The perimeter is the sum of the straight segments between consecutive nodes; no
                ' segment is added from the last node back to the first. For example, nodes at
                ' (0,0) and (3,4) give 5.
                For i As Integer = 1 To TunnelResults.x.GetUpperBound(0)
                    MyPerimeter += Math.Sqrt((TunnelResults.x(i) - TunnelResults.x(i - 1)) ^ 2 + (TunnelResults.y(i) - TunnelResults.y(i - 1)) ^ 2)
                Next i

                Dim CombName As String

                For i As Integer = 0 To TunnelResults.x.GetUpperBound(0)
                    LC.Mx = TunnelResults.Mi(i, MyN)
                    LC.P = TunnelResults.Ni(i, MyN)
                    LC.Vx = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN)))
                    LC.Vy = 0
                    ' By default Lb and Ly are the rib's Lub and Lx is three times Lb. Type 0
                    ' replaces Lx with the perimeter. Type 1 takes Ly from Luy and keeps Lx. Any
                    ' other type keeps the defaults.
                    BCheck.Lb = myRib.Lub
                    BCheck.Ly = myRib.Lub
                    BCheck.Lx = BCheck.Lb * 3.0
                    Select Case myRib.UnbracedLengthType
                        Case 0
                            BCheck.Lx = MyPerimeter
                        Case 1

                            BCheck.Lb = myRib.Lub
                            BCheck.Ly = myRib.Luy
                            BCheck.Lx = BCheck.Lx
                    End Select

                    BCheck.Ltotal = BCheck.Lx

                    Dim MyElm As Double = 1

                    If SteelCodes(DS.SteelCodeIndex).IsLRFD = True And DS.Staging(0).S(MyN).UseWallFS = True Then
                        MyElm = DS.Staging(0).S(MyN).FS_STR_Wall
                        LC.Mx *= MyElm
                        LC.P *= MyElm
                        LC.Vx *= MyElm
                        MyXL.Add_SimpleEqual("Multiply loads by load factor LF", "user", Math.Round(MyElm, 3), " since design code is LRFD")
                    End If

                    Dim MYXML_RES = New MyXML_Result
                    If Ssection.Rotation <> 0 Then
                        Dim dum As Double = LC.Mx
                        LC.Mx = dum * Math.Cos(Ssection.Rotation * Math.PI / 180)
                        LC.Myy = dum * Math.Sin(Ssection.Rotation * Math.PI / 180)
                    End If

                    Dim SBC As New SteelBeamCalculator

                    SBC.Analyze_SteelBeamComb(Ssection, LC, BCheck, CombName, SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo.UnitSystem, 0, False, MyXL, P3.GeneralInfo, Nothing)

                    ' Capacities are divided by Srib to get per-unit-length values, and by MyElm
                    ' to return to the unfactored load level of Mi and Qi. For example, an MaX of
                    ' 200 with Srib of 1.25 and MyElm of 1.35 gives 118.5.
                    TunnelResults.McapL(i, MyN) = BCheck.MaX / Srib / MyElm
                    TunnelResults.McapR(i, MyN) = TunnelResults.McapL(i, MyN)
                    TunnelResults.Pcap(i, MyN) = BCheck.Pa / Srib / MyElm
                    TunnelResults.VcapBOT(i, MyN) = BCheck.VcapXX / Srib / MyElm
                    TunnelResults.VcapTOP(i, MyN) = TunnelResults.VcapBOT(i, MyN)

                    ' The shear ratio compares the unfactored end shear with the capacity already
                    ' divided by MyElm. A zero capacity again stores 100.
                    If TunnelResults.VcapBOT(i, MyN) <> 0 Then
                        TunnelResults.StressCheckV(i, MyN) = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN))) / TunnelResults.VcapBOT(i, MyN)
                    Else
                        TunnelResults.StressCheckV(i, MyN) = 100
                    End If

                    TunnelResults.StressCheck(i, MyN) = BCheck.StressCheck
                Next
            ' Sprayed concrete lining. No steel beam analysis runs in this branch, so the
            ' capacities come from whatever values BCheck already holds.
            Case MOD_TunnelSegment.Type_of_Lining.SPRAYEDconc
                Dim myCorrugated As MOD_CorrugatedSheeting.CorrugatedSheeting = P3.Linings(TunnelResults.sectionId).GetCorrugatedSheet

                Dim MyPerimeter As Double

                For i As Integer = 1 To TunnelResults.x.GetUpperBound(0)
                    MyPerimeter += Math.Sqrt((TunnelResults.x(i) - TunnelResults.x(i - 1)) ^ 2 + (TunnelResults.y(i) - TunnelResults.y(i - 1)) ^ 2)
                Next i
                ' Width and height are the spans of the node coordinates along x and y.
                Dim width1 As Double = Mod_Math.Array_FindMax(TunnelResults.x) - Mod_Math.Array_FindMin(TunnelResults.x)
                Dim height As Double = Mod_Math.Array_FindMax(TunnelResults.y) - Mod_Math.Array_FindMin(TunnelResults.y)
                Dim BIaxis As Double = Math.Max(width1, height)

                For i As Integer = 0 To TunnelResults.x.GetUpperBound(0)
                    LC.Mx = TunnelResults.Mi(i, MyN)
                    LC.P = TunnelResults.Ni(i, MyN)
                    LC.Vx = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN)))
                    LC.Vy = 0
                    BCheck.Lb = 1
                    BCheck.Ly = 1
                    BCheck.Lx = BCheck.Lb * 3.0
                    BCheck.Ltotal = BCheck.Lx

                    Dim MyElm As Double = 1

                    If SteelCodes(DS.SteelCodeIndex).IsLRFD = True And DS.Staging(0).S(MyN).UseWallFS = True Then
                        MyElm = DS.Staging(0).S(MyN).FS_STR_Wall
                        LC.Mx *= MyElm
                        LC.P *= MyElm
                        LC.Vx *= MyElm
                        MyXL.Add_SimpleEqual("Multiply loads by load factor LF", "user", Math.Round(MyElm, 3), " since design code is LRFD")
                    End If

                    Dim MYXML_RES = New MyXML_Result

                    ' As in the rib branch, the capacities are divided by MyElm so that they sit
                    ' at the same load level as the unfactored forces.
                    TunnelResults.McapL(i, MyN) = BCheck.MaX / MyElm
                    TunnelResults.McapR(i, MyN) = TunnelResults.McapL(i, MyN)
                    TunnelResults.Pcap(i, MyN) = BCheck.Pa / MyElm
                    TunnelResults.VcapBOT(i, MyN) = BCheck.VcapXX / MyElm
                    TunnelResults.VcapTOP(i, MyN) = TunnelResults.VcapBOT(i, MyN)

                    If TunnelResults.VcapBOT(i, MyN) <> 0 Then
                        TunnelResults.StressCheckV(i, MyN) = Math.Max(Math.Abs(TunnelResults.Qi(i, MyN)), Math.Abs(TunnelResults.Qj(i, MyN))) / TunnelResults.VcapBOT(i, MyN)
                    Else
                        TunnelResults.StressCheckV(i, MyN) = 100
                    End If

                    TunnelResults.StressCheck(i, MyN) = BCheck.StressCheck
                Next
        End Select
        ' The overall maximum is rebuilt from the moment and axial ratios. The shear ratios feed
        ' only StressCheckMaxV for this step.
        TunnelResults.StressCheckMax = 0
        ' The loop runs over the first dimension of StressCheckM, so it covers every stored node
        ' row for step MyN, not only up to the upper bound of x.
        For i1 As Integer = 0 To TunnelResults.StressCheckM.GetUpperBound(0)
            TunnelResults.StressCheckMaxMST(MyN) = Math.Max(TunnelResults.StressCheckMaxMST(MyN), TunnelResults.StressCheckM(i1, MyN))
            TunnelResults.StressCheckMaxPST(MyN) = Math.Max(TunnelResults.StressCheckMaxPST(MyN), TunnelResults.StressCheckP(i1, MyN))
            TunnelResults.StressCheckMaxV(MyN) = Math.Max(TunnelResults.StressCheckMaxV(MyN), TunnelResults.StressCheckV(i1, MyN))
            TunnelResults.StressCheckMax = Math.Max(TunnelResults.StressCheckMaxMST(MyN), TunnelResults.StressCheckMax)
            TunnelResults.StressCheckMax = Math.Max(TunnelResults.StressCheckMaxPST(MyN), TunnelResults.StressCheckMax)
        Next
    End Sub

    ''' <summary>
    ''' Returns 1 when the lining has no concrete section. Otherwise it returns the cube of the
    ''' reduced thickness over the original thickness, since the bending stiffness of a rectangle
    ''' scales with the cube of its depth. For example, 0.40 reduced to 0.36 gives 0.9 cubed, or
    ''' 0.729. The steel factor is discarded.
    ''' </summary>
    Public Function ReturnFireAdjustedStiffnessMultiplier(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef TunnelResults As TunnelSegmentResults, ByRef MyXL As MyXML_Result, ByRef P3 As Project3D_Deep, Optional FireTimeMin As Double = 0) As Double
        Dim Csection As ConcreteSection = P3.Linings(TunnelResults.sectionId).getconcreteSection
        If Csection Is Nothing Then
            Return 1
        End If
        Dim RCS = New RCsolver

        Dim MyXfacd As Double = 1
        Dim T1 As Double = Csection.H
        Csection = RCS.EC2_Fire_SimplifiedReducedSectionRECT(FireTimeMin, Csection, DS.ProjectInfo, True, MyXfacd)
        ReturnFireAdjustedStiffnessMultiplier = (Csection.H / T1) ^ 3
    End Function
    ''' <summary>
    ''' The code selection is 2 for ACI and 0 for EC2. When neither flag is set it stays at its
    ''' default of 0. UsedGFRP is only ever set to true here, never cleared, so a caller that reuses
    ''' the variable keeps a true result from any earlier call.
    ''' </summary>
    Public Function CalcShearCap(ByRef MyC As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyL As BeamLoad, ByRef MyXML As MyXML_Result, ByRef OptIncludeAxial As Boolean, ByRef MyI As ProjectInformation, ByRef IsSLS As Boolean, ByRef UsedGFRP As Boolean)
        Dim RCsolver = New RCsolver
        Dim CurrentCode As Integer = CC.Index

        Dim MyCodeIndex As Integer
        If CC.IsACI = True Then
            MyCodeIndex = 2
        ElseIf CC.IsEC2 = True Then
            MyCodeIndex = 0
        End If
        RCsolver.Code_Selected = MyCodeIndex
        RCsolver.CurrentConcreteCode = CurrentCode

        If MyC.HasSteelBeams = False And MyC.UseGFRP = True Then
            UsedGFRP = True
        End If
        ' Layer areas are refreshed before the solver reads the reinforcement, so changes made to
        ' the section beforehand are taken into account.
        MyC.SetReinforcementLayerAreas()

        Dim Punching As Double = 0
        Dim INV As Boolean = False
        Dim RB As Boolean = False
        ' The material factor comes from the GFRP design code, chosen by the service flag IsSLS.
        Dim Phi_mat As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(IsSLS, True)

        ' Punching, inversion and the RB flag are passed as zero or false, and the caller's
        ' OptIncludeAxial flag controls whether axial load enters the shear capacity.
        Return RCsolver.ConcreteSection_ShearCapacity(MyC, CC, MyXML, MyL, OptIncludeAxial, INV, Punching, RB, MyI, False, Phi_mat, 0, 0)
    End Function

End Module
