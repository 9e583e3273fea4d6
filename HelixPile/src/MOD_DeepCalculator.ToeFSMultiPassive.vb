' Computes the passive safety factor of a wall's toe embedment, and the embedment length at which
' resistance first meets the driving force. It returns the factor and passes the length back
' through ReqToe. Place_SidePres and Place_SidePresRES fill driving-side and resisting-side
' pressure arrays over the elevation grid MyW.RES.EL. Those pressures are then summed segment by
' segment, from index iFXdrive down to the active wall bottom. The signs of the summed net
' resistance and of FXdrive pick a case, which divides a resisting force by a driving force or
' sets 1000, writing its working to tempECHO and, when OptRecordXML is set, to MyXML. A final scan
' over the same running sums sets ReqToe, so it must run after whichever case last rebuilt FXRes.
Imports RenveVo


Partial Module MOD_DeepCalculator

#Region "Safety Factor Driver"

    ''' <summary>
    ''' FS is returned; FXRdrive, FXRresist and ReqToe are outputs and tempECHO is appended to.
    ''' FXdrive is ByVal, so its sign flip below stays local. FS stays 0 when no case assigns it,
    ''' for example when FXdrive and the separately summed resistance are both zero. ReqToe is then
    ''' left as the caller passed it.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass1 As Double, ByVal FXdrive As Double, ByVal iFXdrive As Integer, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef FXRdrive As Double, ByRef FXRresist As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalStressB As Boolean, ByRef TipResFX As Double, ByRef MyWi As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal AdditionalResistingForce As Double = 0.0) As Double
        'PURPOSE: CALCULATE THE SAFETY FACTOR OF A WALL MADE OF PRESTRESSED SAME ANCHORS with TOE EMBEDMENT
        'AT MULTIPLE PENETRATION POINTS IN MULTIPLE ANCHOR WALLS
        'INPUT: MyW = WALL OBJECT BEFORE OPTIMIZATION OF PRESTRESS (if any)
        'NOTES Unit of force [F] and length [L] comes from user setting that the user chose and initiated in ProjectInfo
        '   IT IS ASSUMED THAT THE WALL IS LONG AND THEREFORE THE SAFETY FACTOR IS CALCULATED
        '           BASED ON THE TOE EMBEDMENT INDEPENDENT OF % EMBEDMENT
        Dim eleLowerActivePressures As Double = Elpass1
        ' The pressure elevation passed on is the smaller of Elpass1 and the instance's ELpass,
        ' e.g. Elpass1 = 5.0 and ELpass = 3.2 give 3.2; without UseElPass, Elpass1 is used
        ' unchanged.
        If MyWi.UseElPass Then
            eleLowerActivePressures = Math.Min(eleLowerActivePressures, MyWi.ELpass)
        End If
        Dim i As Integer 'ITERATION COUNTERS
        Dim ic As Integer 'ITERATION COUNTERS
        Dim SumDRF As Double 'W DRIVING FORCE FROM WALL TOP TO BASE IN KN/M
        Dim uAct(), uPass(), dSpassive(), dRfpassive(), FXRes(), FXR() As Double
        Dim FXT(), FXTdrive() As Double : Dim FS As Double
        Dim FXdriveAdded As Double
        Dim iElb4 As Integer
        Dim N As Integer = MyW.Nd
        ' Every work array spans indices 0 to MyW.Nd and is all zeros after ReDim, so each running
        ' sum below starts from a zero at index iFXdrive, and entries up to iFXdrive stay zero.
        ReDim uAct(N) : ReDim dSpassive(N) : ReDim uPass(N) : ReDim dRfpassive(N) : ReDim FXR(N) : ReDim FXT(N)
        ReDim FXRes(N) : ReDim FXTdrive(N)

        ' iElb4 is the grid index of the active wall bottom and the last index every sum and scan
        ' reaches. It must not exceed N, because indexing before the Try block would throw to the
        ' caller.
        iElb4 = Find_iAtEL(MyW, ST.WallBottomActive)
        Dim EW() As Double
        ' A blank entry is written before this calculation's XML lines.
        If OptRecordXML Then MyXML.Add_SimpleText(" ")
        Dim KPW As Double
        ' KPW multiplies every elevation difference used below, in the force sums and in ReqToe
        ' alike; it is the reciprocal of what ReturnWallInclinedCosSine returns, so a return of 1
        ' leaves differences unchanged.
        KPW = 1.0 / ReturnWallInclinedCosSine(MyWi)

        'GET ACTIVE SIDE BACKFILL PRESSURES STRICTLY OF TOE AND FIRST LAYER OF BACKFILL

        If DR_Side = -1 Then 'Active side on the left hand side
            ' Driving-side pressures go into uAct and dSpassive, and resisting-side pressures into
            ' uPass and dRfpassive. The resisting side is passed as 1 here and as -1 in the other
            ' branch, opposite to the driving side.
            Call Place_SidePres(MyN, MyW, uAct, dSpassive, eleLowerActivePressures, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            'GET PASSIVE SIDE PRESSURES
            Call Place_SidePresRES(MyN, MyW, uPass, dRfpassive, eleLowerActivePressures, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            For i = 0 To iElb4
                FXR(i) = System.Math.Max(QL(i), 0.0)
                FXT(i) = System.Math.Min(QL(i), 0.0)
            Next
            ' Each step adds a trapezoid: half the segment length times the sum of the net d-array
            ' value at node i and the net u-array value at node i-1, plus any load QL(i). Example:
            ' EL 10 to 9, KPW 1, net 30 at i and 10 at i-1, QL 0 gives 40 × 1 / 2 = 20 added.
            For i = iFXdrive + 1 To iElb4
                FXRes(i) = FXRes(i - 1) + (dRfpassive(i) - dSpassive(i) + (uPass(i - 1) - uAct(i - 1))) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QL(i)
            Next
        Else 'active on the RIGHT side
            ' The flip makes the FXdrive > 0 tests below mean the same thing whichever side
            ' drives.
            FXdrive = -FXdrive
            Call Place_SidePres(MyN, MyW, uAct, dSpassive, eleLowerActivePressures, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            'GET PASSIVE SIDE PRESSURES
            Call Place_SidePresRES(MyN, MyW, uPass, dRfpassive, eleLowerActivePressures, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)

            For i = 0 To iElb4
                FXR(i) = System.Math.Max(QL(i), 0.0)
                FXT(i) = System.Math.Min(QL(i), 0.0)
            Next

            For i = iFXdrive + 1 To iElb4
                FXRes(i) = FXRes(i - 1) + (dRfpassive(i) - dSpassive(i) + (uPass(i - 1) - uAct(i - 1))) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QL(i)
            Next
        End If

        ' Any exception in this block is swallowed by the empty Catch, leaving FS at its last
        ' value (0 if no case set it); the ReqToe scan after the block still runs when FS > 0.
        Try
            ' Reset so that cases which never set them return 0 rather than the caller's earlier
            ' value.
            FXRdrive = 0.0
            FXRresist = 0.0


            ' MyW.S is reported because the forces are totals over that wall length; the echo
            ' lines below divide by S to show force per unit length.
            tempECHO = tempECHO & MySpaceS & "* Safety factor calculations performed for a wall segment of length = " & MyW.S & " " & MyI.UnitL & vbCrLf
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Wall embedment safety factor calculations performed for wall spacing S", "wall", System.Math.Round(MyW.S, 3), MyI.UnitL)
            End If
            ' A positive net sum at the wall bottom means resisting pressures already outweigh
            ' driving pressures below iFXdrive, so only FXdrive remains on the driving side.
            ' Otherwise both sides are re-summed apart in the Else part. FXRes(iElb4) is also 0
            ' when iElb4 <= iFXdrive, since the sum loop then never runs.
            If FXRes(iElb4) > 0.0 Then 'the back wall act pressure net increase is zero
                If FXdrive > 0.0 And DR_Side = -1 Then
                    ' Tip resistance is added to the net resisting force, e.g. FXRes(iElb4) = 150,
                    ' TipResFX = 0 and FXdrive = 100 give FS = 1.5. FXRresist keeps the net force
                    ' without the tip.
                    FS = (FXRes(iElb4) + TipResFX) / (FXdrive)
                    FXRdrive = FXdrive
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres(NET) = Resisting pressures - driving pressures from EL. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FXdrive from EL. =" & System.Math.Round(FXdrive, 3) & " " & MyI.UnitF & " = " & System.Math.Round(FXdrive / MyW.S, 3) & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

                    If TipResFX = 0.0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres(NET) / FxDrive = " & System.Math.Round(FXRresist, 3) & "/" & System.Math.Round(FXRdrive, 3) & " = " & System.Math.Round(FS, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* Fres.tip = " & System.Math.Round(TipResFX, 3) & MyI.UnitF & " tip base resistance." & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres.tip + Fres(NET)) / FxDrive = " & System.Math.Round(FXRresist, 3) & "/" & System.Math.Round(FXRdrive, 3) & " = " & System.Math.Round(FS, 3) & vbCrLf
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", System.Math.Round(MyW.RES.EL(iElb4), 3), MyI.UnitL)
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xDrive", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        MyXML.Add_TwoParameterSubtract("F", "res.NET", "F", "resist", "F", "dr", System.Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        MyXML.Add_TwoParameterFraction("F", "xDrive.s", "F", "xDrive", "S", "", System.Math.Round(FXdrive / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                        MyXML.Add_TwoParameterFraction("F", "res.NET.s", "F", "res.NET", "S", "", System.Math.Round(FXRresist / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                        If TipResFX = 0.0 Then
                            MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.NET", "F", "xDrive", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", System.Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterAdd("F", "res", "F", "res.tip", "F", "res.NET", System.Math.Round(FXRes(iElb4) + TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res", "F", "xDrive", System.Math.Round(FS, 3), " ")
                        End If
                    End If

                ElseIf FXdrive > 0.0 And DR_Side = 1 Then  'driving forces and the first anchor active side
                    ' Same formula and outputs as the left-side case; here FXdrive > 0 means the
                    ' caller passed a negative value, because of the flip above. A DR_Side other
                    ' than -1 or 1 with FXdrive > 0 matches neither case and falls to the final
                    ' Else, where FS = 1000.
                    FS = (FXRes(iElb4) + TipResFX) / (FXdrive)
                    FXRdrive = FXdrive
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres(NET) = Resisting pressures - driving pressures from EL. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FXdrive from EL. =" & System.Math.Round(FXdrive, 3) & " " & MyI.UnitF & " = " & System.Math.Round(FXdrive / MyW.S, 3) & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

                    If TipResFX = 0.0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres(NET) / FxDrive = " & System.Math.Round(FXRresist, 3) & "/" & System.Math.Round(FXRdrive, 3) & " = " & System.Math.Round(FS, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* Fres.tip = " & System.Math.Round(TipResFX, 3) & MyI.UnitF & " tip base resistance." & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres.tip + Fres(NET)) / FxDrive = " & System.Math.Round(FXRresist, 3) & "/" & System.Math.Round(FXRdrive, 3) & " = " & System.Math.Round(FS, 3) & vbCrLf
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", System.Math.Round(MyW.RES.EL(iElb4), 3), MyI.UnitL)
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xDrive", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        MyXML.Add_SimpleEqual("F", "res.NET", System.Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        MyXML.Add_TwoParameterFraction("F", "xDrive.s", "F", "xDrive", "S", "", System.Math.Round(FXdrive / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                        MyXML.Add_TwoParameterFraction("F", "res.NET.s", "F", "res.NET", "S", "", System.Math.Round(FXRresist / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                        If TipResFX = 0.0 Then
                            MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.NET", "F", "xDrive", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", System.Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterAdd("F", "res", "F", "res.tip", "F", "res.NET", System.Math.Round(FXRes(iElb4) + TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res", "F", "xDrive", System.Math.Round(FS, 3), " ")
                        End If
                    End If

                ElseIf FXdrive = 0.0 And FXRes(iElb4) <> 0.0 Then
                    ' With no driving force, FS is capped at 1000 so this stage does not control.
                    ' FXRdrive stays 0.
                    FS = 1000
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                        MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")
                    End If
                ElseIf FXdrive < 0.0 Then
                    ' When FXdrive < 0 it is not counted, and the profile is re-summed with the
                    ' two sides kept apart. FXRes is cleared and gets only the passive trapezoids,
                    ' while SumDRF gets the driving ones plus QL. FXTdrive(i) records SumDRF at
                    ' each node for the embedment scan below.
                    For i = 0 To iElb4
                        FXRes(i) = 0.0
                    Next
                    SumDRF = 0.0
                    For i = iFXdrive + 1 To iElb4
                        FXRes(i) = FXRes(i - 1) + (dRfpassive(i) + uPass(i - 1)) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2
                        SumDRF = SumDRF + (dSpassive(i) + uAct(i - 1)) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QL(i)
                        FXTdrive(i) = SumDRF
                    Next
                    ' TipResFX is not added in this case. Example: FXRes(iElb4) = 90 and SumDRF =
                    ' 60 give FS = 1.5; SumDRF <= 0 gives 1000 and leaves FXRdrive at 0.
                    If SumDRF > 0.0 Then
                        FS = FXRes(iElb4) / SumDRF
                        FXRdrive = SumDRF
                    Else
                        FS = 1000
                    End If
                    FXRresist = FXRes(iElb4)
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xdrive", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " is negative.")
                        MyXML.Add_SimpleText("Integrate driving forces from El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & " to " & System.Math.Round(MyW.RES.EL(iElb4), 3) & MyI.UnitL)
                        If FS <> 1000 Then
                            MyXML.Add_SimpleEqual("F", "xDrive2", System.Math.Round(FXRdrive, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_SimpleEqual("F", "res.Base", System.Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (resisting force to wall base)")
                            MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.Base", "F", "xDrive2", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because driving forces are zero or negative.")
                        End If
                    End If

                    'FIND NEW TOE EMBEDMENT THAT WILL CAUSE NO NET DRIVING FORCES TO WALL AND SET THAT AS THE NEW TOE elev
                    For ic = MyW.RES.iExc(MyN) + 1 To iElb4
                        ' The first node below the excavation index where summed resistance
                        ' reaches summed drive gives ReqToe, and GoTo FINISH skips the later scan.
                        ' Nodes up to iFXdrive hold 0 in both arrays, so if iExc(MyN) + 1 <=
                        ' iFXdrive the test passes at that first node.
                        If FXRes(ic) >= FXTdrive(ic) Then
                            ReqToe = KPW * (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(ic)) 'this elevation is where the new toe El Should be OK!
                            If OptRecordXML Then MyXML.Add_SimpleEqual("L", "pass.FS=1.0", System.Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment to safety factor one)")
                            GoTo FINISH
                        End If
                    Next
                    ' With no crossing, ReqToe becomes -1, but the scan after the Try block still
                    ' runs whenever FS > 0 and may overwrite it.
                    ReqToe = -1

                Else
                    ' Reached only when FXdrive > 0 and DR_Side is neither -1 nor 1.
                    FS = 1000 'high value meaning no problem at all wall stable in a cantilever with F.driving = 0.0
                End If
            Else 're-write passive side and active sides
                ' ReDim without Preserve replaces FXRes with iElb4 + 1 zeros, discarding the net
                ' sums. EW is the matching driving-side sum, and both start from zero at iFXdrive.
                ReDim FXRes(iElb4)
                ReDim EW(iElb4)

                ' Resisting and driving trapezoids are summed apart, as in the FXdrive < 0 case of
                ' the first group, with QL(i) counted on the driving side in EW.
                For i = iFXdrive + 1 To iElb4

                    FXRes(i) = FXRes(i - 1) + (dRfpassive(i) + uPass(i - 1)) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2
                    EW(i) = EW(i - 1) + (dSpassive(i) + uAct(i - 1)) * KPW * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QL(i)
                Next

                If FXdrive > 0.0 And DR_Side = -1 Then
                    ' Total drive is FXdrive plus EW, e.g. FXRes = 200, TipResFX = 20, FXdrive =
                    ' 100 and EW = 60 give FS = 220 / 160 = 1.375. Setting FXdriveAdded = FXdrive
                    ' makes the later scan's threshold twice FXdrive.
                    FS = (FXRes(iElb4) + TipResFX) / (FXdrive + EW(iElb4))
                    FXdriveAdded = FXdrive
                    FXRdrive = FXdrive + EW(iElb4)
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & ") = " & System.Math.Round(FXRes(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                                Driving force at Top elevation FxDrive1 = " & System.Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & System.Math.Round(EW(iElb4), 3) & vbCrLf
                    If TipResFX = 0.0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / (FxDrive1 + FxDrive2) = " & System.Math.Round(FXRresist, 3) & "/(" & System.Math.Round(FXdrive, 3) & " + " & System.Math.Round(EW(iElb4), 3) & ") = " & System.Math.Round(FS, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + Fres.tip) / (FxDrive1 + FxDrive2) = " & System.Math.Round(FXRresist, 3) & "/(" & System.Math.Round(FXdrive, 3) & " + " & System.Math.Round(EW(iElb4), 3) & ") = " & System.Math.Round(FS, 3) & vbCrLf
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", System.Math.Round(MyW.RES.EL(iElb4), 3), MyI.UnitL)
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xDrive1", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                        MyXML.Add_SimpleEqual("F", "xDrive2", System.Math.Round(EW(iElb4), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                        MyXML.Add_SimpleEqual("F", "res", System.Math.Round(FXRes(iElb4), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        If TipResFX = 0.0 Then
                            MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.NET", "", "F", "xDrive1", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", System.Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res", System.Math.Round(FXRes(iElb4) + TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.T", "", "F", "xDrive1", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        End If
                    End If


                ElseIf FXdrive > 0.0 And DR_Side = 1 Then
                    ' Same as the left-side case above, for a caller's negative FXdrive after the
                    ' flip.
                    FS = (FXRes(iElb4) + TipResFX) / (FXdrive + EW(iElb4))
                    FXdriveAdded = FXdrive
                    FXRdrive = FXdrive + EW(iElb4)
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & ") = " & System.Math.Round(FXRes(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                                Driving force at Top elevation FxDrive1 = " & System.Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & System.Math.Round(EW(iElb4), 3) & vbCrLf
                    If TipResFX = 0.0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / (FxDrive1 + FxDrive2) = " & System.Math.Round(FXRresist, 3) & "/(" & System.Math.Round(FXdrive, 3) & " + " & System.Math.Round(EW(iElb4), 3) & ") = " & System.Math.Round(FS, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + Fres.tip) / (FxDrive1 + FxDrive2) = " & System.Math.Round(FXRresist, 3) & "/(" & System.Math.Round(FXdrive, 3) & " + " & System.Math.Round(EW(iElb4), 3) & ") = " & System.Math.Round(FS, 3) & vbCrLf
                    End If
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", System.Math.Round(MyW.RES.EL(iElb4), 3), MyI.UnitL)
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xDrive1", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                        MyXML.Add_SimpleEqual("F", "xDrive2", System.Math.Round(EW(iElb4), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                        MyXML.Add_SimpleEqual("F", "res", System.Math.Round(FXRes(iElb4), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")
                        If TipResFX = 0.0 Then
                            MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.NET", "", "F", "xDrive1", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", System.Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res", System.Math.Round(FXRes(iElb4) + TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.T", "", "F", "xDrive1", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        End If
                    End If

                ElseIf FXdrive = 0.0 And FXRes(iElb4) <> 0.0 Then
                    ' FXRes here holds only passive resistance, so a nonzero value means
                    ' resistance without drive, and FS is capped at 1000. If FXRes is also 0, no
                    ' case matches and FS stays 0.
                    FS = 1000
                    FXRresist = FXRes(iElb4)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                        MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")
                    End If
                ElseIf FXdrive < 0.0 Then 'driving FORCE AND ACTIVE WALL TOP ( in cantilevered condition or shoring)
                    ' A negative top force is counted as resistance by its magnitude, and only EW
                    ' drives, e.g. FXRes = 50, FXdrive = -30, TipResFX = 0 and EW = 40 give FS =
                    ' 80 / 40 = 2. With EW = 0, Double division yields infinity or NaN rather than
                    ' an exception.
                    FS = (FXRes(iElb4) + System.Math.Abs(FXdrive) + TipResFX) / EW(iElb4)
                    ' FXdriveAdded = -FXdrive cancels FXdrive, so the later scan looks for the
                    ' first node where FXRes reaches 0, with no interpolation.
                    FXdriveAdded = -FXdrive
                    FXRdrive = EW(iElb4)
                    FXRresist = FXRes(iElb4) + System.Math.Abs(FXdrive)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & System.Math.Round(MyW.RES.EL(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & ") = " & System.Math.Round(FXRes(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                    Driving force at Top elevation is negative FxDrive1 = " & System.Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & System.Math.Round(EW(iElb4), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + |FxDrive1| + Fres.Tip) / FxDrive2 = (" & System.Math.Round(FXRresist, 3) & " + " & System.Math.Round(FXdrive, 3) & ")/ " & System.Math.Round(EW(iElb4), 3) & " = " & System.Math.Round(FS, 3) & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", System.Math.Round(MyW.RES.EL(iElb4), 3), MyI.UnitL)
                        MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & System.Math.Round(MyW.S, 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("F", "xDrive1", System.Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                        MyXML.Add_SimpleEqual("F", "xDrive2", System.Math.Round(EW(iElb4), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                        MyXML.Add_SimpleEqual("F", "res.NET", System.Math.Round(FXRes(iElb4), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & System.Math.Round(MyW.RES.EL(iFXdrive), 3) & MyI.UnitL & ")")

                        If TipResFX = 0.0 Then
                            MyXML.Add_FractionTwoByOne("FS", "passive", "F", "res.NET", "", "|FxDrive1|", "", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        Else
                            MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", System.Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res.NET", System.Math.Round(FXRes(iElb4) + TipResFX, MyI.RoundF), MyI.UnitF)
                            MyXML.Add_FractionTwoByOne("FS", "passive", "F", "resT", "", "|FxDrive1|", "", "", "F", "xDrive2", "", System.Math.Round(FS, 3), " ")
                        End If
                    End If

                End If

            End If
        Catch ex As Exception

        End Try
        'NOTE: uAct() and uPass() are THE ACTIVE AND PASSIVE SIDE BACKFILL RESULTING LATERAL PRESSURES, RESPECTIVELY
        If FS > 0.0 Then
            ' Every FS > 0 outcome, the 1000 caps included, reaches this scan unless a GoTo
            ' already left. The threshold is FXdrive + FXdriveAdded: FXdrive alone where
            ' FXdriveAdded was never set, twice FXdrive in the positive-drive cases of the second
            ' group, and 0 in its negative-drive case.
            For ic = MyW.RES.iExc(MyN) To iElb4
                ' Scanning starts at the excavation index itself, where the length is zero. A
                ' threshold of 0 therefore passes at the first node whose FXRes is not negative,
                ' which includes every node up to iFXdrive.
                If FXRes(ic) >= FXdrive + FXdriveAdded Then
                    ' Like the other lengths computed with KPW, this first estimate is a length
                    ' along the wall. It stands only when no interpolation follows.
                    ReqToe = KPW * (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(ic))
                    ' Interpolation needs a nonzero threshold to form the ratios and a previous
                    ' node, hence ic > 0; otherwise the node length stands.
                    If Math.Abs(FXdrive + FXdriveAdded) > 0.0 AndAlso ic > 0 Then
                        Dim Lreq2 As Double = (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(ic - 1)) * KPW
                        ' y1 and y2 are resistance-to-threshold ratios at the previous node and at
                        ' the crossing node, e.g. threshold 100 with FXRes 80 and 120 gives 0.8
                        ' and 1.2.
                        Dim y1 As Double = Math.Abs(FXRes(ic - 1) / (FXdrive + FXdriveAdded))
                        Dim y2 As Double = Math.Abs(FXRes(ic) / (FXdrive + FXdriveAdded))
                        ' Find_VALinBetweenX receives the target ratio 1.0 with the ratio and
                        ' length at both nodes, and its result replaces the first estimate.
                        Dim RequiredToe As Double = Find_VALinBetweenX(1.0, y1, Lreq2, y2, ReqToe)
                        ReqToe = RequiredToe
                    End If
                    If OptRecordXML Then MyXML.Add_SimpleEqual("L", "pass.FS=1.0", System.Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment to safety factor one)")
                    GoTo FINISH
                End If
            Next
            ' -1 flags that no node down to the active wall bottom reaches the threshold.
            ReqToe = -1
        End If

' Both scans jump here after setting ReqToe; neither scan changes FS.
FINISH:
        Return FS
    End Function
#End Region

End Module
