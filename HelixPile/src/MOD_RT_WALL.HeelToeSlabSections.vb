' Builds earth-pressure and section data for retaining walls. A shared routine samples a vertical
' soil line at a given x, from a base elevation up to the ground surface, and fills each node with
' soil properties, pore and effective vertical stresses, Coulomb active lateral stresses and
' optional surcharge loads. Instance methods resize and fill the wall's reinforcement sets and
' turn them into unit-strip concrete sections for the heel and toe slabs. The rebar indices for
' those sections come from the set count or from the wall's RL lines. DrainageGallery stores a
' circle and a list of base x values, and can be written to and read from XML.
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_SoilCodes.MOD_LoadCodes
Imports HelixPile.MODconcrete

Partial Module MOD_RT_WALL

    Partial Public Class RT_Wall
        'Shear Key
        'Footing
        'Wall LINES

        Public Shared Function SetRTlineAtEdge(ByRef MyN As Integer, ByRef MyX As Double, ByRef MyEL As Double, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef ST As Stage, ByRef Windex As Integer, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef GWT As GroundWaterStageData, ByRef Wres As WallResults, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, OptSetSurcharges As Boolean, ByRef PRESSURE_TYP As Integer, ByRef FRzEDGE As Double) As MOD_RT_Line.RT_Line

            ' Samples the line from the top down: the first node is the ground surface point at
            ' MyX, the last is the point at MyEL, and intermediate nodes fall every
            ' DS.PARATIE_Mesh. Lateral stresses for stage MyN are computed assuming a vertical
            ' line; the real node-to-node angles are filled in only at the end.
            Dim TempNODE As New List(Of Node3D)
            Dim MyiEmb As Integer = -1


            Dim MyTempAngle As Double = DS.AngleFromY * Math.PI / 180.0
            Dim K_AT As New List(Of Double)
            Dim K_AR As New List(Of Double)

            Dim FriVer As New List(Of Double)
            Dim FriHor As New List(Of Double)
            ' Two anchor nodes: the base point given by the caller and, added next, the ground
            ' surface elevation at the same x.
            TempNODE.Add(New Node3D() With {.X = MyX, .Z = MyEL})
            Dim Nx As Double
            Nx = TempNODE(TempNODE.Count - 1).X
            Dim Nz As Double
            Nz = Y_SurfaceGeneral(MyN, Nx, DS, P3)
            TempNODE.Add(New Node3D() With {.X = Nx, .Z = Nz})

            Dim OptSIDE As Boolean = True
            If DR_SIDE > 0 Then OptSIDE = False
            SurfaceAngle_AtX(MyN, DS.MyWall(Windex), ST, OptSIDE, Nx, P3)


            Dim np3 As Integer

            'Redim RT_Line
            Dim tRLm As New List(Of Node3D)
            ' MyiEmb indexes the surface node, so tRLm starts at the surface and the loop walks
            ' down toward the base node.
            MyiEmb = TempNODE.Count - 1
            Dim ELEMdz As Double = DS.PARATIE_Mesh
            tRLm.Add(TempNODE(MyiEmb).Clone)

            Dim MyLz As Double = TempNODE(MyiEmb).Z

            '   REDIM R_LINE AT CG
            For np3 = MyiEmb - 1 To 0 Step -1
                Dim DF_z As Double
                DF_z = Node_Distance(TempNODE(np3 + 1), TempNODE(np3))
                ' The upper limit stops 0.01 short of the segment length, so no extra node lands
                ' on the end node added after the loop. Example: a length of 2.0 with a 0.5 mesh
                ' adds nodes at 0.5, 1.0 and 1.5, then the end node, giving five nodes with the
                ' surface one.
                For dz As Double = 0.0 + ELEMdz To DF_z - 0.01 Step ELEMdz
                    Dim tz As New Node3D
                    If Find_NodeBetweenNodes3DFull(TempNODE(np3 + 1), TempNODE(np3), dz, tz, True) = True Then
                        tRLm.Add(tz.Clone)
                    End If
                Next
                tRLm.Add(TempNODE(np3).Clone)
            Next
            Dim RLm As New RT_Line
            ' np is the last node index and is at least 1, since both anchor nodes are always
            ' added.
            RLm.np = tRLm.Count - 1
            Dim Supi As Integer = RLm.np

            Dim SupSDA(Supi, (MyN)) As Double
            Dim SupSDP(Supi, (MyN)) As Double
            Dim SUPanDim3 As Integer = tRLm.Count - 1

            ' Sizes the per-node arrays of RLm for stage MyN before they are filled below.
            Call Redim_RT_Line(RLm, MyN, True)
            Dim cCG As Integer
            Dim IDX As Integer = 1
            ' IDX and xDir carry the side sign into the surcharge and line data: DR_SIDE of 1
            ' gives IDX −1, and xDir is set from −DR_SIDE.
            If DR_SIDE = 1 Then IDX = -1
            Dim OptSX3D As Boolean
            Dim MyOptdir As Double = -1

            Call ArraySetVal(RLm.xDir, -DR_SIDE)

            ' Every node angle starts at π/2, a vertical line, and Coulomb_Ka below reads these
            ' values before the real angles replace them after the surcharge step.
            Call ArraySetVal(RLm.an, Math.PI / 2)
            Dim Wa As Double
            For cCG = 0 To RLm.np
                RLm.xp(cCG) = tRLm(cCG).X
                RLm.yp(cCG) = tRLm(cCG).Z

                Dim MyB As Boring = DS.BoringAtX(RLm.xp(cCG), MyN, MySoils, P3.Borings, P3, False)
                ' Soil is looked up at Nx, which equals MyX for every node because the line is
                ' vertical.
                Dim MySoil As Soil = SoilAt_XYZ_DS(MyN, Nx, RLm.yp(cCG), DS, MyB, MySoils, tempUserCode, False, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0.0)
                RLm.fri(cCG) = MySoil.FR * Math.PI / 180
                RLm.frj(cCG) = RLm.fri(cCG)
                ' Cohesion is scaled by ConvC into the stress units used for sve and the lateral
                ' stresses.
                RLm.ci(cCG) = MySoil.c * DS.ProjectInfo.ConvC
                RLm.cj(cCG) = RLm.ci(cCG)
                RLm.SoilType(cCG) = MySoil.SoilType
                RLm.Kx(cCG) = MySoil.Kx
                RLm.gd(cCG) = MySoil.gd
                RLm.gt(cCG) = MySoil.gt
                RLm.v(cCG) = MySoil.v
                Dim WaterEL As Double = Water_EL(MyN, GWT, RLm.xp(cCG), DS.MyWall(Windex).X, DS.Staging(0).S(MyN))
                RLm.up(cCG, MyN) = Water_UatXYZ(MyN, GWT, DS.MyWall(Windex), ST, ST, RLm.xp(cCG), RLm.yp(cCG), 0, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, Wres, P3)

                RLm.sve(cCG, MyN) = SVE_QUICK(MyN, RLm.xp(cCG), RLm.yp(cCG), MyB, MySoils, DS, False, tempUserCode, P3)
                Dim PL As Double = QfieldSuchargesAtX(MyN, RLm.xp(cCG), DS.Surcharges)
                RLm.sve(cCG, MyN) += PL
                ' Total vertical stress is the effective stress, including the surface surcharge
                ' at this x, plus the pore pressure.
                RLm.svt(cCG, MyN) = RLm.sve(cCG, MyN) + RLm.up(cCG, MyN)

                ' Wall friction angles enter Ka only when the stage uses wall friction; otherwise
                ' both are 0, which also leaves SupSDA and SupSDP at zero.
                If ST.UseWallFRA Then
                    FriVer.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), RLm.fri(cCG)))
                Else
                    FriVer.Add(0)
                End If
                If ST.UseWallFRA Then
                    FriHor.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), RLm.frj(cCG)))
                Else
                    FriHor.Add(0)
                End If


