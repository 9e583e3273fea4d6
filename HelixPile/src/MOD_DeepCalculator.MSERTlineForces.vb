' Builds and integrates soil-resistance lines for a block of soil held by supports of types 8, 9
' and 10. MSE_SetRlineAtEdge turns the end points of those supports into an RT_Line running from
' the ground surface down to the active wall bottom. It meshes that line and fills per-point soil
' strength, water pressure, vertical stress and, optionally, surcharge.
' MSE_SoilMassBlock_ResistingForce gives the capacity per unit spacing of a type 0 support whose
' tip reaches past lines r or rb. The three FX functions integrate a per-point horizontal pressure
' down such a line with trapezoids to return a force and its moment about zROT, clipping the line
' at the requested elevations in place.
Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Returns the capacity, per unit spacing and optionally its horizontal part, that a
        ''' support adds by reaching past lines r or rb. It returns 0 when the support does not
        ''' qualify, when its tip stays inside the lines, or when its segment crosses neither line.
        ''' </summary>
        Public Shared Function MSE_SoilMassBlock_ResistingForce(ByRef SP As MOD_Supports.Support, ByRef r As RT_Line, ByRef rb As RT_Line, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DR_SIDE As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByVal tempECHO As String, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal ToHorizontal As Boolean, ByVal SupportCapacityTypeRequested As Integer) As Double
            Dim Pcap As Double
            Dim Res As Double = 0
            Dim SupType As Integer = SP.Type
            ' Only type 0 supports whose end is not attached to a wall (WallIndexEnd < 0) are
            ' checked; every other support falls through to Res = 0.
            If SupType = 0 AndAlso SP.WallIndexEnd < 0 Then
                Dim EndPt As MOD_RC_Slab.Node3D = SP.GetEndPoint()
                ' A tip that lies within the lines anchors nothing beyond the block, so only tips
                ' outside go on to get a capacity.
                If Not PointIsWithinMSElines(EndPt.X, EndPt.Z, r, rb, ST, DR_SIDE) Then
                    ' The segment from the support head (SP.X, SP.Z) to its tip is tested against
                    ' r first; rb is tried only when r gives no crossing.
                    Dim IntPt As MOD_RC_Slab.Node3D = MOD_RT_WALL.RT_Line_IntersectsLineSegment(r, SP.X, SP.Z, EndPt.X, EndPt.Z)
                    If IntPt Is Nothing Then
                        IntPt = MOD_RT_WALL.RT_Line_IntersectsLineSegment(rb, SP.X, SP.Z, EndPt.X, EndPt.Z)
                    End If
                    If IntPt IsNot Nothing Then
                        Dim Pdesign, Pult, Pall As Double
                        ' Length of the part of the support between the crossing point and its
                        ' tip, which is the part lying beyond the line.
                        Dim Lbeyond As Double = Mod_Math.Node_Distance(EndPt, IntPt)
                        Dim ErrCount As Integer = 0
                        ' The redesign below runs on a copy so the results stored on SP are not
                        ' overwritten; its result arrays are sized for stage MyN before SP is
                        ' copied in.
                        Dim TempSP As New MOD_Supports.Support
                        MOD_Supports.REDIM_Support_Results(MyN, TempSP, False, P3.Slabs, DS.ProjectInfo)
                        MOD_Supports.CopySupport(SP, TempSP, False, True, True)
                        ' When the part beyond the line is longer than the free length, it becomes
                        ' the free length and the fixed length shrinks so Lfree + Lfix keeps its
                        ' total. Example: Lfree 5, Lfix 10, Lbeyond 8 gives Lfree 8 and Lfix 5 +
                        ' 10 − 8 = 7, still 15.
                        If Not (Lbeyond <= SP.Lfree) Then
                            TempSP.Lfree = Math.Max(Lbeyond, SP.Lfree)
                            TempSP.Lfix = SP.Lfree + SP.Lfix - TempSP.Lfree
                        End If
                        MOD_Supports.UpdateSingleSupportDesign(TempSP, MyN, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem, MySoils, tempUserCode, DS, ErrCount, DS.UseCustomLineMode, False, tempECHO, vbTab, P3, False)
                        ' The design force comes from the original SP's stage results, not from
                        ' the copy, and a prestressed support never counts less than its
                        ' prestress.
                        Pdesign = SP.Fx(MyN)
                        If SP.IsPrestressed(MyN) Then
                            Pdesign = Math.Max(Pdesign, SP.Prestress(MyN))
                        End If
                        Pall = TempSP.Pall(MyN)
                        Pult = TempSP.Pult(MyN)
                        ' 0 caps the design force at the ultimate capacity, 1 uses the allowable
                        ' and 2 the ultimate capacity; any other value leaves Pcap at 0.
                        Select Case SupportCapacityTypeRequested
                            Case 0
                                Pcap = Math.Min(Pdesign, Pult)
                            Case 1
                                Pcap = Pall
                            Case 2
                                Pcap = Pult
                        End Select
                        ' Converts to force per unit spacing. Example: Pcap 120 with S 2 gives 60;
                        ' with ToHorizontal and Angle 30° that becomes 60 × 0.866 ≈ 52.
                        Pcap *= 1 / SP.S
                        If ToHorizontal Then
                            Pcap *= Math.Abs(Math.Cos(Mod_Math.RAD(SP.Angle)))
                        End If
                        Return Pcap
                    End If
                End If
            End If
            Return Res
        End Function

        ''' <summary>
        ''' Builds a resistance line through the far ends of the side's supports of types 8 to 10,
        ''' closed by the active wall bottom and the ground surface. The line is meshed at
        ''' DS.PARATIE_Mesh spacing and carries the soil, water and stress values at each node. It
        ''' returns Nothing when the side has no such supports.
        ''' </summary>
        Public Shared Function MSE_SetRlineAtEdge(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ST As MOD_StageClass.Stage, ByRef Windex As Integer, ByRef DR_SIDE As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef GWT As MODwater.GroundWaterStageData, ByRef Wres As MOD_WallResults.WallResults, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByVal OptSetSurcharges As Boolean) As RT_Line
            Dim SupTypes As New List(Of Integer)
            SupTypes.Add(8)
            SupTypes.Add(9)
            SupTypes.Add(10)
            Dim SupList As New List(Of Integer)
            ' Gets the indices of supports of types 8, 9 and 10 on side DR_SIDE for stage MyN; the
            ' line is built from the last entry backwards.
            SupList = DS.ReturnSupportList(Windex, SupTypes, MyN, True, True, DR_SIDE)
            Dim SXflag As Boolean

            ' Callers must handle Nothing; every path below returns a line with at least two
            ' nodes.
            If SupList.Count = 0 Then
                Return Nothing
            Else
                Dim Zbot As Double = ST.WallBottomActive
                Dim Pts As New List(Of MOD_RC_Slab.Node3D)
                Dim LastI As Integer = SupList.Count - 1
                ' The foot of the line is the last support's unconnected end point, dropped to the
                ' active wall bottom elevation.
                Pts.Add(DS.Supports(SupList(LastI)).ReturnEndPointTBnotConnectedEnd())
                Pts(0).Z = Zbot
                Dim AngRad As Double = DS.AngleFromY * Math.PI / 180

                ' Left side (DR_SIDE ≤ 0) keeps X from growing and the right side keeps it from
                ' shrinking. A point that would turn back is moved to the previous X, giving a
                ' vertical step. Example: on the left, a previous X of 5 and a new X of 6 gives a
                ' point at X 5.
                If DR_SIDE <= 0 Then
                    For t As Integer = LastI - 1 To 0 Step -1
                        Dim Pt As New MOD_RC_Slab.Node3D
                        Pt = DS.Supports(SupList(t)).ReturnEndPointTBnotConnectedEnd()
                        ' Only end points lying below the ground surface at their X become line
                        ' vertices.
                        If MOD_SVE.Y_SurfaceGeneral(MyN, Pt.X, DS, P3) > Pt.Z Then
                            If Pt.X <= Pts(Pts.Count - 1).X Then
                                Pts.Add(Pt)
                            Else
                                Pt.X = Pts(Pts.Count - 1).X
                                Pts.Add(Pt)
                            End If
                        End If
                    Next
                Else
                    For t As Integer = LastI - 1 To 0 Step -1
                        Dim Pt As New MOD_RC_Slab.Node3D
                        Pt = DS.Supports(SupList(t)).ReturnEndPointTBnotConnectedEnd()
                        If MOD_SVE.Y_SurfaceGeneral(MyN, Pt.X, DS, P3) > Pt.Z Then
                            If Pt.X >= Pts(Pts.Count - 1).X Then
                                Pts.Add(Pt)
                            Else
                                Pt.X = Pts(Pts.Count - 1).X
                                Pts.Add(Pt)
                            End If
                        End If
                    Next
                End If

                ' The line is closed by a point on the ground surface directly above the last
                ' vertex; its X is also where soil properties are sampled below.
                Dim Xedge As Double = Pts(Pts.Count - 1).X
                Dim Ysurf As Double = MOD_SVE.Y_SurfaceGeneral(MyN, Xedge, DS, P3)
                Pts.Add(New MOD_RC_Slab.Node3D With {.X = Xedge, .Z = Ysurf})
                Dim IsLeft As Boolean = True
                If DR_SIDE > 0 Then
                    IsLeft = False
                End If
                MOD_SVE.SurfaceAngle_AtX(MyN, DS.MyWall(Windex), ST, IsLeft, Xedge, P3)

                Dim MeshPts As New List(Of MOD_RC_Slab.Node3D)
                LastI = Pts.Count - 1
                Dim Mesh As Double = DS.PARATIE_Mesh
                ' Meshing starts at the surface point and walks down to the foot, so node 0 is at
                ' the surface and the last node is at the wall bottom.
                MeshPts.Add(Pts(LastI).Clone())
                For y As Integer = LastI - 1 To 0 Step -1
                    Dim SegL As Double = Mod_Math.Node_Distance(Pts(y + 1), Pts(y))
                    ' Intermediate nodes go at every Mesh distance along each segment, stopping
                    ' 0.01 short of its end so no node nearly duplicates the vertex added next.
                    ' Example: Mesh 1 and a segment 2.5 long add nodes at 1 and 2, then the vertex
                    ' at 2.5.
                    For dist As Double = Mesh To SegL - 0.01 Step Mesh
                        Dim NewPt As New MOD_RC_Slab.Node3D
                        If Mod_Math.Find_NodeBetweenNodes3DFull(Pts(y + 1), Pts(y), dist, NewPt, True) Then
                            MeshPts.Add(NewPt.Clone())
                        End If
                    Next
                    MeshPts.Add(Pts(y).Clone())
                Next

                Dim Rline As RT_Line = Nothing
                ' np is the last node index, so the arrays sized by Redim_RT_Line are filled for
                ' indices 0 to np.
                Rline.np = MeshPts.Count - 1
                MOD_RT_WALL.Redim_RT_Line(Rline, MyN, True)
                Dim WallFrA As New List(Of Double)
                Dim WallFrB As New List(Of Double)
                ' SideSign is −1 only for DR_SIDE = 1; 0 and negative sides both use +1.
                Dim SideSign As Integer = 1
                If DR_SIDE = 1 Then
                    SideSign = -1
                End If
                Dim SignS As Double = -1

                For bl As Integer = 0 To Rline.np
                    Rline.xp(bl) = MeshPts(bl).X
                    Rline.yp(bl) = MeshPts(bl).Z
                    ' The boring is looked up at each node's X, while the soil is taken at Xedge
                    ' at the node's elevation.
                    Dim Bor As MOD_BoringClass.Boring = DS.BoringAtX(Rline.xp(bl), MyN, MySoils, P3.Borings, P3, False)
                    Dim Sl As MODsoils.Soil = ModMain.SoilAt_XYZ_DS(MyN, Xedge, Rline.yp(bl), DS, Bor, MySoils, tempUserCode, False, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    ' Friction is stored in radians and cohesion scaled by ConvC; the i and j
                    ' sides of each node get the same values.
                    Rline.fri(bl) = Sl.FR * Math.PI / 180
                    Rline.frj(bl) = Rline.fri(bl)
                    Rline.ci(bl) = Sl.c * DS.ProjectInfo.ConvC
                    Rline.cj(bl) = Rline.ci(bl)
                    Rline.SoilType(bl) = Sl.SoilType
                    Rline.Kx(bl) = Sl.Kx
                    Rline.gd(bl) = Sl.gd
                    Rline.gt(bl) = Sl.gt
                    Rline.v(bl) = Sl.v
                    MODwater.Water_EL(MyN, GWT, Rline.xp(bl), DS.MyWall(Windex).X, DS.Staging(0).S(MyN))
                    ' Pore pressure and effective vertical stress at the node are added to give
                    ' the total vertical stress svt.
                    Rline.up(bl, MyN) = MODwater.Water_UatXYZ(MyN, GWT, DS.MyWall(Windex), ST, ST, Rline.xp(bl), Rline.yp(bl), 0, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, Wres, P3)
                    Rline.sve(bl, MyN) = MOD_SVE.SVE_QUICK(MyN, Rline.xp(bl), Rline.yp(bl), Bor, MySoils, DS, True, tempUserCode, P3)
                    Rline.svt(bl, MyN) = Rline.sve(bl, MyN) + Rline.up(bl, MyN)
                    If ST.UseWallFRA Then
                        WallFrA.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), Rline.fri(bl)))
                    Else
                        WallFrA.Add(0)
                    End If
                    If ST.UseWallFRA Then
                        WallFrB.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), Rline.frj(bl)))
                    Else
                        WallFrB.Add(0)
                    End If
                Next

                If OptSetSurcharges Then
                    ' With no walls, stage ST and wall Windex are used at every node. Otherwise
                    ' each node uses the wall found at its X: the first listed on the left side,
                    ' the last on the right, with Windex kept when none is found.
                    If DS.GetNumberOfWalls() = 0 Then
                        For ca As Integer = 0 To Rline.np
                            Dim SX As Double = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, Rline.xp(ca), DS.MyWall(Windex).Y, Rline.yp(ca), Rline.v(ca), ST, Wres, DS, SideSign, AngRad, tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, SXflag, P3, 0)
                            ' SignS is −1, so this is Max(SX, 0) and negative surcharge is clipped
                            ' to zero. Example: SX −3 gives 0, SX 4 gives 4.
                            SX = Math.Max(-SX * SignS, 0)
                            Rline.qx(ca, MyN) = SX
                        Next
                    Else
                        For cl As Integer = 0 To Rline.np
                            Dim WallsAtX As List(Of Integer) = DS.ListOfWallsAtX(Rline.xp(cl), MyN)
                            Dim Wi As Integer = Windex
                            If WallsAtX IsNot Nothing AndAlso WallsAtX.Count > 0 Then
                                If DR_SIDE <= 0 Then
                                    Wi = WallsAtX(0)
                                Else
                                    Wi = WallsAtX(WallsAtX.Count - 1)
                                End If
                            End If
                            Dim SXw As Double = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, Rline.xp(cl), DS.MyWall(Wi).Y, Rline.yp(cl), Rline.v(cl), DS.Staging(Wi).S(MyN), Wres, DS, SideSign, AngRad, tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, SXflag, P3, 0)
                            SXw = Math.Max(-SXw * SignS, 0)
                            Rline.qx(cl, MyN) = SXw
                        Next
                    End If
                End If

                ' Each segment angle is taken from node dc back to node dc − 1; node 0 has no
                ' earlier node, so it copies the angle of node 1.
                For dc As Integer = 1 To Rline.np
                    Rline.an(dc) = Mod_Math.FindAnglefromX(Rline.xp(dc), Rline.yp(dc), Rline.xp(dc - 1), Rline.yp(dc - 1))
                Next
                Rline.an(0) = Rline.an(1)
                ' np is re-read from the xp array bound so it matches the size actually allocated.
                Rline.np = Rline.xp.GetUpperBound(0)
                Return Rline
            End If
        End Function

        ''' <summary>
        ''' Input All in KSI, M
        ''' </summary>
        ''' <returns>Can return 0 if EQx is zero</returns>
        Public Shared Function MSE_RTline_FX_MEQ(ByVal r As RT_Line, ByRef MyN As Integer, ByRef i0 As Integer, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef zROT As Double) As Double
            ' Integrates EQx down the line from node i0 to elevation yb with trapezoids. It
            ' returns the force and puts the sum of each slice's force times its arm about zROT in
            ' MDR_EQ.
            MDR_EQ = 0
            Dim Fx As Double = 0
            Dim i As Integer
            Dim i_end As Integer
            Dim DR As Double
            Dim Ar As Double
            Dim AR_DR_Z As Double
            Dim M_Sum As Double = 0
            ' i_end is the node Find_iAtEL reports for yb; when yb is below the deepest node, the
            ' whole line down to MaxI is integrated.
            i_end = Find_iAtEL(r.yp, yb)
            Dim MaxI As Integer = r.xp.GetUpperBound(0)

            If yb < r.yp(MaxI) Then
                i_end = MaxI
            End If

            If i_end = MaxI Then
                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    ' Slice force is the mean of the end values times the elevation drop. Example:
                    ' values 2 and 4 over elevations 10 to 8 give 0.5 × 6 × 2 = 6.
                    Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                    ' The arm is the upper node's elevation less the offset from
                    ' TrapezoidRight_Center, measured from zROT.
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            ElseIf yb < r.yp(i_end) Then
                ' When yb lies below node i_end, node i_end + 1 is moved up to yb with an EQx
                ' value interpolated between the two nodes, and integration runs to it. This
                ' changes r.yp and r.EQx in place.
                r.EQx(i_end + 1, MyN) = Find_VALinBetweenX(yb, r.yp(i_end + 1), r.EQx(i_end + 1, MyN), r.yp(i_end), r.EQx(i_end, MyN))
                r.yp(i_end + 1) = yb

                For i = i0 + 1 To i_end + 1
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            ElseIf yb > r.yp(i_end) Then
                ' When yb lies above node i_end, that node is moved up to yb with an interpolated
                ' value instead, so the last slice ends at yb.
                r.EQx(i_end, MyN) = Find_VALinBetweenX(yb, r.yp(i_end), r.EQx(i_end, MyN), r.yp(i_end - 1), r.EQx(i_end - 1, MyN))
                r.yp(i_end) = yb

                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            Else
                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            End If
            MDR_EQ = M_Sum
            Return Fx
        End Function

        ''' <summary>
        ''' Same trapezoid force and moment as MSE_RTline_FX_MEQ, but between elevations yT and yb
        ''' instead of from a node index. Both limits are clamped to the line's ends and snapped by
        ''' moving the nearest node in place.
        ''' </summary>
        Public Shared Function MSE_RTline_FX_MEQ_Exact(ByVal r As RT_Line, ByRef MyN As Integer, ByRef yT As Double, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef zROT As Double) As Double
            MDR_EQ = 0
            Dim Fx As Double = 0
            Dim i As Integer
            Dim i_end As Integer
            Dim i_top As Integer
            Dim DR As Double
            Dim Ar As Double
            Dim AR_DR_Z As Double
            Dim M_Sum As Double = 0
            i_top = Find_iAtEL(r.yp, yT)
            i_end = Find_iAtEL(r.yp, yb)
            Dim MaxI As Integer = r.xp.GetUpperBound(0)
            If yb < r.yp(MaxI) Then
                i_end = MaxI
            End If
            ' A top limit at or above the first node starts at node 0. A bottom limit there gives
            ' i_end 0, so at most a snapped top slice is integrated.
            If (yT >= r.yp(0)) Then
                i_top = 0
            End If
            If (yb >= r.yp(0)) Then
                i_end = 0
            End If

            ' When both limits lie beyond the line's ends, every slice is integrated with no node
            ' moved.
            If i_end = MaxI And i_top = 0 Then
                For i = i_top + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            Else
                'Fix Top
                If yT < r.yp(i_top) Then
                    ' yT below node i_top moves that node down to yT, interpolating EQx toward
                    ' node i_top + 1.
                    r.EQx(i_top, MyN) = Find_VALinBetweenX(yT, r.yp(i_top + 1), r.EQx(i_top + 1, MyN), r.yp(i_top), r.EQx(i_top, MyN))
                    r.yp(i_top) = yT
                ElseIf yT > r.yp(i_top) AndAlso i_top > 0 Then
                    ' yT above node i_top moves the node before it down to yT and starts
                    ' integrating there.
                    r.EQx(i_top - 1, MyN) = Find_VALinBetweenX(yT, r.yp(i_top), r.EQx(i_top, MyN), r.yp(i_top - 1), r.EQx(i_top - 1, MyN))
                    r.yp(i_top - 1) = yT
                    i_top = i_top - 1
                End If

                ' The bottom is snapped as in MSE_RTline_FX_MEQ. The next node is pulled up to yb
                ' when yb lies below node i_end, but only if a next node exists.
                If yb < r.yp(i_end) AndAlso i_end < MaxI Then
                    r.EQx(i_end + 1, MyN) = Find_VALinBetweenX(yb, r.yp(i_end + 1), r.EQx(i_end + 1, MyN), r.yp(i_end), r.EQx(i_end, MyN))
                    r.yp(i_end + 1) = yb

                    For i = i_top + 1 To i_end + 1
                        DR = r.yp(i - 1) - r.yp(i)
                        Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                        Fx = Fx + Ar
                        Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                        AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                        M_Sum = M_Sum + AR_DR_Z
                    Next
                ElseIf yb > r.yp(i_end) Then
                    ' yb above node i_end moves node i_end itself up to yb, interpolating toward
                    ' the node above it.
                    r.EQx(i_end, MyN) = Find_VALinBetweenX(yb, r.yp(i_end), r.EQx(i_end, MyN), r.yp(i_end - 1), r.EQx(i_end - 1, MyN))
                    r.yp(i_end) = yb

                    For i = i_top + 1 To i_end
                        DR = r.yp(i - 1) - r.yp(i)
                        Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                        Fx = Fx + Ar
                        Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                        AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                        M_Sum = M_Sum + AR_DR_Z
                    Next
                Else
                    For i = i_top + 1 To i_end
                        DR = r.yp(i - 1) - r.yp(i)
                        Ar = 0.5 * (r.EQx(i - 1, MyN) + r.EQx(i, MyN)) * Math.Abs(DR)
                        Fx = Fx + Ar
                        Dim ZCg As Double = TrapezoidRight_Center(DR, r.EQx(i - 1, MyN), r.EQx(i, MyN))
                        AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                        M_Sum = M_Sum + AR_DR_Z
                    Next
                End If
            End If

            MDR_EQ = M_Sum
            Return Fx
        End Function

        ''' <summary>
        ''' Input All in KSI, M
        ''' </summary>
        ''' <returns>Can return 0 if EQx is zero</returns>
        Public Shared Function MSE_RTline_FX_MOM_FromValues(ByVal r As RT_Line, ByRef MyN As Integer, ByRef i0 As Integer, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef zROT As Double, ByRef val(,) As Double) As Double
            ' Same integration as MSE_RTline_FX_MEQ, but over the caller's val array instead of
            ' r.EQx. The snapping at yb changes both val and r.yp in place.
            MDR_EQ = 0
            Dim Fx As Double = 0
            Dim i As Integer
            Dim i_end As Integer
            Dim DR As Double
            Dim Ar As Double
            Dim AR_DR_Z As Double
            Dim M_Sum As Double = 0
            i_end = Find_iAtEL(r.yp, yb)
            Dim MaxI As Integer = r.xp.GetUpperBound(0)

            If yb < r.yp(MaxI) Then
                i_end = MaxI
            End If

            If i_end = MaxI Then
                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    ' Slice force and centroid use val at stage column MyN.
                    Ar = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, val(i - 1, MyN), val(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            ElseIf yb < r.yp(i_end) Then
                ' Snapping to yb writes the interpolated value into val, not into r.EQx.
                val(i_end + 1, MyN) = Find_VALinBetweenX(yb, r.yp(i_end + 1), val(i_end + 1, MyN), r.yp(i_end), val(i_end, MyN))
                r.yp(i_end + 1) = yb

                For i = i0 + 1 To i_end + 1
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, val(i - 1, MyN), val(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            ElseIf yb > r.yp(i_end) Then
                val(i_end, MyN) = Find_VALinBetweenX(yb, r.yp(i_end), val(i_end, MyN), r.yp(i_end - 1), val(i_end - 1, MyN))
                r.yp(i_end) = yb

                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, val(i - 1, MyN), val(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            Else
                For i = i0 + 1 To i_end
                    DR = r.yp(i - 1) - r.yp(i)
                    Ar = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(DR)
                    Fx = Fx + Ar
                    Dim ZCg As Double = TrapezoidRight_Center(DR, val(i - 1, MyN), val(i, MyN))
                    AR_DR_Z = (r.yp(i - 1) - ZCg - zROT) * Ar
                    M_Sum = M_Sum + AR_DR_Z
                Next
            End If
            MDR_EQ = M_Sum
            Return Fx
        End Function

    End Class

End Module
