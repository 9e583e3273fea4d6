' Fills a wall's per-node seismic pressure arrays EQI and EQJ for stage MyN, with one routine per
' method. The methods are Richards-Shi coefficients integrated and then spread as a trapezoid, a
' semirigid rectangle built from the bottom vertical stress, a user line between two elevations,
' and a custom polyline of points. Each node carries two values, EQI and EQJ, so a diagram can
' jump at a node, and several routines zero one of them at an end of the loaded range so the
' diagram steps from or to zero. Results are stored with sign -DR_SIDE, so DR_SIDE -1 gives
' positive values and +1 gives negative ones. Height differences and early loop exits take RES.EL
' to fall as the node index rises.
Imports System
Imports System.Math
Imports DeepEx


Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator

        'RESULTANT SEISMIC PRESSURES - RICHARDS & SHI (SAME LIMITS AS Mononobe-Okabe)
        '-----------------------------------
        Public Shared Sub CALC_EQ_R_SHI(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef tempECHO As String, ByRef MySpaceS As String)
            ' MyW        Current wall
            'INPUT:     Svt =         total vertical stress (point i and j)
            'INPUT:     Fr =          friction angle for particular soil
            'OUTPUT:    EQI =         horizontal component of seismic force for
            '                         total or effective stress analysis
            'INPUT:     c =           cohesive stress for particular soil
            'INPUT:     az =          vertical seismic coefficient az*gravity
            'INPUT:     ax =          horizontal seismic coefficient
            '-----------------------------------

            Dim GeoCrit As Boolean
            Dim dH As Double
            Dim oldsoil As Integer
            Dim Sum_Thrust As Double
            Dim V As Integer
            Dim I As Integer
            ' The wall is walked by node index 0 to NdW, taken from RES.Nd, and the working arrays
            ' are sized to it, while SvtEQi and SvtEQj are sized to MyW.Nd.
            Dim NdW As Integer = MyW.Nd
            Dim El_WallBottom As Integer = MyW.RES.Nd
            NdW = El_WallBottom
            Dim El_ExcNoWalls As Integer
            Dim Y_SoilTop As Double = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, ST)
            ' Node index at the soil surface without walls at the wall's x, clamped so a negative
            ' index becomes 0; it is the top of the redistributed diagram further down.
            El_ExcNoWalls = MyW.Find_iAtEL(Y_SoilTop)
            El_ExcNoWalls = Math.Max(El_ExcNoWalls, 0)
            El_WallBottom = MyW.RES.Nd
            NdW = El_WallBottom

            Dim kmus_a(NdW) As Double
            Dim kmus_j(NdW) As Double
            Dim kmus_i(NdW) As Double
            Dim Fr As Double
            Dim c As Double
            Dim SvT_TEMP As Double
            Dim M As Double
            Dim N As Double
            Dim Ax As Double
            Dim Az As Double
            Dim EQI_DIS(NdW) As Double
            Dim EQJ_DIS(NdW) As Double
            Dim SvtEQi(MyW.Nd) As Double    'seismic pressures at i points
            Dim SvtEQj(MyW.Nd) As Double    'seismic pressures at j points
            Dim WpEQi(NdW) As Double
            Dim Sdum As String
            Dim EQI_xc As Double
            Dim i2 As Double
            Dim U As Double
            Dim dHeq As Double
            Dim axRS As Double
            Dim Y_SoilTopWithoutWalls As Double
            ' Y_water is read at the left face x and the right face x + W, and each side compares
            ' its own value with the soil surface on that face.
            Dim WaterPressL As Double = Y_water(MyN, ST.Water, MyW.RES.x, MyW.RES.x)
            Dim WaterPressR As Double = Y_water(MyN, ST.Water, MyW.RES.x + MyW.RES.W, MyW.RES.x + MyW.RES.W)

            Ax = Abs(ST.EQ_ax)
            Az = ST.EQ_az
            ' The horizontal coefficient over the vertical factor is compared with Fr at every
            ' node as the admissibility check; for example, Ax 0.3 and Az 0.1 give 0.333.
            axRS = Ax / (1 - Az)
            ' M and N scale friction and cohesion; at 1 the soil values pass through unchanged.
            M = 1
            N = 1
            '-------------------------------------------------
            If DR_SIDE = -1 Then
                'PESO UNITARIO DE LA FLOTACION
                Y_SoilTopWithoutWalls = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, ST)
                ' dH is the weight of water standing above the soil surface and is taken off the
                ' total vertical stress; for example, water level 12, surface 10, g 10 and ConvG 1
                ' give dH 20.
                If Y_SoilTopWithoutWalls < WaterPressL Then
                    dH = (WaterPressL - Y_SoilTopWithoutWalls) * GWT.g * MyI.ConvG
                End If

                '------------------------------------------------------------------------------
                'soil at the left
                For I = 0 To NdW
                    SvT_TEMP = MyW.SvTL(I, MyN) - dH
                    c = MyW.SpLI(I).c(MyN) * N
                    Fr = MyW.SpLI(I).Fr(MyN) * M
                    ' Nodes with no positive stress get no coefficient, so their kmus_a stays 0
                    ' and their pressure comes out as zero.
                    If SvT_TEMP > 0 Then
                        ' The silent call gives the coefficient at every node, and the echoing
                        ' call below repeats it only where the soil index changes or at the last
                        ' node, so tempECHO gets one sample per layer plus one at the bottom.
                        kmus_a(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit)
                        If MyW.SpLI(I).SoilIndex(MyN) <> oldsoil Or I = NdW Then
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(I), 3) & vbNewLine
                            kmus_a(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit, tempECHO, MySpaceS, MyI)
                            SvtEQi(I) = SvT_TEMP * kmus_a(I) * (1 - Az)
                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= SVtotal x Keffective * (1-Az) = " & Math.Round(SvtEQi(I), 3) & " " & MyI.UnitS & vbNewLine & vbNewLine
                            oldsoil = MyW.SpLI(I).SoilIndex(MyN)
                        End If
                    End If
                    ' Pressure is SvT_TEMP times Keff times (1 - Az); for example, 100 x 0.25 x
                    ' 0.9 = 22.5. It is recomputed here so nodes without a sample echo still get a
                    ' value.
                    SvtEQi(I) = SvT_TEMP * kmus_a(I) * (1 - Az)
                    ' GeoCrit is set here from axRS versus Fr regardless of what it held before,
                    ' and an inadmissible node aborts only when it carries positive stress.
                    If axRS < Fr Then GeoCrit = True Else GeoCrit = False
                    If GeoCrit = False And SvT_TEMP > 0 Then
                        Sdum = "Accelerations are outside permissible limits for" & vbNewLine
                        Sdum &= "Richards-Shi 1994 Method (same criteria as Mononobe-Okabe)" & vbNewLine
                        Sdum &= "Seismic calculation will be aborted."
                        ' The jump skips the thrust and fill steps, so EQI_DIS and EQJ_DIS are
                        ' still all zero and zero pressures are stored for the whole wall.
                        MsgBox(Sdum, MsgBoxStyle.OkOnly, MyProgName & ": SEISMIC PRESSURES ERROR")
                        Sdum = "* " & Sdum.Replace(vbNewLine, vbNewLine & MySpaceS & "* ")
                        tempECHO = tempECHO & Sdum & vbNewLine
                        'note  seismovar_ax=(g=0,goto 480)
                        GoTo EQ_PRESSURES
                    End If
                    ' The j point of the same node uses the SpLJ soil with the same reduced
                    ' stress, so a layer boundary at a node can give different i and j pressures.
                    c = MyW.SpLJ(I).c(MyN) * N
                    Fr = MyW.SpLJ(I).Fr(MyN) * M
                    If SvT_TEMP > 0 Then
                        kmus_j(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit)
                        ' oldsoil is shared with the i side, so a j sample is echoed only when the
                        ' j soil differs from the last soil echoed, and no extra echo is made at
                        ' the last node.
                        If MyW.SpLJ(I).SoilIndex(MyN) <> oldsoil Then
                            'questo desdice desdice la precedente
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(I), 3) & vbNewLine
                            kmus_j(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit, tempECHO, MySpaceS, MyI)
                            SvtEQj(I) = SvT_TEMP * kmus_j(I) * (1 - Az)
                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= SVtotal x Keffective * (1-Az) = " & Math.Round(SvtEQj(I), 3) & " " & MyI.UnitS & vbNewLine & vbNewLine
                            oldsoil = MyW.SpLJ(I).SoilIndex(MyN)
                        End If
                    End If
                    SvtEQj(I) = SvT_TEMP * kmus_j(I) * (1 - Az)
                    If axRS < Fr Then GeoCrit = True Else GeoCrit = False
                    If GeoCrit = False And SvT_TEMP > 0 Then
                        Sdum = "Accelerations are outside permissible limits for" & vbNewLine
                        Sdum &= "Richards-Shi 1994 Method (same criteria as Mononobe-Okabe)" & vbNewLine
                        Sdum &= "Seismic calculation will be aborted."
                        MsgBox(Sdum, MsgBoxStyle.OkOnly, MyProgName & ": SEISMIC PRESSURES ERROR")
                        Sdum = "* " & Sdum.Replace(vbNewLine, vbNewLine & MySpaceS & "* ")
                        tempECHO = tempECHO & Sdum & vbNewLine
                        'note  seismovar_ax=(g=0,goto 480)
                        GoTo EQ_PRESSURES
                    End If
                    ' kmus_i holds Ax at each node and scales the water pressures below.
                    kmus_i(I) = Ax
                Next I

                '------------------------------------------------------------------------------
                'WpresL
                For I = 0 To NdW
                    ' WpEQi is the water pressure magnitude at each node times Ax.
                    WpEQi(I) = Math.Abs(MyW.WpresL(I, MyN)) * kmus_i(I)
                Next I

            Else
                'RIGHT SIDE  SUELO POR ADENTRO
                'WALL BEHIND EXCAVATION
                Y_SoilTopWithoutWalls = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                If Y_SoilTopWithoutWalls < WaterPressR Then dH = (WaterPressR - Y_SoilTopWithoutWalls) * GWT.g * MyI.ConvG
                ' Starting at -1 makes the first right-side node with positive stress echo a
                ' sample for any non-negative soil index.
                oldsoil = -1

                '------------------------------------------------------------------------------
                'soil at the right
                For I = 0 To NdW
                    ' As on the left, dH is taken off the total vertical stress before Keff is found.
                    ' dH stays 0 when the soil surface is at or above the water level.
                    SvT_TEMP = MyW.SvTR(I, MyN) - dH
                    c = MyW.SpRI(I).c(MyN) * N
                    Fr = MyW.SpRI(I).Fr(MyN) * M
                    If SvT_TEMP > 0 Then
                        kmus_a(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit) 'use mu value
                        If MyW.SpRI(I).SoilIndex(MyN) <> oldsoil Or I = NdW Then
                            'questo desdice desdice la precedente
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(I), 3) & vbNewLine
                            kmus_a(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit, tempECHO, MySpaceS, MyI)
                            SvtEQi(I) = SvT_TEMP * kmus_a(I) * (1 - Az)
                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= SVtotal x Keffective * (1-Az) = " & Math.Round(SvtEQi(I), 3) & " " & MyI.UnitS & vbNewLine & vbNewLine
                            oldsoil = MyW.SpRI(I).SoilIndex(MyN)
                        End If
                    End If
                    SvtEQi(I) = SvT_TEMP * kmus_a(I) * (1 - Az)
                    If axRS < Fr Then GeoCrit = True Else GeoCrit = False
                    If GeoCrit = False And SvT_TEMP > 0 Then
                        Sdum = "Accelerations are outside permissible limits for" & vbNewLine
                        Sdum &= "Richards-Shi 1994 Method (same criteria as Mononobe-Okabe)" & vbNewLine
                        Sdum &= "Seismic calculation will be aborted."
                        MsgBox(Sdum, MsgBoxStyle.OkOnly, MyProgName & ": SEISMIC PRESSURES ERROR")
                        GoTo EQ_PRESSURES
                    End If
                    c = MyW.SpRJ(I).c(MyN) * N
                    Fr = MyW.SpRJ(I).Fr(MyN) * M
                    If SvT_TEMP > 0 Then
                        kmus_j(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit)
                        If MyW.SpRJ(I).SoilIndex(MyN) <> oldsoil Then
                            'questo desdice desdice la precedente
                            tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(I), 3) & vbNewLine
                            kmus_j(I) = KEFF_R_SHI(Fr, c, Ax, Az, SvT_TEMP, GeoCrit, tempECHO, MySpaceS, MyI)
                            SvtEQj(I) = SvT_TEMP * kmus_j(I) * (1 - Az)
                            tempECHO = tempECHO & MySpaceS & "*    Seismic pressure: EQ= SVtotal x Keffective * (1-Az) = " & Math.Round(SvtEQj(I), 3) & " " & MyI.UnitS & vbNewLine
                            oldsoil = MyW.SpRJ(I).SoilIndex(MyN)
                        End If
                    End If
                    SvtEQj(I) = SvT_TEMP * kmus_j(I) * (1 - Az)
                    If axRS < Fr Then GeoCrit = True Else GeoCrit = False
                    If GeoCrit = False And SvT_TEMP > 0 Then
                        Sdum = "Accelerations are outside permissible limits for" & vbNewLine
                        Sdum &= "Richards-Shi 1994 Method (same criteria as Mononobe-Okabe)" & vbNewLine
                        Sdum &= "Seismic calculation will be aborted."
                        MsgBox(Sdum, MsgBoxStyle.OkOnly, MyProgName & ": SEISMIC PRESSURES ERROR")
                        GoTo EQ_PRESSURES
                    End If
                    kmus_i(I) = Ax
                Next I

                'WpresR
                For I = 0 To NdW
                    WpEQi(I) = Math.Abs(MyW.WpresR(I, MyN)) * kmus_i(I)
                Next I
            End If

            'Thrust
            For I = 0 To NdW - 1
                U = MyW.RES.EL(I) - MyW.RES.EL(I + 1)
                Sum_Thrust += U * Math.Max(SvtEQi(I + 1) + SvtEQj(I), 0) / 2
            Next I


            '-------------------------------------------
            If ST.EQ_Hexc = False Then
                ' The thrust is spread over dHeq as a trapezoid from 0.8 x EQI_xc at the surface
                ' down to 0.2 x EQI_xc at the bottom, whose area equals Sum_Thrust. For example,
                ' Sum_Thrust 60 and dHeq 10 give EQI_xc 12, i2 0.72, top 9.6, bottom 2.4, and area
                ' (9.6 + 2.4) / 2 x 10 = 60. Nodes above El_ExcNoWalls keep their per-node values
                ' from the loops.
                dHeq = MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(MyW.Nd)
                EQI_xc = 2 * Sum_Thrust / dHeq
                i2 = 0.6 * EQI_xc / dHeq
                'LINES BELOW CONFRONT WITH RECOMMENDATIONS
                For I = El_ExcNoWalls To MyW.Nd
                    SvtEQi(I) = 0.8 * EQI_xc - i2 * (MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(I))
                    SvtEQj(I) = 0.8 * EQI_xc - i2 * (MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(I))
                Next
                ' Zeroing i at the surface node and j at the bottom node makes the diagram step up
                ' from zero and back down to zero.
                SvtEQi(El_ExcNoWalls) = 0
                SvtEQj(MyW.Nd) = 0
            Else
                ' With EQ_Hexc set, the same trapezoid runs down to NdW, the wall bottom taken
                ' from RES.Nd.
                dHeq = MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(NdW)
                EQI_xc = 2 * Sum_Thrust / dHeq
                i2 = 0.6 * EQI_xc / dHeq
                For I = El_ExcNoWalls To NdW
                    SvtEQi(I) = 0.8 * EQI_xc - i2 * (MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(I))
                    SvtEQj(I) = 0.8 * EQI_xc - i2 * (MyW.RES.EL(El_ExcNoWalls) - MyW.RES.EL(I))
                Next
                '
                If El_WallBottom < NdW Then
                    SvtEQj(El_ExcNoWalls) = 0
                    For I = El_WallBottom + 1 To NdW
                        SvtEQi(I) = 0
                        SvtEQj(I) = 0
                    Next
                    SvtEQi(MyW.Nd) = 0
                    SvtEQj(MyW.Nd) = 0
                End If
            End If

            V = Math.Max(V, 0)
            EQI_DIS(V) = 0
            For I = 0 To NdW
                ' EQI_DIS and EQJ_DIS start at zero, so this copies the pressures with negatives
                ' clipped to 0.
                EQI_DIS(I) = Math.Max(SvtEQi(I) + EQI_DIS(I), 0)
                EQJ_DIS(I) = Math.Max(SvtEQj(I) + EQJ_DIS(I), 0)
            Next I

