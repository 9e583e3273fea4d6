' Computes the moment-based (rotational) wall embedment safety factor for a stage and the toe
' depth it requires, and places the side pressures those moments use. FS_Toe_MULTI caps the
' passive elevation and hands off to a net or a gross method. The gross method fills driving and
' resisting pressure arrays through Place_SidePres and Place_SidePresRES, splits the load array QL
' by sign, and sums moments about pivot node i_SP with Mbot_about_iTOE. While it searches for the
' required toe it stores per-node driving and resisting moments and the base index in MyW.RES;
' RequiredWallToeRotationFromWallResults later reads these back for the same stage index.
' Recorrect_Fixed_FEM_M forces the end values of a moment array to given fixed-end moments, and
' FEM_Solution_NORVODEX forwards to FEM_Solution_Fixed.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Numerics.Complex

Imports HelixPile.MOD_WallResults
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Excavations
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_3D_Project
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Passes every argument unchanged to FEM_Solution_Fixed, with P3 moved to the front and True
    ''' as the last argument. ByRef arguments come back holding whatever FEM_Solution_Fixed writes
    ''' into them.
    ''' </summary>
    Public Sub FEM_Solution_NORVODEX(
                                 ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of MOD_Supports.Support), ByRef MyGWT As MODwater.GroundWaterStageData,
                                 ByRef MyB As MOD_BoringClass.Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer,
                                 ByVal Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String,
                                 ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                 ByVal FSeffectActions As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

        FEM_Solution_Fixed(P3, MyN, MyW, MyST, MySP, MyGWT,
                               MyB, DR_Side, RS_Side, MyU,
                               Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS,
                               OptRecordXML, MyXML, FSeffectActions, MySoils, Winst, True)

    End Sub


    ''' <summary>
    ''' Shifts the span iST..iFN of M1 so that its first node equals -FEMtop and its last node
    ''' equals FEMbot. It first adds one constant offset to every node, then adds a correction that
    ''' grows linearly with elevation, from zero at iST to the full end error at iFN. Example:
    ''' FEMtop=10, FEMbot=5, M1(iST)=2, M1(iFN)=8, EL(iST)=0, EL(iFN)=-10. The offset is -12, so the
    ''' ends become -10 and -4. The end error is 9, so a node at EL -5 gains 4.5 and the last node
    ''' ends at 5.
    ''' </summary>
    Public Sub Recorrect_Fixed_FEM_M(ByRef M1() As Double, ByRef MyW As WallResults, ByRef iST As Integer,
                                    ByRef iFN As Integer, ByRef FEMtop As Double, ByRef FEMbot As Double)

        Dim MyMt As Double
        Dim MyMb As Double
        Dim i As Integer

        ' The constant offset makes M1(iST) exactly -FEMtop; it is added to the whole span so the
        ' differences between nodes stay the same.
        MyMt = -FEMtop - M1(iST)

        For i = iST To iFN
            M1(i) += MyMt
        Next

        ' Measured after the offset, so this is only the mismatch still left at the bottom node.
        MyMb = FEMbot - M1(iFN)


        For i = iFN To iST Step -1
            ' The weight is 0 at iST and 1 at iFN, so the top value set above is not changed. The
            ' iST<>iFN test avoids a zero denominator for a one-node span, which is then left at
            ' -FEMtop.
            If iST <> iFN Then M1(i) += MyMb * (MyW.RES.EL(iST) - MyW.RES.EL(i)) / (MyW.RES.EL(iST) - MyW.RES.EL(iFN))
        Next

    End Sub

    ''' <summary>
    ''' Picks the passive elevation and the rotation method for one stage, and returns the safety
    ''' factor from whichever method runs. ReqToe, Mdrive, Mresist, tempECHO and the XML record are
    ''' all filled by that method.
    ''' </summary>
    Public Function FS_Toe_MULTI(ByVal MyN As Integer, ByRef MyW As WallResults,
                                 ByRef ST As Stage, ByVal DR_Side As Integer,
                                ByVal i_SP As Integer,
                                ByRef QL() As Double,
                                ByVal Elpass1 As Double,
                                ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double, ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String,
                                ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal AdditionalResistingMoment As Double = 0.0#) As Double



        Dim ELpass As Double
        ELpass = Elpass1
        ' When the wall instance sets its own passive elevation, the numerically lower of the two
        ' is used, so this step can only lower ELpass.
        If MyWinst.UseElPass Then
            ELpass = Math.Min(ELpass, MyWinst.ELpass)
        End If
        ' The stage flag selects the net-pressure method or the gross method. Both get identical
        ' arguments, including the capped ELpass.
        If ST.Use_FS_ROT_NETMETHOD Then

            FS_Toe_MULTI = FS_Toe_MULTI_NETPRESSURES(MyN, MyW,
                        ST, DR_Side,
                        i_SP,
                        QL,
                        ELpass,
                       ReqToe, WaterFDR, WaterFRES, UseNetWaterMethodB, Mdrive, Mresist, MtopDR, tempECHO, MySpaceS, OptReportXML, MyXML, UseTotalMethodB, MyWinst, MyI, AdditionalResistingMoment)

        Else

            FS_Toe_MULTI = FS_Toe_MULTI_GROSSMETHOD(MyN, MyW,
                            ST, DR_Side,
                            i_SP,
                            QL,
                            ELpass,
                           ReqToe, WaterFDR, WaterFRES, UseNetWaterMethodB, Mdrive, Mresist, MtopDR, tempECHO, MySpaceS, OptReportXML, MyXML, UseTotalMethodB, MyWinst, MyI, AdditionalResistingMoment)

        End If

    End Function

    ''' <summary>
    ''' Gross method. It computes the rotational FS as resisting over driving moment about pivot
    ''' node i_SP, down to the active wall bottom. It then walks down from the excavation node to
    ''' find the embedment at which the resisting moment first reaches the driving moment. It
    ''' returns the full-depth FS C1. ReqToe receives that embedment, or -1 if none is found, and
    ''' per-node moments are stored in MyW.RES for stage MyN.
    ''' </summary>
    Public Function FS_Toe_MULTI_GROSSMETHOD(ByVal MyN As Integer, ByRef MyW As WallResults,
                                      ByRef ST As Stage, ByVal DR_Side As Integer,
                                ByVal i_SP As Integer,
                                ByRef QL() As Double,
                                ByVal Elpass As Double,
                                ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double,
                                ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String,
                                ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal AdditionalResistingMoment As Double = 0.0#) As Double

        ' Wall embedment FS determined by comparing udersupport moment to resisting moment
        'This is due to the inclusion of tie back forces in PD otherwise PD check does not control if tie back forces exist
        '7/20/2021 Moved resisting moment about TOE to function Place_SidePresRES
        Dim C1 As Double, C2 As Double
        Dim FS As Double
        Dim i As Integer
        Dim P1 As Double, P2 As Double
        Dim MyL1 As Double, MyL2 As Double
        Dim npoints As Integer
        Dim Ri1(), Rj1() As Double
        Dim Ri1RES(), Rj1RES() As Double
        Dim F1F1() As Double
        Dim F2F2() As Double
        Dim MLIr As Double, L0 As Double

        ' The arrays cover every wall node (0..Nd) because the pressure routines fill all nodes,
        ' while the moment sums only reach the active bottom.
        npoints = MyW.Nd()
        ReDim Ri1(npoints)
        ReDim Rj1(npoints)
        ReDim Ri1RES(npoints)
        ReDim Rj1RES(npoints)
        ReDim F1F1(npoints)
        ReDim F2F2(npoints)

        ' From here on npoints is the node index at the active wall bottom, not a node count. The
        ' QL split and every moment sum stop at this node.
        npoints = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)

        If OptReportXML Then
            MyXML.Add_SimpleText(" ")
        End If

        ' With the driving side on the left (-1), driving pressures are placed on side -1 and
        ' resisting pressures on side +1. The Else branch mirrors this for a driving side on the
        ' right.
        If DR_Side = -1 Then

            Place_SidePres(MyN, MyW, Ri1, Rj1, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, Ri1RES, Rj1RES, Elpass, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            For i = 0 To npoints

                ' QL is split by sign into a positive part and a negative part, so each moment
                ' call sees loads acting in one direction only. QL must hold at least npoints+1
                ' entries.
                F1F1(i) = Math.Max(QL(i), 0.0#)
                F2F2(i) = Math.Min(QL(i), 0.0#)

            Next

            ' The driving moment uses the positive loads with the driving pressures and sign -1.
            ' Absolute values are taken, so the ratios below do not depend on the sign convention
            ' of Mbot_about_iTOE.
            MyL1 = Mbot_about_iTOE(i_SP, npoints, MyW, F1F1, Ri1, Rj1, 0.0#, -1, MyWinst)
            MyL1 = Math.Abs(MyL1)

            MyL2 = Mbot_about_iTOE(i_SP, npoints, MyW, F2F2, Ri1RES, Rj1RES, 0.0#, 1, MyWinst)
            MyL2 = Math.Abs(MyL2)

        Else

            Place_SidePres(MyN, MyW, Ri1, Rj1, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, Ri1RES, Rj1RES, Elpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            For i = 0 To npoints

                F1F1(i) = Math.Max(QL(i), 0.0#)
                F2F2(i) = Math.Min(QL(i), 0.0#)

            Next

            ' Mirrored case: the negative loads go with the driving pressures and sign +1, and the
            ' positive loads go with the resisting pressures and sign -1.
            MyL1 = Mbot_about_iTOE(i_SP, npoints, MyW, F2F2, Ri1, Rj1, 0.0#, 1, MyWinst)
            MyL1 = Math.Abs(MyL1)

            MyL2 = Mbot_about_iTOE(i_SP, npoints, MyW, F1F1, Ri1RES, Rj1RES, 0.0#, -1, MyWinst)
            MyL2 = Math.Abs(MyL2)

        End If

        ' Any exception in this block is swallowed. C1 then keeps the value it already had, which
        ' is 0 if the failure came before C1 was set, and in that case the toe search below does
        ' not run.
        Try

            ' The moment above the pivot adds only to the driving side. The extra resisting moment
            ' is added as an absolute value, so it can only raise the FS.
            Mdrive = MyL1 + MtopDR
            Mresist = MyL2 + Math.Abs(AdditionalResistingMoment) '3/12/2026 Added to Resisting Moment 

            tempECHO = tempECHO + MySpaceS + "* Calculate wall embedment safety factor based on Driving / Resisting moments" + vbNewLine
            tempECHO = tempECHO + MySpaceS + "* Moments summarized about point (lowest support) at Elevation ELtop = " + CStr(Math.Round(MyW.RES.EL(i_SP), 3)) + MyI.UnitL + vbNewLine
            tempECHO = tempECHO + MySpaceS + "*                                       to bottom Elevation ELbottom = " + CStr(Math.Round(MyW.RES.EL(npoints), 3)) + MyI.UnitL + vbNewLine
            tempECHO = tempECHO + MySpaceS +
                        "*                            Driving moment below pivot point Mdrive = " + CStr(Math.Round(MyL1, 3)) + MyI.UnitM + vbNewLine
            tempECHO = tempECHO + MySpaceS +
                       "*                      Resisting moment about pivot point Mresisting = " + CStr(Math.Round(MyL2, 3)) + MyI.UnitM + vbNewLine

            If OptReportXML Then

                MyXML.Add_SimpleText("Calculate wall embedment safety factor based on driving and resisting moments about pivot point El. " + CStr(Math.Round(MyW.RES.EL(i_SP), 3)) + MyI.UnitL)

                MyXML.Add_SimpleEqual("Moments examined to base elevation of EL", "bottom", CStr(Math.Round(MyW.RES.EL(npoints), 3)), MyI.UnitL)
                MyXML.Add_SimpleEqual("M", "dr", CStr(Math.Round(MyL1, MyI.RoundM)), MyI.UnitM + " (driving moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "res", CStr(Math.Round(MyL2, MyI.RoundM)), MyI.UnitM + " (resisting moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "dr.top", CStr(Math.Round(MtopDR, MyI.RoundM)), MyI.UnitM + "(moment above pivot point)")
                MyXML.Add_TwoParameterAdd("M", "drive", "M", "dr", "M", "dr.top", CStr(Math.Round(Mdrive, MyI.RoundM)), MyI.UnitM + " (total driving moment)")

            End If

            ' This guard tests MyL1, the driving moment below the pivot, not Mdrive. Example:
            ' MyL1=200, MtopDR=50, MyL2=300 and no extra moment give Mdrive=250 and
            ' C1=300/250=1.2.
            If MyL1 <> 0.0# Then

                ' The driving side divides by Mdrive, which includes MtopDR. The resisting side is
                ' Mresist, which includes AdditionalResistingMoment.
                C1 = Math.Abs(Mresist / Mdrive)
                tempECHO = tempECHO + MySpaceS + "*    Moment based wall embedment safety factor FSrotation = Mres/Mdr = " + CStr(Math.Round(C1, 3)) + vbNewLine

                If OptReportXML Then
                    MyXML.Add_TwoParameterFraction("FS", "rotation", "M", "res", "M", "drive", CStr(Math.Round(C1, 3)), " (rotational safety factor)")
                End If

            ElseIf MyL1 = 0.0# And (MyL2 <> 0.0#) Then
                ' The same 1000 is used below when both moments are zero, so a stage with no
                ' moments at all also reads as non-critical.
                C1 = 1000.0#
                tempECHO = tempECHO + MySpaceS + "*    Driving moment is zero set safety factor to 1000 so that this stage does not become critical." + vbNewLine

                MyXML.Add_SimpleEqual("Set FS", "rotation", "1000", " since driving moment is zero")


            Else
                C1 = 1000.0#
                tempECHO = tempECHO + MySpaceS + "*    Driving moment is zero and resisting moment is zero. Safety factor cannot be calculated." + vbNewLine

                MyXML.Add_SimpleEqual("Set FS", "rotation", "1000", " since driving and resisting moments are zero.")

            End If

        Catch ex As Exception

        End Try

        ' The toe search runs only when C1 is positive, which excludes the case where the block
        ' above failed before setting C1.
        If C1 > 0.0# Then
            'Save the iBASE (index of the lowest node in the moment analysis for FSrotational) for later
            MyW.RES.iBASE(MyN) = npoints
            ' Each pass recomputes both moments with the bottom cut at node i, using the same
            ' pressure and load arrays. The results are therefore the moments of a wall that ends
            ' at that node.
            For i = MyW.RES.iExc(MyN) To npoints Step 1

                If DR_Side = -1 Then

                    MyL1 = Mbot_about_iTOE(i_SP, i, MyW, F1F1, Ri1, Rj1, 0.0#, -1, MyWinst)
                    MyL1 = Math.Abs(MyL1)

                    MyL2 = Mbot_about_iTOE(i_SP, i, MyW, F2F2, Ri1RES, Rj1RES, 0.0#, 1, MyWinst)
                    MyL2 = Math.Abs(MyL2)

                Else

                    MyL1 = Mbot_about_iTOE(i_SP, i, MyW, F2F2, Ri1, Rj1, 0.0#, 1, MyWinst)
                    MyL1 = Math.Abs(MyL1)

                    MyL2 = Mbot_about_iTOE(i_SP, i, MyW, F1F1, Ri1RES, Rj1RES, 0.0#, -1, MyWinst)
                    MyL2 = Math.Abs(MyL2)

                End If

                Try
                    If MyL1 <> 0.0# Then
                        ' Unlike C1, this per-node ratio leaves out MtopDR and
                        ' AdditionalResistingMoment. If an exception occurs, P2 keeps the previous
                        ' node's value, which is 0 on the first pass.
                        P2 = MyL2 / MyL1
                    ElseIf MyL1 = 0.0# And (MyL2 <> 0.0#) Then
                        P2 = 1000.0#

                    Else
                        P2 = 1000.0#
                    End If
                Catch ex As Exception
                End Try

                ' These are stored before the check, so the node that ends the search is included.
                ' Deeper nodes keep whatever values they already held, and
                ' RequiredWallToeRotationFromWallResults reads these entries back.
                MyW.RES.MresTOE(i, MyN) = MyL2
                MyW.RES.MdrTOE(i, MyN) = MyL1

                If P2 >= 1.0# Then

                    ' Embedment is measured from the excavation node down to node i.
                    ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i)

                    ' L0 is still 0 on the first pass, so the first qualifying node keeps its own
                    ' depth; the i>0 test keeps EL(i-1) in range. Later nodes pass
                    ' Find_VALinBetweenX the target 1.0, the previous ratio P1/L0 with its depth
                    ' MLIr, and the current ratio and depth, and the result replaces ReqToe.
                    ' Example: a previous ratio of 0.8 at depth 3 and a current ratio of 1.18 at
                    ' depth 4 are the two points passed.
                    If L0 <> 0.0# And i > 0 Then

                        MLIr = (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i - 1))
                        FS = Find_VALinBetweenX(1.0#, P1 / L0, MLIr, P2, ReqToe)
                        ReqToe = FS
                    End If

                    tempECHO = tempECHO + MySpaceS + "* Required wall embedment for FSrotation determined iteratively, at Elevation.FS1 = " +
                           CStr(Math.Round(MyW.RES.EL(i), 3)) + MyI.UnitL + vbNewLine
                    tempECHO = tempECHO + MySpaceS + "*   Where Moment.res = " + CStr(Math.Round(MyL2, 3)) + MyI.UnitM + ">= Moment.drive = " + CStr(Math.Round(MyL1, 3)) + MyI.UnitM + vbNewLine

                    If OptReportXML Then

                        MyXML.Add_SimpleEqual("EL", "FS.rot=1.0", CStr(Math.Round(MyW.RES.EL(i), 3)), MyI.UnitL + " (determined by iteration), with:")

                        MyXML.Add_SimpleEqual("M", "dr.FS1", CStr(Math.Round(MyL1, MyI.RoundM)), MyI.UnitM + " (driving moment below pivot point)")
                        MyXML.Add_SimpleEqual("M", "res.FS1", CStr(Math.Round(MyL2, MyI.RoundM)), MyI.UnitM + " (resisting moment below pivot point)")
                        MyXML.Add_SimpleEqual("L", "toe.FSrot=1.0", CStr(Math.Round(ReqToe, 3)), MyI.UnitL + " (approximate required wall embedment for FSrotation=1.0)")

                    End If

                    ' Returns the full-depth FS C1, not P2; the loop only supplies ReqToe.
                    FS_Toe_MULTI_GROSSMETHOD = C1
                    Exit Function

                End If

                ' Carried to the next pass: the previous resisting and driving moments, whose
                ' ratio feeds the interpolation above.
                P1 = MyL2
                L0 = MyL1

            Next

            ReqToe = -1.0# 'required wall toe for FSrotational =1 not found

            If OptReportXML Then

                MyXML.Add_SimpleText("Required wall embedment for FSrotation=1 not found.")

            End If

        End If


        FS_Toe_MULTI_GROSSMETHOD = C1

    End Function

    ''' <summary>
    ''' Recomputes the required embedment for stage MyN from the moments stored by
    ''' FS_Toe_MULTI_GROSSMETHOD, adding Mresextra to each stored resisting moment. It returns -1
    ''' when the span is empty or when no node has a ratio below 1.
    ''' </summary>
    Public Function RequiredWallToeRotationFromWallResults(ByRef myw As WallResults, ByRef MyN As Integer, ByRef Mresextra As Double) As Double
        Dim i As Integer
        Dim C2 As Double
        Dim iST1 As Integer
        Dim iFN1 As Integer
        '-
        iST1 = myw.RES.iExc(MyN)
        iFN1 = myw.RES.iBASE(MyN)
        ' Negative indices are clamped to 0. If the excavation node and the base node coincide,
        ' there is no span to search.
        iST1 = Math.Max(iST1, 0)
        iFN1 = Math.Max(iFN1, 0)
        If iST1 = iFN1 Then
            RequiredWallToeRotationFromWallResults = -1.0#
            Exit Function
        End If
        '-
        C2 = 0.0#
        '-
        If 1 Then
            'BOTTOM UP
            For i = iFN1 To iST1 Step -1
                ' Scans from the base upward, so the first node found with a ratio below 1 is the
                ' deepest failing node. The embedment returned is to the node just below it,
                ' capped at the base. Example: with nodes 5..8, base 8, and ratios 0.9, 1.1, 1.3,
                ' 1.4, the scan stops at node 5 and returns EL(iST1)-EL(6). If the base node
                ' itself is below 1, the full depth to the base is returned.
                Try
                    If myw.RES.MdrTOE(i, MyN) <> 0.0# Then
                        C2 = (Mresextra + myw.RES.MresTOE(i, MyN)) / myw.RES.MdrTOE(i, MyN)
                    ElseIf myw.RES.MdrTOE(i, MyN) = 0.0# And (myw.RES.MresTOE(i, MyN) <> 0.0#) Then
                        ' A zero driving moment counts as a ratio of 1000, so that node never
                        ' stops the scan.
                        C2 = 1000.0#
                    Else
                        C2 = 1000.0#
                    End If
                    '-
                    ' Moment based wall embedment FS
                    '-
                    If (C2) < 1.0# Then
                        RequiredWallToeRotationFromWallResults = myw.RES.EL(iST1) - myw.RES.EL(Math.Min(i + 1, iFN1))
                        Exit Function
                    End If
                Catch ex As Exception
                End Try
            Next
        Else
            'TOP DOWN
            For i = iST1 To iFN1
                Try
                    If myw.RES.MdrTOE(i, MyN) <> 0.0# Then
                        C2 = (Mresextra + myw.RES.MresTOE(i, MyN)) / myw.RES.MdrTOE(i, MyN)
                    ElseIf myw.RES.MdrTOE(i, MyN) = 0.0# And (myw.RES.MresTOE(i, MyN) <> 0.0#) Then
                        C2 = 1000.0#
                    Else
                        C2 = 1000.0#
                    End If
                    '-
                    ' Moment based wall embedment FS
                    '-
                    If (C2) > 1.0# Then
                        RequiredWallToeRotationFromWallResults = myw.RES.EL(iST1) - myw.RES.EL(i)
                        Exit Function
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
        RequiredWallToeRotationFromWallResults = -1.0#
    End Function

    ''' <summary>
    ''' Sends driving-side pressure placement to the total or the effective variant according to
    ''' UseTotal, passing all other arguments unchanged.
    ''' </summary>
    Public Sub Place_SidePres(MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean, ByRef UseTotal As Boolean)
        If UseTotal Then
            Place_SidePres_Total(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        Else
            Place_SidePres_Effective(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        End If
    End Sub
    ''' <summary>
    ''' For every wall node, builds two values, wi and wj, on side My_Side (&lt;=0 is left,
    ''' otherwise right). They are made from the SpLI/SpRI terms, the Qpres and EQ terms and a water
    ''' term, each multiplied by a factor taken from MyW according to the node's elevation relative
    ''' to ELpass. Water is either this side's own water pressure times one factor, or the net
    ''' difference across the wall, keeping only the part that pushes from this side, then factored.
    ''' </summary>
    Public Sub Place_SidePres_Effective(ByVal MyN As Integer, ByRef MyW As WallResults,
                               ByRef wi() As Double, ByRef wj() As Double,
                               ByVal ELpass As Double,
                               ByVal My_Side As Integer,
                               ByVal DR_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, UseNetWaterPressureMethodB As Boolean)
        'NOTES:
        'PLACEMENT OF ALL earth pressures except water pressures
        'PL#130 10/16/2018 Used MyW.WpresL or MyW.WpresR depending on My_Size instead of MyW.Wpres
        'PL#130 8/16/2018 Activated the normal force Qpress for water pressures and max with zero for other pressures.
        'PL#125 3/26/2018 Minimum passive for cohesive soil
        'PL#122 1/21/2018
        '7/8/2021 Oct 12, 2022
        'If the design section is &-IN shifted for negative 7-IN to the right (x-position) then Pa=Pas=Pp=Pws all shift to the left side
        'Ri1(i) and Rj1(i) acting on the wall will be positive.
        'The resultant side pressure on the wall will also be positive (total excavated side........driving...pressure)
        'If the design section is shifted for negative 7-in to the left then Pa=Pas=Pp=Pws all shift to the right side
        'Ri1(i) and Rj1(i) acting on the wall will be negative
        'The resultant side pressure on the wall will be negative (toal resisting side).
        '7/20/2021 Place resisting side pressure in a separate function Place_SidePresRES 
        'TYPE=NEW COMPLETE
        'Left is Negative My_Side=-1
        'ELpass is the wall lowest passive elevation
        'ELstart is the start elevation of active pressure behind the wall
        'NOTE: Active side state is not reversed even if the layer favors passive wedge
        'Mechanically the side of the failure wedge that favors the passive wedge still has to move to invoke the passive state
        'Also the cohesive component of the passive state is similar to active state

        Dim Pa1, Pap1 As Double
        Dim Pp1, Ppp1 As Double
        Dim Pws, Pwp As Double
        Dim Pac, Papc As Double
        '-
        Dim iterx As Integer
        Dim wwx As Double
        Dim WaterF As Double
        '-
        Dim i As Integer
        Dim dDRside As Integer
        '-
        If DR_Side <= 0 Then
            WaterF = WaterFDR
        Else
            WaterF = WaterFRES
        End If
        '-
        Dim npoints As Integer
        npoints = MyW.Nd()
        For i = 0 To npoints
            ' Above ELpass every multiplier is MyW.S, and below it the Sact/Spass/Swater set
            ' applies. At exactly ELpass (exact Double equality) the wi terms keep MyW.S while the
            ' wj terms already take the below-ELpass factors, so only wj switches at that node.
            If My_Side <= 0 Then 'Left
                'PL#131 10/16/2018 Applied WaterFactors
                'PL#130 8/16/2018 Activated the normal force Qpress
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        Pa1 = MyW.S
                        Pap1 = MyW.S

                        Pp1 = MyW.S
                        Ppp1 = MyW.S

                        Pac = MyW.S
                        Papc = MyW.S

                        Pws = MyW.S
                        Pwp = MyW.S
                    Case ELpass
                        Pa1 = MyW.S
                        Pap1 = MyW.Sact

                        Pp1 = MyW.S
                        Ppp1 = MyW.Spass

                        Pac = MyW.S
                        Papc = MyW.Swater

                        Pws = MyW.S
                        Pwp = MyW.Sact
                    Case Is < ELpass
                        Pa1 = MyW.Sact
                        Pap1 = MyW.Sact

                        Pp1 = MyW.Spass
                        Ppp1 = MyW.Spass

                        Pac = MyW.Swater
                        Papc = MyW.Swater

                        Pws = MyW.Sact
                        Pwp = MyW.Sact
                End Select

                ' Only the positive parts of the Qpres and EQ terms act on the left side. The
                ' right-side branch takes the negative parts, so each load is counted on one side
                ' only.
                wi(i) = Pa1 * MyW.SpLI(i).R(MyN) + Pws * (Math.Max(MyW.QpresI(i, MyN), 0.0#) + Math.Max(MyW.EQI(i, MyN), 0.0#))
                wj(i) = Pap1 * MyW.SpLJ(i).R(MyN) + Pwp * (Math.Max(MyW.QpresJ(i, MyN), 0.0#) + Math.Max(MyW.EQJ(i, MyN), 0.0#))

                If (UseNetWaterPressureMethodB = False) Then
                    wi(i) += Pac * (WaterF * MyW.WpresL(i, MyN))
                    wj(i) += Papc * (WaterF * MyW.WpresL(i, MyN))
                Else
                    ' Net water is left minus right. Example: WpresL=30, WpresR=10, DR_Side=-1 and
                    ' WaterFDR=1.2 give 24. If the right were higher the value would be 0, since a
                    ' net push from the other side is not placed here. For DR_Side>0 a positive
                    ' difference is scaled by WaterFRES instead.
                    wwx = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)
                    If DR_Side <= 0 Then
                        If wwx > 0.0# Then
                            wwx *= WaterFDR
                        ElseIf wwx < 0.0# Then
                            wwx = 0.0#
                        End If
                    Else
                        If wwx < 0.0# Then
                            wwx = 0.0#
                        ElseIf wwx > 0.0# Then
                            wwx *= WaterFRES
                        End If
                    End If
                    wi(i) += Pac * wwx
                    wj(i) += Papc * wwx
                End If

            Else

                ' Here the Pa1 and Pp1 factors are swapped relative to the left side. The
                ' right-side formula uses Pp1, so below ELpass the SpRI term is multiplied by
                ' MyW.Sact, just as the left-side SpLI term is.
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        Pa1 = MyW.S
                        Pap1 = MyW.S

                        Pp1 = MyW.S
                        Ppp1 = MyW.S

                        Pac = MyW.S
                        Papc = MyW.S

                        Pws = MyW.S
                        Pwp = MyW.S
                    Case ELpass
                        Pa1 = MyW.S
                        Pap1 = MyW.Spass

                        Pp1 = MyW.S
                        Ppp1 = MyW.Sact

                        Pac = MyW.S
                        Papc = MyW.Swater

                        Pws = MyW.S
                        Pwp = MyW.Sact
                    Case Is < ELpass
                        Pa1 = MyW.Spass
                        Pap1 = MyW.Spass

                        Pp1 = MyW.Sact
                        Ppp1 = MyW.Sact

                        Pac = MyW.Swater
                        Papc = MyW.Swater

                        Pws = MyW.Sact
                        Pwp = MyW.Sact
                End Select

                ' Negative Qpres values enter as their magnitude and EQ enters as its negated
                ' positive part, so each bracket is non-negative, like the absolute SpRI term.
                wi(i) = Pws * (Math.Abs(Math.Min(MyW.QpresI(i, MyN), 0.0#)) + Math.Max(-MyW.EQI(i, MyN), 0.0#)) + Math.Abs(MyW.SpRI(i).R(MyN)) * Pp1
                wj(i) = Pwp * (Math.Abs(Math.Min(MyW.QpresJ(i, MyN), 0.0#)) + Math.Max(-MyW.EQJ(i, MyN), 0.0#)) + Math.Abs(MyW.SpRJ(i).R(MyN)) * Ppp1

                If (UseNetWaterPressureMethodB = False) Then
                    wi(i) += Pac * (WaterF * MyW.WpresR(i, MyN))
                    wj(i) += Papc * (WaterF * MyW.WpresR(i, MyN))
                Else
                    ' Mirrors the left side: right minus left, factored by WaterFDR when the
                    ' driving side is on the right (DR_Side>0) and by WaterFRES otherwise. A
                    ' negative difference gives 0.
                    wwx = MyW.WpresR(i, MyN) - MyW.WpresL(i, MyN)
                    If DR_Side > 0 Then
                        If wwx > 0.0# Then
                            wwx *= WaterFDR
                        ElseIf wwx < 0.0# Then
                            wwx = 0.0#
                        End If
                    Else
                        If wwx < 0.0# Then
                            wwx = 0.0#
                        ElseIf wwx > 0.0# Then
                            wwx *= WaterFRES
                        End If
                    End If
                    wi(i) += Pac * wwx
                    wj(i) += Papc * wwx
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Sends resisting-side placement to the total or the effective variant according to UseTotal,
    ''' passing all other arguments unchanged. FS_Toe_MULTI_GROSSMETHOD calls it with My_Side set
    ''' opposite to DR_Side.
    ''' </summary>
    Public Sub Place_SidePresRES(MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean, ByRef UseTotal As Boolean)
        If UseTotal Then
            Place_SidePresRES_TOTAL(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        Else
            Place_SidePresRES_Effective(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        End If
    End Sub

End Module
