' Computes the stresses that line loads cause in the soil beside a wall, with SH_LineLoad as the
' shared formula for horizontal stress. Calculate_LineSurchargeOnlyHorizontalBase applies one
' load's horizontal component to each wall node of a stage. It adds the factored results into the
' wall's QpresI and QpresJ arrays, then writes a sample calculation at the governing node to the
' XML report. Calculate_SH_LineLoads_AtPoint and Calculate_SZ_LineLoads_AtPoint instead sum all
' active loads that are not on the wall at a single point, scaling each by its soil-case factor.
' The wall routine and the horizontal point routine both take the retained height from the stage's
' left and right ground surfaces, raised to at least 1, and pass it to SH_LineLoad, which picks a
' closed-form equation from the load's equation option and surface flag.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Adds one line load's horizontal pressure to each wall node at or below the ground on the
    ''' loaded side, then reports a sample calculation. Only MyL.Px counts: MyPz is set to 0, so
    ''' every SH_LineLoad term scaled by the vertical load is zero. Results are added with += into
    ''' MyW.QpresI and MyW.QpresJ, so contributions from several loads build up and the caller must
    ''' reset them. Loads that are inactive at stage MyN, not listed for wall Windex, or on the wall
    ''' add nothing.
    ''' </summary>
    Public Sub Calculate_LineSurchargeOnlyHorizontalBase(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseEquationsWithRigidity As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionAngle As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef MyWsec As Wall, ByRef MyL As LineLoad, ByRef iSur As Integer, ByVal mElasticLoads As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)


        Dim LoadIndexMax As Integer
        Dim jMax As Double

        Dim PossionX As Double = 0.25
        Dim LoadFactor As Double = 1

        Dim dxMax As Double
        Dim JmaxCase As Boolean
        Dim iSignNormal As Double
        Dim MyPx As Double
        Dim MyPz As Double
        Dim Hwall As Double
        Dim TouchSlab As Boolean
        Dim TempYsurch As Double
        Dim MaxLoadValue As Double
        Dim MaxLoadValueJ As Integer
        Dim TempLoadValue1 As Double
        Dim TempLoadValue2 As Double
        Dim dy As Double
        Dim j As Integer
        Dim H As Double
        Dim hRight As Double

        ' Retained heights above the active wall bottom: the left one uses the last left-surface
        ' point and the right one uses the first right-surface point. A value of zero or less
        ' becomes 1, so the wall equation never divides by zero or by a negative height.
        H = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - MyST.WallBottomActive
        hRight = MyST.SurfaceR(0).Y - MyST.WallBottomActive
        If H <= 0 Then
            H = 1
        End If
        If hRight <= 0 Then
            hRight = 1
        End If
        Dim LoadF As String
        Dim LS001 As String = vbTab & vbTab

        LoadFactor = 1

        If MyL.IsActive(MyN) Then
            'surcharge load could be not active,  i.e. during excavation / back filling.
            If DS.ListOfWallsAtX(MyL.X, MyN).Contains(Windex) Then
                LoadF = ""
                ' LoadFactor_LineLoad returns the factor and writes its explanation into LoadF,
                ' which then goes to EchoString and the scratch log.
                LoadFactor = LoadFactor_LineLoad(MyN, MyL, iSur, DS, MyST, TempUserCode, SoilCase1, LoadF, DR_Side, UseStandardFactorB, StandardFactor, LS001)
                EchoString &= LoadF
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(LS001 & LoadF)
                End If
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(LS001 & "Load Factor: LF= " & LoadFactor)
                End If
                MyXML.Add_SimpleText("Examine line load: " & iSur & " " & MyL.name & " for stage " & MyN & " with load factor LF= " & Math.Round(LoadFactor, 3))

                If (MyL.IsOnWall = False) Then

                    Dim OptUseEquationW As Integer
                    ' The side is chosen from the load's X. At or left of MyW.RES.X the load is on
                    ' the left and pushes in the positive direction. At or right of the wall's
                    ' right face, Winst.X + Winst.W, it is on the right and the sign is -1.
                    ' Example: with the right face at X=12 and the load at X=16, dxMax=4,
                    ' LoadIndexMax=0, jMax=SurfaceR(0).Y and Hwall=hRight.
                    Select Case MyL.X
                        Case Is <= (MyW.RES.X)
                            'distance from wall
                            dxMax = MyW.RES.X - MyL.X
                            'find projection
                            LoadIndexMax = MyST.SurfaceL.GetUpperBound(0)
                            'find max depth
                            jMax = MyST.SurfaceL(LoadIndexMax).Y

                            iSignNormal = 1

                            Hwall = H

                        Case Is >= Winst.X + Winst.W
                            'distance from wall
                            dxMax = MyL.X - (Winst.X + Winst.W)
                            'find projection
                            LoadIndexMax = 0
                            'find max depth
                            jMax = MyST.SurfaceR(0).Y

                            iSignNormal = -1

                            Hwall = hRight

                    End Select
                    MyPx = MyL.Px(MyN)
                    MyPz = 0
                    OptUseEquationW = MyL.ElasticityEquation

                    ' Option 8 forces equation 4, the square-wall form. Any other positive option
                    ' exits early when MyPx is 0, so such a load adds no pressure and writes no
                    ' XML sample.
                    If OptUseDistributionAngle = 8 Then
                        OptUseEquationW = 4
                    ElseIf OptUseDistributionAngle > 0 Then
                        MyPz = 0
                        If OptUseDistributionAngle > 0 And Not MyPx <> 0 Then Exit Sub
                    End If
                    ' For a buried load, TempYsurch is the ground elevation at the load's X minus
                    ' the load elevation, that is, its depth. SH_LineLoad uses it as d.
                    TouchSlab = MyL.IsSurface
                    TempYsurch = 0.0
                    If MyL.IsSurface = False Then
                        TempYsurch = Y_SurfaceGeneral(MyN, MyL.X, DS, P3) - MyL.Z(MyN)
                    End If
                    ' A cut-off load is treated as a surface load. Its wall height is limited to
                    ' the distance from the load elevation down to the wall bottom, with 1 as the
                    ' lower bound, and its depth is capped at its elevation value.
                    If MyL.CutOffAboveElevation Then
                        TouchSlab = True
                        Hwall = Math.Min(Hwall, MyL.Z(MyN) - MyST.WallBottomActive)
                        Hwall = Math.Max(Hwall, 1)
                        TempYsurch = Math.Min(TempYsurch, MyL.Z(MyN))
                    End If

                    MaxLoadValue = 0

                    ' Only nodes at or below jMax, the ground elevation on the loaded side, take
                    ' load; nodes above it keep their existing pressures.
                    For j = 0 To MyW.Nd
                        'test if you want to aply the shallow load to a deeper shaft
                        If MyW.RES.EL(j) <= jMax Then

                            ' dy is positive for nodes below the load. The wall equation treats a
                            ' negative depth as zero.
                            dy = MyL.Z(MyN) - MyW.RES.EL(j)
                            PossionX = MyW.nPoissonI(j)

                            ' Each node is evaluated twice, once with the I-end and once with the
                            ' J-end Poisson ratio. Negative results are clipped to 0 before the
                            ' side sign and load factor are applied, so a left load gives values
                            ' of zero or more and a right load gives values of zero or less.
                            TempLoadValue1 = iSignNormal * Math.Max(SH_LineLoad(MyPx, MyPz, PossionX, dy, dxMax, TouchSlab, TempYsurch, Hwall, UseEquationsWithRigidity, OptUseEquationW, DS.ProjectInfo), 0) * LoadFactor

                            PossionX = MyW.nPoissonJ(j)

                            TempLoadValue2 = iSignNormal * Math.Max(SH_LineLoad(MyPx, MyPz, PossionX, dy, dxMax, TouchSlab, TempYsurch, Hwall, UseEquationsWithRigidity, OptUseEquationW, DS.ProjectInfo), 0) * LoadFactor

                            ' Tracks the node and end with the largest absolute pressure; JmaxCase
                            ' is True when the J end wins. Because the test is a strict >, ties
                            ' keep the first node. If every value is 0, MaxLoadValue stays 0 and
                            ' the sample below is skipped.
                            If Math.Max(Math.Abs(TempLoadValue1), Math.Abs(TempLoadValue2)) > MaxLoadValue Then
                                MaxLoadValueJ = j
                                If Math.Abs(TempLoadValue2) > Math.Abs(TempLoadValue1) Then
                                    JmaxCase = True
                                Else
                                    JmaxCase = False
                                End If
                                MaxLoadValue = Math.Max(Math.Abs(TempLoadValue1), Math.Abs(TempLoadValue2))
                            End If

                            '(page 170, eq 7-5 equivalent uniformly distributed surchange loads) This equation required that the small distrube loads (i.e. piles) are considered UNIFORMLY distributed on the wall.  If we have several piles then piles shal be combined in ONE pseudo UNIFORLY distributed surcharge load!!!

                            MyW.QpresI(j, MyN) += TempLoadValue1
                            MyW.QpresJ(j, MyN) += TempLoadValue2

                        Else
                            'no load
                        End If
                    Next
                End If
            Else
                'strip load is not on this wall
            End If
        Else
            'ignore strip loads
        End If


        ' This report block runs only when the option is 0. In that case OptUseEquationW equals
        ' MyL.ElasticityEquation, so the recalculation below uses the same equation as the loop.
        ' The overload that takes MyXML repeats the governing node's calculation so its steps are
        ' written to the report.
        If OptUseDistributionAngle = 0 Then

            MyXML.Add_SimpleText("Load Position: " & "X" & iSur & "= " & dxMax & DS.ProjectInfo.UnitS & " , Z" & iSur & "= " & jMax & DS.ProjectInfo.UnitS)
            MyXML.Add_SimpleEqual("Vertical load P", "z", Math.Round(MyPz, DS.ProjectInfo.RoundF) & "", DS.ProjectInfo.UnitF)
            If MyPx <> 0 Then
                MyXML.Add_SimpleEqual("Horizontal load P", "x", Math.Round(MyPx, DS.ProjectInfo.RoundF) & "", DS.ProjectInfo.UnitF)
            End If

            MyPz = 0
            If MaxLoadValue > 0 Then
                MyXML.Add_SimpleText("Sample surcharge calculations at maximum point for this load at El. " & Math.Round(MyW.RES.EL(MaxLoadValueJ), 3) & " " & DS.ProjectInfo.UnitL)
                dy = MyL.Z(MyN) - MyW.RES.EL(MaxLoadValueJ)
                ' Recomputes with the Poisson ratio of whichever end held the maximum. The result
                ' carries no factor or sign until the steps that follow.
                If Not JmaxCase Then
                    PossionX = MyW.nPoissonI(MaxLoadValueJ)
                    TempLoadValue1 = Math.Max(SH_LineLoad(MyPx, MyPz, PossionX, dy, dxMax, TouchSlab, TempYsurch, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                Else
                    PossionX = MyW.nPoissonJ(MaxLoadValueJ)
                    TempLoadValue1 = Math.Max(SH_LineLoad(MyPx, MyPz, PossionX, dy, dxMax, TouchSlab, TempYsurch, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                End If

                If LoadFactor <> 1 Then
                    TempLoadValue1 = TempLoadValue1 * LoadFactor
                    MyXML.Add_TwoParameterMultiply("Multiply by load factor, thus q", "h.tot." & iSur, "LF", "", "q", "h", Math.Round(TempLoadValue1, 3), DS.ProjectInfo.UnitS)
                End If

                ' The reported value is negated for right-side loads, matching the -1 sign used
                ' when the pressure was stored.
                If iSignNormal < 0 Then MyXML.Add_SimpleEqual("However load is applied on left direction, q", "h.tot." & iSur, "" & Math.Round(-TempLoadValue1, 3), DS.ProjectInfo.UnitS)

            End If

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG(LS001 & "Load Position: " & "X" & iSur & "= " & dxMax & " , Z" & iSur & "= " & jMax & " Load Magnitude: Px" & iSur & " = " & MyPx & " Pz" & iSur & "= " & MyPz & vbCrLf)
        End If


    End Sub


    ''' <summary>
    ''' Sums the vertical stress from active line loads that are not on the wall, each multiplied by
    ''' its soil-case load factor. Returns 0 for an empty list. Permanent loads are also added
    ''' onto the caller's qPermCalc, which is not reset here. Any exception ends the loop, and the
    ''' sum gathered so far is returned.
    ''' </summary>
    Public Function Calculate_SZ_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef qPermCalc As Double, ByRef s As SoilCodeCase) As Double

        If L.Count = 0 Then
            Calculate_SZ_LineLoads_AtPoint = 0
        Else
            Dim Z1 As Double
            Dim Tempsz As Double
            Dim i As Integer
            Dim dy As Double
            Dim dx As Double
            Dim TempLoadFactor As Double
            Dim TempLoadFactorEx As Double


            Try
                For i = 0 To L.Count - 1
                    If L(i).IsActive(MyN) = True And L(i).IsOnWall = False Then
                        ' dy is positive when the load is above the point, and dx is the load's X
                        ' minus the point's x, keeping its sign.
                        dy = L(i).Z(MyN) - z
                        dx = L(i).X - x
                        Tempsz = SZ_LineLoad(L(i).Px(MyN), L(i).Pz(MyN), v, dy, dx, L(i).IsSurface)
                        ' Only TempLoadFactor, set for this load type under case s, is read
                        ' afterwards.
                        SetSoilCaseLoadFactors(L(i).Type, s, TempLoadFactor, TempLoadFactorEx, False, False)
                        Z1 += Tempsz * TempLoadFactor
                        If LoadType.IsPermanent(L(i).Type) Then qPermCalc += Tempsz * TempLoadFactor
                    End If
                Next
            Catch ex As Exception

            End Try

            Calculate_SZ_LineLoads_AtPoint = Z1
        End If

    End Function


    ''' <summary>
    ''' Sums the horizontal stress at point (x, z) from every active line load not on the wall,
    ''' scaling each by its soil-case factor and by mElastic. IgnoreSide limits which side's loads
    ''' count. An empty list returns 0, and any exception ends the loop and returns the sum so far.
    ''' </summary>
    Public Function Calculate_SH_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef IgnoreSide As Integer, ByRef S As SoilCodeCase, ByRef mElastic As Double, ByRef P3 As Project3D_Deep) As Double

        If L.Count = 0 Then
            Calculate_SH_LineLoads_AtPoint = 0
        Else
            Dim AreaLeft As Double
            Dim AreaRight As Double
            Dim Z1 As Double
            Dim Tempsx As Double
            Dim i As Integer
            Dim dy As Double
            Dim dx As Double

            Dim DistY As Double
            Dim IsSurch As Boolean

            Dim HwallLocal As Double

            Try
                ' Uses the same retained heights as the wall routine. If a surface array is empty,
                ' the exception is swallowed, the height stays 0, and the check below turns it
                ' into 1.
                AreaLeft = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y - ST.WallBottomActive
            Catch ex As Exception

            End Try
            Try
                AreaRight = ST.SurfaceR(0).Y - ST.WallBottomActive
            Catch ex As Exception

            End Try
            If AreaLeft <= 0 Then
                AreaLeft = 1
            End If
            If AreaRight <= 0 Then
                AreaRight = 1
            End If

            Dim NeverUseHwallEquation As Boolean = False
            Dim tempP As Double = 1.0
            Dim TempPex As Double = 1.0
            Try
                For i = 0 To L.Count - 1
                    If L(i).IsActive(MyN) = True And L(i).IsOnWall = False Then
                        ' The load's side of MyW.X decides which retained height the wall equation
                        ' uses.
                        If L(i).X <= MyW.X Then
                            HwallLocal = AreaLeft
                        Else
                            HwallLocal = AreaRight
                        End If
                        dy = L(i).Z(MyN) - z
                        dx = L(i).X - x
                        ' With IgnoreSide -1, only loads strictly right of the point count. With
                        ' 1, only loads strictly left count, and dx is made positive. Any other
                        ' value counts every load with a signed dx. Example: point x=10 and load
                        ' X=4 give dx=6 with 1, a skip with -1, and dx=-6 with 0.
                        Select Case IgnoreSide
                            Case -1
                                If L(i).X <= x Then
                                    Continue For
                                End If
                            Case 1
                                If L(i).X >= x Then
                                    Continue For
                                End If
                                dx = x - L(i).X
                        End Select

                        DistY = 0
                        If L(i).IsSurface = False Then
                            DistY = Y_SurfaceGeneral(MyN, L(i).X, DS, P3) - DS.LineLoads(i).Z(MyN)
                        End If
                        IsSurch = L(i).IsSurface

                        ' A cut-off load counts as a surface load, with its height measured from
                        ' the load down. A purely vertical cut-off load adds nothing at points
                        ' above its elevation.
                        If L(i).CutOffAboveElevation Then
                            IsSurch = True
                            HwallLocal = Math.Min(HwallLocal, L(i).Z(MyN) - ST.WallBottomActive)
                            HwallLocal = Math.Max(HwallLocal, 1)
                            DistY = Math.Min(DistY, L(i).Z(MyN))
                            If L(i).Px(MyN) = 0 Then
                                If z > L(i).Z(MyN) Then
                                    Continue For   'This applies ONLY to this layer are we are analyzing, which should be below the elev "p"
                                End If
                            End If
                        End If

                        ' NeverUseHwallEquation is False. A surface load whose equation option is
                        ' not 1 to 4 therefore gets the surface point-load form, not the wall
                        ' form.
                        Tempsx = SH_LineLoad(L(i).Px(MyN), L(i).Pz(MyN), v, dy, dx, IsSurch, DistY, HwallLocal, NeverUseHwallEquation, L(i).ElasticityEquation, DS.ProjectInfo)
                        SetSoilCaseLoadFactors(L(i).Type, S, tempP, TempPex, False, False)
                        Z1 += Tempsx * tempP * mElastic
                    End If
                Next
            Catch ex As Exception

            End Try
            Calculate_SH_LineLoads_AtPoint = Z1
        End If

    End Function


    ''' <summary>
    ''' Returns the horizontal stress at horizontal offset DX and depth DZ below a line load with
    ''' vertical part MyPZ and horizontal part MyPX. The vertical-load term is computed first, and
    ''' FinishEquation then adds the horizontal-load term. d is the load's depth below the ground,
    ''' used by the elastic and China forms. A branch that assigns nothing leaves the result at 0.
    ''' </summary>
    Public Function SH_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef UseHwallEquationB As Boolean, ByRef OptEquationApproach As Integer, ByRef MyI As ProjectInformation) As Double

        Dim rDX_Over_Hwall As Double

        Dim L As Double
        Dim r As Double 'radius

        ' Option 1 forces the surface form, 2 and 4 the wall form, and 3 the China form. Any other
        ' value falls through: buried loads use the elastic form, and surface loads use the wall
        ' form when UseHwallEquationB is True, otherwise the surface form.
        Select Case OptEquationApproach
            Case 1
                GoTo SurfaceEquation
            Case 2, 4
                GoTo WallEquation
            Case 3
                GoTo ChinaEquation
        End Select

        If IsSurface = False Then GoTo ElasticEquation

        If UseHwallEquationB = True Then GoTo WallEquation


SurfaceEquation:

        'Adopt point load 
        Dim temp As Double = Math.Pow(Math.Pow(DX, 2) + Math.Pow(DZ, 2), 2)
        ' Example: MyPZ=10, DX=3 and DZ=4 give temp=625 and 2*10*9*4/(π*625) ≈ 0.367. DX appears
        ' squared, so its sign does not change this term.
        SH_LineLoad = 2 * MyPZ * Math.Pow(DX, 2) * DZ / (Math.PI * temp)

        GoTo FinishEquation


WallEquation:

        'Adopt square wall

        If Hwall <= 0 Then Hwall = 1
        ' The ratios are m=|DX|/Hwall and n=DZ/Hwall. Points above the load (DZ<0) get n=0 and
        ' therefore zero stress. Example: Hwall=10, DX=2, DZ=5 and MyPZ=10 give m=0.2 and n=0.5,
        ' so the first form applies: 0.203*1*0.5/0.41² ≈ 0.604.
        rDX_Over_Hwall = Math.Max(Math.Abs(DX / Hwall), 0)
        Dim rDZ_Over_Hwall As Double = Math.Max(DZ / Hwall, 0)
        If rDX_Over_Hwall <= 0.4 Then
            SH_LineLoad = 0.203 * MyPZ / Hwall * (rDZ_Over_Hwall) / ((0.16 + rDZ_Over_Hwall ^ 2) ^ 2)
        Else
            SH_LineLoad = 1.28 * MyPZ / Hwall * (rDZ_Over_Hwall * rDX_Over_Hwall ^ 2) / (rDX_Over_Hwall ^ 2 + rDZ_Over_Hwall ^ 2) ^ 2
        End If

        GoTo FinishEquation


ChinaEquation:

        ' Only points at or below the load with a positive DX get a value; otherwise this branch
        ' leaves 0.
        If DZ >= 0 And DX > 0 Then
            SH_LineLoad = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, 2)
        End If

        GoTo FinishEquation


ElasticEquation:

        Dim a As Double  'ratio poisson
        Dim R1 As Double 'distance fromm intersect

        ' a is built from the Poisson ratio v, and R1 is the distance from the load to the point.
        ' L is the point's depth below the ground, DZ plus the load depth d. r is the distance
        ' from the point to the load's mirror image, which sits d above the ground surface.
        a = (1 - v) / v
        R1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
        L = DZ + d
        r = Math.Sqrt(DX ^ 2 + (d + L) ^ 2)

        Dim Temp5 As Double = (L - d) * DX ^ 2 / R1 ^ 4 + ((L + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / r ^ 4 + 8 * d * L * (d + L) * DX ^ 2 / r ^ 6

        Temp5 = Temp5 * (a + 1) / (2 * a)

        Dim temp6 As Double = (-(L - d) / R1 ^ 2 + (L + 3 * d) / r ^ 2 + 4 * L * DX ^ 2 / r ^ 4) * (a - 1) / (4 * a)

        SH_LineLoad = MyPZ / Math.PI * (Temp5 + temp6)


FinishEquation:

        ' Adds the horizontal-load term. In the surface form DX appears cubed, so the term changes
        ' sign with the side. Example: MyPX=10, DX=3 and DZ=4 give 2*10*27/(π*625) ≈ 0.275.
        If MyPX <> 0 Then
            If IsSurface = True Then
                'Adopt point load 
                temp = Math.Pow(Math.Pow(DX, 2) + Math.Pow(DZ, 2), 2)
                SH_LineLoad += 2 * MyPX * Math.Pow(DX, 3) / (Math.PI * temp)
            Else
                ' r is still 0 when the elastic branch was not taken, so the geometry is rebuilt
                ' here. The r > 0 check then skips the term where r would be 0 and cause a
                ' division by zero.
                If r = 0 Then
                    a = (1 - v) / v
                    R1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                    L = DZ + d
                    r = Math.Sqrt(DX ^ 2 + (d + L) ^ 2)
                End If
                'ratio possion
                'distance unit weight
                'distance line inside soil where to install the load force
                'DX is the horizontal distance from where we want to calculate the force 
                If r > 0 Then
                    Temp5 = DX ^ 2 / R1 ^ 4 + (DX ^ 2 + 8 * d * L + 6 * d ^ 2) / r ^ 4 + 8 * d * L * (d + L) ^ 2 / r ^ 6
                    Temp5 = Temp5 * (a + 1) / (2 * a)
                    temp6 = (1 / R1 ^ 2 + 3 / r ^ 2 - 4 * L * (d + L) / r ^ 4) * (a - 1) / (4 * a)

                    SH_LineLoad += (MyPX * DX / Math.PI * (Temp5 + temp6))
                End If
            End If
        End If


        If SH_LineLoad < 0 Then SH_LineLoad = SH_LineLoad

    End Function

End Module
