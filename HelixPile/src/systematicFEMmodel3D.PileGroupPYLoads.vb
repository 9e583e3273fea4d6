' Converts a footing's point, line and area loads into finite-element loads on the slab that
' models a pile cap. addPilegroupLoadsPY is the entry point for one stage. It reads the loading
' directions and a load factor from the soil code, refreshes load groups when needed, and then
' passes point, line and area loads to the cap slab in that order. GetFrictionSpringPilegroupPY
' reads the vertical loads already on a slab and builds a symmetric force–displacement curve from
' their total. The final two routines write to the slab of an FEfoundation3D instead, and fill
' every stage rather than only the last stage slot.
Imports HelixPile.ModDeepEx
Imports HelixPile.Mod_Math
Imports HelixPile.SPECIAL3D

Partial Class systematicFEMmodel3D

#Region "PY Springs"
    ''' <summary>
    ''' Collects all loads of footing F for stage stg onto the pile-cap slab pilegroup; the three
    ''' direction signs and the soil code built here are shared by the line and area load routines.
    ''' </summary>
    Friend Sub addPilegroupLoadsPY(ByRef F As Footing, ByRef DS As DesignSection, ByRef stg As Integer, ByRef pilegroup As FEslab3D)
        Dim POS_DIRX As Double = 1.0
        Dim POS_DIRY As Double = 1.0
        Dim POS_DIRZ As Double = 1.0
        ' Each direction sign starts at 1.0 before GetPositiveLoadingDirections is called; note
        ' that it takes them in the order Z, X, Y.
        F.GetPositiveLoadingDirections(stg, DS, POS_DIRZ, POS_DIRX, POS_DIRY)

        Dim tempUserCode As New General_SoilCode
        ' The temporary code is reset before Return_TempUserCode fills it for stage stg, so fields
        ' that call leaves untouched hold reset values rather than data from an earlier use.
        Reset_SoilCode(tempUserCode)
        DS.Return_TempUserCode(stg, DS.Return_UserCodeIndex(), tempUserCode)

        ' The point-load factor is the larger of the two factors in the first soil entry; for
        ' example, F_LV = 1.5 and F_LP = 1.3 give FS_LL = 1.5. With AASHTO definitions, the larger
        ' ValMax of the live-load and dead-load factors is used instead.
        Dim FS_LL As Double = Math.Max(tempUserCode.S(0).F_LV, tempUserCode.S(0).F_LP)
        If tempUserCode.HasAASHTOdefs Then
            FS_LL = Math.Max(tempUserCode.S(0).FS_LiveLoad.ValMax, tempUserCode.S(0).FS_DeadLoad.ValMax)
        End If

        ' In loading mode 1, addPilegroupPointLoadsPY reads critical and total values from each
        ' load group, so every group is recalculated for all stages before that call.
        If F.LoadingMode = 1 Then
            For Each LG In F.MyLoads
                LG.CalculateAllLoadsAllStages(DS, -1)
            Next
        End If

        ' Point loads come first and use only FS_LL; line and area loads take their factors from
        ' tempUserCode together with the direction signs.
        addPilegroupPointLoadsPY(F, stg, FS_LL, pilegroup)
        PassLineLoadsToPileCapGroupPY(F, stg, pilegroup, tempUserCode, POS_DIRX, POS_DIRY, POS_DIRZ)

        If F.UseSideWalls Then
            Dim includeUplift As Boolean = DS.Stages(stg).WaveSettings.FootingIncludeUplift
        End If

        PassAreaLoadsToPileCapGroupPY(F, stg, pilegroup, tempUserCode, DS, POS_DIRZ)

        If DS.HasWaves(stg, True) Or DS.Stages(stg).FloodSettings.CalculationMode > 0 Then
            For Each pile In F.Piles
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates linearized vertical springs for FEM simulation (linear elastic)
    ''' </summary>
    ''' <param name="Slab"></param>
    ''' <param name="Ks">Friction spring constant of footing [kN/m]</param>
    ''' <param name="P">Forces 1:4 [kN]</param>
    ''' <param name="U">Relative displacements [m]</param>
    ''' <remarks></remarks>
    Friend Sub GetFrictionSpringPilegroupPY(ByRef Slab As FEslab3D, ByRef Ks As Double, ByRef P() As Double, ByRef U() As Double)
        ' Builds a five-point curve that is symmetric about the origin, from the total vertical
        ' load already on Slab; Ks sets the slope of the middle part.
        Dim f As Double
        f = 0.4
        Dim sum As Double = 0
        ' Only stage index 0 is summed: point Pz, line qz times segment length, and area qz times
        ' the area of each load element.
        For i = 0 To Slab.Pointloads.Count - 1
            sum = sum + Slab.Pointloads(i).Pz(0)
        Next i
        For i = 0 To Slab.Lineloads.Count - 1
            sum = sum + Slab.Lineloads(i).qz(0) * Slab.Lineloads(i).Line.getSegmentLength
        Next
        For i = 0 To Slab.arealoads.Count - 1
            For i2 = 0 To Slab.arealoads(i).loadElements.Count - 1
                sum = sum + Slab.arealoads(i).loadElements(i2).area * Slab.arealoads(i).qz(0)
            Next
        Next

        ' A net downward (negative) sum is kept as it is. A zero or upward sum becomes
        ' 0.001, so f1 stays slightly above zero and the points of U stay strictly increasing as
        ' long as Ks > 0.
        Dim totaldown As Double = If(sum < 0, sum, 0.001)
        ' Worked example: a sum of −100 kN gives f1 = 0.4 × 0.701 × 100 = 28.04 kN, and with Ks =
        ' 1000 kN/m the inner displacements are ±0.02804 m.
        Dim f1 = f * 0.701 * Math.Abs(totaldown)
        '//key displacement at capacity
        U = {-10000.0, -f1 / Ks, 0.0, f1 / Ks, 10000.0}
        ' Beyond ±f1 the force grows by only 0.1% (28.04 to 28.06804 kN in the example), giving a
        ' near-flat plateau after the linear part.
        P = {-f1 * 1.001, -f1, 0.0, f1, f1 * 1.001}
    End Sub

    ''' <summary>
    ''' Adds one slab area load for each footing area load, with pressure and activity taken stage
    ''' by stage for all stages from 0 to Nstages.
    ''' </summary>
    Friend Sub PassAreaLoadsToPileCapGroupPY(ByRef F As Footing, ByRef iST1 As Integer, ByRef pilegroup As FEslab3D, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef POZ_DIRZ As Double)
        '///Pile cap is represented by an FEslab3D

        For u = 0 To F.MyAreaLoads.Count - 1

            Dim activeload(Nstages) As Boolean
            Dim loaddata3(Nstages) As Double

            For i = 0 To Nstages
                activeload(i) = F.MyAreaLoads(u).IsActive(i)
                ' Only the third load array carries pressure, computed by ReturnDesignPressure
                ' with the Z direction sign; the zero-filled dummy array is passed for every other
                ' component.
                loaddata3(i) = F.MyAreaLoads(u).ReturnDesignPressure(i, tempUserCode, POZ_DIRZ)
            Next i
            Dim dummy(Nstages) As Double
            If F.MyAreaLoads(u).IsFullAreaLoad Then
                ' A full-area load covers the whole slab perimeter, so no geometry transform is
                ' needed.
                pilegroup.AddAreaLoad(New FEslabAreaload3D(pilegroup.getPerimeter(), dummy, dummy, loaddata3, dummy, dummy, dummy, activeload, 10000))
            Else
                Dim perim As New SurfaceLine
                ' The copied perimeter is in footing-local coordinates. It is rotated by THETA
                ' degrees about the local origin (0,0) before being moved to the footing position;
                ' moving it first would rotate it about the global origin instead.
                F.MyAreaLoads(u).Perim.Copy(perim)
                'rotate
                If F.THETA <> 0 Then Rotate_CoordinatesMult(perim.PT, 0, 0, RAD(F.THETA))
                'move
                Move_Coordinates(perim.PT, F.x + F.xg, F.y + F.yg)
                Dim perimNodes As New List(Of FEnode3D)
                For Each pt In perim.PT
                    ' Every perimeter node is placed at the footing elevation F.z, so the load
                    ' lies in the plane of the cap.
                    perimNodes.Add(New FEnode3D(0, pt.X, pt.Y, F.z, 0))
                Next
                pilegroup.AddAreaLoad(New FEslabAreaload3D(perimNodes, dummy, dummy, loaddata3, dummy, dummy, dummy, activeload, 10000))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds each line load that is active at the clamped stage as one slab line load, with its
    ''' values and activity in the last stage slot only.
    ''' </summary>
    Friend Sub PassLineLoadsToPileCapGroupPY(ByRef F As Footing, ByRef iST1 As Integer, ByRef pilegroup As FEslab3D, ByRef tempUserCode As General_SoilCode, ByVal POS_DIRX As Integer, ByVal POS_DIRY As Integer, ByRef POS_DIRZ As Integer)
        Dim pz = F.z
        'only vertical and horizontal linear loads
        'The added linear load is applied to the bottom of the pile cap slab
        For iLL = 0 To F.MyLinearLoads.Count - 1
            ' The stage is capped at the load's last entry; for example, iST1 = 3 with Load.Count
            ' = 2 gives FF1 = 1.
            Dim FF1 = Math.Min(iST1, F.MyLinearLoads(iLL).Load.Count - 1)
            ' Only slot Nstages is marked active, which matches the single slot filled below.
            Dim activeload(Nstages) As Boolean : activeload(Nstages) = True
            If F.MyLinearLoads(iLL).IsActive(FF1) Then
                Dim x1 = F.MyLinearLoads(iLL).x1
                Dim x2 = F.MyLinearLoads(iLL).x2
                Dim y1 = F.MyLinearLoads(iLL).y1
                Dim y2 = F.MyLinearLoads(iLL).y2
                'set local coordinates of linear load
                F.SetCoordinatesX1Y1toGlobal(x1, y1)
                ' Both end points pass through SetCoordinatesX1Y1toGlobal before use, and both
                ' ends sit at the footing elevation pz.
                F.SetCoordinatesX1Y1toGlobal(x2, y2)

                Dim Px1(Nstages) As Double
                Dim Py1(Nstages) As Double
                Dim Pz1(Nstages) As Double

                Dim Px2(Nstages) As Double
                Dim Py2(Nstages) As Double
                Dim Pz2(Nstages) As Double

                ' FEslabLineLoad3D takes a uniform force (qx, qy, qz) and moments (mx, my, mz) per
                ' length, so the load from q1 to q2 enters as its mean value.
                Dim DIR As Double = 1.0
                ' ForceType chooses both the direction sign handed to the design-load calls and
                ' the single array slot that receives the mean. Example: Q1 = 10 and Q2 = 20 with
                ' Normal_q1 give Pz1 = −(10 + 20) / 2 = −15.
                Select Case (F.MyLinearLoads(iLL).ForceType)
                    Case Is = APPLIED_LOAD_FORCE.Normal_q1
                        DIR = POS_DIRZ  'If there is a tilt in pile cap then get the perpendicular component
                        ' Only this case is negated, which matches the −P sign used for vertical
                        ' point loads.
                        Pz1(Nstages) = -(F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Normal_q2
                        DIR = POS_DIRY   'Global direction
                        Px1(Nstages) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_p1
                        DIR = POS_DIRX   'Global direction
                        Py1(Nstages) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_p2
                        DIR = POS_DIRX   'Global direction
                        Py2(Nstages) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_Torsion_Mz1
                        DIR = POS_DIRY   'Global direction
                        Px2(Nstages) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Normal_Torsion_Mx1
                        DIR = POS_DIRZ  'If there is a tilt in pile cap then get the perpendicular component
                        Pz2(Nstages) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(FF1, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(FF1, tempUserCode, DIR)) / 2
                    Case Else
                End Select

                ' Arrays left unset by the Select stay zero, so each call adds a line load with
                ' one nonzero component.
                pilegroup.AddLineLoad(New FEslabLineLoad3D(x1, y1, pz, x2, y2, pz, Px1, Py1, Pz1, Px2, Py2, Pz2, activeload, 1000))

            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds point loads to the cap slab according to F.LoadingMode, writing values only to the last
    ''' stage slot with only that slot active.
    ''' </summary>
    Friend Sub addPilegroupPointLoadsPY(ByRef F As Footing, ByRef ist As Integer, ByRef FS_LL As Double, ByRef pilegroup As FEslab3D)
        'linear loads are not added
        Dim pz = F.z
        ' Mode 0 adds one factored resultant, mode 1 adds one load per load group plus its dynamic
        ' excitations, and mode 2 adds one unfactored resultant plus one load per sub-load; any
        ' other mode adds nothing.
        Select Case F.LoadingMode
            Case Is = 0  '// MultiStageMode --> 1:  SteadySate Mode
                Dim qx((Nstages)) As Double
                Dim qy((Nstages)) As Double
                Dim qz((Nstages)) As Double
                Dim mx((Nstages)) As Double
                Dim my((Nstages)) As Double
                Dim mz((Nstages)) As Double
                '0:  !!! --> note that the steady state load data is copied only to last stage (max values)
                qx(Nstages) = F.Vx(ist) * FS_LL
                qy(Nstages) = F.Vy(ist) * FS_LL
                ' Vertical load is stored as −P; for example, P = 100 kN with FS_LL = 1.5 gives qz
                ' = −150 kN. Every component, moments included, is scaled by the same FS_LL.
                qz(Nstages) = -F.P(ist) * FS_LL
                my(Nstages) = F.Myy(ist) * FS_LL
                mx(Nstages) = F.Mx(ist) * FS_LL
                mz(Nstages) = F.Torsion(ist) * FS_LL
                Dim activeload((Nstages)) As Boolean : activeload(Nstages) = True

                ' The resultant acts at the footing position F.x + F.xg, F.y + F.yg, rounded to 8
                ' decimals as in the other point-load cases.
                Dim xx = Math.Round(F.x + F.xg, 8)
                Dim yy = Math.Round(F.y + F.yg, 8)
                pilegroup.AddPointLoad(New FEpointload3D(xx, yy, pz, qx, qy, qz, my, mx, mz, activeload))
            Case Is = 1
                For L = 0 To F.MyLoads.Count - 1
                    Dim qx((Nstages)) As Double
                    Dim qy((Nstages)) As Double
                    Dim qz((Nstages)) As Double
                    Dim mx((Nstages)) As Double
                    Dim my((Nstages)) As Double
                    Dim mz((Nstages)) As Double
                    Dim activeload((Nstages)) As Boolean
                    activeload(Nstages) = True
                    ' Group values are the critical axial and horizontal loads and the total
                    ' moments for stage ist; mz is never set here and stays zero.
                    qz(Nstages) = -F.MyLoads(L).ReturnCriticalLoadAxial(ist)
                    qy(Nstages) = F.MyLoads(L).ReturnCriticalLoadHorizontalyy(ist)
                    qx(Nstages) = F.MyLoads(L).ReturnCriticalLoadHorizontalxx(ist)
                    my(Nstages) = F.MyLoads(L).TotalLoadMy(ist)
                    mx(Nstages) = F.MyLoads(L).TotalLoadMx(ist)
                    Dim xx = F.MyLoads(L).X
                    Dim yy = F.MyLoads(L).Y
                    ' The group position passes through SetCoordinatesX1Y1toGlobal before
                    ' rounding, and its excitation loads below reuse these coordinates.
                    F.SetCoordinatesX1Y1toGlobal(xx, yy)  ' Calculates X1,Y1
                    xx = Math.Round(xx, 8)
                    yy = Math.Round(yy, 8)
                    pilegroup.AddPointLoad(New FEpointload3D(xx, yy, pz, qx, qy, qz, my, mx, mz, activeload))

                    For i = 0 To F.MyLoads(L).MyLoads.Count - 1
                        ' Only sub-loads flagged as dynamic excitation add a separate point load
                        ' at the group position.
                        If F.MyLoads(L).MyLoads(i).isDynamicExcitation Then
                            ' New arrays are allocated for each excitation, so this code does not
                            ' overwrite the arrays already passed to earlier point loads; mz is
                            ' not reallocated and stays zero.
                            qx = New Double(Nstages) {}
                            qy = New Double(Nstages) {}
                            qz = New Double(Nstages) {}
                            mx = New Double(Nstages) {}
                            my = New Double(Nstages) {}
                            qx(Nstages) = F.MyLoads(L).MyLoads(i).FX(ist)
                            qy(Nstages) = F.MyLoads(L).MyLoads(i).FY(ist)
                            qz(Nstages) = -F.MyLoads(L).MyLoads(i).FZ(ist)
                            my(Nstages) = F.MyLoads(L).MyLoads(i).My(ist)
                            mx(Nstages) = F.MyLoads(L).MyLoads(i).Mx(ist)
                            pilegroup.AddPointLoad(New FEpointload3D(xx, yy, pz, qx, qy, qz, my, mx, mz, activeload))
                        End If
                    Next
                Next
            ' Mode 2 applies no FS_LL factor, either to the resultant or to the sub-loads.
            Case Is = 2  'pseudo dynamic analysis
                Dim qx((Nstages)) As Double
                Dim qy((Nstages)) As Double
                Dim qz((Nstages)) As Double
                Dim mx((Nstages)) As Double
                Dim my((Nstages)) As Double
                Dim mz((Nstages)) As Double
                Dim activeload((Nstages)) As Boolean : activeload(Nstages) = True

                qx(Nstages) = F.Vx(ist) : qy(Nstages) = F.Vy(ist) : qz(Nstages) = -F.P(ist)
                my(Nstages) = F.Myy(ist) : mx(Nstages) = F.Mx(ist) : mz(Nstages) = F.Torsion(ist)
                Dim xx = Math.Round(F.x + F.xg, 8)
                Dim yy = Math.Round(F.y + F.yg, 8)

                pilegroup.AddPointLoad(New FEpointload3D(xx, yy, pz, qx, qy, qz, my, mx, mz, activeload))
                For L = 0 To F.MyLoads.Count - 1
                    For i = 0 To F.MyLoads(L).MyLoads.Count - 1
                        ' Every sub-load of every group is added whether or not it is dynamic. The
                        ' same arrays are written again each time, and mz keeps the footing
                        ' torsion because only five components are rewritten.
                        qx(Nstages) = F.MyLoads(L).MyLoads(i).FX(ist)
                        qy(Nstages) = F.MyLoads(L).MyLoads(i).FY(ist)
                        qz(Nstages) = -F.MyLoads(L).MyLoads(i).FZ(ist)
                        my(Nstages) = F.MyLoads(L).MyLoads(i).My(ist)
                        mx(Nstages) = F.MyLoads(L).MyLoads(i).Mx(ist)
                        Dim xxAL = F.MyLoads(L).X
                        Dim yyAL = F.MyLoads(L).Y
                        F.SetCoordinatesX1Y1toGlobal(xxAL, yyAL)  ' Calculates X1,Y1
                        xxAL = Math.Round(xxAL, 8)
                        yyAL = Math.Round(yyAL, 8)
                        pilegroup.AddPointLoad(New FEpointload3D(xxAL, yyAL, pz, qx, qy, qz, my, mx, mz, activeload))
                    Next
                Next
        End Select

    End Sub
#End Region

    ''' <summary>
    ''' Same area-load transfer as PassAreaLoadsToPileCapGroupPY, but the loads go to pilegroup.slab
    ''' of an FEfoundation3D.
    ''' </summary>
    Friend Sub PassAreaLoadsToPileCapGroup(ByRef F As Footing, ByRef iST1 As Integer, ByRef pilegroup As FEfoundation3D, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef POZ_DIRZ As Double)
        '///Pile cap is represented by an FEslab3D

        For u = 0 To F.MyAreaLoads.Count - 1

            Dim activeload(Nstages) As Boolean
            Dim loaddata3(Nstages) As Double

            For i = 0 To Nstages
                activeload(i) = F.MyAreaLoads(u).IsActive(i)
                loaddata3(i) = F.MyAreaLoads(u).ReturnDesignPressure(i, tempUserCode, POZ_DIRZ)
            Next i
            Dim dummy(Nstages) As Double
            If F.MyAreaLoads(u).IsFullAreaLoad Then
                pilegroup.slab.AddAreaLoad(New FEslabAreaload3D(pilegroup.slab.getPerimeter(), dummy, dummy, loaddata3, dummy, dummy, dummy, activeload, 10000))
            Else
                Dim perim As New SurfaceLine
                F.MyAreaLoads(u).Perim.Copy(perim)
                'rotate
                If F.THETA <> 0 Then Rotate_CoordinatesMult(perim.PT, 0, 0, RAD(F.THETA))
                'move
                Move_Coordinates(perim.PT, F.x + F.xg, F.y + F.yg)
                Dim perimNodes As New List(Of FEnode3D)
                For Each pt In perim.PT
                    perimNodes.Add(New FEnode3D(0, pt.X, pt.Y, F.z, 0))
                Next
                pilegroup.slab.AddAreaLoad(New FEslabAreaload3D(perimNodes, dummy, dummy, loaddata3, dummy, dummy, dummy, activeload, 10000))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Line-load transfer to pilegroup.slab that, unlike the PY routine, fills and activates every
    ''' stage and adds each line load whether or not it is active.
    ''' </summary>
    Friend Sub PassLineLoadsToPileCapGroup(ByRef F As Footing, ByRef iST1 As Integer, ByRef pilegroup As FEfoundation3D, ByRef tempUserCode As General_SoilCode, ByVal POS_DIRX As Integer, ByVal POS_DIRY As Integer, ByRef POS_DIRZ As Integer)
        Dim pz = F.z
        'only vertical and horizontal linear loads
        'The added linear load is applied to the bottom of the pile cap slab
        For iLL = 0 To F.MyLinearLoads.Count - 1
            Dim FF1 = Math.Min(iST1, F.MyLinearLoads(iLL).Load.Count - 1)
            ' Activity is copied for every stage from 0 to Nstages, so the slab load switches on
            ' and off with the original load.
            Dim activeload(Nstages) As Boolean
            For iST = 0 To Nstages
                activeload(iST) = F.MyLinearLoads(iLL).IsActive(iST)
            Next

            Dim x1 = F.MyLinearLoads(iLL).x1
            Dim x2 = F.MyLinearLoads(iLL).x2
            Dim y1 = F.MyLinearLoads(iLL).y1
            Dim y2 = F.MyLinearLoads(iLL).y2
            'set local coordinates of linear load
            F.SetCoordinatesX1Y1toGlobal(x1, y1)
            F.SetCoordinatesX1Y1toGlobal(x2, y2)

            Dim Px1(Nstages) As Double
            Dim Py1(Nstages) As Double
            Dim Pz1(Nstages) As Double

            Dim Px2(Nstages) As Double
            Dim Py2(Nstages) As Double
            Dim Pz2(Nstages) As Double

            ' Each stage i calls the design-load functions with that stage, so values can differ
            ' from stage to stage; only the array that matches ForceType is written.
            For i = 0 To Nstages
                ' FEslabLineLoad3D takes a uniform force (qx, qy, qz) and moments (mx, my, mz) per
                ' length, so the load from q1 to q2 enters as its mean value.
                Dim DIR As Double = 1.0
                Select Case (F.MyLinearLoads(iLL).ForceType)
                    Case Is = APPLIED_LOAD_FORCE.Normal_q1
                        DIR = POS_DIRZ  'If there is a tilt in pile cap then get the perpendicular component
                        Pz1(i) = -(F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Normal_q2
                        DIR = POS_DIRY   'Global direction
                        Px1(i) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_p1
                        DIR = POS_DIRX   'Global direction
                        Py1(i) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_p2
                        DIR = POS_DIRX   'Global direction
                        Px2(i) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Tangent_Torsion_Mz1
                        DIR = POS_DIRY   'Global direction
                        Py2(i) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Is = APPLIED_LOAD_FORCE.Normal_Torsion_Mx1
                        DIR = POS_DIRZ  'If there is a tilt in pile cap then get the perpendicular component
                        Pz2(i) = (F.MyLinearLoads(iLL).ReturnDesignLoadQ1(i, tempUserCode, DIR) + F.MyLinearLoads(iLL).ReturnDesignLoadQ2(i, tempUserCode, DIR)) / 2
                    Case Else
                End Select

            Next

            ' One slab line load per footing line load carries the stage arrays; components not
            ' selected by ForceType stay zero in every stage.
            pilegroup.slab.AddLineLoad(New FEslabLineLoad3D(x1, y1, pz, x2, y2, pz, Px1, Py1, Pz1, Px2, Py2, Pz2, activeload, 1000))

        Next

    End Sub

End Class