#Region "PASSIVE i j"

                Dim Xdis As Double

                ' Sets the averaging window for the ground slope beside the line. It starts at the
                ' top node's x, kept inside the surface on the DR_SIDE side, and extends by
                ' DR_SIDE times half the node's depth below the top, using a depth of at least
                ' 0.1.
                Xdis = RLm.xp(0)
                If DR_SIDE <= 0 Then
                    Xdis = Math.Min(Xdis, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X)
                Else
                    Xdis = Math.Max(Xdis, ST.SurfaceR(0).X)
                End If
                Dim Xdis2 As Double
                ' Example: DR_SIDE = 1 and a node 3.0 below the top give Xdis2 = Xdis + 1.5,
                ' clipped to the last right surface point; the top node uses the 0.1 minimum, an
                ' offset of 0.05.
                Xdis2 = Xdis + DR_SIDE * (0.5) * Math.Max(Math.Abs(RLm.yp(0) - RLm.yp(cCG)), 0.1)
                If DR_SIDE <= 0 Then
                    Xdis2 = Math.Max(Xdis2, ST.SurfaceL(0).X)
                Else
                    Xdis2 = Math.Min(Xdis2, ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X)
                End If

                ' DxEdge is the mean node spacing down to this node: depth divided by node index,
                ' with index 0 treated as 1.
                Dim DxEdge As Double = Math.Abs(RLm.yp(0) - RLm.yp(cCG)) / Math.Max(cCG, 1.0)
                Dim BasePointX As Double
                BasePointX = AverageSurfaceAngle_X1X2(MyN, Xdis, Xdis2, ST, DS.Staging(Windex).MyWall, P3, DxEdge)
                ' The averaged slope is multiplied by DR_SIDE, so Coulomb_Ka receives it with the
                ' sign of the side.
                BasePointX = BasePointX * DR_SIDE
                ' K_AR uses the next node's angle, capped at the last node. K_AT and K_AR are read
                ' by cCG, so both lists must gain exactly one entry per node.
                Dim indx As Integer = Math.Min(cCG + 1, RLm.np)
                K_AT.Add(Coulomb_Ka(RLm.fri(cCG), RLm.an(cCG), BasePointX, FriVer(cCG), True, True))
                K_AR.Add(Coulomb_Ka(RLm.frj(cCG), RLm.an(indx), BasePointX, FriHor(cCG), True, True))

                ' Active stress with cohesion, σv·Ka − 2c·√Ka, floored at zero so tension is
                ' dropped. Example: σv 50, Ka 0.3 and c 10 give 15 − 10.95 = 4.05.
                RLm.sxi(cCG, MyN) = Math.Max(RLm.sve(cCG, MyN) * K_AT(cCG) - 2 * RLm.ci(cCG) * Math.Sqrt(K_AT(cCG)), 0.0)
                RLm.sxj(cCG, MyN) = Math.Max(RLm.sve(cCG, MyN) * K_AR(cCG) - 2 * RLm.cj(cCG) * Math.Sqrt(K_AR(cCG)), 0.0)
