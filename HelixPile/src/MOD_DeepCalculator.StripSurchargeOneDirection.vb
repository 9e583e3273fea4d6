Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.MVVM
Imports DevExpress.Utils.Text.Internal
Imports HelixPile.CalculateDeep
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_DeepCalculator.DeepCalculatorSimple
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODsoils
Imports HelixPile.MOD_StripSurcharges.Surcharge

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>Intergrates the disrtibution diagrams per side, ordering them by priority from top of bottom of wall, assuming they are sorted by priority.</summary>
        Public Shared Function IntegrateStripSurchargeDistributionOneDIR(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef EL() As Double, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef MySide As Integer, ByRef LF As Double) As Double
            ' XX and ZZ start as the two strip ends. The later loops use their upper bound, so
            ' they follow whatever points InsertStageSurfacePoints leaves in them.
            Dim XX(1), ZZ(1) As Double
            XX(0) = S1.x(0)
            ZZ(0) = S1.z(0, MyN)
            XX(1) = S1.x(1)
            ZZ(1) = S1.z(1, MyN)
            InsertStageSurfacePoints(XX, ZZ, ST, S1.x(0), S1.x(1), S1.z(0, MyN), S1.z(1, MyN))
            ' A zero-width strip returns the default 0 here, before the division by x(1)-x(0).
            If S1.x(0) = S1.x(1) Then
                Exit Function
            End If
            ' L is the factored change in intensity across the strip, and d is its gradient per
            ' unit x. For example, Qz 10 to 30 with LF 1.5 over 4 m gives L=30 and d=7.5.
            Dim L As Double = (LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)))
            Dim d As Double = L / (S1.x(1) - S1.x(0)) 'distributed load
            Dim Un As Integer = 0
            Dim ELj As Double = 0 ' top and bottom of section to assign pressure to the Wall springs
            Dim Qsv As Double = 0

            Dim i As Integer  'indexes for the surcharge start point and end. i = node to the RIGTH of the point where q or the surcharge is applied
            Dim j As Integer 'first segment of the surface to project onto the wall
            Dim k As Integer
            Dim iEL As Integer
            Dim nEL As Integer
            Dim L1, L2, L3 As Double
            Dim NullOrNegative As Integer
            Dim AlphaAngle As Double

            ' Projects surface points onto the wall line at x: elevation = z + AlphaAngle*(x -
            ' xi). At 45° a point 2 m left of the wall lands 2 m lower.
            AlphaAngle = -System.Math.Tan(THETArad)

            'make sense of the surcharges at this level
            'consider start and end of surcharge to determine its intensity on the wall
            ' use position and the angle to calculate its intesity on the wall.
            nEL = EL.GetUpperBound(0)
            If MySide <= 0 Then
                'find where the projection from the wall meets the surcharge and apply it along the wall
                k = XX.GetUpperBound(0)
                ' When the projection from the wall bottom hits the loaded path, L1 is used as the
                ' x of the hit. Pressure then starts at the wall bottom with the intensity found
                ' at L1.
                If Mod_Math.Path_Vector_Intesect(XX, ZZ, L1, L2, -THETArad, x, EL(nEL)) Then
                    NullOrNegative = 0
                    ' NullOrNegative holds the index after the first point at or beyond L1, so 0
                    ' means no point was found.
                    For i = 0 To k
                        If XX(i) >= L1 Then NullOrNegative = i + 1 : Exit For
                    Next

                    iEL = nEL
                    ELj = EL(nEL)
                    Qsv = S1.Qz(0, MyN) * LF + (L1 - S1.x(0)) * d

                    i = NullOrNegative - 1
                    L3 = ZZ(i) + AlphaAngle * (x - XX(i))
                    L = S1.Qz(0, MyN) * LF + (XX(i) - S1.x(0)) * d
                    ' Find_iAtEL gives a negative Un when no index is found. Un < iEL takes only
                    ' bands that lie above the last one, because EL indexes grow downward to the
                    ' bottom at nEL.
                    Un = Find_iAtEL(EL, L3) 'un is an index of the first array value after the surcharge
                    If Un >= 0 And Un < iEL Then
                        Mod_DeepCalculator.DeepCalculatorSimple.ApplyToSV(Un, iEL, SVI, SVJ, L, Qsv, EL)
                        ' The top of this band becomes the bottom of the next one, so the applied
                        ' bands touch without overlapping.
                        j = i : iEL = Un : ELj = L3 : Qsv = L
                    End If
                Else
                    i = 0
                    ELj = ZZ(i) + AlphaAngle * (x - S1.x(i))
                    iEL = Find_iAtEL(EL, ELj)
                    j = 0
                    Qsv = S1.Qz(0, MyN) * LF
                    ' When the first point projects below every EL, the opposite direction from
                    ' the wall bottom is tried. A hit anchors the pressure at the wall bottom.
                    If iEL < 0 Then
                        Dim POINTX As NODE
                        Dim SurfacePointArray() As Dpoint
                        POINTX.X = x
                        POINTX.Y = EL(nEL)
                        POINTX.Z = EL(nEL)
                        ReDim SurfacePointArray(XX.GetUpperBound(0))
                        For i = 0 To k
                            SurfacePointArray(i).X = XX(i)
                            SurfacePointArray(i).Y = ZZ(i)
                        Next

                        Dim nints As List(Of NODE) = Mod_Math.VectorSurfaceLineIntersect(POINTX, Math.PI - THETArad, SurfacePointArray, False)
                        If nints.Count > 0 Then
                            iEL = nEL
                            ' Linear interpolation at the hit. For example, Qz 10 to 30 over x 0
                            ' to 4, hit at x=1, LF 1 gives 15.
                            Qsv = S1.Qz(0, MyN) * LF + LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)) * (nints(0).X - S1.x(0)) / (S1.x(1) - S1.x(0))
                        End If
                    End If
                End If
                ' Walks the remaining segments left to right, adding each band that moves up the
                ' wall.
                If j < k Then
                    For iSeg As Integer = j To k - 1
                        i = iSeg + 1
                        L3 = ZZ(i) + AlphaAngle * (x - XX(i))
                        L = S1.Qz(0, MyN) * LF + (XX(i) - S1.x(0)) * d
                        Un = Find_iAtEL(EL, L3) 'un is an index of the first array value after the surcharge
                        If Un >= 0 And Un < iEL Then
                            Mod_DeepCalculator.DeepCalculatorSimple.ApplyToSV(Un, iEL, SVI, SVJ, L, Qsv, EL)
                            iEL = Un : ELj = L3 : Qsv = L
                        End If
                    Next
                End If
            Else
                'get the intersection of the strip surcharge line with the wall
                k = XX.GetUpperBound(0)
                If Mod_Math.Path_Vector_Intesect(XX, ZZ, L1, L2, -THETArad, x, EL(nEL)) Then
                    NullOrNegative = 0
                    For iEL = 0 To k
                        If XX(iEL) >= L1 Then NullOrNegative = iEL + 1 : Exit For
                    Next
                    iEL = nEL
                    ELj = EL(nEL)
                    Qsv = S1.Qz(0, MyN) * LF + (L1 - S1.x(0)) * d

                    i = NullOrNegative - 1
                    L3 = ZZ(i) - AlphaAngle * (x - XX(i))
                    L = S1.Qz(0, MyN) * LF + (XX(i) - S1.x(0)) * d
                    Un = Find_iAtEL(EL, L3) 'un is an index of the first array value after the surcharge
                    If Un >= 0 And Un < iEL Then
                        Mod_DeepCalculator.DeepCalculatorSimple.ApplyToSV(Un, iEL, SVI, SVJ, L, Qsv, EL)
                        j = i : iEL = Un : ELj = ELj : Qsv = L
                    End If
                Else
                    i = 1
                    ELj = ZZ(i) - AlphaAngle * (x - XX(i))
                    iEL = Find_iAtEL(EL, ELj)
                    j = 1
                    Qsv = S1.Qz(1, MyN) * LF
                    If iEL < 0 Then
                        Dim POINTX As NODE
                        Dim SurfacePointArray() As Dpoint
                        POINTX.X = x
                        POINTX.Y = EL(nEL)
                        POINTX.Z = EL(nEL)
                        ReDim SurfacePointArray(XX.GetUpperBound(0))
                        For i = 0 To k
                            SurfacePointArray(i).X = XX(i)
                            SurfacePointArray(i).Y = ZZ(i)
                        Next

                        ' The right side uses THETArad with the True flag, where the left side
                        ' uses PI - THETArad with False.
                        Dim nints As List(Of NODE) = Mod_Math.VectorSurfaceLineIntersect(POINTX, THETArad, SurfacePointArray, True)
                        If nints.Count > 0 Then
                            iEL = nEL
                            Qsv = S1.Qz(0, MyN) * LF + LF * (S1.Qz(1, MyN) - S1.Qz(0, MyN)) * (nints(0).X - S1.x(0)) / (S1.x(1) - S1.x(0))
                        End If
                    End If
                End If
                ' Same walk as on the left side, but from point j back toward point 0.
                If j > 0 Then
                    For iSeg As Integer = j To 1 Step -1
                        i = iSeg - 1
                        L3 = ZZ(i) - AlphaAngle * (x - XX(i))
                        Un = Find_iAtEL(EL, L3) 'un is an index of the first array value after the surcharge
                        L = S1.Qz(0, MyN) * LF + (XX(i) - S1.x(0)) * d
                        If Un >= 0 And Un < iEL Then
                            Mod_DeepCalculator.DeepCalculatorSimple.ApplyToSV(Un, iEL, SVI, SVJ, L, Qsv, EL)
                            j = i : iEL = Un : ELj = ELj : Qsv = L
                        End If
                    Next
                End If
            End If
        End Function
        ''' <summary>Solves an uobmitted load onto a wall following: http://help.cype.com/Program_Help/Geotech/EE/Loads_on_walls_or_slabs_running_parallel_to_wall.htm </summary>
        Public Shared Sub LineLoad_ApplyToWallWithTriangularDistribution(ByRef L As LineLoad, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            Dim THETAdeg As Double = 90  'this is a surcharge at the INI angle fixed
            Dim THETArad As Double 'radians
            With DS
                ' Converts the angle from degrees to radians, measured from the first stage's
                ' STRIP_BETA. For example, a beta of 30 gives 60°, which is 1.047 rad.
                THETArad = (THETAdeg - .Stages(0).STRIP_BETA) * Math.PI / 180.0

                If OptConsiderSoilPHI <> 0 Then  'consider phi
                    THETArad = ModMain.SoilAt_XYZ(MyN, L.X, L.Z(MyN) - 0.01, DS, P3.Borings(.BoringIndex), P3.Soils, tempUserCode, True, .UseCustomLineMode, False, False, P3).FR
                End If

                ' Sets the two projection slopes: THETArad gives the top of the band (PNI), and
                ' 45°+THETArad/2 gives the bottom (PNF). For example, with THETArad at 60° and the
                ' load 2 m left of the wall at z=0, PNI is -3.46 and PNF is -7.46, so the band is
                ' 4.0 long.
                Dim tanTheta As Double = -Math.Tan(THETArad)
                Dim tan45PhiSlope As Double = -Math.Tan(Math.PI / 4 + THETArad / 2)

                'add the line load
                Dim PNI As Double
                Dim PNF As Double
                Dim SideMultiplier As Double = 1

                ' A load exactly on the wall line adds nothing and exits.
                If L.X < MyW.RES.x Then 'this is an assigmente to the left of the wall
                    PNI = L.Z(MyN) + tanTheta * (MyW.RES.x - L.X)
                    PNF = L.Z(MyN) + tan45PhiSlope * (MyW.RES.x - L.X)
                    SideMultiplier = -1
                ElseIf L.X > MyW.RES.x Then
                    PNI = L.Z(MyN) - tanTheta * (MyW.RES.x - L.X)
                    PNF = L.Z(MyN) - tan45PhiSlope * (MyW.RES.x - L.X)
                    SideMultiplier = 1
                Else
                    Exit Sub
                End If
                'the inetnsity of the load, if verticlal or very steep will cerate a very large intesnty load on the wall that will not be necessary. we check if the projectiona affects the wall
                If PNI > ST.WallBottomActive Then
                    Dim EL2x As Double = Y_SurfaceNoWalls(MyW.x, ST)
                    Dim LL = (PNI - PNF)

                    ' The top of the band is capped at the ground surface at the wall.
                    PNI = Math.Min(PNI, EL2x)
                    If PNF >= PNI Then PNF = PNI - LL

                    If LL > 0 Then

                        Dim iPF As Integer = Find_iAtEL(MyW, PNI)
                        Dim iPNF As Integer
                        ' The lower index is clamped to the active wall bottom.
                        If PNF >= ST.WallBottomActive Then
                            iPNF = Find_iAtEL(MyW, PNF)
                        Else
                            iPNF = Find_iAtEL(MyW, ST.WallBottomActive)
                        End If

                        ' Left loads go to the left springs and right loads to the right springs.
                        ' -SideMultiplier makes left pressures positive and right ones negative,
                        ' the same sign convention as Surcharge_ApplySVE_toQ.
                        If SideMultiplier < 0 Then
                            For i = iPF To iPNF
                                MyW.QpresI(i, MyN) += -SideMultiplier * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), PNI, PNF, MyW.RES.EL(i), MyW.SpLI(i), MyN, MyW, ST)
                                MyW.QpresJ(i, MyN) += -SideMultiplier * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), PNI, PNF, MyW.RES.EL(i), MyW.SpLJ(i), MyN, MyW, ST)
                            Next
                        Else
                            For i = iPF To iPNF
                                MyW.QpresI(i, MyN) += -SideMultiplier * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), PNI, PNF, MyW.RES.EL(i), MyW.SpRI(i), MyN, MyW, ST)
                                MyW.QpresJ(i, MyN) += -SideMultiplier * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), PNI, PNF, MyW.RES.EL(i), MyW.SpRJ(i), MyN, MyW, ST)
                            Next
                        End If
                    End If

                End If

            End With
        End Sub

        ''' <summary>
        ''' Spreads line load P as a triangle from Z1 (top) to Z2 (bottom), peaking at mid-depth.
        ''' Its area is 0.5*(Z1-Z2)*amax = P*sqrt(Ka). For example, P=10, Ka=0.25 and Z1-Z2=4 give
        ''' amax=2.5 and a resultant of 5. Points on or outside the band return the default 0.
        ''' </summary>
        Private Shared Function LineLoad_TrigPressSpring(ByRef P As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyEL As Double, ByRef SL As SoilSpring, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage) As Double
            If MyEL < Z1 AndAlso MyEL > Z2 Then
                Dim Mywd = ST.Return_ActiveWallFrictionDeltaRAD(SL.Fr(MyN))

                Dim MyKa As Double
                ' Coulomb Ka is used when wall friction is not zero, otherwise Rankine Ka.
                If Mywd <> 0 Then
                    MyKa = Coulomb_Ka(SL.Fr(MyN), Math.PI / 2, 0, Mywd, True, True)
                Else
                    MyKa = Rankine_Ka(SL.Fr(MyN), True)
                End If
                Dim amax As Double = (2 * P * Math.Sqrt(MyKa) / (Z1 - Z2))
                Dim Zm As Double = 0.5 * (Z1 + Z2)
                If MyEL >= Zm Then
                    Return 2 * (Z1 - MyEL) / (Z1 - Z2) * amax
                Else
                    Return 2 * (MyEL - Z2) / (Z1 - Z2) * amax
                End If
            End If
        End Function

        ''' <summary>The strip load to Ka - Ko algorhythm does not work when the surcharge is applied to the wall as a uinform load. Therefore, what I do in this function is: transform the surcharge to a triangular question load below the surface.
        ''' The vertical intensity of the trapezor overlapping the wall at MyW.RES.x is found and calculated by applying the KOKO method to correct for the kA KO coefficients instead of K0/
        ''' the new triangular load in mVT vertical direction is then applied to the wall following a similar procedure as in strip load, but considering it is a triangular convex load perpendiculat to an arbitraty wall and soil interface in mVT direction. this is done via the SZ_StripLoad and the Surcharge_ApplySVE_toQ.</summary>
        Public Shared Sub StripSurcharge_ElasticToVerticalThenKa(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef LF As Double, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
            ' Skipped when the load factor is zero, the surcharge is inactive at this stage, or it
            ' sits on the wall.
            If LF = 0 OrElse S1.IsActive(MyN) = False OrElse S1.IsOnWall Then Exit Sub
            Dim MyS As New Surcharge
            ' The geometry changes below are written to MyS, not S1.
            S1.Copy(MyS)

            'find the soils at the surcharge.
            Dim ELM = MyW.RES.EL.GetUpperBound(0)
            Dim SVL(ELM) As Double
            Dim SVR(ELM) As Double
            Dim SVLi(ELM) As Double
            Dim SVRi(ELM) As Double
            Dim MyF1 As Soil = SoilAt_XYZ(MyN, S1.X(0), S1.Z(0, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3)


            Dim MyF2 As Soil = SoilAt_XYZ(MyN, S1.X(1), S1.Z(1, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3)

            Dim ZZ1, ZZ2, XX1, XX2, Zsurface As Double
            Dim IsLeft As Boolean
            Dim P As Dpoint 'location of the response surcharge of the wall
            ' The far edge of the strip is projected down at 45°+phi/2 to the wall line to get
            ' Zsurface. The near edge is then pushed out along the same slope, so the strip
            ' becomes a wider load at that depth ending at the wall.
            If S1.X(1) <= MyW.RES.x Then ' the surcharge is to the left
                Zsurface = S1.Z(1, MyN) - Math.Tan(Math.PI / 4 + MyF2.FR / 2) * (MyW.RES.x - S1.X(1))
                XX2 = MyW.RES.x
                XX1 = S1.X(0) - (S1.Z(0, MyN) - Zsurface) / Math.Tan(Math.PI / 4 + MyF1.FR / 2)
                ZZ1 = Zsurface
                ZZ2 = Zsurface
                IsLeft = True
                P.X = MyW.RES.x
            Else
                ZZ1 = S1.Z(0, MyN) - Math.Tan(Math.PI / 4 + MyF1.FR / 2) * (S1.X(0) - MyW.RES.x)
                XX1 = MyW.RES.x
                XX2 = S1.X(1) + (S1.Z(1, MyN) - ZZ1) / Math.Tan(Math.PI / 4 + MyF2.FR / 2)
                Zsurface = ZZ1
                ZZ2 = Zsurface

                P.X = MyW.RES.x
            End If
            Dim MyDX As Double = XX2 - XX1
            Dim itop As Integer
            Dim ibottom As Integer
            ' A projected load at or below the active wall bottom adds no pressure.
            If ZZ1 <= MyST.WallBottomActive Then Exit Sub
            MyS.X1 = XX1
            MyS.X2 = XX2
            MyS.Q(MyN).Z1 = ZZ1
            MyS.Q(MyN).Z2 = ZZ2
            ' Both intensities are scaled by the original width over the widened width, so the
            ' total load is kept. For example, a 2 m strip of 20 spread over 5 m becomes 8.
            MyS.Q(MyN).qZ1 = S1.Qz(0, MyN) * (S1.X(1) - S1.X(0)) / MyDX
            MyS.Q(MyN).qZ2 = S1.Qz(1, MyN) * (S1.X(1) - S1.X(0)) / MyDX

            itop = Find_iAtEL(MyW, ZZ1)
            ibottom = Find_iAtEL(MyW, MyST.WallBottomActive)
            MyS.IsSurface = True 'the apogee of the trapezoid is moved to the surface for calculation purposes.

            'calculate the apogee at the surface ABOVE ZZ1
            Dim MySfiake As New STAGE
            ' A flat two-point surface just above the projected load, spanning the stage width, is
            ' passed to SZ_StripLoad in place of the real ground.
            ReDim MySfiake.SurfaceL(1)
            MySfiake.SurfaceL(0).X = MyST.SurfaceL(0).X
            MySfiake.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            MySfiake.SurfaceL(0).Y = Math.Max(ZZ1, MyW.RES.EL(itop)) + 0.00001
            MySfiake.SurfaceL(1).Y = MySfiake.SurfaceL(0).Y

            If IsLeft Then
                For i = itop To ibottom
                    P.Y = MyW.RES.EL(i)
                    SVL(i) = LF * SZ_StripLoad(MyS, MyN, P, MyW.nPoissonJ(i), True, MySfiake, MyW, P3)
                    SVLi(i) = LF * SZ_StripLoad(MyS, MyN, P, MyW.nPoissonI(i), True, MySfiake, MyW, P3)
                Next
                ' The I-end stress at the top node is zeroed after the loop.
                SVLi(itop) = 0
            Else
                For i = itop To ibottom
                    P.Y = MyW.RES.EL(i)
                    SVR(i) = LF * SZ_StripLoad(MyS, MyN, P, MyW.nPoissonJ(i), True, MySfiake, MyW, P3)
                    SVRi(i) = LF * SZ_StripLoad(MyS, MyN, P, MyW.nPoissonI(i), True, MySfiake, MyW, P3)
                Next
                SVRi(itop) = 0
            End If
            ' Only one side's arrays were filled, and the other side's stay at zero.
            Surcharge_ApplySVE_toQ(MyW, MyN, MyST, SVL, SVLi, SVR, SVRi, itop, ibottom)
        End Sub

        Public Shared Sub Surcharge_ApplySVE_toQ(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef MyST As Stage, ByRef SVL() As Double, ByRef SVLI() As Double, ByRef SVR() As Double, ByRef SVRI() As Double, ByRef iST As Integer, ByRef n As Integer)
            ' Selects the coefficient by pressure method: Spring_DOUBLE uses Ko, Spring_Ka_Ko uses
            ' the Ka-Ko form, and any other method uses Ka. Left-side values are added and
            ' right-side values subtracted.
            If MyST.Drive_PressureMethod = EarthPressure_Method.Spring_DOUBLE Then
                For i = iST To n
                    MyW.QpresI(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI(i), MyN, SVLI(i), MyW) 'Left-side 
                    MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ(i), MyN, SVL(i), MyW) 'Left-side 
                    MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRI(i), MyN, SVRI(i), MyW) 'Right-side 
                    MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRJ(i), MyN, SVR(i), MyW) 'Right-side 
                Next

            ElseIf MyST.Drive_PressureMethod = EarthPressure_Method.Spring_Ka_Ko Then
                For i = iST To n
                    MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI(i), MyN, SVLI(i), MyW, MyST) 'Left-side 
                    MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ(i), MyN, SVL(i), MyW, MyST) 'Left-side 
                    MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRI(i), MyN, SVRI(i), MyW, MyST) 'Right-side 
                    MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRJ(i), MyN, SVR(i), MyW, MyST) 'Right-side 
                Next
            Else
                For i = iST To n
                    MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI(i), MyN, SVLI(i), MyST) 'Left-side 
                    MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ(i), MyN, SVL(i), MyST) 'Left-side 
                    MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRI(i), MyN, SVRI(i), MyST) 'Right-side 
                    MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRJ(i), MyN, SVR(i), MyST) 'Right-side 
                Next
            End If
        End Sub
    End Class
End Module
