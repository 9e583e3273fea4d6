' Computes soil-induced seismic earth pressures on both faces of a wall for one stage and stores
' them in the wall results. CALC_EQ_R_Machairas_Iskander walks the nodes from the top down to
' nBase. At each node it takes an effective seismic coefficient from KEFF_R_Machairas_Iskander, or
' from KEFF_R_SHI at some echoed sample nodes, multiplies it by the vertical stress, and
' integrates the pressures into one total thrust. EQ_DistributeTrapezoid then overwrites the
' per-node pressure arrays with a linear distribution of that thrust. EQ_PassToWall copies those
' arrays into column MyN of MyW.EQI and MyW.EQJ, with a sign set by the driving side. Calculation
' text builds up in tempECHO and, when OptRecordXML is set, in MyXML.
Option Strict Off
Option Explicit On
Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator


        Public Shared Sub EQ_DistributeTrapezoid(ByRef ST As MOD_StageClass.Stage, ByRef MyW As WallResults, ByRef iSUR As Integer, ByRef H As Double, ByRef FEQ As Double, ByRef nBase As Integer, ByRef nEXC As Integer,
                                                ByRef tempECHO As String, ByRef MySpaceS As String, ByRef EQ_I() As Double, ByRef EQ_J() As Double, ByRef MyI As ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result)
            Dim q_bot As Double
            Dim q_top As Double
            Dim i, iBASE As Integer
            ' There are two shapes, a fixed trapezoid (1.6 and 0.4 times FEQ/H) or a user
            ' percentage at the top. ST.EQ_Hexc chooses whether H ends at the last wall node or at
            ' nBase.
            If ST.EQ_UseCustomTrapezoid = False Then
                If ST.EQ_Hexc = False Then
                    iBASE = iSUR
                    ' H is measured from the surface node down to the last wall node, so it must
                    ' be nonzero for the divisions that follow.
                    H = MyW.RES.EL(iSUR) - MyW.RES.EL(MyW.Nd)
                    ' q_top is twice the average pressure. q_bot is not a pressure but a slope per
                    ' unit depth, 0.6*q_top/H. Example: FEQ=10, H=5 gives q_top=4 and q_bot=0.48.
                    q_top = 2.0# * FEQ / H
                    q_bot = 0.6 * q_top / H
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at surface EQK.top= 1.6 x Feqk x / H = " & "2" & " x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.8 * q_top, 3) & MyI.UnitS & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at bottom EQK.bot= 0.4 x Feqk x / H = " & "0.4" & " x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.4 * FEQ / H, 3) & MyI.UnitS & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid with centroid at 60% of H:")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "top", "1.6 F", "eqk", "H", "wall", Math.Round(0.8 * q_top, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "bot", "0.4 F", "eqk", "H", "wall", Math.Round(0.4 * FEQ / H, 3), MyI.UnitS & " (M-O soil Seismic pressure at top)")
                    End If
                    For i = iSUR To nBase
                        ' With FEQ=10, H=5, the top value is 0.8*4=3.2 and the value 5 below the
                        ' surface is 3.2-0.48*5=0.8, which equals 0.4*FEQ/H. The area is
                        ' 5*(3.2+0.8)/2=10=FEQ.
                        EQ_I(i) = 0.8 * q_top - q_bot * (MyW.RES.EL(iSUR) - MyW.RES.EL(i))
                        EQ_J(i) = 0.8 * q_top - q_bot * (MyW.RES.EL(iSUR) - MyW.RES.EL(i))
                    Next i
                    EQ_I(iSUR) = 0.0#
                    EQ_J(MyW.Nd) = 0.0#
                Else
                    iBASE = iSUR
                    ' In this case H stops at nBase instead of at the last wall node.
                    H = MyW.RES.EL(iBASE) - MyW.RES.EL(nBase)
                    q_top = 2 * FEQ / H
                    q_bot = 0.6 * q_top / H
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at surface EQK.top= 1.6 x Feqk x / H = " & "2" & " x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.8 * q_top, 3) & MyI.UnitS & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*     Soil seismic surcharge at bottom EQK.bot= 0.4 x Feqk x / H = " & "0.4" & " x " & Math.Round(FEQ, 3) & "/" & Math.Round(H, 3) & " = " & Math.Round(0.4 * FEQ / H, 3) & MyI.UnitS & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*     Seismic pressures below bottom set to zero. " & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid with centroid at 60% of H:")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "top", "1.6 F", "eqk", "H", "exc", Math.Round(0.8 * q_top, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "bot", "0.4 F", "eqk", "H", "exc", Math.Round(0.4 * FEQ / H, 3), MyI.UnitS & " (M-O soil Seismic pressure at top)")
                    End If
                    For i = iBASE To nBase
                        EQ_I(i) = 0.8 * q_top - q_bot * (MyW.RES.EL(iBASE) - MyW.RES.EL(i))
                        EQ_J(i) = 0.8 * q_top - q_bot * (MyW.RES.EL(iBASE) - MyW.RES.EL(i))
                    Next i
                    EQ_I(iBASE) = 0.0#

                    ' Nodes below nEXC are only cleared when nEXC lies above nBase. The J value at
                    ' nEXC is cleared too, so no segment carries load past that node.
                    If nEXC < nBase Then
                        EQ_J(nEXC) = 0.0#


                        For i = nEXC + 1 To nBase
                            EQ_I(i) = 0.0#
                            EQ_J(i) = 0.0#
                        Next i
                        EQ_I(MyW.Nd) = 0.0#
                        EQ_J(MyW.Nd) = 0.0#
                    End If
                End If
            Else
                tempECHO = tempECHO & MySpaceS & "*     User defined trapezoidal distribution for Mononobe Okabe, top percent= " & Math.Round(ST.EQ_TrapTopPercent, 2) & "%" & vbCrLf
                ' The percentage sets the top value as a fraction of 2*FEQ/H.
                Dim q_top_percent As Double = ST.EQ_TrapTopPercent
                If ST.EQ_Hexc = False Then
                    iBASE = iSUR
                    H = MyW.RES.EL(iSUR) - MyW.RES.EL(MyW.Nd)
                    'trapezoid = distributed load at user defined loading percent at the top, varying linearly to the bottom value
                    q_top = 2 * FEQ * (q_top_percent / 100) / H
                    q_bot = 0.0#
                    ' q_bot makes the area equal FEQ. Example: FEQ=10, H=5, percent 60 gives
                    ' q_top=2.4 and q_bot=4-2.4=1.6, with area 5*(2.4+1.6)/2=10. At 100 percent or
                    ' more q_bot stays 0, so the area is percent/100 times FEQ.
                    If q_top_percent < 100 Then q_bot = Math.Max((FEQ * 2 / H) - q_top, 0)
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid defined by user:")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "top", "2 " & Math.Round(q_top_percent, 3) & "% F", "eqk", "100 H", "wall", Math.Round(q_top, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_OneParameterMergeTwoParameterFraction("EQ", "bot", "- EQ", "top", "-", "2 F", "eqk", "H", "wall", Math.Round(q_bot, 3), MyI.UnitS)
                    End If

                    For i = iSUR To nBase
                        ' This is linear interpolation between q_top at the surface and q_bot at
                        ' depth H. Here q_bot is a pressure, unlike in the fixed-shape branches.
                        EQ_I(i) = q_top - (q_top - q_bot) * (MyW.RES.EL(iSUR) - MyW.RES.EL(i)) / H
                        EQ_J(i) = q_top - (q_top - q_bot) * (MyW.RES.EL(iSUR) - MyW.RES.EL(i)) / H
                    Next i
                    EQ_I(iSUR) = 0
                    EQ_J(MyW.Nd) = 0

                Else
                    iBASE = iSUR
                    H = MyW.RES.EL(iBASE) - MyW.RES.EL(nBase)
                    'trapezoid = distributed load at user defined loading percent at the top, varying linearly to the bottom value
                    q_top = 2 * FEQ * (q_top_percent / 100) / H
                    q_bot = 0.0#
                    If q_top_percent < 100 Then q_bot = Math.Max((FEQ * 2 / H) - q_top, 0)
                    tempECHO = tempECHO & MySpaceS & "*     Seismic pressures below bottom set to zero. " & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Redistribute M-O soil induced seismic pressures as an inverted trapezoid defined by user:")
                        MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_DELTA_CAP & "EQ", "top", "2 " & Math.Round(q_top_percent, 3) & "% F", "eqk", "100 H", "exc", Math.Round(q_top, 3), MyI.UnitS & " (M-O soil seismic pressure at top)")
                        MyXML.Add_OneParameterMergeTwoParameterFraction("EQ", "bot", "- EQ", "top", "-", "2 F", "eqk", "H", "exc", Math.Round(q_bot, 3), MyI.UnitS)
                    End If


                    For i = iBASE To nBase
                        ' Depth is measured from EL(iSUR), which is the same node as iBASE, since
                        ' iBASE was set to iSUR above.
                        EQ_I(i) = q_top - (q_top - q_bot) * (MyW.RES.EL(iSUR) - MyW.RES.EL(i)) / H
                        EQ_J(i) = q_top - (q_top - q_bot) * (MyW.RES.EL(iSUR) - MyW.RES.EL(i)) / H
                    Next i
                    EQ_I(iBASE) = 0.0#

                    If nEXC < nBase Then
                        EQ_J(nEXC) = 0.0#


                        For i = nEXC + 1 To nBase
                            EQ_I(i) = 0.0#
                            EQ_J(i) = 0.0#
                        Next i
                        EQ_I(MyW.Nd) = 0.0#
                        EQ_J(MyW.Nd) = 0.0#
                    End If
                End If
            End If

            ' No seismic pressure is left on nodes below nBase, whatever the branch.
            If nBase < MyW.Nd Then
                For i = nBase + 1 To MyW.Nd
                    EQ_I(i) = 0.0#
                    EQ_J(i) = 0.0#
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Copies nodes 0 to n of EQI and EQJ into column MyN of the wall's arrays. DR_SIDE 0 and
        ''' -1 copy the values as they are, and 1 negates them. Any other DR_SIDE copies nothing.
        ''' </summary>
        Public Shared Sub EQ_PassToWall(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef EQI() As Double, ByRef EQJ() As Double, ByRef ST As MOD_StageClass.Stage, ByRef n As Integer)
            Dim i As Integer

            Select Case DR_SIDE
                Case 0
                    For i = 0 To n
                        MyW.EQI(i, MyN) = EQI(i)
                        MyW.EQJ(i, MyN) = EQJ(i)
                    Next i
                Case -1
                    For i = 0 To n
                        MyW.EQI(i, MyN) = EQI(i)
                        MyW.EQJ(i, MyN) = EQJ(i)
                    Next i
                Case 1
                    For i = 0 To n
                        MyW.EQI(i, MyN) = -EQI(i)
                        MyW.EQJ(i, MyN) = -EQJ(i)
                    Next i
            End Select

            If ST.EQ_Hexc = True Then
                MyW.EQJ(n, MyN) = 0.0#

                For i = n + 1 To MyW.Nd
                    If i < MyW.Nd Then
                        MyW.EQI(i, MyN) = 0.0#
                        MyW.EQJ(i, MyN) = 0.0#
                    End If
                Next i
            End If

        End Sub

        '*** R-CANTILEVER WALL **********************SHI AND MACHAIRAS 
        Public Shared Sub CALC_EQ_R_Machairas_Iskander(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef aSUR As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result)
            ' Builds the seismic pressure for stage MyN on the face given by DR_SIDE (-1 left,
            ' otherwise right). It fills SigEQ_L and SigEQ_R node by node, sums them to TotalFeq,
            ' lets EQ_DistributeTrapezoid reshape them, clips negatives, and hands them to
            ' EQ_PassToWall.
            Dim c_eff As Double
            Dim F_eff As Double
            Dim i As Integer

            Dim MyNd As Integer = MyW.Nd
            Dim nMax As Integer = MyNd   'For looping
            ' iSUR is the stored surface node for this stage, and the redistributed profile starts
            ' there.
            Dim iSUR As Integer = MyW.RES.iSUR(MyN)
            Dim SurfaceL_Y_EL As Double = Y_SurfaceNoWalls(MyW.RES.x, ST)
            Dim SurfaceR_Y_EL As Double = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
            Dim nBase As Integer = MyW.Nd

            ' When the driving side is 1 and the right ground is lower than the left, the loaded
            ' profile starts at the node at the right surface elevation.
            If DR_SIDE = 1 Then
                If SurfaceR_Y_EL < SurfaceL_Y_EL Then
                    iSUR = MyW.Find_iAtEL(SurfaceR_Y_EL)
                    nBase = MyW.Nd
                End If
            ElseIf DR_SIDE = -1 Then
                ' When the driving side is -1 and the right ground is higher, iSUR moves to the
                ' last node.
                If SurfaceR_Y_EL > SurfaceL_Y_EL Then
                    iSUR = MyW.Nd
                    nBase = MyW.Nd
                End If
            End If

            ' The arrays cover nodes 0 to nBase, and every loop below runs to nBase inclusive.
            Dim Fraw(nBase) As Double
            Dim Seff(nBase) As Double
            Dim c(nBase) As Double
            Dim uSL(nBase) As Double
            Dim KL(nBase) As Double 'effective seismic coefficient, I side
            Dim KR(nBase) As Double 'effective seismic coefficient, J side
            Dim WT_GammaMULT(nBase) As Double
            Dim uSR(nBase) As Double
            Dim uw(nBase) As Double
            Dim zi(nBase) As Double
            Dim KSEL(nBase) As Double
            Dim SigW(nBase) As Double
            Dim EQ_L(nBase) As Double
            Dim EQ_R(nBase) As Double
            Dim SigEQ_L(MyW.Nd) As Double
            Dim SigEQ_R(MyW.Nd) As Double
            Dim WP(nBase) As Double

            Dim SV As Double
            Dim KAE_X As Double      'Coefficient of horizontal inertial loads = Kax
            Dim KAE_Y As Double      ' vertical PGA coefficient
            Dim PGA As Double
            Dim SoilIndexBASEL As Integer
            Dim dEL As Double
            Dim TotalFeq As Double
            Dim H As Double
            Dim isVALID As Boolean
            Dim dw1 As Double
            Dim TempSur As Double
            Dim upperGWT As Double
            Dim lowerGWT As Double

            'top - solve for highest elevation of water table
            ST.GetLeftRightWaterElev(upperGWT, lowerGWT, MyW)

            'Assign parameters
            KAE_X = Math.Abs(ST.EQ_ax)                                'Coefficient of horizontal inertial loads = Kax
            ' The horizontal coefficient is taken as a magnitude, so the sign of ST.EQ_ax has no
            ' effect. The vertical coefficient keeps its sign and enters as (1 - aY).
            KAE_Y = ST.EQ_az
            PGA = KAE_X / (1 - KAE_Y)   'Peak ground acceleration

            Dim DownSlopeEQ_FsolidMult As Double = 1.0#
            Dim Keff_mult As Double = 1.0#

            ''' Main program loop
            If DR_SIDE = -1 Then
                TempSur = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

                If TempSur < upperGWT Then   'the surface point is lower than the water table
                    dw1 = (upperGWT - TempSur) * GWT.g * MyI.ConvG
                End If

                ' Each node is visited once, so a KL or KR entry that is skipped keeps its initial
                ' zero.
                For i = 0 To nBase ' this goes down to and must include the base (nBase is below base for Exca)
                    SV = MyW.SvL(i, MyN)
                    c_eff = MyW.SpLI(i).c(MyN) * Keff_mult
                    F_eff = MyW.SpLI(i).Fr(MyN) * DownSlopeEQ_FsolidMult

                    ' The coefficient is only evaluated where the vertical stress is positive.
                    ' Elsewhere SigEQ is SV times zero, which is 0.
                    If SV > 0.0# Then

                        KL(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))

                        ' A sample calculation is echoed whenever the I-side soil index differs
                        ' from the last echoed one, and always at nBase. The coefficient is
                        ' recomputed with the same inputs, so KL(i) does not change.
                        If MyW.SpLI(i).SoilIndex(MyN) <> SoilIndexBASEL Or i = nBase Then
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(i), 3) & vbCrLf
                            KL(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))
                            SigEQ_L(i) = SV * KL(i)

                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= Sv.eff x Keffective = " & Math.Round(SigEQ_L(i), 3) & " " & MyI.UnitS & vbCrLf & vbCrLf


                            SoilIndexBASEL = MyW.SpLI(i).SoilIndex(MyN)
                        End If
                    End If

                    ' This runs for every node, so nodes without an echo still get SV*KL(i).
                    SigEQ_L(i) = SV * KL(i)


                    ' The J side uses the same SV from MyW.SvL but its own soil strength from
                    ' SpLJ. SoilIndexBASEL is shared by both sides, so a J-side echo can suppress
                    ' the next I-side one.
                    c_eff = MyW.SpLJ(i).c(MyN) * Keff_mult
                    F_eff = MyW.SpLJ(i).Fr(MyN) * DownSlopeEQ_FsolidMult

                    If SV > 0.0# Then
                        KR(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))
                        If MyW.SpLJ(i).SoilIndex(MyN) <> SoilIndexBASEL Then
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(i), 3) & vbCrLf

                            KR(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))
                            SigEQ_R(i) = SV * KR(i)

                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= Sv.eff x Keffective = " & Math.Round(SigEQ_R(i), 3) & " " & MyI.UnitS & vbCrLf & vbCrLf

                            SoilIndexBASEL = MyW.SpLJ(i).SoilIndex(MyN)

                        End If
                    End If

                    SigEQ_R(i) = SV * KR(i)

                Next i

                For i = 0 To nBase
                    WP(i) = Math.Abs(MyW.WpresL(i, MyN)) * WT_GammaMULT(i)
                Next i
            Else
                ' For the right face, the ground level at the right edge of the wall is checked
                ' against the lower water elevation.
                TempSur = Y_SurfaceNoWalls(MyW.x() + MyW.RES.W, ST)

                If TempSur < lowerGWT Then   'the surface point is lower than the water table
                    ' The water height above a submerged ground surface, times GWT.g and
                    ' MyI.ConvG, becomes dw1, which is subtracted from every SvTR value below.
                    dw1 = (lowerGWT - TempSur) * GWT.g * MyI.ConvG
                End If

                ' Starting at -1 makes the first node with positive stress always produce a sample
                ' calculation.
                SoilIndexBASEL = -1

                For i = 0 To nBase ' this goes down to and must include the base (nBase is below base for Exca)
                    SV = MyW.SvTR(i, MyN) - dw1
                    c_eff = MyW.SpRI(i).c(MyN) * Keff_mult
                    F_eff = MyW.SpRI(i).Fr(MyN) * DownSlopeEQ_FsolidMult

                    If SV > 0.0# Then

                        KL(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))

                        If MyW.SpRI(i).SoilIndex(MyN) <> SoilIndexBASEL Or i = nBase Then
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(i), 3) & vbCrLf
                            ' At I-side sample nodes the coefficient comes from KEFF_R_SHI, which
                            ' also writes its own echo text. That result replaces the one from the
                            ' line above and is the one used for SigEQ_L.
                            KL(i) = KEFF_R_SHI(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, tempECHO, MySpaceS, MyI)
                            SigEQ_L(i) = SV * KL(i)

                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= Sv.eff x Keffective = " & Math.Round(SigEQ_L(i), 3) & " " & MyI.UnitS & vbCrLf & vbCrLf

                            SoilIndexBASEL = MyW.SpRI(i).SoilIndex(MyN)
                        End If
                    End If

                    SigEQ_L(i) = SV * KL(i)


                    c_eff = MyW.SpRJ(i).c(MyN) * Keff_mult
                    F_eff = MyW.SpRJ(i).Fr(MyN) * DownSlopeEQ_FsolidMult

                    If SV > 0.0# Then
                        KR(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))
                        If MyW.SpRJ(i).SoilIndex(MyN) <> SoilIndexBASEL Then
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(i), 3) & vbCrLf

                            KR(i) = KEFF_R_Machairas_Iskander(F_eff, c_eff, KAE_X, KAE_Y, SV, isVALID, aSUR, MyW.BL(i))
                            SigEQ_R(i) = SV * KR(i)

                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= Sv.eff x Keffective  = " & Math.Round(SigEQ_R(i), 3) & " " & MyI.UnitS & vbCrLf

                            SoilIndexBASEL = MyW.SpRJ(i).SoilIndex(MyN)

                        End If
                    End If

                    SigEQ_R(i) = SV * KR(i)

                Next i

                For i = 0 To nBase
                    WP(i) = Math.Abs(MyW.WpresR(i, MyN)) * WT_GammaMULT(i)
                Next i
            End If

            'Sum of total seismic thrust along the wall
            For i = 0 To nBase - 1

                ' Each segment is integrated by the trapezoid rule using SigEQ_R at its top node
                ' and SigEQ_L at its bottom node. A negative sum counts as zero. Example: dEL=2,
                ' SigEQ_R(i)=3, SigEQ_L(i+1)=5 adds 2*8/2=8.
                dEL = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                TotalFeq = TotalFeq + (dEL * Math.Max(SigEQ_R(i) + SigEQ_L(i + 1), 0.0#) / 2.0#)

            Next i

            tempECHO = tempECHO & MySpaceS & "*     TOTAL HORIZONTAL SEISMIC THRUST DUE TO SOIL Feqk= " & Math.Round(TotalFeq, 3) & MyI.UnitWL & vbCrLf
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("F", "eqk", Math.Round(TotalFeq, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL & "(total soil seismic thrust)")
            End If

            'Redistribute the total seismic thrust as a trapezoidal diagram
            EQ_DistributeTrapezoid(ST, MyW, iSUR, H, TotalFeq, nBase, nMax, tempECHO, MySpaceS, SigEQ_L, SigEQ_R, MyI, OptRecordXML, MyXML)
            ' H was set by EQ_DistributeTrapezoid through its ByRef parameter. SigEQ_L and SigEQ_R
            ' now hold the redistributed profile, not the pressures computed per node.
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("H", "", Math.Round(H, 3), MyI.UnitL)
            End If

            Dim iSURR As Integer
            Dim d_Feqk As Double
            Dim d_X As Double
            Dim HwallL As Double
            Dim H_top As Double
            Dim GWT_top As Double
            Dim Surface_Y As Double
            Dim y_top As Double

            d_Feqk = 1.0#

            If DR_SIDE = -1 Then 'wall face on the left
                Surface_Y = Y_SurfaceNoWalls(MyW.RES.x, ST)
                iSURR = MyW.Nd
                GWT_top = upperGWT
                HwallL = MyW.RES.Top - MyW.RES.L
                y_top = HwallL

            ElseIf DR_SIDE = 1 Then
                Surface_Y = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                iSURR = MyW.Nd
                GWT_top = lowerGWT
                HwallL = MyW.RES.Top - MyW.RES.L
                y_top = HwallL
            End If

            nMax = MyW.Nd
            H_top = Math.Max(GWT_top - Surface_Y, 0.0#)
            d_X = Math.Max(y_top - HwallL, 0.0#)


            For i = 0 To nBase ' this goes down to and must include the base (nBase is below base for Exca)
                ' EQ_L and EQ_R start at zero, so this copies the redistributed pressures and
                ' clips any negative value to 0.
                EQ_L(i) = Math.Max(SigEQ_L(i) + EQ_L(i), 0.0#)
                EQ_R(i) = Math.Max(SigEQ_R(i) + EQ_R(i), 0.0#)

            Next i

            ' The sign for the driving side and the Hexc clearing are applied during the copy into
            ' the wall results.
            EQ_PassToWall(MyW, MyN, DR_SIDE, EQ_L, EQ_R, ST, nBase)

        End Sub

        ''' <summary>
        ''' Returns only the seismic part of an active pressure coefficient. A plane-wedge seismic
        ''' coefficient K_eff is found first. The static Coulomb active pressure at stress GZ1 is
        ''' then subtracted, and the result is divided back by GZ1. F, aSUR and aWALL go straight
        ''' into Math trig functions, so they are in radians.
        ''' </summary>
        Public Shared Function KEFF_R_Machairas_Iskander(ByRef F As Double, ByRef C As Double, ByRef aX As Double, ByRef aY As Double, ByRef GZ1 As Double, ByRef isVALID As Boolean,
                                                              ByRef aSUR As Double, ByRef aWALL As Double) As Double


            Dim K_eff As Double 'Effective seismic coefficient for a plane failure surface
            Dim Gamma_A As Double 'Seismic inertia angle
            Dim Delta As Double 'Inclination of the failure surface
            Dim KA_coulomb As Double
            Dim Delta_K As Double
            Dim Numer As Double 'used in KEFF term expression
            Dim Denom As Double 'used in KEFF term expression
            Dim GWall As Double
            Dim TempKEFF As Double
            Dim Temp3 As Double
            Dim T1 As Double


            ' GWall is the complement of aWALL, measured from the other axis.
            GWall = Math.PI / 2 - aWALL
            isVALID = False


            Try
                ' Gamma_A is the angle of the resultant of the horizontal and vertical seismic
                ' coefficients. Example: aX=0.2, aY=0 gives atan(0.2), about 0.197 rad.
                Gamma_A = Math.Atan(aX / (1 - aY))



                'Equation 12
                T1 = (GZ1 * Math.Cos(aSUR) * Math.Cos(aSUR + Gamma_A) * (1 - aY) / Math.Cos(Gamma_A)) + (C * Math.Cos(F) * Math.Sin(F))

                'Equation 13
                Temp3 = ((GZ1 * Math.Cos(aSUR) * (1 - aY)) ^ 2) * ((Math.Cos(aSUR + Gamma_A) ^ 2) - (Math.Cos(F) ^ 2)) / (Math.Cos(Gamma_A) ^ 2) + ((C * Math.Cos(F)) ^ 2) + (2 * C * GZ1 * Math.Cos(F) * Math.Sin(F) * Math.Cos(aSUR) * Math.Cos(aSUR + Gamma_A) * (1 - aY)) / Math.Cos(Gamma_A)
                ' If the expression under the root is negative, Math.Sqrt returns NaN rather than
                ' throwing. NaN then flows through Delta_K, Delta and K_eff.
                Temp3 = Math.Sqrt(Temp3)


                ' Delta_K combines the stress term T1 and the root. It feeds both the
                ' failure-plane angle and K_eff.
                Delta_K = (T1 - Temp3) / (Math.Cos(F) ^ 2) 'Equation 11

                'Equation 14
                Numer = (2 * Math.Cos(Gamma_A) * Math.Cos(aSUR + Gamma_A) * Delta_K / (Math.Cos(aSUR) * (1 - aY) * GZ1) - 1) * Math.Sin(2 * (aSUR - GWall)) + Math.Sin(2 * (Gamma_A + GWall))


                'Equation 15 
                Denom = (2 * Math.Cos(Gamma_A) * Math.Cos(aSUR + Gamma_A) * Delta_K / (Math.Cos(aSUR) * (1 - aY) * GZ1) - 1) * (Math.Cos(aSUR - GWall) ^ 2) + (Math.Sin(Gamma_A + GWall) ^ 2)

                ' The failure-plane inclination comes from the ratio Numer/(2*Denom). Math.Atan
                ' keeps it within plus or minus pi/2, and a zero Denom gives plus or minus
                ' infinity, so the angle is plus or minus pi/2.
                Delta = Math.Atan(Numer / (2 * Denom))


                'Equation 9
                K_eff = Math.Cos(aSUR) * (1 - aY) * ((Math.Sin(Gamma_A + GWall) ^ 2) - (Math.Cos(aSUR - GWall) ^ 2)) / (Math.Cos(Delta) * Math.Cos(aSUR + Gamma_A) * Math.Cos(Gamma_A)) + 2 * Delta_K * (Math.Cos(aSUR - GWall) ^ 2) / (GZ1 * Math.Cos(Delta))
                ' Projecting with cos(Delta + GWall) turns the wedge result into the coefficient
                ' used for the wall pressure.
                K_eff = K_eff * Math.Cos(Delta + GWall)


                ' A negative K_eff returns 0 at once and skips the Coulomb subtraction.
                If K_eff < 0 Then
                    KEFF_R_Machairas_Iskander = 0
                    GoTo EnDing
                End If

                ' A NaN K_eff is not caught by the negative test, so it is set to 0 here. The
                ' subtraction below then gives a non-positive value, so the function returns 0.
                If Double.IsNaN(K_eff) Then
                    K_eff = 0
                End If


                'equation 18- coulomb

                KA_coulomb = Coulomb_Ka(F, aWALL, aSUR, Delta, True, True)

                'Equation 19
                Dim AE_min As Double = Math.Max(GZ1 * KA_coulomb - (2 * C * Math.Sqrt(KA_coulomb)), 0.0#)

                'equation 20

                TempKEFF = (K_eff * GZ1 - AE_min) / GZ1

                ' Example: GZ1=100, K_eff=0.4, Ka=0.3, C=0 gives AE_min=30 and (40-30)/100=0.1.
                ' With C=5, AE_min=30-10*0.548=24.52 and the result is about 0.155. The static
                ' minimum is never negative, and the result is clipped at 0.
                TempKEFF = Math.Max(TempKEFF, 0.0#)


            Catch ex As Exception

            End Try

            ' Any exception is swallowed, and TempKEFF is returned with whatever value it held,
            ' which is 0 if the failure came before it was assigned.
            KEFF_R_Machairas_Iskander = TempKEFF
EnDing:

        End Function


    End Class

End Module