#End Region

                If FriVer(cCG) <> 0 Then
                    ' Shear component sx·cot(an − δ); with an at π/2 it equals sx·tan δ.
                    SupSDA(cCG, MyN) = RLm.sxi(cCG, MyN) * Math.Cos(RLm.an(cCG) - FriVer(cCG)) / Math.Sin(RLm.an(cCG) - FriVer(cCG))
                End If
                If FriHor(cCG) <> 0 Then
                    SupSDP(cCG, MyN) = RLm.sxj(cCG, MyN) * Math.Cos(RLm.an(indx) - FriHor(cCG)) / Math.Sin(RLm.an(indx) - FriHor(cCG))
                End If
            Next
#Region "Surcharge"
            Dim Wx As Integer
            ' Surcharge lateral stress per node is written only when requested; otherwise qx is
            ' not written here.
            If OptSetSurcharges Then
                If DS.GetNumberOfWalls = 0 Then
                    For Wx = 0 To RLm.np


                        Wa = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, RLm.xp(Wx), DS.MyWall(Windex).Y,
                                                    RLm.yp(Wx), RLm.v(Wx), ST, DS.MyWall(Windex), DS, IDX, MyTempAngle, tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, OptSX3D, P3, 0)
                        ' With MyOptdir at −1 this is Max(Wa, 0), so only positive lateral
                        ' surcharge is kept.
                        Wa = Math.Max(-Wa * MyOptdir, 0.0)

                        RLm.qx(Wx, MyN) = Wa

                    Next
                Else
                    Dim TempListWall As List(Of Integer)
                    For Wx = 0 To RLm.np
                        ' When walls are present, each node takes the stage and wall of the
                        ' leftmost wall at its x for DR_SIDE ≤ 0, or the rightmost otherwise. It
                        ' falls back to Windex when no wall is listed.
                        TempListWall = DS.ListOfWallsAtX(RLm.xp(Wx), MyN)
                        Dim tempIndexW As Integer = Windex
                        If TempListWall IsNot Nothing Then
                            If TempListWall.Count > 0 Then
                                If DR_SIDE <= 0 Then
                                    tempIndexW = TempListWall(0)
                                Else
                                    tempIndexW = TempListWall(TempListWall.Count - 1)
                                End If

                            End If
                        End If
                        Wa = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, RLm.xp(Wx), DS.MyWall(tempIndexW).Y,
                                                    RLm.yp(Wx), RLm.v(Wx), DS.Staging(tempIndexW).S(MyN), DS.MyWall(tempIndexW), DS, IDX, MyTempAngle, tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, OptSX3D, P3, 0)
                        Wa = Math.Max(-Wa * MyOptdir, 0.0)

                        RLm.qx(Wx, MyN) = Wa

                    Next

                End If
            End If