' This is reached after the fill above or straight from an inadmissible node; only DR_SIDE -1 and
' 1 write results.
EQ_PRESSURES:
            'EQ PRESSURES
            Select Case DR_SIDE
                Case -1
                    For I = 0 To NdW
                        MyW.EQI(I, MyN) = EQI_DIS(I)
                        MyW.EQJ(I, MyN) = EQJ_DIS(I)
                    Next I
                Case 1
                    For I = 0 To NdW
                        MyW.EQI(I, MyN) = -EQI_DIS(I)
                        MyW.EQJ(I, MyN) = -EQJ_DIS(I)
                    Next I
            End Select
            ' With EQ_Hexc set, j at NdW is zeroed and any nodes past NdW up to MyW.Nd are
            ' cleared.
            If ST.EQ_Hexc = True Then
                MyW.EQJ(NdW, MyN) = 0
                For I = NdW + 1 To MyW.Nd
                    If I <= MyW.Nd Then
                        MyW.EQI(I, MyN) = 0
                        MyW.EQJ(I, MyN) = 0
                    End If
                Next I
            End If

        End Sub


        'CALC_EQ- CALCULATES SEISMIC PRESSURES (Lo 2010)
        '-----------------------------------
        Public Shared Sub Seismic_SEMIRIGID(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result)

            'INPUT/OUTPUT:    EQI =            horizontal component of seismic force for
            'total stress analysis
            'OUTPUT:     EQJ =            horizontal component of seismic force for
            'effective stress analysis
            'INPUT:      ax=(g)           horizontal seismic coefficient
            'INPUT:      az   =           vertical seismic coefficient az*gravity
            'INPUT --- DR_Side = +1,-1
            '   "RIGHT"  =          directionality of the wall 1 is wall is to right of excavation
            '                                                     -1 if wall is on left of excavation

            Dim i As Integer
            Dim Y_Wsur_top_El As Double
            Dim Y_Wsur_bot_El As Double
            Dim n As Integer
            Dim Hdes As Double

            ' Applies a rectangular pressure, equal to the total vertical stress at the bottom
            ' node times (1 - az) times ax times EQ_B, from a top index down to n, which stays
            ' MyW.Nd throughout.
            Dim H As Double
            n = MyW.Nd
            ' Hdes is only used to label the bottom elevation in the XML record.
            Hdes = MyW.RES.Top - MyW.RES.L
            n = MyW.Nd

            'ELEVATION OF SEISMIC ANALYSIS
            If ST.EQ_Hexc = True Then
                n = MyW.Nd
                tempECHO = tempECHO & MySpaceS & "* Seismic pressures are added only from top to excavation elevation" & vbNewLine
            Else
                tempECHO = tempECHO & MySpaceS & "* Seismic pressures are added from top to bottom of wall." & vbNewLine
            End If
            If OptRecordXML = True Then
                If ST.EQ_Hexc = True Then
                    MyXML.Add_SimpleText("Seismic pressures are added only from top to excavation subgrade:")
                Else
                    MyXML.Add_SimpleEqual("Seismic pressures are added from top to bottom of wall at El", "bot", Math.Round(Hdes, 3), MyI.UnitL)
                End If
            End If

            Dim stressC() As Double
            ReDim stressC(n)
            ' The surface elevations without walls at the left face x and the right face x + W
            ' decide the loaded height on each side.
            Y_Wsur_top_El = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, ST)
            Y_Wsur_bot_El = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)

            '------------------------------------------------------------------------------
            'Assigns total vertical stress
            n = MyW.Nd
            Dim ELtop_dum_index As Integer
            Dim SH_EQ As Double
            Dim W_EQtot_bot As Double

            ' Any exception in the block is caught and dropped, so EQI and EQJ keep whatever was
            ' written before it.
            Try
                ' The top of the rectangle starts at the surface node iSUR for this stage.
                ELtop_dum_index = MyW.RES.iSUR(MyN)

                Select Case DR_SIDE
                    Case Is = -1
                        ' For a left wall the stress comes from the left column; if the right
                        ' surface is higher, the top index becomes Nd, H becomes 0 and no pressure
                        ' is applied.
                        SH_EQ = MyW.SvTL(n, MyN)
                        If Y_Wsur_bot_El > Y_Wsur_top_El Then 'Duro constraint 999999999999
                            ELtop_dum_index = MyW.Nd
                            n = MyW.Nd
                        End If
                        tempECHO = tempECHO & MySpaceS & "* Surface elevation (left) ELtop = " & Y_Wsur_top_El & ", bottom (right) Elbot= " & Y_Wsur_bot_El & vbNewLine
                    Case Is = 1
                        ' For a right wall the stress comes from the right column; if the right
                        ' surface is lower than the left, the top moves to the node at the right
                        ' surface elevation.
                        SH_EQ = MyW.SvTR(n, MyN)
                        If Y_Wsur_bot_El < Y_Wsur_top_El Then 'Duro constraint 999999999999
                            ELtop_dum_index = MyW.Find_iAtEL(Y_Wsur_bot_El)
                            n = MyW.Nd
                        End If
                        tempECHO = tempECHO & MySpaceS & "* Surface elevation (left) ELtop = " & Y_Wsur_bot_El & ", bottom (right) Elbot= " & Y_Wsur_top_El & vbNewLine
                End Select
                tempECHO = tempECHO & MySpaceS & "* Total vertical stress on retained side at ELexc SVT= " & Math.Round(SH_EQ, 3) & MyI.UnitS & vbNewLine

                ' H is the loaded height; when it is 0 the stress is zeroed so the rectangle
                ' carries no value.
                H = MyW.RES.EL(ELtop_dum_index) - MyW.RES.EL(n)
                H = Math.Max(H, 0)

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.bot", Math.Round(SH_EQ, 3), MyI.UnitS & " (total vertical stress at bottom)")
                    MyXML.Add_SimpleEqual("H", "eq", Math.Round(H, 3), MyI.UnitL & " (height considered in seismic pressures)")
                End If

                If H = 0 Then
                    SH_EQ = 0
                End If


                Dim B As Double = ST.EQ_R
                B = Math.Max(1, B)
                ' The rectangle intensity uses EQ_B as the method factor; for example, SH_EQ 200,
                ' az 0.1, ax 0.2 and EQ_B 1.5 give 200 x 0.9 x 0.2 x 1.5 = 54.
                W_EQtot_bot = SH_EQ * (1 - ST.EQ_az) * ST.EQ_ax * ST.EQ_B 'R coeff from Anderson et al.
                tempECHO = tempECHO & MySpaceS & "* Seismic pressure (rectangular diagram) EQ =  SVFT x (1-Az) x Ax x Bfactor = " & vbNewLine
                tempECHO = tempECHO & MySpaceS & "*     EQ= " & Math.Round(SH_EQ, 3) & " x (1 - " & Math.Round(ST.EQ_az, 3) & ") x " & Math.Round(ST.EQ_ax, 3) & " x " & ST.EQ_B & " = " & Math.Round(W_EQtot_bot, 3) & MyI.UnitS & vbNewLine & vbNewLine


                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("B", "eq", Math.Round(ST.EQ_B, 3), " (semirigid seismic method factor)")
                    Dim MyBasicLineG(3) As String
                    MyBasicLineG(0) = MyXML.Return_OneParameter(GREEK_Sigma, "vTot.bot", "")
                    MyBasicLineG(1) = MyXML.Return_OneParameter("(1 - A", "z", "")
                    MyBasicLineG(2) = MyXML.Return_OneParameter(") A", "x", "")
                    MyBasicLineG(3) = MyXML.Return_OneParameter("B", "eq", "")
                    MyXML.Add_GenericEquations("q", "h.eq", MyBasicLineG, Math.Round(W_EQtot_bot, 3), MyI.UnitS & " (earthquake pressure applied as rectangular distribution)")
                End If

                'PEQ_Tot
                For i = ELtop_dum_index To n
                    ' The same value goes on both i and j of every node in the range, with sign
                    ' -DR_SIDE.
                    MyW.EQI(i, MyN) = -DR_SIDE * W_EQtot_bot
                    MyW.EQJ(i, MyN) = -DR_SIDE * W_EQtot_bot
                Next i
                If ST.EQ_Hexc = True Then
                    If n < MyW.Nd Then
                        MyW.EQJ(n, MyN) = 0
                        For i = n + 1 To MyW.Nd
                            MyW.EQI(i, MyN) = 0
                            MyW.EQJ(i, MyN) = 0
                        Next
                    End If
                End If
                ' i at the top node and j at the bottom node are set to zero so the rectangle
                ' steps up from zero and back down to zero.
                MyW.EQI(ELtop_dum_index, MyN) = 0
                MyW.EQJ(n, MyN) = 0

                '----------------------------------------------------------------------------------------
                'Stress zero at top of the wall. This factor depends on ST.EQ_ax and on diagram characteristic
                Dim AxEQ As Double = ST.EQ_ax
                Dim Pstr = New Double(MyW.Nd) {}
                Dim Pste = New Double(MyW.Nd) {}

                For i = 0 To n
                    Pstr(i) = Math.Max(Pstr(i), 0)
                    Pste(i) = Math.Max(Pste(i), 0)
                Next i

                Select Case DR_SIDE
                    Case Is = -1
                        For i = 0 To MyW.Nd
                            MyW.EQI(i, MyN) += Pstr(i)
                            MyW.EQJ(i, MyN) += Pste(i)
                        Next i

                    Case Is = 1
                        For i = 0 To MyW.Nd
                            MyW.EQI(i, MyN) += -Pstr(i)
                            MyW.EQJ(i, MyN) += -Pste(i)
                        Next i

                End Select

            Catch exept As Exception

            End Try



        End Sub




        ''' <summary>
        ''' Writes a straight-line pressure between (EQ_Ztop, EQ_Utop) and (EQ_Zbot, EQ_Ubot) to the
        ''' nodes whose elevation lies in that range, with sign -DR_SIDE; nodes outside the range
        ''' are not written here.
        ''' </summary>
        Public Shared Sub CALC_EQ_USER(ByRef MyN As Integer, ByVal DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)

            'OUTPUT:    Peq_i =        horizontal component of seismic force for
            'total or effective stress analysis
            'INPUT --- DR_Side =  "RIGHT" +1,-1  directionality of the wall 1 is wall is to right of excavation
            '                                                     -1 if wall is on left of excavation

            Dim i As Integer
            Dim iMax As Integer = MyW.Nd


            ' iMax is limited so node indices never go past the end of RES.EL.
            iMax = Math.Min(iMax, MyW.RES.EL.GetUpperBound(0))
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("EQ", "top", Math.Round(ST.EQ_Utop, 3), MyI.UnitS & " (user defined seismic pressure at Ztop)")
                MyXML.Add_SimpleEqual("Z", "top", Math.Round(ST.EQ_Ztop, 3), MyI.UnitL & " (top elevation for seismic pressures)")
                MyXML.Add_SimpleEqual("EQ", "bot", Math.Round(ST.EQ_Ubot, 3), MyI.UnitS & " (user defined seismic pressure at Zbot)")
                MyXML.Add_SimpleEqual("Z", "bot", Math.Round(ST.EQ_Zbot, 3), MyI.UnitL & " (bottom elevation for seismic pressures)")
            End If
            Dim PEQ As Double
            Dim m As Double
            ' Errors inside are caught and dropped, leaving EQI and EQJ as written so far.
            Try

                ' This is the slope of pressure versus elevation; for example, Utop 0, Ubot 30,
                ' Ztop 10 and Zbot 0 give m = 30 / -10 = -3, and a node at EL 4 gets 0 + -3 x (4 -
                ' 10) = 18.
                m = (-ST.EQ_Utop + ST.EQ_Ubot) / (ST.EQ_Zbot - ST.EQ_Ztop)

                ' When both differences are zero the division gives NaN and nothing is written.
                If Double.IsNaN(m) = False Then
                    For i = 0 To iMax
                        If MyW.RES.EL(i) <= ST.EQ_Ztop And MyW.RES.EL(i) >= ST.EQ_Zbot Then
                            PEQ = ST.EQ_Utop + m * (MyW.RES.EL(i) - ST.EQ_Ztop)
                            MyW.EQI(i, MyN) = -DR_SIDE * PEQ
                            MyW.EQJ(i, MyN) = -DR_SIDE * PEQ
                        End If
                    Next i

                    'FILL TOP-BOTTON
                    For i = 0 To iMax
                        ' The first node at or below Ztop gets i = 0 and the first at or below
                        ' Zbot gets j = 0, so the line starts and ends with a step from zero.
                        If MyW.RES.EL(i) <= ST.EQ_Ztop Then
                            MyW.EQI(i, MyN) = 0
                            Exit For
                        End If
                    Next i
                    For i = 0 To iMax
                        If MyW.RES.EL(i) <= ST.EQ_Zbot Then
                            MyW.EQJ(i, MyN) = 0
                            Exit For
                        End If
                    Next i
                    ' The ends of the wall are also zeroed, on the i side at node 0 and on the j
                    ' side at iMax.
                    MyW.EQI(0, MyN) = 0
                    MyW.EQJ(iMax, MyN) = 0
                End If

            Catch ex As Exception

            End Try

        End Sub


        'CUSTOM SEISMIC PRESSURE DIAGRAM
        Public Shared Sub Calc_EQ_Custom(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyW As WallResults, ByRef ST As Stage)

            ' Builds i and j pressures from the point list in ST.EQ_Press, where each pair of
            ' consecutive points is one segment and NLines is the segment count, then writes them
            ' with sign -DR_Side.
            Dim i As Integer
            Dim I_ExcNoWalls As Integer
            Dim NLines As Integer
            Dim J As Integer
            Dim W_EQtot_y As Double
            Dim M As Double
            Dim Pst_EL() As Double
            Dim Pst1() As Double

            ' Both arrays span nodes 0 to MyW.Nd and start at zero, so nodes no segment reaches
            ' stay zero.
            i = MyW.Nd

            'EQ presssures
            ReDim Pst_EL(i)
            ReDim Pst1(i)


            ' NLines is one fewer than the point count; with an empty list it is -1 and both
            ' arrays stay zero.
            NLines = ST.EQ_Press.PT.Count - 1


            Dim pressure As Double
            If NLines > 0 Then
                For J = 0 To NLines - 1
                    '========================================
                    'J=0   J=1   J=2
                    '  \    \    \   =====
                    '   \    \    \  =====
                    '----0----1----2---- NLines, NLines-1=npunti, NLines+1=nPressures, NLines+2=nWsurcharges
                    '========================================
                    If ST.EQ_Press.Y(J + 1) < ST.EQ_Press.Y(J) Then
                        '----------------------------------------
                        'calculates M (the slope of the distribution line)
                        '----------------------------------------
                        Try
                            ' This is the slope of pressure versus elevation for a falling
                            ' segment, and segments whose elevation rises are skipped; for
                            ' example, points (10, 0) and (0, 20) give M = 20 / -10 = -2, so a
                            ' node at EL 6 gets 0 + -2 x (6 - 10) = 8.
                            M = (ST.EQ_Press.P(J + 1) - ST.EQ_Press.P(J)) / (ST.EQ_Press.Y(J + 1) - ST.EQ_Press.Y(J))
                        Catch ex As Exception
                        End Try
                        For i = 0 To MyW.Nd
                            ' Nodes inside the segment get the same value on i and j; a node on a
                            ' shared end point is overwritten by the later segment.
                            If MyW.RES.EL(i) <= ST.EQ_Press.Y(J) And MyW.RES.EL(i) >= ST.EQ_Press.Y(J + 1) Then
                                pressure = ST.EQ_Press.P(J) + M * (MyW.RES.EL(i) - ST.EQ_Press.Y(J))
                                Pst_EL(i) = pressure
                                Pst1(i) = pressure
                            End If
                            ' The loop stops at the first node below the segment, relying on
                            ' elevations falling with index.
                            If MyW.RES.EL(i) < ST.EQ_Press.Y(J + 1) Then Exit For
                        Next i
                    ElseIf ST.EQ_Press.Y(J) = ST.EQ_Press.Y(J + 1) Then
                        '----------------------------------------
                        'distribution is expressed as rectangular bloc above y_point(j+1,ct) of uniform pressure=p(J)
                        '----------------------------------------
                        For i = 0 To MyW.Nd - 1
                            ' Equal elevations form a step: the node at or just above Y(J), whose
                            ' next node lies below it, gets P(J) on i and P(J+1) on j.
                            If ST.EQ_Press.Y(J) <= MyW.RES.EL(i) And ST.EQ_Press.Y(J) > MyW.RES.EL(i + 1) Then
                                Pst_EL(i) = ST.EQ_Press.P(J)
                                Pst1(i) = ST.EQ_Press.P(J + 1)
                            End If
                        Next i
                    End If
                Next J
                ' j at the node of the last point's elevation is zeroed so the diagram ends with a
                ' step to zero; index 0 is left alone.
                I_ExcNoWalls = MyW.Find_iAtEL(ST.EQ_Press.Y(NLines))
                If I_ExcNoWalls > 0 And I_ExcNoWalls <= MyW.Nd Then
                    Pst1(I_ExcNoWalls) = 0.0#
                End If
            ElseIf NLines = 0 Then
                ' A single point gives a uniform P(0) below Y(0), and a node exactly at Y(0) gets
                ' 0 on i and P(0) on j so the block starts there.
                W_EQtot_y = ST.EQ_Press.P(0)
                For i = 0 To MyW.Nd
                    If MyW.RES.EL(i) < ST.EQ_Press.Y(0) Then
                        Pst_EL(i) = W_EQtot_y
                        Pst1(i) = W_EQtot_y
                    End If
                    If MyW.RES.EL(i) = ST.EQ_Press.Y(0) Then
                        Pst_EL(i) = 0
                        Pst1(i) = W_EQtot_y
                    End If
                Next i
            End If

            ' j at the bottom node is always zero, whatever the points gave.
            Pst1(MyW.Nd) = 0.0#
            'PEQ_Tot
            For i = 0 To MyW.Nd
                MyW.EQI(i, MyN) = -DR_Side * Pst_EL(i)
                MyW.EQJ(i, MyN) = -DR_Side * Pst1(i)
            Next i
        End Sub

    End Class

End Module