#End Region
            ' Real angles are now set from each node to the one above it; node 0 copies node 1,
            ' which exists because np is at least 1.
            For iB As Integer = 1 To RLm.np
                RLm.an(iB) = FindAnglefromX(RLm.xp(iB), RLm.yp(iB), RLm.xp(iB - 1), RLm.yp(iB - 1))
            Next
            RLm.an(0) = RLm.an(1)
            ' np is reset to the upper bound of xp as sized by Redim_RT_Line.
            RLm.np = RLm.xp.GetUpperBound(0)
            Return RLm
        End Function


        ''' <summary>
        ''' True only for Type 14 walls with a block that has a non-zero bottom or top offset or any
        ''' of its four copes. Every other type returns False without looking at Blocks.
        ''' </summary>
        Public Function HasOffsetsOrCopes() As Boolean
            If Not Type = 14 Then Return False 'Elem Retaining

            For Each tBK As SegmentalBlock In Blocks
                If Not tBK.Offset = 0.0 Or Not tBK.OffsetTop = 0.0 Then Return True
                If tBK.CopeBottomL.HasCope Then Return True
                If tBK.CopeBottomR.HasCope Then Return True
                If tBK.CopeTopL.HasCope Then Return True
                If tBK.CopeTopR.HasCope Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' n is the target last index, so the list ends with n + 1 sets; existing entries are kept
        ''' and only the tail is added or removed. A null list or OptResetFull starts from empty,
        ''' and a negative n leaves it empty. Example: 3 sets and n = 5 add sets at 3, 4 and 5.
        ''' </summary>
        Public Sub ResizeReinforcementSet(ByRef n As Integer, OptResetFull As Boolean)
            If RebarSets Is Nothing Or OptResetFull = True Then
                RebarSets = New List(Of ReinforcementSet)
            End If
            If n < 0 Then RebarSets = New List(Of ReinforcementSet) : Exit Sub

            Dim Ubound As Integer = RebarSets.Count - 1

            If Ubound < n Then
                For I = Ubound + 1 To n
                    RebarSets.Add(New ReinforcementSet)
                Next
            ElseIf Ubound > n Then
                ' Removal runs from the end down, so earlier indices stay valid while items are
                ' dropped.
                For I = Ubound To n + 1 Step -1
                    RebarSets.RemoveAt(I)
                Next
            End If

        End Sub

#Region "Return_Toe_Reinforcement_Section"
        ''' <summary>
        ''' Builds a unit-strip section ConvLD wide and Th·ConvLD deep, or returns Nothing when
        ''' there is no heel. The top face takes reinforcement set 1 and the bottom face the last
        ''' set; their indices return in iR1 and iR2, and TopM is True for DR_SIDE ≤ 0. RebarSets
        ''' must exist, since its count picks the bottom set.
        ''' </summary>
        Public Function ReturnHeelSlabSection(ByRef MyI As ProjectInformation, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef iR1 As Integer, ByRef iR2 As Integer, ByRef TopM As Boolean) As ConcreteSection

            Dim I As Integer = 0
            Dim HeelSection = New ConcreteSection(I)

            Dim ConvLD As Double = MyI.ConvLD

            'Toe
            Dim Ast1 As Double
            Dim Ast2 As Double

            If UseHeel = False Then Return Nothing
            Dim TH As Double = Me.Th * ConvLD

            Ast1 = 0.0
            Ast2 = 0.0

            If DR_SIDE <= 0 Then
                TopM = True
            Else
                TopM = False
            End If


            Dim C1Sp As Double
            Dim C2Sp As Double

            C1Sp = 1
            C2Sp = RebarSets.Count - 1
            iR1 = C1Sp
            iR2 = C2Sp

            Dim c1 As Double = REB_C(C1Sp)
            Dim S1 As Double = REB_S(C1Sp)
            Dim N1 As Double = REB_N(C1Sp)
            If REB_Use(C1Sp) = True Then

                ' Gives the area per ConvLD width: bar area times ConvLD over spacing. An unused
                ' set leaves 0, which gives a zero bar diameter below.
                Ast1 = REB_Ast(C1Sp) * ConvLD / S1

            End If


            'Heel
            Dim c2H As Double = REB_C(C2Sp)
            Dim s2 As Double = REB_S(C2Sp)
            Call REB_N(C2Sp)
            If REB_Use(C2Sp) = True Then

                Ast2 = REB_Ast(C2Sp) * ConvLD / s2

            End If

            HeelSection.A = ConvLD * TH '//mm2


            HeelSection.RSbot(0).Ast = Ast2
            HeelSection.RStop(0).Ast = Ast1

            HeelSection.Bf = ConvLD
            HeelSection.Tw = ConvLD

            HeelSection.RSbot(0).C = c2H
            HeelSection.RStop(0).C = c1
            HeelSection.H = TH
            HeelSection.E = P3.Concrete(ConcMatIndex).E
            HeelSection.Fc = P3.Concrete(ConcMatIndex).Fc
            HeelSection.Fy = P3.RebarSteel(ConcSteelIndex).Fb

            HeelSection.Type = ConcAppSections.XBeamIsect
            ' Rectangular strip inertias, b·h³/12 about each axis, with b = ConvLD.
            HeelSection.Ixx = 1 / 12 * (ConvLD * TH ^ 3)
            HeelSection.Iyy = 1 / 12 * (ConvLD ^ 3 * TH)

            ' Each face is modelled as two equal bars, and the diameter follows from one bar's
            ' area, D = √(4A/π). Example: a face Ast of 1000 gives 500 per bar and D ≈ 25.2.
            HeelSection.RSbot(0).N = 2.0
            HeelSection.RStop(0).N = 2.0

            HeelSection.RSbot(0).R.Ast = Ast2 / HeelSection.RSbot(0).N
            HeelSection.RSbot(0).R.D = Math.Sqrt(4 * HeelSection.RSbot(0).R.Ast / Math.PI)

            HeelSection.RStop(0).R.Ast = Ast1 / HeelSection.RStop(0).N
            HeelSection.RStop(0).R.D = Math.Sqrt(4 * HeelSection.RStop(0).R.Ast / Math.PI)

            HeelSection.Tf = ConvLD
            HeelSection.Tw = ConvLD
            Return HeelSection
        End Function

        ''' <summary>
        ''' Mirrors the heel builder for the toe: the section is Tt deep, Nothing is returned when
        ''' there is no toe, and TopM is False for DR_SIDE ≤ 0. The top-face set is the index of the
        ''' RL line that reaches the toe's top corner, and the bottom-face set is two indices
        ''' further on.
        ''' </summary>
        Public Function ReturnToeSlabSection(ByRef MyI As ProjectInformation, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef iR1 As Integer, ByRef iR2 As Integer, ByRef TopM As Boolean) As ConcreteSection

            Dim I As Integer = 0
            Dim tk As Double

            'Toe
            Dim Ast1 As Double
            Dim Ast2 As Double
            If UseToe = False Then Return Nothing

            Dim ToeSection = New ConcreteSection(I)
            Dim ConvLD As Double = MyI.ConvLD
            tk = ConvLD * Tt
            Ast1 = 0.0
            Ast2 = 0.0

            If DR_SIDE <= 0 Then
                TopM = False
            Else
                TopM = True
            End If
            ' TX and TY are the point at x(0) + B, y(0) + Tt that the toe's top-face line must
            ' reach.
            Dim TY As Double = y(0) + Tt
            Dim TX As Double = x(0) + B
            Dim S1 As Double
            Dim S2 As Double
            For I = 0 To RL.GetUpperBound(0)
                ' RL entries without allocated points are skipped.
                If RL(I).xp IsNot Nothing Then
                    Dim IX As Integer = RL(I).xp.GetUpperBound(0)
                    ' The match needs exact equality of doubles at one end in x and at both ends
                    ' in y. If no line matches, S1 keeps 0, so sets 0 and 2 are used.
                    If RL(I).xp(0) = TX Or RL(I).xp(IX) = TX Then
                        If RL(I).yp(0) = TY And RL(I).yp(IX) = TY Then
                            S1 = I
                            Exit For
                        End If

                    End If


                End If
            Next
            S2 = S1 + 2

            iR1 = S1
            iR2 = S2
            Ast1 = 0.0
            Ast2 = 0.0
            Dim C1 As Double = REB_C(S1)
            Dim S1A As Double = REB_S(S1)
            Call REB_N(S1)

            If REB_Use(S1) = True Then

                Ast1 = REB_Ast(S1) * ConvLD / S1A

            End If

            Dim C2 As Double = REB_C(S2)
            Dim S2A As Double = REB_S(S2)
            Call REB_N(S2)
            If REB_Use(S2) = True Then

                Ast2 = REB_Ast(S2) * ConvLD / S2A

            End If

            ToeSection.A = ConvLD * tk
            ToeSection.RSbot(0).Ast = Ast2
            ToeSection.RStop(0).Ast = Ast1
            ToeSection.Bf = ConvLD
            ToeSection.Tw = ConvLD
            ToeSection.RSbot(0).C = C2
            ToeSection.RStop(0).C = C1

            ToeSection.H = tk
            ToeSection.E = P3.Concrete(ConcMatIndex).E
            ToeSection.Fc = P3.Concrete(ConcMatIndex).Fc
            ToeSection.Fy = P3.RebarSteel(ConcSteelIndex).Fb

            ToeSection.Type = ConcAppSections.XBeamIsect
            ToeSection.IsSpiral = False
            ToeSection.Ixx = 1 / 12 * (ConvLD * tk ^ 3)
            ToeSection.Iyy = 1 / 12 * (ConvLD ^ 3 * tk)

            ToeSection.RSbot(0).N = 2.0
            ToeSection.RStop(0).N = 2.0

            ToeSection.RSbot(0).R.Ast = Ast2 / ToeSection.RSbot(0).N
            ToeSection.RSbot(0).R.D = Math.Sqrt(4.0 * ToeSection.RSbot(0).R.Ast / Math.PI)

            ToeSection.RStop(0).R.Ast = Ast1 / ToeSection.RStop(0).N
            ToeSection.RStop(0).R.D = Math.Sqrt(4 * ToeSection.RStop(0).R.Ast / Math.PI)

            ToeSection.Tf = ConvLD
            ToeSection.Tw = ConvLD


            Return ToeSection
        End Function


        ''' <summary>
        ''' Copies cover and bar from R into set iR. Spacing spreads R.N bars over width Bf, with N
        ''' below 1 treated as 1, and Ast is the total area of all N bars. Example: Bf 1000 and 5
        ''' bars give a spacing of 200.
        ''' </summary>
        Public Sub SetReinforcementSetFromReinforcementLayer(ByRef iR As Integer, ByRef R As ReinforcementSet, ByRef Bf As Double)
            Me.RebarSets(iR).C = R.C
            Me.RebarSets(iR).R = R.R
            Me.RebarSets(iR).Space = Bf / Math.Max(R.N, 1)
            Me.RebarSets(iR).Ast = R.N * R.R.Ast


        End Sub


#End Region

        ''' <summary>
        ''' Resets the wall to type 0 with no key and no slopes. Heel and toe thickness both take
        ''' tTHICK, stem top thickness takes TopThick, and every reinforcement set is filled from
        ''' Rebars(5).
        ''' </summary>
        Public Sub SetTypicalLwall(ByRef Hwalltop As Double, ByRef tTHICK As Double, ByRef baseWidth As Double, ByRef TopThick As Double)
            Type = 0
            GeneralType = 0
            UseKey = False
            H = Hwalltop
            B = baseWidth
            Th = tTHICK
            Tt = tTHICK
            Ts = TopThick
            UseBackSlope = False
            UseFrontSlope = False
            Xs = 0
            Call Me.SetAllReinforcement(Rebars(5), 1)

        End Sub


    End Class
    '************************************************************************
    Public Class DrainageGallery
        Public x As Double
        Public y As Double
        Public r As Double
        Public xBase As New List(Of Double)

        ''' <summary>
        ''' xBase values are added to a new list, so the clone's list can change without touching
        ''' this one.
        ''' </summary>
        Public Function Clone() As DrainageGallery
            Dim g As New DrainageGallery
            g.x = x
            g.y = y
            g.r = r

            g.xBase.AddRange(xBase)
            Return g
        End Function


        ''' <summary>
        ''' Writes a wrapper element with ID "list" and one child per gallery, whose ID is its
        ''' position in L.
        ''' </summary>
        Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of DrainageGallery))

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")

            Dim i As Integer = -1
            For Each g As DrainageGallery In L
                i += 1
                g.WriteToXML(w, i, "DrainageGallery")
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears L and rebuilds it, in order, from the child elements named DrainageGallery; other
        ''' elements are ignored.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of DrainageGallery))
            L.Clear()
            Dim i As Integer = -1

            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "DrainageGallery"
                        Dim g As New DrainageGallery
                        i += 1
                        g.ReadFromXML(n.ChildNodes)
                        L.Add(g)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Accepts text written with either a point or a current-culture decimal separator. The
        ''' invariant parse handles "1.5"; when it fails, CDbl parses with the current culture and
        ''' throws if the text is not a number there either.
        ''' </summary>
        Private Shared Function ParseXmlDouble(ByVal s As String) As Double
            Dim v As Double
            If Double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, v) Then Return v
            Return CDbl(s)
        End Function

        Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "DrainageGallery")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)


            ' The doubles are written as text with the default conversion of the current culture.
            ' ReadFromXML tries the invariant culture first, then the current one.
            w.WriteElementString("x", x)
            w.WriteElementString("y", y)
            w.WriteElementString("r", r)

            WriteDoubleListToXML(w, "xBase", xBase, "xB")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements other than x, y, r and xBase are ignored, and missing ones leave the current
        ''' values in place.
        ''' </summary>
        Sub ReadFromXML(ByRef wn As Xml.XmlNodeList)

            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "x"
                        x = ParseXmlDouble(n.InnerText)
                    Case "y"
                        y = ParseXmlDouble(n.InnerText)
                    Case "r"
                        r = ParseXmlDouble(n.InnerText)

                    Case "xBase"
                        ReadDoubleListFromXML(n, xBase)


                End Select
            Next


        End Sub


    End Class
    '**********************************************************************
    Structure RT_ShrinkageRline
        Public X() As Double
        Public Y() As Double
        Public D() As Double
    End Structure

End Module
